using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 138 (MID), called 'Set DPGS Mode'.
    /// </summary>
    internal class SirfMsg_DGPSControl : SirfMessage
    {
        /// <summary>
        /// DGPS mode.
        /// </summary>
        public enum Mode : int
        {
            /// <summary>
            /// Mode auto (0). According to the standard, 
            /// receiver defaults to a valid DGPS correction when available, 
            /// then to stand-alone positions when DGPS corrections are not available
            /// </summary>
            Auto = 0,
            /// <summary>
            /// The values 0 to 2 are written as one byte and must match what the receiver expects.
            /// </summary>
            Exclusive = 1,
            /// <summary>
            /// Disable DGPS
            /// </summary>
            Ignore = 2
        }

        private Mode m_eDGPSMode;
        private byte m_byDGPSTimeOut;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_DGPSControl()
            : base((int)MsgType.DGPSControl)
        {
        }

        public SirfMsg_DGPSControl(Mode eMode, byte byTimeOut)
            : base((int)MsgType.DGPSControl)
        {
            SetParameters(eMode, byTimeOut);
        }

        /// <summary>
        /// The DGPS mode.
        /// </summary>
        public Mode DGPSMode { get { return m_eDGPSMode; } set { m_eDGPSMode = value; } }

        /// <summary>
        /// The DGPS timeout, in seconds, which determines how long the receiver will wait for DGPS corrections.
        /// </summary>
        public byte DGPSTimeOut { get { return m_byDGPSTimeOut; } set { m_byDGPSTimeOut = value; } }

        /// <summary>
        /// Sets the parameters regarding the DGPS control.
        /// </summary>
        /// <param name="eMode">The used DGPS mode</param>
        /// <param name="byTimeOut">
        /// The DGPS timeout, in seconds, which determines how long the receiver 
        /// will wait for DGPS corrections. If valid DGPS corrections are not available, 
        /// the receiver uses stand-alone positioning, which is based solely on broadcast 
        /// ephemeris data. 
        /// </param>
        public void SetParameters(Mode eMode, byte byTimeOut)
        {
            m_eDGPSMode = eMode;
            m_byDGPSTimeOut = byTimeOut;
        }

        /// <summary>
        /// The message size.
        /// </summary>
        public override int Size
        {
            get { return 3; }
        }

        public override void ReadMessageData(byte[] arrMsg, int nIndex)
        {
            try
            {
                m_eDGPSMode = (Mode)arrMsg[nIndex + 1];
                // The timeout is a single byte in seconds, so its range is 0 to 255.
                m_byDGPSTimeOut = arrMsg[nIndex + 2];
            }
            catch (Exception e)
            {
                throw new Exception("Invalid message: " + e.Message);
            }
        }
        public override void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            arrMsg[nIndex] = ID;
            // The mode and timeout are each written as a single byte, 3 bytes in total with the
            // ID.
            arrMsg[nIndex + 1] = (byte)m_eDGPSMode;
            arrMsg[nIndex + 2] = m_byDGPSTimeOut;
        }
    }
}
