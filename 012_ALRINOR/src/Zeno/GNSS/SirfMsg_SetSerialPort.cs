/*
 * Builds the nine-byte command that sets the receiver's serial line: this message's ID, the baud
 * rate as four bytes, then data bits, stop bits, parity and a reserved zero byte, with values
 * taken from the constructor or the properties.
 */
namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 134, called 'Set Serial Port'.
    /// </summary>
    internal class SirfMsg_SetSerialPort : SirfMessage
    {
        private uint m_unBaudrate; // currently [1200..57600]
        private byte m_byDatabits; // currently 8
        private byte m_byStopbits; // [0,1] (~[1,2])
        private byte m_byParity;   // [0..2]

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_SetSerialPort()
            : base((int)SirfMessage.MsgType.SetSerialPort)
        {
        }

        /// <summary>
        /// Constructor with the serial port settings.
        /// </summary>
        public SirfMsg_SetSerialPort(uint unBaudrate, byte byDatabits, byte byStopbits, byte byParity)
            : base((int)SirfMessage.MsgType.SetSerialPort)
        {
            // No range checks are made here or in the property setters; the values reach the
            // buffer as given.
            m_unBaudrate = unBaudrate;
            m_byDatabits = byDatabits;
            m_byStopbits = byStopbits;
            m_byParity = byParity;
        }

        public uint Baudrate { get { return m_unBaudrate; } set { m_unBaudrate = value; } }

        public byte Databits { get { return m_byDatabits; } set { m_byDatabits = value; } }

        public byte Stopbits { get { return m_byStopbits; } set { m_byStopbits = value; } }

        public byte Parity { get { return m_byParity; } set { m_byParity = value; } }

        public override int Size
        {
            get { return 9; }
        }

        public override unsafe void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            arrMsg[nIndex] = ID;
            //settings
            fixed (uint* srcPtr = &m_unBaudrate)
            {
                short nSize = 4;
                // Copies the uint's bytes from last in memory to first, so on a little-endian
                // machine the most significant byte goes first: 38400 (0x9600) becomes 00 00 96 00
                // at offsets 1 to 4.
                for (int i = nSize; i > 0; i--)
                {
                    arrMsg[nIndex + 1 + (nSize - i)] = ((byte*)srcPtr)[i - 1];
                }
            }
            arrMsg[nIndex + 5] = m_byDatabits;
            arrMsg[nIndex + 6] = m_byStopbits;
            arrMsg[nIndex + 7] = m_byParity;
            arrMsg[nIndex + 8] = 0x00; //Reserved
        }
    }
}
