using System;
using System.Collections.Generic;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents the interface for NMEA GSV message.
    /// </summary>
    interface IGSVMessage : INMEAMessage
    {
        /// <summary>
        /// Gets the number of this specific message.
        /// </summary>
        Int32 MessageNumber { get; }

        /// <summary>
        /// Gets the total number of messages needed to get the overall satellite information.
        /// </summary>
        Int32 TotalNumberOfMessages { get; }

        /// <summary>
        /// Gets the total number of satellites that are available at the current position.
        /// </summary>
        Int32 TotalNumberOfSatsInView { get; }

        /// <summary>
        /// Gets a list of information for each satellite within this GSV message.
        /// </summary>
        IEnumerable<IGNSSSatelliteInfo> SatelliteInfo { get; }
    }
}
