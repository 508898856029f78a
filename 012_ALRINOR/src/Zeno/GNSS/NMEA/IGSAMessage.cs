using System;
using System.Collections.Generic;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents the position fix mode of a NMEA GSA message.
    /// </summary>
    enum NMEAPosFixMode
    {
        /// <summary>
        /// Unknown is 0, so a default value reads as Unknown rather than as Manual.
        /// </summary>
        Unknown = 0,
        Manual = 1,
        Automatic = 2
    }

    /// <summary>
    /// Represents the position fix type of a NMEA GSA message.
    /// </summary>
    enum NMEAPosFixType
    {
        /// <summary>
        /// Numbering starts at 1, so the default value 0 matches no member, and a zero value is not
        /// NotAvailable. Fix2D and Fix3D equal the dimension they stand for.
        /// </summary>
        NotAvailable = 1,
        Fix2D = 2,
        Fix3D = 3
    }

    /// <summary>
    /// Represents an interface for NMEA GSA message.
    /// </summary>
    interface IGSAMessage : INMEAMessage
    {
        /// <summary>
        /// Gets the position dilution of precision.
        /// </summary>
        Double PDOP { get; }

        /// <summary>
        /// Gets the horizontal dilution of precision.
        /// </summary>
        Double HDOP { get; }

        /// <summary>
        /// Gets the vertical dilution of precision.
        /// </summary>
        Double VDOP { get; }

        /// <summary>
        /// Gets the position fix mode of the postion calculation.
        /// </summary>
        NMEAPosFixMode PosFixMode { get; }

        /// <summary>
        /// Gets the position fix type of the postion calculation.
        /// </summary>
        NMEAPosFixType PosFixType { get; }

        /// <summary>
        /// Gets a collection with ids of the satellites that are used to calculate the position 
        /// </summary>
        IEnumerable<Int32> UsedSatellites { get; }
    }
}
