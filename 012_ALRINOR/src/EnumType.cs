/*
 * Declares the enumerations and bit-flag constants used by the GNSS types. The public ones carry a
 * fixed Guid and ComVisible, so COM clients see stable type identities; the rest stay internal to
 * the assembly. Several enums add alias members with the same value, so two names map to one
 * number.
 */
using System;
using System.Runtime.InteropServices;

namespace ALRINOR {

    namespace Zeno {

        namespace GNSS {

            /// <summary>
            /// GNSSSensorType enum.
            /// </summary>
            [Guid( "585D348A-BDE8-4EE8-AA27-F17062B30223" ),
            ComVisible( true )]
            public enum GNSSSensorType {
                /// <summary>
                /// Unknown device.
                /// </summary>
                Unknown = 0x0,
                GS0506 = 0x0050,
                GG02plus = 0x005F,
                GG03 = 0x0069,
                CS25GNSS = 0x006A,
                /// <summary>
                /// Decimal 1000, unlike the hex codes above; GNSSAntennaCode.SirfStarIV uses the
                /// same number.
                /// </summary>
                SirfStarIV = 1000
            }

            enum GNSSSystem {
                Unknown = 0,
                GPS = 1,
                SBAS = 2,
                Glonass = 3,
                Galileo = 4,
                /// <summary>
                /// All is a plain ordinal after Galileo, not a union of bits as in GNSSSystemFlag.
                /// </summary>
                All = 5
            }

            enum SVConfiguration {
                SatelliteBlock1 = 0,
                SatelliteBlock2 = 1
            }

            enum SurveyRecordState {
                SurveyStart = 0,
                SurveyStop = 1,
                SurveyFilesplit = 2
            }

            enum ObsTimeStatus {
                /// <summary>
                /// Values rise in declaration order with gaps, so a cast integer such as 40 matches
                /// no member.
                /// </summary>
                Undefined = 0,
                Unknown = 20,
                Approximate = 60,
                CoarseAdjusting = 80,
                Coarse = 100,
                CoarseSteering = 120,
                FreeWheeling = 130,
                FineAdjusting = 140,
                Fine = 160,
                FineSteering = 180
            }

            enum AlmanacSource {
                /// <summary>
                /// Implicit values 0, 1 and 2, so a default instance reads as Invalid.
                /// </summary>
                Invalid,
                Updating,
                Valid
            }

            enum IonosphereSource {
                Invalid,
                Updating,
                Valid
            }

            enum SatelliteHealthType {
                Healthy,
                UnHealthy
            }

            enum GNSSPositionInfoFlag {
                Unknown = 0,
                Position = 1,
                DOPValues = 2,
                Quality = 4,
                /// <summary>
                /// All equals Position | DOPValues | Quality, that is 1 | 2 | 4 = 7.
                /// </summary>
                All = 7
            }

            enum P2CodeType {
                /// <summary>
                /// No member is zero, so default(P2CodeType) is an unnamed value.
                /// </summary>
                PCode = 1,
                CACode = 2
            }

            enum P2DataFlag {
                NavCommandOff = 1
            }

            [Guid( "1AAD37C6-4B78-4E52-B9D5-4619D9AA3383" ),
            ComVisible( true )]
            public enum GNSSMessageFormat {
                /// <summary>
                /// Novatel is 0 here but 1 in GNSSLoggingFormat, so casting between the two enums
                /// changes the meaning.
                /// </summary>
                Novatel = 0
            }

            [Guid( "9C5DD4D1-BB0F-4F5A-809F-C7680230B22A" ),
            ComVisible( true )]
            public enum GNSSLoggingFormat {
                Novatel = 1,
                AlrinorMeasurementDatabase = 2
            }

            [Guid( "89269AE9-3F00-4DE9-AA5A-3046ACA47B17" ),
            ComVisible( true )]
            public enum GNSSSystemFlag {
                Unknown = 0x0,
                GPS = 0x1,
                Glonass = 0x2,
                Galileo = 0x4,
                /// <summary>
                /// Alias with the same value 0x2 as Glonass; GPS | Glonass gives 0x3.
                /// </summary>
                GLONASS = Glonass
            }

            /// <summary>
            /// Byte constants instead of an enum; combining them with | yields an int, so
            /// (byte)(GPS_SATS_USED | GLONASS_SATS_USED) is 3.
            /// </summary>
            struct GNSSFlag {
                public const byte GPS_SATS_USED = 0x1;
                public const byte GLONASS_SATS_USED = 0x2;
            }

            struct AntennaContentFlag {
                public const byte L1_ANTENNA = 0x1;
                public const byte PHASE_CENTER_CORRECTIONS = 0x2;
            }

            struct IntervalFlag {
                public const byte STATIC = 0x1;
                public const byte INTERVAL_ENDS = 0x2;
                public const byte OBS_TIME_AVAILABLE = 0x4;
                /// <summary>
                /// Four distinct bits; all set together give 0x0F.
                /// </summary>
                public const byte GNSSINFO_AVAILABLE = 0x8;
            }

            enum MdbRecordType {
                /// <summary>
                /// Codes are sparse, so a record byte outside the list still casts but names no
                /// member; Enum.IsDefined tells the cases apart.
                /// </summary>
                Unknown = 0x0,
                Header = 0x65,
                Job = 0x66,
                System = 0x68,
                AntennaType = 0x6C,
                MovingAntennaHeight = 0x6D,
                DateTimePos = 0x6E,
                Initialization = 0x70,
                Point = 0x71,
                GPSEphemeris = 0x73,
                Observation = 0x78,
                GPSAlmanac = 0x79,
                IonosphereUTC = 0x7A,
                Page25_5 = 0x7B,
                Page25_4 = 0x7C,
                CanceledPoint = 0x7F,
                ObsLogRate = 0x80,
                Survey = 0x82,
                Interval = 0x83,
                GlonassAlmanac = 0x8C,
                GlonassEphemeris = 0x8D,
                GlonassClockInfo = 0x8E
            }

            enum MessageType {
                Unknown = 0x0,
                GPSEphemeris = 0x07,
                IonoUtc = 0x08,
                Version = 0x25,
                BestPosition = 0x2A,
                Observation = 0x2B,
                CutOffAngleGPS = 0x32,
                ReceiverStatus = 0x5D,
                ReceiverStatusEvent = 0x5E,
                PseudoRangeDOP = 0xAE,
                /// <summary>
                /// Values from here on exceed 0xFF, so these codes need the enum's int storage
                /// rather than a byte.
                /// </summary>
                GlonassAlmanac = 0x2CE,
                GlonassEphemeris = 0x2D3,
                CutOffAngleGlonass = 0x2DF,
                AntennaType = 0x47B,
                ChannelConfiguration = 0x47C
            }
        }
    }
};
