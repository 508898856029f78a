using System;
using System.Runtime.InteropServices;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// NMEA message type enum
    /// </summary>
    [Guid( "661805C5-1997-4314-BFB5-6C7AE4C3CA32" ),
    ComVisible( true )]
    public enum NMEAMessageType
    {
        /// <summary>
        /// Unknown is 0 and is the default value. The enum is COM visible, so the numbers of the
        /// message types are part of the exposed contract and a new type should take the next free
        /// number.
        /// </summary>
        Unknown = 0,
        GGA = 1,
        GLL = 2,
        GSA = 3,
        GSV = 4,
        RMC = 5,
        VTG = 6,
        RME = 7,
        GGQ = 8,
        GST = 9,
        Gga = GGA, Gll = GLL, Gsa = GSA, Gsv = GSV, Rmc = RMC, Vtg = VTG, Ggq = GGQ, Gst = GST
    };

    /// <summary>
    /// Representes the interface used to obtain NMEA logging information.
    /// </summary>
    [Guid( "B00C6CDB-E7C4-4e87-91D9-5711B161FCA4" ),
    ComVisible( true ),
    InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
    public interface INMEALoggingInfo
    {
        /// <summary>
        /// Gets the current NMEA message logging rate.
        /// </summary>
        Double LoggingRate { get; }

        /// <summary>
        /// Gets the NMEA message type.
        /// </summary>
        NMEAMessageType MessageType { get; }

        /// <summary>
        /// Determines if this message type is currently logged.
        /// </summary>
        /// <returns>True if this message type is logged, false otherwise.</returns>
        bool IsLogging();
    }
}
