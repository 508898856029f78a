using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents an interface to a NMEA VTG message.
    /// </summary>
    interface IVTGMessage : INMEAMessage
    {
        /// <summary>
        /// Gets the magnetic track information.
        /// </summary>
        Double TrackMag { get; }

        /// <summary>
        /// Gets the true track information.
        /// </summary>
        Double TrackTrue { get; }

        /// <summary>
        /// Gets the speed over ground. 
        /// </summary>
        Double SpeedOverGround { get; }
    }
}
