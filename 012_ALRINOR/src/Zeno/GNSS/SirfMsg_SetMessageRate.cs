/*
 * Builds the eight-byte command that sets how often the receiver outputs a given message type: the
 * constructor or SetParameters fills mode, target type and rate, and WriteMessageData lays them
 * out after this message's ID, padding the rest with zeros.
 */
namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 166
    /// </summary>
    internal class SirfMsg_SetMessageRate : SirfMessage
    {
        public enum Flag : int
        {
            EnableMessage = 0,
            PollSingleMessage = 1,
            EnableAllMessages = 2,
            EnableNavMessages = 3,
            EnableDebugMessages = 4,
            EnableDebugNavMessages = 5
        }

        private Flag m_eMsgMode;
        private MsgType m_eMsgType;
        private byte m_byUpdateRate;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_SetMessageRate()
            : base((int)SirfMessage.MsgType.MessageRate)
        {
        }

        /// <summary>
        /// Constructor with the message rate settings.
        /// </summary>
        public SirfMsg_SetMessageRate(MsgType eMsgType, Flag eMode, byte byUpdateRate)
            : base((int)SirfMessage.MsgType.MessageRate)
        {
            SetParameters(eMsgType, eMode, byUpdateRate);
        }

        public Flag Mode { get { return m_eMsgMode; } set { m_eMsgMode = value; } }

        /// <summary>
        /// This is the target type whose rate changes, written in byte 2, not this command's own
        /// ID.
        /// </summary>
        public MsgType Message { get { return m_eMsgType; } set { m_eMsgType = value; } }

        /// <summary>
        /// Update period in seconds, 0 = off, up to 30.
        /// </summary>
        public byte UpdateRate { get { return m_byUpdateRate; } set { if (value < 0 || value > 30) { throw new System.Exception("invalid argument"); } m_byUpdateRate = value; } }

        /// <summary>
        /// Stores all three values as given; the 0 to 30 range check exists only in the UpdateRate
        /// setter.
        /// </summary>
        public void SetParameters(MsgType eMsgType, Flag eMode, byte byUpdateRate)
        {
            m_eMsgType = eMsgType;
            m_eMsgMode = eMode;
            m_byUpdateRate = byUpdateRate;
        }

        public override int Size
        {
            get { return 8; }
        }

        public override void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            arrMsg[nIndex] = ID;
            arrMsg[nIndex + 1] = (byte)m_eMsgMode;
            arrMsg[nIndex + 2] = (byte)m_eMsgType;
            arrMsg[nIndex + 3] = m_byUpdateRate;
            // Bytes 4 to 7 are always written as zero, keeping the total at the eight bytes Size
            // reports.
            arrMsg[nIndex + 4] = 0;
            arrMsg[nIndex + 5] = 0;
            arrMsg[nIndex + 6] = 0;
            arrMsg[nIndex + 7] = 0;
        }
    }
}
