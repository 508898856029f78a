/*
 * Defines the stored model of correction sources and the devices that carry them, with fixed XML
 * type names and namespaces. A device implements IRealtimeDevice and pairs a source connection
 * (NTRIP internet, dial-up, radio or SBAS) with a device connection. Connect starts delivery and
 * Disconnect stops it. MobilePhone logs in to an NTRIP mount point over TCP and Radio reads its
 * serial port, each on a background thread that raises OnCorrectionDataReceived with a buffer and
 * a byte count. Live sockets, ports and threads sit in fields marked XmlIgnore and NonSerialized,
 * so they stay out of the stored form.
 */
using System;
using System.IO.Ports;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml.Serialization;
using ALRINOR.Zeno.Devices;

namespace ALRINOR.Zeno.GNSS.Realtime
{
    // The realtime (RTK/DGPS correction) model that RealtimeProfile stores and the engine connects:
    // a profile holds a device (mobile phone, radio, SBAS), the device a source connection (where
    // the corrections come from) and a device connection (how the controller reaches the device).

    interface IRealtimeProfile
    {
        Guid ID { get; }
        bool Active { get; set; }
        bool Locked { get; set; }
        string Name { get; set; }
        string FileName { get; set; }
        string Description { get; set; }
        RealtimeProfileType Type { get; }
        IRealtimeDevice Device { get; set; }
        void Load();
        void Save();
        void Activate();
        void Deactivate();
    }

    /// <summary>
    /// Connect must come before any correction data arrives, and Disconnect ends it. The
    /// implementations here allow Connect again: MobilePhone closes its old stream first, Radio
    /// reuses its port, and SBASDevice does nothing.
    /// </summary>
    interface IRealtimeDevice
    {
        IRealtimeSourceConnection SourceConnection { get; set; }
        IRealtimeDeviceConnection DeviceConnection { get; set; }
        void Connect();
        void Disconnect();
        /// <summary>
        /// Handlers get a buffer and a count, and only the first count bytes are new. MobilePhone
        /// hands over the same buffer for every block, so a handler must copy what it keeps.
        /// </summary>
        event RealtimeDeviceEvents.OnCorrectionDataReceivedEventHandler OnCorrectionDataReceived;
    }

    interface IRealtimeDeviceConnection
    {
        RealtimeDeviceConnectionType Type { get; }
    }

    interface IRealtimeSourceConnection
    {
        /// <summary>
        /// Each source class returns a fixed value: INTERNET for internet, DIALUP for dial-up,
        /// EXTERNAL for radio, INTERNALGPS for SBAS.
        /// </summary>
        RealtimeSourceConnectionType Type { get; }
    }

    /// <summary>An NTRIP caster: address, port and login.</summary>
    [Serializable]
    [XmlType(TypeName = "RealtimeDataServer", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class RealtimeDataServer
    {
        [XmlElement(ElementName = "Name")] private string m_strName;
        [XmlElement(ElementName = "Address")] private string m_strAddress;
        /// <summary>
        /// New servers start at port 2101, the port NTRIP casters commonly use.
        /// </summary>
        [XmlElement(ElementName = "PortNumber")] private int m_nPortNumber = 2101;
        [XmlElement(ElementName = "UserID")] private string m_strUserID;
        [XmlElement(ElementName = "Password")] private string m_strPassword;
        /// <summary>
        /// Each new instance gets a fresh identifier, and ID has no setter, so code outside the
        /// class can't change it.
        /// </summary>
        [XmlElement(ElementName = "ID")] private Guid m_ID = Guid.NewGuid();
        [XmlElement(ElementName = "UseNTRIP")] private bool m_bUseNTRIP = true;

        public Guid ID { get { return m_ID; } }
        public bool UseNTRIP { get { return m_bUseNTRIP; } set { m_bUseNTRIP = value; } }
        /// <summary>
        /// Converting a server to text gives its Name.
        /// </summary>
        public override string ToString() { return m_strName; }

        public string Name { get { return m_strName; } set { m_strName = value; } }
        public string Address { get { return m_strAddress; } set { m_strAddress = value; } }
        public int PortNumber { get { return m_nPortNumber; } set { m_nPortNumber = value; } }
        /// <summary>
        /// MobilePhone.Connect takes the caster login from this UserID and Password, not from
        /// InternetConnection's own ones.
        /// </summary>
        public string UserID { get { return m_strUserID; } set { m_strUserID = value; } }
        public string Password { get { return m_strPassword; } set { m_strPassword = value; } }
    }

    /// <summary>Corrections from an NTRIP caster over the internet.</summary>
    [Serializable]
    [XmlType(TypeName = "InternetConnection", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class InternetConnection : IRealtimeSourceConnection
    {
        /// <summary>
        /// A new connection starts with an empty server object, so Server is non-null until someone
        /// assigns null; MobilePhone.Connect still checks.
        /// </summary>
        [XmlElement(ElementName = "Server")] private RealtimeDataServer m_Server = new RealtimeDataServer();
        /// <summary>
        /// Sent as the request path, e.g. "MP1" gives GET /MP1. A null value gives GET /, which a
        /// caster answers with its source table, so Connect then fails the status check.
        /// </summary>
        [XmlElement(ElementName = "MountpointID")] private string m_strMountpointID;
        /// <summary>
        /// When true, MobilePhone.Connect adds Basic authorization built from the server's login.
        /// </summary>
        [XmlElement(ElementName = "UseAuthentication")] private bool m_bUseAuthentication = true;
        [XmlElement(ElementName = "UserID")] private string m_strUserID;
        [XmlElement(ElementName = "Password")] private string m_strPassword;
        [XmlElement(ElementName = "DeviceType")] private RealtimeDeviceType m_eDeviceType;
        [XmlElement(ElementName = "CorrectionSettings")] private RealtimeCorrectionSettings m_CorrectionSettings = new RealtimeCorrectionSettings();
        /// <summary>
        /// Set by the two Activate methods and cleared by Disconnect; it remembers which link
        /// Disconnect must tear down.
        /// </summary>
        [XmlIgnore] [NonSerialized] private IRealtimeDeviceConnection m_activeConnection;

        /// <summary>Login of the mobile network (APN or dial-up account).</summary>
        public string UserID { get { return m_strUserID; } set { m_strUserID = value; } }
        public string Password { get { return m_strPassword; } set { m_strPassword = value; } }
        public RealtimeDeviceType DeviceType { get { return m_eDeviceType; } set { m_eDeviceType = value; } }
        public RealtimeCorrectionSettings RealtimeCorrectionSettings { get { return m_CorrectionSettings; } set { m_CorrectionSettings = value; } }

        /// <summary>Brings the internet link up over a Bluetooth phone (its serial port service).</summary>
        public void ActivateConnectionViaBluetooth(IRealtimeDeviceConnection deviceConnection)
        {
            // Only a BluetoothConnection with a paired device is accepted. A null or other
            // connection throws and leaves the previous active connection in place.
            BluetoothConnection bt = deviceConnection as BluetoothConnection;
            if (bt == null || bt.Device == null) throw new Exception("No paired Bluetooth phone for the connection.");
            m_activeConnection = deviceConnection;
        }

        /// <summary>Brings the internet link up over the controller's internal modem.</summary>
        public void ActivateConnectionViaInternalModem(IRealtimeDeviceConnection deviceConnection)
        {
            // The modem is switched on before the connection is recorded, so if SwitchONModem
            // throws, m_activeConnection keeps its old value.
            InternalGSMConnection gsm = deviceConnection as InternalGSMConnection;
            if (gsm == null) throw new Exception("The connection is not the internal modem.");
            gsm.SwitchONModem();
            m_activeConnection = deviceConnection;
        }

        public void Disconnect()
        {
            // Only the internal modem is switched off; a Bluetooth link is just forgotten. A
            // second call finds the field null and does nothing more.
            InternalGSMConnection gsm = m_activeConnection as InternalGSMConnection;
            if (gsm != null) gsm.SwitchOFFModem();
            m_activeConnection = null;
        }

        public RealtimeDataServer Server { get { return m_Server; } set { m_Server = value; } }
        public string MountpointID { get { return m_strMountpointID; } set { m_strMountpointID = value; } }
        public bool UseAuthentication { get { return m_bUseAuthentication; } set { m_bUseAuthentication = value; } }
        public RealtimeSourceConnectionType Type { get { return RealtimeSourceConnectionType.INTERNET; } }
    }

    /// <summary>Internet over a packet-data access point (GPRS/UMTS).</summary>
    [Serializable]
    [XmlType(TypeName = "InternetConnectionAPN", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class InternetConnectionAPN : InternetConnection
    {
        [XmlElement(ElementName = "APN")] private string m_strAPN;
        public string APN { get { return m_strAPN; } set { m_strAPN = value; } }
    }

    /// <summary>Internet over a dial-up (RAS) entry.</summary>
    [Serializable]
    [XmlType(TypeName = "InternetConnectionDialUp", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class InternetConnectionDialUp : InternetConnection
    {
        [XmlElement(ElementName = "AccessPoint")] private DialUpStation m_AccessPoint;
        public DialUpStation AccessPoint { get { return m_AccessPoint; } set { m_AccessPoint = value; } }
        [XmlElement(ElementName = "EntryName")] private string m_strEntryName;
        public string EntryName { get { return m_strEntryName; } set { m_strEntryName = value; } }
    }

    /// <summary>Internet over a connection the controller already has.</summary>
    [Serializable]
    [XmlType(TypeName = "InternetConnectionActive", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class InternetConnectionActive : InternetConnection
    {
    }

    /// <summary>Corrections from a base station reached by a phone call.</summary>
    [Serializable]
    [XmlType(TypeName = "DialUpConnection", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class DialUpConnection : IRealtimeSourceConnection
    {
        [XmlElement(ElementName = "Station")] private DialUpStation m_Station;
        [XmlElement(ElementName = "CorrectionSettings")] private RealtimeCorrectionSettings m_CorrectionSettings = new RealtimeCorrectionSettings();
        public DialUpStation ReferenceStation { get { return m_Station; } set { m_Station = value; } }
        public RealtimeCorrectionSettings RealtimeCorrectionSettings { get { return m_CorrectionSettings; } set { m_CorrectionSettings = value; } }
        public RealtimeSourceConnectionType Type { get { return RealtimeSourceConnectionType.DIALUP; } }
    }

    /// <summary>Corrections the receiver takes from SBAS satellites itself.</summary>
    [Serializable]
    [XmlType(TypeName = "SBASConnection", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class SBASConnection : IRealtimeSourceConnection
    {
        public RealtimeSourceConnectionType Type { get { return RealtimeSourceConnectionType.INTERNALGPS; } }
    }

    /// <summary>
    /// Each internet, dial-up and radio source creates its own instance, so changing one source's
    /// settings leaves the others as they are.
    /// </summary>
    [Serializable]
    [XmlType(TypeName = "RealtimeCorrectionSettings", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class RealtimeCorrectionSettings
    {
        /// <summary>
        /// New settings assume RTCM version 3, and the antenna name starts empty rather than null.
        /// </summary>
        [XmlElement(ElementName = "DataFormat")] private RTKDataFormat m_eDataFormat = RTKDataFormat.RTCM_v3;
        [XmlElement(ElementName = "ReferenceAntennaName")] private string m_strReferenceAntennaName = "";
        public RTKDataFormat DataFormat { get { return m_eDataFormat; } set { m_eDataFormat = value; } }
        public string ReferenceAntennaName { get { return m_strReferenceAntennaName; } set { m_strReferenceAntennaName = value; } }
    }

    /// <summary>Corrections from a radio modem receiving a base station.</summary>
    [Serializable]
    [XmlType(TypeName = "RadioConnection", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class RadioConnection : IRealtimeSourceConnection
    {
        [XmlElement(ElementName = "DeviceType")] private RadioDeviceType m_eDeviceType = RadioDeviceType.Radio;
        [XmlElement(ElementName = "CorrectionSettings")] private RealtimeCorrectionSettings m_Settings = new RealtimeCorrectionSettings();
        public RadioDeviceType DeviceType { get { return m_eDeviceType; } set { m_eDeviceType = value; } }
        public RealtimeCorrectionSettings RealtimeCorrectionSettings { get { return m_Settings; } set { m_Settings = value; } }
        public RealtimeSourceConnectionType Type { get { return RealtimeSourceConnectionType.EXTERNAL; } }
    }

    /// <summary>
    /// A mobile phone (internal or external GSM/CDMA modem) that fetches corrections from an NTRIP
    /// caster. Connect logs in to the caster's mount point and hands every received block to
    /// CorrectionsReceived; Disconnect ends the stream.
    /// </summary>
    [Serializable]
    [XmlType(TypeName = "MobilePhone", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class MobilePhone : IRealtimeDevice, IMobilePhone
    {
        /// <summary>
        /// Unlike Radio's fixed ID, every phone gets its own identifier when created.
        /// </summary>
        [XmlElement(ElementName = "ID")] private Guid m_ID = Guid.NewGuid();
        [XmlElement(ElementName = "CanDelete")] private bool m_bCanDelete = true;
        [XmlElement(ElementName = "IsReadOnly")] private bool m_bIsReadOnly;
        [XmlElement(ElementName = "CommunicationSettings")] private Ports.ComPortConnection m_CommunicationSettings;
        [XmlElement(ElementName = "PIN")] private string m_strPIN;
        [XmlElement(ElementName = "PUK")] private string m_strPUK;

        public Guid ID { get { return m_ID; } }
        public bool CanDelete { get { return m_bCanDelete; } set { m_bCanDelete = value; } }
        public bool IsReadOnly { get { return m_bIsReadOnly; } set { m_bIsReadOnly = value; } }
        public Ports.ComPortConnection CommunicationSettings { get { return m_CommunicationSettings; } set { m_CommunicationSettings = value; } }
        public string PIN { get { return m_strPIN; } set { m_strPIN = value; } }
        public string PUK { get { return m_strPUK; } set { m_strPUK = value; } }

        [XmlElement(ElementName = "DeviceType")] private RealtimeDeviceType m_eDeviceType = RealtimeDeviceType.GSM;
        [XmlElement(ElementName = "Commands")] private ATCommands m_Commands = new ATCommands();
        /// <summary>
        /// Typed by interface; Connect accepts only an InternetConnection source.
        /// </summary>
        [XmlElement(ElementName = "SourceConnection")] private IRealtimeSourceConnection m_SourceConnection;
        [XmlElement(ElementName = "DeviceConnection")] private IRealtimeDeviceConnection m_DeviceConnection;

        /// <summary>
        /// Live state of one caster session: the socket, the reader thread, and a flag the reader
        /// loop checks. The flag is volatile, so a Disconnect on another thread is seen by the
        /// loop.
        /// </summary>
        [XmlIgnore] [NonSerialized] private TcpClient m_tcpClient;
        [XmlIgnore] [NonSerialized] private Thread m_threadReceive;
        [XmlIgnore] [NonSerialized] private volatile bool m_bConnected;

        /// <summary>Blocks of correction data as they arrive from the caster.</summary>
        public event RealtimeDeviceEvents.OnCorrectionDataReceivedEventHandler OnCorrectionDataReceived;

        public RealtimeDeviceType DeviceType { get { return m_eDeviceType; } set { m_eDeviceType = value; } }
        public ATCommands Commands { get { return m_Commands; } set { m_Commands = value; } }
        public IRealtimeSourceConnection SourceConnection { get { return m_SourceConnection; } set { m_SourceConnection = value; } }
        public IRealtimeDeviceConnection DeviceConnection { get { return m_DeviceConnection; } set { m_DeviceConnection = value; } }
        public bool IsConnected { get { return m_bConnected; } }

        public void Connect()
        {
            // InternetConnection and its APN, dial-up and active subclasses pass this test;
            // dial-up, radio and SBAS sources throw.
            InternetConnection inet = m_SourceConnection as InternetConnection;
            if (inet == null || inet.Server == null)
                throw new NotSupportedException("The mobile phone has no internet source connection.");
            // Closes any earlier session first, so a repeated Connect doesn't leave the old socket
            // open.
            Disconnect();

            TcpClient client = new TcpClient();
            client.Connect(inet.Server.Address, inet.Server.PortNumber);
            NetworkStream stream = client.GetStream();
            // Ten seconds guards only the status line; the reader thread then waits without limit.
            stream.ReadTimeout = 10000;
            StringBuilder sbRequest = new StringBuilder();
            sbRequest.Append("GET /" + inet.MountpointID + " HTTP/1.0\r\n");
            sbRequest.Append("User-Agent: NTRIP ZenoGNSS/1.0\r\n");
            if (inet.UseAuthentication)
            {
                // A null user or password concatenates as empty, e.g. user "u" with no password
                // encodes "u:".
                string strLogin = inet.Server.UserID + ":" + inet.Server.Password;
                sbRequest.Append("Authorization: Basic " + Convert.ToBase64String(Encoding.ASCII.GetBytes(strLogin)) + "\r\n");
            }
            // The blank line ends the headers; the caster waits for it before it replies.
            sbRequest.Append("\r\n");
            byte[] arrRequest = Encoding.ASCII.GetBytes(sbRequest.ToString());
            stream.Write(arrRequest, 0, arrRequest.Length);

            // The caster answers one status line; anything but "ICY 200 OK" is a refusal.
            StringBuilder sbLine = new StringBuilder();
            int nByte;
            // Reads byte by byte up to the newline, so no correction bytes after the status line
            // are pulled into a buffer here. They stay in the stream for the reader thread, and
            // Trim drops the trailing CR.
            while ((nByte = stream.ReadByte()) >= 0 && nByte != '\n')
                sbLine.Append((char)nByte);
            string strStatus = sbLine.ToString().Trim();
            // Exact match only: "HTTP/1.1 200 OK" or a source table reply counts as refusal.
            if (strStatus != "ICY 200 OK")
            {
                client.Close();
                throw new Exception("The caster refused the mount point: " + strStatus);
            }

            // The session is recorded only after the status check passes, so a refused mount point
            // leaves the phone disconnected.
            m_tcpClient = client;
            m_bConnected = true;
            m_threadReceive = new Thread(ReceiveCorrections);
            // Background, so a running reader doesn't keep the process alive.
            m_threadReceive.IsBackground = true;
            // The stream is passed in rather than read from m_tcpClient, which Disconnect sets to
            // null while the thread may still run.
            m_threadReceive.Start(stream);
        }

        private void ReceiveCorrections(object objStream)
        {
            NetworkStream stream = (NetworkStream)objStream;
            byte[] arrBuffer = new byte[1024];
            try
            {
                // A caster may stay silent between blocks, so the read waits without limit. The
                // loop ends when the caster closes (Read returns 0) or Disconnect closes the
                // socket (Read throws).
                stream.ReadTimeout = Timeout.Infinite;
                int n;
                while (m_bConnected && (n = stream.Read(arrBuffer, 0, arrBuffer.Length)) > 0)
                {
                    // Copying the delegate avoids a race where the last handler is removed between
                    // the null check and the call. The same 1024-byte buffer goes to every call,
                    // e.g. a 300-byte block passes n = 300 and only those bytes are new.
                    RealtimeDeviceEvents.OnCorrectionDataReceivedEventHandler handler = OnCorrectionDataReceived;
                    if (handler != null) handler(arrBuffer, n);
                }
            }
            catch (Exception)
            {
            }
            // Runs on every exit, normal or by exception, so IsConnected turns false when the
            // caster drops the stream; the socket itself is closed only by Disconnect.
            m_bConnected = false;
        }

        public void Disconnect()
        {
            // Cleared first so the reader loop stops at its next check.
            m_bConnected = false;
            if (m_tcpClient != null)
            {
                m_tcpClient.Close();
                m_tcpClient = null;
            }
            // The join is skipped when Disconnect runs on the reader thread, e.g. from an event
            // handler, since a thread can't wait for its own end. Otherwise it waits at most two
            // seconds and then drops the reference anyway.
            if (m_threadReceive != null && m_threadReceive != Thread.CurrentThread)
                m_threadReceive.Join(2000);
            m_threadReceive = null;
        }
    }

    /// <summary>
    /// A radio modem wired to the receiver: the corrections go from the radio to the receiver
    /// directly, the controller only configures the radio over its serial line.
    /// </summary>
    [Serializable]
    [XmlType(TypeName = "Radio", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class Radio : IRealtimeDevice, IRadio
    {
        public delegate void OnConnectedToDeviceEventHandler(bool bSuccess);

        /// <summary>Whether the radio's serial line could be opened and set up.</summary>
        public event OnConnectedToDeviceEventHandler OnConnectedToDevice;
        /// <summary>Correction data the radio passes on, as it arrives on its serial line.</summary>
        public event RealtimeDeviceEvents.OnCorrectionDataReceivedEventHandler OnCorrectionDataReceived;

        protected static readonly log4net.ILog log = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.Realtime.Radio");

        /// <summary>
        /// Protected so subclasses' ConfigureDevice can create and open it. It is created once and
        /// kept across Connect and Disconnect.
        /// </summary>
        [XmlIgnore] [NonSerialized] protected SerialPort m_SerialPort;
        [XmlIgnore] [NonSerialized] private Thread m_threadReceive;
        [XmlElement(ElementName = "CanDelete")] private bool m_bCanDelete = true;
        [XmlElement(ElementName = "IsReadOnly")] private bool m_bIsReadOnly;
        [XmlElement(ElementName = "DeviceConnection")] protected IRealtimeDeviceConnection m_rtDeviceConnection;
        /// <summary>
        /// A radio starts with a RadioConnection source.
        /// </summary>
        [XmlElement(ElementName = "SourceConnection")] private IRealtimeSourceConnection m_SourceConnection = new RadioConnection();

        public virtual IRealtimeSourceConnection SourceConnection { get { return m_SourceConnection; } set { m_SourceConnection = value; } }
        public virtual IRealtimeDeviceConnection DeviceConnection { get { return m_rtDeviceConnection; } set { m_rtDeviceConnection = value; } }
        /// <summary>
        /// A fixed identifier for the class: every Radio reports the same value, unlike
        /// MobilePhone's per-instance ID. BeaconRadio overrides it.
        /// </summary>
        public virtual Guid ID { get { return new Guid("{0F3E2B6A-5C1D-4A8E-9B7F-2D6C4E8A1B35}"); } }
        public virtual int RadioChannel { get; set; }
        /// <summary>
        /// In this class Frequency always reads NaN and ignores writes.
        /// </summary>
        public virtual double Frequency { get { return double.NaN; } set { } }
        public bool CanDelete { get { return m_bCanDelete; } set { m_bCanDelete = value; } }
        public bool IsReadOnly { get { return m_bIsReadOnly; } set { m_bIsReadOnly = value; } }
        /// <summary>A radio on a cable is there or not: there is nothing to scan for.</summary>
        public void Scan() { }

        /// <summary>Opens the radio's serial line (a plain radio needs no further setting).</summary>
        public virtual void ConfigureDevice()
        {
            // The device connection must supply serial settings. The port is built from them only
            // once, so settings changed after the first call have no effect on this object.
            Ports.ISerialPort sp = DeviceConnection as Ports.ISerialPort;
            if (sp == null) throw new Exception("Serial port not created!");
            if (m_SerialPort == null)
                m_SerialPort = new SerialPort(sp.PortName, sp.BaudRate, sp.Parity, sp.DataBits, sp.StopBits);
            // Also reopens a port that Disconnect closed.
            if (!m_SerialPort.IsOpen) m_SerialPort.Open();
        }

        public void Connect()
        {
            try
            {
                ConfigureDevice();
            }
            catch (Exception)
            {
                // Listeners hear of the failure before the exception is rethrown to the caller
                // with its original stack trace.
                if (OnConnectedToDevice != null) OnConnectedToDevice(false);
                throw;
            }
            // Read on a thread of its own, as Mono never raises SerialPort.DataReceived.
            if (m_threadReceive == null || !m_threadReceive.IsAlive)
            {
                m_threadReceive = new Thread(ReceiveCorrections);
                m_threadReceive.IsBackground = true;
                m_threadReceive.Start(m_SerialPort);
            }
            // Reported true only after the port is open and a reader is running.
            if (OnConnectedToDevice != null) OnConnectedToDevice(true);
        }

        private void ReceiveCorrections(object objPort)
        {
            SerialPort sp = (SerialPort)objPort;
            try
            {
                // Polls every 20 ms while nothing is waiting, otherwise reads what is buffered.
                // The loop ends when the port closes, or when a read throws because Disconnect
                // closed it.
                while (sp.IsOpen)
                {
                    int n = sp.BytesToRead;
                    if (n <= 0) { Thread.Sleep(20); continue; }
                    // A fresh array per block, sized to what was waiting. Read may return fewer
                    // bytes, e.g. 40 waiting but 32 read passes the 40-byte array with n = 32, so
                    // handlers must use n.
                    byte[] arr = new byte[n];
                    n = sp.Read(arr, 0, n);
                    if (OnCorrectionDataReceived != null) OnCorrectionDataReceived(arr, n);
                }
            }
            catch (Exception)
            {
            }
        }

        public void Disconnect()
        {
            // Closing the port ends the reader, through its IsOpen check or a throwing read. The
            // port object is kept for the next Connect.
            if (m_SerialPort != null && m_SerialPort.IsOpen)
                m_SerialPort.Close();
            // As in MobilePhone, the join is skipped on the reader thread itself and waits at most
            // two seconds.
            if (m_threadReceive != null && m_threadReceive != Thread.CurrentThread)
                m_threadReceive.Join(2000);
            m_threadReceive = null;
        }
    }

    /// <summary>A DGPS beacon receiver: it needs no setting, only its serial line opened.</summary>
    [Serializable]
    [XmlType(TypeName = "BeaconRadio", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class BeaconRadio : Radio
    {
        /// <summary>
        /// Its own fixed identifier tells beacon radios apart from plain radios.
        /// </summary>
        public override Guid ID { get { return new Guid("{5B1E55F0-2D8C-4E2B-9A0D-6C3F1B7A9E21}"); } }

        public override void ConfigureDevice()
        {
            // Same steps as the base: take serial settings from the device connection, create the
            // port once, and open it if closed.
            Ports.ISerialPort sp = m_rtDeviceConnection as Ports.ISerialPort;
            if (sp == null) throw new Exception("Serial port not created!");
            if (m_SerialPort == null)
                m_SerialPort = new SerialPort(sp.PortName, sp.BaudRate, sp.Parity, sp.DataBits, sp.StopBits);
            if (!m_SerialPort.IsOpen) m_SerialPort.Open();
        }
    }

    /// <summary>SBAS: the receiver tracks the SBAS satellites itself; there is nothing to dial or open.</summary>
    [Serializable]
    [XmlType(TypeName = "SBASDevice", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class SBASDevice : IRealtimeDevice
    {
        /// <summary>
        /// An SBAS device starts with an SBASConnection source.
        /// </summary>
        [XmlElement(ElementName = "SourceConnection")] private IRealtimeSourceConnection m_SourceConnection = new SBASConnection();
        public IRealtimeSourceConnection SourceConnection { get { return m_SourceConnection; } set { m_SourceConnection = value; } }
        public IRealtimeDeviceConnection DeviceConnection { get; set; }
        /// <summary>
        /// Connect and Disconnect do nothing, and the event accessors discard handlers, so no data
        /// is ever raised.
        /// </summary>
        public void Connect() { }
        public void Disconnect() { }
        /// <summary>SBAS corrections never pass the controller.</summary>
        public event RealtimeDeviceEvents.OnCorrectionDataReceivedEventHandler OnCorrectionDataReceived { add { } remove { } }
    }
}

namespace ALRINOR.Zeno.Devices
{
    /// <summary>The AT command strings a mobile phone is driven with.</summary>
    [Serializable]
    [XmlType(TypeName = "ATCommands", Namespace = "ALRINOR.Devices")]
    class ATCommands
    {
        /// <summary>
        /// Defaults are the Hayes reset, dial prefix and hang-up commands.
        /// </summary>
        [XmlElement(ElementName = "Init")] private string m_strInit = "ATZ";
        [XmlElement(ElementName = "Dial")] private string m_strDial = "ATD";
        [XmlElement(ElementName = "HangUp")] private string m_strHangUp = "ATH";
        public string Init { get { return m_strInit; } set { m_strInit = value; } }
        public string Dial { get { return m_strDial; } set { m_strDial = value; } }
        public string HangUp { get { return m_strHangUp; } set { m_strHangUp = value; } }
    }
}
