using System;
using System.Runtime.InteropServices;

namespace ALRINOR
{

    namespace Zeno.GNSS.Devices
    {
        /// <summary>
        /// Additional settings possible for a GNSS Device
        /// </summary>
        [Guid("EA06389F-04EC-433a-B79F-9F19859429F8"),
        ComVisible(true),
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        public interface IGNSSDevice : ISurveyDevice
        {
            /// <summary>
            /// Gets the sensor type of a GNSS device.
            /// </summary>
            GNSSSensorType SensorType { get; }

            /// <summary>
            /// Gets/sets the rover antenna.
            /// Note: Equivalent to the smart antenna used by all application software
            /// in a setup.
            /// </summary>
            IGNSSAntenna RoverAntenna { get; set; }

            /// <summary>
            /// Gets/sets the reference antenna.
            /// Note: Equivalent to the base antenna used by all application software
            /// in a setup.
            /// </summary>
            IGNSSAntenna ReferenceAntenna { get; set; }

            /// <summary>
            /// Gets all supported satellite systems.
            /// </summary>
            GNSSSystemFlag SupportedSatelliteSystems{ get; }


            /// <summary>
            /// Resets the GNSS device.
            /// </summary>
            void Reset();
        }
    };
};
