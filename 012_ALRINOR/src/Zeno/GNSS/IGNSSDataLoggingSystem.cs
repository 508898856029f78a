using System;

namespace ALRINOR.Zeno.GNSS
{
    namespace Devices
    {
        /// <summary>
        /// Represents the interface used to access the binary GNSS logging system of GNSS devices.
        /// </summary>
        interface IGNSSDataLoggingSystem
        {
            /// <summary>
            /// Gets/sets the logging rate of binary messages.
            /// </summary>
            Double LoggingRate { get; set; }

            /// <summary>
            /// Gets all supported message formats.
            /// </summary>
            GNSSMessageFormat[] SupportedMessageFormats { get; }

            /// <summary>
            /// Gets/sets the currently used message format.
            /// </summary>
            GNSSMessageFormat CurrentMessageFormat { get; set; }

            /// <summary>
            /// Determines if a binary message logging is in progress.
            /// </summary>
            /// <returns>True if binary message logging is in progress, false otherwise.</returns>
            bool IsLogging();

            /// <summary>
            /// Starts binary message logging.
            /// </summary>
            void StartLogging();

            /// <summary>
            /// Stops binary message logging.
            /// </summary>
            void StopLogging();
        }
    }
}
