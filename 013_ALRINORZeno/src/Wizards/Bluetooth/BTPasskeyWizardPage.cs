/*
 * Wizard page that collects a Bluetooth passkey and pairs a device with it when the user moves
 * forward. SetObjects pulls the device and the realtime profile type out of the objects handed in
 * by the wizard, and the text box keeps the passkey field current. Deactivate with Next performs
 * the pairing and, for serial-port profiles, records and saves the device. The Wizard property
 * then builds a follow-up wizard whose only page shows the pairing outcome, so it must be read
 * after Deactivate.
 */
using System;
using System.Windows.Forms;
using System.Xml.Serialization;
using log4net;
using ALRINOR.Zeno.Connections.Bluetooth;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Controls;

namespace ALRINOR.Zeno.Wizards.Bluetooth
{
    class BTPasskeyWizardPage : Form, IWizardPage
    {
        public BTPasskeyWizardPage()
        {
            InitializeComponent();
        }

        [XmlIgnore]
        private static readonly ILog log = LogManager.GetLogger("ALRINOR.Zeno.Wizards.Bluetooth.BTDevicesWizardPage");

        private bool                            m_bConnected = false;
        private object[]                        m_arrObjects;
        private BluetoothDevice                 m_btDevice;
        private string                          m_strPasskey = "";
        /// <summary>
        /// Stays NTRIP_CLIENT when no IRealtimeProfile is among the objects.
        /// </summary>
        private RealtimeProfileType             m_eRealtimeProfileType = RealtimeProfileType.NTRIP_CLIENT;

        public IWizard Wizard
        {
            get
            {
                BTResultWizardPage resultPage = new BTResultWizardPage();
                resultPage.ConnectionSuccess = m_bConnected;
                // A new wizard is built on every read and passes on the same objects array this
                // page received.
                return new Wizard("", new IWizardPage[] { resultPage }, m_arrObjects);
            }
        }

        public IntPtr WindowHandle
        {
            // The page content lives in pnlPage, which the host reparents through Parent, so the
            // panel's handle is exposed rather than the form's.
            get { return this.pnlPage.Handle; }
        }

        public Control Parent
        {
            set { this.pnlPage.Parent = value; }
        }

        public bool HasWizard()
        {
            return true;
        }

        public void SetObjects(object[] arrObject)
        {
            m_arrObjects = arrObject;

            // Throws NullReferenceException if arrObject is null. A later BluetoothDevice replaces
            // an earlier one until the loop stops.
            foreach (object item in m_arrObjects)
            {
                if (item is BluetoothDevice)
                {
                    m_btDevice = (BluetoothDevice)item;
                }
                else
                {
                    if (item is IRealtimeProfile)
                    {
                        IRealtimeProfile realtimeProfile = (IRealtimeProfile)item;

                        m_eRealtimeProfileType = realtimeProfile.Type;
                    }

                    // Scanning stops at the first non-device item once a device is known and the
                    // profile type has moved off its default; any remaining items are ignored.
                    if ((m_btDevice != null) && (m_eRealtimeProfileType != RealtimeProfileType.NTRIP_CLIENT))
                    {
                        break;
                    }
                }
            }
        }

        public void Activate()
        {
        }

        public bool Deactivate(PageNavigationType eType)
        {
            if (eType == PageNavigationType.Next)
            {
                System.Windows.Forms.Cursor cursor = System.Windows.Forms.Cursor.Current;

                try
                {
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                    // A null m_btDevice throws here and lands in the catch, so a missing device is
                    // reported as not connected.
                    m_bConnected = m_btDevice.PairDevice(m_strPasskey);
                    log.Debug("Bluetooth Device paired: " + m_bConnected.ToString());

                    if ((m_bConnected) && (m_eRealtimeProfileType == RealtimeProfileType.SERIAL_PORT))
                    {
                        GNSSMeasurementEngine.PairedBluetoothDevicesManager.AddSerialPortDevice(m_btDevice);
                        GNSSMeasurementEngine.PairedBluetoothDevicesManager.Save();
                    }
                }
                catch (Exception ex)
                {
                    m_bConnected = false;

                    AppUtilities.LogError(log, ex);
                }
                finally
                {
                    System.Windows.Forms.Cursor.Current = cursor;
                }
            }

            // Navigation is not blocked: the page is left even when pairing fails, and the result
            // page reports the failure.
            return true;
        }

        private void tbxPasskey_TextChanged(object sender, EventArgs e)
        {
            m_strPasskey = this.tbxPasskey.Text;
        }

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BTPasskeyWizardPage));
            this.pnlPage = new PanelEx();
            this.lblPasskeyTitle = new System.Windows.Forms.Label();
            this.lblTitle = new System.Windows.Forms.Label();
            this.tbxPasskey = new TextBoxEx();
            this.lblPasskey = new System.Windows.Forms.Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Controls.Add(this.lblPasskeyTitle);
            this.pnlPage.Controls.Add(this.lblTitle);
            this.pnlPage.Controls.Add(this.tbxPasskey);
            this.pnlPage.Controls.Add(this.lblPasskey);
            this.pnlPage.Name = "pnlPage";
            // 
            // lblPasskeyTitle
            // 
            resources.ApplyResources(this.lblPasskeyTitle, "lblPasskeyTitle");
            this.lblPasskeyTitle.Name = "lblPasskeyTitle";
            // 
            // lblTitle
            // 
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            // 
            // tbxPasskey
            // 
            resources.ApplyResources(this.tbxPasskey, "tbxPasskey");
            this.tbxPasskey.Name = "tbxPasskey";
            this.tbxPasskey.TextChanged += new System.EventHandler(this.tbxPasskey_TextChanged);
            // 
            // lblPasskey
            // 
            resources.ApplyResources(this.lblPasskey, "lblPasskey");
            this.lblPasskey.Name = "lblPasskey";
            // 
            // BTPasskeyWizardPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "BTPasskeyWizardPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private PanelEx pnlPage;
        private System.Windows.Forms.Label lblPasskeyTitle;
        private TextBoxEx tbxPasskey;
        private System.Windows.Forms.Label lblPasskey;
        private System.Windows.Forms.Label lblTitle;
    }
}
