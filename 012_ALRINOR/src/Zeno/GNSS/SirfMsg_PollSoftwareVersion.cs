namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary Message with ID 132
    /// </summary>
    internal class SirfMsg_PollSoftwareVersion : SirfMessage
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_PollSoftwareVersion()
            : base((int)SirfMessage.MsgType.PollSoftwareVersion)
        {
        }

        /// <summary>
        /// The message size.
        /// </summary>
        public override int Size
        {
            get { return 2; }
        }

        public override void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            arrMsg[nIndex] = ID;
            // The single data byte is always written as 0.
            arrMsg[nIndex + 1] = 0x00;
        }
    }
}
