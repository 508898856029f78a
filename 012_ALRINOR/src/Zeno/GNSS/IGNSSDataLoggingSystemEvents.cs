namespace ALRINOR.Zeno.GNSS
{
    namespace Devices
    {
        /// <summary>
        /// Interface used to access GNSS data logging system events.
        /// </summary>
        interface IGNSSDataLoggingSystemEvents
        {
            /// <summary>
            /// Fired when a new binary message is available.
            /// </summary>
            event GNSSDataLoggingSystemEvents.OnNewBinaryMessageEventHandler OnNewBinaryMessage;
        }
    }
}
