using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace ALRINOR
{
    namespace Zeno
    {
        namespace GNSS
        {
            namespace NMEA
            {
                /// <summary>
                /// Represents the interface used to access the NMEA messaging system of GNSS devices.
                /// </summary>
                [Guid("DB82F138-1F61-44d4-B381-35F1110FC1D0"),
                InterfaceType(ComInterfaceType.InterfaceIsIUnknown),
                ComVisible(true)]
                public interface INMEAMessagingSystem
                {
                    /// <summary>
                    /// Gets/sets all NMEA logging ports.
                    /// </summary>
                    IList<INMEALoggingPort> LoggingPorts { get; set; }

                    /// <summary>
                    /// Determines if message logging is in progress.
                    /// </summary>
                    /// <returns>True if message logging is in progress, false otherwise.</returns>
                    bool IsLogging();

                    /// <summary>
                    /// Determines if a specified message type is currently logged.
                    /// </summary>
                    /// <param name="MsgType">Message type to test.</param>
                    /// <returns>True if message type is logged, false otherwise.</returns>
                    bool IsLogging(NMEAMessageType MsgType);

                    /// <summary>
                    /// Stops message logging.
                    /// </summary>
                    void StopLogging();

                    /// <summary>
                    /// Stops logging of a specific message type.
                    /// </summary>
                    /// <param name="MsgType">Type of message.</param>
                    void StopLogging(NMEAMessageType MsgType);

                    /// <summary>
                    /// Starts message logging.
                    /// </summary>
                    void StartLogging();

                    /// <summary>
                    ///  Starts logging of a specific message type.
                    /// </summary>
                    /// <param name="MsgType">Type of message.</param>
                    void StartLogging(NMEAMessageType MsgType);

                    /// <summary>
                    /// Sets the message logging rate for a specific message type. 
                    /// </summary>
                    /// <param name="MsgType">Message type.</param>
                    /// <param name="Rate">Logging rate.</param>
                    void SetLoggingRate(NMEAMessageType MsgType, double Rate);

                    /// <summary>
                    /// Gets the logging information about a specific message type.
                    /// </summary>
                    /// <param name="MsgType">Type of message type.</param>
                    /// <returns>Logging information for a message type.</returns>
                    INMEALoggingInfo GetLoggingInfo(NMEAMessageType MsgType);

                    /// <summary>
                    /// Gets the logging information about all message types.
                    /// </summary>
                    /// <returns>Collection with logging info.</returns>
                    IEnumerable<INMEALoggingInfo> GetLoggingInfo();
                }
            }
        }
    }
}
