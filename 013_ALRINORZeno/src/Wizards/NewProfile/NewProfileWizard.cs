using System;
using System.Collections.Generic;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;

namespace ALRINOR.Zeno.Wizards.NewProfile
{
    /// <summary>
    /// Adds a Settings object in front of the caller's objects so pages can share choices made
    /// earlier in the wizard.
    /// </summary>
    class NewProfileWizard : Wizard
    {
        internal class Settings
        {
            //Realtime source connection type
            public RealtimeSourceConnectionType SourceConnectionType;
            /// <summary>
            /// Defaults to a direct device connection unless a page changes it.
            /// </summary>
            public RealtimeDeviceConnectionType DeviceConnectionType = RealtimeDeviceConnectionType.Direct;
        }

        public NewProfileWizard()
        {
            Title = Resource.NewProfileWizardTitle;
            // Assigning Pages before any objects exist does not call SetObjects, because no object
            // array has been stored yet.
            Pages = new IWizardPage[] {new NewProfileWizardPage()};
        }

        public override void SetObjects(object[] arrObject)
        {
            //Prepend all arrays with a settings object which will be used to transfer the settings between different
            //pages.
            object[] arr = new object[arrObject.Length + 1];
            // Each call creates a fresh Settings, so a second SetObjects discards settings
            // collected so far. Example: 2 input objects give an array of 3 with Settings at index
            // 0.
            arr[0] = new Settings();
            arrObject.CopyTo(arr,1);
            base.SetObjects(arr);
        }
    }
}
