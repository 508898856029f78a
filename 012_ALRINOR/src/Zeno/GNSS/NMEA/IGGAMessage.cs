using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents the interface for NMEA GGA message.
    /// </summary>
    interface IGGAMessage : INMEAMessage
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
        /// Gets the geoid undulation of a position.
        /// </summary>
        Double GeoidUndulation { get; }

        /// <summary>
        /// Gets the horizontal dilution of precision of a position
        /// </summary>
        Double HDOP { get; }

        /// <summary>
        /// Gets position time information.
        /// </summary>
        DateTime PositionTime { get; }

        /// <summary>
        /// Gets the number of used satellites.
        /// </summary>
        Int32 NumUsedSatellites { get; }

        /// <summary>
        /// Gets the age of differential information. 
        /// </summary>
        Int32 AgeOfDifferentialData { get; }

        /// <summary>
        /// Gets the reference station Id used to compute position. 
        /// </summary>
        String ReferenceStationId { get; }

        /// <summary>
        /// Gets the solution type of a position. 
        /// </summary>
        NMEAPosSolutionType PositionSolution { get; }
    }
}
