using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents the interface for NMEA GLL message.
    /// </summary>
    interface IGLLMessage : INMEAMessage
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
        /// Gets position time information.
        /// </summary>
        DateTime PositionTime { get; }

        /// <summary>
        /// Returns information if position is valid.
        /// </summary>
        bool Valid { get; }
    }
}
