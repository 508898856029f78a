/*
 * Lets the user edit a radio real-time profile: the device type, the connection type, the RTK data
 * format and the reference antenna. SetObjects finds the IRealtimeProfile among the objects it is
 * given, caches the device's connections and selects the matching combo items. The
 * SelectedIndexChanged handlers then write each choice back into the profile's device, its
 * RadioConnection and the correction settings. Choosing CGR swaps the device for a CGRRadio, hides
 * the connection row and moves the lower rows up. The other types restore the row positions
 * captured in SetUIValues and bind a serial or Bluetooth connection through SetDeviceConnection.
 * The handlers depend on SetObjects having run; before that, null references are caught and
 * logged.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using ALRINOR.Zeno.Wizards;
using log4net;

using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Forms;
using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.Wizards.RadioWizard;
using ALRINOR.Zeno.Wizards.Bluetooth;
using ALRINOR.Zeno.Wizards.ComPort;
using ALRINOR.Zeno.Ports;


namespace ALRINOR.Zeno.Connections.Forms
{
    /// <summary>
    /// Class to display Radio properties
    /// </summary>
    internal class RadioPropertiesWizardPage : Form, IWizardPage
    {
        /// <summary>
        /// Shared by all instances; every exception caught by the handlers on this page is logged
        /// through it with AppUtilities.LogError.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger("ALRINOR.Zeno.Connections.Forms.BeaconPropertiesWizardPage");

        #region Designer Controls
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// All visible controls sit on this panel rather than on the form, and WindowHandle and the
        /// Parent setter expose the panel so a host can embed it alone.
        /// </summary>
        private PanelEx pnlPage;
        private Label lblConnection;
        private ComboBox cmbConnection;
        private ComboBox cmbRtkDataFormat;
        private Label lblRtkDataFormat;
        /// <summary>
        /// Clickable icon that opens the settings of whichever connection the device currently has,
        /// serial port or Bluetooth.
        /// </summary>
        private TransparentPictureBox tpxConn;
        private ComboBox cmbDevice;
        private Label lblDevice;
        private ComboBox cmbRefAntenna;
        private Label lblRefAntenna;
        /// <summary>
        /// Clickable icon that is visible only for the CGR device type, where it opens channel
        /// selection.
        /// </summary>
        private TransparentPictureBox tpxDevice;
        #endregion

        #region Private Member Variables
        /// <summary>
        /// Array of object
        /// </summary>
        private Object[] m_arrObjects;

        /// <summary>
        /// Reference Antenna Y lockation
        /// </summary>
        private int m_nRefAntennaYLoc;
        /// <summary>
        /// Data format Y location
        /// </summary>
        private int m_nDataFormatYLoc;
        /// <summary>
        /// List item to have the Automatic as a reference antenna
        /// </summary>
        private ListItem m_lstItemAutomatic;
        /// <summary>
        /// Realtime profile
        /// </summary>
        private IRealtimeProfile m_rtProfile;
        /// <summary>
        /// Radio connection
        /// </summary>
        private RadioConnection m_radioConnection;
        /// <summary>
        /// COM port connection
        /// </summary>
        private ComPortConnection m_comPortConnection;
        /// <summary>
        /// Blue tooth connection
        /// </summary>
        private BluetoothConnection m_bluetoothConnection;
        #endregion

        #region IWizardPage Records

        /// <summary>
        /// Gets the ownerwizard.
        /// </summary>
        public IWizard Wizard
        {
            get
            {
                // The page reports no owning wizard, in line with HasWizard returning false.
                return null;
            }
        }
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of RadioPropertiesWizardPage class
        /// </summary>
        public RadioPropertiesWizardPage()
        {
            InitializeComponent();
            // Runs after InitializeComponent because it reads the designer positions of the labels
            // and fills the combo boxes created there; the profile itself arrives later through
            // SetObjects.
            SetUIValues();
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Layout and texts come from the form's resources through ApplyResources; all controls are
        /// added to pnlPage, and each combo box and picture box is wired to its handler here.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RadioPropertiesWizardPage));
            this.pnlPage = new PanelEx();
            this.tpxDevice = new TransparentPictureBox();
            this.cmbRefAntenna = new ComboBox();
            this.tpxConn = new TransparentPictureBox();
            this.lblRefAntenna = new Label();
            this.cmbDevice = new ComboBox();
            this.lblDevice = new Label();
            this.cmbRtkDataFormat = new ComboBox();
            this.lblRtkDataFormat = new Label();
            this.cmbConnection = new ComboBox();
            this.lblConnection = new Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Controls.Add(this.tpxDevice);
            this.pnlPage.Controls.Add(this.cmbRefAntenna);
            this.pnlPage.Controls.Add(this.tpxConn);
            this.pnlPage.Controls.Add(this.lblRefAntenna);
            this.pnlPage.Controls.Add(this.cmbDevice);
            this.pnlPage.Controls.Add(this.lblDevice);
            this.pnlPage.Controls.Add(this.cmbRtkDataFormat);
            this.pnlPage.Controls.Add(this.lblRtkDataFormat);
            this.pnlPage.Controls.Add(this.cmbConnection);
            this.pnlPage.Controls.Add(this.lblConnection);
            this.pnlPage.Name = "pnlPage";
            this.pnlPage.ParentChanged += new EventHandler(this.pnlPage_ParentChanged);
            // 
            // tpxDevice
            // 
            resources.ApplyResources(this.tpxDevice, "tpxDevice");
            this.tpxDevice.Name = "tpxDevice";
            this.tpxDevice.Click += new EventHandler(this.tpxDevice_Click);
            // 
            // cmbRefAntenna
            // 
            resources.ApplyResources(this.cmbRefAntenna, "cmbRefAntenna");
            this.cmbRefAntenna.Name = "cmbRefAntenna";
            this.cmbRefAntenna.SelectedIndexChanged += new EventHandler(this.cmbRefAntenna_SelectedIndexChanged);
            // 
            // tpxConn
            // 
            resources.ApplyResources(this.tpxConn, "tpxConn");
            this.tpxConn.Name = "tpxConn";
            this.tpxConn.Click += new EventHandler(this.tpxConn_Click);
            // 
            // lblRefAntenna
            // 
            resources.ApplyResources(this.lblRefAntenna, "lblRefAntenna");
            this.lblRefAntenna.Name = "lblRefAntenna";
            // 
            // cmbDevice
            // 
            resources.ApplyResources(this.cmbDevice, "cmbDevice");
            this.cmbDevice.Name = "cmbDevice";
            this.cmbDevice.SelectedIndexChanged += new EventHandler(this.cmbDevice_SelectedIndexChanged);
            // 
            // lblDevice
            // 
            resources.ApplyResources(this.lblDevice, "lblDevice");
            this.lblDevice.Name = "lblDevice";
            // 
            // cmbRtkDataFormat
            // 
            resources.ApplyResources(this.cmbRtkDataFormat, "cmbRtkDataFormat");
            this.cmbRtkDataFormat.Name = "cmbRtkDataFormat";
            this.cmbRtkDataFormat.SelectedIndexChanged += new EventHandler(this.cmbRtkDataFormat_SelectedIndexChanged);
            // 
            // lblRtkDataFormat
            // 
            resources.ApplyResources(this.lblRtkDataFormat, "lblRtkDataFormat");
            this.lblRtkDataFormat.Name = "lblRtkDataFormat";
            // 
            // cmbConnection
            // 
            resources.ApplyResources(this.cmbConnection, "cmbConnection");
            this.cmbConnection.Name = "cmbConnection";
            this.cmbConnection.SelectedIndexChanged += new EventHandler(this.cmbConnection_SelectedIndexChanged);
            // 
            // lblConnection
            // 
            resources.ApplyResources(this.lblConnection, "lblConnection");
            this.lblConnection.Name = "lblConnection";
            // 
            // RadioPropertiesWizardPage
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "RadioPropertiesWizardPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Method to set the UI element values
        /// </summary>
        private void SetUIValues()
        {
            try
            {
                // The designer Y positions of the antenna and data-format rows are saved before
                // any handler moves them; cmbDevice_SelectedIndexChanged uses them to lay the rows
                // out again after the CGR layout has shifted them up.
                m_nRefAntennaYLoc = lblRefAntenna.Location.Y;
                m_nDataFormatYLoc = lblRtkDataFormat.Location.Y;
                tpxDevice.Image = Resource.Properties;
                tpxDevice.DisabledImage = Resource.DisabledProperties;
                tpxConn.Image = Resource.Properties;
                tpxConn.DisabledImage = Resource.DisabledProperties;

                // Device list order is UhfPlus, Beacon, CGR; SetObjects later selects an entry by
                // asking the same helper for the item of a device type.
                cmbDevice.Items.Add( AppUtilities.GetRadioDeviceTypeListItem(RadioDeviceType.UhfPlus));
                cmbDevice.Items.Add( AppUtilities.GetRadioDeviceTypeListItem(RadioDeviceType.Beacon));
                cmbDevice.Items.Add( AppUtilities.GetRadioDeviceTypeListItem(RadioDeviceType.CGR));

                // Only Bluetooth and serial port are offered, the two types SetDeviceConnection
                // handles; Bluetooth is index 0, which cmbDevice_SelectedIndexChanged uses as its
                // default.
                cmbConnection.Items.Add(AppUtilities.GetDeviceConnectionTypeListItem(RealtimeDeviceConnectionType.Bluetooth,RealtimeProfileType.RadioProfile));
                cmbConnection.Items.Add(AppUtilities.GetDeviceConnectionTypeListItem(RealtimeDeviceConnectionType.SerialPort, RealtimeProfileType.RadioProfile));
                EnumListItem[] lstRTKData = AppUtilities.GetRTKDataFormatListItems();
                foreach ( EnumListItem lstItemRTK in lstRTKData )
                {
                    cmbRtkDataFormat.Items.Add( lstItemRTK );
                }

                // One Automatic instance with a null value is kept in a field so the data-format
                // handler can insert and remove that same object; its null value makes the antenna
                // handler leave ReferenceAntennaName empty.
                m_lstItemAutomatic = new ListItem(null, "Automatic");
                if (!cmbRefAntenna.Items.Contains(m_lstItemAutomatic))
                {
                    cmbRefAntenna.Items.Add(m_lstItemAutomatic);
                }
                // The real antennas follow Automatic, so at this point Automatic sits at index 0.
                ListItem[] arrAntennaList = AppUtilities.GetReferenceAntennaList();
                foreach (ListItem lstRefAntenna in arrAntennaList)
                {
                    cmbRefAntenna.Items.Add(lstRefAntenna);
                }
            }
            catch (System.Exception ex)
            {
                // A failure while filling the lists is logged and the page still opens, possibly
                // with partly filled lists.
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Method to set device connection
        /// </summary>
        private void SetDeviceConnection()
        {
            try
            {
                // CGR devices keep whatever connection they already have, since the connection row
                // is hidden for them.
                if (m_rtProfile.Device is CGRRadio)
                {
                    return;
                }
                RealtimeDeviceConnectionType eDeviceConnType = AppUtilities.GetDeviceConnectionTypeEnumValue((EnumListItem)cmbConnection.SelectedItem);
                if (eDeviceConnType == RealtimeDeviceConnectionType.SerialPort)
                {
                    // Connections are cached per type, so going serial, then Bluetooth, then
                    // serial again puts back the same ComPortConnection with its edited settings
                    // instead of a new default one.
                    if (m_comPortConnection == null)
                    {
                        m_comPortConnection = new ComPortConnection();
                    }
                    m_rtProfile.Device.DeviceConnection = m_comPortConnection;
                }
                else if (eDeviceConnType == RealtimeDeviceConnectionType.Bluetooth)
                {
                    if (m_bluetoothConnection == null)
                    {
                        m_bluetoothConnection = new BluetoothConnection();
                    }
                    m_rtProfile.Device.DeviceConnection = m_bluetoothConnection;
                }
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }
        #endregion

        #region Events


        /// <summary>
        /// Event fired when tpxConn is clicked
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void tpxConn_Click(object sender, EventArgs e)
        {
            try
            {
                EditPropertiesWizardDialog editPropWizDlg = null;
                // The dialog chosen follows the connection now on the device, not the combo
                // selection; the two agree because each combo change rebinds the device through
                // SetDeviceConnection.
                IRealtimeDeviceConnection deviceConnection = m_rtProfile.Device.DeviceConnection;
                if (deviceConnection.Type == RealtimeDeviceConnectionType.SerialPort)
                {
                    ComPortSettingsWizardPage comPortSettingsDlg = new ComPortSettingsWizardPage();
                    ComPortConnection comPortConnection = (ComPortConnection)deviceConnection;
                    // The settings page edits a clone, so Cancel leaves the device's connection as
                    // it was; only OK installs the edited clone on the device and in the
                    // serial-port cache.
                    ComPortConnection comPortSettings = (ComPortConnection)comPortConnection.Clone();
                    comPortSettingsDlg.PortSettings = comPortSettings;
                    editPropWizDlg = new EditPropertiesWizardDialog(comPortSettingsDlg);
                    editPropWizDlg.Text = Resource.ComPortSettings;
                    if (editPropWizDlg.Run() == DialogResult.OK)
                    {
                        m_rtProfile.Device.DeviceConnection = comPortSettings;
                        m_comPortConnection = comPortSettings;
                    }
                }
                else if (deviceConnection.Type == RealtimeDeviceConnectionType.Bluetooth)
                {
                    BTDevicesWizardPage bluetoothSettingsDlg = new BTDevicesWizardPage();
                    // The Bluetooth page runs as a property page over the same object array this
                    // page received.
                    bluetoothSettingsDlg.IsPropertyPage = true;
                    bluetoothSettingsDlg.SetObjects(m_arrObjects);
                    editPropWizDlg = new EditPropertiesWizardDialog(bluetoothSettingsDlg);
                    editPropWizDlg.Text = Resource.RadioProperties;
                    if (editPropWizDlg.Run() == DialogResult.OK)
                    {
                        // On OK the device gets the cached Bluetooth connection object; no new
                        // object is taken from the dialog here.
                        m_rtProfile.Device.DeviceConnection = m_bluetoothConnection;
                    }
                }
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Event fired when tpxDevice is clicked
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void tpxDevice_Click(object sender, EventArgs e)
        {
            try
            {
                // Only CGR has device properties here; the channel page gets the shared object
                // array, and the result of Run is not used by this page.
                if (m_radioConnection.DeviceType == RadioDeviceType.CGR)
                {
                    RadioChannelSelectionWizardPage radChanSelDlg = new RadioChannelSelectionWizardPage();
                    radChanSelDlg.SetObjects(m_arrObjects);
                    EditPropertiesWizardDialog editPropWizDlg = new EditPropertiesWizardDialog(radChanSelDlg);
                    editPropWizDlg.Text = Resource.RadioProperties;
                    editPropWizDlg.Run();
                }
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Event fired when selected index of cmbConnection is changed
        /// </summary>
        /// <param name="sender">Source of the event</param>
        /// <param name="e">Event arguments</param>
        private void cmbConnection_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Rebinds the device to the cached connection object for the newly chosen type.
            SetDeviceConnection();
        }

        /// <summary>
        /// Event fired when selected index of cmbRtkDataFormat changed
        /// </summary>
        /// <param name="sender">Source of the event</param>
        /// <param name="e">Event arguments</param>
        private void cmbRtkDataFormat_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                RTKDataFormat rtkFormat = AppUtilities.GetRTKDataFormatEnumValue((EnumListItem)cmbRtkDataFormat.SelectedItem);
                // The format is written only once SetObjects has supplied the radio connection;
                // the antenna list is adjusted either way.
                if (m_radioConnection != null)
                {
                    m_radioConnection.RealtimeCorrectionSettings.DataFormat = rtkFormat;
                }

                // Checked once before branching, so Insert and Remove are applied only when needed
                // and Automatic never appears twice.
                bool bContains = cmbRefAntenna.Items.Contains(m_lstItemAutomatic);
                // Automatic is offered only with LRK. For example, switching to LRK inserts
                // Automatic at index 0 and selects it, which through the antenna handler clears
                // ReferenceAntennaName; switching to any other format removes it again.
                if (rtkFormat == RTKDataFormat.LRK)
                {
                    if (!bContains) cmbRefAntenna.Items.Insert(0, m_lstItemAutomatic);
                    cmbRefAntenna.SelectedItem = m_lstItemAutomatic;
                }
                else if ( rtkFormat != RTKDataFormat.LRK )
                {
                    // update ref antenna 
                    if (bContains)
                    {
                        cmbRefAntenna.Items.Remove(m_lstItemAutomatic);
                        // Removing the selected Automatic leaves SelectedIndex at -1, so the first
                        // remaining antenna is selected, which fires the antenna handler to store
                        // its name.
                        if (cmbRefAntenna.SelectedIndex < 0)
                        {
                            cmbRefAntenna.SelectedIndex = 0;
                        }
                    }
                }
                
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Event fired when selected index of cmbDevice is changed
        /// </summary>
        /// <param name="sender">Source of the event</param>
        /// <param name="e">Event arguments</param>
        private void cmbDevice_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Stored first, because the branches below and tpxDevice_Click all read
                // m_radioConnection.DeviceType.
                m_radioConnection.DeviceType = AppUtilities.GetRadioDeviceTypeEnumValue((EnumListItem)cmbDevice.SelectedItem);
                IRealtimeDeviceConnection deviceConnection = m_rtProfile.Device.DeviceConnection;
                if ( m_radioConnection.DeviceType == RadioDeviceType.CGR )
                {
                    cmbConnection.Visible = false;
                    lblConnection.Visible = false;
                    tpxConn.Visible = false;
                    tpxDevice.Visible = true;
                    // CGR hides the connection row, so the data-format row takes the connection
                    // row's Y and the antenna row takes the saved data-format Y, leaving no gap.
                    lblRtkDataFormat.Location = new Point(lblRtkDataFormat.Location.X, lblConnection.Location.Y);
                    cmbRtkDataFormat.Location = new Point(cmbRtkDataFormat.Location.X, lblConnection.Location.Y);
                    lblRefAntenna.Location = new Point(lblRefAntenna.Location.X, m_nDataFormatYLoc);
                    cmbRefAntenna.Location = new Point(cmbRefAntenna.Location.X, m_nDataFormatYLoc);
                    // The device object is replaced only when its type does not match, so choosing
                    // CGR again keeps the existing CGRRadio and its settings.
                    if (!(m_rtProfile.Device is CGRRadio))
                    {
                        m_rtProfile.Device = new CGRRadio();
                    }
                }
                else
                {
                    cmbConnection.Visible = true;
                    lblConnection.Visible = true;
                    tpxConn.Visible = true;
                    tpxDevice.Visible = false;
                    // Puts both rows back at the designer positions saved in SetUIValues.
                    lblRtkDataFormat.Location = new Point(lblRtkDataFormat.Location.X, m_nDataFormatYLoc);
                    cmbRtkDataFormat.Location = new Point(cmbRtkDataFormat.Location.X, m_nDataFormatYLoc);
                    lblRefAntenna.Location = new Point(lblRefAntenna.Location.X, m_nRefAntennaYLoc);
                    cmbRefAntenna.Location = new Point(cmbRefAntenna.Location.X, m_nRefAntennaYLoc);

                    cmbConnection.Visible = true;
                    lblConnection.Visible = true;
                    tpxDevice.Visible = false;

                    if (m_radioConnection.DeviceType == RadioDeviceType.UhfPlus)
                    {
                        // UhfPlus uses a plain Radio; an existing Radio is kept and only a Beacon
                        // or CGR device is replaced.
                        if (m_rtProfile.Device is BeaconRadio || m_rtProfile.Device is CGRRadio)
                        {
                            m_rtProfile.Device = new Radio();
                        }
                        cmbRtkDataFormat.Enabled = true;
                    }
                    else if (m_radioConnection.DeviceType == RadioDeviceType.Beacon)
                    {
                        if (!(m_rtProfile.Device is BeaconRadio))
                        {
                            m_rtProfile.Device = new BeaconRadio();
                        }
                        // Beacon disables the format combo and selects the beacon format, which
                        // fires cmbRtkDataFormat_SelectedIndexChanged to write that format and
                        // update the antenna list.
                        cmbRtkDataFormat.Enabled = false;
                        
                        // always set to beacon, when we switch to beacon
                        cmbRtkDataFormat.SelectedItem = AppUtilities.GetRTKDataFormatListItem(AppUtilities.BeaconDataFormat);
                    }

                    // With no connection type selected, index 0 (Bluetooth) is chosen; that
                    // selection change fires cmbConnection_SelectedIndexChanged.
                    if ( cmbConnection.SelectedIndex < 0 )
                    {
                        cmbConnection.SelectedIndex = 0;
                    }

                    // Called explicitly because the device object may just have been replaced
                    // while the combo selection stayed the same, in which case no selection event
                    // would attach the connection.
                    SetDeviceConnection();
                }

                // Runs for every device type, so a newly created device also gets this page's
                // RadioConnection as its source.
                m_rtProfile.Device.SourceConnection = m_radioConnection;
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Event fired when selected index of cmbRefAntenna is changed
        /// </summary>
        /// <param name="sender">Source of the event</param>
        /// <param name="e">Event arguments</param>
        private void cmbRefAntenna_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Cleared first, so Automatic (null value) or any other non-antenna item leaves an
                // empty name; only an IGNSSAntenna value sets one.
                m_radioConnection.RealtimeCorrectionSettings.ReferenceAntennaName = "";
                // With nothing selected this item is null, reading Value throws, and the logged
                // exception leaves the name cleared.
                ListItem lstItemAntenna = (ListItem)cmbRefAntenna.SelectedItem;
                IGNSSAntenna antenna = lstItemAntenna.Value as IGNSSAntenna;
                if (antenna != null)
                {
                    m_radioConnection.RealtimeCorrectionSettings.ReferenceAntennaName = antenna.Name;
                }
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Event fired when parent is changed for pnlPage
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void pnlPage_ParentChanged(object sender, EventArgs e)
        {
            try
            {
                // The panel's parent is the host container and its grandparent is the window whose
                // title is set; both levels are checked because the panel may not be placed yet or
                // may be detached.
                if (pnlPage.Parent != null && pnlPage.Parent.Parent != null)
                {
                    pnlPage.Parent.Parent.Text = Resource.RadioConnSettings;
                }
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }
        #endregion

        #region IWizardPage methods
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Gets handle to page
        /// </summary>
        public IntPtr WindowHandle
        {
            // Returns the panel's handle, not the form's, because only the panel is embedded;
            // reading Handle creates it if it does not exist yet.
            get { return pnlPage.Handle; }
        }

        /// <summary>
        /// Sets the parent of the page
        /// </summary>
        public new Control Parent
        {
            // Hides Control.Parent with a setter only: assigning moves pnlPage into the host and
            // fires pnlPage_ParentChanged, while the form itself keeps its parent.
            set { pnlPage.Parent = value; }
        }

        /// <summary>
        /// Returns true if Wizard
        /// </summary>
        /// <returns>True if it has wizard</returns>
        public bool HasWizard()
        {
            return false;
        }

        /// <summary>
        /// Sets objects in the page
        /// </summary>
        /// <param name="arrObject">array of objects to store</param>
        public void SetObjects(Object[] arrObject)
        {
            m_arrObjects = arrObject;
            // Each IRealtimeProfile in the array is loaded in turn, so with several profiles the
            // last one is the one the page edits.
            foreach (Object obj in m_arrObjects)
            {
                if (obj is IRealtimeProfile)
                {
                    m_rtProfile = (IRealtimeProfile)obj;
                    IRealtimeDevice radioDevice = m_rtProfile.Device;
                    IRealtimeDeviceConnection deviceConnection = radioDevice.DeviceConnection;
                    // A source connection that is not a RadioConnection throws
                    // InvalidCastException, which this method does not catch.
                    m_radioConnection = (RadioConnection)radioDevice.SourceConnection;
                    // The cache field is filled before the combo selection, so the handler this
                    // selection fires rebinds the same connection object instead of creating a new
                    // one.
                    switch (deviceConnection.Type)
                    {
                        case RealtimeDeviceConnectionType.SerialPort:
                            m_comPortConnection = (ComPortConnection)deviceConnection;
                            cmbConnection.SelectedItem = AppUtilities.GetDeviceConnectionTypeListItem(RealtimeDeviceConnectionType.SerialPort, RealtimeProfileType.RadioProfile);
                            break;
                        case RealtimeDeviceConnectionType.Bluetooth:
                            m_bluetoothConnection = (BluetoothConnection)deviceConnection;
                            cmbConnection.SelectedItem = AppUtilities.GetDeviceConnectionTypeListItem(RealtimeDeviceConnectionType.Bluetooth, RealtimeProfileType.RadioProfile);
                            break;
                    }

                    // The device is selected after the connection, because the device handler
                    // reads cmbConnection and may call SetDeviceConnection with it.
                    // The antenna name is read before the device and the data format are selected,
                    // because their handlers can change the antenna selection, and
                    // cmbRefAntenna_SelectedIndexChanged then rewrites ReferenceAntennaName.
                    string strRefAntenna = m_radioConnection.RealtimeCorrectionSettings.ReferenceAntennaName;
                    cmbDevice.SelectedItem = AppUtilities.GetRadioDeviceTypeListItem(m_radioConnection.DeviceType);
                    // Selected after the device, so for a Beacon the stored format replaces the
                    // beacon format the device handler chose, even though the combo is then
                    // disabled.
                    cmbRtkDataFormat.SelectedItem = AppUtilities.GetRTKDataFormatListItem(m_radioConnection.RealtimeCorrectionSettings.DataFormat);
                    cmbRefAntenna.SelectedItem = AppUtilities.GetReferenceAntennaListItem(strRefAntenna);
                }
            }
        }

        /// <summary>
        /// Method to called when Activate event fired
        /// </summary>
        public void Activate()
        {
        }

        /// <summary>
        /// Method to called when Deactivate event fired
        /// </summary>
        /// <param name="eType">Page navigation type</param>
        /// <returns>true if page can be closed else false </returns>
        public bool Deactivate(PageNavigationType eType)
        {
            // No validation: leaving this page is never blocked.
            return true;
        }
        #endregion
    }
}
