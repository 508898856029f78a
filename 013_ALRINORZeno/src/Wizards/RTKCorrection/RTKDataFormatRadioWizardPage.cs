/*
 * A wizard page that lets the user pick the RTK correction data format and the reference antenna
 * for a radio-connected realtime device. The constructor fills both combo boxes. SetObjects must
 * then receive the wizard's objects so the page can find the IRealtimeProfile, read its device's
 * source connection as a RadioConnection, and preset or lock the format by radio type. Each format
 * change adds or removes a shared "Automatic" antenna entry. Leaving with Next writes the format
 * and antenna name back to the connection's correction settings.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Wizards.RadioWizard;

#endregion

namespace ALRINOR.Zeno.Wizards.RTKCorrection
{
    internal class RTKDataFormatRadioWizardPage : Form, IWizardPage
    {
        #region Private Members

        /// <summary>
        /// Kept by SetObjects and handed unchanged to the follow-on wizard built by the Wizard
        /// property.
        /// </summary>
        private object[] m_arrObjects;

        private IRealtimeDevice  m_rtDevice;
        /// <summary>
        /// One instance with a null value is used for every Contains, Insert and Remove. Its null
        /// value makes Deactivate store an empty antenna name.
        /// </summary>
        private ListItem         m_lstItemAutomatic;
        private IRealtimeProfile m_rtProfile;
        /// <summary>
        /// Set only by the format combo's SelectedIndexChanged handler and written out by
        /// Deactivate.
        /// </summary>
        private RTKDataFormat    m_enRtkDataFormat;

        private System.ComponentModel.IContainer components;
        private ALRINOR.Zeno.Controls.PanelEx      pnlPage;
        private System.Windows.Forms.Label       lblTitle;
        private System.Windows.Forms.Label       lblRtkDataFormat;
        private System.Windows.Forms.ComboBox    cmbRtkDataFormat;
        private System.Windows.Forms.ComboBox    cmbRefAntenna;
        private System.Windows.Forms.Label       lblRefAntenna;

        #endregion

        #region Constructor / Destructor

        public RTKDataFormatRadioWizardPage()
        {
            InitializeComponent();

            try
            {	
                ALRINOR.Zeno.GNSS.EnumListItem[] arrRTKDataFormatListItems = ALRINOR.Zeno.GNSS.AppUtilities.GetRTKDataFormatListItems();

                foreach (ALRINOR.Zeno.GNSS.EnumListItem item in arrRTKDataFormatListItems)
                {
                    cmbRtkDataFormat.Items.Add(item);
                }

                // Added before the antennas, so it sits at index 0 and the initial selection below
                // picks it.
                m_lstItemAutomatic = new ListItem (null, "Automatic");
                if (!cmbRefAntenna.Items.Contains(m_lstItemAutomatic))
                {
                    cmbRefAntenna.Items.Add(m_lstItemAutomatic);
                }

                ALRINOR.Zeno.GNSS.ListItem[] arrRefAntsListItem = ALRINOR.Zeno.GNSS.AppUtilities.GetReferenceAntennaList();

                foreach (ALRINOR.Zeno.GNSS.ListItem item in arrRefAntsListItem)
                {
                    cmbRefAntenna.Items.Add(item);
                }

                // Setting the format index raises SelectedIndexChanged first. If the first format
                // is not eNovatelRTCMRTData, that handler removes "Automatic", so the next line
                // selects the first real antenna instead. Any exception here is swallowed, which
                // can leave the lists partly filled.
                cmbRtkDataFormat.SelectedIndex  = 0;
                cmbRefAntenna.SelectedIndex     = 0;
            }
            catch (System.Exception) //Exception coverage impossible/exception handling unspecified
            {
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RTKDataFormatRadioWizardPage));
            this.pnlPage          = new ALRINOR.Zeno.Controls.PanelEx();
            this.cmbRefAntenna    = new System.Windows.Forms.ComboBox();
            this.lblRefAntenna    = new System.Windows.Forms.Label();
            this.cmbRtkDataFormat = new System.Windows.Forms.ComboBox();
            this.lblRtkDataFormat = new System.Windows.Forms.Label();
            this.lblTitle         = new System.Windows.Forms.Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Controls.Add(this.cmbRefAntenna);
            this.pnlPage.Controls.Add(this.lblRefAntenna);
            this.pnlPage.Controls.Add(this.cmbRtkDataFormat);
            this.pnlPage.Controls.Add(this.lblRtkDataFormat);
            this.pnlPage.Controls.Add(this.lblTitle);
            this.pnlPage.Name = "pnlPage";
            // 
            // cmbRefAntenna
            // 
            resources.ApplyResources(this.cmbRefAntenna, "cmbRefAntenna");
            this.cmbRefAntenna.Name = "cmbRefAntenna";
            // 
            // lblRefAntenna
            // 
            resources.ApplyResources(this.lblRefAntenna, "lblRefAntenna");
            this.lblRefAntenna.Name = "lblRefAntenna";
            // 
            // cmbRtkDataFormat
            // 
            resources.ApplyResources(this.cmbRtkDataFormat, "cmbRtkDataFormat");
            this.cmbRtkDataFormat.Name = "cmbRtkDataFormat";
            this.cmbRtkDataFormat.SelectedIndexChanged += new System.EventHandler(this.cmbRtkDataFormat_SelectedIndexChanged);
            // 
            // lblRtkDataFormat
            // 
            resources.ApplyResources(this.lblRtkDataFormat, "lblRtkDataFormat");
            this.lblRtkDataFormat.Name = "lblRtkDataFormat";
            // 
            // lblTitle
            // 
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            // 
            // RTKDataFormatRadioWizardPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "RTKDataFormatRadioWizardPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Updates the stored format. "Automatic" is offered and selected only for
        /// eNovatelRTCMRTData; for any other format it is taken out of the antenna list.
        /// </summary>
        private void cmbRtkDataFormat_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            try
            {
                m_enRtkDataFormat = ALRINOR.Zeno.GNSS.AppUtilities.GetRTKDataFormatEnumValue((ALRINOR.Zeno.GNSS.EnumListItem) cmbRtkDataFormat.SelectedItem);

                bool bIsAutomaticInList = (cmbRefAntenna.Items.Contains(m_lstItemAutomatic));

                if (m_enRtkDataFormat == RTKDataFormat.eNovatelRTCMRTData)
                {
                    if (!bIsAutomaticInList)
                    {
                        // Inserted at the top so it stays first, matching the constructor's order.
                        cmbRefAntenna.Items.Insert(0, m_lstItemAutomatic);
                    }

                    cmbRefAntenna.SelectedItem = m_lstItemAutomatic;
                }
                else
                {
                    if (m_enRtkDataFormat != RTKDataFormat.eNovatelRTCMRTData)
                    {
                        if (bIsAutomaticInList)
                        {
                            cmbRefAntenna.Items.Remove(m_lstItemAutomatic);

                            // Removing the selected entry leaves no selection, so the first
                            // remaining antenna is chosen. If no antennas remain, setting index 0
                            // throws, and the catch below discards it.
                            if (cmbRefAntenna.SelectedIndex < 0)
                            {
                                cmbRefAntenna.SelectedIndex = 0;
                            }
                        }
                    }
                }
            }
            catch (System.Exception) //Exception coverage impossible/exception handling unspecified
            {
            }
        }
        #endregion

        #region IWizardPage interface implementation

        public IWizard Wizard
        {
            get
            {
                // A new Wizard is built on each read. It carries the same object array, so the
                // status page sees the same profile.
                return new Wizard("", new IWizardPage[] {new RadioConnectionStatusPage()}, m_arrObjects);
            }
        }

        public IntPtr WindowHandle
        {
            get
            {
                // Returns the inner panel's handle, not the form's. The page is hosted by
                // re-parenting this panel through Parent.
                return pnlPage.Handle;
            }
        }

        public System.Windows.Forms.Control Parent
        {
            set
            {
                pnlPage.Parent = value;
            }
        }

        public bool HasWizard()
        {
            return true;
        }

        public void SetObjects(object[] arrObject)
        {
            m_arrObjects = arrObject;

            // Every IRealtimeProfile in the array is processed, so the last one found sets the
            // fields. Radio types other than the three checked leave the format combo untouched.
            foreach (object obj in m_arrObjects)
            {
                if (obj is IRealtimeProfile)
                {
                    m_rtProfile = (IRealtimeProfile) obj;
                    m_rtDevice  = m_rtProfile.Device;

                    RadioConnection radioConnection = m_rtDevice.SourceConnection as RadioConnection;

                    if ((radioConnection.DeviceType == RadioDeviceType.Grx1200) || (radioConnection.DeviceType == RadioDeviceType.Grx1200Pro))
                    {
                        cmbRtkDataFormat.Enabled     = true;
                        // Assigning SelectedItem raises SelectedIndexChanged, which also updates
                        // m_enRtkDataFormat and the "Automatic" entry.
                        cmbRtkDataFormat.SelectedItem = AppUtilities.GetRTKDataFormatListItem(radioConnection.RealtimeCorrectionSettings.DataFormat);
                    }
                    else if (radioConnection.DeviceType == RadioDeviceType.Grx1200plusGNSS)
                    {
                        cmbRtkDataFormat.Enabled     = false;
                        // For this radio type the combo is disabled and fixed to the beacon data
                        // format.
                        cmbRtkDataFormat.SelectedItem = AppUtilities.GetRTKDataFormatListItem(AppUtilities.BeaconDataFormat);
                    }
                }
            }
        }

        public void Activate()
        {
        }

        /// <summary>
        /// Always returns true, so navigation is never blocked. Only Next commits settings; Back or
        /// other navigation leaves the connection unchanged.
        /// </summary>
        public bool Deactivate(PageNavigationType eType)
        {
            if (eType == PageNavigationType.Next)
            {
                try
                {
                    RadioConnection radioConnection = m_rtDevice.SourceConnection as RadioConnection;
                    radioConnection.RealtimeCorrectionSettings.DataFormat = m_enRtkDataFormat;

                    // Cleared first so that "Automatic", or any item whose value is not an
                    // IGNSSAntenna, leaves the name empty.
                    radioConnection.RealtimeCorrectionSettings.ReferenceAntennaName = "";
                    ListItem selectedItem                                           = (ListItem) cmbRefAntenna.SelectedItem;
                    IGNSSAntenna ant                                                = (selectedItem.Value as IGNSSAntenna);

                    if (ant != null)
                    {
                        radioConnection.RealtimeCorrectionSettings.ReferenceAntennaName = ant.Name;
                    }
                }
                catch (System.Exception) //Exception coverage impossible/exception handling unspecified
                {
                }
            }

            return true;
        }

        #endregion
    }
}
