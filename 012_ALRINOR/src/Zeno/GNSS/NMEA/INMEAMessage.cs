using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents the base interface to access a NMEA message.
    /// </summary>
    interface INMEAMessage
    {
        /// <summary>
        /// Gets the NMEA message.
        /// </summary>
        String Message { get; }

        /// <summary>
        /// Determines if a message fits to the criteria of this message.
        /// </summary>
        /// <param name="strMsg">Message to test.</param>
        /// <returns>True if message is valid, false otherwise.</returns>
        bool IsValid( String strMsg );

        /// <summary>
        /// Gets the message type of a NMEA message.
        /// </summary>
        NMEAMessageType MessageType { get; }
    }
}
