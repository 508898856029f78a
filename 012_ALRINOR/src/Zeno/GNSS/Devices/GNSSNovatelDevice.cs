/*
 * Drives a GNSS receiver board over a virtual port with a background reader thread and command
 * writes from the caller's thread. The reader appends incoming bytes to a buffer that ParseOne
 * cuts into binary logs, '$' sentences and '<' reply lines: binary logs set the reported antenna
 * type or the position standard deviations, sentences are relayed to logging ports and turned into
 * positions and DOP values, and reply lines are queued for SendCommand to pick up. Connect has to
 * run first: it opens the port, starts the reader, requires a supported antenna type, then sets
 * the cut-off angle and starts the position logs. StartLogging throws while disconnected, and
 * every write to the port goes through one lock so command text and correction data never
 * interleave. Point occupation collects the GGA positions arriving on the reader thread and
 * averages them when stopped.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
using ALRINOR.Zeno.CoordinateSystem;
using ALRINOR.Zeno.GNSS.NMEA;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Ports;

namespace ALRINOR.Zeno.GNSS.Devices
{
    /// <summary>
    /// The Alrinor GNSS antenna (GG02, GG03, GS05/06) with its Novatel receiver board, reached over
    /// a port. It speaks the board's command language: ASCII commands ended by CR LF, answered by a
    /// "&lt;OK" or "&lt;ERROR" line; binary logs (sync AA 44 12, CRC-32) for the antenna type and
    /// the best position; NMEA sentences for the positions the controller shows and relays.
    /// </summary>
    internal class GNSSNovatelDevice : IGNSSDevice, IGNSSDeviceEvents, INMEAMessagingSystem,
        IGNSSPositioningSystem, IGNSSPositioningSystemEvents, IGNSSDeviceConfiguration, ICoordinateSystemSupport
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.Devices.GNSSNovatelDevice");

        /// <summary>
        /// Milliseconds to wait for a command reply or for the antenna type log.
        /// </summary>
        private const int c_nCommandTimeout = 2000;
        /// <summary>
        /// The three bytes that open every binary log; ParseOne resynchronises on them.
        /// </summary>
        private static readonly byte[] s_arrSync = { 0xAA, 0x44, 0x12 };

        private readonly GNSSSensorType m_eSensorType;
        private readonly GNSSAntennaCode[] m_arrSupportedAntennas;
        private IVirtualPort m_port;
        private Thread m_threadReader;
        /// <summary>
        /// Volatile because the reader thread polls this flag while other threads clear it to stop
        /// the loop.
        /// </summary>
        private volatile bool m_bReading;
        /// <summary>
        /// Volatile because it is read from event handlers on the reader thread and written from
        /// the caller's thread.
        /// </summary>
        private volatile bool m_bConnected;
        private string m_strName = "";
        /// <summary>
        /// Filled by the reader thread with '&lt;' lines and emptied by SendCommand; every access
        /// locks the queue itself.
        /// </summary>
        private readonly Queue<string> m_queueReplies = new Queue<string>();
        private readonly AutoResetEvent m_evtReply = new AutoResetEvent(false);
        /// <summary>
        /// Set by OnBinaryMessage when the antenna type log has been decoded, releasing the wait in
        /// QueryAntennaType.
        /// </summary>
        private readonly AutoResetEvent m_evtAntennaType = new AutoResetEvent(false);
        /// <summary>
        /// Written on the reader thread before m_evtAntennaType is set, so QueryAntennaType reads
        /// the new code once its wait ends.
        /// </summary>
        private GNSSAntennaCode m_eReportedAntenna = GNSSAntennaCode.Unknown;
        /// <summary>
        /// Shared by WriteLine and WriteRealtimeData so a command line and a block of correction
        /// bytes cannot interleave on the port.
        /// </summary>
        private readonly object m_objWriteLock = new object();

        private IGNSSAntenna m_RoverAntenna;
        private IGNSSAntenna m_ReferenceAntenna;
        private GNSSPosition m_Position;
        private GNSSSolutionType m_ePositionType = GNSSSolutionType.Unknown;
        private double m_dAntennaHeight;
        /// <summary>
        /// Elevation mask in degrees; Connect sends it to the board with ECUTOFF.
        /// </summary>
        private double m_dCutOffAngle = 10.0;
        /// <summary>
        /// Its keys are the message types StartLogging() starts; the constructor presets five of
        /// them and SetLoggingRate can add more.
        /// </summary>
        private readonly Dictionary<NMEAMessageType, double> m_dicLoggingRates = new Dictionary<NMEAMessageType, double>();
        /// <summary>
        /// True for each message type currently logged and relayed to the logging ports; Disconnect
        /// clears it while the rates stay.
        /// </summary>
        private readonly Dictionary<NMEAMessageType, bool> m_dicLogging = new Dictionary<NMEAMessageType, bool>();
        private IList<INMEALoggingPort> m_lstLoggingPorts = new List<INMEALoggingPort>();
        /// <summary>
        /// While true, every GGA position with a fix is also added to m_lstOccupation.
        /// </summary>
        private bool m_bOccupying;
        /// <summary>
        /// Locked on every access because the reader thread adds to it while the caller's thread
        /// clears and averages it.
        /// </summary>
        private readonly List<GNSSPosition> m_lstOccupation = new List<GNSSPosition>();

        public GNSSNovatelDevice(GNSSSensorType eSensorType, GNSSAntennaCode[] arrSupportedAntennas)
        {
            m_eSensorType = eSensorType;
            m_arrSupportedAntennas = arrSupportedAntennas;
            // Each of the five types starts at one output per second; GGQ is included although no
            // message class parses it.
            foreach (NMEAMessageType eType in new NMEAMessageType[] { NMEAMessageType.GGA, NMEAMessageType.GSA, NMEAMessageType.GSV, NMEAMessageType.RMC, NMEAMessageType.GGQ })
                m_dicLoggingRates[eType] = 1.0;
            // NaN until an estimate is assigned.
            EstimatedPositionAccuracy = double.NaN;
        }

        #region Receiver protocol

        /// <summary>
        /// Opens the port if needed and asks the board for its antenna type. Returns the code the
        /// board reports, or Unknown when nothing valid answers within the timeout.
        /// </summary>
        internal GNSSAntennaCode QueryAntennaType()
        {
            if (m_port == null) throw new InvalidOperationException("No port set for the GNSS device.");
            if (!m_port.IsOpen) m_port.Open();
            // The reader must be running before the command goes out, or the reply and the antenna
            // log would never be parsed.
            StartReader();
            m_eReportedAntenna = GNSSAntennaCode.Unknown;
            // Resetting before the request keeps a Set from an earlier antenna log from ending
            // this wait at once.
            m_evtAntennaType.Reset();
            // Stops the board's running logs first and waits for the board to acknowledge.
            SendCommand("UNLOGALL");
            // Written without waiting for a reply: the answer that matters is the binary log, and
            // any '<OK' line it causes stays queued until the next SendCommand clears it.
            WriteLine("LOG ANTENNATYPEB ONCE");
            // A timeout returns false here and leaves m_eReportedAntenna at Unknown, which the
            // method then returns.
            m_evtAntennaType.WaitOne(c_nCommandTimeout, false);
            return m_eReportedAntenna;
        }

        /// <summary>Sends one command and waits for its "&lt;OK" (true) or "&lt;ERROR" (false) reply.</summary>
        internal bool SendCommand(string strCommand)
        {
            // Dropping replies still queued from earlier writes keeps one of them from being taken
            // as this command's answer.
            lock (m_queueReplies) m_queueReplies.Clear();
            m_evtReply.Reset();
            WriteLine(strCommand);
            DateTime dtEnd = DateTime.Now.AddMilliseconds(c_nCommandTimeout);
            // Polls the queue at least every 50 ms for up to 2000 ms; the event only cuts a poll
            // short when a reply arrives.
            while (DateTime.Now < dtEnd)
            {
                lock (m_queueReplies)
                {
                    if (m_queueReplies.Count > 0)
                    {
                        // Only the first reply after the write decides: "<OK" gives true,
                        // "<ERROR..." is logged and gives false, any other '<' line also gives
                        // false.
                        string strReply = m_queueReplies.Dequeue();
                        if (strReply.StartsWith("<ERROR")) log.Warn(strCommand + ": " + strReply);
                        return strReply.StartsWith("<OK");
                    }
                }
                m_evtReply.WaitOne(50, false);
            }
            log.Warn("No reply to " + strCommand);
            return false;
        }

        private void WriteLine(string strLine)
        {
            // ASCII text ended by CR LF; characters outside ASCII become '?' under Encoding.ASCII.
            byte[] arr = Encoding.ASCII.GetBytes(strLine + "\r\n");
            lock (m_objWriteLock) m_port.WriteBytes(arr, 0, arr.Length);
        }

        /// <summary>Passes realtime correction data (RTCM, CMR) through to the receiver.</summary>
        internal void WriteRealtimeData(byte[] arrData, int nCount)
        {
            // Correction data that arrives while the port is missing or closed is dropped.
            if (m_port == null || !m_port.IsOpen) return;
            lock (m_objWriteLock) m_port.WriteBytes(arrData, 0, nCount);
        }

        private void StartReader()
        {
            // At most one reader runs: while the thread is alive a further call does nothing.
            if (m_threadReader != null && m_threadReader.IsAlive) return;
            m_bReading = true;
            m_threadReader = new Thread(ReadLoop);
            m_threadReader.IsBackground = true;
            m_threadReader.Start();
        }

        private void StopReader()
        {
            m_bReading = false;
            // The join is skipped when the reader stops itself (from a handler it raised), since a
            // thread cannot wait for its own end; otherwise the wait is capped at 2 s.
            if (m_threadReader != null && m_threadReader != Thread.CurrentThread) m_threadReader.Join(2000);
            m_threadReader = null;
        }

        /// <summary>Splits what the board sends into binary logs, NMEA sentences and command replies.</summary>
        private void ReadLoop()
        {
            List<byte> lstData = new List<byte>();
            byte[] arrBuffer = new byte[1024];
            while (m_bReading)
            {
                try
                {
                    // Reads only when bytes are waiting, at most 1024 at a time; otherwise sleeps
                    // 20 ms.
                    int nRead = m_port.BytesToRead > 0 ? m_port.ReadBytes(arrBuffer, 0, arrBuffer.Length) : 0;
                    if (nRead <= 0) { Thread.Sleep(20); continue; }
                    for (int i = 0; i < nRead; i++) lstData.Add(arrBuffer[i]);
                    // Drains every complete item; a partial item stays at the front of lstData
                    // until the next read completes it.
                    while (ParseOne(lstData)) { }
                }
                catch (TimeoutException) { }
                catch (Exception ex)
                {
                    // An exception after stopping, for example from the port being closed, ends
                    // the loop instead of being logged.
                    if (!m_bReading) break;
                    log.Debug("Read error: " + ex.Message);
                    Thread.Sleep(100);
                }
            }
        }

        /// <summary>Takes one complete item off the front of the data; false when more bytes are needed.</summary>
        internal bool ParseOne(List<byte> lstData)
        {
            if (lstData.Count == 0) return false;
            byte byFirst = lstData[0];
            if (byFirst == s_arrSync[0])
            {
                // Ten bytes are needed before the header length at index 3 and the message length
                // at indexes 8 and 9 can be read.
                if (lstData.Count < 10) return false;
                // A lone first sync byte not followed by the other two is discarded one byte at a
                // time; true lets the loop rescan from the next byte.
                if (lstData[1] != s_arrSync[1] || lstData[2] != s_arrSync[2]) { lstData.RemoveAt(0); return true; }
                int nHeaderLength = lstData[3];
                int nMsgLength = lstData[8] | (lstData[9] << 8);
                // Header plus message plus the four CRC-32 bytes: a header length of 28 and a
                // message length of 72 give 104 bytes taken off the buffer.
                int nTotal = nHeaderLength + nMsgLength + 4;
                if (lstData.Count < nTotal) return false;
                byte[] arrMsg = lstData.GetRange(0, nTotal).ToArray();
                lstData.RemoveRange(0, nTotal);
                OnBinaryMessage(arrMsg);
                return true;
            }
            if (byFirst == '$' || byFirst == '<')
            {
                // A text line is taken only once its LF has arrived; the CR before it is trimmed.
                int nEnd = lstData.IndexOf((byte)'\n');
                if (nEnd < 0) return false;
                string strLine = Encoding.ASCII.GetString(lstData.GetRange(0, nEnd).ToArray()).TrimEnd('\r');
                lstData.RemoveRange(0, nEnd + 1);
                if (byFirst == '$') OnNMEASentence(strLine);
                else
                {
                    lock (m_queueReplies) m_queueReplies.Enqueue(strLine);
                    m_evtReply.Set();
                }
                return true;
            }
            // Any other byte is noise between items and is dropped so parsing resynchronises.
            lstData.RemoveAt(0);
            return true;
        }

        private void OnBinaryMessage(byte[] arrMsg)
        {
            // The message ID is the little-endian 16-bit value at bytes 4 and 5.
            ushort unMsgID = (ushort)(arrMsg[4] | (arrMsg[5] << 8));
            try
            {
                // IDs other than the two handled are ignored; a decoding exception is logged and
                // the message dropped so the reader thread keeps running.
                switch ((MessageType)unMsgID)
                {
                    case MessageType.AntennaType:
                        NovatelAntennaTypeMessage antMsg = new NovatelAntennaTypeMessage(arrMsg);
                        antMsg.Read();
                        // The antenna byte is cast straight to GNSSAntennaCode; Connect then
                        // checks it against the supported list.
                        m_eReportedAntenna = (GNSSAntennaCode)antMsg.byAntennaType;
                        m_evtAntennaType.Set();
                        break;
                    case MessageType.BestPosition:
                        NovatelBestPositionMessage posMsg = new NovatelBestPositionMessage(arrMsg);
                        posMsg.Read();
                        OnBestPosition(posMsg);
                        break;
                }
            }
            catch (Exception ex)
            {
                log.Info("Binary message " + unMsgID + " dropped: " + ex.Message);
            }
        }

        /// <summary>BESTPOS gives the precision of the current solution.</summary>
        private void OnBestPosition(NovatelBestPositionMessage msg)
        {
            // Only solution status 0 is used; any other status leaves the previous standard
            // deviations in place.
            if (msg.ulSolutionStatus != 0) return;
            // Horizontal deviation is the root sum of squares of the two axes: 0.03 and 0.04 give
            // 0.05.
            StdDevPosition = Math.Sqrt(msg.fStdDevLat * msg.fStdDevLat + msg.fStdDevLong * msg.fStdDevLong);
            StdDevHeight = msg.fStdDevHeight;
            if (OnPositionAccuracyChanged != null) OnPositionAccuracyChanged(StdDevPosition);
        }

        private void OnNMEASentence(string strLine)
        {
            INMEAMessage msg = NMEAMessage.CreateObject(strLine);
            // GGQ has no message class: it is only relayed, known by its sentence name.
            NMEAMessageType eType = msg != null ? msg.MessageType : NMEAMessageType.Unknown;
            // Sentences no class parses get their type from the three letters after the talker,
            // case-insensitively: "$GPGGQ,..." yields GGQ; lines of six characters or fewer stay
            // Unknown.
            if (msg == null && strLine.Length > 6) Enum.TryParse(strLine.Substring(3, 3), true, out eType);

            // Relay the sentences that are being logged to the NMEA output ports.
            bool bLogging;
            // A sentence is relayed only when its type is flagged as logging; inactive ports are
            // skipped and a failing port is logged without stopping the others.
            if (m_dicLogging.TryGetValue(eType, out bLogging) && bLogging)
            {
                foreach (INMEALoggingPort port in m_lstLoggingPorts)
                {
                    if (port.Active)
                    {
                        try { port.WriteLine(strLine); }
                        catch (Exception ex) { log.Debug("NMEA port " + port.PortName + ": " + ex.Message); }
                    }
                }
            }
            // Unparsed sentences end here, after relaying.
            if (msg == null) return;

            if (msg is IGGAMessage)
            {
                IGGAMessage gga = (IGGAMessage)msg;
                // Every GGA without a fix clears the position, sets the type to Unknown and raises
                // OnPositionLost, not just the first one.
                if (gga.PositionSolution == NMEAPosSolutionType.NoFix)
                {
                    m_Position = null;
                    SetPositionType(GNSSSolutionType.Unknown);
                    if (OnPositionLost != null) OnPositionLost();
                    return;
                }
                GNSSPosition pos = new GNSSPosition(gga);
                // The DOP values from the last GSA carry over to the new position, then HDOP is
                // replaced by the GGA's own.
                if (m_Position != null) pos.SetDOPValues(m_Position.HDOP, m_Position.VDOP, m_Position.TDOP, m_Position.PDOP, m_Position.GDOP);
                pos.HDOP = gga.HDOP;
                m_Position = pos;
                if (m_bOccupying) lock (m_lstOccupation) m_lstOccupation.Add(pos);
                SetPositionType(pos.Type);
                // These events are raised on the reader thread, so handlers run there.
                if (OnNewPosition != null) OnNewPosition(pos);
            }
            else if (msg is IGSAMessage && m_Position != null)
            {
                m_Position.SetDOPValues((IGSAMessage)msg);
                if (OnDOPValuesChanged != null) OnDOPValuesChanged(m_Position);
            }
        }

        private void SetPositionType(GNSSSolutionType eType)
        {
            // OnPositionTypeChanged fires only when the type differs from the stored one.
            if (eType == m_ePositionType) return;
            m_ePositionType = eType;
            if (OnPositionTypeChanged != null) OnPositionTypeChanged(eType);
        }

        #endregion

        #region ISurveyDevice / IGNSSDevice

        public string Name { get { return m_strName; } }

        public IVirtualPort Port
        {
            get { return m_port; }
            set
            {
                // Changing the port first disconnects the current one so the reader never reads
                // from a port it did not open.
                if (m_bConnected) Disconnect();
                m_port = value;
            }
        }

        /// <summary>
        /// Connects to the antenna on the port: it must report an antenna type this device supports.
        /// The antenna becomes the rover antenna and its name the device name.
        /// </summary>
        public void Connect()
        {
            // A second Connect while connected does nothing; OnConnect fires before the antenna is
            // queried.
            if (m_bConnected) return;
            if (OnConnect != null) OnConnect();
            GNSSAntennaCode eCode;
            try
            {
                eCode = QueryAntennaType();
            }
            catch (Exception)
            {
                // On failure the reader is stopped and the port closed before the exception is
                // rethrown, so a retry starts clean.
                ClosePort();
                throw;
            }
            // Unknown, returned on timeout, is accepted only if the supported list contains it.
            if (Array.IndexOf(m_arrSupportedAntennas, eCode) < 0)
            {
                ClosePort();
                throw new Exception("No supported GNSS antenna answers on " + (m_port == null ? "" : m_port.PortName));
            }
            m_bConnected = true;
            RoverAntenna = new GNSSAntenna(eCode);
            m_strName = RoverAntenna.Name;
            // Invariant culture keeps the decimal point as '.': 12.5 is sent as "ECUTOFF 12.5"
            // whatever the local format.
            SendCommand("ECUTOFF " + m_dCutOffAngle.ToString(CultureInfo.InvariantCulture));
            // BESTPOSB feeds the standard deviations and GPGGA the positions, each once per
            // second.
            SendCommand("LOG BESTPOSB ONTIME 1");
            SendCommand("LOG GPGGA ONTIME 1");
            log.Info("Connected to " + m_strName + " on " + m_port.PortName);
            if (OnConnected != null) OnConnected();
        }

        public void Disconnect()
        {
            // Returns early only when neither connected nor open, so a port left open by a failed
            // query still gets closed.
            if (!m_bConnected && (m_port == null || !m_port.IsOpen)) return;
            if (OnDisconnect != null) OnDisconnect();
            if (m_bConnected)
            {
                // UNLOGALL is attempted only while connected, and its failure does not stop the
                // disconnect.
                try { SendCommand("UNLOGALL"); }
                catch (Exception) { }
            }
            m_bConnected = false;
            m_strName = "";
            m_Position = null;
            // Logging flags are cleared while the rates are kept for the next StartLogging.
            m_dicLogging.Clear();
            ClosePort();
            if (OnDisconnected != null) OnDisconnected();
        }

        private void ClosePort()
        {
            StopReader();
            // Errors on close are swallowed so Disconnect and Reset always reach their end.
            try { if (m_port != null && m_port.IsOpen) m_port.Close(); }
            catch (Exception) { }
        }

        public bool IsConnected() { return m_bConnected; }

        public GNSSSensorType SensorType { get { return m_eSensorType; } }

        public IGNSSAntenna RoverAntenna
        {
            get { return m_RoverAntenna; }
            set
            {
                m_RoverAntenna = value;
                if (OnRoverAntennaChanged != null) OnRoverAntennaChanged();
            }
        }

        public IGNSSAntenna ReferenceAntenna
        {
            get { return m_ReferenceAntenna; }
            set
            {
                m_ReferenceAntenna = value;
                if (OnReferenceAntennaChanged != null) OnReferenceAntennaChanged();
            }
        }

        public GNSSSystemFlag SupportedSatelliteSystems
        {
            // GS0506 reports GPS only; every other sensor type reports GPS and Glonass.
            get { return m_eSensorType == GNSSSensorType.GS0506 ? GNSSSystemFlag.GPS : GNSSSystemFlag.GPS | GNSSSystemFlag.Glonass; }
        }

        /// <summary>Restarts the receiver board; the connection has to be made again.</summary>
        public void Reset()
        {
            // RESET is sent only while connected; unlike Disconnect, no disconnect events are
            // raised and the logging flags are kept.
            if (m_bConnected) SendCommand("RESET");
            m_bConnected = false;
            m_strName = "";
            ClosePort();
        }

        /// <summary>Accuracy estimate the raw data logger works out for the current occupation.</summary>
        public double EstimatedPositionAccuracy { get; set; }

        #endregion

        #region IGNSSDeviceEvents
        public event GNSSDeviceEvents.OnConnectEventHandler OnConnect;
        public event GNSSDeviceEvents.OnConnectedEventHandler OnConnected;
        public event GNSSDeviceEvents.OnDisconnectEventHandler OnDisconnect;
        public event GNSSDeviceEvents.OnDisconnectedEventHandler OnDisconnected;
        public event GNSSDeviceEvents.OnRoverAntennaChangedEventHandler OnRoverAntennaChanged;
        public event GNSSDeviceEvents.OnReferenceAntennaChangedEventHandler OnReferenceAntennaChanged;
        #endregion

        #region INMEAMessagingSystem

        public IList<INMEALoggingPort> LoggingPorts
        {
            get { return m_lstLoggingPorts; }
            // Null is replaced by an empty list so OnNMEASentence can always iterate it.
            set { m_lstLoggingPorts = value ?? new List<INMEALoggingPort>(); }
        }

        public bool IsLogging()
        {
            foreach (bool b in m_dicLogging.Values) if (b) return true;
            return false;
        }

        public bool IsLogging(NMEAMessageType MsgType)
        {
            bool b;
            return m_dicLogging.TryGetValue(MsgType, out b) && b;
        }

        public void StopLogging()
        {
            // A copy of the keys is iterated because StopLogging writes to m_dicLogging, which
            // would break an enumeration over it.
            foreach (NMEAMessageType eType in new List<NMEAMessageType>(m_dicLogging.Keys)) StopLogging(eType);
        }

        public void StopLogging(NMEAMessageType MsgType)
        {
            if (!IsLogging(MsgType)) return;
            // The GGA log also feeds the engine's positions, so it keeps running on the board.
            if (MsgType != NMEAMessageType.GGA) SendCommand("UNLOG GP" + MsgType);
            m_dicLogging[MsgType] = false;
        }

        /// <summary>Starts every NMEA message that has a logging rate.</summary>
        public void StartLogging()
        {
            // Covers every type with a rate, including the five preset ones; the first refusal
            // throws and the types after it stay unstarted.
            foreach (NMEAMessageType eType in new List<NMEAMessageType>(m_dicLoggingRates.Keys)) StartLogging(eType);
        }

        /// <summary>Has the board output the sentence at its rate and relays it to the logging ports.</summary>
        public void StartLogging(NMEAMessageType MsgType)
        {
            if (!m_bConnected) throw new InvalidOperationException("The GNSS device is not connected.");
            double dRate;
            // A missing, zero or negative rate falls back to 1.0: a rate of 0 sends "LOG GPGSV
            // ONTIME 1".
            if (!m_dicLoggingRates.TryGetValue(MsgType, out dRate) || dRate <= 0) dRate = 1.0;
            // A rate of 0.5 for GSV sends "LOG GPGSV ONTIME 0.5"; only an "<OK" reply counts as
            // success.
            if (!SendCommand("LOG GP" + MsgType + " ONTIME " + dRate.ToString(CultureInfo.InvariantCulture)))
                throw new Exception("The receiver refused to log " + MsgType);
            // The type is flagged only after the board accepted it, so relaying never starts for a
            // refused log.
            m_dicLogging[MsgType] = true;
        }

        public void SetLoggingRate(NMEAMessageType MsgType, double Rate)
        {
            m_dicLoggingRates[MsgType] = Rate;
            // While the type is logging, the LOG command is sent again so the board picks up the
            // new rate.
            if (IsLogging(MsgType)) StartLogging(MsgType);
        }

        public INMEALoggingInfo GetLoggingInfo(NMEAMessageType MsgType)
        {
            double dRate;
            // A type with no rate entry reports a rate of 0.
            m_dicLoggingRates.TryGetValue(MsgType, out dRate);
            return new LoggingInfo(MsgType, dRate, IsLogging(MsgType));
        }

        public IEnumerable<INMEALoggingInfo> GetLoggingInfo()
        {
            List<INMEALoggingInfo> lst = new List<INMEALoggingInfo>();
            foreach (NMEAMessageType eType in m_dicLoggingRates.Keys) lst.Add(GetLoggingInfo(eType));
            return lst;
        }

        private class LoggingInfo : INMEALoggingInfo
        {
            public LoggingInfo(NMEAMessageType eType, double dRate, bool bLogging)
            {
                MessageType = eType;
                LoggingRate = dRate;
                m_bLogging = bLogging;
            }
            private readonly bool m_bLogging;
            public NMEAMessageType MessageType { get; private set; }
            public double LoggingRate { get; private set; }
            public bool IsLogging() { return m_bLogging; }
        }

        #endregion

        #region IGNSSPositioningSystem

        public double StdDevHeight { get; private set; }
        public double StdDevPosition { get; private set; }
        public IGNSSPosition Position { get { return m_Position; } }
        public GNSSSolutionType PositionType { get { return m_ePositionType; } }

        public double AntennaHeight
        {
            get { return m_dAntennaHeight; }
            set
            {
                m_dAntennaHeight = value;
                if (OnAntennaHeightChanged != null) OnAntennaHeightChanged(value);
            }
        }

        public void StartPointOccupation()
        {
            // The list is cleared before the flag is set so samples from an earlier occupation
            // cannot mix in.
            lock (m_lstOccupation) m_lstOccupation.Clear();
            m_bOccupying = true;
        }

        public void AbortPointOccupation()
        {
            m_bOccupying = false;
            lock (m_lstOccupation) m_lstOccupation.Clear();
        }

        /// <summary>The point is the mean of the positions received during the occupation.</summary>
        public void StopPointOccupation(out IGNSSPosition Pos, out IGNSSObservation Obs)
        {
            m_bOccupying = false;
            // No raw observation is produced; Obs is always null.
            Obs = null;
            lock (m_lstOccupation)
            {
                // Pos is null when no GGA with a fix arrived during the occupation.
                Pos = Average(m_lstOccupation);
                m_lstOccupation.Clear();
            }
        }

        public void MeasurePoint(int lNumObsToAverage, out IGNSSPosition Pos, out IGNSSObservation Obs)
        {
            StartPointOccupation();
            // The deadline allows 2 s per observation plus 5 s: 10 observations give 25 s; on
            // timeout the mean of fewer samples is returned.
            DateTime dtEnd = DateTime.Now.AddSeconds(lNumObsToAverage * 2 + 5);
            while (DateTime.Now < dtEnd)
            {
                // A count of zero or less ends the wait at once.
                lock (m_lstOccupation) if (m_lstOccupation.Count >= lNumObsToAverage) break;
                Thread.Sleep(100);
            }
            StopPointOccupation(out Pos, out Obs);
        }

        private static GNSSPosition Average(List<GNSSPosition> lst)
        {
            if (lst.Count == 0) return null;
            // A clone of the last sample keeps its time, type and DOP values; only latitude,
            // longitude and height are replaced by the means.
            GNSSPosition pos = (GNSSPosition)lst[lst.Count - 1].Clone();
            double dLat = 0, dLon = 0, dHgt = 0;
            foreach (GNSSPosition p in lst) { dLat += p.Latitude; dLon += p.Longitude; dHgt += p.Height; }
            // Plain arithmetic means: heights 10.0, 10.2 and 10.4 give 10.2.
            pos.Latitude = dLat / lst.Count;
            pos.Longitude = dLon / lst.Count;
            pos.Height = dHgt / lst.Count;
            return pos;
        }

        #endregion

        #region IGNSSPositioningSystemEvents
        public event GNSSPositioningSystemEvents.OnNewPositionEventHandler OnNewPosition;
        public event GNSSPositioningSystemEvents.OnAntennaHeightChangedEventHandler OnAntennaHeightChanged;
        public event GNSSPositioningSystemEvents.OnPositionLostEventHandler OnPositionLost;
        public event GNSSPositioningSystemEvents.OnDOPValuesChangedEventHandler OnDOPValuesChanged;
        public event GNSSPositioningSystemEvents.OnPositionAccuracyChangedEventHandler OnPositionAccuracyChanged;
        public event GNSSPositioningSystemEvents.OnPositionTypeChangedEventHandler OnPositionTypeChanged;
        #endregion

        #region IGNSSDeviceConfiguration

        /// <summary>Elevation mask in degrees; sent to the board at once while connected.</summary>
        public double CutOffAngle
        {
            get { return m_dCutOffAngle; }
            set
            {
                // While connected the board must accept the value before it is stored; while
                // disconnected it is only stored and Connect sends it later.
                if (m_bConnected && !SendCommand("ECUTOFF " + value.ToString(CultureInfo.InvariantCulture)))
                    throw new Exception("The cut-off angle could not be set on the receiver.");
                m_dCutOffAngle = value;
            }
        }

        public IRealtimeDevice RealtimeDevice { get; set; }
        public GNSSChannelConfig ChannelConfiguration { get; set; }
        public SkyViewObstruction SkyViewConfiguration { get; set; }

        #endregion

        #region ICoordinateSystemSupport
        public ISpatialReference SpatialReference { get; set; }
        #endregion
    }
}
