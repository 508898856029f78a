namespace ALRINOR.Zeno
{
    /// <summary>
    /// Interface for driver that supports measurement in different coordinate systems.
    /// </summary>
    interface ICoordinateSystemSupport
    {
        /// <summary>
        /// Gets/sets the spatial reference used for reductions.
        /// </summary>
        CoordinateSystem.ISpatialReference SpatialReference { get; set; }
    }
}
