// Stand-in for the geodesy library's factory and geoid model classes: a geographic WGS84 system
// whose datum can be given a vertical part (geoid) with a geoid model.
using ALRINOR.Zeno.CoordinateSystem;

namespace ALRINOR.Zeno.CoordinateSystem
{
    public enum alrinorGeoCSType
    {
        alrinorGeoCS_WGS84 = 4326,
        UserDefined = 32767
    }

    public interface ISpatialReferenceFactory
    {
        ISpatialReference CreateGeographicCoordinateSystem(alrinorGeoCSType eType);
    }

    public class SpatialReferenceFactoryClass : ISpatialReferenceFactory
    {
        public ISpatialReference CreateGeographicCoordinateSystem(alrinorGeoCSType eType)
        {
            return new SpatialReference(eType);
        }

        private class SpatialReference : ISpatialReference, ICoordinateSystem
        {
            private readonly Datum m_datum = new Datum();
            public SpatialReference(alrinorGeoCSType eType) { Type = eType; }
            public alrinorGeoCSType Type { get; private set; }
            public ICoordinateSystem CoordinateSystem { get { return this; } }
            public IDatum Datum { get { return m_datum; } }
        }

        private class Datum : IDatum, IVerticalDatum
        {
            public IGeoid Geoid { get; private set; }

            public void DefineEx(string strName, string strAlias, IGeoidModel geoidModel)
            {
                Geoid = new GeoidDef { GeoidModel = geoidModel };
            }
        }

        private class GeoidDef : IGeoid
        {
            public IGeoidModel GeoidModel { get; set; }
        }
    }

    public class AlrinorGeoidModelClass : IGeoidModel
    {
        public string Dataset { get; set; }

        /// <summary>A geoid model is usable when its dataset file exists and is not empty.</summary>
        public bool IsValid()
        {
            return !string.IsNullOrEmpty(Dataset) && System.IO.File.Exists(Dataset) && new System.IO.FileInfo(Dataset).Length > 0;
        }
    }
}

namespace Alrinor.Zeno.Geodesy
{
    /// <summary>The geodesy library's own namespace; its classes are reached through ALRINOR.Zeno.CoordinateSystem.</summary>
    public static class GeodesyLibrary
    {
        public const string Name = "Zeno Geodesy";
    }
}
