using System;
using System.Runtime.InteropServices;

using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Ports;

namespace ALRINOR.Zeno.Devices
{
    /// <summary>
    /// Representes the interface used to configure internet communication of a mobile phone.
    /// </summary>
    interface IMobilePhone
    {
        /// <summary>
        /// Gets the globally unique id of the phone.
        /// </summary>
        Guid ID { get; }

        /// <summary>
        /// Gets/sets flag, if mobile phone can be deleted by user.
        /// </summary>
        bool CanDelete{ get; set; }

        /// <summary>
        /// Gets/sets flag, if mobile phone can be edited by user.
        /// </summary>
        bool IsReadOnly{ get; set; }

        /// <summary>
        /// Gets/sets the AT commands for the modem to interact with mobile phone.
        /// </summary>
        ATCommands Commands { get; set; }

        /// <summary>
        /// Gets/sets the communication settings.
        /// </summary>
        Ports.ComPortConnection CommunicationSettings { get; set; }

        /// <summary>
        /// Gets/sets the device type used for RTK communication.
        /// </summary>
        RealtimeDeviceType DeviceType { get; set; }

        /// <summary>
        /// Gets/sets the PIN of the mobile phone.
        /// </summary>
        String PIN { get; set; }

        /// <summary>
        /// Gets/sets the PUK of the mobile phone.
        /// </summary>
        String PUK { get; set; }
    };
}
