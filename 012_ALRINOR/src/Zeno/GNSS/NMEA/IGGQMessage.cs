using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents the interface for NMEA GGQ message.
    /// </summary>
    interface IGGQMessage : INMEAMessage
    {
        /// <summary>
        /// Gets the longitude of a position.
        /// </summary>
        Double Longitude { get; }

        /// <summary>
        /// Gets the latitude of a position.
        /// </summary>
        Double Latitude { get; }
        /// <summary>
        /// Gets the height of a position.
        /// </summary>
        Double Height { get; }
        /// <summary>
        /// Gets/sets the 3D standard deviation of the position.
        /// </summary>
        Double StdDev3D { get; set; }
        /// <summary>
        /// Gets position time information.
        /// </summary>
        DateTime PositionTime { get; }
        /// <summary>
        /// Gets the number of used satellites.
        /// </summary>
        Int32 NumUsedSatellites { get; }
        /// <summary>
        /// Gets the solution type of a position. 
        /// </summary>
        NMEAPosSolutionType PositionSolution { get; }
    }
}
