using System;
using System.Collections.Generic;
using System.Text;

namespace ALRINOR.Zeno.GNSS
{
    #region Message class
    /// <summary>
    /// Base class to represent SiRF messages
    /// </summary>
    class SirfMessage
    {
        #region Constants
        /// <summary>
        /// Frame layout: A0 A2, 2-byte big-endian length, payload, 2-byte big-endian checksum, B0
        /// B3. The 8 bytes of overhead are MSG_MIN_LEN.
        /// </summary>
        static byte[] s_arrStartSirfMessage = new byte[] {(byte)0xA0, (byte)0xA2 };
        static byte[] s_arrEndSirfMessage = new byte[] {(byte)0xB0, (byte)0xB3 };
        public const int MSG_MIN_LEN = 8;
        /// <summary>
        /// The message ID is the first payload byte.
        /// </summary>
        public const int MSG_ID_INDEX = 4;
        #endregion

        #region Constructors
        public SirfMessage(byte byID)
        {
            m_byID = byID;
        }
        #endregion 

        /// <summary>
        /// Enumeration of message types
        /// </summary>
        public enum MsgType
        {
            Unknown = 0,

            #region Output messages
            MeasuredTrackerData = 4,
            SoftwareVersion = 6,
            NavigationParameters = 19,
            NavigationObservationData = 28,
            GeodeticNavigationData = 41,
            QueryCommandParameters = 43,
            #endregion 

            #region 128-255: Input messages
            InitializeDataSource = 128,
            DGPSSource = 133,
            PollSoftwareVersion = 132,
            SetSerialPort = 134,
            SetProtocol = 135,
            ModeControl = 136,
            DOPMaskControl = 137,
            DGPSControl = 138,
            ElevationMask = 139,
            PowerMask = 140,
            StaticNavigation = 143,
            TricklePowerParameters = 151,
            QueryNavigationParameters = 152,
            SetMessageRate = 166,
            QueryCommand = 168,
            SetSBASParameters = 170,
            #endregion 

            NavigationParameter = NavigationParameters,
            CommandParameter = QueryCommandParameters,
            NavigationParameterRequest = QueryNavigationParameters,
            MessageRate = SetMessageRate,
            CommandParameterRequest = QueryCommand,
            SBASParameters = SetSBASParameters,
        }
        /// <summary>
        /// The nessage ID
        /// </summary>
        public virtual byte ID
        {
            get { return m_byID;}
        }
        /// <summary>
        /// The size of the message body
        /// </summary>
        public virtual int Size
        {
            get { throw new Exception("Please implement this method in the derived class."); }
        }
        /// <summary>
        /// Load the message from a given buffer of at least Size length.
        /// </summary>
        /// <param name="arrMsg">Bytes to read the message from</param>
        /// <param name="nIndex">Index of the first byte of the message</param>
        public void Load(byte[] arrMsg, int nIndex)
        {
            if (!IsValid(arrMsg, nIndex))
                throw new Exception("invalid message");
            // ReadMessageData receives the index of the ID byte, not of the frame start.
            ReadMessageData(arrMsg, nIndex + MSG_ID_INDEX);
        }
        /// <summary>
        /// Save the message to the given buffer.
        /// </summary>
        /// <param name="arrMsg">Bytes to save the message to</param>
        /// <param name="nIndex">Index of the first byte of the message</param>
        public void Save(byte[] arrMsg, int nIndex)
        {
            int nSirfIdx = nIndex;

            s_arrStartSirfMessage.CopyTo(arrMsg, nSirfIdx);
            nSirfIdx += 2;

            // The bytes of the host's short are swapped to give big-endian on a little-endian
            // host. Example: Size 21 is stored as 00 15.
            short sLen = (short)Size;
            unsafe
            {
                byte* pby = (byte*)&sLen;
                arrMsg[nSirfIdx] = *(pby + 1);
                arrMsg[nSirfIdx + 1] = *pby;
            }
            nSirfIdx += 2;

            WriteMessageData(arrMsg, nSirfIdx);

            // The checksum covers the payload only.
            short sChecksum = ComputeChecksum(arrMsg, nSirfIdx, sLen);
            nSirfIdx += sLen;
            unsafe
            {
                byte* pby = (byte*)&sChecksum;
                arrMsg[nSirfIdx] = *(pby + 1);
                arrMsg[nSirfIdx + 1] = *pby;
            }
            nSirfIdx += 2;

            s_arrEndSirfMessage.CopyTo(arrMsg, nSirfIdx);
        }

        /// <summary>
        /// Read the message data from a given buffer of at least Size length.
        /// </summary>
        /// <param name="arrMsg">Bytes to read the message from</param>
        /// <param name="nIndex">Index of the first byte of the message data</param>
        public virtual void ReadMessageData(byte[] arrMsg, int nIndex)
        {
            throw new Exception("Please implement this method in the derived class.");
        }
        /// <summary>
        /// Fill out the message data to a given buffer of at least Size length.
        /// </summary>
        /// <param name="arrMsg">Buffer for the output</param>
        /// <param name="nIndex">Start index of the message data</param>
        public virtual void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            throw new Exception("Please implement this method in the derived class.");
        }

        #region Helpers
        /// <summary>
        /// A 15-bit sum: each addition is masked with 0x7FFF. Example: bytes 0x80 and 0x06 give
        /// 0x0086.
        /// </summary>
        public static short ComputeChecksum(byte[] arrData, int iNdx, int iLen)
        {
            short sReturn = 0;

            for (int nIndex = 0; nIndex < iLen; nIndex++)
            {
                sReturn += arrData[iNdx + nIndex];
                sReturn &= 0x7FFF;
            }

            return sReturn;
        }

        /// <summary>
        /// With bReverse the bytes are copied in reverse order, which turns big-endian fields into
        /// host order.
        /// </summary>
        public static void CopyBytes(byte[] arrSource, int nSourceIndex, byte[] arrDestination, int nDestinationIndex, int nSize, bool bReverse)
        {
            if (!bReverse)
                Array.Copy(arrSource, nSourceIndex, arrDestination, nDestinationIndex, nSize);
            else
                for (int nOffset = nSize; nOffset > 0; nOffset--)
                    arrDestination[nDestinationIndex + nSize - nOffset] = arrSource[nSourceIndex + nOffset - 1];
        }
        #endregion

        /// <summary>
        /// A static buffer shared by all instances and threads.
        /// </summary>
        protected static byte[] s_arrBuffer = new byte[256];

        protected unsafe bool IsValid(byte[] arrMsg, int nIndex)
        {
            bool bRes = false;
            // Any index past the array end is caught and reported as invalid.
            try
            {
                //Test start of message
                if (arrMsg[nIndex] != s_arrStartSirfMessage[0] || arrMsg[nIndex + 1] != s_arrStartSirfMessage[1])
                    return false;
                //Test ID of message
                if (arrMsg[nIndex + MSG_ID_INDEX] != ID)
                    return false;
                //Compute and retrieve length
                short sLen = 0;
                CopyBytes(arrMsg, nIndex + 2, s_arrBuffer, 0, 2, true);
                fixed (byte* pby = &s_arrBuffer[0])
                    sLen = *((short*)pby);

                // The end marker sits after header (4), payload and checksum (2). A payload of
                // length 1 puts it at nIndex + 7.
                int nEndIndex = nIndex + sLen + MSG_MIN_LEN - 2;
                //Test end of message
                if (arrMsg[nEndIndex] != s_arrEndSirfMessage[0] || arrMsg[nEndIndex + 1] != s_arrEndSirfMessage[1])
                    return false;
                //Test checksum
                short sCheck = ComputeChecksum(arrMsg, nIndex + MSG_ID_INDEX, sLen);
                byte* pchecksum = (byte*)&sCheck;
                int lastindex = nEndIndex - 2;
                if (arrMsg[lastindex] == *(pchecksum + 1) && arrMsg[lastindex + 1] == *pchecksum)
                    bRes = true;
            }
            catch
            {
            }
            return bRes;
        }

        private byte m_byID;
    }
    #endregion 

    #region Software Version
    class SirfMsg_SoftwareVersion : SirfMessage
    {
        public SirfMsg_SoftwareVersion()
            : base((byte)MsgType.SoftwareVersion)
        {
        }
        public string Version
        {
            get { return m_strVersion; }
        }
        public override void ReadMessageData(byte[] arrMsg, int nIndex)
        {
            try
            {
                m_strVersion = "";

                int nStringLen = nIndex + 1; // go beyond the message ID 
                // Skips the ID and scans up to 80 bytes for a zero terminator.
                for (; nStringLen < (nIndex + 80 + 1) && arrMsg[nStringLen] != 0; ++nStringLen) ;
                int nVersionLen = nStringLen - (nIndex + 1);

                if (nVersionLen > 0)
                {
                    byte[] byteStr = new byte[nVersionLen];
                    Array.Copy(arrMsg, nIndex + 1, byteStr, 0, nVersionLen);
                    // The first two bytes of the text are skipped. Fewer than two throws, which is
                    // rethrown as "Invalid message".
                    m_strVersion = Encoding.ASCII.GetString(byteStr, 2, nVersionLen - 2);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Invalid message: " + ex.Message);
            }
        }
        private string m_strVersion;
    }
    #endregion
}
