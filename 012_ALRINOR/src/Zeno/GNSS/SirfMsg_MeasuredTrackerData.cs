using System;
using System.Collections.Generic;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 4 (MID), called 'Measured Tracker Data'.
    /// </summary>
    internal class SirfMsg_MeasuredTrackerData : SirfMessage
    {
        /// <summary>
        /// Contains information about the tracked satellites.
        /// </summary>
        public class SatInfo
        {
            /// <summary>
            /// Constructor.
            /// </summary>
            /// <param name="byId">SV PRN number</param>
            /// <param name="nAzi">Azimuth to SV, 0..359 degrees</param>
            /// <param name="nElev">Elevation to SV, -90..90 degrees</param>
            /// <param name="nFlag">Receiver channel state</param>
            public SatInfo(byte byId, int nAzi, int nElev, Int16 nFlag)
            {
                bySatID = byId;
                nAzimuth = nAzi;
                nElevation = nElev;
                nState = nFlag;
            }

            /// <summary>
            /// SV PRN number.
            /// </summary>
            public byte bySatID;

            /// <summary>
            /// Azimuth in degrees, values from 0 to 359.
            /// </summary>
            public int nAzimuth;

            /// <summary>
            /// Elevation in degrees, values from -90 to 90.
            /// </summary>
            public int nElevation;

            /// <summary>
            /// Receiver channel state, contains several state flags (e.g. tracking, acquisition, unhealthy, ...)
            /// </summary>
            public Int16 nState;

            /// <summary>
            /// An array with C/No values. Tracking time in seconds and C/No in dbHz.
            /// Pattern: time1=cno1, time2=cno2, time3=cno3, ...
            /// Interval: 1 sec between the times
            /// </summary>
            public byte[] arrCNOValues = new byte[10];

            /// <summary>
            /// Calculates a mean C/No from the information given with "arrCNOValues".
            /// </summary>
            /// <remarks>Value zeros and 255 are handled as invalid C/No values</remarks>
            public byte CNO
            {
                get
                {
                    byte byRet = 0;
                    int nActualValueCount = 0;
                    int nSigmaCNO = 0;

                    foreach (byte byCNO in arrCNOValues)
                    {
                        // Zero and 255 are skipped, so they never pull the mean down; if all ten
                        // values are skipped the result stays 0.
                        if (byCNO == 0 || byCNO == 255) continue;
                        nActualValueCount++;
                        nSigmaCNO += byCNO;
                    }

                    if (nActualValueCount > 0)
                    {
                        // Integer division truncates toward zero, so values 40, 41 and 0 give
                        // (40+41)/2 = 40.
                        byRet = (byte)(nSigmaCNO / nActualValueCount);
                    }

                    return byRet;
                }
            }
        }

        private List<SatInfo> m_lstSatInfo;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_MeasuredTrackerData()
            : base((int)SirfMessage.MsgType.MeasuredTrackerData)
        {
        }

        /// <summary>
        /// All satellite system information.
        /// </summary>
        public List<SatInfo> SatelliteInfo { get { return m_lstSatInfo; } }

        /// <summary>
        /// The message size in bytes.
        /// </summary>
        public override int Size
        {
            get { return 188; }
        }

        /// <summary>
        /// Reads the pure data content of the message from a byte array.
        /// </summary>
        /// <param name="arrMsg">The byte array containing the raw message string</param>
        /// <param name="nIndex">The index of the first byte of the message data</param>
        public override void ReadMessageData(byte[] arrMsg, int nIndex)
        {
            try
            {
                // Byte 7 of the data holds the channel count, and each channel record is 15 bytes
                // long starting at byte 8.
                byte uchNumSatellites = arrMsg[nIndex + 7];
                // make some heuristic test
                if (uchNumSatellites < 0 || uchNumSatellites > 12)
                {
                    // More than 12 channels would read past the 188-byte message, so such a frame
                    // is rejected before any record is read. A byte is never below zero, so only
                    // the upper bound can fail.
                    throw new Exception("Invalid number of channels!");
                }

                m_lstSatInfo = new List<SatInfo>();
                for (int i = 0; i < uchNumSatellites; i++)
                {
                    // Record i starts at byte 8 + 15*i: ID, azimuth (degrees * 2/3), elevation
                    // (degrees * 2), a 2-byte state, then 10 C/No bytes. For channel 2 that is byte 38.
                    int nOffset = nIndex + 8 + i * 15;
                    SatInfo satInfo = new SatInfo(arrMsg[nOffset], arrMsg[nOffset + 1] * 3 / 2, arrMsg[nOffset + 2] / 2, 0);
                    // The state bytes are copied into the shared buffer with the reverse flag set,
                    // then read as a native short; the read depends on that copy step.
                    CopyBytes(arrMsg, nOffset + 3, s_arrBuffer, 0, 2, true);
                    unsafe
                    {
                        fixed (byte* ptr = &s_arrBuffer[0])
                            satInfo.nState = *(short*)ptr;
                    }

                    for (int j = 0; j < 10; j++) // reading C/N0 values
                    {
                        satInfo.arrCNOValues[j] = arrMsg[nOffset + 5 + j];
                    }

                    m_lstSatInfo.Add(satInfo);
                }
            }
            catch (Exception e)
            {
                // Index and format errors are rewrapped with a common prefix, so callers only see
                // this message text and not the original exception type.
                throw new Exception("Invalid message: " + e.Message);
            }
        }
    }
}
