namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 152, called 'Navigation Parameter Request'.
    /// </summary>
    internal class SirfMsg_QueryNavigationParameters : SirfMessage
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_QueryNavigationParameters()
            : base((int)SirfMessage.MsgType.NavigationParameterRequest)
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
            arrMsg[nIndex + 1] = 0x00;
        }
    }
}
