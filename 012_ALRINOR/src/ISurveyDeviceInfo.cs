using System;
using System.Runtime.InteropServices;

namespace ALRINOR
{

    namespace Zeno
    {
        /// <summary>
        /// Represents the interface used to access a survey device information.
        /// This interface provides access to static, non-changeable information of a survey device.
        /// </summary>
        [Guid( "3764DD87-1633-445F-89B5-601A6B66DD0C" ),
         InterfaceType( ComInterfaceType.InterfaceIsIUnknown ),
         ComVisible( true )]
        public interface ISurveyDeviceInfo
        {
            /// <summary>
            /// Gets the name of the survey device.
            /// </summary>
            String Name { get; }

            /// <summary>
            /// Gets the serial number of the survey device.
            /// </summary>
            String SerialNumber { get; }

            /// <summary>
            /// Gets the firmware version of the survey device.
            /// </summary>
            String FirmwareVersion { get; }
        }
    }
};
