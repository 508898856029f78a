/*
 * Wraps a System.IO.Ports.SerialPort behind IVirtualPort2 and can log all traffic to a file.
 * Settings live in fields until Open builds a fresh SerialPort from them. Close detaches the data
 * handler and hands the actual close to a background thread. Open, Close, IsOpen, the timeouts and
 * the discard methods first wait up to ten seconds for that thread. DataReceived subscribers are
 * called from the serial port's event thread, one pass at a time, and logged bytes appear under
 * [W:...] and [R:...] headers, with single received bytes batched until a pause or a full buffer.
 */
using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Runtime.InteropServices;
using System.Diagnostics;

using log4net;
using log4net.Config;
namespace ALRINOR.Zeno.Ports
{
    /// <summary>
    /// With ClassInterfaceType.None, COM clients reach the class only through the interfaces it
    /// implements.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	[Guid("E7898986-510D-45F0-9BD9-45604627F1C6")]
    public class ComPort : IVirtualPort2
    {
        #region Constructors and destructor
        /// <summary>
        /// Uses the field defaults: 115200 baud, 8 data bits, no parity, one stop bit, no
        /// handshake, ASCII and "\r\n"; the port name stays null until set.
        /// </summary>
        public ComPort()
        {
        }
        public ComPort(string strPortName)
        {
            m_strPortName = strPortName;
        }
        /// <summary>
        /// Only stores the settings; nothing is opened until Open.
        /// </summary>
        public ComPort(string strPortName, int nBaudRate, System.IO.Ports.Parity eParity, int nDataBits, System.IO.Ports.StopBits eStopBits)
        {
            m_strPortName = strPortName;
            m_nDataBits = nDataBits;
            m_nBaudRate = nBaudRate;
            m_eParity = eParity;
            m_eStopBits = eStopBits;
        }
        /// <summary>
        /// Runs on the finalizer thread; Close does nothing unless the port is still open.
        /// </summary>
        ~ComPort()
        {
            Close();
        }
        #endregion

        private System.IO.Ports.SerialDataReceivedEventHandler m_DataReceived;

        /// <summary>
        /// The accessors are synchronized on this instance, so concurrent subscribe and unsubscribe
        /// calls do not interleave.
        /// </summary>
        public event System.IO.Ports.SerialDataReceivedEventHandler DataReceived
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { m_DataReceived += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { m_DataReceived -= value; }
        }

        #region Private helper methods
        /// <summary>
        /// The event starts signalled, so the first notification takes it and later ones wait at
        /// most 25 ms; one that cannot take it in time is dropped. The loop raises DataReceived
        /// with null arguments until BytesToRead is 0, so subscribers must read the waiting bytes
        /// or the loop keeps calling. A subscriber exception ends the loop and is swallowed, and
        /// the finally block re-signals the event.
        /// </summary>
        private void DataReceivedEventHandler(object sender, System.IO.Ports.SerialDataReceivedEventArgs e)
        {
            if (m_DataReceived != null && m_DataReceivedSyncEvent.WaitOne(25, false))
            {
                try
                {
                    while (BytesToRead > 0)
                        m_DataReceived(this, null);
                }
                catch (System.Exception) { }
                finally
                {
                    m_DataReceivedSyncEvent.Set();
                }
            }
        }
        /// <summary>
        /// Batched received bytes are written first, so the log keeps the order of traffic. The
        /// time uses a 12-hour clock: writing 3 bytes at 14:05:07.123 logs "[W:02:05:07.123(3/3)]"
        /// followed by the 3 raw bytes.
        /// </summary>
        private void LogTransmittedData(DateTime dt, byte[] byBuffer, int nOffset, int nCount)
        {
            try
            {
                if (m_CommunicationLogFile != null && nCount > 0)
                {
                    if (m_nReceivedBufferSize > 0)
                    {
                        LogReceivedData(m_dtFirstByteReceived, ref m_byReceived, 0, m_nReceivedBufferSize);
                        m_nReceivedBufferSize = 0;
                    }
                    string strTransmittedHeader = string.Format("[W:{0}({1}/{2})]", dt.ToString("hh:mm:ss.fff"), nCount, nCount);
                    byte[] byTransmittedHeader = Encoding.ASCII.GetBytes(strTransmittedHeader);
                    m_CommunicationLogFile.Write(byTransmittedHeader, 0, byTransmittedHeader.Length);
                    m_CommunicationLogFile.Write(byBuffer, nOffset, nCount);
                }
            }
            catch (System.Exception) { }
        }
        /// <summary>
        /// Collects bytes from ReadByte into m_byReceived. The batch is written under one [R:]
        /// header once 2048 bytes are held or more than 10 ms of tick count have passed since the
        /// previous byte. Bytes 3 ms apart stay together, while a 15 ms pause starts a new entry.
        /// The header time is that of the batch's first byte.
        /// </summary>
        private void LogReceivedByte(byte by)
        {
            try
            {
                if (m_CommunicationLogFile != null)
                {
                    int ticks = ALRINOR.Windows.WinNative.GetTickCount();

                    if (m_nReceivedBufferSize == c_nReceivedBufferSize || Math.Abs(ticks - m_nLastByteReceived) > 10)
                    {
                        LogReceivedData(m_dtFirstByteReceived, ref m_byReceived, 0, m_nReceivedBufferSize);
                        m_nReceivedBufferSize = 0;
                    }

                    if (m_nReceivedBufferSize == 0)
                        m_dtFirstByteReceived = log4net.Core.DateTimeEx.Now;

                    m_nLastByteReceived = ticks;
                    m_byReceived[m_nReceivedBufferSize] = by;
                    m_nReceivedBufferSize++;
                }
            }
            catch (System.Exception) { }
        }
        /// <summary>
        /// The header carries dt. When called with a buffer other than m_byReceived while bytes are
        /// batched, the batch is written after this header and before byBuffer, so both share that
        /// time. byBuffer is passed by reference only for this identity check.
        /// </summary>
        private void LogReceivedData(DateTime dt, ref byte[] byBuffer, int nOffset, int nCount)
        {
            try
            {
                if (m_CommunicationLogFile != null && nCount > 0)
                {
                    string strReceivedHeader = string.Format("[R:{0}]", dt.ToString("hh:mm:ss.fff"));
                    byte[] byReceivedHeader = Encoding.ASCII.GetBytes(strReceivedHeader);
                    m_CommunicationLogFile.Write(byReceivedHeader, 0, byReceivedHeader.Length);
                    if (m_nReceivedBufferSize > 0 && !object.ReferenceEquals(byBuffer, m_byReceived))
                    {
                        m_CommunicationLogFile.Write(m_byReceived, 0, m_nReceivedBufferSize);
                        m_nReceivedBufferSize = 0;
                    }
                    m_CommunicationLogFile.Write(byBuffer, nOffset, nCount);
                }
            }
            catch (System.Exception) { }
        }
        /// <summary>
        /// Runs on the background thread that Close starts. Failed buffer discards do not stop the
        /// close. The 500 ms and 2000 ms sleeps keep the thread alive at least 2.5 s, which the
        /// waiting members absorb. m_SerialPort is cleared even on failure, so afterwards members
        /// that use it directly throw NullReferenceException until Open runs again, while IsOpen
        /// returns false.
        /// </summary>
        private void CloseSerialPort()
        {
            try
            {
                if (m_SerialPort.IsOpen)
                {
                    try
                    {
                        m_SerialPort.DiscardInBuffer();
                    }
                    catch { }

                    try
                    {
                        m_SerialPort.DiscardOutBuffer();
                    }
                    catch { }


                    // Wait a little bit
                    Thread.Sleep(500);

                    m_SerialPort.Close();

                    // Wait a little (else first read /write after open() could fail with error code 995)
                    Thread.Sleep(2000);
                    log.Debug("Successfully closed serial port: " + m_SerialPort.PortName);
                }
            }
            catch (System.Exception ex)
            {
                log.Error("Exception: Message: " + ex.Message + " StackTrace: " + ex.StackTrace);
            }
            finally
            {
                m_SerialPort = null;
            }
        }
        #endregion

        #region Private members
        static private ILog log = LogManager.GetLogger("ALRINOR.Zeno.Ports.ComPort");
        /// <summary>
        /// Longest wait, in milliseconds, for the close thread; after it, callers go on even if the
        /// close is still running.
        /// </summary>
        private const int c_nWaitTimeToReOpen = 10000;
        /// <summary>
        /// Capacity of the received-byte batch; reaching it forces the batch into the log.
        /// </summary>
        private const int c_nReceivedBufferSize = 2048;
        private byte[] m_byReceived = new byte[c_nReceivedBufferSize];
        private string m_strLogFile;
        private System.Threading.Thread m_threadSerialPort;
        private FileStream m_CommunicationLogFile = null;

        /// <summary>
        /// The handle and Bluetooth address are only stored and returned; no serial operation here
        /// reads them.
        /// </summary>
        private IntPtr m_hnd;
        private long m_lBluetoothAddress;
        private int m_nLastByteReceived;
        private int m_nReceivedBufferSize;
        private DateTime m_dtFirstByteReceived;

        /// <summary>
        /// Allocated on the first WriteByte and reused; only its first byte is ever sent.
        /// </summary>
        private byte[] m_byWriteBuffer;

        private string m_strNewLine = "\r\n";
        private int m_nDataBits = 8;
        private int m_nBaudRate = 115200;
        private System.IO.Ports.StopBits m_eStopBits = System.IO.Ports.StopBits.One;
        private Encoding m_Encoding = Encoding.ASCII;

        private string m_strPortName;
        private System.IO.Ports.Parity m_eParity = System.IO.Ports.Parity.None;
        private System.IO.Ports.Handshake m_eHandshake = System.IO.Ports.Handshake.None;

        private System.IO.Ports.SerialPort m_SerialPort;
        private System.IO.Ports.SerialDataReceivedEventHandler m_evhDataReceived;

        /// <summary>
        /// Starts signalled so the first data notification can proceed without waiting.
        /// </summary>
        AutoResetEvent m_DataReceivedSyncEvent = new AutoResetEvent(true);

        #endregion

        #region IVirtualPort
        /// <summary>
        /// Like the other settings properties, this only sets a field that Open reads; an already
        /// open port keeps its old value until the next Open.
        /// </summary>
        public string PortName
        {
            get { return m_strPortName; }
            set { m_strPortName = value; }
        }

        public string Logfile
        {
            get { return m_strLogFile; }
            set { m_strLogFile = value; }
        }

        public string NewLine
        {
            get { return m_strNewLine; }
            set { m_strNewLine = value; }
        }

        public Encoding Encoding
        {
            get { return m_Encoding; }
            set { m_Encoding = value; }
        }

        /// <summary>
        /// Goes straight to the SerialPort without waiting for the close thread, so it throws
        /// NullReferenceException when no port exists.
        /// </summary>
        public int BytesToRead
        {
            get { return m_SerialPort.BytesToRead; }
        }

        /// <summary>
        /// Each call creates a new SerialPort from the fields, with 500 ms read and write timeouts.
        /// A failure in SerialPort.Open propagates before the handler is attached. The log file is
        /// opened or created and appended to from its end; if that fails, the exception is
        /// swallowed and logging stays off.
        /// </summary>
        public void Open()
        {
            // Wait till no one is trying to reset the serial port connection
            if (m_threadSerialPort != null)
                m_threadSerialPort.Join(c_nWaitTimeToReOpen);

            log.Debug("Open COM port: " + (string.IsNullOrEmpty(m_strPortName) ? "" : m_strPortName));

            m_SerialPort = new System.IO.Ports.SerialPort(m_strPortName, m_nBaudRate, m_eParity, m_nDataBits, m_eStopBits);
            m_SerialPort.WriteTimeout = 500;
            m_SerialPort.ReadTimeout = 500;
            m_SerialPort.NewLine = m_strNewLine;
            m_SerialPort.Encoding = m_Encoding;
            m_SerialPort.Handshake = m_eHandshake;
            m_SerialPort.Open();
            m_evhDataReceived = new System.IO.Ports.SerialDataReceivedEventHandler(DataReceivedEventHandler);
            m_SerialPort.DataReceived += m_evhDataReceived;

            try
            {
                if (!string.IsNullOrEmpty(m_strLogFile))
                {
                    m_CommunicationLogFile = File.Open(m_strLogFile, FileMode.OpenOrCreate, FileAccess.ReadWrite);
                    m_CommunicationLogFile.Seek(0, SeekOrigin.End);
                }
            }
            catch { }
        }

        /// <summary>
        /// Acts only on an open port. The handler is removed first so no more notifications arrive.
        /// The close then runs on a background thread and this method returns before the port is
        /// closed, while the log file is flushed and closed at once on the calling thread.
        /// </summary>
        public void Close()
        {
            // Wait till no one is trying to reset the serial port connection
            if (m_threadSerialPort != null)
                m_threadSerialPort.Join(c_nWaitTimeToReOpen);

            if (m_SerialPort != null && m_SerialPort.IsOpen)
            {
                m_SerialPort.DataReceived -= m_evhDataReceived;
                log.Debug("Closing SerialPort: " + m_SerialPort.PortName);

                // This is a workaround: If we make the Close call from the UI thread we will receive a deadlock/timeout
                // if the serial port is not closed within 5 seconds. To make sure, that we return from this call within
                // a second, we close the port in a seperate thread and let it die after it is closed succesfully. But we wait
                // some seconds till the port is open again.
                m_threadSerialPort = new System.Threading.Thread(CloseSerialPort);
                m_threadSerialPort.IsBackground = true;
                m_threadSerialPort.Start();

                if (m_CommunicationLogFile != null)
                {
                    m_CommunicationLogFile.Flush();
                    m_CommunicationLogFile.Close();
                }

                m_CommunicationLogFile = null;
            }
        }

        /// <summary>
        /// Because it waits for the close thread, a call right after Close reports false once that
        /// thread has cleared m_SerialPort, unless the ten-second wait runs out first.
        /// </summary>
        public bool IsOpen
        {
            get
            {
                // Wait till no one is trying to reset the serial port connection
                if (m_threadSerialPort != null)
                    m_threadSerialPort.Join(c_nWaitTimeToReOpen);

                if (m_SerialPort == null)
                    return false;

                return m_SerialPort.IsOpen;
            }
        }

        public void DiscardInBuffer()
        {
            // Wait till no one is trying to reset the serial port connection
            if (m_threadSerialPort != null)
                m_threadSerialPort.Join(c_nWaitTimeToReOpen);

            m_SerialPort.DiscardInBuffer();
        }

        public int ReadTimeout
        {
            get
            {
                // Wait till no one is trying to reset the serial port connection
                if (m_threadSerialPort != null)
                    m_threadSerialPort.Join(c_nWaitTimeToReOpen);

                return m_SerialPort.ReadTimeout;
            }
            set
            {
                // Wait till no one is trying to reset the serial port connection
                if (m_threadSerialPort != null)
                    m_threadSerialPort.Join(c_nWaitTimeToReOpen);

                m_SerialPort.ReadTimeout = value;
            }
        }

        /// <summary>
        /// SerialPort.ReadByte throws TimeoutException after ReadTimeout; the -1 check turns end of
        /// stream into the same exception. Each byte joins the log batch rather than being written
        /// at once.
        /// </summary>
        public int ReadByte()
        {
            int nReturn = m_SerialPort.ReadByte();

            if (nReturn == -1)
                throw new TimeoutException();

            if (m_CommunicationLogFile != null)
                LogReceivedByte((byte)nReturn);

            return nReturn;
        }

        /// <summary>
        /// The newline ending the line is not returned, so it is not logged either; the log bytes
        /// are ASCII whatever the port's Encoding.
        /// </summary>
        public string ReadLine()
        {
            string strReturn = m_SerialPort.ReadLine();

            if (m_CommunicationLogFile != null)
            {
                byte[] byBuffer = Encoding.ASCII.GetBytes(strReturn);
                LogReceivedData(log4net.Core.DateTimeEx.Now, ref byBuffer, 0, byBuffer.Length);
            }

            return strReturn;
        }

        /// <summary>
        /// The read consumes the delimiter but does not return it, so it is appended back only for
        /// the log.
        /// </summary>
        public string ReadTo(string strTo)
        {
            string strReturn = m_SerialPort.ReadTo(strTo);

            if (m_CommunicationLogFile != null)
            {
                byte[] byBuffer = Encoding.ASCII.GetBytes(strReturn + strTo);
                LogReceivedData(log4net.Core.DateTimeEx.Now, ref byBuffer, 0, byBuffer.Length);
            }

            return strReturn;
        }

        /// <summary>
        /// Logging happens only after the write returns, so a write that times out is not logged.
        /// </summary>
        public void WriteText(string strText)
        {
            m_SerialPort.Write(strText);

            if (m_CommunicationLogFile != null)
            {
                byte[] byBuffer = Encoding.ASCII.GetBytes(strText);
                LogTransmittedData(log4net.Core.DateTimeEx.Now, byBuffer, 0, byBuffer.Length);
            }
        }
        /// <summary>
        /// Uses the NewLine of the open port, which Open copied from m_strNewLine.
        /// </summary>
        public void WriteLine(string strText)
        {
            WriteText(strText + m_SerialPort.NewLine);
        }

        public void WriteBytes(byte[] byBuffer, int nOffset, int nCount)
        {
            m_SerialPort.Write(byBuffer, nOffset, nCount);
            if (m_CommunicationLogFile != null)
                LogTransmittedData(log4net.Core.DateTimeEx.Now, byBuffer, nOffset, nCount);
        }

        public int WriteTimeout
        {
            get
            {
                // Wait till no one is trying to reset the serial port connection
                if (m_threadSerialPort != null)
                    m_threadSerialPort.Join(c_nWaitTimeToReOpen);

                return m_SerialPort.WriteTimeout;
            }
            set
            {
                // Wait till no one is trying to reset the serial port connection
                if (m_threadSerialPort != null)
                    m_threadSerialPort.Join(c_nWaitTimeToReOpen);

                m_SerialPort.WriteTimeout = value;
            }
        }

        public void WriteByte(byte by)
        {
            if (m_byWriteBuffer == null)
                m_byWriteBuffer = new byte[8];
            m_byWriteBuffer[0] = by;

            WriteBytes(m_byWriteBuffer, 0, 1);
        }

        public void DiscardOutBuffer()
        {
            // Wait till no one is trying to reset the serial port connection
            if (m_threadSerialPort != null)
                m_threadSerialPort.Join(c_nWaitTimeToReOpen);

            m_SerialPort.DiscardOutBuffer();
        }

        /// <summary>
        /// Logs only the nReturn bytes actually read, which may be fewer than nCount.
        /// </summary>
        public int ReadBytes(byte[] byBuffer, int nOffset, int nCount)
        {
            int nReturn = m_SerialPort.Read(byBuffer, nOffset, nCount);
            if (m_CommunicationLogFile != null)
                LogReceivedData(log4net.Core.DateTimeEx.Now, ref byBuffer, nOffset, nReturn);
            return nReturn;
        }

        public int BaudRate
        {
            get { return m_nBaudRate; }
            set { m_nBaudRate = value; }
        }

        public int DataBits
        {
            get { return m_nDataBits; }
            set { m_nDataBits = value; }
        }

        public System.IO.Ports.Parity Parity
        {
            get { return m_eParity; }
            set { m_eParity = value; }
        }

        public System.IO.Ports.StopBits StopBits
        {
            get { return m_eStopBits; }
            set { m_eStopBits = value; }
        }

        public System.IO.Ports.Handshake Handshake
        {
            get { return m_eHandshake; }
            set { m_eHandshake = value; }
        }

        #region IBluetoothPort Members

        public long Address
        {
            get
            {
                return m_lBluetoothAddress;
            }
            set
            {
                m_lBluetoothAddress = value;
            }
        }


        public IntPtr Handle
        {
            get
            {
                return m_hnd;
            }
            set
            {
                m_hnd = value;
            }
        }

        /// <summary>
        /// Disposes the serial port directly, without Close's handler removal, close thread or log
        /// file close.
        /// </summary>
        public void Dispose()
        {
            if (m_SerialPort != null)
                m_SerialPort.Dispose();
        }

        #endregion
        #endregion

    }
}
