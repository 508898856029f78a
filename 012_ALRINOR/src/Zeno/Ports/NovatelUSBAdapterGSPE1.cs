/*
 * Moves bytes to and from a USB device, opened by its path, through two device I/O control
 * requests: one for reading and one for writing. Each request carries a TransferData header with
 * version 1, a timeout of 500 and a byte count. Open must come before Read and Write, which return
 * 0 while the handle is invalid. When Logfile is set before Open, each transfer is appended to
 * that file: written data under a [W:...] header with requested and written counts, and received
 * data with an occasional [R:...] time stamp.
 */
using System;
using System.Text;
using ALRINOR.Windows;
using log4net;
using log4net.Config;
using System.IO;

namespace ALRINOR.Zeno.Ports
{
	/// <summary>
	/// Implementation of IUSBDataTransfer for Novatel USB adapters
	///
	/// Data is exchanged with the driver's custom interface through DeviceIoControl requests,
	/// and the traffic can optionally be written to a communication log file.
	///
	/// </summary>
	internal class NovatelUSBAdapterGSPE1 : IUSBDataTransfer
    {
        /// <summary>
        /// The parameterless form leaves PortName to be set before Open.
        /// </summary>
        public NovatelUSBAdapterGSPE1()
	    {
	    }

	    public NovatelUSBAdapterGSPE1(string strPortName)
	    {
            m_strPortName = strPortName;
	    }

        /// <summary>
        /// Only Open reads this path, so a change takes effect when the port is next opened.
        /// </summary>
        internal string Logfile
        {
            get { return m_strLogFile; }
            set { m_strLogFile = value; }
        }
	    #region IZenoPort Members

        public string PortName
	    {
            get { return m_strPortName; }
		    set { m_strPortName = value; }
	    }


	    public void Init()
	    {
           //no-op
	    }

	    /// <summary>
	    /// Throws with the Windows error code when the device cannot be opened. A failure to open
	    /// the log file is only logged, and the port stays open without logging.
	    /// </summary>
	    public void Open()
	    {
			WinNative.SECURITY_ATTRIBUTES securityAttributes = new WinNative.SECURITY_ATTRIBUTES();
            // The handle is opened for synchronous I/O with read and write sharing, so other handles to the
            // same device can coexist with this one.
            m_hUSBPort = WinNative.CreateFile(m_strPortName, GENERIC_READ | GENERIC_WRITE, FILE_SHARE_READ | FILE_SHARE_WRITE, ref securityAttributes, OPEN_EXISTING, 0, IntPtr.Zero);

            if (m_hUSBPort == (IntPtr)INVALID_HANDLE_VALUE)
	        {
                throw new Exception("Could not open Device: " + WinNative.GetLastError());
	        }

			try
			{
                if (!string.IsNullOrEmpty(m_strLogFile))
                {
                    // The log is appended to rather than replaced.
                    m_CommunicationLogFile = File.Open(m_strLogFile, FileMode.OpenOrCreate, FileAccess.ReadWrite);
                    m_CommunicationLogFile.Seek(0, SeekOrigin.End);
                }
			}
			catch (Exception ex)
			{
                log.Error("Exception: Message: " + ex.Message + " StackTrace: " + ex.StackTrace);
			}
	    }

	    /// <summary>
	    /// Can be called on a closed port; a second call finds the handle and the log already
	    /// cleared.
	    /// </summary>
	    public void Close()
	    {
            if (m_hUSBPort != (IntPtr)INVALID_HANDLE_VALUE)
            {
                WinNative.CloseHandle(m_hUSBPort);
            }
            m_hUSBPort = (IntPtr)INVALID_HANDLE_VALUE;

            if(m_CommunicationLogFile != null)
            {
                m_CommunicationLogFile.Close();
            }
            m_CommunicationLogFile = null;
	    }

	    public bool IsOpen()
	    {
            return m_hUSBPort != (IntPtr)INVALID_HANDLE_VALUE;
	    }

	    /// <summary>
	    /// Returns the byte count the driver reports, or 0 when the port is closed or after an
	    /// exception, which is logged rather than thrown. The caller's buffer is pinned from
	    /// nOffset and passed as the output buffer, so nCount must fit in the room left from there.
	    /// </summary>
	    public int Read(byte[] byBuffer, int nOffset, int nCount)
	    {
            if (m_hUSBPort == (IntPtr)INVALID_HANDLE_VALUE)
            {
                return 0;
            }

            int nRead = 0;
            try
            {
                unsafe
                {
                    // Convert a reference to a pointer.
                    fixed (byte* p = &byBuffer[nOffset])
                    {
                        WinNative.OVERLAPPED overlapped = new WinNative.OVERLAPPED();
                        TransferData td = new TransferData();
                        td.Version = 1;
                        td.Timeout = 500;
                        // The header carries only the count, with no buffer pointer; data comes
                        // back through the output buffer argument.
                        td.NoOfBytes = nCount;
                        td.lpBuffer = (IntPtr)0;
                        WinNative.DeviceIoControl(m_hUSBPort, IOCTL_NOVME_READ, (IntPtr)(&td), sizeof(TransferData), (IntPtr)p, nCount, ref nRead, ref overlapped);

                        if (m_CommunicationLogFile != null && nRead > 0)
                        {
                            DateTime dtNow = log4net.Core.DateTimeEx.Now;
                            // Ticks are 100 ns units, so dividing by 10,000,000 gives seconds.
                            // Reads at 0.0, 0.3 and 0.5 s get stamps only at 0.0 and 0.5, because
                            // m_dt moves only when a stamp is written.
                            if (m_dt.Ticks == 0 || (((double)dtNow.Ticks - (double)m_dt.Ticks)/(double)10000000) > 0.4)
                            {
                                m_dt = dtNow;
                                string strTime = string.Format("[R:{0}]", log4net.Core.DateTimeEx.Now.ToString("hh:mm:ss.fff"));
                                byte[] arr = System.Text.Encoding.ASCII.GetBytes(strTime);
                                m_CommunicationLogFile.Write(arr, 0, arr.Length);
                            }
                            // Only the nRead bytes actually received are logged.
                            m_CommunicationLogFile.Write(byBuffer, nOffset, nRead);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                log.Error("Exception: Message: " + ex.Message + " StackTrace: " + ex.StackTrace);
            }

            return nRead;
	    }

	    /// <summary>
	    /// Returns the written count reported by the driver, or 0 when the port is closed or after
	    /// a logged exception.
	    /// </summary>
	    public int Write(byte[] byBuffer, int nOffset, int nCount)
	    {
            if (m_hUSBPort == (IntPtr)INVALID_HANDLE_VALUE)
            {
                return 0;
            }

            // Moving the last read stamp 5 s back makes the next read that returns data start with
            // a new [R:] stamp, since the gap then exceeds 0.4 s.
            if (m_CommunicationLogFile != null && m_dt.Ticks > 0)
            {
                m_dt = m_dt.Subtract(new TimeSpan(0, 0, 5));
            }

            int nWritten = 0;
            try
            {
                unsafe
                {
                    fixed (byte* p = &byBuffer[nOffset])
                    {
                        WinNative.OVERLAPPED overlapped = new WinNative.OVERLAPPED();
                        TransferData td = new TransferData();
                        td.Version = 1;
                        td.Timeout = 500;
                        td.NoOfBytes = nCount;
                        // For writes the data pointer travels inside the header, and no output
                        // buffer is passed.
                        td.lpBuffer = (IntPtr)p;
                        WinNative.DeviceIoControl(m_hUSBPort, IOCTL_NOVME_WRITE, (IntPtr)(&td), sizeof(TransferData), (IntPtr)0, 0, ref nWritten, ref overlapped);
                        if (m_CommunicationLogFile != null)
                        {
                            // The header records requested and written counts, e.g.
                            // [W:10:15:02.123(12/12)], and is followed by all nCount requested
                            // bytes, even if fewer were written.
                            string strTime = string.Format("[W:{0}({1}/{2})]", log4net.Core.DateTimeEx.Now.ToString("hh:mm:ss.fff"), nCount, nWritten);
                            byte[] arr = System.Text.Encoding.ASCII.GetBytes(strTime);
                            m_CommunicationLogFile.Write(arr, 0, arr.Length);
                            m_CommunicationLogFile.Write(byBuffer, nOffset, nCount);
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                log.Error("Exception: Message: " + ex.Message + " StackTrace: " + ex.StackTrace);
            }

            return nWritten;
        }
        #endregion

        private const int OPEN_EXISTING = 3;
        private const int FILE_ANY_ACCESS = 0;
        private const int FILE_SHARE_READ = 0x00000001;
        private const int FILE_SHARE_WRITE = 0x00000002;
        private const int GENERIC_READ = unchecked((int)0x80000000);
        private const int GENERIC_WRITE = unchecked((int)0x40000000);
        private const int METHOD_BUFFERED = 0;
        private const int INVALID_HANDLE_VALUE = -1;
        private const int FILE_DEVICE_NOVME = 0x0000F001;
        private const int IOCTL_NOVME_WRITE = unchecked((int)0xF0013C04);
        private const int IOCTL_NOVME_READ = unchecked((int)0xF0013C08);


        // Static Members
        static private ILog log = LogManager.GetLogger(typeof(NovatelUSBAdapterGSPE1));

        private string m_strPortName;
        /// <summary>
        /// Starts as the invalid handle value, so IsOpen is false until Open succeeds.
        /// </summary>
        private IntPtr m_hUSBPort = new IntPtr(INVALID_HANDLE_VALUE);

        /// <summary>
        /// Holds the time of the last [R:] stamp; zero ticks means no stamp yet.
        /// </summary>
        private DateTime m_dt;
        private string m_strLogFile;
        /// <summary>
        /// Stays null unless Open has opened a log file.
        /// </summary>
        private FileStream m_CommunicationLogFile;

	}

}
