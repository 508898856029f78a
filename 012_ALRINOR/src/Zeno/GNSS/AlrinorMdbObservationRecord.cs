/*
 * Writes GNSS receiver data as binary records for an MDB data store, with one class for each kind
 * of record. Every Save follows the same sequence. It calls base.Save on the stream first, then
 * writes the record's fields through the inherited Write overloads in a fixed order that forms the
 * byte layout, and calls FinalizeRecord last. The observation record carries the most logic: a
 * header with GPS time, block lengths, a mode byte and a format byte, then one block per satellite
 * whose pseudorange is folded into a small code-minus-phase cycle count. The header record lists a
 * version for each record type, and the date-time-position record writes no payload of its own.
 */
using System;
using System.Text;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Utilities;
using log4net;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// Holds one observation epoch: a GPS time, a Doppler switch, a flag word and an array of
    /// per-channel measurements that Save turns into a header plus per-satellite blocks.
    /// </summary>
    internal class AlrinorMdbObservationRecord:AlrinorMdbRecord
    {
        /// <summary>
        /// Both are bit values in the format byte; OBS_MMT_VALUE is also tested directly in
        /// unDataAvailFlag, so that flag's 0x80 bit passes straight through to the format byte.
        /// </summary>
        public const int OBS_DOPPLER_VALUE = 32;
        public const int OBS_MMT_VALUE = 128;

        public const int OBS_HEADER_LENGTH = 14;
        public const int OBS_CHANNEL_LENGTH = 23;
        public const int OBS_CHANNEL_LENGTH_WITH_MMT = 33;

        public const int OBS_STATIC = 0x0001;
        public const int OBS_TIME_REC_SYNC = 0x0002;
        public const int OBS_CODE_SMOOTHED = 0x0004;
        public const int OBS_PHASE_SMOOTHED = 0x0008;
        public const int OBS_DUMMY = 0x0010;
        public const int OBS_COVERAGE_MASK = 0x0060;
        public const int OBS_SEL_COVERAGE = 0x0000;
        public const int OBS_MED_COVERAGE = 0x0020;
        public const int OBS_MAX_COVERAGE = 0x0040;
        public const int OBS_MMT_INFO = 0x0080;
        public const int BS_EXTRES_CN0 = 0x0100;
        public const int OBS_NO_LOL = 0x0400;
        public const int OBS_AS_ON = 0x0100;
        public const int OBS_CHANNEL_TYPE_MASK = 0x00100060;
        public const int OBS_L1_CA = 0x00000000;
        public const int OBS_L1_P = 0x00000020;
        public const int OBS_L2_P = 0x00000040;
        public const int OBS_L2_C = 0x00000060;
        public const int OBS_L5 = 0x00000860;
        public const int OBS_TRACK = 0x00000080;
        public const int OBS_L1_IDLE = 0x00000000;
        public const int OBS_L1_SKY_SEARCH = 0x00080000;
        public const int OBS_L1_WIDE_FREQ_PLIN = 0x00100000;
        public const int OBS_L1_NARR_FREQ_PLIN = 0x00180000;
        public const int OBS_L1_PLL = 0x00200000;
        public const int OBS_L1_REACQUISITION = 0x00280000;
        public const int OBS_L1_STEERING = 0x00300000;
        public const int OBS_L1_FREQ_LL = 0x00380000;
        public const int OBS_L2_IDLE = 0x00400000;
        public const int OBS_L2_P_CODE_ALIGN = 0x00480000;
        public const int OBS_L2_SEARCH = 0x00500000;
        public const int OBS_L2_PLL = 0x00580000;
        public const int OBS_SATSYSTEM_GLONASS = 0x00020000;
        public const int OBS_SATSYSTEM_SBAS    = 0x00010000;
        public const int OBS_PHASE_LOCKED = 0x01000000;
        public const int OBS_PARITY_KNOWN = 0x02000000;
        public const int OBS_CODE_LOCKED = 0x04000000;
        public const int OBS_FEC = 0x08000000;
        public const int OBS_HALF_CYCLE = 0x10000000;
        public const int OBS_PHASE_AV = 0x0001;
        public const int OBS_RANGE_AV = 0x0002;
        public const int OBS_DOPPLER_AV = 0x0004;
        public const int OBS_CN0_AV = 0x0010;
        public const int OBS_PHASE_ERR_AV = 0x0020;
        public const int OBS_RANGE_ERR_AV = 0x0040;
        public const int OBS_MULTIP_ERR_AV = 0x0080;
        public const int OBS_EX_VEL_AV = 0x0100;
        public const int OBS_EX_ACC_AV = 0x0200;
        public const int OBS_EXTRESCN0_AV = 0x0400;
        public const int OBS_CORR = 0x0001;
        public const int OBS_RANGE_ONLY = 0x0002;
        public const int OBS_PREDICT_RANGE = 0x0004;
        public const int OBS_PREDICT_PHASE = 0x0008;
        public const int OBS_IONO_CORR_INC = 0x0010;
        public const int OBS_CORR_WAAS = 0x0020;
        public const int OBS_CORR_MAX_INC = 0x0040;
        public const int OBS_MASTERAUX = 0x0080;


        #region Fields
        public GNSSTime ObsTime;
        /// <summary>
        /// Decides both the channel length byte and whether each tracked block ends with a 4-byte
        /// Doppler value; it also sets bit 32 of the format byte.
        /// </summary>
        public bool bDopplerOn;
        /// <summary>
        /// Save and FormatFlag test this word against constants from several groups above:
        /// OBS_STATIC, OBS_RANGE_ONLY, OBS_COVERAGE_MASK, OBS_PREDICT_PHASE and OBS_MMT_VALUE.
        /// Those groups reuse bit values, so only these tests decide what a bit means here.
        /// </summary>
        public UInt16 unDataAvailFlag;

        /// <summary>
        /// Per-channel measurement; Save writes only some of these fields, and passes the whole
        /// struct to FrequencyManager.GetWaveLength to obtain the wavelength.
        /// </summary>
        public struct ObsData
        {
            public byte byPrnID;
            public byte byChannelNo;
            public Int16 nGlonassFreqChannelNo;
            public UInt32 ulChannelState;
            public float fContLockTime;
            public byte byCN0;
            public UInt16 unExtResCN0;
            public double dPhase;
            public double dRange;
            public float  fDoppler;
            public UInt16 unPhaseRms;
            public UInt16 unRangeRms;
            public byte byMultipathRms;
            public UInt16 unAvFlags;
            public byte byMultipathStatus;
            public byte byRms;
            public float fCodeCorrection;
            public float fPhaseCorrection;
            public byte byDegFreedom;
        }
        /// <summary>
        /// Defaults to a single zeroed entry; Save skips an entry with byPrnID 0, so the default
        /// array writes no channel block.
        /// </summary>
        public AlrinorMdbObservationRecord.ObsData[] arrObs = new AlrinorMdbObservationRecord.ObsData[1];
        #endregion

        #region MdbRecord methods

        public override MdbRecordType Type
        {
            get { return MdbRecordType.Observation; }
        }

        public override void Save(System.IO.Stream stm)
        {
            base.Save(stm);
            Write(ObsTime.unGPSweek);
            Write(ObsTime.ulGPSMilliSeconds);
            Write((byte)OBS_HEADER_LENGTH); //m Header length
            // Channel length is the byte count of one tracked channel block. A set MMT flag adds
            // 10 bytes, and the Doppler setting applies either way. 23 is 4 state + 1 PRN + 4 lock time + 1 C/N + 1
            // RMS + 4 phase integer + 2 phase fraction + 2 cycles + 4 Doppler. Without Doppler the
            // 4 Doppler bytes are dropped, giving 19.
            Write((byte)((unDataAvailFlag & OBS_MMT_VALUE ) == OBS_MMT_VALUE ? (bDopplerOn ? OBS_CHANNEL_LENGTH_WITH_MMT : OBS_CHANNEL_LENGTH_WITH_MMT - 4) : (bDopplerOn ? OBS_CHANNEL_LENGTH : OBS_CHANNEL_LENGTH - 4))); // Channel length
            // The mode byte is 0 when OBS_STATIC is set and 1 otherwise; the format byte after it
            // is built by FormatFlag from the same flag word and bDopplerOn.
            Write((byte)(((unDataAvailFlag & OBS_STATIC) == OBS_STATIC) ? 0 : 1));//normal mode
            Write(FormatFlag);
            Write((byte)180); // Alrinor SV
           
            // Each entry with a non-zero, non-SBAS PRN produces a state word and a PRN byte, and a
            // measurement block follows only when the track bit survives the range check. Entries
            // with PRN 0 or an SBAS PRN add no bytes at all.
            for (int i = 0; i < arrObs.Length; i++)
            {
                if (arrObs[i].byPrnID != 0 && (!FrequencyManager.IsSBASSatellite(arrObs[i].byPrnID)))
                {
                    UInt32 ulState = arrObs[i].ulChannelState;
                    // The range check runs before the state word is written, so the stored state
                    // has OBS_TRACK cleared whenever no measurement block follows; the same
                    // formula is recomputed below for the value that is actually stored.
                    if ((ulState & OBS_TRACK) == OBS_TRACK &&
                        Math.Abs(Math.Round(32 * (arrObs[i].dRange / FrequencyManager.GetWaveLength(arrObs[i]) - arrObs[i].dPhase))) > short.MaxValue)
                    {
                        log.Info("Cycles not properly adjusted.");
                        ulState &= ~(UInt32)OBS_TRACK;
                    }
                    Write(ulState);
                    byte byPrnID = arrObs[i].byPrnID;
                    // For GLONASS satellites the stored PRN byte is offset from the in-memory ID.
                    if (FrequencyManager.IsGlonassSatellite(byPrnID))
                        byPrnID -= 37;
                    Write(byPrnID);

                    if ((ulState & OBS_TRACK) == OBS_TRACK)
                    {
                        double fWavelength = FrequencyManager.GetWaveLength(  arrObs[i]);
                        // Cycles hold the code-minus-phase difference in units of 1/32 cycle.
                        // Range divided by wavelength gives the range in cycles, the carrier phase
                        // is subtracted, and the difference is scaled by 32. Example:
                        // range/wavelength 1000.5 and phase 1000.0 give 32 * 0.5 = 16.
                        double dCycles = 32* (arrObs[i].dRange/fWavelength- arrObs[i].dPhase);
                        dCycles = Math.Round(dCycles);
                        // The value is later cast to Int16, so anything beyond ±32767 would not
                        // fit. Such a channel is written above as untracked, with its state and
                        // PRN but no measurement block.
                        if (Math.Abs(dCycles) > double.Parse((short.MaxValue).ToString()))
                        {
                            log.Info("Cycles not properly adjusted.");
                        }
                        else
                        {
                            Write(arrObs[i].fContLockTime); //Lock time
                            Write(arrObs[i].byCN0);// C/N

                            // Phase RMS goes into the upper four bits and range RMS into the lower
                            // four, so phase 3 and range 5 give 0x35. The cast keeps only the low
                            // eight bits of the combined value.
                            Write((byte)((arrObs[i].unPhaseRms) << 4 | (arrObs[i].unRangeRms))); //RMS value

                            // Phase is split into a 32-bit integer part and a 16-bit fraction in
                            // units of 1/65536 cycle; 1234.25 gives 1234 and 0.25 * 65536 = 16384.
                            uint dPhaseInt = (uint)(arrObs[i].dPhase);  
                            Write(dPhaseInt); //Phase integer
                            double dPhaseFract = 65536 * (arrObs[i].dPhase - dPhaseInt);
                            Write((UInt16)(dPhaseFract)); //Phase fractional
                            Write((Int16)dCycles);     //Cycles

                            if (bDopplerOn)
                            {
                                // Doppler is truncated toward zero to Int32. When the channel's
                                // OBS_DOPPLER_AV flag is clear, -2147483647 (Int32.MinValue + 1)
                                // is written in its place, so the block keeps its 4-byte length.
                                if ((arrObs[i].unAvFlags & OBS_DOPPLER_AV) != 0)
                                    Write((Int32)arrObs[i].fDoppler);
                                else
                                    Write((Int32)(-2147483647));
                            }

                            if ((unDataAvailFlag & OBS_MMT_VALUE) != 0)
                            {
                                Write(arrObs[i].byMultipathStatus);
                                Write(arrObs[i].byRms);
                                // Corrections are scaled, rounded and stored as Int16: the code
                                // correction times 32 and the phase correction times 32768. A code
                                // correction of 0.5 gives 16, and a phase correction of 0.25 gives
                                // 8192.
                                double dCorrection = Math.Round(arrObs[i].fCodeCorrection * 32);
                                double dPhaseMulti = Math.Round(arrObs[i].fPhaseCorrection*32768);
                                Write((Int16)dCorrection);
                                Write((Int16)dPhaseMulti);
                                //Reserved values
                                Write(arrObs[i].byDegFreedom); //Degree of freeedom
                                // These trailing zero bytes fill the block to the size counted in
                                // the channel length byte.
                                Write((byte)0); //Reserved 
                                Write((UInt16)0); //garbage 
                            }
                        }
                    }
                }
            }
            FinalizeRecord();
        }
        #endregion MdbRecord methods

        private static readonly ILog log = LogManager.GetLogger( typeof(AlrinorMdbObservationRecord));

        /// <summary>
        /// Builds the format byte from unDataAvailFlag and bDopplerOn: 4 for range only, 8 or 16
        /// for medium or maximum coverage, 64 for predicted phase, 32 for Doppler and 128 for MMT.
        /// Example: flag 0x0022 (range only plus medium coverage) with Doppler on gives 4 | 8 | 32
        /// = 44.
        /// </summary>
        private byte FormatFlag
        {
            get
            {
                byte byFormat = 0;
                if ((unDataAvailFlag & OBS_RANGE_ONLY) != 0)
                    byFormat |= 4;
                switch( (unDataAvailFlag & OBS_COVERAGE_MASK) )
                {
                    case OBS_SEL_COVERAGE:
                        // 231 is 0xE7, which clears the 8 and 16 coverage bits and keeps all
                        // others.
                        byFormat &= 231;
                        break;
                    case OBS_MED_COVERAGE:
                        byFormat |= 8;
                        break;
                    case OBS_MAX_COVERAGE:
                        byFormat |= 16;
                        break;
                }

                if ((unDataAvailFlag & OBS_PREDICT_PHASE) != 0)
                    byFormat |= 64;
                if (bDopplerOn)
                    byFormat |= OBS_DOPPLER_VALUE;
                if ((unDataAvailFlag & OBS_MMT_VALUE) != 0)
                    byFormat |= OBS_MMT_VALUE;

                return byFormat;
            }
        }

        public override void Load(System.IO.Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }

    /// <summary>
    /// Height record built from the constructor values; in Save the last byte is 0 when bVertical
    /// is true and 1 otherwise.
    /// </summary>
    internal class AlrinorMdbMovingAntennaHeightRecord : AlrinorMdbRecord
    {
        public float fHeight;
        public bool bVertical;

        public AlrinorMdbMovingAntennaHeightRecord(float fH, bool bV)
        {
            fHeight = fH;
            bVertical = bV;
        }
        #region MdbRecord methods

        public override MdbRecordType Type
        {
            get { return MdbRecordType.MovingAntennaHeight; }
        }

        public override void Save(System.IO.Stream stm)
        {
            base.Save(stm);
            Write((byte)0);
            Write(fHeight);
            Write((byte)((bVertical) ? (byte)0 : (byte)1));
            FinalizeRecord();
        }

        #endregion MdbRecord methods

        public override void Load(System.IO.Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }

    /// <summary>
    /// Opening record of a store: Save stamps the GPS time at the moment of saving rather than a
    /// stored time, then the main and sub format versions and a table of record types.
    /// </summary>
    internal class AlrinorMdbHeaderRecord : AlrinorMdbRecord
    {
        #region Fields

        private const int MDB_NAME_OF_PREV_FILE_LENGTH = 64;

        public string m_strPreviousFile;

        #endregion Fields

        public override MdbRecordType Type
        {
            get { return MdbRecordType.Header; }
        }

        public override void Save(System.IO.Stream stm)
        {
            base.Save(stm);

            GNSSTime time = GNSSTime.Now();
            Write(time.unGPSweek);
            Write(time.ulGPSMilliSeconds);

            Write(MdbDataStorage.MDB_MAIN_VERSION);
            Write(MdbDataStorage.MDB_SUB_VERSION);
            // The record-type count is followed by one pair per type, the type's byte and then its
            // version constant.
            Write(MdbDataStorage.NUMBER_OF_RECORD_TYPES);
            Write((byte)MdbRecordType.Header);
            Write(MdbDataStorage.HEADER_REC_VERSION);
            Write((byte)MdbRecordType.Job);
            Write(MdbDataStorage.JOB_REC_VERSION);
            Write((byte)MdbRecordType.System);
            Write(MdbDataStorage.SYSTEM_REC_VERSION);
            Write((byte)MdbRecordType.AntennaType);
            Write(MdbDataStorage.ANTENNA_TYPE_REC_VERSION);
            Write((byte)MdbRecordType.MovingAntennaHeight);
            Write(MdbDataStorage.MOVING_ANTENNA_HEIGHT_REC_VERSION);
            Write((byte)MdbRecordType.DateTimePos);
            Write(MdbDataStorage.DATE_TIME_POS_REC_VERSION);
            Write((byte)MdbRecordType.Initialization);
            Write(MdbDataStorage.INITIALIZATION_REC_VERSION);
            Write((byte)MdbRecordType.Point);
            Write(MdbDataStorage.POINT_REC_VERSION);
            Write((byte)MdbRecordType.GPSEphemeris);
            Write(MdbDataStorage.GPS_EPHEMERIS_REC_VERSION);
            Write((byte)MdbRecordType.Observation);
            Write(MdbDataStorage.OBSERVATION_REC_VERSION);
            Write((byte)MdbRecordType.GPSAlmanac);
            Write(MdbDataStorage.GPS_ALMANAC_REC_VERSION);
            Write((byte)MdbRecordType.IonosphereUTC);
            Write(MdbDataStorage.IONOSPHERE_UTC_REC_VERSION);
            Write((byte)MdbRecordType.Page25_4);
            Write(MdbDataStorage.PAGE25_4_REC_VERSION);
            Write((byte)MdbRecordType.Page25_5);
            Write(MdbDataStorage.PAGE25_5_REC_VERSION);
            Write((byte)MdbRecordType.CanceledPoint);
            Write(MdbDataStorage.CANCELED_POINT_REC_VERSION);
            Write((byte)MdbRecordType.ObsLogRate);
            Write(MdbDataStorage.OBS_LOG_RATE_REC_VERSION);
            Write((byte)MdbRecordType.Survey);
            Write(MdbDataStorage.SURVEY_REC_VERSION);
            Write((byte)MdbRecordType.Interval);
            Write(MdbDataStorage.INTERVAL_REC_VERSION);
            Write((byte)MdbRecordType.GlonassAlmanac);
            Write(MdbDataStorage.GLONASS_ALMANAC_REC_VERSION);
            Write((byte)MdbRecordType.GlonassEphemeris);
            Write(MdbDataStorage.GLONASS_EPHEMERIS_REC_VERSION);
            Write((byte)MdbRecordType.GlonassClockInfo);
            Write(MdbDataStorage.GLONASS_CLOCK_INFO_REC_VERSION);

            Write(m_strPreviousFile, MDB_NAME_OF_PREV_FILE_LENGTH, Encoding.ASCII); // Name of previous file.

            FinalizeRecord();
        }


        public override void Load(System.IO.Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }

    /// <summary>
    /// Save calls only base.Save and FinalizeRecord, so any field this record needs must be written
    /// between those two calls.
    /// </summary>
    internal class AlrinorMdbDateTimePosRecord : AlrinorMdbRecord
    {
        #region MdbRecord methods

        public override MdbRecordType Type
        {
            get { return MdbRecordType.DateTimePos; }
        }

        public override void Save(System.IO.Stream stm)
        {
            base.Save(stm);

            FinalizeRecord();
        }
        #endregion MdbRecord methods

        public override void Load(System.IO.Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
