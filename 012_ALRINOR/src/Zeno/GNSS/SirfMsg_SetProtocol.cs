using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 135, called 'Set protocol'.
    /// </summary>
    internal class SirfMsg_SetProtocol : SirfMessage
    {
        public enum MessageProtocol : int
        {
            SirfBinary = 0x01,
            NMEA = 0x02
        }
        /// <summary>
        /// NMEA is the default for a message built without arguments.
        /// </summary>
        private MessageProtocol m_eProtocol = MessageProtocol.NMEA;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_SetProtocol()
            : base((int)SirfMessage.MsgType.SetProtocol)
        {
        }

        /// <summary>
        /// Constructor with the protocol to switch to.
        /// </summary>
        /// <param name="eProtocol">The protocol to switch to</param>
        public SirfMsg_SetProtocol(MessageProtocol eProtocol)
            : base((int)SirfMessage.MsgType.SetProtocol)
        {
            Protocol = eProtocol;
        }

        public MessageProtocol Protocol
        {
            get { return m_eProtocol; }
            // Only the two protocols listed are accepted; any other cast value throws before the
            // message can be written.
            set
            {
                switch (value)
                {
                    case MessageProtocol.NMEA:
                    case MessageProtocol.SirfBinary:
                        m_eProtocol = value;
                        break;
                    default:
                        throw new Exception("protocol not supported");
                }
            }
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
            // The enum value is written as one byte, 1 or 2.
            arrMsg[nIndex + 1] = (byte)m_eProtocol;
        }
    }
}
