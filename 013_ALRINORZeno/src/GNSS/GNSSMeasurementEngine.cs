/*
 * A static hub that lazily creates and caches the GNSS settings, the current device, and the
 * stores for realtime profiles, NMEA ports, casters, dial-up stations and paired Bluetooth
 * devices, all rooted in SettingsPath. Startup drops the cached stores and reloads them, logging
 * load failures instead of throwing. Shutdown disconnects the corrections and the device before
 * saving settings. SearchAntenna and UseAntenna choose a driver by probing serial ports, record it
 * in the settings and connect its device. ConnectRTKSource and DisconnectRTKSource switch the
 * receiver's input mode and wire the realtime device's correction event into the receiver.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Ports;
using ALRINOR.Zeno.Connections.Bluetooth;
using ALRINOR.Zeno.CoordinateSystem;
using ALRINOR.Zeno.GNSS.Devices;
using ALRINOR.Zeno.GNSS.NMEA;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Ports;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// The GNSS measurement engine behind GNSSSurveyEngine: it holds the settings, the GNSS device
    /// of the last used driver, the realtime profiles and the NMEA output ports; it finds the
    /// antenna on the ports and connects the realtime corrections source.
    /// </summary>
    internal static class GNSSMeasurementEngine
    {
        /// <summary>
        /// Load and disconnect failures below are written here as warnings instead of being thrown
        /// to the caller.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.Components.MeasurementEngine");

        private static string s_strSettingsPath;
        private static GNSSSettings s_settings;
        private static IGNSSDevice s_device;
        private static RealtimeProfileManager s_profileManager;
        private static NMEAOutputPortManager s_nmeaPortManager;
        private static RealtimeDataServerManager s_serverManager;
        private static DialUpStationManager s_stationManager;
        private static PairedBluetoothDevicesManager s_btManager;
        private static SerialPort s_internalGSMPort;
        /// <summary>
        /// Set only after a successful ConnectRTKSource and cleared by DisconnectRTKSource, which
        /// returns at once while it is false.
        /// </summary>
        private static bool s_bRTKConnected;
        /// <summary>
        /// Non-null only when the realtime device is a phone, so that IsRTKSourceConnected can also
        /// require the phone's link to be up.
        /// </summary>
        private static MobilePhone s_rtkPhone;
        /// <summary>
        /// The device whose correction event is wired to the receiver; it is kept so the handler
        /// can be unhooked on disconnect.
        /// </summary>
        private static IRealtimeDevice s_rtDevice;

        /// <summary>Folder of the settings, profiles and port lists; by default "GNSS" beside the program.</summary>
        public static string SettingsPath
        {
            get
            {
                // Null or empty falls back to the default folder. Stores created before the setter
                // is used keep their old path until Startup drops them.
                if (string.IsNullOrEmpty(s_strSettingsPath))
                    s_strSettingsPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GNSS");
                return s_strSettingsPath;
            }
            set { s_strSettingsPath = value; }
        }

        public static ProductType ApplicationType = ProductType.Rover;
        /// <summary>
        /// Captured once, when the class is first initialised; later culture changes do not update
        /// it.
        /// </summary>
        public static CultureInfo CurrentUICulture = CultureInfo.CurrentUICulture;
        public static ISpatialReference SpatialReference;
        /// <summary>
        /// A single factory, and each driver creates its device once, so every caller shares the
        /// same driver and device objects.
        /// </summary>
        public static readonly SurveyDeviceDriverFactory SurveyDeviceDriverFactory = new SurveyDeviceDriverFactory();

        public static GNSSSettings Settings
        {
            get
            {
                // Created without loading from disk; Startup replaces it with a loaded instance.
                if (s_settings == null) s_settings = new GNSSSettings(SettingsPath);
                return s_settings;
            }
        }

        public static IGNSSDevice Device
        {
            get
            {
                if (s_device == null)
                {
                    // Builds the device from the last used driver recorded in the settings.
                    ISurveyDeviceDriver drv = Settings.Devices.GNSSSettings.GetSurveyDeviceDriver();
                    if (drv == null)
                    {
                        // No driver used before: the GG03 on the cable port.
                        drv = SurveyDeviceDriverFactory.GetDriverByID(AlrinorSurveyDeviceDriverIDs.GNSS.GG03);
                        // Gives the default driver's device a port and records the driver in the
                        // settings, which are not saved here.
                        drv.Device.Port = new ComPort("COM1");
                        Settings.Devices.GNSSSettings.SetSurveyDeviceDriver(drv);
                    }
                    // If the driver's device is not an IGNSSDevice, this stays null and the next
                    // access repeats the lookup.
                    s_device = drv.Device as IGNSSDevice;
                }
                return s_device;
            }
            // Replaces the device directly: the settings are not updated and the previous device
            // is not disconnected.
            set { s_device = value; }
        }

        /// <summary>Raw data logging (the measurement database) is not part of this build.</summary>
        public static IGNSSRawDataLogging DataLogger
        {
            get { throw new NotSupportedException("Raw data logging is not available."); }
        }

        /// <summary>
        /// Always null in this build, so callers have to cope with no status bar.
        /// </summary>
        public static ISurveyStatusbar StatusBar { get { return null; } }

        public static RealtimeProfileManager ProfileManager
        {
            get
            {
                // Realtime profiles live in the Profiles subfolder of SettingsPath.
                if (s_profileManager == null) s_profileManager = new RealtimeProfileManager(Path.Combine(SettingsPath, "Profiles"));
                return s_profileManager;
            }
        }

        public static NMEAOutputPortManager NMEAOutputPortManager
        {
            get
            {
                if (s_nmeaPortManager == null) s_nmeaPortManager = new NMEAOutputPortManager(SettingsPath);
                return s_nmeaPortManager;
            }
        }

        public static RealtimeDataServerManager RealtimeDataServerManager
        {
            get
            {
                // The XmlListStore constructor reads its file at once, so the first access here
                // loads Servers.xml; the same holds for the station and Bluetooth stores below.
                if (s_serverManager == null) s_serverManager = new RealtimeDataServerManager(SettingsPath);
                return s_serverManager;
            }
        }

        public static DialUpStationManager DialUpStationManager
        {
            get
            {
                if (s_stationManager == null) s_stationManager = new DialUpStationManager(SettingsPath);
                return s_stationManager;
            }
        }

        public static PairedBluetoothDevicesManager PairedBluetoothDevicesManager
        {
            get
            {
                if (s_btManager == null) s_btManager = new PairedBluetoothDevicesManager(SettingsPath);
                return s_btManager;
            }
        }

        /// <summary>Serial line of the controller's internal GSM modem.</summary>
        public static SerialPort InternalGSMPort
        {
            get
            {
                // A new SerialPort with default settings; nothing here opens it.
                if (s_internalGSMPort == null) s_internalGSMPort = new SerialPort();
                return s_internalGSMPort;
            }
        }

        /// <summary>Loads the settings, profiles and NMEA ports and hands the ports to the device.</summary>
        public static void Startup(IntPtr hwndDesktop, int nFlags)
        {
            // Ensures the settings folder exists so later reads and saves have it; it does nothing
            // if the folder is already there.
            Directory.CreateDirectory(SettingsPath);
            // Everything is read anew from the settings folder.
            s_profileManager = null;
            s_nmeaPortManager = null;
            // Because their constructors load, the caster, station and Bluetooth stores read their
            // XML files again the next time their property is used.
            s_serverManager = null;
            s_stationManager = null;
            s_btManager = null;
            // The fresh settings object replaces the old one even if Load below fails, which
            // leaves its defaults.
            s_settings = new GNSSSettings(SettingsPath);
            try { s_settings.Load(); }
            catch (Exception ex) { log.Warn("GNSS settings not loaded: " + ex.Message); }
            // Cleared only after the settings have loaded, so the Device access below builds the
            // device from the newly loaded last used driver.
            s_device = null;
            try
            {
                // Makes sure the profile folder exists before LoadProfiles runs.
                Directory.CreateDirectory(ProfileManager.StoragePath);
                ProfileManager.LoadProfiles();
            }
            catch (Exception ex) { log.Warn("Realtime profiles not loaded: " + ex.Message); }
            try { NMEAOutputPortManager.Load(); }
            catch (Exception ex) { log.Warn("NMEA ports not loaded: " + ex.Message); }
            // Reading Device here may create the default driver. A device that takes NMEA output
            // gets the logging ports that were just loaded.
            INMEAMessagingSystem nmea = Device as INMEAMessagingSystem;
            if (nmea != null) nmea.LoggingPorts = NMEAOutputPortManager.LoggingPorts;
        }

        /// <summary>Disconnects the corrections and the device and stores the settings.</summary>
        public static void Shutdown()
        {
            // Corrections are dropped first because DisconnectRTKSource sends a command to the
            // receiver, which only happens while the device is still connected.
            try { DisconnectRTKSource(); }
            catch (Exception ex) { log.Warn(ex.Message); }
            if (s_device != null)
            {
                try { s_device.Disconnect(); }
                catch (Exception ex) { log.Warn(ex.Message); }
            }
            // Settings are saved even if either disconnect failed, since both failures are only
            // logged; if the settings were never created, nothing is saved.
            if (s_settings != null) s_settings.Save();
            // The next access to Device rebuilds it from the settings.
            s_device = null;
        }

        /// <summary>Forgets the device, so the next access builds it from the last used driver.</summary>
        public static void ResetDevice()
        {
            if (s_device != null)
            {
                // Disconnect errors are swallowed, so the device reference is cleared whatever
                // Disconnect does.
                try { s_device.Disconnect(); }
                catch (Exception) { }
            }
            s_device = null;
        }

        /// <summary>
        /// Looks for a supported antenna: first on the current device's port, then on the other
        /// serial ports. The first driver whose antenna answers becomes the last used driver, its
        /// device (on that port) the engine's device, connected.
        /// </summary>
        public static bool SearchAntenna()
        {
            // The current device's port comes first, then every system port not already listed.
            // For example, current COM3 with system COM1, COM3 gives COM3, COM1.
            List<string> lstPorts = new List<string>();
            IVirtualPort current = s_device != null ? s_device.Port : null;
            if (current != null && !string.IsNullOrEmpty(current.PortName)) lstPorts.Add(current.PortName);
            foreach (string strPort in SerialPort.GetPortNames())
                if (!lstPorts.Contains(strPort)) lstPorts.Add(strPort);

            if (s_device != null)
            {
                // Disconnecting frees the port for probing. If no antenna is found, the old device
                // stays the engine's device, disconnected.
                try { s_device.Disconnect(); }
                catch (Exception) { }
            }

            foreach (string strPort in lstPorts)
            {
                // One port object per port: its Open waits until its last Close has finished.
                ComPort port = new ComPort(strPort);
                // Only the current device's port keeps its known baud rate; other ports use
                // whatever ComPort starts with.
                ISerialPort sp = current as ISerialPort;
                if (sp != null && strPort == current.PortName) port.BaudRate = sp.BaudRate;
                foreach (ISurveyDeviceDriver drv in SurveyDeviceDriverFactory.GetDrivers(SurveyDeviceDriverType.GNSS))
                {
                    IGNSSDeviceDriver gnssDrv = drv as IGNSSDeviceDriver;
                    if (gnssDrv == null) continue;
                    string strAntenna;
                    // The probe opens and closes the port itself, so the next driver can try the
                    // same port object.
                    if (!gnssDrv.IsConnectedAntennaSupported(port, out strAntenna)) continue;

                    log.Info("Antenna " + strAntenna + " found on " + strPort);
                    // Drivers are tried in factory order and the first match wins; later drivers
                    // and ports are not probed.
                    UseAntenna(drv, port);
                    return true;
                }
            }
            return false;
        }

        /// <summary>Makes the driver the last used one, its device (on the port) the engine's device, and connects it.</summary>
        internal static void UseAntenna(ISurveyDeviceDriver drv, IVirtualPort port)
        {
            // Records the driver, gives its shared device the port, and stores that port in the
            // settings as well.
            Settings.Devices.GNSSSettings.SetSurveyDeviceDriver(drv);
            drv.Device.Port = port;
            Settings.Devices.GNSSSettings.UpdatePort(port);
            s_device = drv.Device as IGNSSDevice;
            INMEAMessagingSystem nmea = s_device as INMEAMessagingSystem;
            // Logging ports are attached again because this may be a different device from the one
            // Startup set up.
            if (nmea != null) nmea.LoggingPorts = NMEAOutputPortManager.LoggingPorts;
            s_device.Connect();
            // Saved only after Connect returns; if Connect throws, the new driver and port are
            // recorded in memory but not saved.
            Settings.Save();
        }

        /// <summary>
        /// Connects the current realtime profile's device. A mobile phone's corrections are passed
        /// on to the receiver as they arrive; a radio or SBAS feeds the receiver itself.
        /// </summary>
        public static void ConnectRTKSource()
        {
            // With no current profile set, the first Active profile in list order is chosen and
            // made current. If none is active, it throws before anything is disconnected.
            IRealtimeProfile profile = ProfileManager.CurrentProfile;
            if (profile == null)
            {
                for (int i = 0; i < ProfileManager.Count && profile == null; i++)
                    if (ProfileManager[i].Active) profile = ProfileManager[i];
                if (profile == null) throw new InvalidOperationException("No realtime profile is active.");
                ProfileManager.CurrentProfile = profile;
            }
            IRealtimeDevice rtDevice = profile.Device;
            if (rtDevice == null) throw new InvalidOperationException("The realtime profile has no device.");
            // Any earlier source is dropped first, so at most one realtime device's event is wired
            // to the receiver at a time.
            DisconnectRTKSource();

            // Only a receiver of this device type gets the interface command and the forwarded
            // corrections; any other device just has the source connected.
            GNSSNovatelDevice receiver = Device as GNSSNovatelDevice;
            if (receiver != null && receiver.IsConnected())
                receiver.SendCommand("INTERFACEMODE " + GetInterfaceMode(rtDevice) + " NOVATEL ON");

            // Hooked before Connect so that corrections raised during Connect already reach the
            // receiver, and unhooked again if Connect throws so no stale handler remains.
            if (receiver != null) rtDevice.OnCorrectionDataReceived += receiver.WriteRealtimeData;
            try
            {
                rtDevice.Connect();
            }
            catch (Exception)
            {
                if (receiver != null) rtDevice.OnCorrectionDataReceived -= receiver.WriteRealtimeData;
                throw;
            }
            // State is recorded only after Connect succeeds, so DisconnectRTKSource ignores a
            // failed attempt.
            s_rtDevice = rtDevice;
            // Null unless the realtime device is a phone.
            s_rtkPhone = rtDevice as MobilePhone;
            s_bRTKConnected = true;
        }

        private static string GetInterfaceMode(IRealtimeDevice rtDevice)
        {
            // Only a radio connection carries a data format; any other source is treated as RTCM
            // v3. For example, a radio set to CMR+ gives "CMR", and a format not listed below
            // gives "RTCM".
            RadioConnection radio = rtDevice.SourceConnection as RadioConnection;
            RTKDataFormat eFormat = radio != null ? radio.RealtimeCorrectionSettings.DataFormat : RTKDataFormat.RTCM_v3;
            switch (eFormat)
            {
                case RTKDataFormat.CMR_plus:
                case RTKDataFormat.AlrinorCMR:
                    return "CMR";
                case RTKDataFormat.RTCM_v3:
                    return "RTCMV3";
                default:
                    return "RTCM";
            }
        }

        public static void DisconnectRTKSource()
        {
            if (!s_bRTKConnected) return;
            // Disconnects the current profile's device, which is the one ConnectRTKSource
            // connected unless CurrentProfile has changed since.
            IRealtimeProfile profile = ProfileManager.CurrentProfile;
            GNSSNovatelDevice receiver = s_device as GNSSNovatelDevice;
            // Removing the handler needs the same receiver method that was added, since delegates
            // compare by target and method.
            if (s_rtDevice != null && receiver != null) s_rtDevice.OnCorrectionDataReceived -= receiver.WriteRealtimeData;
            s_rtDevice = null;
            s_rtkPhone = null;
            if (profile != null && profile.Device != null) profile.Device.Disconnect();
            // Switches the receiver's correction input off again.
            if (receiver != null && receiver.IsConnected()) receiver.SendCommand("INTERFACEMODE NONE NOVATEL ON");
            s_bRTKConnected = false;
        }

        /// <summary>True while corrections flow: a phone must still hold its caster connection.</summary>
        public static bool IsRTKSourceConnected()
        {
            if (!s_bRTKConnected) return false;
            // A radio or SBAS source counts as connected once it has been set up; a phone also
            // needs IsConnected to be true.
            return s_rtkPhone == null || s_rtkPhone.IsConnected;
        }

        public static void CreateSBASProfile()
        {
            // The new profile gets the SBAS name and device, and is saved to its own storage
            // before it joins the manager's list.
            IRealtimeProfile profile = ProfileManager.CreateProfile();
            profile.Name = AppUtilities.SBASProfileName;
            profile.Device = new SBASDevice();
            profile.Save();
            ProfileManager.AddProfile(profile);
        }

        public static void ShowAboutDialog()
        {
            Product product = Product.Info(ApplicationType);
            System.Windows.Forms.MessageBox.Show(product.Name + " " + product.Version, "GNSS");
        }

        /// <summary>Shows the GNSS settings (antenna, quality, realtime profiles, NMEA ports); OK stores them.</summary>
        public static void ShowSettingsDialog(System.Windows.Forms.IWin32Window owner)
        {
            // The dialog's result is not used here; any storing on OK happens inside the dialog.
            using (GNSSSettingsDialog dlg = new GNSSSettingsDialog(Settings, ApplicationType))
            {
                dlg.ShowDialog(owner);
            }
        }
    }

    /// <summary>The survey device drivers the engine knows: the Alrinor GNSS antennas.</summary>
    internal class SurveyDeviceDriverFactory
    {
        /// <summary>
        /// The driver list in fixed order; the cable searches probe drivers in this order.
        /// </summary>
        private readonly List<ISurveyDeviceDriver> m_lstDrivers = new List<ISurveyDeviceDriver>();

        public SurveyDeviceDriverFactory()
        {
            // Each driver is given its ID, display name, sensor type and the single antenna code
            // it accepts.
            m_lstDrivers.Add(new GNSSDeviceDriver(AlrinorSurveyDeviceDriverIDs.GNSS.GG02, "GG02", GNSSSensorType.GG02plus, GNSSAntennaCode.GG02plus));
            m_lstDrivers.Add(new GNSSDeviceDriver(AlrinorSurveyDeviceDriverIDs.GNSS.GG03, "GG03", GNSSSensorType.GG03, GNSSAntennaCode.GG03));
            m_lstDrivers.Add(new GNSSDeviceDriver(AlrinorSurveyDeviceDriverIDs.GNSS.GS0506, "GS05/GS06", GNSSSensorType.GS0506, GNSSAntennaCode.GS0506));
        }

        public IList<ISurveyDeviceDriver> GetDrivers(SurveyDeviceDriverType eType)
        {
            // A flags test, so a driver matches when it shares any bit with the requested type.
            return m_lstDrivers.FindAll(delegate(ISurveyDeviceDriver d) { return (d.Type & eType) != 0; });
        }

        public ISurveyDeviceDriver GetDriverByID(Guid id)
        {
            // Null when no driver has the ID; the Device getter relies on its default ID being
            // present in this list.
            return m_lstDrivers.Find(delegate(ISurveyDeviceDriver d) { return d.ID == id; });
        }
    }

    /// <summary>Driver of one Alrinor GNSS antenna type: its device and the antennas it accepts.</summary>
    internal class GNSSDeviceDriver : ISurveyDeviceDriver, IGNSSDeviceDriver
    {
        private readonly Guid m_id;
        private readonly string m_strName;
        private readonly GNSSAntennaCode[] m_arrAntennas;
        /// <summary>
        /// One device per driver, created once and handed out by Device, so a port set on it
        /// persists between calls.
        /// </summary>
        private readonly GNSSNovatelDevice m_device;

        public GNSSDeviceDriver(Guid id, string strName, GNSSSensorType eSensor, params GNSSAntennaCode[] arrAntennas)
        {
            m_id = id;
            m_strName = strName;
            m_arrAntennas = arrAntennas;
            m_device = new GNSSNovatelDevice(eSensor, arrAntennas);
        }

        public Guid ID { get { return m_id; } }
        /// <summary>The picture of the antenna in the driver list: its name on a tile.</summary>
        public System.Drawing.Image Image
        {
            get
            {
                // A new 32×32 bitmap on every read, which the caller then owns.
                System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(32, 32);
                using (System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(bmp))
                using (System.Drawing.Font font = new System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 7f))
                {
                    g.Clear(System.Drawing.Color.LightSteelBlue);
                    g.DrawString(m_strName, font, System.Drawing.Brushes.Black, 1, 10);
                }
                return bmp;
            }
        }
        public SurveyDeviceDriverType Type { get { return SurveyDeviceDriverType.GNSS; } }
        public string Name { get { return m_strName; } }
        public string Description { get { return "Alrinor " + m_strName + " GNSS antenna"; } }
        public string Manufacturer { get { return "Alrinor"; } }
        public ISurveyDevice Device { get { return m_device; } }
        public bool IsDeviceEmbedded() { return false; }
        public bool IsDriverInstalled() { return true; }

        public IGNSSAntenna[] SupportedAntennas
        {
            // New antenna objects are built from the codes on each read; a code that GNSSAntenna
            // rejects would throw here.
            get { return Array.ConvertAll<GNSSAntennaCode, IGNSSAntenna>(m_arrAntennas, delegate(GNSSAntennaCode c) { return new GNSSAntenna(c); }); }
        }

        public bool IsAntennaNameValid(string strName)
        {
            // Compares case-insensitively with the enum names, so any casing of a listed code's
            // name matches.
            foreach (GNSSAntennaCode c in m_arrAntennas)
                if (string.Equals(c.ToString(), strName, StringComparison.OrdinalIgnoreCase)) return true;
            return false;
        }

        /// <summary>Asks whatever answers on the port for its antenna type; the port is closed again.</summary>
        public bool IsConnectedAntennaSupported(IVirtualPort vtPort, out string strAntennaName)
        {
            strAntennaName = "";
            // A separate probe device, so the driver's own device and its port setting stay
            // untouched.
            GNSSNovatelDevice probe = new GNSSNovatelDevice(m_device.SensorType, m_arrAntennas);
            probe.Port = vtPort;
            try
            {
                GNSSAntennaCode eCode = probe.QueryAntennaType();
                // An answer with an antenna code this driver does not list counts as unsupported.
                if (Array.IndexOf(m_arrAntennas, eCode) < 0) return false;
                strAntennaName = eCode.ToString();
                return true;
            }
            catch (Exception)
            {
                // Any exception while querying counts as no supported antenna on this port.
                return false;
            }
            finally
            {
                // Runs on every path, so the port is released before the next driver or port is
                // tried.
                probe.Disconnect();
            }
        }
    }

    /// <summary>The NTRIP casters the user has entered, kept in Servers.xml.</summary>
    internal class RealtimeDataServerManager : XmlListStore<RealtimeDataServer>
    {
        public RealtimeDataServerManager(string strPath) : base(Path.Combine(strPath, "Servers.xml")) { }

        /// <summary>
        /// Returns null when no server has the ID; RemoveServer removes every entry with that ID.
        /// </summary>
        public RealtimeDataServer QueryServer(Guid id) { return Items.Find(delegate(RealtimeDataServer s) { return s.ID == id; }); }
        public void AddServer(RealtimeDataServer server) { Items.Add(server); }
        public void RemoveServer(Guid id) { Items.RemoveAll(delegate(RealtimeDataServer s) { return s.ID == id; }); }
        /// <summary>
        /// Name uniqueness is checked ignoring case.
        /// </summary>
        public bool IsServerNameUnique(string strName) { return !Items.Exists(delegate(RealtimeDataServer s) { return string.Equals(s.Name, strName, StringComparison.OrdinalIgnoreCase); }); }
    }

    /// <summary>The dial-up base stations the user has entered, kept in Stations.xml.</summary>
    internal class DialUpStationManager : XmlListStore<DialUpStation>
    {
        public DialUpStationManager(string strPath) : base(Path.Combine(strPath, "Stations.xml")) { }

        /// <summary>
        /// Returns null when no station has the ID; RemoveStation removes every entry with that ID.
        /// </summary>
        public DialUpStation QueryStation(Guid id) { return Items.Find(delegate(DialUpStation s) { return s.ID == id; }); }
        public void AddStation(DialUpStation station) { Items.Add(station); }
        public void RemoveStation(Guid id) { Items.RemoveAll(delegate(DialUpStation s) { return s.ID == id; }); }
        /// <summary>
        /// Name uniqueness is checked ignoring case.
        /// </summary>
        public bool IsStationNameUnique(string strName) { return !Items.Exists(delegate(DialUpStation s) { return string.Equals(s.Name, strName, StringComparison.OrdinalIgnoreCase); }); }
    }

    /// <summary>The Bluetooth radios and modems paired with the controller, kept in PairedDevices.xml.</summary>
    internal class PairedBluetoothDevicesManager : XmlListStore<BluetoothDevice>
    {
        public PairedBluetoothDevicesManager(string strPath) : base(Path.Combine(strPath, "PairedDevices.xml")) { }

        /// <summary>
        /// Radios are the entries with IsModem false; each call returns a new array.
        /// </summary>
        public BluetoothDevice[] GetPairedRadioDevices() { return Items.FindAll(delegate(BluetoothDevice d) { return !d.IsModem; }).ToArray(); }
        public BluetoothDevice[] GetPairedModemDevices() { return Items.FindAll(delegate(BluetoothDevice d) { return d.IsModem; }).ToArray(); }

        public void AddSerialPortDevice(BluetoothDevice device)
        {
            // Replaces any entry with the same address, so adding a device again leaves one entry,
            // now at the end of the list.
            Items.RemoveAll(delegate(BluetoothDevice d) { return d.Address == device.Address; });
            Items.Add(device);
        }
    }

    /// <summary>A list of settings objects stored in one XML file of the settings folder.</summary>
    internal class XmlListStore<T>
    {
        private readonly string m_strFile;
        /// <summary>
        /// Load replaces the whole list, so a reference to the old list taken earlier no longer
        /// sees the stored items.
        /// </summary>
        protected List<T> Items = new List<T>();

        protected XmlListStore(string strFile)
        {
            m_strFile = strFile;
            // The file is read on construction; a missing file gives an empty list.
            Load();
        }

        public int Count { get { return Items.Count; } }
        public T this[int nIndex] { get { return Items[nIndex]; } }
        public void Add(T item) { Items.Add(item); }
        public void Remove(T item) { Items.Remove(item); }

        public void Load()
        {
            // Reset first, so a missing file, a file without a list, or a read that throws leaves
            // an empty list rather than the previous items.
            Items = new List<T>();
            if (!File.Exists(m_strFile)) return;
            using (FileStream fs = File.OpenRead(m_strFile))
            using (Utilities.XmlFormatter xf = new Utilities.XmlFormatter(Utilities.XmlFormatter.CreateReader(fs)))
            {
                List<T> lst = xf.Deserialize("Items", new Type[] { typeof(List<T>), typeof(T) }) as List<T>;
                // A result that is not a List<T> is ignored, keeping the empty list.
                if (lst != null) Items = lst;
            }
        }

        public void Save()
        {
            // The folder is created first; FileMode.Create then truncates any existing file.
            Directory.CreateDirectory(Path.GetDirectoryName(m_strFile));
            using (FileStream fs = File.Open(m_strFile, FileMode.Create, FileAccess.Write))
            using (Utilities.XmlFormatter xf = new Utilities.XmlFormatter(Utilities.XmlFormatter.CreateWriter(fs)))
            {
                // Items are written under a Root element with the element name that Load reads
                // back.
                xf.Writer.WriteStartElement("Root");
                xf.Serialize("Items", Items);
                xf.Writer.WriteEndElement();
            }
        }
    }
}
