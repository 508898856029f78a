/*
 * Drives a built-in GSM modem through two channels: the PIO1: device driver, whose IOCTL codes
 * power the modem on or off and probe for it, and a serial port that carries AT commands.
 * SwitchONModem must mark the modem on before OpenModemPort will open the port, and SendCommand
 * opens the port on demand, writes one command and collects the reply until a final result string
 * or a timeout. The serial DataReceived handler signals an AutoResetEvent that SendCommand waits
 * on, so reads are paced by incoming characters. GetAPN, InitializeModem, SetPIN, IsPINRequired
 * and HangUp are sequences of SendCommand calls whose failures are logged and surface as empty
 * strings or status values.
 */
using ALRINOR.Windows;
using ALRINOR.Zeno.Connections.Ras;
using Microsoft.Win32;
using System;
using System.IO.Ports;
using System.Runtime.InteropServices;
using System.Threading;
using System.Xml.Serialization;

namespace ALRINOR.Zeno.GNSS.Realtime
{
    [Serializable, XmlType(TypeName = "InternalGSMConnection", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    internal class InternalGSMConnection : IRealtimeDeviceConnection
    {
        [XmlIgnore]
        private const int OPEN_EXISTING = 3;
        private const int FILE_ANY_ACCESS = 0;
        private const int FILE_SHARE_READ = 1;
        private const int FILE_SHARE_WRITE = 2;
        private const int INVALID_HANDLE_VALUE = -1;
        private const int GENERIC_WRITE = 0x40000000;
        private const int IOCTL_PIO_GSM_GET_VERSION = 17;
        private const int IOCTL_PIO_GSM_MDM_ON_SEQUENCE = 10;
        private const int IOCTL_PIO_GSM_MDM_OFF_SEQUENCE = 11;
        /// <summary>
        /// 0x80000000 is above int.MaxValue, so unchecked keeps the bit pattern and yields a
        /// negative int that ORs with GENERIC_WRITE into the access mask.
        /// </summary>
        private const int GENERIC_READ = unchecked((int)0x80000000);

        /// <summary>
        /// Written only by SwitchGSMModemState, and true only after a power-on IOCTL returned
        /// nonzero.
        /// </summary>
        [XmlIgnore]
        private bool m_bIsModemOn;

        [XmlIgnore]
        private IntPtr m_hModemPort;

        /// <summary>
        /// Set while CloseSerialPort runs on its background thread; OpenModemPort refuses to open
        /// the port while it is set.
        /// </summary>
        [XmlIgnore]
        private bool m_bIsClosingPort;

        [XmlIgnore]
        private SerialPort m_spIntGsmModem;

        /// <summary>
        /// One delegate instance is kept so OpenModemPort and CloseModemPort detach and reattach
        /// the same handler.
        /// </summary>
        [XmlIgnore]
        private SerialDataReceivedEventHandler m_evhSerialDataReceived;

        [XmlIgnore]
        private SIMAuthenticationStatus m_eSIMStatus;

        [DllImport("PtxSdkCommon.dll", EntryPoint = "PeripheralSetting", SetLastError = true)]
        private static extern uint PeripheralSetting(int type, bool isGet, int setting, ref int settingValue);

        /// <summary>
        /// False only while SwitchGSMModemState runs; during that time SwitchONModem skips
        /// switching, and both switch methods skip signalling WaitHandleSwitchModemONOFF.
        /// </summary>
        [XmlIgnore]
        private bool m_bIsModemInStableState = true;

        /// <summary>
        /// Signalled by the DataReceived handler when characters arrive; SendCommand waits on it
        /// before each read.
        /// </summary>
        [XmlIgnore]
        private AutoResetEvent m_waitHandleAtCmd = new AutoResetEvent(false);

        /// <summary>
        /// Reset at the start of each switch and set once the modem state is stable again;
        /// IsPINRequired waits on it after powering on.
        /// </summary>
        [XmlIgnore]
        private AutoResetEvent m_waitHandleSwitchModem = new AutoResetEvent(false);

        /// <summary>
        /// The only field marked for XML output; Dialup initialization uses it to choose the
        /// AT+WS46 value.
        /// </summary>
        [XmlElement(ElementName = "UseUMTS")]
        private bool m_bUseUMTS = true;

        [XmlIgnore]
        private static log4net.ILog log = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.Realtime.InternalGSMConnection");

        public InternalGSMConnection()
        {
            // The serial port object is taken from GNSSMeasurementEngine; this class opens and
            // closes it but does not create it.
            m_spIntGsmModem = GNSSMeasurementEngine.InternalGSMPort;
            m_evhSerialDataReceived = new SerialDataReceivedEventHandler(m_spIntGsmModem_DataReceived);
        }

        /// <summary>
        /// Reports whether the PIO1: driver answers the get-version IOCTL. The device is opened,
        /// the version is read into a 64-char buffer pinned with fixed, and a nonzero
        /// DeviceIoControl result counts as installed. The version text is never examined, and a
        /// failed open or an exception yields false.
        /// </summary>
        public static unsafe bool IsModemInstalled
        {
            get
            {
                bool bInstalled = false;
                try
                {
                    WinNative.SECURITY_ATTRIBUTES securityAttributes = new WinNative.SECURITY_ATTRIBUTES();
                    IntPtr hPort = (IntPtr)WinNative.CreateFile("PIO1:", GENERIC_READ | GENERIC_WRITE, FILE_SHARE_READ | FILE_SHARE_WRITE, ref securityAttributes, OPEN_EXISTING, 0, IntPtr.Zero);
                    if (hPort != new IntPtr(INVALID_HANDLE_VALUE))
                    {
                        char[] arrVersion = new char[64];
                        int nBytesReturned = 0;
                        WinNative.OVERLAPPED overlapped = new WinNative.OVERLAPPED();
                        fixed (char* pVersion = arrVersion)
                        {
                            int nResult = WinNative.DeviceIoControl(hPort, IOCTL_PIO_GSM_GET_VERSION, IntPtr.Zero, 0, new IntPtr(pVersion), arrVersion.Length, ref nBytesReturned, ref overlapped);
                            if (nResult != 0)
                            {
                                bInstalled = true;
                            }
                        }
                        WinNative.CloseHandle(hPort);
                    }
                }
                catch
                {
                }
                return bInstalled;
            }
        }

        public bool IsModemON
        {
            get { return m_bIsModemOn; }
        }

        public bool UseUMTS
        {
            get { return m_bUseUMTS; }
            set { m_bUseUMTS = value; }
        }

        public static string ModemName
        {
            get { return "SmartWorx Modem on COM3:"; }
        }

        public SIMAuthenticationStatus SIMStatus
        {
            get { return m_eSIMStatus; }
        }

        public AutoResetEvent WaitHandleSwitchModemONOFF
        {
            get { return m_waitHandleSwitchModem; }
        }

        /// <summary>
        /// Powers the modem on, prepares it for GPRS, then reads the PDP context list and returns
        /// the APN of the first parsed context. The first query allows 15 s, and an empty reply
        /// gets one more 2 s attempt. An exception, or no parsed context, gives an empty string.
        /// </summary>
        public string GetAPN()
        {
            string strAPN = "";
            try
            {
                // SwitchONModem runs the power-on IOCTL on this thread, so the modem's on/off
                // state is already recorded when it returns.
                SwitchONModem();
                InitializeModem(InitializationMode.InternetGPRS);
                string strResponse = SendCommand("AT+CGDCONT?", 15000);
                if (string.IsNullOrEmpty(strResponse))
                {
                    strResponse = SendCommand("AT+CGDCONT?", 2000);
                }
                RasPDPContext[] arrContexts = RasClient.ParsePDPContextString(strResponse);
                if (arrContexts != null && arrContexts.Length > 0)
                {
                    strAPN = arrContexts[0].APN;
                }
            }
            catch (Exception ex)
            {
                strAPN = "";
                log.Error("GetAPN(): StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
            return strAPN;
        }

        /// <summary>
        /// Returns true when the port is already open or is opened here. Returns false when the
        /// modem is marked off, a close is in progress, or Open throws. The handler is removed
        /// before it is added, so repeated calls leave it attached once; removing a delegate that
        /// is not attached does nothing.
        /// </summary>
        public bool OpenModemPort()
        {
            bool bOpened = true;
            try
            {
                m_spIntGsmModem.DataReceived -= m_evhSerialDataReceived;
                m_spIntGsmModem.DataReceived += m_evhSerialDataReceived;
                if (IsModemON && !m_bIsClosingPort)
                {
                    if (!m_spIntGsmModem.IsOpen)
                    {
                        log.Debug(string.Format("InternalGSMConnection: Trying to open port at {0}", DateTime.Now.ToString()));
                        // A one-second pause comes before every actual Open, so the first command
                        // after a closed port costs at least that long.
                        Thread.Sleep(1000);
                        m_spIntGsmModem.Open();
                    }
                }
                else
                {
                    bOpened = false;
                }
            }
            catch (Exception ex)
            {
                log.Error("OpenModemPort: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
                bOpened = false;
            }
            finally
            {
                // Clears the closing flag on every exit, including a refusal, so a pending close
                // blocks only this one call.
                m_bIsClosingPort = false;
            }
            return bOpened;
        }

        /// <summary>
        /// Detaches the data handler so no more wake-ups reach SendCommand, then closes the port on
        /// a new thread. It waits one second without joining that thread, while CloseSerialPort
        /// sleeps 500 ms both before and after Close, so the close may still be running when this
        /// returns.
        /// </summary>
        public void CloseModemPort()
        {
            try
            {
                m_spIntGsmModem.DataReceived -= m_evhSerialDataReceived;
                if (m_spIntGsmModem.IsOpen)
                {
                    log.Debug(string.Format("InternalGSMConnection: Trying to close port at {0}", DateTime.Now.ToString()));
                    new Thread(new ThreadStart(CloseSerialPort)).Start();
                    Thread.Sleep(1000);
                }
            }
            catch (Exception ex)
            {
                log.Error("CloseModemPort: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
        }

        /// <summary>
        /// Sends the given string unchanged as an AT command with a 2 s timeout; the reply is
        /// discarded and errors are only logged.
        /// </summary>
        public void SetPDPContext(string strPdpContext)
        {
            try
            {
                SendCommand(strPdpContext, 2000);
            }
            catch (Exception ex)
            {
                log.Error("SetPDPContext: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
        }

        /// <summary>
        /// Issues the power-on IOCTL only when the modem is marked off and no switch is in
        /// progress. WaitHandleSwitchModemONOFF is reset first and set again in finally once the
        /// state is stable, so a waiter is released even when the modem was already on.
        /// </summary>
        public void SwitchONModem()
        {
            try
            {
                m_waitHandleSwitchModem.Reset();
                if (m_bIsModemInStableState && !IsModemON)
                {
                    log.Debug(string.Format("Switching ON modem at {0}", DateTime.Now.ToString()));
                    SwitchGSMModemState(true);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (m_bIsModemInStableState)
                {
                    m_waitHandleSwitchModem.Set();
                }
            }
        }

        /// <summary>
        /// Unlike SwitchONModem, this sends the power-off sequence even when the modem is already
        /// marked off, after closing the serial port.
        /// </summary>
        public void SwitchOFFModem()
        {
            try
            {
                m_waitHandleSwitchModem.Reset();
                // Closing first also detaches the data handler, so no DataReceived wake-ups arrive
                // during the switch.
                CloseModemPort();
                log.Debug(string.Format("Switching OFF modem at {0}", DateTime.Now.ToString()));
                SwitchGSMModemState(false);
            }
            catch
            {
            }
            finally
            {
                if (m_bIsModemInStableState)
                {
                    m_waitHandleSwitchModem.Set();
                }
            }
        }

        /// <summary>
        /// Writes one AT command terminated by \r, then appends ReadExisting output each time the
        /// data handler signals m_waitHandleAtCmd. It returns whatever was read. The result is
        /// empty when the port cannot be opened, nothing arrives, or an exception occurs, so
        /// callers test for substrings such as OK rather than a status.
        /// </summary>
        public string SendCommand(string strCommand, int nTimeout)
        {
            string strResponse = "";
            try
            {
                // Clears a wake-up left over from an earlier command so it cannot end the first
                // wait below.
                m_waitHandleAtCmd.Reset();
                bool bPortOpen = true;
                if (!m_spIntGsmModem.IsOpen)
                {
                    bPortOpen = OpenModemPort();
                }
                if (!bPortOpen)
                {
                    return strResponse;
                }

                try
                {
                    // Bytes left from earlier traffic are dropped so they are not taken as part of
                    // this reply; a failed discard is ignored.
                    m_spIntGsmModem.DiscardInBuffer();
                }
                catch
                {
                }
                try
                {
                    m_spIntGsmModem.DiscardOutBuffer();
                }
                catch
                {
                }

                m_spIntGsmModem.Write(strCommand + "\r");

                DateTime dtStart = DateTime.Now;
                TimeSpan tsElapsed;
                do
                {
                    tsElapsed = DateTime.Now.Subtract(dtStart);
                    // The elapsed check runs only before each wait, and each WaitOne may itself
                    // last nTimeout. With nTimeout 2000, a chunk arriving at 1900 ms followed by
                    // silence keeps the call running to about 3900 ms. A wait that times out ends
                    // the loop with whatever was collected.
                    if (tsElapsed.TotalMilliseconds >= nTimeout || !m_waitHandleAtCmd.WaitOne(nTimeout, false))
                    {
                        break;
                    }
                    strResponse += m_spIntGsmModem.ReadExisting();
                }
                // Reading stops at OK, ERROR, a complete +CME ERROR line, or NO CARRIER, so a
                // reply split across several lines is read in full.
                while (strResponse.IndexOf("\r\nOK\r\n") < 0
                    && !(strResponse.IndexOf("+CME ERROR") >= 0 && strResponse.EndsWith("\r\n"))
                    && !strResponse.EndsWith("\r\nERROR\r\n")
                    && strResponse.IndexOf("NO CARRIER") < 0);

                // Logged through GetLoggableCommand so PIN values are masked.
                log.Debug(string.Format("Modem: Sent Command {0} - Received response {1}", GetLoggableCommand(strCommand), strResponse));
            }
            catch (Exception ex)
            {
                log.Error("SendATCommand: StackTrace: " + ex.StackTrace + " Message: " + ex.Message + " Command: " + GetLoggableCommand(strCommand));
            }
            return strResponse;
        }

        /// <summary>
        /// Ends a data call by escaping to command mode and sending ATH, with AT probes and a
        /// second escape when ATH gets no OK. If the port cannot be opened, the final ATH still
        /// lacks OK, or anything throws, finally powers the modem off.
        /// </summary>
        public void HangUp()
        {
            bool bSuccess = true;
            try
            {
                bool bPortOpen = true;
                if (!m_spIntGsmModem.IsOpen)
                {
                    bPortOpen = OpenModemPort();
                }
                if (!bPortOpen)
                {
                    throw new Exception("Port could not be opened");
                }

                // The reply to AT&D2 is overwritten below and never inspected.
                string strResponse = SendCommand("AT&D2", 1000);
                try
                {
                    m_spIntGsmModem.DiscardInBuffer();
                }
                catch
                {
                }
                try
                {
                    m_spIntGsmModem.DiscardOutBuffer();
                }
                catch
                {
                }

                // +++ is written raw, without the \r that SendCommand adds, and a 500 ms pause
                // follows before the next command.
                string strEscape = "+++";
                Write(strEscape);
                Thread.Sleep(500);
                strResponse = SendCommand("ATH", 500);
                // Any reply containing OK counts as success and skips the retry path.
                if (string.IsNullOrEmpty(strResponse) || strResponse.IndexOf("OK") < 0)
                {
                    // Retry path: probe with AT, escape again if even that gets no OK, then repeat
                    // ATH; only this second ATH decides bSuccess.
                    strResponse = SendCommand("AT", 500);
                    if (string.IsNullOrEmpty(strResponse) || strResponse.IndexOf("OK") < 0)
                    {
                        Write(strEscape);
                        strResponse = SendCommand("AT", 500);
                    }
                    strResponse = SendCommand("ATH", 500);
                    if (string.IsNullOrEmpty(strResponse) || strResponse.IndexOf("OK") < 0)
                    {
                        bSuccess = false;
                    }
                }
            }
            catch (Exception ex)
            {
                bSuccess = false;
                log.Error("HangUp: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
            finally
            {
                if (!bSuccess)
                {
                    SwitchOFFModem();
                }
            }
        }

        /// <summary>
        /// Returns false only when AT+CPIN? answers +CPIN: READY. A modem marked off is switched on
        /// first and given up to 20 s to signal a stable state. Every failure, including a port
        /// that will not open, reports true.
        /// </summary>
        public bool IsPINRequired()
        {
            bool bRequired = true;
            try
            {
                if (!IsModemON)
                {
                    SwitchONModem();
                    // SwitchONModem sets the handle in its finally when the state is stable, so
                    // this wait normally returns at once.
                    WaitHandleSwitchModemONOFF.WaitOne(20000, false);
                }
                if (OpenModemPort())
                {
                    string strResponse = SendCommand("AT+CPIN?", 2000);
                    if (!string.IsNullOrEmpty(strResponse) && strResponse.IndexOf("+CPIN: READY") >= 0)
                    {
                        bRequired = false;
                    }
                }
            }
            catch (Exception)
            {
                bRequired = true;
            }
            return bRequired;
        }

        /// <summary>
        /// Checks SIM presence and lock state, then either enters the PIN or, when bUnlockSIM is
        /// true, unlocks with the PUK and a new PIN. The result is stored in m_eSIMStatus, which
        /// SIMStatus exposes, and is also returned. It stays Unknown when the port fails to open or
        /// an exception occurs.
        /// </summary>
        public SIMAuthenticationStatus SetPIN(string strPIN, string strPUK, bool bUnlockSIM)
        {
            m_eSIMStatus = SIMAuthenticationStatus.Unknown;
            try
            {
                if (OpenModemPort())
                {
                    // AT+CMEE=1 requests numeric +CME ERROR codes, which the matches on codes 16
                    // and 12 below depend on.
                    string strResponse = SendCommand("AT+CMEE=1", 2000);
                    strResponse = SendCommand("AT#SIMPR?", 2000);
                    if (!string.IsNullOrEmpty(strResponse))
                    {
                        int nIndex = strResponse.IndexOf("#SIMPR:");
                        // A tag at position 0 is not examined; only a tag preceded by other text
                        // is.
                        if (nIndex > 0)
                        {
                            // Takes the single character 12 positions past the start of #SIMPR:,
                            // and only 0 there means no SIM. A reply too short for that offset
                            // throws, and the status stays Unknown.
                            string strSimPresent = strResponse.Substring(nIndex + 12, 1);
                            if (strSimPresent == "0")
                            {
                                m_eSIMStatus = SIMAuthenticationStatus.NoSIM;
                                return m_eSIMStatus;
                            }
                        }
                    }

                    strResponse = SendCommand("AT+CPIN?", 2000);
                    if (!string.IsNullOrEmpty(strResponse))
                    {
                        if (strResponse.IndexOf("+CPIN: READY") >= 0)
                        {
                            m_eSIMStatus = SIMAuthenticationStatus.Ready;
                            return m_eSIMStatus;
                        }
                        // When only a PIN was offered, a PUK-locked SIM returns SIMLocked without
                        // sending any PIN command.
                        if (!bUnlockSIM && strResponse.IndexOf("+CPIN: SIM PUK") >= 0)
                        {
                            m_eSIMStatus = SIMAuthenticationStatus.SIMLocked;
                            return m_eSIMStatus;
                        }
                    }

                    if (!bUnlockSIM)
                    {
                        // The PIN is sent unquoted after its line breaks are stripped, whereas
                        // InitializeModem sends the quoted form.
                        strResponse = SendCommand("AT+CPIN=" + RemoveLineBreaks(strPIN), 2000);
                        if (!string.IsNullOrEmpty(strResponse))
                        {
                            // OK is tested before the error codes, so any reply containing OK
                            // counts as PINSuccess; a reply matching none of the three leaves
                            // Unknown.
                            if (strResponse.IndexOf("OK") >= 0)
                            {
                                m_eSIMStatus = SIMAuthenticationStatus.PINSuccess;
                            }
                            else if (strResponse.IndexOf("+CME ERROR: 16") >= 0)
                            {
                                m_eSIMStatus = SIMAuthenticationStatus.PINFailed;
                            }
                            else if (strResponse.IndexOf("+CME ERROR: 12") >= 0)
                            {
                                m_eSIMStatus = SIMAuthenticationStatus.SIMLocked;
                            }
                        }
                        else
                        {
                            m_eSIMStatus = SIMAuthenticationStatus.PINFailed;
                        }
                    }
                    else
                    {
                        // PUK and new PIN go in one AT+CPIN=<puk>,<pin> command with a 3 s
                        // timeout. Any reply without OK, including an empty one, is PUKFailed.
                        strResponse = SendCommand(string.Format("AT+CPIN={0},{1}", RemoveLineBreaks(strPUK), RemoveLineBreaks(strPIN)), 3000);
                        if (!string.IsNullOrEmpty(strResponse) && strResponse.IndexOf("OK") >= 0)
                        {
                            m_eSIMStatus = SIMAuthenticationStatus.PUKSuccess;
                        }
                        else
                        {
                            m_eSIMStatus = SIMAuthenticationStatus.PUKFailed;
                        }
                    }
                }
                else
                {
                    throw new Exception("Could not open the port");
                }
            }
            catch (Exception ex)
            {
                log.Error("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
            return m_eSIMStatus;
        }

        /// <summary>
        /// Restores factory settings and applies the common settings, enters a PIN stored in the
        /// registry when the SIM asks for one, then sends the mode-specific commands. Replies are
        /// not checked and each command just gets its timeout; a port that will not open skips
        /// everything.
        /// </summary>
        public void InitializeModem(InitializationMode eMode)
        {
            log.Debug(string.Format("InitializeModem: Started at {0}", DateTime.Now.ToString()));
            try
            {
                if (OpenModemPort())
                {
                    // Sent first because a factory reset sent after the other settings would
                    // discard them.
                    SendCommand("AT&F0", 2000);
                    SendCommand("AT+CMEE=1", 2000);
                    SendCommand("AT+CREG=1", 2000);
                    SendCommand("AT#AUTOBND=1", 2000);

                    // IsPINRequired may itself power the modem on and open the port; here the port
                    // is already open.
                    if (IsPINRequired())
                    {
                        // The PIN comes from a per-user registry value; a missing key or value
                        // means no PIN command is sent.
                        using (RegistryKey regKey = Registry.CurrentUser.OpenSubKey(AppUtilities.SIMPinRegistryPath))
                        {
                            if (regKey != null)
                            {
                                object objPin = regKey.GetValue(AppUtilities.SIMPinRegistryValueName);
                                regKey.Close();
                                if (objPin != null)
                                {
                                    string strCommand = string.Format("AT+CPIN=\"{0}\"", RemoveLineBreaks(objPin.ToString()));
                                    SendCommand(strCommand, 2000);
                                }
                            }
                        }
                    }

                    if (eMode == InitializationMode.InternetGPRS)
                    {
                        SendCommand("AT+CGATT=1", 2000);
                    }
                    else if (eMode == InitializationMode.InternetCSDDialup)
                    {
                        SendCommand("AT+COPS=0", 2000);
                    }
                    else if (eMode == InitializationMode.Dialup)
                    {
                        SendCommand("AT+COPS=0", 3000);
                        // Dialup takes the AT+WS46 value from UseUMTS: 22 when true, 12 when
                        // false.
                        int nNetworkMode = m_bUseUMTS ? 22 : 12;
                        SendCommand(string.Format("AT+WS46={0}", nNetworkMode.ToString()), 3000);
                        SendCommand("ATS38=0", 2000);
                        SendCommand("ATS12=20", 2000);
                        SendCommand("AT&K0", 2000);
                    }
                }
            }
            catch (Exception ex)
            {
                log.Error("InitializeModem: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
            finally
            {
                log.Debug(string.Format("InitializeModem: Finished at {0}", DateTime.Now.ToString()));
            }
        }

        /// <summary>
        /// Passes through the serial port's count of unread bytes, for callers that read data
        /// directly with Read.
        /// </summary>
        public int BytesToRead
        {
            get { return m_spIntGsmModem.BytesToRead; }
        }

        /// <summary>
        /// Reads raw bytes from the serial port; an exception is logged and reported as 0 bytes
        /// read.
        /// </summary>
        public int Read(byte[] arrByteBuffer, int offset, int nCount)
        {
            int nBytesRead = 0;
            try
            {
                nBytesRead = m_spIntGsmModem.Read(arrByteBuffer, offset, nCount);
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
            return nBytesRead;
        }

        /// <summary>
        /// Writes text without appending \r, unlike SendCommand; HangUp uses it for the +++ escape.
        /// </summary>
        public void Write(string strText)
        {
            try
            {
                m_spIntGsmModem.Write(strText);
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Runs on the thread started by CloseModemPort. m_bIsClosingPort stops a second close from
        /// overlapping this one and makes OpenModemPort refuse meanwhile; finally clears it on
        /// every exit.
        /// </summary>
        private void CloseSerialPort()
        {
            try
            {
                if (!m_bIsClosingPort)
                {
                    m_bIsClosingPort = true;
                    if (m_spIntGsmModem.IsOpen)
                    {
                        try
                        {
                            m_spIntGsmModem.DiscardInBuffer();
                        }
                        catch
                        {
                        }
                        try
                        {
                            m_spIntGsmModem.DiscardOutBuffer();
                        }
                        catch
                        {
                        }
                        // With the two 500 ms pauses, each close lasts at least 1 s on this
                        // thread.
                        Thread.Sleep(500);
                        m_spIntGsmModem.Close();
                        Thread.Sleep(500);
                        log.Debug("CloseSerialPort() : Finished closing serial port");
                    }
                }
            }
            catch (Exception ex)
            {
                log.Error("CloseSerialPort: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
            finally
            {
                m_bIsClosingPort = false;
            }
        }

        /// <summary>
        /// Only character events wake SendCommand; end-of-file events are ignored. Because the
        /// event auto-resets, several data events before one wait count as a single wake-up, and
        /// ReadExisting then takes everything buffered.
        /// </summary>
        private void m_spIntGsmModem_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            try
            {
                if (e.EventType == SerialData.Chars)
                {
                    m_waitHandleAtCmd.Set();
                }
            }
            catch (Exception ex)
            {
                log.Error("m_spIntGsmModem_DataReceived: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
        }

        /// <summary>
        /// Sends the power-on or power-off sequence IOCTL to the PIO1: driver and records the
        /// result. m_bIsModemInStableState is false for the duration and is restored in finally. A
        /// power-off marks the modem off whatever the IOCTL returns, while a power-on marks it on
        /// only for a nonzero result. If PIO1: cannot be opened, the recorded state is left
        /// unchanged.
        /// </summary>
        private void SwitchGSMModemState(bool bOn)
        {
            IntPtr hPort = new IntPtr(INVALID_HANDLE_VALUE);
            try
            {
                m_bIsModemInStableState = false;
                WinNative.SECURITY_ATTRIBUTES securityAttributes = new WinNative.SECURITY_ATTRIBUTES();
                hPort = (IntPtr)WinNative.CreateFile("PIO1:", GENERIC_READ | GENERIC_WRITE, FILE_SHARE_READ | FILE_SHARE_WRITE, ref securityAttributes, OPEN_EXISTING, 0, IntPtr.Zero);
                int nIoControlCode = bOn ? IOCTL_PIO_GSM_MDM_ON_SEQUENCE : IOCTL_PIO_GSM_MDM_OFF_SEQUENCE;
                if (hPort != new IntPtr(INVALID_HANDLE_VALUE))
                {
                    int nBytesReturned = 0;
                    WinNative.OVERLAPPED overlapped = new WinNative.OVERLAPPED();
                    int nResult = WinNative.DeviceIoControl(hPort, nIoControlCode, IntPtr.Zero, 0, IntPtr.Zero, 0, ref nBytesReturned, ref overlapped);
                    m_bIsModemOn = bOn && nResult != 0;
                }
            }
            catch (Exception ex)
            {
                log.Error("SwitchGSMModemState: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
            }
            finally
            {
                m_bIsModemInStableState = true;
                try
                {
                    if (hPort != new IntPtr(INVALID_HANDLE_VALUE))
                    {
                        WinNative.CloseHandle(hPort);
                    }
                }
                catch (Exception ex)
                {
                    log.Error("CloseHandle: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
                }
            }
        }

        /// <summary>
        /// Masks every command starting with AT+CPIN=, ignoring case, so PINs and PUKs do not reach
        /// the log; other commands, and null, are returned as given.
        /// </summary>
        private static string GetLoggableCommand(string strCommand)
        {
            if (strCommand != null && strCommand.StartsWith("AT+CPIN=", StringComparison.OrdinalIgnoreCase))
            {
                return "AT+CPIN=***";
            }
            return strCommand;
        }

        /// <summary>
        /// Strips CR and LF so a value cannot end the command line early, because SendCommand
        /// appends its own \r terminator. Null passes through, and the callers' concatenation or
        /// string.Format then renders it as nothing.
        /// </summary>
        private static string RemoveLineBreaks(string strValue)
        {
            if (strValue == null)
            {
                return null;
            }
            return strValue.Replace("\r", "").Replace("\n", "");
        }

        public RealtimeDeviceConnectionType Type
        {
            get { return RealtimeDeviceConnectionType.InternalGSM; }
        }

        internal class PeripheralType
        {
            public const int Unknown = 0;
            public const int InternalBluetooth = 1;
            public const int InternalGSM = 2;
            public const int PCMCIA_Slot0 = 3;
            public const int PCMCIA_Slot1 = 4;
            public const int SDMMC_Slot = 5;
        }

        internal class PeripheralPowerMode
        {
            public const int AlwaysOn = 3;
            public const int AlwaysOff = 0;
            public const int OffFollowSuspend = 1;
            public const int OffAfterOnFor5Minutes = 4;
            public const int OffAfterOnFor15Minutes = 5;
            public const int OffAfterOnFor30Minutes = 6;
            public const int OffAfterOnFor60Minutes = 2;
            public const int OffAfterOnFor120Minutes = 7;
        }

        internal class PsionPeripheralSetting
        {
            public const int Enable = 0;
            public const int PowerMode = 1;
        }

        /// <summary>
        /// Selects which commands InitializeModem sends after the common setup: AT+CGATT=1,
        /// AT+COPS=0, or the longer dial-up set.
        /// </summary>
        public enum InitializationMode
        {
            InternetGPRS = 0,
            InternetCSDDialup = 1,
            Dialup = 2,
        }

        /// <summary>
        /// Outcome of SetPIN; Unknown is also the result when no branch matched or the check
        /// failed.
        /// </summary>
        public enum SIMAuthenticationStatus
        {
            Unknown = 0,
            NoSIM = 1,
            SIMLocked = 2,
            PINSuccess = 3,
            PINFailed = 4,
            PUKSuccess = 5,
            PUKFailed = 6,
            Ready = 7,
        }
    }
}
