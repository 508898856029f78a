/*
 * Sets out the byte-port contracts the survey code uses for a device link, and gives a USB
 * implementation of the byte port over the adapter driver. USBPort sends writes straight to the
 * adapter. Reads go through a local pending buffer: BytesToRead fills it from one adapter read of
 * up to 4096 bytes when it is empty, and ReadBytes and ReadLine drain it from the front. ReadLine
 * builds a text line byte by byte against a deadline set by ReadTimeout.
 */
using System;
using System.Text;

namespace ALRINOR.Zeno.Ports
{
    // The port interfaces that ComPort, ComPortConnection and the USB adapter implement, with the
    // members the engine and the settings use through them.

    /// <summary>A byte port to a survey device (serial, Bluetooth serial or USB).</summary>
    public interface IVirtualPort : IDisposable
    {
        string PortName { get; set; }
        void Open();
        void Close();
        bool IsOpen { get; }
        int BytesToRead { get; }
        int ReadTimeout { get; set; }
        int ReadBytes(byte[] byBuffer, int nOffset, int nCount);
        void WriteBytes(byte[] byBuffer, int nOffset, int nCount);
        void WriteText(string strText);
        string ReadLine();
        void DiscardInBuffer();
    }

    /// <summary>Settings of a serial line.</summary>
    public interface ISerialPort
    {
        string PortName { get; set; }
        int BaudRate { get; set; }
        int DataBits { get; set; }
        System.IO.Ports.Parity Parity { get; set; }
        System.IO.Ports.StopBits StopBits { get; set; }
        System.IO.Ports.Handshake Handshake { get; set; }
    }

    /// <summary>A serial port that may run over Bluetooth (remote device address).</summary>
    public interface IBluetoothPort
    {
        long Address { get; set; }
    }

    /// <summary>
    /// Joins the byte-port, serial-settings and Bluetooth-address members into one interface, so a
    /// single object can be opened, configured and addressed.
    /// </summary>
    public interface IVirtualPort2 : IVirtualPort, ISerialPort, IBluetoothPort
    {
    }

    /// <summary>Block transfer over a USB device driver.</summary>
    internal interface IUSBDataTransfer
    {
        string PortName { get; set; }
        void Open();
        void Close();
        bool IsOpen();
        int Read(byte[] byBuffer, int nOffset, int nCount);
        int Write(byte[] byBuffer, int nOffset, int nCount);
    }

    /// <summary>The receiver's USB port: an IVirtualPort over the Novatel USB adapter driver.</summary>
    public class USBPort : IVirtualPort
    {
        private readonly NovatelUSBAdapterGSPE1 m_adapter;
        /// <summary>
        /// Bytes already fetched from the adapter but not yet given to a reader. It is empty, not
        /// null, when drained.
        /// </summary>
        private byte[] m_byPending = new byte[0];

        public USBPort(string strPortName)
        {
            m_adapter = new NovatelUSBAdapterGSPE1(strPortName);
            // The timeout is given in milliseconds and is used only by ReadLine. BytesToRead and
            // ReadBytes do not consult it.
            ReadTimeout = 500;
        }

        public string PortName
        {
            get { return m_adapter.PortName; }
            set { m_adapter.PortName = value; }
        }

        public void Open() { m_adapter.Open(); }
        public void Close() { m_adapter.Close(); }
        public bool IsOpen { get { return m_adapter.IsOpen(); } }
        public int ReadTimeout { get; set; }

        /// <summary>
        /// This getter has a side effect. When the buffer is empty it performs an adapter read, so
        /// checking the count can fetch data.
        /// </summary>
        public int BytesToRead
        {
            get
            {
                if (m_byPending.Length == 0)
                {
                    byte[] buf = new byte[4096];
                    int n = m_adapter.Read(buf, 0, buf.Length);
                    m_byPending = new byte[n];
                    Array.Copy(buf, m_byPending, n);
                }
                return m_byPending.Length;
            }
        }

        public int ReadBytes(byte[] byBuffer, int nOffset, int nCount)
        {
            // The call goes through BytesToRead so that an empty buffer is refilled first. A
            // result of 0 means the adapter returned nothing.
            if (BytesToRead == 0) return 0;
            int n = Math.Min(nCount, m_byPending.Length);
            Array.Copy(m_byPending, 0, byBuffer, nOffset, n);
            // Keeps the unread tail. For example, with 10 pending bytes and nCount 4, four bytes
            // are copied out and the remaining six become the new buffer.
            byte[] rest = new byte[m_byPending.Length - n];
            Array.Copy(m_byPending, n, rest, 0, rest.Length);
            m_byPending = rest;
            return n;
        }

        public void WriteBytes(byte[] byBuffer, int nOffset, int nCount) { m_adapter.Write(byBuffer, nOffset, nCount); }
        public void WriteText(string strText) { byte[] b = Encoding.ASCII.GetBytes(strText); WriteBytes(b, 0, b.Length); }

        public string ReadLine()
        {
            StringBuilder sb = new StringBuilder();
            byte[] one = new byte[1];
            DateTime dtEnd = DateTime.Now.AddMilliseconds(ReadTimeout);
            while (DateTime.Now < dtEnd)
            {
                // An empty read waits 10 ms and retries until the deadline passes.
                if (ReadBytes(one, 0, 1) == 0) { System.Threading.Thread.Sleep(10); continue; }
                // LF ends the line, and a CR before it is removed. Each byte maps straight to a
                // char.
                if (one[0] == '\n') return sb.ToString().TrimEnd('\r');
                sb.Append((char)one[0]);
            }
            // On timeout, the bytes of the partial line already read are lost.
            throw new TimeoutException();
        }

        /// <summary>
        /// Clears only the local buffer. Data still held by the adapter is not touched.
        /// </summary>
        public void DiscardInBuffer() { m_byPending = new byte[0]; }
        public void Dispose() { Close(); }
    }
}
