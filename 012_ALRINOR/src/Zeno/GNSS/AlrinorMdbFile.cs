/*
 * Appends GNSS records to MDB files and finds them again by scanning for a two-byte sync pattern
 * before each record. GNSSTime holds a GPS week plus milliseconds into that week. It converts that
 * pair to and from Modified Julian Date and DateTime, and it can project a current time from a
 * base set by Init plus the tick count elapsed since then. Each record class writes its fields
 * between base.Save and FinalizeRecord. MdbDataStorage seeks to the end before every Store;
 * FindFirst rewinds the file and remembers a record type, and FindNext continues the scan for that
 * type from the current position.
 */
using System;
using System.IO;
using System.Diagnostics;
using ALRINOR.Windows;
using ALRINOR.Zeno.Data;

namespace ALRINOR.Zeno.GNSS
{
    #region AlrinorMdbPage25_5
    /// <summary>
    /// Alrinor page 25/5 record for Mdb files
    /// 2007-11-12
    /// </summary>
    class AlrinorMdbPage25_5Record : AlrinorMdbRecord
    {
        #region AlrinorMdbRecord Members

        public override MdbRecordType Type
        {
            get { return MdbRecordType.Page25_5; }
        }

        /// <summary>
        /// Produces a record with no fields of its own: only what base.Save and FinalizeRecord
        /// produce around an empty body.
        /// </summary>
        public override void Save(Stream stm)
        {
            base.Save(stm);
            FinalizeRecord();
        }

        public override void Load(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
    #endregion //AlrinorMdbPage25_5


    #region MDB File Data Types
	/// <summary>
	/// Struct GNSSTime: for conversion and operations over dates and time
	/// </summary>
    struct GNSSTime
    {
        /// <summary>
        /// Both parts become zero, which IsValid then rejects because it needs a positive week.
        /// </summary>
        public void Reset()
        {
            unGPSweek = 0;
            ulGPSMilliSeconds = 0;
        }

        /// <summary>
        /// A zeroed or Reset value is never valid; the millisecond limit is MSECS_PER_WEEK,
        /// 604,800,000.
        /// </summary>
        public bool IsValid()
        {
            return (unGPSweek > 0 && ulGPSMilliSeconds <= MSECS_PER_WEEK);
        }

        /// <summary>
        /// Returns the distance between the two times in milliseconds whatever their order, so
        /// a.TimeSpan(b) equals b.TimeSpan(a); within one week it is the plain difference, e.g.
        /// 5,000 and 2,000 ms give 3,000.
        /// </summary>
        public uint TimeSpan(GNSSTime otherTime)
        {
            if (unGPSweek == otherTime.unGPSweek)
            {
                if (ulGPSMilliSeconds > otherTime.ulGPSMilliSeconds)
                {
                    return ulGPSMilliSeconds - otherTime.ulGPSMilliSeconds;
                }
                else
                {
                    return otherTime.ulGPSMilliSeconds - ulGPSMilliSeconds;
                }
            }
            else if (unGPSweek < otherTime.unGPSweek)
            {
                // When weeks differ, the result is computed as the rest of the earlier week plus
                // the whole weeks in between plus the later milliseconds. Week 100 at 604,000,000 ms and
                // week 101 at 1,000 ms give 800,000 + 1,000.
                return (uint)(MSECS_PER_WEEK - ulGPSMilliSeconds + ((otherTime.unGPSweek - unGPSweek - 1) * MSECS_PER_WEEK) + otherTime.ulGPSMilliSeconds);
            }
            // This mirrors the branch above for when this time lies in the later week: it adds the
            // rest of the other time's week, the whole weeks between, then this time's
            // milliseconds.
            return (uint)(MSECS_PER_WEEK - otherTime.ulGPSMilliSeconds + ((unGPSweek - otherTime.unGPSweek - 1) * MSECS_PER_WEEK) + ulGPSMilliSeconds);
        }

        /// <summary>
        /// The conversion goes through the MJD form, so the resulting DateTime keeps only whole
        /// seconds.
        /// </summary>
        public void ConvertTo(out DateTime dtDateTime)
        {
            Convert(unGPSweek, ulGPSMilliSeconds, out dtDateTime);
        }

        public void ConvertTo(out double dMjd)
        {
            Convert(unGPSweek, ulGPSMilliSeconds, out dMjd);
        }

        /// <summary>
        /// Both fields are overwritten from the date through its MJD value.
        /// </summary>
        public void ConvertFrom(DateTime dtDateTime)
        {
            Convert(dtDateTime, out unGPSweek, out ulGPSMilliSeconds);
        }

        public void ConvertFrom(double dMjd)
        {
            Convert(dMjd, out unGPSweek, out ulGPSMilliSeconds);
        }

        /// <summary>
        /// The fields of the struct passed by ref are filled in place, so a caller can update an
        /// existing variable.
        /// </summary>
        static public void Convert(DateTime dtDateTime, ref GNSSTime dtGNSSTime)
        {
            Convert(dtDateTime, out dtGNSSTime.unGPSweek, out dtGNSSTime.ulGPSMilliSeconds);
        }

        /// <summary>
        /// GPS week 0 begins at MJD 44244, so the day number is that base plus seven days per week
        /// plus the whole days in the milliseconds. Example: week 1 and 302,400,000 ms are 302,400
        /// s, giving day 44244 + 7 + 3 = 44254.
        /// </summary>
        static public void Convert(UInt16 unGPSweek, UInt32 ulGPSMilliSeconds, out double dMjd)
        {
            double dNumGpsSeconds = ulGPSMilliSeconds / 1000.0;
            long lMjdDay = 44244 + (unGPSweek * 7) + (long)(dNumGpsSeconds / SEC_PER_DAY);

            // Add 86400 seconds since IEEERemainder can return a negative value.
            double dMjdTime = System.Math.IEEERemainder(dNumGpsSeconds, SEC_PER_DAY);
            // For that example IEEERemainder(302,400, 86,400) rounds the quotient 3.5 to 4 and
            // returns -43,200, which becomes 43,200 s, half a day, so the result is 44254.5.
            if (dMjdTime < 0)
            {
                dMjdTime += SEC_PER_DAY;
            }

            // Convert from seconds to milliseconds keeping fractional seconds.
            dMjdTime = (dMjdTime * MSEC_PER_SEC) ;

            dMjd = lMjdDay + (dMjdTime / (MSEC_PER_DAY));
        }

        /// <summary>
        /// The two conversions are chained through MJD; the DateTime step drops fractional seconds.
        /// </summary>
        static public void Convert(UInt16 unGPSweek, UInt32 ulGPSMilliSeconds, out DateTime dtDateTime)
        {
            double dMjd;
            Convert(unGPSweek, ulGPSMilliSeconds, out dMjd);
            Convert(dMjd, out dtDateTime);
        }

        /// <summary>
        /// The date comes from the usual Julian-day-to-calendar arithmetic and the clock time from
        /// the fractional day. Example: MJD 44244.0 gives JD 2444244.5 and then 1980-01-06 at
        /// 00:00:00.
        /// </summary>
        static public void Convert(double dMjd, out DateTime dtDateTime)
        {
            double JD = dMjd + 2400000.5;
            double fFracDay = (dMjd - Math.Floor(dMjd)) * MSEC_PER_DAY;
            double fSeconds = fFracDay / MSEC_PER_SEC;

            // Adding 0.5 turns the noon-based Julian day into a whole civil day count; JD
            // 2444244.5 gives 2444245, then iC = 2445782, iD = 6695, iE = 2445348, iF = 14, so day
            // 6, month 1, year 1980.
            int iJD = (int)(JD + 0.5);
            int iC = iJD + 1537;
            int iD = (int)((iC - 122.1) / 365.25);
            int iE = (int)(iD * 365.25);
            int iF = (int)((iC - iE) / 30.6001);
            int iDay = iC - iE - (int)(iF * 30.6001);
            // An iF of 14 or 15 maps to January or February of the following year; lower values
            // give month iF - 1.
            int iMonth = iF - 1 - 12 * (int)(iF / 14.0);
            int iYear = iD - 4715 - (7 + iMonth) / 10;

            // The time of day is split out of the fractional day in seconds; MJD 44254.5 gives
            // 43,200 s, which is 12:00:00.
            int iHour = (int)(fSeconds / SEC_PER_HOUR);
            fSeconds -= ((double)iHour * SEC_PER_HOUR);
            int iMinute = (int)(fSeconds / SEC_PER_MIN);
            fSeconds -= ((double)iMinute * SEC_PER_MIN);

            // Seconds are truncated to an integer, so milliseconds are lost here.
            dtDateTime = new DateTime(iYear, iMonth, iDay, iHour, iMinute, (int)fSeconds);
        }

        /// <summary>
        /// Whole days since MJD 44244 give the week, and the days left over plus the day fraction
        /// give the milliseconds. Example: MJD 44254.5 is ten and a half days after the base,
        /// giving week 1 and 3 × 86,400,000 + 43,200,000 = 302,400,000 ms.
        /// </summary>
        static public void Convert(double dMjd, out UInt16 unGPSweek, out UInt32 ulGPSMilliSeconds)
        {
            long dnDay = (long)dMjd;
            double dnFracDay = (dMjd - Math.Floor(dMjd)) * MSEC_PER_DAY;

            unGPSweek = (UInt16)((dnDay - 44244) / 7);
            double dTime = (((dnDay - 44244) % 7) * MSEC_PER_DAY + dnFracDay) / MSEC_PER_SEC;
            ulGPSMilliSeconds = (UInt32)(dTime * MSEC_PER_SEC);
        }

        /// <summary>
        /// The MJD comes from the Julian-calendar day formula plus a Gregorian century correction,
        /// with the time of day added as a fraction. Example: 1980-01-06 00:00 becomes year 1979,
        /// month 13, correction 2 - 19 + 4 = -13, and days 722829 + 428 + 6 - 13 - 679006 = 44244.
        /// </summary>
        static public void Convert(DateTime dtDateTime, out double dMjd)
        {
            int nYear = dtDateTime.Year;
            int nMonth = dtDateTime.Month;

            // January and February count as months 13 and 14 of the previous year, so a leap day
            // falls at the end of the counted year.
            if (nMonth <= 2)
            {
                nYear--;
                nMonth += 12;
            }

            long nCenturyCorrection = 2 - (nYear / 100) + (nYear / 400);
            // Unlike the MJD-to-DateTime direction, milliseconds are kept here as a fraction of a
            // second.
            double dSeconds = dtDateTime.Second + (dtDateTime.Millisecond / 1000.0);

            long nDays = (long)(365.25 * nYear) + (long)(30.6001 * (nMonth + 1)) + dtDateTime.Day + nCenturyCorrection - 679006;
            double dTime = ((dtDateTime.Minute * SEC_PER_MIN) + (dtDateTime.Hour * SEC_PER_HOUR) + dSeconds) * MSEC_PER_SEC;
            dMjd = nDays + (dTime / MSEC_PER_DAY);
        }

        /// <summary>
        /// The conversion goes through MJD; 1980-01-06 00:00 gives week 0 and 0 ms.
        /// </summary>
        static public void Convert(DateTime dtDateTime, out UInt16 unGPSweek, out UInt32 ulGPSMilliSeconds)
        {
            double dMjd;
            Convert(dtDateTime, out dMjd);
            Convert(dMjd, out unGPSweek, out ulGPSMilliSeconds);
        }

        /// <summary>
        /// Times are ordered by week first and milliseconds second; for equal times both &lt; and
        /// &gt; return false.
        /// </summary>
        static public bool operator <(GNSSTime a, GNSSTime b)
        {
            if (a.unGPSweek < b.unGPSweek)
            {
                return true;
            }
            else if (a.unGPSweek > b.unGPSweek)
            {
                return false;
            }

            if (a.ulGPSMilliSeconds < b.ulGPSMilliSeconds)
            {
                return true;
            }
            else if (a.ulGPSMilliSeconds > b.ulGPSMilliSeconds)
            {
                return false;
            }

            // Identical
            return false;
        }

        static public bool operator >(GNSSTime a, GNSSTime b)
        {
            return (b < a);
        }

        /// <summary>
        /// Reports whether Init has stored a nonzero base tick count.
        /// </summary>
        static public bool IsInit()
        {
            return s_nBaseTicks != 0;
        }

		/// <summary>
		/// Disctinción entre datos GPSweek y milisegundos
		/// </summary>
		/// <param name="unGPSWeek">First 16 bits - Time from GPS time origen</param>
		/// <param name="ulGPSMilliSeconds">Latter 32 bits - milliseconds from GPS time origen</param>
        static public void Init(UInt16 unGPSWeek, UInt32 ulGPSMilliSeconds)
        {
            // Now adds the ticks elapsed since this moment to the given time, so Init should
            // receive the GNSS time that belongs to the current tick count.
            s_nBaseTicks = WinNative.GetTickCount();
            s_BaseTime.unGPSweek = unGPSWeek;
            s_BaseTime.ulGPSMilliSeconds = ulGPSMilliSeconds;
        }

		/// <summary>
		/// Obtiene el tiempo actual de GNSSTime
		/// </summary>
		/// <returns></returns>
        static public GNSSTime Now()
        {
            GNSSTime currentTime;

            // With no positive base tick count the base time is returned as it is, which is week 0
            // and 0 ms before any Init.
            currentTime = s_BaseTime;

            if (s_nBaseTicks > 0)
            {
                uint uiCurrentTime;
                int nTickCount;

                nTickCount = WinNative.GetTickCount();

                // If the tick counter has wrapped below the base, the elapsed time is the
                // wrapped difference of the two counts.
                if (nTickCount < s_nBaseTicks)
                {
                    // Example: a base of 2,147,483,000 and a wrapped count of -2,147,483,000
                    // differ by -4,294,966,000, which wraps to 1,296 ms.
                    uiCurrentTime = unchecked((uint)(nTickCount - s_nBaseTicks));
                }
                else
                {
                    uiCurrentTime = (uint)(nTickCount - s_nBaseTicks);
                }

                // Whole weeks of elapsed time go straight into the week count, so only the
                // remainder is added to the milliseconds.
                if (uiCurrentTime >= MSECS_PER_WEEK)
                {
                    currentTime.unGPSweek = (ushort)(currentTime.unGPSweek + (ushort)(uiCurrentTime / MSECS_PER_WEEK));
                    uiCurrentTime %= MSECS_PER_WEEK;
                }

                currentTime.ulGPSMilliSeconds += uiCurrentTime;
                // Adding the remainder can still pass one week: a base of 604,700,000 ms plus
                // 1,000,000 elapsed gives 605,700,000, which is stored as one more week and
                // 900,000 ms.
                if (currentTime.ulGPSMilliSeconds >= MSECS_PER_WEEK)
                {
                    Debug.WriteLine("Warning GNSSTime: ulGPSMilliSeconds > a week");
                    uint ulWeeks = currentTime.ulGPSMilliSeconds / MSECS_PER_WEEK;
                    currentTime.ulGPSMilliSeconds -= (ulWeeks * MSECS_PER_WEEK);
                    currentTime.unGPSweek = (ushort)(currentTime.unGPSweek + (ushort)ulWeeks);
                }
            }

            return currentTime;
        }

        public UInt16 unGPSweek; // First 16 bits - Time from GPS time origen
        public UInt32 ulGPSMilliSeconds; // Latter 32 bits - milliseconds from GPS time origen

        // Static Data Members
        static int s_nBaseTicks;
        /// <summary>
        /// The base time and the tick count above are static, so every GNSSTime in the process
        /// shares the one clock base set by Init.
        /// </summary>
        static GNSSTime s_BaseTime;

        const UInt32 SEC_PER_MIN = 60;
        const UInt32 SEC_PER_HOUR = SEC_PER_MIN * 60;
        const UInt32 SEC_PER_DAY = SEC_PER_HOUR * 24;
        const UInt32 MSEC_PER_SEC = 1000;
        const UInt32 MSEC_PER_DAY = SEC_PER_DAY * MSEC_PER_SEC;
        /// <summary>
        /// A week is 604,800,000 ms; every week rollover in this struct uses this value.
        /// </summary>
        const UInt32 MSECS_PER_WEEK = SEC_PER_DAY * 7 * MSEC_PER_SEC;
    }
    #endregion

    #region AlrinorMdbIonosphereUTCRecord
    /// <summary>
    /// Alrinor ionosphere UTC record for Mdb
    /// 2007-11-12
    /// </summary>
    class AlrinorMdbIonosphereUTCRecord : AlrinorMdbRecord
    {
        /// <summary>
        /// The reference time is written at the start of every record, whether or not ionosphere
        /// data follows.
        /// </summary>
        public GNSSTime RefTime;
        /// <summary>
        /// Only IonosphereSource.Valid causes the parameter block to be written.
        /// </summary>
        public IonosphereSource eIonUtcSource;
        public sbyte byAlpha1;
        public sbyte byAlpha0;
        public byte byPageDataId;
		public sbyte byBeta0;
        /// <summary>
        /// The page id occupies bits 0 to 5 of byPageDataId (mask 0x3F), and the data id occupies
        /// bits 6 and 7 (mask 0xC0, starting at bit 6).
        /// </summary>
        public const int SAT_IONO_PAGE_ID_LSB = 0;
        public const int SAT_IONO_DATA_ID_LSB = 6;
        public const int SAT_IONO_PAGE_ID_MASK = 0x3F;
        public const int SAT_IONO_DATA_ID_MASK = 0xC0;
        public sbyte byAlpha3;
        public sbyte byAlpha2;
        public sbyte byBeta3;
        public sbyte byBeta2;
        public sbyte byBeta1;
        public byte byA1_lsb0;
        public byte byA1_lsb1;
        public byte byA1_msb;
        public byte byA0_lsb1;
        public byte byA0_lsb2;
        public byte byA0_msb;
        public byte byWnt;
        public byte byTot;
        public byte byA0_lsb0;
        public byte byDn;
        public byte byWnlsf;
        public sbyte byDeltaTls;
        public sbyte byDeltaTlsf;

        #region AlrinorMdbRecord Members
        public override MdbRecordType Type
        {
            get { return MdbRecordType.IonosphereUTC; }
        }

        public override void Save(Stream stm)
        {
            base.Save(stm);
            Write(RefTime.unGPSweek);
            Write(RefTime.ulGPSMilliSeconds);
            // One flag byte marks what follows: 0 ends the fields at that point, and 1 is followed
            // by the fixed parameter block below.
            if (eIonUtcSource != IonosphereSource.Valid)
            {
                Write((byte)0);
            }
            else
            {
                Write((byte)1);
                // Signed parameters are cast to byte, keeping their bit pattern; the order of
                // these writes, not the order of the field declarations, sets the file layout.
                Write((byte)byAlpha1);
                Write((byte)byAlpha0);
                // The two masks together cover all eight bits, so the byte goes out unchanged.
                Write((byte)((byPageDataId & SAT_IONO_PAGE_ID_MASK) | (byPageDataId & SAT_IONO_DATA_ID_MASK)));
                Write((byte)byBeta0);
                Write((byte)byAlpha3);
                Write((byte)byAlpha2);
                Write((byte)byBeta3);
                Write((byte)byBeta2);
                Write((byte)byBeta1);
                Write(byA1_lsb0);
                Write(byA1_lsb1);
                Write(byA1_msb);
                Write(byA0_lsb1);
                Write(byA0_lsb2);
                Write(byA0_msb);
                Write(byWnt);
                Write(byTot);
                Write(byA0_lsb0);
                Write(byDn);
                Write(byWnlsf);
                Write((byte)byDeltaTls);
                Write((byte)0); // Skip 2 reserved bytes
                Write((byte)0);
                Write((byte)byDeltaTlsf);
            }
            FinalizeRecord();
        }

        public override void Load(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        #endregion
    }
    #endregion

    #region AlrinorMdbGlonassAlmanacRecord
    /// <summary>
    /// GLONASS almanac record for Mdb files
    /// 2007-11-20
    /// </summary>
    class AlrinorMdbGlonassAlmanacRecord : AlrinorMdbRecord
    {
        /// <summary>
        /// The content flag, observation time and slot number are always saved; every other member
        /// is saved only when bit 0x01 of byContentFlag is set.
        /// </summary>
        public struct AlmanacInfo
        {
            public byte byContentFlag;              // [I] Indicates what GLONASS data items are stored in record, see GLONASS_ALM_CONTENT_XXXXX bit flags.
            public GNSSTime ObsTime;                // [O] Observation time (GLONASS satellite time);
            public byte bySlotNumber;               // [I] GLONASS satellite slot number.
            public byte byTransSlot;                // [O] GLONASS transmit slot of satellite (1-32).
            public byte byFrequencyNumber;			// [O] GLONASS frequency number of satellite (1-24).
            public UInt16 unGPSRefWeek;             // [O] Reference week.
            public UInt32 ulGPSRefTime;             // [O] Reference time.
            public UInt16 unNA;                     // [O] Almanac update day.
            public byte bySatType;                  // [O] GLONASS satellite type, see GLONASS_TYPE_XXXXX.
            public UInt32 unHealth;                 // [O] Status of reporting (satellite health), see GLONASS_HEALTH_XXXXX.
            public double dTLambdaN;                // [O] (sec) Time of the first ascending node passage.
            public double dLambdaN;			        // [O] (radians) Longitude of the first ascending node of orbit for satellite n (PZ-90).
            public double dDeltaI;			        // [O] (radians) Correction to the mean value of inclination of satellite n (PZ-90).
            public double dEcc;				        // [O] Eccentricity.
            public double dArgPerigee;		        // [O] (radians) Argument of perigee (PZ-90).
            public double dDeltaT;			        // [O] (sec) Correction to the mean value of Draconian period for satellite n.
            public double dDeltaTD;			        // [O] (sec/orbit) Correction to the mean value of Draconian period for satellite n.
            public double dTau;				        // [O] (sec) (CurFrame.dTau)  Time offset between satellite and internal clocks since last midnight.
        };

        /// <summary>
        /// Each element becomes a separate record when saved.
        /// </summary>
        public AlmanacInfo[] arrAlmanac;

        #region AlrinorMdbRecord Members
        public override MdbRecordType Type
        {
            get { return MdbRecordType.GlonassAlmanac; }
        }

        public override void Save(Stream stm)
        {
            // A null array writes nothing; an empty array writes nothing too, because the loop
            // never runs.
            if (arrAlmanac == null)
            {
                return;
            }

            foreach (AlmanacInfo info in arrAlmanac)
            {
                // Each almanac entry is bracketed by its own base.Save and FinalizeRecord, so n
                // entries give n records.
                base.Save(stm);
                Write(info.byContentFlag);
				Write(info.ObsTime.unGPSweek);
				Write(info.ObsTime.ulGPSMilliSeconds);
                Write(info.bySlotNumber);

                // With bit 0x01 clear, only the flag, the time and the slot are written; other
                // bits do not matter, so a flag of 0x02 alone still writes just those four.
                if ((info.byContentFlag & 0x01) != 0)
                {
                    Write(info.byTransSlot);
                    Write(info.byFrequencyNumber);
                    Write(info.unGPSRefWeek);
                    Write(info.ulGPSRefTime);
                    Write(info.unNA);
                    Write(info.bySatType);
                    Write(info.unHealth);
                    Write(info.dTLambdaN);
                    Write(info.dLambdaN);
                    Write(info.dDeltaI);
                    Write(info.dEcc);
                    Write(info.dArgPerigee);
                    Write(info.dDeltaT);
                    Write(info.dDeltaTD);
                    Write(info.dTau);
                }

                FinalizeRecord();
            }
        }

        public override void Load(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        #endregion
    }
    #endregion

    #region MdbDataStorage
	/// <summary>
	/// Class implementing the handling of MDB files in Zeno
	/// </summary>
    class MdbDataStorage : IDataStorage, IDataStorageWriter<AlrinorMdbRecord>, IDataStorageReader<MdbRecordType, AlrinorMdbRecord>
    {
        #region Static Data Members
        // MDB Header, sub-header, and Interval IDs
        public const byte MDB_MAIN_VERSION = 1;
        public const byte MDB_SUB_VERSION = 2;

        // Record Type to File IDs
        public const byte NUMBER_OF_RECORD_TYPES = 21;
        public const byte HEADER_REC_VERSION = 17;
        public const byte JOB_REC_VERSION = 17;
        public const byte SYSTEM_REC_VERSION = 33;
        public const byte ANTENNA_TYPE_REC_VERSION = 33;
        public const byte MOVING_ANTENNA_HEIGHT_REC_VERSION = 17;
        public const byte DATE_TIME_POS_REC_VERSION = 17;
        public const byte INITIALIZATION_REC_VERSION = 17;
        public const byte POINT_REC_VERSION = 33;
        public const byte GPS_EPHEMERIS_REC_VERSION = 17;
        public const byte OBSERVATION_REC_VERSION = 33;
        public const byte GPS_ALMANAC_REC_VERSION = 17;
        public const byte IONOSPHERE_UTC_REC_VERSION = 17;
        public const byte PAGE25_5_REC_VERSION = 17;
        public const byte PAGE25_4_REC_VERSION = 17;
        public const byte CANCELED_POINT_REC_VERSION = 17;
        public const byte OBS_LOG_RATE_REC_VERSION = 17;
        public const byte SURVEY_REC_VERSION = 17;
        public const byte INTERVAL_REC_VERSION = 17;
        public const byte GLONASS_ALMANAC_REC_VERSION = 16;
        public const byte GLONASS_EPHEMERIS_REC_VERSION = 16;
        public const byte GLONASS_CLOCK_INFO_REC_VERSION = 16;
        #endregion

        #region Static Members
        /// <summary>
        /// This array is shared by all instances, and each call to CreateIntervalID overwrites it.
        /// </summary>
        public static byte[] s_byCurrentIntervalID = new byte[6];
        /// <summary>
        /// This two-byte pattern precedes every record; FindRecord scans for it before reading a
        /// record's length and type.
        /// </summary>
        static byte[] LB2_SYNC = { 0x9C, 0xAE };
        #endregion

        public MdbDataStorage()
        {
        }

        /// <summary>
        /// Needs an open storage. The first four bytes of the current stream position, in their
        /// order in memory, become the first four bytes of the ID, and the last two bytes are set
        /// to zero.
        /// </summary>
        public void CreateIntervalID()
        {
            long position = m_fs.Position;
            unsafe
            {
                byte* pArray = (byte*)&position;
                s_byCurrentIntervalID[0] = *pArray;
                s_byCurrentIntervalID[1] = *(pArray + 1);
                s_byCurrentIntervalID[2] = *(pArray + 2);
                s_byCurrentIntervalID[3] = *(pArray + 3);
                s_byCurrentIntervalID[4] = 0;
                s_byCurrentIntervalID[5] = 0;
            }
        }

        /// <summary>
        /// Bytes are consumed until the whole pattern has been read, leaving the stream just after
        /// it; the method returns false for an empty pattern or at end of stream. Example with 9C
        /// AE: the input 9C 9C AE matches at the third byte, because the second 9C restarts the
        /// match at index 1.
        /// </summary>
        private bool ReadTo(byte[] arrReadTo)
        {
            int nLengthToSearch = arrReadTo.Length;
            if (nLengthToSearch == 0)
            {
                return false;
            }

            int nIndex = 0;
            int nByte;
            while (nIndex < nLengthToSearch)
            {
                nByte = m_fs.ReadByte();
                if (nByte == -1)
                {
                    break;
                }

                // On a mismatch the match restarts at index 1 if this byte begins the pattern,
                // and at index 0 otherwise.
                nIndex = arrReadTo[nIndex] == (byte)nByte ? nIndex + 1 : (arrReadTo[0] == (byte)nByte ? 1 : 0);
            }

            return (nIndex == nLengthToSearch);
        }

        /// <summary>
        /// Reads record by record from the current position until a record of the requested type
        /// loads, then returns true with it; it returns false with null once the stream ends or an
        /// error occurs.
        /// </summary>
        private bool FindRecord(MdbRecordType Type, out AlrinorMdbRecord DataRecord)
        {
            DataRecord = null;
            try
            {
                byte[] arrShort = new byte[sizeof(UInt16)];
                unsafe
                {
                    do
                    {
                        // Record must start with ascii 0xAE9C
                        if (!ReadTo(LB2_SYNC))
                        {
                            break;
                        }

                        UInt16 RecordLength = 0;
                        // The length is read in machine byte order through a pointer; a short read
                        // at end of stream ends the search.
                        if (sizeof(UInt16) != m_fs.Read(arrShort, 0, sizeof(UInt16)))
                        {
                            break;
                        }
                        fixed (byte* pByte = arrShort)
                        {
                            RecordLength = *(UInt16*)pByte;
                        }

                        byte byType = (byte)m_fs.ReadByte();
                        if (byType != (byte)Type)
                        {
                            // The skip treats the length as covering its own two bytes, the type
                            // byte and the body but not the sync, so after those three bytes
                            // RecordLength - 3 reaches the next record; a length of 20 skips 17.
                            // Seeking past the end is allowed, and the next ReadTo then fails and
                            // ends the search.
                            m_fs.Seek(RecordLength - 3, SeekOrigin.Current);
                            continue;
                        }

                        switch (Type)
                        {
                            case MdbRecordType.Header:
                                break;
                            case MdbRecordType.Job:
                                break;
                            case MdbRecordType.System:
                                break;
                            case MdbRecordType.AntennaType:
                                DataRecord = new AlrinorMdbAntennaTypeRecord();
                                break;
                            case MdbRecordType.DateTimePos:
                                break;
                            case MdbRecordType.Initialization:
                                break;
                            case MdbRecordType.Point:
                                break;
                            case MdbRecordType.Observation:
                                break;
                        }

                        // Any exception thrown outside the Load call, this one included, ends the
                        // whole search in the outer catch, and the method returns false.
                        if (DataRecord == null)
                        {
                            throw new Exception("Record read but not implemented");
                        }

                        // Rewind 5 bytes to include record byte count and record type
                        long lPos = m_fs.Seek(-5, System.IO.SeekOrigin.Current);

                        // Load the Data
                        try
                        {
                            // Load starts at the sync bytes, five bytes before the current point,
                            // so it sees the whole record.
                            DataRecord.Load(m_fs);
                        }
                        catch
                        {
                            // If load failed, then skip the Sync and byte-count so the next
                            // time FindNext is called then this record will not be found again.
                            DataRecord = null;
                            // If Load had moved the stream, the search simply resumes from where
                            // Load stopped.
                            if (lPos == m_fs.Seek(0, SeekOrigin.Current))
                            {
                                m_fs.Seek(2, SeekOrigin.Current);
                            }
                        }
                    } while (DataRecord == null);
                }
            }
            catch
            {
            }

            return DataRecord != null;
        }
        #region IDataStorage Members
        /// <summary>
        /// The name stays null until Open sets it, and Close does not clear it.
        /// </summary>
        public string Name
        {
            get
            {
                return m_strStorageName;
            }
        }

        public bool IsOpen()
        {
            return (m_fs != null);
        }

        /// <summary>
        /// Does nothing when the storage is already open, even if Name differs. The file is created
        /// if missing and positioned at its end, so existing records are kept and new ones are
        /// appended.
        /// </summary>
        public void Open(string Name)
        {
            if (IsOpen())
            {
                return;
            }

            m_strStorageName = Name;
            m_fs = File.Open(m_strStorageName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
            m_fs.Seek(0, SeekOrigin.End);
        }

        /// <summary>
        /// Checks the given path, not the name of the open storage.
        /// </summary>
        public bool Exists(string Name)
        {
            return File.Exists(Name);
        }

        /// <summary>
        /// A second call returns at once because m_fs is already null.
        /// </summary>
        public void Close()
        {
            if (!IsOpen())
            {
                return;
            }

            m_fs.Close();
            m_fs = null;
            m_NextRecordToFind = MdbRecordType.Unknown;
        }

        public void Flush()
        {
            if (IsOpen() && m_fs != null )
            {
                m_fs.Flush();
            }
        }
        #endregion

        #region IDataStorageWriter<AlrinorMdbRecord> Members
        /// <summary>
        /// Ignored while closed. Store always seeks to the end first, so records are appended even
        /// after a search has moved the stream; a FindNext after a Store then starts at the end and
        /// finds nothing.
        /// </summary>
        public void Store(AlrinorMdbRecord Data)
        {
            if (!IsOpen())
            {
                return;
            }

            m_fs.Seek(0, SeekOrigin.End);
            Data.Save(m_fs);
        }
        #endregion
        #region IDataStorageReader<MdbRecordType,AlrinorMdbRecord> Members

        /// <summary>
        /// Throws when the storage is closed; any other failure is reported as false.
        /// </summary>
        public bool FindFirst(MdbRecordType Type, out AlrinorMdbRecord DataRecord)
        {
            if (m_fs == null)
            {
                throw new Exception("Storage not open.");
            }

            DataRecord = null;
            bool bFound = false;
            try
            {
                m_NextRecordToFind = Type;
                // FindFirst always searches from the start of the file; Store still appends,
                // as it moves the stream back to the end.
                m_fs.Seek(0, System.IO.SeekOrigin.Begin);
                bFound = FindRecord(Type, out DataRecord);
            }
            catch
            {
            }

            return bFound;
        }

        /// <summary>
        /// The scan continues from wherever the stream is, which after a successful find is where
        /// Load stopped. The method throws while the remembered type is still zero, as it is on a
        /// new instance before any FindFirst.
        /// </summary>
        public bool FindNext(out AlrinorMdbRecord DataRecord)
        {
            if (m_fs == null)
            {
                throw new Exception("Storage not open.");
            }

            if (m_NextRecordToFind == 0)
            {
                throw new Exception("Record type not initialized. Please call FindFirst before using this method.");
            }

            DataRecord = null;
            bool bFound = false;
            try
            {
                bFound = FindRecord(m_NextRecordToFind, out DataRecord);
            }
            catch
            {
            }

            return bFound;
        }

        public bool ReadFirst(out AlrinorMdbRecord DataRecord)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public bool ReadNext(out AlrinorMdbRecord DataRecord)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        #endregion

        #region Data Members
        /// <summary>
        /// This field is null while the storage is closed, and IsOpen tests only this field.
        /// </summary>
        private System.IO.FileStream m_fs;
        private string m_strStorageName;
        /// <summary>
        /// Holds the type passed to the last FindFirst, for FindNext to reuse.
        /// </summary>
        private MdbRecordType m_NextRecordToFind;
        #endregion
    }
    #endregion
}
