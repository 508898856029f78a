using System;
using System.Runtime.InteropServices;

namespace ALRINOR
{
    namespace Zeno
    {

        namespace GNSS
        {
            /// <summary>
            /// Represents the code of a GNSS antenna.
            /// </summary>
            [Guid( "66A99671-2F6C-429D-9DB4-6ED685E0DD3F" ),
            ComVisible( true )]
            public enum GNSSAntennaCode
            {
                /// <summary>
                /// Antenna code unknown.
                /// </summary>
                Invalid = -1,
                Unknown = 0x0,
                /// <summary>
                /// Antenna code AT501.
                /// </summary>
                AT501 = 0x06,
                /// <summary>
                /// Antenna code AT502.
                /// </summary>
                AT502 = 0x08,
                /// <summary>
                /// Antenna code AX1202GG.
                /// </summary>
                AX1202GG = 0x1C,
                /// <summary>
                /// Antenna code AX1203Plus.
                /// </summary>
                AX1203Plus = 0x3A,
                /// <summary>
                /// Antenna code AS05.
                /// </summary>
                AS05 = 0x4E,
                /// <summary>
                /// Antenna code AS10.
                /// </summary>
                AS10 = 0x51,
                /// <summary>
                /// Antenna code GS08.
                /// </summary>
                GS08 = 0x53,
                /// <summary>
                /// Antenna code GS0506.
                /// </summary>
                GS0506 = 0x5A,
                /// <summary>
                /// Antenna code GG02+.
                /// </summary>
                GG02plus = 0x6C,
                /// <summary>
                /// Antenna code GG03.
                /// </summary>
                GG03 = 0x83,
                /// <summary>
                /// Antenna code Helix.
                /// </summary>
                Helix = 0x84,
                /// <summary>
                /// SirfStar IV antenna code.
                /// </summary>
                SirfStarIV = 1000 // There is no specific code for an antenna used with a SiRF star device
            };

            /// <summary>
            /// Represents the type of a GNSS antenna.
            /// </summary>
            [Guid( "B51DAE04-1A18-468B-AF31-44884A3152F2" ),
            ComVisible( true )]
            public enum GNSSAntennaType
            {
                /// <summary>
                /// Antenna type unknown.
                /// </summary>
                Unknown = 0x0,
                /// <summary>
                /// Antenna type L1.
                /// </summary>
                L1 = 0x1,
                /// <summary>
                /// Antenna type L2.
                /// </summary>
                L2 = 0x2,
                /// <summary>
                /// L5 takes the next bit after L1 and L2, so the antenna types can be or-ed: L1 |
                /// L2 gives 0x3 and all three give 0x7. Because the enum is COM visible, these
                /// numbers are part of what COM clients see and should not be renumbered.
                /// </summary>
                L5 = 0x4
            };

            /// <summary>
            /// Represents the interface used to retrieve base information of a GNSS antenna.
            /// </summary>
            [Guid( "05838A06-F26E-4088-9D60-C39E06D63536" ),
            ComVisible( true ),
            InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
            public interface IGNSSAntenna // Represents an antene currently used by a GNSS device
            {
                /// <summary>
                /// Gets/sets the name of the GNSS antenna.
                /// </summary>
                String Name { get; set; }

                /// <summary>
                /// Gets/sets the IGS name of an antenna.
                /// </summary>
                String IGSName { get; set; }

                /// <summary>
                /// Gets/sets a description of the GNNS antenna.
                /// </summary>
                String Description { get; set; }

                /// <summary>
                /// Gets/sets the code of the GNSS antenna.
                /// </summary>
                GNSSAntennaCode Code { get; set; }

                /// <summary>
                /// Gets/sets the antenna type.
                /// </summary>
                GNSSAntennaType Type { get; set; }

                /// <summary>
                /// Gets/sets the horizontal antenna offset.
                /// </summary>
                double OffsetHz { get; set; }

                /// <summary>
                /// Gets/sets the vertical antenna offset.
                /// </summary>
                double OffsetV { get; set; }

                /// <summary>
                /// Sets the antenna offsets of a specified antenna type.
                /// </summary>
                /// <param name="Type">Type of antenna</param>
                /// <param name="Offsets">Antenna offset value</param>
                void SetOffsets( GNSSAntennaType Type, IGNSSAntennaOffsets Offsets );

                /// <summary>
                /// Gets the antenna offsets of a specified antenna type.
                /// </summary>
                /// <param name="Type">Type of antenna</param>
                /// <param name="Offsets">Antenna offset value</param>
                void GetOffsets( GNSSAntennaType Type, out IGNSSAntennaOffsets Offsets );
            }

            /// <summary>
            /// Interface used to get and set the phase correction values for a certain antenna type.
            /// </summary>
            interface IGNSSAntenna2
            {
                /// <summary>
                /// Gets the helper structure that is used to get and set PCVs.
                /// Since version 3.3 this active mechanism also supports the export 
                /// and import of antenna description files (ATX files).
                /// </summary>
                IGNSSPhaseCenterVariations PhaseCenterVariations { get; set; }
            }
        }
    }
}
