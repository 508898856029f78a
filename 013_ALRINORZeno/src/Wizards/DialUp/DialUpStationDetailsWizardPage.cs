namespace ALRINOR.Zeno.Wizards.DialUp
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using ALRINOR.Zeno.Controls;
    using ALRINOR.Zeno.Devices;
    using ALRINOR.Zeno.GNSS;
    using ALRINOR.Zeno.GNSS.Realtime;
    using ALRINOR.Zeno.Wizards.RTKCorrection;
    using log4net;

    /// <summary>
    /// This class is used to display the dial-up station details page.
    /// </summary>
    internal class DialUpStationDetailsWizardPage : Form, IWizardPage
    {
        #region Constant Declaration
        /// <summary>
        /// Represents Analog
        /// </summary>
        private const string c_strAnalog = "Analog";
        /// <summary>
        /// Represents ISDN v.110
        /// </summary>
        private const string c_strIsdn110 = "ISDN v.110";
        /// <summary>
        /// Represents ISDN v.120
        /// </summary>
        private const string c_strIsdn120 = "ISDN v.120";
        #endregion

        #region Member Variable Declaration
        /// <summary>
        /// Represents the components
        /// </summary>
        private IContainer components;
        /// <summary>
        /// Represents the pnlPage
        /// </summary>
        private PanelEx pnlPage;
        /// <summary>
        /// Represents the TitleLabel
        /// </summary>
        private Label lblTitle;
        /// <summary>
        /// Represents the NameLabel
        /// </summary>
        private Label lblName;
        /// <summary>
        /// Represents the NumberLabel
        /// </summary>
        private Label lblNumber;
        /// <summary>
        /// Represents the ProtocolLabel
        /// </summary>
        private Label lblProtocol;
        /// <summary>
        /// Represents the tbxStationName
        /// </summary>
        private TextBoxEx tbxStationName;
        /// <summary>
        /// Represents the Number
        /// </summary>
        private TextBoxEx tbxNumber;
        /// <summary>
        /// Represents the Protocol
        /// </summary>
        private ComboBox cmbProtocol;
        /// <summary>
        /// Represents the SendUserIdCheckBox
        /// </summary>
        private CheckBox chbSendUserId;
        /// <summary>
        /// Represents the tbxPassword
        /// </summary>
        private TextBoxEx tbxPassword;
        /// <summary>
        /// Represents the tbxUserId
        /// </summary>
        private TextBoxEx tbxUserId;
        /// <summary>
        /// Represents the lblPassword
        /// </summary>
        private Label lblPassword;
        /// <summary>
        /// Represents the lblUserId
        /// </summary>
        private Label lblUserId;
        /// <summary>
        /// Represents the cmbDataRate
        /// </summary>
        private ComboBox cmbDataRate;
        /// <summary>
        /// Represents the Data Rate Label.
        /// </summary>
        private Label lblDataRate;
        /// <summary>
        /// Represents the bps label
        /// </summary>
        private Label lblBps;
        /// <summary>
        /// Represents the array of objects
        /// </summary>
        private object[] m_arrObjects;
        /// <summary>
        /// Represents the Name before edit.
        /// </summary>
        private string m_strNameBeforeEdit;
        /// <summary>
        /// Holds an instance of <see cref="DialUpStation"/>.
        /// </summary>
        private DialUpStation m_dialUpStation = new DialUpStation();
        /// <summary>
        /// Defines the type of connection (Internet/RTK).
        /// </summary>
        private RealtimeSourceConnectionType m_eSourceConnType = RealtimeSourceConnectionType.IP;
        /// <summary>
        /// Represents the type of device (Rover/Base) connection.
        /// </summary>
        private RealtimeDeviceConnectionType m_eDeviceConnType = RealtimeDeviceConnectionType.Internal;
        /// <summary>
        /// Holds a reference to the realtime device.
        /// </summary>
        private IRealtimeDevice m_rtDevice = null;
        /// <summary>
        /// Represents the data rate selected index changed event handler.
        /// </summary>
        private EventHandler m_evhDataRateSelIndexChanged = null;
        /// <summary>
        /// Represents the logger.
        /// </summary>
        private static ILog log = LogManager.GetLogger("ALRINOR.Zeno.Wizards.DialUp.DialUpStationDetailsWizardPage");
        #endregion

        /// <summary>
        /// Releases the resources used by this instance of the <see cref="DialUpStationDetailsWizardPage"/> class.
        /// </summary>
        /// <param name="disposing">Used to indicate if the resources have been completely disposed.</param>
        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on an explicit dispose, not during
            // finalization.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// method to initialize the components
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(DialUpStationDetailsWizardPage));
            this.pnlPage = new PanelEx();
            this.lblBps = new Label();
            this.cmbDataRate = new ComboBox();
            this.lblDataRate = new Label();
            this.tbxPassword = new TextBoxEx();
            this.tbxUserId = new TextBoxEx();
            this.lblPassword = new Label();
            this.lblUserId = new Label();
            this.chbSendUserId = new CheckBox();
            this.cmbProtocol = new ComboBox();
            this.tbxNumber = new TextBoxEx();
            this.tbxStationName = new TextBoxEx();
            this.lblProtocol = new Label();
            this.lblNumber = new Label();
            this.lblName = new Label();
            this.lblTitle = new Label();
            this.pnlPage.SuspendLayout();
            base.SuspendLayout();
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Controls.Add(this.lblBps);
            this.pnlPage.Controls.Add(this.cmbDataRate);
            this.pnlPage.Controls.Add(this.lblDataRate);
            this.pnlPage.Controls.Add(this.tbxPassword);
            this.pnlPage.Controls.Add(this.tbxUserId);
            this.pnlPage.Controls.Add(this.lblPassword);
            this.pnlPage.Controls.Add(this.lblUserId);
            this.pnlPage.Controls.Add(this.chbSendUserId);
            this.pnlPage.Controls.Add(this.cmbProtocol);
            this.pnlPage.Controls.Add(this.tbxNumber);
            this.pnlPage.Controls.Add(this.tbxStationName);
            this.pnlPage.Controls.Add(this.lblProtocol);
            this.pnlPage.Controls.Add(this.lblNumber);
            this.pnlPage.Controls.Add(this.lblName);
            this.pnlPage.Controls.Add(this.lblTitle);
            this.pnlPage.Name = "pnlPage";
            resources.ApplyResources(this.lblBps, "lblBps");
            this.lblBps.Name = "lblBps";
            resources.ApplyResources(this.cmbDataRate, "cmbDataRate");
            this.cmbDataRate.Name = "cmbDataRate";
            resources.ApplyResources(this.lblDataRate, "lblDataRate");
            this.lblDataRate.Name = "lblDataRate";
            resources.ApplyResources(this.tbxPassword, "tbxPassword");
            this.tbxPassword.Name = "tbxPassword";
            this.tbxPassword.TextChanged += new EventHandler(this.tbxPassword_TextChanged);
            resources.ApplyResources(this.tbxUserId, "tbxUserId");
            this.tbxUserId.Name = "tbxUserId";
            this.tbxUserId.TextChanged += new EventHandler(this.tbxUserId_TextChanged);
            resources.ApplyResources(this.lblPassword, "lblPassword");
            this.lblPassword.Name = "lblPassword";
            resources.ApplyResources(this.lblUserId, "lblUserId");
            this.lblUserId.Name = "lblUserId";
            resources.ApplyResources(this.chbSendUserId, "chbSendUserId");
            this.chbSendUserId.Name = "chbSendUserId";
            this.chbSendUserId.CheckStateChanged += new EventHandler(this.chbSendUserId_CheckStateChanged);
            resources.ApplyResources(this.cmbProtocol, "cmbProtocol");
            this.cmbProtocol.Name = "cmbProtocol";
            this.cmbProtocol.SelectedIndexChanged += new EventHandler(this.cmbProtocol_SelectedIndexChanged);
            resources.ApplyResources(this.tbxNumber, "tbxNumber");
            this.tbxNumber.Name = "tbxNumber";
            this.tbxNumber.TextChanged += new EventHandler(this.tbxNumber_TextChanged);
            resources.ApplyResources(this.tbxStationName, "tbxStationName");
            this.tbxStationName.Name = "tbxStationName";
            this.tbxStationName.TextChanged += new EventHandler(this.tbxStationName_TextChanged);
            resources.ApplyResources(this.lblProtocol, "lblProtocol");
            this.lblProtocol.Name = "lblProtocol";
            resources.ApplyResources(this.lblNumber, "lblNumber");
            this.lblNumber.Name = "lblNumber";
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            base.AutoScaleMode = AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            base.Controls.Add(this.pnlPage);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.Name = "DialUpStationDetailsWizardPage";
            this.pnlPage.ResumeLayout(false);
            base.ResumeLayout(false);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DialUpStationDetailsWizardPage"/> class.
        /// </summary>
        public DialUpStationDetailsWizardPage()
        {
            this.InitializeComponent();
            try
            {
                // These controls start visible; SetDataRate later hides them when the device and
                // source types do not call for a data rate.
                bool flag = true;
                this.lblDataRate.Visible = flag;
                this.cmbDataRate.Visible = flag;
                this.lblBps.Visible = flag;
                this.lblProtocol.Visible = flag;
                this.cmbProtocol.Visible = flag;
                // The handler is kept in a field so SetDataRate can remove and re-add this exact
                // delegate.
                this.m_evhDataRateSelIndexChanged = new EventHandler(this.cmbDataRate_SelectedIndexChanged);
                this.cmbDataRate.SelectedIndexChanged += this.m_evhDataRateSelIndexChanged;
                this.cmbProtocol.Items.Add(this.GetProtocolListItem(DialUpProtocol.Analog));
                this.cmbProtocol.Items.Add(this.GetProtocolListItem(DialUpProtocol.Isdn110));
                this.cmbProtocol.Items.Add(this.GetProtocolListItem(DialUpProtocol.Isdn120));
                // Selecting the first entry raises SelectedIndexChanged, which stores Analog in
                // the default station and runs SetDataRate.
                this.cmbProtocol.SelectedIndex = 0;
            }
            catch (Exception)
            {
            }
        }

         /// <summary>
        /// Initializes a new instance of the <see cref="DialUpStationDetailsWizardPage"/> class
        /// </summary>
        public DialUpStationDetailsWizardPage(PageOpenMode enPageOpenMode) : this()
        {
            
            try
            {
                if (enPageOpenMode == PageOpenMode.New)
                {
                    this.lblTitle.Text = Resource.NewStationDetails;
                }
                else
                {
                    this.lblTitle.Text = Resource.EditStationDetails;
                }
            }
            catch (Exception)
            {
            }
        }

        #region Properties

        /// <summary>
        /// Gets or sets the dial up station
        /// </summary>
        public DialUpStation Station
        {
            get { return this.m_dialUpStation; }
            set
            {
                try
                {
                    this.m_dialUpStation = value;
                    // The name held at load time is kept so that the uniqueness check in
                    // Deactivate can tell a rename from an unchanged name.
                    this.m_strNameBeforeEdit = this.m_dialUpStation.Name;
                    this.tbxStationName.Text = this.m_dialUpStation.Name;
                    this.tbxNumber.Text = this.m_dialUpStation.PhoneNumber;
                    // A new list item is built here rather than reused from the combo box, so
                    // selecting it depends on EnumListItem comparing equal by value.
                    this.cmbProtocol.SelectedItem = this.GetProtocolListItem(this.m_dialUpStation.Protocol);
                    // The connection type must be copied before ModifySendUserIDControls runs,
                    // since that method decides visibility from it.
                    this.m_eSourceConnType = this.m_dialUpStation.ConnectionType;
                    this.chbSendUserId.Checked = this.m_dialUpStation.SendUserID;
                    this.ModifySendUserIDControls();
                }
                catch (Exception exception)
                {
                    AppUtilities.LogError(log, exception);
                }
            }
        }

        /// <summary>
        /// Gets or sets the device connection type
        /// </summary>
        public RealtimeDeviceConnectionType DeviceConnectionType
        {
            get { return this.m_eDeviceConnType; }
            set
            {
                this.m_eDeviceConnType = value;
                // Changing the device type can show or hide the rate controls, so they are
                // recalculated right away.
                this.SetDataRate();
            }
        }

        /// <summary>
        /// Converts the protocol list item to protocol
        /// </summary>
        /// <param name="protocolListItem">protocol enumeration</param>
        /// <returns>protocol list item</returns>
        private DialUpProtocol GetProtocolEnumValue(EnumListItem protocolListItem)
        {
            // BaseValue holds the integer written by GetProtocolListItem, so the two methods must
            // stay symmetric.
            return (DialUpProtocol)Enum.ToObject(typeof(DialUpProtocol), protocolListItem.BaseValue);
        }

        /// <summary>
        /// Get the corresponding EnumEditor list item for a protocol
        /// </summary>
        /// <param name="enDialUpProtocol">protocol to convert</param>
        /// <returns>enum list represennting the protocol</returns>
        private EnumListItem GetProtocolListItem(DialUpProtocol enDialUpProtocol)
        {
            int nValue = (int)enDialUpProtocol;
            // For a protocol outside the switch, an empty list item is returned instead of null.
            EnumListItem protocolListItem = new EnumListItem();
            switch (enDialUpProtocol)
            {
                case DialUpProtocol.Analog:
                    protocolListItem = new EnumListItem(nValue, c_strAnalog);
                    break;
                case DialUpProtocol.Isdn110:
                    protocolListItem = new EnumListItem(nValue, c_strIsdn110);
                    break;
                case DialUpProtocol.Isdn120:
                    protocolListItem = new EnumListItem(nValue, c_strIsdn120);
                    break;
            }
            return protocolListItem;
        }

        /// <summary>
        /// Modify the send user ID controls when send user id check box is checked
        /// </summary>
        private void ModifySendUserIDControls()
        {
            try
            {
                // User ID and password controls exist only for IP sources; for any other source
                // both fields are blanked, which through their TextChanged handlers also clears
                // the station's UserID and Password.
                bool bSendUserIDControlsVisible = this.m_eSourceConnType == RealtimeSourceConnectionType.IP;
                if (bSendUserIDControlsVisible)
                {
                    this.chbSendUserId.Visible = true;

                    // The fields are refilled from the station only when sending is on; otherwise
                    // they keep their text while hidden.
                    bool bSendUserID = (this.m_dialUpStation != null && this.m_dialUpStation.SendUserID) ? true : false;
                    this.lblUserId.Visible = bSendUserID;
                    this.tbxUserId.Visible = bSendUserID;
                    this.lblPassword.Visible = bSendUserID;
                    this.tbxPassword.Visible = bSendUserID;
                    if (bSendUserID)
                    {
                        this.tbxUserId.Text = this.m_dialUpStation.UserID;
                        this.tbxPassword.Text = this.m_dialUpStation.Password;
                    }
                }
                else
                {
                    this.tbxUserId.Text = "";
                    this.tbxPassword.Text = "";
                    this.chbSendUserId.Visible = false;
                    this.lblUserId.Visible = false;
                    this.lblPassword.Visible = false;
                    this.tbxUserId.Visible = false;
                    this.tbxPassword.Visible = false;
                }
            }
            catch (Exception exception)
            {
                AppUtilities.LogError(log, exception);
            }
        }

        /// <summary>
        /// Set the data rate based on the protocol
        /// </summary>
        private void SetDataRate()
        {
            // The handler is detached while the data source and selection are replaced, so
            // rebinding does not write a transient rate back into the station; the finally block
            // always re-attaches it, even when an exception is logged.
            this.cmbDataRate.SelectedIndexChanged -= this.m_evhDataRateSelIndexChanged;
            try
            {
                bool bVelocityDataRateVisible = true;
                // Rates are shown only for an external device on an IP source; in every other
                // combination the rate controls are hidden and the station's DataRate is left as
                // it is.
                if (this.m_eDeviceConnType == RealtimeDeviceConnectionType.External && this.m_eSourceConnType == RealtimeSourceConnectionType.IP)
                {
                    bVelocityDataRateVisible = true;
                    int[] arrDataRates = null;
                    switch (this.m_dialUpStation.Protocol)
                    {
                        case DialUpProtocol.Analog:
                            arrDataRates = new int[] { 9600, 14400, 28800, 33600 };
                            break;
                        case DialUpProtocol.Isdn110:
                            arrDataRates = new int[] { 9600, 14400, 38400, 56000 };
                            break;
                        case DialUpProtocol.Isdn120:
                            arrDataRates = new int[] { 9600, 14400, 28800, 56000 };
                            break;
                    }
                    // Each protocol offers four rates; for example Isdn110 lists 9600, 14400,
                    // 38400 and 56000 bps. A protocol outside the switch leaves the array null,
                    // which clears the list.
                    this.cmbDataRate.DataSource = arrDataRates;
                    if (this.cmbDataRate.Items.Count > 0)
                    {
                        // SelectedItem is matched against the bound rates, so a stored rate
                        // missing from the current protocol's list leaves the previous selection,
                        // or none.
                        this.cmbDataRate.SelectedItem = this.m_dialUpStation.DataRate;
                    }
                }
                else
                {
                    bVelocityDataRateVisible = false;
                }
                this.lblDataRate.Visible = bVelocityDataRateVisible;
                this.cmbDataRate.Visible = bVelocityDataRateVisible;
                this.lblBps.Visible = bVelocityDataRateVisible;
            }
            catch (Exception exception)
            {
                AppUtilities.LogError(log, exception);
            }
            finally
            {
                this.cmbDataRate.SelectedIndexChanged += this.m_evhDataRateSelIndexChanged;
            }
        }
        #endregion

        #region Control Events

        /// <summary>
        /// This method is called when the station name text is edited
        /// </summary>
        /// <param name="sender">sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void tbxStationName_TextChanged(object sender, EventArgs e)
        {
            try
            {
                this.m_dialUpStation.Name = this.tbxStationName.Text;
            }
            catch (Exception) { }
        }

        /// <summary>
        /// This method is called when the number text is edited
        /// </summary>
        /// <param name="sender">sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void tbxNumber_TextChanged(object sender, EventArgs e)
        {
            try
            {
                this.m_dialUpStation.PhoneNumber = this.tbxNumber.Text;
            }
            catch (Exception) { }
        }

        /// <summary>
        /// This method is called when the protocol is selected
        /// </summary>
        /// <param name="sender">sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void cmbProtocol_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Storing the protocol before calling SetDataRate matters, because SetDataRate
                // picks its rate list from the station's protocol.
                this.m_dialUpStation.Protocol = this.GetProtocolEnumValue((EnumListItem)this.cmbProtocol.SelectedItem);
                SetDataRate();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// This method is called when the check box to send user id is clicked
        /// </summary>
        /// <param name="sender">sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void chbSendUserId_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                // The station flag is updated first, because ModifySendUserIDControls reads it
                // from the station, not from the check box.
                this.m_dialUpStation.SendUserID = this.chbSendUserId.Checked;
                this.ModifySendUserIDControls();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// This method is called when the user id text is edited
        /// </summary>
        /// <param name="sender">sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void tbxUserId_TextChanged(object sender, EventArgs e)
        {
            try
            {
                this.m_dialUpStation.UserID = this.tbxUserId.Text;
            }
            catch (Exception) { }
        }

        /// <summary>
        /// This method is called when the password is edited
        /// </summary>
        /// <param name="sender">sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void tbxPassword_TextChanged(object sender, EventArgs e)
        {
            try
            {
                this.m_dialUpStation.Password = this.tbxPassword.Text;
            }
            catch (Exception) { }
        }

        /// <summary>
        /// This method is called when the data rate is selected.
        /// </summary>
        /// <param name="sender">sender of the event</param>
        /// <param name="e">Event arguments</param>
        private void cmbDataRate_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // The "bps" unit label is hidden when the automatic option is the current text,
                // because that entry has no number to qualify.
                this.lblBps.Visible = (this.cmbDataRate.Text == Resource.OptionAutomatic) ? false : true;
                int nSelDataRate = 0;
                try
                {
                    // Text that is not a whole number, such as the automatic option, fails to
                    // parse, and the rate is then stored as zero.
                    nSelDataRate = int.Parse(this.cmbDataRate.Text);
                }
                catch
                {
                }
                this.m_dialUpStation.DataRate = nSelDataRate;
            }
            catch (Exception) { }
        }
        #endregion

        #region IWizardPage Members

        /// <summary>
        /// Gets the wizard for the page which include the next wizard as well
        /// </summary>
        public IWizard Wizard
        {
            get
            {
                IWizard wizard = null;
                #region Get the internet connection settings wizard
                // Internet sources continue to connection settings and IP sources to the data
                // format page; any other type yields a null wizard even though HasWizard always
                // returns true.
                if (this.m_eSourceConnType == RealtimeSourceConnectionType.Internet)
                {
                    wizard = new Wizard("", new IWizardPage[] { new Internet.InternetConnectionSettingsWizardPage() }, this.m_arrObjects);
                }
                #endregion
                #region Get the RTK correction wizard
                else if (this.m_eSourceConnType == RealtimeSourceConnectionType.IP)
                {
                    wizard = new Wizard("", new IWizardPage[] { new RTKDataFormatWizardPage() }, this.m_arrObjects);
                }
                #endregion

                return wizard;
            }
        }

        /// <summary>
        /// Gets the handle of the window represented by this IWizardPage 
        /// </summary>
        public IntPtr WindowHandle
        {
            get { return this.pnlPage.Handle; }
        }

        /// <summary>
        /// Sets the parent of the window
        /// </summary>
        public Control Parent
        {
            set { this.pnlPage.Parent = value; }
        }

        /// <summary>
        /// Checks if the page has a next wizard
        /// </summary>
        /// <returns></returns>
        public bool HasWizard()
        {
            return true;
        }

        /// <summary>
        /// Sets the objects to be used in the wizard
        /// </summary>
        /// <param name="arrObject">array or objects passed to the wizard</param>
        public void SetObjects(object[] arrObject)
        {
            m_arrObjects = arrObject;
            // Only IRealtimeProfile entries are used; a null array would throw here. With several
            // profiles, the last one wins.
            foreach (object obj in m_arrObjects)
            {
                if (obj is IRealtimeProfile)
                {
                    //Save the reference to the realtime device
                    this.m_rtDevice = ((IRealtimeProfile)obj).Device;

                    //Check if the realtime device has the source connection
                    if (this.m_rtDevice.SourceConnection == null)
                        this.m_rtDevice.SourceConnection = new DialUpConnection();
                    //Get the source connection type
                    this.m_eSourceConnType = this.m_rtDevice.SourceConnection.Type;

                    //Get the device connection type
                    this.m_eDeviceConnType = this.m_rtDevice.DeviceConnection.Type;

                    //Show the station of the profile being edited
                    if (this.m_rtDevice.SourceConnection is DialUpConnection && ((DialUpConnection)this.m_rtDevice.SourceConnection).ReferenceStation != null)
                        this.Station = ((DialUpConnection)this.m_rtDevice.SourceConnection).ReferenceStation;

                    //Modify the send user ID controls
                    this.ModifySendUserIDControls();
                    //Set the data rate
                    this.SetDataRate();
                }
            }
        }

        /// <summary>
        /// This event is invoked when the user performs a command.
        /// </summary>
        /// <param name="eType">PageNavigationType</param>
        /// <returns>veridty status</returns>
        public bool Deactivate(PageNavigationType eType)
        {
            try
            {
                // Only forward navigation validates and saves; going back or cancelling always
                // returns true without storing anything.
                if (eType == PageNavigationType.Next)
                {
                    //Check the station name
                    if (String.IsNullOrEmpty(this.m_dialUpStation.Name))
                    {
                        MessageBox.Show(Resource.MsgEnterStationName, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                        return false;
                    }

                    DialUpStationManager stationMgr = GNSSMeasurementEngine.DialUpStationManager;

                    //Validate whether the station name is unique.
                    if ((string.IsNullOrEmpty(this.m_strNameBeforeEdit) ||
                        this.m_strNameBeforeEdit != this.m_dialUpStation.Name) &&
                        !stationMgr.IsStationNameUnique(this.m_dialUpStation.Name))
                    {
                        MessageBox.Show(Resource.MsgStationExists, Resource.MsgCaptionInvalidEntry, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                        return false;
                    }

                    //Check the phone number
                    if (String.IsNullOrEmpty(this.m_dialUpStation.PhoneNumber))
                    {
                        MessageBox.Show(Resource.MsgEnterDialupNumber, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                        return false;
                    }

                    if (this.m_dialUpStation.SendUserID)
                    {
                        //check the user id
                        if (String.IsNullOrEmpty(this.m_dialUpStation.UserID))
                        {
                            MessageBox.Show(Resource.MsgEnterUserId, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                            return false;
                        }

                        //Check the password
                        if (String.IsNullOrEmpty(this.m_dialUpStation.Password))
                        {
                            MessageBox.Show(Resource.MsgEnterPassword, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                            return false;
                        }
                    }

                    // The connection type is written when the page is accepted, so the stored
                    // station matches the source that was chosen in the wizard.
                    this.m_dialUpStation.ConnectionType = this.m_eSourceConnType;

                    //Check if a station is available with this ID
                    DialUpStation station = stationMgr.QueryStation(this.m_dialUpStation.ID);
                    //Add the station
                    if (station == null)
                        stationMgr.AddStation(this.m_dialUpStation);
                    //Save the station
                    stationMgr.Save();
                    // The stored station now has this name, so a later Next (after Back) does not
                    // take it for another station of the same name.
                    this.m_strNameBeforeEdit = this.m_dialUpStation.Name;

                    //Set the access point in the source connection
                    if (this.m_rtDevice != null)
                    {
                        // The station is linked as the access point for Internet dial-up and as
                        // the reference station for a plain dial-up connection; any other
                        // connection type is left unchanged.
                        if (this.m_rtDevice.SourceConnection is InternetConnectionDialUp)
                        {
                            ((InternetConnectionDialUp)this.m_rtDevice.SourceConnection).AccessPoint = this.m_dialUpStation;
                        }
                        else if (this.m_rtDevice.SourceConnection is DialUpConnection)
                        {
                            ((DialUpConnection)this.m_rtDevice.SourceConnection).ReferenceStation = this.m_dialUpStation;
                        }
                    }
                }

                return true;
            }
            catch (Exception exception)
            {
                AppUtilities.LogError(log, exception);
            }

            // An exception during validation or saving is logged and the page reports failure,
            // so navigation does not continue with an unsaved station.
            return false;
        }

        /// <summary>
        /// To overwrite the activate event.
        /// </summary>
        void IWizardPage.Activate()
        {
            // The explicit interface member forwards to Form.Activate, which brings the form to
            // the front.
            this.Activate();  
        }
        #endregion
    }
}
