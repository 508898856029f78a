using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 41 (MID), called 'Gedetic Navigation Data' (SirfII).
    /// </summary>
    internal class SirfMsg_GeodeticNavigationData : SirfMessage
    {
        private Int16 m_nValidFlag;
        private Int16 m_nTypeFlag;
        private DateTime m_dtUTC;
        private double m_dLatitude;
        private double m_dLongitude;
        private double m_dEllipsoidalHeight;
        private double m_dOrthometricHeight;
        private double m_dStdDevPos;
        private double m_dStdDevHeight;
        private byte m_byNumSatellites;
        private double m_dHDOP;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_GeodeticNavigationData()
            : base((int)SirfMessage.MsgType.GeodeticNavigationData)
        {
        }

        /// <summary>
        /// Validity flags about the position solution (status). Bitwise values:
        /// 0-> Solution valid
        /// 1(1) --> Insufficient Satellites to compute a fix
        /// 3(2)-- >Navigation algorithm diverged
        /// 4(4) --> Too much altitude error, Delta latitudes and Longitudes not updated – No divide calc
        /// 5(8) --> Altitude has been assumed. 3D solution needs 4 SVs in view
        /// 9(256) --> Waiting for fix – early data is invalid.
        /// </summary>
        public Int16 ValidityFlag { get { return m_nValidFlag; } set { m_nValidFlag = value; } }

        /// <summary>
        /// Number of satellites used in the position solution.
        /// </summary>
        public byte NumUsedSatellites { get { return m_byNumSatellites; } set { m_byNumSatellites = value; } }

        /// <summary>
        /// (SirfII only) Horizontal dilution of precision as calculated by the receiver.
        /// </summary>
        public double HDOP { get { return m_dHDOP; } set { m_dHDOP = value; } }

        /// <summary>
        /// UTC time.
        /// </summary>
        public DateTime Time { get { return m_dtUTC; } set { m_dtUTC = value; } }

        /// <summary>
        /// Checks whether DGPS corrections were applied to the solution.
        /// </summary>
        public bool IsDGPSCorrectionsApplied()
        {
            // Bit 7 (0x80) of the type flag marks DGPS corrections as applied.
            return ((m_nTypeFlag & (1 << 7)) == (1 << 7));
        }

        /// <summary>
        /// Checks whether the solution is a valid one, i.e. whether the validity flag is 0 or 1.
        /// </summary>
        public bool IsSolutionValid()
        {
            // Only the values 0 and 1 count as valid; any other combination of bits means the
            // solution is not valid.
            return m_nValidFlag == 0x00 || m_nValidFlag == 0x01;
        }

        /// <summary>
        /// The latitude in WGS-84 datum.
        /// </summary>
        public double Latitude { get { return m_dLatitude; } set { m_dLatitude = value; } }

        /// <summary>
        /// The longitude in WGS-84 datum.
        /// </summary>
        public double Longitude { get { return m_dLongitude; } set { m_dLongitude = value; } }

        /// <summary>
        /// Ellipsoidal height in WGS-84 datum in m.
        /// </summary>
        public double EllipsoidalHeight { get { return m_dEllipsoidalHeight; } set { m_dEllipsoidalHeight = value; } }

        /// <summary>
        /// Mean sea level height in WGS-84 datum in m.
        /// </summary>
        public double OthometricHeight { get { return m_dOrthometricHeight; } set { m_dOrthometricHeight = value; } }

        /// <summary>
        /// Difference between ellipsoidal and orthometric height in m.
        /// </summary>
        public double GeoidUndulation { get { return (m_dEllipsoidalHeight - m_dOrthometricHeight); } }

        /// <summary>
        /// (SirfII only) Standard deviation of horizontal position in meters.
        /// </summary>
        public double StdDevPos { get { return m_dStdDevPos; } set { m_dStdDevPos = value; } }

        /// <summary>
        /// (SirfII only) Standard deviation of vertical position in meters.
        /// </summary>
        public double StdDevHeight { get { return m_dStdDevHeight; } set { m_dStdDevHeight = value; } }

        /// <summary>
        /// The message size.
        /// </summary>
        public override int Size
        {
            get { return 91; }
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
                // Each field is copied into the shared buffer with the reverse flag and then read
                // through a pointer; every multi-byte value here is handled the same way.
                CopyBytes(arrMsg, nIndex + 1, s_arrBuffer, 0, 2, true);
                unsafe
                {
                    fixed (byte* ptr = &s_arrBuffer[0]) m_nValidFlag = *(Int16*)ptr;
                }
                CopyBytes(arrMsg, nIndex + 3, s_arrBuffer, 0, 2, true);
                unsafe
                {
                    fixed (byte* ptr = &s_arrBuffer[0]) m_nTypeFlag = *(Int16*)ptr;
                }

                UInt16 ushYear;
                CopyBytes(arrMsg, nIndex + 11, s_arrBuffer, 0, 2, true);
                unsafe
                {
                    fixed (byte* ptr = &s_arrBuffer[0]) ushYear = *(UInt16*)ptr;
                }
                UInt16 ushMSec;
                CopyBytes(arrMsg, nIndex + 17, s_arrBuffer, 0, 2, true);
                unsafe
                {
                    // The raw field is in milliseconds, so integer seconds are dropped: 45123
                    // becomes 45, which fills the seconds slot of the DateTime below.
                    fixed (byte* ptr = &s_arrBuffer[0]) ushMSec = (UInt16)((*(UInt16*)ptr)/1000.0);
                }
                //time
                try
                {
                    // Year is a 2-byte field; month, day, hour and minute are single bytes at 13
                    // to 16.
                    m_dtUTC = new DateTime((int)ushYear, arrMsg[nIndex + 13], arrMsg[nIndex + 14], arrMsg[nIndex + 15], arrMsg[nIndex + 16], ushMSec, DateTimeKind.Utc);
                }
                catch
                {
                    // If the fields do not form a valid date, as in the early frames before a fix,
                    // the current system UTC time is used so Time always holds a value.
                    m_dtUTC = DateTime.Now.ToUniversalTime();
                }

                //latitude & longitude
                CopyBytes(arrMsg, nIndex + 23, s_arrBuffer, 0, 4, true);
                unsafe
                {
                    // Degrees are stored scaled by 1e7, so a raw value of 475000000 becomes 47.5
                    // degrees.
                    fixed (byte* ptr = &s_arrBuffer[0]) m_dLatitude = (*(Int32*)ptr) / 1e7;
                }
                CopyBytes(arrMsg, nIndex + 27, s_arrBuffer, 0, 4, true);
                unsafe
                {
                    fixed (byte* ptr = &s_arrBuffer[0]) m_dLongitude = (*(Int32*)ptr) / 1e7;
                }

                // ellipsoidal height
                CopyBytes(arrMsg, nIndex + 31, s_arrBuffer, 0, 4, true);
                unsafe
                {
                    // Heights are in centimetres, so a raw 12345 gives 123.45 m.
                    fixed (byte* ptr = &s_arrBuffer[0]) m_dEllipsoidalHeight = (*(Int32*)ptr) / 100.0;
                }
                // othrometric height
                CopyBytes(arrMsg, nIndex + 35, s_arrBuffer, 0, 4, true);
                unsafe
                {
                    fixed (byte* ptr = &s_arrBuffer[0]) m_dOrthometricHeight = (*(Int32*)ptr) / 100.0;
                }

                //Sigma center
                CopyBytes(arrMsg, nIndex + 50, s_arrBuffer, 0, 4, true);
                unsafe
                {
                    // The standard deviations are unsigned centimetre values, so a raw 250 gives
                    // 2.5 m.
                    fixed (byte* ptr = &s_arrBuffer[0]) m_dStdDevPos = (*(UInt32*)ptr) / 100.0;
                }
                //Sigma height
                CopyBytes(arrMsg, nIndex + 54, s_arrBuffer, 0, 4, true);
                unsafe
                {
                    fixed (byte* ptr = &s_arrBuffer[0]) m_dStdDevHeight = (*(UInt32*)ptr) / 100.0;
                }
                m_byNumSatellites = arrMsg[nIndex + 88];
                // HDOP is taken from a single raw byte transmitted as HDOP multiplied by five.
                m_dHDOP = arrMsg[nIndex + 89] / 5.0;

                // With fewer than 4 satellites, bit 1 of the validity flag is set and the low 3
                // bits of the type flag are cleared. After this the validity check no longer
                // passes when the flag was 0.
                if (m_byNumSatellites < 4)  // too few satellites for a fix
                {
                    m_nValidFlag |= 1 << 1;
                    m_nTypeFlag &= ~(0x07);
                }
                //no vertikal Acc values in message!
            }
            catch (Exception e)
            {
                throw new Exception("Invalid message: " + e.Message);
            }
        }
    }
}
