/*
 * Sends NMEA output to a serial port whose settings and active state are stored through XML
 * serialization. The SerialPort is built lazily from the settings on first use of OutputPort.
 * Write and WriteLine open it on demand and set Active to false when opening fails, which also
 * closes it. Close hands the shutdown to a background thread, and every later OutputPort access
 * waits up to 10 seconds for that thread, so a close finishes before the port is reused. Open and
 * Close take the same lock, and most failures are logged or swallowed rather than passed to
 * callers.
 */
using System;
using System.IO.Ports;
using System.Text;
using System.Threading;
using System.Xml.Serialization;
using ALRINOR.Zeno.Ports;
using log4net;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    [Serializable]
    [XmlType(TypeName = "NMEAOutputPort", Namespace="ALRINOR.Devices.GNSS")]
    class NMEAOutputPort: INMEALoggingPort, IComparable<INMEALoggingPort>, IDisposable
    {
        #region Static Fields
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType);
        #endregion

        #region Serializable Fields
        [XmlElement(ElementName = "Active")]
        bool m_bActive = true;
        [XmlElement(ElementName = "DisplayName")]
        string m_strDisplayName;
        [XmlElement(ElementName = "Settings")]
        ISerialPort m_outputPortSettings = new ComPortConnection();
        [XmlElement(ElementName = "IsBluetoothPort")]
        bool m_bIsBtPort = false;
        #endregion
        #region Other Fields
        [XmlIgnore]
        private SerialPort m_spOutputPort;
        [XmlIgnore]
        private object m_objLock = new object();
        [XmlIgnore]
        private System.Threading.Thread m_threadSerialPort = null;
        /// <summary>
        /// Milliseconds used both as the longest wait for a pending close thread and as the minimum
        /// gap between a failed close and the next open.
        /// </summary>
        const int c_nWaitTimeToReOpen = 10000;
        [XmlIgnore]
        private DateTime? m_dtSerialPortClosed = null;
        #endregion
        #region Constructors
        public NMEAOutputPort()
        {
          
        }

        public NMEAOutputPort(ISerialPort portSettings)
        {
            Settings = portSettings;
        }
        #endregion
        #region Public Methods
        /// <summary>
        /// Writes raw bytes when Active, opening the port first if needed. If opening fails, Active
        /// becomes false and the exception reaches the outer catch, so callers see only a log
        /// entry. Write timeouts of 50 ms are logged the same way.
        /// </summary>
        public void Write(byte[] arr, int nOffset, int nSize)
        {
            try
            {
                if (Active)
                {
                    if (!OutputPort.IsOpen)
                    {
                        try
                        {
                            Open();
                        }
                        catch (Exception exc)
                        {
                            Active = false;
                            throw exc;
                        }
                    }
                    OutputPort.Write(arr, nOffset, nSize);
                }
            }
            catch (Exception zExc)
            {
                log.Error("Exception in NMEAOutputPort.Write: " + zExc.Message + " Stack: " + zExc.StackTrace);
            }
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Before returning, this waits up to 10 seconds for any close thread, so IsOpen is read
        /// after an asynchronous close has had time to finish. Without settings, a default
        /// SerialPort is created and its handshake is left at the default.
        /// </summary>
        private SerialPort OutputPort
        {
            get
            {
                if (m_threadSerialPort != null)
                {
                    m_threadSerialPort.Join(c_nWaitTimeToReOpen);
                }

                if (m_spOutputPort == null)
                {
                    ISerialPort settings = m_outputPortSettings;
                    if (settings == null)
                        m_spOutputPort = new SerialPort();
                    else
                    {
                        m_spOutputPort = new SerialPort(settings.PortName,
                                                        settings.BaudRate,
                                                        settings.Parity,
                                                        settings.DataBits,
                                                        settings.StopBits
                                                        );
                    }
                    // CR LF matches NMEA sentence termination for WriteLine, and the 50 ms write
                    // timeout makes a blocked port throw TimeoutException instead of stalling the
                    // caller.
                    m_spOutputPort.NewLine = "\r\n";
                    m_spOutputPort.WriteTimeout = 50;
                    m_spOutputPort.Encoding = ASCIIEncoding.ASCII;
                    if (settings != null)
                        m_spOutputPort.Handshake = settings.Handshake;
                }
                return m_spOutputPort;
            }
        }

        /// <summary>
        /// Runs on the background thread started by Close. Each buffer discard may fail on its own,
        /// and the sleeps before and after Close keep this thread alive about 2.5 s, which also
        /// holds any caller joined on it in OutputPort.
        /// </summary>
        private void CloseSerialPort()
        {
            try
            {
                if (m_spOutputPort.IsOpen)
                {
                    try
                    {
                        m_spOutputPort.DiscardInBuffer();
                    }
                    catch { }
                    try
                    {
                        m_spOutputPort.DiscardOutBuffer();
                    }
                    catch{ }
                    Thread.Sleep(500);
                    m_spOutputPort.Close();
                    Thread.Sleep(2000);
                    log.Debug("Successfully closed NMEA port: " + m_spOutputPort.PortName);
                }
            }
            catch (Exception zExc)
            {
                // On failure the port object is dropped so the next OutputPort access builds a new
                // one, and the timestamp makes Open wait 10 seconds before reopening.
                m_spOutputPort = null;
                m_dtSerialPortClosed = DateTime.Now;
                log.Error("Exception in Close NMEA port Msg: " + zExc.Message + " Stack: " + zExc.StackTrace);
            }
        }

        #endregion

        #region INMEALoggingPort Members

        public bool IsBluetoothPort
        {
            get
            {
                return m_bIsBtPort;
            }
            set
            {
                m_bIsBtPort = value;
            }
        }

        public ISerialPort Settings
        {
            get
            {
                return m_outputPortSettings;
            }
            // New settings take effect at once only when the port is open. It is closed,
            // OutputPort waits on the close thread, and once the port is shut and the thread has
            // ended it is disposed and rebuilt by Open from the new settings. Failures are
            // swallowed.
            set
            {
                try
                {
                    m_outputPortSettings = value;
                    log.Debug("Set serial port settings");
                    if (OutputPort.IsOpen)
                    {
                        Close();
                        if (!OutputPort.IsOpen && (m_threadSerialPort == null || !m_threadSerialPort.IsAlive))
                        {
                            m_spOutputPort.Dispose();
                            m_spOutputPort = null;
                        }
                        Open();
                    }
                }
                catch (Exception)
                { }
            }
        }

        public bool Active
        {
            get { return m_bActive; }
            // Setting false closes the port; setting true does not open it, which happens on the
            // next Write, WriteLine or Open.
            set
            {
                m_bActive = value;
                if (m_bActive == false)
                {
                    Close();
                }
            }
        }

        public string DisplayName
        {
            get
            {
                // Takes the port name on first read and keeps it, so a later change of settings
                // does not change the display name.
                if (System.String.IsNullOrEmpty(m_strDisplayName))
                {
                    m_strDisplayName = OutputPort.PortName;
                }
                return m_strDisplayName;
            }
            set
            {
                m_strDisplayName = value;
            }
        }


        public string PortName
        {
            get{return m_outputPortSettings.PortName;}
        }

        /// <summary>
        /// Opens only when Active and not already open, and rethrows to the caller after logging.
        /// It polls every 50 ms until 10 seconds have passed since a failed close, holding the lock
        /// the whole time.
        /// </summary>
        public void Open()
        {
            try
            {
                lock (m_objLock)
                {
                    if (Active && (!OutputPort.IsOpen))
                    {
                        if (m_dtSerialPortClosed != null)
                        {
                            while ((DateTime.Now - m_dtSerialPortClosed.Value).TotalMilliseconds < c_nWaitTimeToReOpen)
                            {
                                Thread.Sleep(50);
                            }
                        
                        }
                        if (m_outputPortSettings != null)
                        {
                            log.Debug("Open NMEA port: " + m_outputPortSettings.PortName);
                        }
                        OutputPort.Open();
                    }
                }
            }
            catch (Exception zExc)
            {
                log.DebugFormat("Exception Msg: {0} Stack: {1}", zExc.Message, zExc.StackTrace);
                throw;
            }

        }

        /// <summary>
        /// Returns without waiting for the port to close; the started thread is stored so
        /// OutputPort can join it.
        /// </summary>
        public void Close()
        {
            try
            {
                lock (m_objLock)
                {
                    if (OutputPort.IsOpen)
                    {
                        log.Debug("Closing NMEA Port: " + OutputPort.PortName);
                        m_threadSerialPort = new Thread(CloseSerialPort);
                        m_threadSerialPort.IsBackground = true;
                        m_threadSerialPort.Start();
                    }
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// When the port is closed, this call only opens it and the message is not sent; a failed
        /// open sets Active to false. All exceptions are swallowed.
        /// </summary>
        public void WriteLine(string strMessage)
        {
            try
            {
                if (Active && OutputPort.IsOpen)
                {
                    OutputPort.WriteLine(strMessage);
                }
                else if (Active && !OutputPort.IsOpen)
                {
                    try
                    {
                        Open();
                    }
                    catch
                    {
                        Active = false;
                    }
                }
            }
            catch
            { }
        }

        #endregion

        #region IComparable<INMEALoggingPort> Members

        /// <summary>
        /// Orders ports by port name using string.CompareTo.
        /// </summary>
        public int CompareTo(INMEALoggingPort other)
        {
            return this.PortName.CompareTo(other.PortName);
        }

        #endregion
        #region IDisposable Members

        /// <summary>
        /// Disposes the port only if OutputPort has already created it.
        /// </summary>
        public void Dispose()
        {
            if (m_spOutputPort != null)
                m_spOutputPort.Dispose();
        }

        #endregion


    }
}
