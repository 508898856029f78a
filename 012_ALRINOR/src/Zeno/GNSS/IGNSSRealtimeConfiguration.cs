using System;
using ALRINOR.Zeno.GNSS.Realtime;

namespace ALRINOR.Zeno.GNSS
{
    namespace Devices
    {
        /// <summary>
        /// Represents the interface used to access configuration parameters used by GNSS devices used with rover application suites.
        /// </summary>
        interface IGNSSRealtimeConfiguration
        {
            /// <summary>
            /// Gets/sets the ID of the RTK reference station.
            /// </summary>
            String ReferenceStationID { get; set; }

            /// <summary>
            /// Gets/sets network type used in case an RTK device is used.
            /// </summary>
            RTKNetworkType NetworkType { get; set; }

            /// <summary>
            /// Gets/sets realtime data format in case an RTK device is used.
            /// </summary>
            ALRINOR.Zeno.GNSS.Realtime.RTKDataFormat RealtimeDataFormat { get; set; }

            /// <summary>
            /// Gets/sets current operation mode of a GNSS device.
            /// </summary>
            GNSSDeviceOperationMode OperationMode { get; set; }

            /// <summary>
            ///  Gets/sets the reference RTK stations position 
            /// </summary>
            GNSS.IGNSSPosition ReferenceStationPosition { get; set; }

            /// <summary>
            /// Applies changed configuration settings to the device.
            /// </summary>
            void ApplyConfiguration();
        }
    }
}
