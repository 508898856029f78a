// Stand-in for the coordinate system interfaces of the Zeno geodesy library: a spatial reference
// holds a coordinate system, whose datum may carry a geoid with a geoid model (a dataset file).
namespace ALRINOR.Zeno.CoordinateSystem
{
    public interface IPoint
    {
    }

    public interface ISpatialReference
    {
        ICoordinateSystem CoordinateSystem { get; }
    }

    public interface ICoordinateSystem
    {
        IDatum Datum { get; }
    }

    public interface IDatum
    {
        IGeoid Geoid { get; }
    }

    public interface IVerticalDatum
    {
        void DefineEx(string strName, string strAlias, IGeoidModel geoidModel);
    }

    public interface IGeoid
    {
        IGeoidModel GeoidModel { get; set; }
    }

    public interface IGeoidModel
    {
        string Dataset { get; set; }
        bool IsValid();
    }
}
