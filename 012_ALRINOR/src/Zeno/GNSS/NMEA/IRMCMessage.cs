using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents an interface to a NMEA RMC message.
    /// </summary>
    interface IRMCMessage : INMEAMessage
    {
        /// <summary>
        /// Gets if position information is valid.
        /// </summary>
        bool Valid { get; }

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
        /// Gets the true track over ground.
        /// </summary>
        Double TrackTrue { get; }

        /// <summary>
        /// Gets the speed during motion over ground. 
        /// </summary>
        Double SpeedOverGround { get; }

        /// <summary>
        /// Gets the magnetic variation. 
        /// </summary>
        Double MagneticVariation { get; }
    }
}
