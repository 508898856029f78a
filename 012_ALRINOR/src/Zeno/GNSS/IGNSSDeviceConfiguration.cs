using ALRINOR.Zeno.GNSS.Realtime;
using System;

namespace ALRINOR.Zeno.GNSS {
    namespace Devices {
        /// <summary>
        ///  Represents a GNSS channel configuration.
        /// </summary>
        enum GNSSChannelConfig {
            /// <summary>
            /// Channel counts per value: GPS14 uses 14, GPS13_SBAS1 13 + 1 = 14, GPS10_Glonass4 10
            /// + 4 = 14, GPS8_Glonass6 8 + 6 = 14, GPS10_Glonass3_SBAS1 10 + 3 + 1 = 14,
            /// GPS16_Glonass14_SBAS4 16 + 14 + 4 = 34, GPS16 16.
            /// </summary>
            Unknown = 0,
            GPS14 = 1,                 //  14 GPS channels
            GPS13_SBAS1 = 2,           //  13 GPS channels + 1 SBAS channel
            GPS10_Glonass4 = 3,        // 10 GPS channels + 4 Glonass channels
            GPS8_Glonass6 = 4,         // 8 GPS channels + 6 Glonass channels
            GPS10_Glonass3_SBAS1 = 5,  // 10 GPS channels + 3 Glonass channels + 1 SBAS channel
            GPS16_Glonass14_SBAS4 = 6, // 16 GPS channels + 14 Glonass channels + 4 SBAS channels
            GPS16 = 7,                 // 16 GPS channels
            Channels10GPS3Glonass = GPS10_Glonass3_SBAS1, Channels10GPS4Glonass = GPS10_Glonass4, ChannelsMax13GPS = GPS13_SBAS1, ChannelsMax14GPS = GPS14,
            Channels8GPS6Glonass = GPS8_Glonass6, Channles16GPS14Glonass = GPS16_Glonass14_SBAS4, Channels16GPS = GPS16
        };

        /// <summary>
        /// Represents the sky view obstruction used for postprocessing.
        /// </summary>
        enum SkyViewObstruction {
            /// <summary>
            /// Low is 0, so an uninitialised value reads as Low.
            /// </summary>
            Low = 0,
            Medium = 1,
            High = 2
        };


        /// <summary>
        /// Represents the operation mode of a GNSS device.
        /// </summary>
        enum GNSSDeviceOperationMode {
            /// <summary>
            /// Unknown is 0, so a default value is neither Rover nor Reference.
            /// </summary>
            Unknown = 0,
            Rover = 1,
            Reference = 2
        }

        /// <summary>
        /// Represents the interface used to access configuration parameters of a GNSS device.
        /// </summary>
        interface IGNSSDeviceConfiguration {
            /// <summary>
            ///  Gets/sets the cut off angle, below which no SVs are tracked.
            /// </summary>
            Double CutOffAngle { get; set; }

            /// <summary>
            ///  Gets/sets the RTK device to use.
            /// In case there is no  RTK device attached to a GNSS device set to null.
            /// </summary>
            IRealtimeDevice RealtimeDevice { get; set; }

            /// <summary>
            ///  Gets/sets the channel configuration to be used by GNSS device.
            /// </summary>
            GNSSChannelConfig ChannelConfiguration { get; set; }

            /// <summary>
            /// Gets/sets the sky view obstruction used for postprocessing.
            /// </summary>
            SkyViewObstruction SkyViewConfiguration { get; set; }
        }
    }
};
