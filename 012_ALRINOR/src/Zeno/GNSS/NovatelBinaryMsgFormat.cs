/*
 * Turns raw receiver binary messages into typed message objects, and some of those into database
 * records. Read checks the three sync bytes with CheckMessage and takes the 16-bit ID at offset 4
 * with GetMessageID. It then builds the matching message subclass and lets it parse itself.
 * ConvertTo sends five message types to private converters, which rescale, repack or copy fields.
 * Each converter fills one static record that lives for the whole process and returns that same
 * instance, so each call overwrites the previous result of its type.
 */
using System;
using ALRINOR.Zeno.GNSS.Utilities;

namespace ALRINOR.Zeno.GNSS
{
    class NovatelBinaryMsgFormat
    {
        #region Private constants
        /// <summary>
        /// Largest magnitude a signed 24-bit value can hold (2^23 - 1); SplitInBytes uses it to
        /// range-check the A1 coefficient.
        /// </summary>
        private const double MAX_VALUE_3_BYTES_SIGNED = 8388607;
        /// <summary>
        /// Largest magnitude a signed 32-bit value can hold (2^31 - 1); SplitInBytes uses it to
        /// range-check the A0 coefficient.
        /// </summary>
        private const double MAX_VALUE_4_BYTES_SIGNED = 2147483647;
        /// <summary>
        /// Physical value of one count for A1; SplitInBytes divides by it to get the integer to
        /// store.
        /// </summary>
        private const double LSB_IONO_COEFF_A1 = 8.881784197001252E-16; // 1 LSB
        private const double LSB_IONO_COEFF_A0 = 9.313225746154785E-10; // 1 LSB
        #endregion

        #region Private members

        /// <summary>
        /// A single detector shared by every observation conversion; it is handed each satellite
        /// entry by reference after that entry is built.
        /// </summary>
        private static CycleSlipDetector m_CycleSlipDetector =
            new CycleSlipDetector();

        /// <summary>
        /// Unpacked form of the 32-bit channel tracking status word; ConvertChannelTrackingStatus
        /// assigns every field, so one instance can be reused for each satellite without carrying
        /// stale values.
        /// </summary>
        private struct ChannelTrackingStatus
        {
            public byte byTrackingState;
            public byte bySVChannelNumber;
            public bool bPhaseLockFlag;
            public bool bParityKnownFlag;
            public bool bCodeLockedFlag;
            public byte byCorrelatorSpacing;
            public byte bySatelliteSystem;
            public bool bGroupingFlag;
            public byte bySignalType;
            public bool bForwardErrorCorrection;
            public bool bPrimaryL1Channel;
            public bool bChannelAssignement;
        }

        /// <summary>
        /// Static output records, one per convertible message type; converters overwrite their
        /// fields in place and return the same object each time, so a caller must use or copy a
        /// result before converting another message of that type.
        /// </summary>
        static AlrinorMdbIonosphereUTCRecord m_mdbIonoUtc =
            new AlrinorMdbIonosphereUTCRecord();

        static AlrinorMdbObservationRecord m_mdbObs =
            new AlrinorMdbObservationRecord();

        static AlrinorMdbGPSEphemerisRecord m_mdbGPSEphemeris =
            new AlrinorMdbGPSEphemerisRecord();

        static AlrinorMdbGlonassAlmanacRecord m_mdbGlonassAlmanac =
            new AlrinorMdbGlonassAlmanacRecord();

        static AlrinorMdbGlonassEphemerisRecord m_mdbGlonassEphemeris =
            new AlrinorMdbGlonassEphemerisRecord();

        /// <summary>
        /// Sync bytes that must open every message; CheckMessage compares them against the first
        /// bytes of the buffer.
        /// </summary>
        private static byte[] s_arrMessageSync = { 170, 68, 18 };

        // "lookup table" for measurement quality levels
        private static double[] s_arrUra = {4, 7.84, 16, 32.49, 56, 127.69, 256,
                                     1024, 4096, 16384, 65536, 262144, 1048576,
                                     4194304, 16777216, 67108864};

        /// <summary>
        /// Ascending pseudorange standard deviation thresholds; GetIndex maps a deviation to the
        /// position of the first threshold not below it.
        /// </summary>
        private static double[] s_arrStdDev = { 0.02, 0.03, 0.045, 0.066, 0.099, 
                                        0.148, 0.220, 0.329, 0.491, 0.732, 
                                        1.092, 1.692, 2.430, 3.625, 5.409 };

        /// <summary>
        /// Ascending carrier phase standard deviation thresholds (in cycles), used the same way
        /// through GetIndex.
        /// </summary>
        private static double[] s_arrCycle = { 0.00391, 0.00521, 0.00696,
                                        0.00929, 0.01239, 0.01654, 0.02208,
                                        0.02947, 0.03933, 0.05249, 0.07006,
                                        0.09350, 0.12480, 0.16656, 0.22230};

        /// <summary>
        /// Shared logger for parse and conversion failures.
        /// </summary>
        private static log4net.ILog log
            = log4net.LogManager.GetLogger
                ("ALRINOR.Zeno.GNSS.NovatelBinaryMsgFormat");

        #endregion

        #region Private methods

        /// <summary>
        /// Returns the index of the first table entry that is greater than or equal to dVal, or the
        /// table length if dVal exceeds all entries. The tables must be ascending for this to act
        /// as a bucket lookup. Example with s_arrStdDev and 0.05: 0.02, 0.03 and 0.045 are below
        /// it, 0.066 is not, so the result is 3. An exact match such as 0.045 stops on that entry
        /// and gives 2. A value above 5.409 gives 15, the table length.
        /// </summary>
        private static UInt16 GetIndex(ref double[] arrVal, double dVal)
        {
            UInt16 usIndex = 0;

            // The length test comes first so the loop stops before reading past the end. A NaN
            // input fails the comparison at once and yields 0.
            while ((usIndex < arrVal.Length) && (dVal > arrVal[usIndex]))
            {
                usIndex++;
            }

            return usIndex;
        }

        /// <summary>
        /// Splits the status word into its bit fields with masks and shifts. Bits 19 and 28 to 30
        /// are not read. Example: 0x00001C04 gives tracking state 4, channel number 0, and phase
        /// lock, parity known and code locked all set.
        /// </summary>
        private static void ConvertChannelTrackingStatus
            (UInt32 ulChannelTrackingStatus, ref ChannelTrackingStatus cts)
        {
            // Bits 0-4 hold the tracking state; bits 5-9 hold the channel number.
            cts.byTrackingState = (byte)(ulChannelTrackingStatus & 0x0000001F);
            cts.bySVChannelNumber =
                (byte)((ulChannelTrackingStatus & 0x000003E0) >> 5);
            cts.bPhaseLockFlag =
                ((ulChannelTrackingStatus & 0x00000400) >> 10) != 0 ? true : false;
            cts.bParityKnownFlag =
                ((ulChannelTrackingStatus & 0x00000800) >> 11) != 0 ? true : false;
            cts.bCodeLockedFlag =
                ((ulChannelTrackingStatus & 0x00001000) >> 12) != 0 ? true : false;
            // Bits 13-15 are the correlator spacing and bits 16-18 the satellite system.
            cts.byCorrelatorSpacing =
                (byte)((ulChannelTrackingStatus & 0x0000E000) >> 13);
            cts.bySatelliteSystem =
                (byte)((ulChannelTrackingStatus & 0x00070000) >> 16);
            cts.bGroupingFlag =
                ((ulChannelTrackingStatus & 0x00100000) >> 20) != 0 ? true : false;
            // Bits 21-25 hold the signal type, which the observation converter matches against
            // per-constellation values.
            cts.bySignalType =
                (byte)((ulChannelTrackingStatus & 0x03E00000) >> 21);
            cts.bForwardErrorCorrection =
                ((ulChannelTrackingStatus & 0x04000000) >> 26) != 0 ? true : false;
            cts.bPrimaryL1Channel =
                ((ulChannelTrackingStatus & 0x08000000) >> 27) != 0 ? true : false;
            // Bit 31; masking before the shift keeps only that bit, so the result is 0 or 1.
            cts.bChannelAssignement =
                ((ulChannelTrackingStatus & 0x80000000) >> 31) != 0 ? true : false;
        }

        /// <summary>
        /// Scales dValue to an integer count of dlsb units, rounds it, and writes it into
        /// arrBytes[0..3] least significant byte first, as two's complement. It returns false and
        /// leaves arrBytes untouched when the scaled value is outside ±dMaxValue. Example: dValue
        /// -3 with dlsb 1 scales to -3, which is 0xFFFFFFFD and is written as FD FF FF FF. arrBytes
        /// must have at least four elements.
        /// </summary>
        private static bool SplitInBytes(double dValue, double dlsb,
            double dMaxValue, byte[] arrBytes)
        {
            double dScaledValue = dValue / dlsb;

            // Both range checks run before the Int32 cast, so the cast only sees values within
            // ±dMaxValue.
            if (dScaledValue < -dMaxValue)
            {
                log.Error(string.Format("NovatelMessageFormat::SplitInBytes overflow: {0} < {1}",
                    dScaledValue, -dMaxValue));
                return false;
            }

            if (dScaledValue > dMaxValue)
            {
                log.Error(string.Format("NovatelMessageFormat::SplitInBytes overflow: {0} > {1}",
                    dScaledValue, dMaxValue));
                return false;
            }

            // Math.Round uses banker's rounding by default, so a value of exactly 2.5 counts
            // becomes 2.
            Int32 intValue = (Int32)(Math.Round(dScaledValue));

            // Each shift moves the next byte into the low eight bits. The right shift on a signed
            // Int32 keeps the sign, so negative values fill the upper bytes with FF.
            arrBytes[0] = (byte)(intValue & 0x000000FF);
            intValue >>= 8;
            arrBytes[1] = (byte)(intValue & 0x000000FF);
            intValue >>= 8;
            arrBytes[2] = (byte)(intValue & 0x000000FF);
            intValue >>= 8;
            arrBytes[3] = (byte)(intValue & 0x000000FF);

            return true;
        }

        /// <summary>
        /// Encodes A0 as four bytes and A1 as three bytes into the shared iono/UTC record. The
        /// scratch array is reused for both, and the fourth byte produced for A1 is not stored. The
        /// method returns true in every case.
        /// </summary>
        private static bool FillPolynomialCoefficient(double dA0, double dA1)
        {
            byte[] bytes = new byte[4];
            // A0 is checked against the signed 32-bit limit, so all four produced bytes are kept.
            SplitInBytes(dA0, LSB_IONO_COEFF_A0, MAX_VALUE_4_BYTES_SIGNED, bytes);

            m_mdbIonoUtc.byA0_lsb0 = bytes[0];
            m_mdbIonoUtc.byA0_lsb1 = bytes[1];
            m_mdbIonoUtc.byA0_lsb2 = bytes[2];
            m_mdbIonoUtc.byA0_msb = bytes[3];

            // A1 is checked against the signed 24-bit limit, so its value fits in the three stored
            // bytes.
            SplitInBytes(dA1, LSB_IONO_COEFF_A1, MAX_VALUE_3_BYTES_SIGNED, bytes);

            m_mdbIonoUtc.byA1_lsb0 = bytes[0];
            m_mdbIonoUtc.byA1_lsb1 = bytes[1];
            m_mdbIonoUtc.byA1_msb = bytes[2];

            // Forces the top bit of the three-byte A1 on for a negative coefficient, marking the
            // sign in the most significant stored byte.
            if (dA1 < 0)
            {
                m_mdbIonoUtc.byA1_msb |= 128;
            }

            return true;
        }

        /// <summary>
        /// Fills the shared iono/UTC record from a parsed message, turning coefficients and times
        /// into the small integer fields the record holds, then returns that shared record.
        /// </summary>
        private static void ConvertIonoUtcMessage(NovatelIonoUtcMessage Msg,
            out AlrinorMdbRecord Data)
        {
            m_mdbIonoUtc.RefTime = Msg.MsgHdr.MsgTime;
            m_mdbIonoUtc.eIonUtcSource = IonosphereSource.Valid;

            // The alpha coefficients are multiplied by powers of two and the beta coefficients
            // divided by them. This turns each into an integer count that is rounded and stored in
            // one signed byte.
            m_mdbIonoUtc.byAlpha0 = (sbyte)Math.Round(Msg.dAlpha0 * Math.Pow(2, 30));
            m_mdbIonoUtc.byAlpha1 = (sbyte)Math.Round(Msg.dAlpha1 * Math.Pow(2, 27));
            m_mdbIonoUtc.byAlpha2 = (sbyte)Math.Round(Msg.dAlpha2 * Math.Pow(2, 24));
            m_mdbIonoUtc.byAlpha3 = (sbyte)Math.Round(Msg.dAlpha3 * Math.Pow(2, 24));
            m_mdbIonoUtc.byBeta0 = (sbyte)Math.Round(Msg.dBeta0 / Math.Pow(2, 11));
            m_mdbIonoUtc.byBeta1 = (sbyte)Math.Round(Msg.dBeta1 / Math.Pow(2, 14));
            m_mdbIonoUtc.byBeta2 = (sbyte)Math.Round(Msg.dBeta2 / Math.Pow(2, 16));
            m_mdbIonoUtc.byBeta3 = (sbyte)Math.Round(Msg.dBeta3 / Math.Pow(2, 16));
            // Only the low eight bits of the week are kept. Example: week 2100 gives 2100 % 256 =
            // 52.
            m_mdbIonoUtc.byWnt = (byte)(Msg.ulRefWeek % 256);
            // The reference time is divided by 4096, and the cast drops any fraction. Example:
            // 589824 gives 144.
            m_mdbIonoUtc.byTot = (byte)(Msg.ulTot / Math.Pow(2, 12));
            m_mdbIonoUtc.byDn = (byte)Msg.ulDayNumber;
            m_mdbIonoUtc.byWnlsf = (byte)(Msg.ulRefWeekFuture % 256);
            m_mdbIonoUtc.byDeltaTls = (sbyte)Msg.lDeltaLeapSeconds;
            m_mdbIonoUtc.byDeltaTlsf = (sbyte)Msg.lDeltaLeapSecondsFuture;

            // Runs after the byte fields above, so the polynomial bytes complete the same record
            // instance.
            FillPolynomialCoefficient(Msg.dA0, Msg.dA1);

            Data = m_mdbIonoUtc;
        }

        /// <summary>
        /// Copies a GPS ephemeris into the shared record. It maps health to a 0/1 type, buckets the
        /// range accuracy through the URA table, and fixes several flags to constant values.
        /// </summary>
        private static void ConvertGPSEphemerisMessage
            (NovatelGPSEphemerisMessage Msg, out AlrinorMdbRecord Data)
        {
            m_mdbGPSEphemeris.byPrnID = (byte)Msg.ulPRN;
            // Any nonzero health status maps to 1; only 0 maps to 0.
            m_mdbGPSEphemeris.eSatelliteHealth =
                (SatelliteHealthType)(Msg.ulHealthStatus == 0x00 ? 0 : 1);
            m_mdbGPSEphemeris.unGPSweek = (ushort)Msg.ulGPSWeek;
            // Example: an accuracy of 10 passes 4 and 7.84 and stops at 16, giving index 2. A
            // value above every entry gives 16.
            m_mdbGPSEphemeris.unUserRangeAccuracy =
                GetIndex(ref s_arrUra, Msg.dUserRangeAccuracy);
            m_mdbGPSEphemeris.unAntiSpoofingFlag = (ushort)Msg.lAntiSpoofing;
            m_mdbGPSEphemeris.unAlertFlag = 0;
            // The alert flag, SV configuration, L2 code and L2 P data flag are set to fixed
            // values, not read from the message.
            m_mdbGPSEphemeris.eSVConfig = SVConfiguration.SatelliteBlock2;
            m_mdbGPSEphemeris.eL2Code = P2CodeType.PCode;
            m_mdbGPSEphemeris.eL2PCode = (P2DataFlag)0;
            m_mdbGPSEphemeris.unIssueOfDataClock =
                (ushort)Msg.ulIssueOfDataClock;
            m_mdbGPSEphemeris.fTgd = (float)Msg.dEstimatedGroupDelay;
            m_mdbGPSEphemeris.dM0 = Msg.dMeanAnomalyOfRefTime;
            m_mdbGPSEphemeris.fDeltaN = (float)Msg.dMeanMotionDifference;
            m_mdbGPSEphemeris.dE = Msg.dExcentricity;
            m_mdbGPSEphemeris.dSqrtA = Math.Sqrt(Msg.dRootSemiMajorAxis);
            m_mdbGPSEphemeris.dOmega0 = Msg.dRightAscension;
            m_mdbGPSEphemeris.dInclinationAngle = Msg.dInclinationAngleAtRefTime;
            m_mdbGPSEphemeris.dArgumentPerigee = Msg.dPerigeeArgument;
            m_mdbGPSEphemeris.fOmegaDot = (float)Msg.dRateOfRightAscension;
            m_mdbGPSEphemeris.fRateOfInclinationAngle = (float)Msg.dRateOfInclinationAngle;
            m_mdbGPSEphemeris.fCuc = (float)Msg.dLatitudeCosine;
            m_mdbGPSEphemeris.fCus = (float)Msg.dLatitudeSine;
            m_mdbGPSEphemeris.fCrc = (float)Msg.dOrbitRadiusCosine;
            m_mdbGPSEphemeris.fCrs = (float)Msg.dOrbitRadiusSine;
            m_mdbGPSEphemeris.fCic = (float)Msg.dInclinationCosine;
            m_mdbGPSEphemeris.fCis = (float)Msg.dInclinationSine;
            // Both reference times are rounded to whole numbers before being stored as unsigned
            // integers.
            m_mdbGPSEphemeris.ulToe = (uint)Math.Round(Msg.dRefTime);
            m_mdbGPSEphemeris.ulToc = (uint)Math.Round(Msg.dSVClockCorrection);
            m_mdbGPSEphemeris.fAf0 = (float)Msg.dClockAgingParamS;
            m_mdbGPSEphemeris.fAf1 = (float)Msg.dClockAgingParamSS;
            m_mdbGPSEphemeris.fAf2 = (float)Msg.dClockAgingParamSSS;

            Data = m_mdbGPSEphemeris;
        }

        /// <summary>
        /// Builds a fresh almanac array sized to the number of satellite entries in the message and
        /// fills one entry per satellite. Each entry takes the header time, a day count derived
        /// from it, and validity and health flags derived from the entry. An empty message yields
        /// an empty array.
        /// </summary>
        private static void ConvertGlonassAlmanacMessage
            (NovatelGlonassAlmanacMessage Msg, out AlrinorMdbRecord Data)
        {
            Int64 i64SvCount = Msg.arrAlmanacInfo.Length;

            // A new array is allocated on each call, so the shared record never keeps entries from
            // an earlier almanac.
            m_mdbGlonassAlmanac.arrAlmanac = new AlrinorMdbGlonassAlmanacRecord.AlmanacInfo[i64SvCount];

            System.DateTime BinaryDateTime;

            for (Int32 iIndex = 0; iIndex < i64SvCount; iIndex++)
            {
                // The day count is 365 times the year modulo 4, plus the day of the year, plus 1.
                // Example: day 10 of a year where Year % 4 is 1 gives 365 + 10 + 1 = 376.
                Msg.MsgHdr.MsgTime.ConvertTo(out BinaryDateTime);
                m_mdbGlonassAlmanac.arrAlmanac[iIndex].unNA =
                        (ushort)(365 * (BinaryDateTime.Year % 4) + BinaryDateTime.DayOfYear + 1);

                // The frequency byte is reinterpreted as signed, so 250 reads as -6. Values from
                // -7 to 13 mark the entry as having content (1); anything else gives 0.
                sbyte sFrequencyNumber =
                    (sbyte)Msg.arrAlmanacInfo[iIndex].byFrequencyNumber;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].byContentFlag =
                    ((sFrequencyNumber < -7) || (sFrequencyNumber > 13)) ?
                    (byte)0x00 : (byte)0x01;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].ObsTime =
                    Msg.MsgHdr.MsgTime;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].bySlotNumber =
                    Msg.arrAlmanacInfo[iIndex].bySlotNumber;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].byTransSlot = 0;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].byFrequencyNumber =
                    Msg.arrAlmanacInfo[iIndex].byFrequencyNumber;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].unGPSRefWeek =
                    (ushort)Msg.arrAlmanacInfo[iIndex].ulGPSWeek;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].ulGPSRefTime =
                    Msg.arrAlmanacInfo[iIndex].ulGPSTime;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].bySatType =
                    Msg.arrAlmanacInfo[iIndex].bySatType;

                // The health sense is inverted: a raw health byte of 0 is stored as 1, and any
                // other value as 0.
                m_mdbGlonassAlmanac.arrAlmanac[iIndex].unHealth =
                    Msg.arrAlmanacInfo[iIndex].byHealth == 0x00 ? 1u : 0u;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].dTLambdaN =
                    Msg.arrAlmanacInfo[iIndex].dTLambdaN;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].dLambdaN =
                    Msg.arrAlmanacInfo[iIndex].dLambdaN;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].dDeltaI =
                    Msg.arrAlmanacInfo[iIndex].dDeltaI;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].dEcc =
                    Msg.arrAlmanacInfo[iIndex].dEcc;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].dArgPerigee =
                    Msg.arrAlmanacInfo[iIndex].dArgPerigee;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].dDeltaT =
                    Msg.arrAlmanacInfo[iIndex].dDeltaT;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].dDeltaTD =
                    Msg.arrAlmanacInfo[iIndex].dDeltaTD;

                m_mdbGlonassAlmanac.arrAlmanac[iIndex].dTau =
                    Msg.arrAlmanacInfo[iIndex].dTau;
            }

            // Returns the shared almanac record whose array was replaced above.
            Data = m_mdbGlonassAlmanac;
        }

        /// <summary>
        /// Copies a GLONASS ephemeris into the shared record field by field. Only the slot number,
        /// frequency number and time offset are adjusted on the way.
        /// </summary>
        private static void ConvertGlonassEphemerisMessage
            (NovatelGlonassEphemerisMessage Msg, out AlrinorMdbRecord Data)
        {
            // Subtracts a fixed offset of 37 from the slot value before narrowing it to a byte.
            m_mdbGlonassEphemeris.bySlotNumber = (byte)(Msg.unSlotInfo - 37);
            m_mdbGlonassEphemeris.Time = Msg.MsgHdr.MsgTime;
            // Removes a bias of 7. A result below zero wraps when cast to byte in the default
            // unchecked context, so an offset of 5 becomes 254.
            m_mdbGlonassEphemeris.byFreqNumber = (byte)(Msg.unFreqChannelOffset - 7);
            m_mdbGlonassEphemeris.bySatelliteType = Msg.bySatelliteType;
            m_mdbGlonassEphemeris.unReferenceWeek = Msg.unReferenceWeek;
            m_mdbGlonassEphemeris.ulReferenceTime = Msg.ulReferenceTime;
            // The unsigned offset is reinterpreted as a signed 32-bit value, so values above 2^31
            // - 1 come out negative.
            m_mdbGlonassEphemeris.lGPSGlonassTimeOffset = (Int32)Msg.ulGPSGlonassTimeOffset;
            m_mdbGlonassEphemeris.ulIssue = Msg.ulIssue;
            m_mdbGlonassEphemeris.ulHealth = Msg.ulHealth;
            m_mdbGlonassEphemeris.dPosX = Msg.dPosX;
            m_mdbGlonassEphemeris.dPosY = Msg.dPosY;
            m_mdbGlonassEphemeris.dPosZ = Msg.dPosZ;
            m_mdbGlonassEphemeris.dVelX = Msg.dVelX;
            m_mdbGlonassEphemeris.dVelY = Msg.dVelY;
            m_mdbGlonassEphemeris.dVelZ = Msg.dVelZ;
            m_mdbGlonassEphemeris.dLSAccuracyX = Msg.dLSAccuracyX;
            m_mdbGlonassEphemeris.dLSAccuracyY = Msg.dLSAccuracyY;
            m_mdbGlonassEphemeris.dLSAccuracyZ = Msg.dLSAccuracyZ;
            m_mdbGlonassEphemeris.dTau = Msg.dTau;
            m_mdbGlonassEphemeris.dDeltaTau = Msg.dDeltaTau;
            m_mdbGlonassEphemeris.dFreqCorrectionGamma = Msg.dFreqCorrectionGamma;
            m_mdbGlonassEphemeris.ulTimeOfFrameStart = Msg.ulTimeOfFrameStart;
            m_mdbGlonassEphemeris.ulAgeOfData = Msg.ulAgeOfData;
            m_mdbGlonassEphemeris.ulFlags = Msg.ulFlags;
            m_mdbGlonassEphemeris.unDateNumber = Msg.unDateNumber;
            m_mdbGlonassEphemeris.ulTechParameter = Msg.ulTechParameter;
            m_mdbGlonassEphemeris.ulUserRange = Msg.ulUserRange;

            Data = m_mdbGlonassEphemeris;
        }

        /// <summary>
        /// Converts a range/observation message into the shared observation record, one entry per
        /// satellite. Each entry gets a packed channel state word built from the tracking status.
        /// It also gets scaled signal values and RMS bucket indices, and is then passed to the
        /// cycle-slip detector.
        /// </summary>
        private static void ConvertSatelliteRangeMessage
            (NovatelObservationMessage Msg, out AlrinorMdbRecord Data)
        {
            m_mdbObs.ObsTime = Msg.MsgHdr.MsgTime;
            m_mdbObs.bDopplerOn = true;

            // The data-available flag is 2 only when the header time status equals 0xB4; any other
            // status gives 0.
            m_mdbObs.unDataAvailFlag =
                (Msg.MsgHdr.byTimeStatus == 0xB4) ? (ushort)2 : (ushort)0;

            Int64 i64nbSatellite = Msg.arrSatInfo.Length;

            // One status struct is reused for all satellites; it is safe because
            // ConvertChannelTrackingStatus assigns every field each time.
            ChannelTrackingStatus cts = new ChannelTrackingStatus();

            // A fresh array per call sized to the satellite count; an empty message produces an
            // empty array and no detector calls.
            m_mdbObs.arrObs = new AlrinorMdbObservationRecord.ObsData[i64nbSatellite];

            for (int iIndex = 0; iIndex < i64nbSatellite; iIndex++)
            {
                // The PRN is narrowed to a byte, and the frequency helpers classify the satellite
                // by this narrowed value.
                m_mdbObs.arrObs[iIndex].byPrnID =
                        (byte)Msg.arrSatInfo[iIndex].unPRN;

                // The GLONASS frequency channel is stored with the bias of 7 removed and is left
                // unset for other satellites.
                if (FrequencyManager.IsGlonassSatellite(
                        m_mdbObs.arrObs[iIndex].byPrnID))
                {
                    m_mdbObs.arrObs[iIndex].nGlonassFreqChannelNo
                        = (short)(Msg.arrSatInfo[iIndex].
                            nGlonassFreqChannelNo - 7);
                }

                // ulChannelState starts at zero and is built by OR-ing: the channel number in bits
                // 0-4, then tracking state, constellation, signal and lock bits.
                m_mdbObs.arrObs[iIndex].ulChannelState = 0;

                ConvertChannelTrackingStatus(
                    Msg.arrSatInfo[iIndex].ulChannelTrackingStatus, ref cts);

                m_mdbObs.arrObs[iIndex].ulChannelState |=
                    (cts.bySVChannelNumber & 0x0000001Fu);

                // Maps each tracking state to a fixed bit pattern in the state word. States
                // outside 0 to 11 add nothing.
                switch (cts.byTrackingState)
                {
                    case 0x00: // Idling
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000000;
                        break;
                    case 0x01: // Sky search
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00080000;
                        break;
                    case 0x02: // Wide frequency band pull-in
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00100000;
                        break;
                    case 0x03: // Narrow frequency band pull-in
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00180000;
                        break;
                    case 0x04: // Phase lock loop
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000080;
                        break;
                    case 0x05: // Reacquisition
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00280000;
                        break;
                    case 0x06: // Steering
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00300000;
                        break;
                    case 0x07: // Frequency-lock loop
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00380000;
                        break;
                    case 0x08: // Channel alignment
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00400000;
                        break;
                    case 0x09: // Code loop alignment
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00480000;
                        break;
                    case 0x0A: // Message decode
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00500000;
                        break;
                    case 0x0B: // Satellite is excluded from use
                        m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000080;
                        break;
                    default: // Unknown
                        break;
                }

                // The signal type is read according to the constellation. An unlisted signal type,
                // or a satellite in no known constellation, sets the PRN to 0. The entry stays in
                // the array with its other values still filled.
                if (FrequencyManager.IsGPSSatellite(
                    m_mdbObs.arrObs[iIndex].byPrnID))
                {
                    switch (cts.bySignalType)
                    {
                        case 0x00: // GPS L1 C/A
                            m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000000;
                            break;
                        case 0x02: // GPS L2P
                            m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000860;
                            break;
                        case 0x05: // GPS L2P semi-codeless
                            m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000040;
                            break;
                        case 0x09: // GPS L2C
                            m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000140;
                            break;
                        case 0x11: // GPS L5
                            m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000060;
                            break;
                        default:
                            m_mdbObs.arrObs[iIndex].byPrnID = 0;
                            break;
                    }
                }
                else if (FrequencyManager.IsGlonassSatellite(
                    m_mdbObs.arrObs[iIndex].byPrnID))
                {
                    // Marks the entry as GLONASS before the signal bits are added.
                    m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00020000;
                    switch (cts.bySignalType)
                    {
                        case 0x00: // GLONASS L1 C/A
                            m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000000;
                            break;
                        case 0x01: // GLONASS L2 C/A
                            m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000060;
                            break;
                        case 0x05: // GLONASS L2P
                            m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00000040;
                            break;
                        default:
                            m_mdbObs.arrObs[iIndex].byPrnID = 0;
                            break;
                    }
                }
                else if (FrequencyManager.IsSBASSatellite(
                    m_mdbObs.arrObs[iIndex].byPrnID))
                {
                    // SBAS entries get only their constellation bit; the signal type is not
                    // examined.
                    m_mdbObs.arrObs[iIndex].ulChannelState |= 0x00010000;
                }
                else
                {
                    m_mdbObs.arrObs[iIndex].byPrnID = 0;
                }

                // Each lock or decoding flag from the status word sets its own high bit in the
                // state word, independent of the others.
                if (cts.bCodeLockedFlag)
                {
                    m_mdbObs.arrObs[iIndex].ulChannelState |= 0x04000000;
                }
                if (cts.bPhaseLockFlag)
                {
                    m_mdbObs.arrObs[iIndex].ulChannelState |= 0x01000000;
                }
                if (cts.bParityKnownFlag)
                {
                    m_mdbObs.arrObs[iIndex].ulChannelState |= 0x02000000;
                }
                if (cts.bForwardErrorCorrection)
                {
                    m_mdbObs.arrObs[iIndex].ulChannelState |= 0x08000000;
                }

                // The channel number goes both into the low bits of the state word and into this
                // separate field.
                m_mdbObs.arrObs[iIndex].byChannelNo = cts.bySVChannelNumber;

                m_mdbObs.arrObs[iIndex].fContLockTime =
                    Msg.arrSatInfo[iIndex].fLocktime;

                // The C/N0 is multiplied by 4 and clamped at 255 so it fits a byte, and the cast
                // drops any fraction. Example: 45.5 becomes 182, and 70 would be 280, clamped to
                // 255.
                float fFactor =
                    Msg.arrSatInfo[iIndex].fCarrierToNoiseRatio * 4;

                if (fFactor > 255)
                {
                    fFactor = 255;
                }

                m_mdbObs.arrObs[iIndex].byCN0 = (byte)fFactor;

                m_mdbObs.arrObs[iIndex].unExtResCN0 = 0;

                m_mdbObs.arrObs[iIndex].dRange =
                    Msg.arrSatInfo[iIndex].dPseudorange;

                // The carrier phase is stored with its sign reversed.
                m_mdbObs.arrObs[iIndex].dPhase =
                    Msg.arrSatInfo[iIndex].dCycles * -1.0;

                // Doppler is stored multiplied by 1024.
                m_mdbObs.arrObs[iIndex].fDoppler =
                    Msg.arrSatInfo[iIndex].fDopplerFrequency * 1024;

                // The standard deviations become bucket indices. Example: a phase deviation of
                // 0.01 passes 0.00391 through 0.00929 and stops at 0.01239, giving 4.
                m_mdbObs.arrObs[iIndex].unPhaseRms =
                    GetIndex(ref s_arrCycle, Msg.arrSatInfo[iIndex].fStdDevCycles);

                m_mdbObs.arrObs[iIndex].unRangeRms =
                    GetIndex(ref s_arrStdDev, Msg.arrSatInfo[iIndex].fStdDevPseudorange);

                m_mdbObs.arrObs[iIndex].byMultipathRms = 0;
                m_mdbObs.arrObs[iIndex].unAvFlags = 0;

                // Availability bits: phase lock with known parity adds 0x35, code lock adds 0x52,
                // and both together give 0x77.
                if (cts.bPhaseLockFlag && cts.bParityKnownFlag)
                {
                    m_mdbObs.arrObs[iIndex].unAvFlags |= (0x0001 |
                                                           0x0004 |
                                                           0x0010 |
                                                           0x0020);
                }
                if (cts.bCodeLockedFlag)
                {
                    m_mdbObs.arrObs[iIndex].unAvFlags |= (0x0002 |
                                                           0x0010 |
                                                           0x0040);
                }

                // Runs last so the detector sees the finished entry; passing by ref lets it change
                // the stored array element in place.
                m_CycleSlipDetector.AdjustCycles
                    (ref m_mdbObs.arrObs[iIndex], m_mdbObs.ObsTime);
            }

            // Returns the shared observation record, whose array now holds the new epoch.
            Data = m_mdbObs;
        }
        #endregion

        #region Static methods

        /// <summary>
        /// Returns true only when the first three bytes equal the sync bytes. A shorter or empty
        /// buffer stops early and returns false, and nothing after the sync is checked.
        /// </summary>
        static public
            bool CheckMessage(byte[] Msg)
        {
            int iMsgIndex;

            // Find begining of message
            for (iMsgIndex = 0;
                (iMsgIndex < s_arrMessageSync.Length) &&
                    (iMsgIndex < Msg.Length);
                iMsgIndex++)
            {
                // On the first mismatch the loop exits with iMsgIndex below the sync length, which
                // makes the result false.
                if (Msg[iMsgIndex] != s_arrMessageSync[iMsgIndex])
                    break;
            }

            bool bValue =
                (iMsgIndex == s_arrMessageSync.Length) ? true : false;

            return bValue;
        }

        /// <summary>
        /// Reads the 16-bit message ID from bytes 4 and 5. Example: bytes 0x2B 0x00 give 43 on a
        /// little-endian machine. A buffer shorter than six bytes makes Array.Copy throw.
        /// </summary>
        unsafe static public
            ushort GetMessageID(byte[] Msg)
        {
            ushort nMsgId = 0;

            // The two bytes are staged in the static buffer on NovatelMessage so that fixed can
            // pin a known array start.
            Array.Copy(Msg, 4, NovatelMessage.m_byBuffer, 0, 2);

            fixed (byte* pByte = &NovatelMessage.m_byBuffer[0])
            {
                // The pointer read uses the machine's native byte order, so the least significant
                // byte comes first on little-endian hardware.
                nMsgId = *((ushort*)pByte);
            }

            return nMsgId;
        }

        /// <summary>
        /// Returns true with a parsed message in Data, or false with Data null. False covers three
        /// cases: bad sync, an unsupported ID, and any exception thrown while building or parsing.
        /// </summary>
        static public
            bool Read(byte[] Msg, out NovatelMessage Data)
        {
            Data = null;
            bool bRetVal = true;

            try
            {
                // A message with bad sync returns false before any ID is read.
                if (!CheckMessage(Msg))
                {
                    log.Info("Invalid Binary Message received!");
                    return false;
                }

                // The ID comes from the header and is cast to MessageType to choose the subclass.
                ushort nMsgId = GetMessageID(Msg);

                switch ((MessageType)nMsgId)
                {
                    case MessageType.IonoUtc:
                        Data = new NovatelIonoUtcMessage(Msg);
                        break;
                    case MessageType.GPSEphemeris:
                        Data = new NovatelGPSEphemerisMessage(Msg);
                        break;
                    case MessageType.Version:
                        Data = new NovatelVersionMessage(Msg);
                        break;
                    case MessageType.Observation:
                        Data = new NovatelObservationMessage(Msg);
                        break;
                    case MessageType.BestPosition:
                        Data = new NovatelBestPositionMessage(Msg);
                        break;
                    case MessageType.PseudoRangeDOP:
                        Data = new NovatelPseudoRangeDOPMessage(Msg);
                        break;
                    case MessageType.ReceiverStatus:
                        Data = new NovatelReceiverStatusMessage(Msg);
                        break;
                    case MessageType.GlonassAlmanac:
                        Data = new NovatelGlonassAlmanacMessage(Msg);
                        break;
                    case MessageType.ReceiverStatusEvent:
                        Data = new NovatelReceiverStatusEventMessage(Msg);
                        break;
                    // Both cut-off angle IDs are parsed by the same message class.
                    case MessageType.CutOffAngleGPS:
                    case MessageType.CutOffAngleGlonass:
                        Data = new NovatelCutOffAngleMessage(Msg);
                        break;
                    case MessageType.AntennaType:
                        Data = new NovatelAntennaTypeMessage(Msg);
                        break;
                    case MessageType.GlonassEphemeris:
                        Data = new NovatelGlonassEphemerisMessage(Msg);
                        break;
                    case MessageType.ChannelConfiguration:
                        Data = new NovatelChannelConfigMessage(Msg);
                        break;
                    // An unsupported ID returns false here with Data still null, without reaching
                    // Data.Read.
                    default:
                        log.DebugFormat("Read Binary Message not supported: {0}", nMsgId);
                        return false;
                }

                // Each message constructor only receives the buffer; parsing happens in this call.
                // It runs inside the try, so a short buffer surfaces as an exception and is caught
                // below.
                Data.Read();
            }
            catch (Exception)
            {
                // Data is cleared so a caller never sees a half-parsed message after a false
                // return.
                Data = null;
                bRetVal = false;

                log.Info("Incomplete Binary Message received!");
            }


            return bRetVal;
        }

        /// <summary>
        /// Dispatches a parsed message to its converter by Type. Only IonoUtc, GPSEphemeris,
        /// Observation, GlonassAlmanac and GlonassEphemeris are converted. Any other type returns
        /// false with Data null. The record returned is a shared static instance that the next
        /// conversion of the same type will overwrite.
        /// </summary>
        static public
            bool ConvertTo(NovatelMessage Msg, out AlrinorMdbRecord Data)
        {
            Data = null;
            bool bRetVal = true;

            try
            {
                // A null Msg throws here; the catch below turns that into a false result.
                switch (Msg.Type)
                {
                    case MessageType.IonoUtc:
                        ConvertIonoUtcMessage((NovatelIonoUtcMessage)Msg, out Data);
                        break;
                    case MessageType.GPSEphemeris:
                        ConvertGPSEphemerisMessage((NovatelGPSEphemerisMessage)Msg, out Data);
                        break;
                    case MessageType.Observation:
                        ConvertSatelliteRangeMessage((NovatelObservationMessage)Msg, out Data);
                        break;
                    case MessageType.GlonassAlmanac:
                        ConvertGlonassAlmanacMessage((NovatelGlonassAlmanacMessage)Msg, out Data);
                        break;
                    case MessageType.GlonassEphemeris:
                        ConvertGlonassEphemerisMessage((NovatelGlonassEphemerisMessage)Msg, out Data);
                        break;
                    // Unsupported types are reported at debug level only and leave Data null.
                    default:
                        bRetVal = false;
                        log.DebugFormat("Convert Binary Message not supported: {0}", Msg.Type);
                        break;
                }
            }
            catch (Exception)
            {
                // Any exception during conversion gives false and a null Data. The shared record
                // may still hold the fields written before the failure.
                Data = null;
                bRetVal = false;
            }

            return bRetVal;
        }

        #endregion
    }
}
