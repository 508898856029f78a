using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 19 (MID), called 'Navigation Parameters'.
    /// </summary>
    internal class SirfMsg_NavigationParameters : SirfMessage
    {
        private SirfMsg_DGPSSource.Source m_eDGPSSource;
        private SirfMsg_DGPSControl.Mode m_eDGPSMode;
        private byte m_byDGPSTimeOut;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_NavigationParameters()
            : base((int)SirfMessage.MsgType.NavigationParameter)
        {
        }

        /// <summary>
        /// The DGPS source used.
        /// </summary>
        public SirfMsg_DGPSSource.Source DGPSSource { get { return m_eDGPSSource; } }

        /// <summary>
        /// The DGPS mode.
        /// </summary>
        public SirfMsg_DGPSControl.Mode DGPSMode { get { return m_eDGPSMode; } }

        /// <summary>
        /// The DGPS time out.
        /// </summary>
        public byte DGPSTimeOut { get { return m_byDGPSTimeOut; } }

        /// <summary>
        /// The message size.
        /// </summary>
        public override int Size
        {
            get { return 65; }
        }

        public override void ReadMessageData(byte[] arrMsg, int nIndex)
        {
            try
            {
                // Only the DGPS fields at bytes 27 to 29 are read from the 65-byte message;
                // everything else in it is ignored.
                m_eDGPSSource = (SirfMsg_DGPSSource.Source)arrMsg[nIndex + 27];
                m_eDGPSMode = (SirfMsg_DGPSControl.Mode)arrMsg[nIndex + 28];
                m_byDGPSTimeOut = arrMsg[nIndex + 29];
            }
            catch (Exception e)
            {
                throw new Exception("Invalid message: " + e.Message);
            }
        }
    }
}
