/*
 * Pages of the new realtime profile wizard and its internet, caster, correction, serial and
 * Bluetooth steps. Every page shares the object array m_arrObjects. On Next, Deactivate checks the
 * controls and writes them into the shared Profile, and into NewProfileWizard.Settings when that
 * is among the objects. The Wizard property builds the following page from the page's own
 * selection or from what earlier pages stored, so the path forks by correction source and then by
 * connection kind. Later pages read Profile.Device as set by NewProfileWizardPage, so that page
 * must run first. Back, Finish and Cancel leave every page without checks or writes.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Windows.Forms;
using ALRINOR.Zeno.Connections.Bluetooth;
using ALRINOR.Zeno.Devices;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Ports;

namespace ALRINOR.Zeno.Wizards.NewProfile
{
    /// <summary>First page of a new realtime profile: its name and where the corrections come from.</summary>
    internal class NewProfileWizardPage : WizardPageBase
    {
        private readonly TextBox tbxName = new TextBox();
        private readonly ComboBox cmbSource = new ComboBox();

        /// <summary>
        /// The combo holds EnumListItem entries whose BaseValue is the RealtimeProfileType as an
        /// int; index 0 preselects Internet, so Selected has an item to read from the start.
        /// </summary>
        public NewProfileWizardPage() : base(Resource.NewProfileWizardTitle)
        {
            AddRow("Name", tbxName);
            AddRow("Corrections", cmbSource);
            cmbSource.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbSource.Items.Add(new EnumListItem((int)RealtimeProfileType.Internet, "Internet (NTRIP)"));
            cmbSource.Items.Add(new EnumListItem((int)RealtimeProfileType.Dialup, "Dial-up base station"));
            cmbSource.Items.Add(new EnumListItem((int)RealtimeProfileType.Radio, Resource.Radio));
            cmbSource.Items.Add(new EnumListItem((int)RealtimeProfileType.SBAS, AppUtilities.SBASProfileName));
            cmbSource.SelectedIndex = 0;
        }

        private RealtimeProfileType Selected
        {
            // Reads the int back from the selected EnumListItem and casts it to the enum, relying
            // on the constructor having selected an item.
            get { return (RealtimeProfileType)((EnumListItem)cmbSource.SelectedItem).BaseValue; }
        }

        public override IWizard Wizard
        {
            get
            {
                // Internet and dial-up both continue to the connection type page, radio to the
                // radio selection page; SBAS gets no following wizard because its Deactivate
                // completes the profile itself.
                switch (Selected)
                {
                    case RealtimeProfileType.Internet:
                    case RealtimeProfileType.Dialup:
                        return new Wizard("", new IWizardPage[] { new ConnectionTypeWizardPage() }, m_arrObjects);
                    case RealtimeProfileType.Radio:
                        return new Wizard("", new IWizardPage[] { new RadioWizard.RadioSelectionWizardPage() }, m_arrObjects);
                    default:
                        return null;
                }
            }
        }

        /// <summary>Names the profile and gives it the device of the chosen source.</summary>
        public override bool Deactivate(PageNavigationType eType)
        {
            // Only Next validates and writes; going back or cancelling leaves the profile as it
            // is.
            if (eType != PageNavigationType.Next) return true;
            // When Require returns false the page stays open; the same trimmed text is stored
            // below, so surrounding spaces never reach the profile name.
            if (!Require(tbxName.Text.Trim(), "Please enter the profile name.")) return false;
            IRealtimeProfile profile = Profile;
            // Settings may be absent from the shared objects, so each write to it below is guarded
            // against null.
            NewProfileWizard.Settings settings = Find<NewProfileWizard.Settings>();
            profile.Name = tbxName.Text.Trim();
            switch (Selected)
            {
                case RealtimeProfileType.Internet:
                    // An internet profile starts on an APN connection; the internet type page can
                    // later swap it for another kind while keeping its server and mount point.
                    profile.Device = new MobilePhone { SourceConnection = new InternetConnectionAPN() };
                    if (settings != null) settings.SourceConnectionType = RealtimeSourceConnectionType.Network;
                    break;
                case RealtimeProfileType.Dialup:
                    profile.Device = new MobilePhone { SourceConnection = new DialUpConnection() };
                    if (settings != null) settings.SourceConnectionType = RealtimeSourceConnectionType.DIALUP;
                    break;
                case RealtimeProfileType.Radio:
                    // A radio gets no source connection here; its device connection is chosen on
                    // the connection type page.
                    profile.Device = new Radio();
                    if (settings != null) settings.SourceConnectionType = RealtimeSourceConnectionType.EXTERNAL;
                    break;
                default:
                    profile.Device = new SBASDevice();
                    if (settings != null) settings.SourceConnectionType = RealtimeSourceConnectionType.INTERNALGPS;
                    // SBAS needs no further page, so the profile is completed right here; choosing
                    // SBAS and pressing Next ends the chain, since Wizard returns null for it.
                    CompleteProfile();
                    break;
            }
            return true;
        }
    }

    /// <summary>How the controller reaches the correction device: internal modem, Bluetooth or cable.</summary>
    internal class ConnectionTypeWizardPage : WizardPageBase
    {
        private readonly ComboBox cmbConnection = new ComboBox();
        private readonly ComboBox cmbPort = new ComboBox();

        public ConnectionTypeWizardPage() : base("Connection")
        {
            AddRow("Connection", cmbConnection);
            AddRow("Port", cmbPort);
            cmbConnection.DropDownStyle = ComboBoxStyle.DropDownList;
            // The port list is read once when the page is built; ports that appear later are not
            // offered.
            cmbPort.Items.AddRange(SerialPort.GetPortNames());
            // Only a serial connection needs a port, so the port box is enabled just for that
            // choice.
            cmbConnection.SelectedIndexChanged += delegate { cmbPort.Enabled = Selected == RealtimeDeviceConnectionType.SerialPort; };
        }

        public override void SetObjects(object[] arrObject)
        {
            base.SetObjects(arrObject);
            // The items are rebuilt on every SetObjects because which ones appear depends on the
            // profile's device.
            cmbConnection.Items.Clear();
            bool bRadio = Profile != null && Profile.Device is Radio;
            // The internal modem is offered only when the device is not a radio, so for a radio
            // the first entry is Bluetooth.
            if (!bRadio) cmbConnection.Items.Add(AppUtilities.GetDeviceConnectionTypeListItem(RealtimeDeviceConnectionType.InternalGSM, Profile.Type));
            cmbConnection.Items.Add(AppUtilities.GetDeviceConnectionTypeListItem(RealtimeDeviceConnectionType.Bluetooth, Profile == null ? RealtimeProfileType.None : Profile.Type));
            cmbConnection.Items.Add(AppUtilities.GetDeviceConnectionTypeListItem(RealtimeDeviceConnectionType.SerialPort, Profile == null ? RealtimeProfileType.None : Profile.Type));
            // Selecting the first entry lets the handler from the constructor set the port box:
            // InternalGSM for a phone, Bluetooth for a radio, neither of which needs a port.
            cmbConnection.SelectedIndex = 0;
        }

        private RealtimeDeviceConnectionType Selected
        {
            // Maps the selected list item back to the connection enum through AppUtilities.
            get { return AppUtilities.GetDeviceConnectionTypeEnumValue((EnumListItem)cmbConnection.SelectedItem); }
        }

        /// <summary>A page always follows; it is built only after Deactivate has stored the connection it reads.</summary>
        public override bool HasWizard() { return true; }

        public override IWizard Wizard
        {
            get
            {
                IRealtimeProfile profile = Profile;
                IWizardPage next;
                // Branch order matters: Bluetooth is tested first, so a phone or radio over
                // Bluetooth goes to the paired device list; a radio on a serial port goes to the
                // radio correction format; a dial-up phone goes to the station details in New
                // mode; any other internet phone goes to the mobile network type page.
                if (Selected == RealtimeDeviceConnectionType.Bluetooth)
                    next = new Bluetooth.BTDevicesWizardPage();
                else if (profile != null && profile.Device is Radio)
                    next = new RTKCorrection.RTKDataFormatRadioWizardPage();
                else if (profile != null && profile.Device != null && profile.Device.SourceConnection is DialUpConnection)
                    next = new DialUp.DialUpStationDetailsWizardPage(PageOpenMode.New);
                else
                    next = new Internet.MobileNetworkTypeWizardPage();
                // The same object array is passed on, so the next page edits the same profile and
                // settings.
                return new Wizard("", new IWizardPage[] { next }, m_arrObjects);
            }
        }

        public override bool Deactivate(PageNavigationType eType)
        {
            if (eType != PageNavigationType.Next) return true;
            // The chosen kind is recorded in the settings before the device connection is built,
            // and before the port check below runs.
            NewProfileWizard.Settings settings = Find<NewProfileWizard.Settings>();
            if (settings != null) settings.DeviceConnectionType = Selected;
            // Profile.Device is the device the first page created for the chosen source.
            IRealtimeDevice device = Profile.Device;
            switch (Selected)
            {
                case RealtimeDeviceConnectionType.InternalGSM:
                    // Each Next replaces the device connection, so going back and choosing again
                    // leaves no trace of the earlier choice.
                    device.DeviceConnection = new InternalGSMConnection();
                    break;
                case RealtimeDeviceConnectionType.Bluetooth:
                    device.DeviceConnection = new BluetoothConnection();
                    break;
                default:
                    // The default branch handles SerialPort: the typed or picked port text is
                    // required and becomes the ComPortConnection's port name.
                    if (!Require(cmbPort.Text, "Please select the port.")) return false;
                    device.DeviceConnection = new ComPortConnection(cmbPort.Text);
                    break;
            }
            return true;
        }
    }

    /// <summary>PIN (and PUK) of the SIM card in the internal modem.</summary>
    internal class PinPukCodesWizardPage : WizardPageBase
    {
        private readonly TextBox tbxPin = new TextBox();
        private readonly TextBox tbxPuk = new TextBox();

        public PinPukCodesWizardPage() : base("SIM card")
        {
            // The value AddRow returns takes the PasswordChar, so both codes are masked as they
            // are typed.
            AddRow("PIN", tbxPin).PasswordChar = '*';
            AddRow("PUK", tbxPuk).PasswordChar = '*';
        }

        public override IWizard Wizard
        {
            get { return new Wizard("", new IWizardPage[] { new Internet.InternetConnectionTypeWizardPage() }, m_arrObjects); }
        }

        public override bool Deactivate(PageNavigationType eType)
        {
            if (eType != PageNavigationType.Next) return true;
            // Only the PIN is required; an empty PUK is stored as it is.
            if (!Require(tbxPin.Text, "Please enter the PIN.")) return false;
            // The codes are kept only when the device is a mobile phone; on any other device they
            // are dropped, but the page still advances.
            IMobilePhone phone = Profile.Device as IMobilePhone;
            if (phone != null)
            {
                phone.PIN = tbxPin.Text;
                phone.PUK = tbxPuk.Text;
            }
            return true;
        }
    }
}

namespace ALRINOR.Zeno.Wizards.Internet
{
    /// <summary>How the phone gets on the internet: an access point (APN), a dial-up entry, or a link that is already up.</summary>
    internal class InternetConnectionTypeWizardPage : WizardPageBase
    {
        private readonly ComboBox cmbType = new ComboBox();
        private readonly TextBox tbxApn = new TextBox();

        public InternetConnectionTypeWizardPage() : base("Internet connection")
        {
            AddRow("Type", cmbType);
            AddRow("Access point", tbxApn);
            cmbType.DropDownStyle = ComboBoxStyle.DropDownList;
            // The items are the enum values themselves, so the box shows their names and
            // SelectedItem casts straight back to the enum.
            cmbType.Items.AddRange(new object[] { InternetConnectionType.AccessPointName, InternetConnectionType.DialUp, InternetConnectionType.Active });
            // The index is set before the handler is attached, so the handler does not run here;
            // the APN box stays enabled, which matches the preselected AccessPointName.
            cmbType.SelectedIndex = 0;
            cmbType.SelectedIndexChanged += delegate { tbxApn.Enabled = (InternetConnectionType)cmbType.SelectedItem == InternetConnectionType.AccessPointName; };
        }

        public override IWizard Wizard
        {
            get { return new Wizard("", new IWizardPage[] { new InternetConnectionSettingsWizardPage() }, m_arrObjects); }
        }

        /// <summary>Replaces the profile's internet connection by one of the chosen kind, keeping its server and mount point.</summary>
        public override bool Deactivate(PageNavigationType eType)
        {
            if (eType != PageNavigationType.Next) return true;
            // The current connection is read before it is replaced so its server and mount point
            // can carry over; if it is not an InternetConnection, old is null and the new one
            // starts without them.
            InternetConnection old = Profile.Device.SourceConnection as InternetConnection;
            InternetConnection inet;
            switch ((InternetConnectionType)cmbType.SelectedItem)
            {
                case InternetConnectionType.AccessPointName:
                    // Only the APN kind needs text; the other two kinds ignore the APN box.
                    if (!Require(tbxApn.Text, "Please enter the access point name.")) return false;
                    inet = new InternetConnectionAPN { APN = tbxApn.Text };
                    break;
                case InternetConnectionType.DialUp:
                    inet = new InternetConnectionDialUp();
                    break;
                default:
                    inet = new InternetConnectionActive();
                    break;
            }
            // Only Server and MountpointID carry over: an APN connection to caster S on mount
            // point M1, switched to Active, becomes an InternetConnectionActive on S and M1, and
            // nothing else is copied from the old object here.
            if (old != null)
            {
                inet.Server = old.Server;
                inet.MountpointID = old.MountpointID;
            }
            // The new connection replaces the old one on the device, so later pages see the chosen
            // kind.
            Profile.Device.SourceConnection = inet;
            return true;
        }
    }

    /// <summary>Picks one of the caster's mount points.</summary>
    internal class SelectMountpointWizardPage : WizardPageBase
    {
        private readonly ListBox lbxMountpoints = new ListBox();

        public SelectMountpointWizardPage() : base("Mount point")
        {
            AddWide(lbxMountpoints, 200);
        }

        /// <summary>
        /// Write-only: the caller fills the list before the page is shown; the first mount point is
        /// preselected when any exist, and an empty list leaves nothing selected.
        /// </summary>
        public string[] Mountpoints
        {
            set
            {
                lbxMountpoints.Items.Clear();
                lbxMountpoints.Items.AddRange(value);
                if (value.Length > 0) lbxMountpoints.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Set only when the page is left with Next and an item is selected; the caller reads it
        /// from there.
        /// </summary>
        public string MountpointID { get; private set; }

        public override bool Deactivate(PageNavigationType eType)
        {
            if (eType != PageNavigationType.Next) return true;
            // With no selection, Require is called with no value, and its result decides whether
            // the page may be left.
            if (lbxMountpoints.SelectedItem == null) return Require(null, Resource.MsgEnterMountpoint);
            MountpointID = (string)lbxMountpoints.SelectedItem;
            return true;
        }
    }
}

namespace ALRINOR.Zeno.Wizards.RTKServers
{
    /// <summary>Picks one of the NTRIP casters entered before for the profile.</summary>
    internal class RTKServersWizardPage : WizardPageBase
    {
        private readonly ListBox lbxServers = new ListBox();
        private readonly TextBox tbxMountpoint = new TextBox();

        public RTKServersWizardPage() : base("NTRIP caster")
        {
            AddWide(lbxServers, 150);
            AddRow("Mount point", tbxMountpoint);
            // Casters come from the engine's shared server manager and are read once when the page
            // is built; the first one is preselected.
            RealtimeDataServerManager servers = GNSSMeasurementEngine.RealtimeDataServerManager;
            // The items are the server objects themselves, so SelectedItem casts back to
            // RealtimeDataServer in Deactivate.
            for (int i = 0; i < servers.Count; i++) lbxServers.Items.Add(servers[i]);
            if (lbxServers.Items.Count > 0) lbxServers.SelectedIndex = 0;
        }

        public override bool Deactivate(PageNavigationType eType)
        {
            if (eType != PageNavigationType.Next) return true;
            RealtimeDataServer server = lbxServers.SelectedItem as RealtimeDataServer;
            // Checks run in order, caster first and then mount point; the first failure returns.
            if (server == null) return Require(null, Resource.MsgEnterServerName);
            if (!Require(tbxMountpoint.Text, Resource.MsgEnterMountpoint)) return false;
            // The caster and mount point are written into the device's current internet
            // connection, the one an earlier page placed there.
            InternetConnection inet = Profile.Device.SourceConnection as InternetConnection;
            inet.Server = server;
            inet.MountpointID = tbxMountpoint.Text;
            return true;
        }
    }

    /// <summary>Enters a new NTRIP caster (stored with the servers) for the profile.</summary>
    internal class RTKServerDetailsWizardPage : WizardPageBase
    {
        private readonly TextBox tbxName = new TextBox();
        private readonly TextBox tbxAddress = new TextBox();
        private readonly TextBox tbxPort = new TextBox();
        private readonly TextBox tbxUser = new TextBox();
        private readonly TextBox tbxPassword = new TextBox();
        private readonly TextBox tbxMountpoint = new TextBox();

        public RTKServerDetailsWizardPage() : base("NTRIP caster")
        {
            AddRow("Name", tbxName);
            AddRow("Address", tbxAddress);
            // The port is prefilled with 2101 and can be changed.
            AddRow("Port", tbxPort).Text = "2101";
            AddRow("User", tbxUser);
            AddRow("Password", tbxPassword).PasswordChar = '*';
            AddRow("Mount point", tbxMountpoint);
        }

        public override bool Deactivate(PageNavigationType eType)
        {
            if (eType != PageNavigationType.Next) return true;
            int nPort;
            // Checks run in order: name, address, port, mount point, unique name; the || stops at
            // the first failure, so the address is only checked once the name passes.
            if (!Require(tbxName.Text, Resource.MsgEnterServerName) || !Require(tbxAddress.Text, Resource.MsgEnterServerAddress)) return false;
            // The port must parse as an int: "2101" gives 2101, while "21a" fails the parse and
            // goes to Require with no value.
            if (!int.TryParse(tbxPort.Text, out nPort)) return Require(null, Resource.MsgEnterPortNumber);
            if (!Require(tbxMountpoint.Text, Resource.MsgEnterMountpoint)) return false;
            RealtimeDataServerManager servers = GNSSMeasurementEngine.RealtimeDataServerManager;
            // A caster whose name is already stored is refused with a message box, and the page
            // stays open.
            if (!servers.IsServerNameUnique(tbxName.Text))
            {
                MessageBox.Show(Resource.MsgServerExists, Resource.MsgCaptionInvalidEntry, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                return false;
            }
            // The caster is added to the manager and saved at once, before the profile is
            // completed; the mount point is kept only on the connection, not with the caster.
            RealtimeDataServer server = new RealtimeDataServer { Name = tbxName.Text, Address = tbxAddress.Text, PortNumber = nPort, UserID = tbxUser.Text, Password = tbxPassword.Text };
            servers.AddServer(server);
            servers.Save();
            InternetConnection inet = Profile.Device.SourceConnection as InternetConnection;
            inet.Server = server;
            inet.MountpointID = tbxMountpoint.Text;
            return true;
        }
    }
}

namespace ALRINOR.Zeno.Wizards.RTKCorrection
{
    /// <summary>The format of the corrections the source sends (last page of the internet and dial-up wizards).</summary>
    internal class RTKDataFormatWizardPage : WizardPageBase
    {
        private readonly ComboBox cmbFormat = new ComboBox();

        public RTKDataFormatWizardPage() : base("Correction format")
        {
            AddRow("Format", cmbFormat);
            cmbFormat.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbFormat.Items.AddRange(AppUtilities.GetRTKDataFormatListItems());
            // Defaults to RTCM v3 by selecting the matching list item from AppUtilities.
            cmbFormat.SelectedItem = AppUtilities.GetRTKDataFormatListItem(RTKDataFormat.RTCM_v3);
        }

        public override bool Deactivate(PageNavigationType eType)
        {
            if (eType != PageNavigationType.Next) return true;
            RTKDataFormat eFormat = AppUtilities.GetRTKDataFormatEnumValue((EnumListItem)cmbFormat.SelectedItem);
            IRealtimeSourceConnection source = Profile.Device.SourceConnection;
            // The format goes to the correction settings of whichever source kind the device has;
            // any other source gets no format, yet the profile is still completed below.
            if (source is InternetConnection) ((InternetConnection)source).RealtimeCorrectionSettings.DataFormat = eFormat;
            else if (source is DialUpConnection) ((DialUpConnection)source).RealtimeCorrectionSettings.DataFormat = eFormat;
            CompleteProfile();
            return true;
        }
    }
}

namespace ALRINOR.Zeno.Wizards.ComPort
{
    /// <summary>Serial line settings: port, baud rate, parity, data and stop bits.</summary>
    internal class ComPortSettingsWizardPage : WizardPageBase
    {
        private readonly ComboBox cmbPort = new ComboBox();
        private readonly ComboBox cmbBaud = new ComboBox();
        private readonly ComboBox cmbParity = new ComboBox();
        private readonly ComboBox cmbDataBits = new ComboBox();
        private readonly ComboBox cmbStopBits = new ComboBox();
        /// <summary>
        /// The port settings object this page edits in place; while it is null, Deactivate writes
        /// nothing.
        /// </summary>
        private ISerialPort m_portSettings;

        public ComPortSettingsWizardPage() : base(Resource.ComPortSettings)
        {
            AddRow("Port", cmbPort);
            AddRow("Baud rate", cmbBaud).Items.AddRange(new object[] { 4800, 9600, 19200, 38400, 57600, 115200 });
            AddRow("Parity", cmbParity).Items.AddRange(new object[] { Parity.None, Parity.Odd, Parity.Even });
            AddRow("Data bits", cmbDataBits).Items.AddRange(new object[] { 7, 8 });
            AddRow("Stop bits", cmbStopBits).Items.AddRange(new object[] { StopBits.One, StopBits.Two });
            // The port box is left out, so a port name can be typed as well as picked.
            foreach (ComboBox cmb in new[] { cmbBaud, cmbParity, cmbDataBits, cmbStopBits }) cmb.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbPort.Items.AddRange(SerialPort.GetPortNames());
        }

        /// <summary>
        /// Exposes the base page's title label so a caller can retitle the page.
        /// </summary>
        public string Title { get { return lblTitle.Text; } set { lblTitle.Text = value; } }

        public bool EnablePortSelection { get { return cmbPort.Enabled; } set { cmbPort.Enabled = value; } }

        /// <summary>
        /// Replaces the port list with the display text of the given items, so a caller can narrow
        /// the choice to those ports.
        /// </summary>
        public void AddPorts(ListItem[] ports)
        {
            cmbPort.Items.Clear();
            foreach (ListItem li in ports) cmbPort.Items.Add(li.DisplayText);
        }

        public ISerialPort PortSettings
        {
            get { return m_portSettings; }
            set
            {
                m_portSettings = value;
                // A stored port that is not among the listed ones is added so it can be shown; an
                // empty name is not added.
                if (!cmbPort.Items.Contains(value.PortName) && !string.IsNullOrEmpty(value.PortName)) cmbPort.Items.Add(value.PortName);
                cmbPort.Text = value.PortName;
                // Items are boxed ints and enum values, so only an equal value selects an entry; a
                // baud rate of 2400, for example, matches none.
                cmbBaud.SelectedItem = value.BaudRate;
                cmbParity.SelectedItem = value.Parity;
                cmbDataBits.SelectedItem = value.DataBits;
                cmbStopBits.SelectedItem = value.StopBits;
            }
        }

        public override bool Deactivate(PageNavigationType eType)
        {
            // Without port settings there is nothing to write, so the page leaves at once.
            if (eType != PageNavigationType.Next || m_portSettings == null) return true;
            // The port name is written only while port selection is enabled; with the box
            // disabled, the stored name stays.
            if (EnablePortSelection)
            {
                if (!Require(cmbPort.Text, "Please select the port.")) return false;
                m_portSettings.PortName = cmbPort.Text;
            }
            // A box with no selection leaves its stored setting untouched; the casts match the
            // value types added in the constructor.
            if (cmbBaud.SelectedItem != null) m_portSettings.BaudRate = (int)cmbBaud.SelectedItem;
            if (cmbParity.SelectedItem != null) m_portSettings.Parity = (Parity)cmbParity.SelectedItem;
            if (cmbDataBits.SelectedItem != null) m_portSettings.DataBits = (int)cmbDataBits.SelectedItem;
            if (cmbStopBits.SelectedItem != null) m_portSettings.StopBits = (StopBits)cmbStopBits.SelectedItem;
            return true;
        }
    }
}

namespace ALRINOR.Zeno.Wizards.Bluetooth
{
    /// <summary>Picks the paired Bluetooth radio or phone the profile connects through.</summary>
    internal class BTDevicesWizardPage : WizardPageBase
    {
        private readonly ListBox lbxDevices = new ListBox();

        public BTDevicesWizardPage() : base(Resource.Bluetooth)
        {
            AddWide(lbxDevices, 200);
            // Items are BluetoothDevice objects, listed by their Name property.
            lbxDevices.DisplayMember = "Name";
        }

        /// <summary>Shown alone to edit a profile's connection (no passkey page follows).</summary>
        public bool IsPropertyPage { get; set; }

        public override void SetObjects(object[] arrObject)
        {
            base.SetObjects(arrObject);
            lbxDevices.Items.Clear();
            // A radio profile lists paired radios and any other profile paired modems; the list is
            // rebuilt on every SetObjects.
            bool bRadio = Profile != null && Profile.Device is Radio;
            PairedBluetoothDevicesManager paired = GNSSMeasurementEngine.PairedBluetoothDevicesManager;
            lbxDevices.Items.AddRange(bRadio ? paired.GetPairedRadioDevices() : paired.GetPairedModemDevices());
            if (lbxDevices.Items.Count > 0) lbxDevices.SelectedIndex = 0;
        }

        public override IWizard Wizard
        {
            // As a property page it returns no further wizard, so the passkey page is skipped.
            get { return IsPropertyPage ? null : new Wizard("", new IWizardPage[] { new BTPasskeyWizardPage() }, m_arrObjects); }
        }

        public override bool Deactivate(PageNavigationType eType)
        {
            if (eType != PageNavigationType.Next) return true;
            BluetoothDevice device = lbxDevices.SelectedItem as BluetoothDevice;
            // With no device selected, Require is called with no value, and its result decides
            // whether the page may be left.
            if (device == null) return Require(null, "Please select a paired device.");
            // An existing Bluetooth connection is reused; if the device has another kind or none,
            // a new BluetoothConnection replaces it before the chosen device is set.
            BluetoothConnection conn = Profile.Device.DeviceConnection as BluetoothConnection;
            if (conn == null) Profile.Device.DeviceConnection = conn = new BluetoothConnection();
            conn.Device = device;
            return true;
        }
    }
}
