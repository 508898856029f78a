using System;
using System.Runtime.InteropServices;


namespace ALRINOR
{

    namespace Zeno
    {

        namespace GNSS.Devices
        {

            /// <summary>
            /// Representes the alrinor antenna configuration.
            /// </summary>
            [Guid( "AC448BD4-D517-4FD9-A46F-876E01F7BB6C" ),
            ComVisible( true )]
            public enum AlrinorAntennaConfigType
            {
                /// <summary>
                /// Antenna configuration undefined.
                /// </summary>
                Unknown = 0,
                /// <summary>
                /// Antenna configuration GPS only.
                /// </summary>
                GPSOnly = 100,
                /// <summary>
                /// Antenna configuration GPS and glonass.
                /// </summary>
                GPSAndGlonass = 101,
                GNSS_GS25_ANT_CONFIG = 102
            };

            /// <summary>
            /// Representes the additional functionality of ALRINOR smart antennas.
            /// </summary>
            [Guid( "3B2CC6FF-F8AC-43D2-9400-2800A6A423C2" ),
            ComVisible( true ),
            InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
            public interface IAlrinorAntennaConfiguration
            {
                /// <summary>
                /// Gets true if configuration type can be changed for the current device, otherwise false. 
                /// </summary>
                bool CanConfigureAntennaType { get; }

                /// <summary>
                /// Gets the current antenna configuration. 
                /// </summary>
                AlrinorAntennaConfigType AlrinorAntennaConfiguration { get; }

                /// <summary>
                /// Configures the antenna of a ALRINOR smart antenna.
                /// </summary>
                /// <param name="eType">Configuration type.</param>
                /// <param name="ulKey1">Key needed for configuration.</param>
                /// <param name="ulKey2">Identifier needed for configuration.</param>
                void ConfigureAlrinorAntenna( AlrinorAntennaConfigType eType, UInt32 ulKey1, UInt32 ulKey2 );
            }
        }
    }
};
