/*
 * Decodes the receiver's reply to a parameter query: byte 1 names the type whose settings follow,
 * and only a DGPS source reply is decoded, through a SirfMsg_DGPSSource reader that Message then
 * exposes.
 */
using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 43, called 'Command Parameters'.
    /// </summary>
    internal class SirfMsg_QueryCommandParameters : SirfMessage
    {
        /// <summary>
        /// Stays 0 until a DGPS source reply has been read, so Size means nothing before a
        /// successful read.
        /// </summary>
        private int m_nMsgSize;
        private SirfMessage m_Msg;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_QueryCommandParameters()
            : base((int)SirfMessage.MsgType.CommandParameter)
        {
        }

        /// <summary>
        /// The message contained in the response.
        /// </summary>
        public SirfMessage Message { get { return m_Msg; } }

        /// <summary>
        /// The message size.
        /// </summary>
        public override int Size
        {
            get { return m_nMsgSize; }
        }

        public override void ReadMessageData(byte[] arrMsg, int nIndex)
        {
            try
            {
                switch ((MsgType)arrMsg[nIndex + 1])
                {
                    case MsgType.DGPSSource:
                        m_Msg = new SirfMsg_DGPSSource();
                        // The inner reader treats nIndex + 2 as its own ID slot, which it skips,
                        // so the source comes from offset 3, the frequency from offsets 4 to 7 and
                        // the bitrate from offset 8.
                        m_Msg.ReadMessageData(arrMsg, nIndex + 2);
                        // 9 is the ID and type byte plus the seven-byte inner layout.
                        m_nMsgSize = 9;
                        break;
                    case MsgType.InitializeDataSource: // 128:
                    case MsgType.ModeControl: //136
                    case MsgType.DOPMaskControl: //137
                    case MsgType.DGPSControl: //138:
                    case MsgType.ElevationMask: //140:
                    case MsgType.PowerMask: //141:
                    case MsgType.StaticNavigation: //143:
                    case MsgType.TricklePowerParameters: //151:
                        throw new Exception("not implemented");
                    default:
                        throw new Exception("unknown message id");
                }
            }
            catch (Exception e)
            {
                throw new Exception("Invalid message: " + e.Message);
            }
        }
    }
}
