using System;
using System.Windows.Forms;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Wizards.NewProfile;

namespace ALRINOR.Zeno.Wizards.RadioWizard
{
    /// <summary>
    /// Lets the user choose a radio device type, then builds the matching device and radio
    /// connection on the profile.
    /// </summary>
    internal class RadioSelectionWizardPage : Form, IWizardPage
    {
        object[] m_arrObjects;                          //!< Objects received by the wizard

        IRealtimeProfile m_rtProfile = null;            //!< Reference to current profile object
        RadioDeviceType m_eRadioDevType;                //!< Selected radio device type;

        private System.ComponentModel.IContainer components = null;
        private ALRINOR.Zeno.Controls.PanelEx pnlPage;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.ListBox lbxRadioDevices;
        private System.Windows.Forms.Label lblMsg;

#region IWizardPage
        /// <summary>
        /// Return a reference to the subwizard.
        /// </summary>
        public IWizard Wizard
        {
            get
            {
                IWizardPage[] pages = null;

                // The subwizard depends on the chosen type: PG and GB continue with connection
                // type selection, CGR with channel selection; any other value gives a wizard with
                // null pages.
                if (m_eRadioDevType == RadioDeviceType.PG)
                {
                    pages = new IWizardPage[] {new ConnectionTypeWizardPage()};
                }
                else if (m_eRadioDevType == RadioDeviceType.GB)
                {
                    pages = new IWizardPage[] { new ConnectionTypeWizardPage() };
                }
                else if (m_eRadioDevType == RadioDeviceType.CGR)
                {
                    pages = new IWizardPage[] { new RadioChannelSelectionWizardPage() };
                }

                // The same object array is passed on, so subpages share the profile and the
                // Settings object.
                return new Wizard(string.Empty, pages, m_arrObjects);
            }
        }

        /// <summary>
        /// Return the HWND for relocating the window
        /// </summary>
        public IntPtr WindowHandle
        {
            get
            {
                return this.pnlPage.Handle;
            }
        }

        /// <summary>
        /// Set the parent wizard page.
        /// </summary>
        public System.Windows.Forms.Control Parent
        {
            set { pnlPage.Parent = value; }
        }

        /// <summary>
        /// Function to return true if the wizard page has a reference to an subwizard.
        /// </summary>
        /// <returns>True if there is an wizard</returns>
        public bool HasWizard()
        {
            // Always reports a subwizard, even when Wizard would return one with no pages.
            return true;
        }

        /// <summary>
        /// Function to set additional data, which are received by the current active wizard page and 
        /// transmitted to subwizards
        /// </summary>
        /// <param name="arrObject">Object array</param>
        public void SetObjects(object[] arrObject)
        {
            m_arrObjects = arrObject;
            
            //Search for the realtime profile to be used.
            foreach (object o in m_arrObjects)
            {
                // Only the first profile found is used; later ones in the array are ignored.
                if (o is IRealtimeProfile)
                {
                    m_rtProfile = (IRealtimeProfile)o;
                    if (m_rtProfile.Device != null && m_rtProfile.Device.SourceConnection != null)
                    {
                        RadioConnection radioConnection = m_rtProfile.Device.SourceConnection as RadioConnection;
                        if (radioConnection != null)
                        {
                            m_eRadioDevType = radioConnection.DeviceType;
                            // Preselects the list entry matching the existing connection so
                            // editing a profile shows its current radio type.
                            lbxRadioDevices.SelectedItem = AppUtilities.GetRadioDeviceTypeListItem(m_eRadioDevType);
                        }
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// Function to activate the page. 
        /// Raised if this page is called
        /// </summary>
        public void Activate(){}

        /// <summary>
        /// Function to deactivate the page. 
        /// Raised if this page is left (passed to the nect wizard page or
        /// if the wizard is closed).
        /// </summary>
        /// <param name="eType">Direction of the wizard if the page is left.</param>
        /// <returns>"True" if the page data are correct.</returns>
        public bool Deactivate(PageNavigationType eType)
        {
            if (eType == PageNavigationType.Next)
            {
                try
                {
                    // Reads the list again instead of relying on the field, since the selection
                    // may not have raised the change event.
                    m_eRadioDevType = AppUtilities.GetRadioDeviceTypeEnumValue(((EnumListItem)lbxRadioDevices.SelectedItem));
                    
                    if (m_eRadioDevType == RadioDeviceType.PG)
                    {
                        // A new device object replaces any existing one, so previous device
                        // settings on the profile are not kept.
                        m_rtProfile.Device = new Radio();
                    }
                    else if (m_eRadioDevType == RadioDeviceType.GB)
                    {
                        m_rtProfile.Device = new BeaconRadio();
                    }
                    else if (m_eRadioDevType == RadioDeviceType.CGR)
                    {
                        m_rtProfile.Device = new CGRRadio();
                    }
                    
                    // Connection is always rebuilt with the chosen type so the profile's device
                    // and connection stay in step.
                    RadioConnection conn = new RadioConnection();
                    conn.DeviceType = m_eRadioDevType;
                    m_rtProfile.Device.SourceConnection = conn;
                }
                catch {}
            }
            // Navigation always proceeds; failures while building the device are swallowed, so the
            // profile may be left unchanged.
            return true;
        }
#endregion

        //***************************************************
        //
        // Constructor 
        //
        //***************************************************
        public RadioSelectionWizardPage()
        {
            InitializeComponent();

            try
            {
                //NOTE: the order of these items cannot be changed since these 
                //      are saved in profile files and will
                //      cause data corruption if changed.
                lbxRadioDevices.Items.Add(AppUtilities.GetRadioDeviceTypeListItem(RadioDeviceType.PG));
                // Entries are added in the same fixed order as RadioDeviceType so stored profile
                // values keep mapping to the right entry.
                lbxRadioDevices.Items.Add(AppUtilities.GetRadioDeviceTypeListItem(RadioDeviceType.GB));
                lbxRadioDevices.Items.Add(AppUtilities.GetRadioDeviceTypeListItem(RadioDeviceType.CGR));
                // Starts with the first type selected so Deactivate never reads an empty selection
                // on a new profile.
                lbxRadioDevices.SelectedIndex = 0;
            }
            catch (Exception)
            {
            }
          
        }

        /// <summary>
        /// SelectedIndexChanged event handler for the list of radio devices.
        /// </summary>
        private void lbxRadioDevices_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Keeps the field in sync so the Wizard property builds the subwizard for the type
                // currently shown.
                m_eRadioDevType = AppUtilities.GetRadioDeviceTypeEnumValue(((EnumListItem)lbxRadioDevices.SelectedItem));
            }
            catch{}
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RadioSelectionWizardPage));
            this.pnlPage = new ALRINOR.Zeno.Controls.PanelEx();
            this.lblMsg = new System.Windows.Forms.Label();
            this.lbxRadioDevices = new System.Windows.Forms.ListBox();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            this.pnlPage.Controls.Add(this.lblMsg);
            this.pnlPage.Controls.Add(this.lbxRadioDevices);
            this.pnlPage.Controls.Add(this.lblTitle);
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Name = "pnlPage";
            // 
            // lblMsg
            // 
            resources.ApplyResources(this.lblMsg, "lblMsg");
            this.lblMsg.Name = "lblMsg";
            // 
            // lbxRadioDevices
            // 
            resources.ApplyResources(this.lbxRadioDevices, "lbxRadioDevices");
            this.lbxRadioDevices.Name = "lbxRadioDevices";
            this.lbxRadioDevices.SelectedIndexChanged += new System.EventHandler(this.lbxRadioDevices_SelectedIndexChanged);
            // 
            // lblTitle
            // 
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            // 
            // RadioSelectionWizardPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "RadioSelectionWizardPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        
    }


}
