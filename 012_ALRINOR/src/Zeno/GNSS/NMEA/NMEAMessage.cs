#region Using Directives

using System;
using System.Globalization;
using System.Text;

#endregion

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// The abstract base class for all NMEA message.
    /// </summary>
    /// <remarks>
    /// This base class for all NMEA messages provides basic functionality that can be used within all NMEA
    /// message classes. Thus, e.g. the CRC calculation and checks and some additional functions are made
    /// available to the derived message classes.
    /// <para>
    /// The NMEAMessage class does mainly provide further interfaces of the public interface INMEAMessage.
    /// As this class exists for all derived classes, all of them offer the same public interface to the user.
    /// </para>
    /// </remarks>
    internal class NMEAMessage : INMEAMessage
    {
        #region Class-/Constructor

        /// <summary>
        /// Named constructor, use derived classes to create NMEA message object.
        /// </summary>
        protected NMEAMessage()
        {
            // The static format is created by the first instance and then shared, so every message
            // parses numbers with '.' as the decimal separator whatever the current culture.
            if (m_nfi == null)
            {
                m_nfi = new NumberFormatInfo();
                m_nfi.NumberDecimalSeparator = ".";
            }
        }


        #endregion

        #region Static

        /// <summary>
        /// The number format used for reading/writing real values.
        /// </summary>
        protected static NumberFormatInfo m_nfi = null;

        /// <summary>
        /// The talker identifiers accepted at the start of a message.
        /// </summary>
        private static string[] m_arrTalkerIds = new string[] { "$GP", "$GL", "$GN" };

        /// <summary>
        /// Factory, gets any NMEA message object, if message string could be converted.
        /// </summary>
        /// <remarks>
        /// The talker identifier and the type of the message are checked. If and only if the type is known, a new
        /// message object is created. Otherwise, no message object is returned.
        /// </remarks>
        /// <param name="strMsg">The message string, which will be checked and converted to a message
        ///  object</param>
        /// <returns>A message object if the message string could be converted.
        /// <para>Otherwise this function returns null.</para></returns>
        public static INMEAMessage CreateObject(string strMsg)
        {
            // compare defined message identifiers
            NMEAMessage msgRet = null;
            // Any exception thrown while identifying or constructing the message, including one
            // from a short string, makes this method return null instead of throwing.
            try
            {
                // check with possible talker identifiers
                bool bIdentified = false;
                for (int a = 0; a < m_arrTalkerIds.Length && !bIdentified; ++a)
                    bIdentified = strMsg.StartsWith(m_arrTalkerIds[a]);

                // create targeted message object if message string is valid
                if (bIdentified)
                {
                    // The three characters after the 3-character talker prefix form the message
                    // type, for example "GGA" in "$GPGGA".
                    string sMsgId = strMsg.Substring(3, 3);
                    if (sMsgId == GGAMessage.MessageIdentifier)
                        msgRet = new GGAMessage(strMsg);
                    else if (sMsgId == GLLMessage.MessageIdentifier)
                        msgRet = new GLLMessage(strMsg);
                    else if (sMsgId == GSAMessage.MessageIdentifier)
                        msgRet = new GSAMessage(strMsg);
                    else if (sMsgId == GSVMessage.MessageIdentifier)
                        msgRet = new GSVMessage(strMsg);
                    else if (sMsgId == RMCMessage.MessageIdentifier)
                        msgRet = new RMCMessage(strMsg);
                    else if (sMsgId == VTGMessage.MessageIdentifier)
                        msgRet = new VTGMessage(strMsg);
                    else if (sMsgId == GSTMessage.MessageIdentifier)
                        msgRet = new GSTMessage(strMsg);
                }
            }
            catch (Exception) { } // just do not return a message, if it isn't defined or valid
            return msgRet;
        }

        /// <summary>
        /// Extracts a NMEA position value from raw string and return its conversion to degrees in double format.
        /// </summary>
        /// <param name="strVal">The value to be converted</param>
        /// <param name="strDir">The direction, "N" or "E" give positive values</param>
        /// <returns>The value of the position</returns>
        public static double ExtractPosition(string strVal, string strDir)
        {
            // An empty field gives NaN, which is passed through without a direction sign. Text
            // that cannot be parsed throws a FormatException.
            double dValue = (strVal == "" ? double.NaN : double.Parse(strVal, m_nfi));
            if (!double.IsNaN(dValue))
            {
                // conversion from ddmm.mmmmm => ddd.ddddd
                double dDegreesMinutes = 0.01 * dValue;
                // The ddmm.mmmm value is split into degrees and minutes: 4807.038 gives 48 +
                // 0.07038 / 0.6 = 48.1173 degrees.
                dValue = (double)((int)dDegreesMinutes) + (dDegreesMinutes - (int)dDegreesMinutes) / 0.6;
                // Any direction other than "N" or "E", including an empty one, makes the value
                // negative.
                dValue *= ((strDir == "N" || strDir == "E") ? 1.0 : -1.0);
            }            
            return dValue;
        }

        /// <summary>
        /// Compiles a position value in required NMEA format.
        /// </summary>
        /// <param name="dPos">The position in degrees</param>
        /// <param name="strFormat">The format string</param>
        /// <returns>The formatted absolute position, or an empty string if the position is not a number</returns>
        public static string CompilePosition(double dPos, string strFormat)
        {
            string sRet = "";
            if (!double.IsNaN(dPos))
            {
                // This reverses the conversion above: 48.1173 gives 4800 + 100 * 0.1173 * 0.6 =
                // 4807.038. The sign is dropped afterwards by Math.Abs, so the direction must be
                // written separately.
                double dValue = 100.0 * ((int)dPos) + 100.0 * ((dPos - (int)dPos) * 0.6);

                // A new NumberFormatInfo uses invariant settings, so '.' is the decimal separator
                // here as well.
                NumberFormatInfo nfi = new NumberFormatInfo();
                sRet = string.Format(nfi, strFormat, Math.Abs(dValue));
            }
            return sRet;
        }

        /// <summary>
        /// Check the message type, whether the identifier is a known valid type.
        /// </summary>
        /// <param name="strMsgIdentifier">The message identifier like RMC</param>
        /// <returns>
        /// True, if message type matches the message identifier RMC, for the message type NMEAMessageType.RMC
        /// </returns>
        public static bool CheckMessageIdentifier(string strMsg, string strMsgIdentifier)
        {
            // check with possible talker identifiers
            bool bIdentified = false;
            // The talker prefix must be one of "$GP", "$GL" or "$GN"; any other prefix fails the
            // check.
            for (int a = 0; a < m_arrTalkerIds.Length && !bIdentified; ++a)
                bIdentified = strMsg.StartsWith(m_arrTalkerIds[a]);
            if (bIdentified)
                bIdentified = (strMsgIdentifier == strMsg.Substring(3, 3));
            return bIdentified;
        }

        /// <summary>
        /// Checks a checksum.
        /// </summary>
        /// <param name="strMsg"></param>
        /// <param name="strCRC"></param>
        /// <remarks>Transmission alignment error detection is accomplished by simple parity crosscheck between
        /// transmit and receive. The error correction mechanism is the re-transmission of the incorrectly
        /// received data block due to the mismatch check. The seven bit ASCII (00 to 7F) exclusive OR of all
        /// characters between, but not including, the "$" or "!" and "*" delimiters. The hexadecimal result
        /// shall be output as two hexadecimal characters (upper case letters are used) where the first character
        /// is the most significant.</remarks>
        /// <returns>True, if the calculated checksum matches the given one.</returns>
        public static bool CheckChecksum(string strMsg, string strCRC)
        {
            int nCRC = 0;
            // The XOR stops at the first '*' and skips every '$' and '!', wherever they appear in
            // the string.
            for (int nCh = 0; nCh < strMsg.Length && strMsg[nCh] != '*'; ++nCh)
            {
                if (strMsg[nCh] != '$' && strMsg[nCh] != '!')
                    nCRC ^= strMsg[nCh];
            }
            // Only the first two characters of strCRC are compared, ignoring case, so "a5" matches
            // a computed "A5".
            return (string.Compare(strCRC, 0, string.Format("{0:X2}", nCRC), 0, 2, true) == 0);
        }

        /// <summary>
        /// Calculates the checksum of a message string and appends it to the message string.
        /// </summary>
        /// <param name="strMsg"></param>
        public static void AddChecksum(ref string strMsg)
        {
            byte byRes = 0x00;

            // The whole string is XORed, so it must not already contain a checksum; a '*'
            // character is skipped and does not stop the loop.
            byte[] arrMsg = Encoding.ASCII.GetBytes(strMsg);
            foreach (byte bCnt in arrMsg)
            {
                if (bCnt != '$' && bCnt != '!' && bCnt != '*')
                    byRes ^= bCnt;
            }
            // append checksum with asterisk
            strMsg += string.Format("*{0:X2}", byRes);
        }

        #endregion

        #region Protected members

        /// <summary>
        /// The internal memory of the NMEA message string.
        /// </summary>
        protected string m_strNMEAMessage;

        #endregion

        #region INMEAMessage members
        
        /// <summary>
        /// Check validity of raw message string.
        /// </summary>
        /// <param name="strMsg">Raw NMEA message.</param>
        public virtual bool IsValid(string strMsg)
        {
            throw new Exception("Please override this method in the derived class!");
        }

        /// <summary>
        /// Gets the message type. This property has to be overridden in any derived class.
        /// </summary>
        public virtual NMEAMessageType MessageType
        {
            get
            {
                throw new Exception("Please override this property in the derived class!");
            }
        }

        /// <summary>
        /// Gets or sets NMEA message string.
        /// </summary>
        /// <exception cref="Exception">Thrown if an attempt was made to set an invalid NMEA string.</exception>
        public virtual string Message
        {
            get { return m_strNMEAMessage; }
            set
            {
                // The derived class's IsValid is called before storing, so an invalid string
                // leaves the previously stored message unchanged.
                if (!IsValid(value))
                    throw new Exception("The provided NMEA string is not valid: \"" + value + "\"");
                m_strNMEAMessage = value;
            }
        }

        #endregion
    }
}
