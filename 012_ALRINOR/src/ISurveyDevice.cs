using System;

using System.Runtime.InteropServices;

namespace ALRINOR
{
    namespace Zeno
    {
        /// <summary>
        /// Represents the interface of a survey device.
        /// </summary>
        [Guid( "C5A1A04D-8607-449b-9ED8-A21CC590ABFD" ),
         InterfaceType( ComInterfaceType.InterfaceIsIUnknown ),
         ComVisible( true )]
        public interface ISurveyDevice
        {
            /// <summary>
            /// Gets the device name of the survey device.
            /// </summary>
            String Name { get; }

            /// <summary>
            /// Gets/sets the survey devices virtual port.
            /// </summary>
            Ports.IVirtualPort Port { get; set; }

            /// <summary>
            /// Connects to the survey device.
            /// </summary>
            void Connect();

            /// <summary>
            /// Disconnects from the survey device.
            /// </summary>
            void Disconnect();

            /// <summary>
            /// Determines if the survey device is connected.
            /// </summary>
            /// <returns>True if survey device is connected, false otherwise.</returns>
            bool IsConnected();
        }
    }
};
