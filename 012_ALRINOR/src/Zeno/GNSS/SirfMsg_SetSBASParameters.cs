using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 170, called 'Set SBAS Parameters'.
    /// </summary>
    internal class SirfMsg_SetSBASParameters : SirfMessage
    {
        /// <summary>
        /// SBAS mode.
        /// </summary>
        public enum Mode : int
        {
            Testing = 0,
            Integrity = 1
        }

        /// <summary>
        /// Flags to control SBAS measurements.
        /// </summary>
        public enum Flag : int
        {
            /// <summary>
            /// Default value.
            /// </summary>
            None = 0,
            UserTimeOut = 0x01,
            /// <summary>
            /// Restrict to SV PRN provided, otherwise ignored
            /// </summary>
            UseSpecifiedPRN = 0x08
        }

        private byte m_byPRN;
        private Mode m_eMode;
        private Flag m_eFlag;
        private byte m_byRegion;
        private byte m_byRegionPRN;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_SetSBASParameters()
            : base((int)SirfMessage.MsgType.SBASParameters)
        {
        }

        /// <summary>
        /// Constructor with the SBAS settings.
        /// </summary>
        public SirfMsg_SetSBASParameters(byte byPRN, Mode eMode, Flag eFlag)
            : base((int)SirfMessage.MsgType.SBASParameters)
        {
            SetParameters(byPRN, eMode, eFlag);
        }

        /// <summary>
        /// SV PRN number [122..138] or 0 for auto search.
        /// </summary>
        public byte PRN
        {
            get { return m_byPRN; }
            set
            {
                // 0 selects automatic search; any other value must lie in 122 to 138 or the setter
                // throws and nothing is changed.
                switch (value)
                {
                    case 0:
                        break;
                    default:
                        if (value < 122 || value > 138)
                            throw new Exception("Invalid PRN");
                        break;
                }
                // Setting the PRN keeps the UseSpecifiedPRN bit consistent with it: a nonzero PRN
                // sets the bit and 0 clears it.
                if (value != 0)  m_eFlag |= SirfMsg_SetSBASParameters.Flag.UseSpecifiedPRN;
                else m_eFlag &= ~SirfMsg_SetSBASParameters.Flag.UseSpecifiedPRN;
                m_byPRN = value;
            }
        }

        /// <summary>
        /// SBAS Mode.
        /// </summary>
        public Mode SBASMode { get { return m_eMode; } set { m_eMode = value; } }

        /// <summary>
        /// Control flag used to carry out two different functions.
        /// Description states as possible values 1 and 8
        /// </summary>
        public Flag SBASFlag { get { return m_eFlag; } set { m_eFlag = value; } }

        /// <summary>
        /// Sets the parameters regarding the SBAS settings.
        /// </summary>
        /// <param name="byPRN">SV PRN number [122..138] or 0 for auto search.</param>
        /// <param name="eMode">SBAS Mode.</param>
        /// <param name="eFlag">
        /// Control flag used to carry out two different functions.
        /// Description states as possible values 1 and 8
        /// </param>
        public void SetParameters(byte byPRN, Mode eMode, Flag eFlag)
        {
            // Unlike the PRN setter, this method does not check the range or adjust the flag; the
            // flag byte is only corrected when the message is written.
            m_byPRN = byPRN;
            m_eMode = eMode;
            m_eFlag = eFlag;
        }

        public override int Size
        {
            get { return 6; }
        }

        public override void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            arrMsg[nIndex] = ID;
            arrMsg[nIndex + 1] = m_byPRN;
            arrMsg[nIndex + 2] = (byte)m_eMode;
            // The UseSpecifiedPRN bit is derived from the PRN at write time, whatever the stored
            // flag says. For example, with PRN 0 and flag 0x09 the byte written is 0x01.
            arrMsg[nIndex + 3] = (m_byPRN == 0) ? (byte)((int)m_eFlag & ~((int)Flag.UseSpecifiedPRN)) : (byte)((int)m_eFlag | ((int)Flag.UseSpecifiedPRN));
            // The region bytes are never set in the shown code, so they are written as 0.
            arrMsg[nIndex + 4] = m_byRegion;
            arrMsg[nIndex + 5] = m_byRegionPRN;
        }
    }
}
