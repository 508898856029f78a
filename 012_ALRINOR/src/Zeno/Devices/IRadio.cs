using System;
using System.Runtime.InteropServices;

namespace ALRINOR.Zeno.Devices
{
    /// <summary>
    /// Representes the interface used to configure radio communication of an RTK device.
    /// </summary>
    interface IRadio
    {
        /// <summary>
        /// Gets the globally unique id.
        /// </summary>
        Guid ID { get; }

        /// <summary>
        /// Gets/sets flag, if radio can be deleted by user.
        /// </summary>
        bool CanDelete{ get; set; }

        /// <summary>
        /// Gets/sets flag, if radio can be edited by user.
        /// </summary>
        bool IsReadOnly{ get; set; }

        /// <summary>
        /// Gets/sets the channel the radio will be running on.
        /// </summary>
        int RadioChannel { get; set; }

        /// <summary>
        /// Gets/sets the frequency the radio will be running onto.
        /// </summary>
        double Frequency { get; set; }

        /// <summary>
        /// Scans for available radios.
        /// </summary>
        void Scan(); // method
    }
}
