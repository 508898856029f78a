/*
 * Builds the two-byte request that asks the receiver to report its current settings for one
 * configurable message type: WriteMessageData emits this message's ID, then the number of the type
 * set through QueryMessageType.
 */
using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary Message with ID 168
    /// </summary>
    internal class SirfMsg_QueryCommand : SirfMessage
    {
        private MsgType m_eQueryMsgType;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_QueryCommand()
            : base((int)SirfMessage.MsgType.CommandParameterRequest)
        {
        }

        /// <summary>
        /// Constructor with the message type to be queried.
        /// </summary>
        public SirfMsg_QueryCommand(MsgType eQueryMsgType)
            : base((int)SirfMessage.MsgType.CommandParameterRequest)
        {
            // Going through the property runs the setter's check, so an unsupported type makes
            // this constructor throw.
            QueryMessageType = eQueryMsgType;
        }

        public MsgType QueryMessageType
        {
            get { return m_eQueryMsgType; }
            set
            {
                // Only the nine types listed are accepted; any other value throws and leaves the
                // stored type unchanged.
                switch (value)
                {
                    case MsgType.InitializeDataSource: // 128:
                    case MsgType.DGPSSource: // 133:
                    case MsgType.ModeControl: //136
                    case MsgType.DOPMaskControl: //137
                    case MsgType.DGPSControl: //138:
                    case MsgType.ElevationMask: //140:
                    case MsgType.PowerMask: //141:
                    case MsgType.StaticNavigation: //143:
                    case MsgType.TricklePowerParameters: //151:
                        m_eQueryMsgType = value;
                        break;
                    default:
                        throw new Exception("invalid argument");
                }
            }
        }

        public override int Size
        {
            get { return 2; }
        }

        public override void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            arrMsg[nIndex] = ID;
            // With the parameterless constructor and no later assignment, this writes the field's
            // default value, which never passed the setter's check.
            arrMsg[nIndex + 1] = (byte)m_eQueryMsgType;
        }
    }
}
