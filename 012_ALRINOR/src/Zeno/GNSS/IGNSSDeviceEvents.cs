namespace ALRINOR.Zeno.GNSS
{
    namespace Devices
    {
        /// <summary>
        /// Represents the events of a GNSS device used with rover applications.
        /// </summary>
        interface IGNSSDeviceEvents
        {
            /// <summary>
            /// Fired before the client device tries to connect to the RTK device.
            /// </summary>
            event GNSSDeviceEvents.OnConnectEventHandler OnConnect;

            /// <summary>
            /// Fired when the device is connected to the hardware successfully.
            /// </summary>
            event GNSSDeviceEvents.OnConnectedEventHandler OnConnected;

            /// <summary>
            /// Fired before the client device tries to disconnect from the RTK device.
            /// </summary>
            event GNSSDeviceEvents.OnDisconnectEventHandler OnDisconnect;

            /// <summary>
            /// Fired when the device is disconnected from the hardware successfully.
            /// </summary>
            event GNSSDeviceEvents.OnDisconnectedEventHandler OnDisconnected;

            /// <summary>
            /// Fired after the smart (rover) antenna has changed.
            /// </summary>
            event GNSSDeviceEvents.OnRoverAntennaChangedEventHandler OnRoverAntennaChanged;

            /// <summary>
            /// Fired after the base (ref) antenna has changed.
            /// </summary>
            event GNSSDeviceEvents.OnReferenceAntennaChangedEventHandler OnReferenceAntennaChanged;
        }
    }
}
