using System;
using System.Collections.Generic;

namespace ALRINOR.Zeno.GNSS.Utilities
{
    /// <summary>
    /// This is the implementation of the cycle slip detection and adjustment
    /// algorithm. It will not work properly with 
    /// corrected observations, because the code for the receiver was smoothed out which is required 
    /// for the algorithm.
    /// 
    /// It has to be assured, that only original observations are fed into the method!
    /// </summary>
    internal class CycleSlipDetector
    {
        #region constructors
        public CycleSlipDetector()
        {
        }
        #endregion
        #region private
        /// <summary>
        /// State kept for one satellite on one frequency between successive observations.
        /// </summary>
        internal class SatInfo
        {
            #region constructors
            public SatInfo()
            {
            }

            public SatInfo(byte SatID)
            {
                byPrnID = SatID;
            }
            #endregion
            #region public variables
            public byte byPrnID;
            public double m_dLastObsTime = double.NaN;
            public double dDiffToCode = double.NaN;
            public double dPhaseAdjustment = double.NaN;

            #endregion
        }
        #endregion
        #region public
        public void Reset()
        {
            m_dicSatInfo.Clear();
        }

        /// <summary>
        /// Changes obsData in place. It adds the accumulated integer phase adjustment and sets or
        /// clears the cycle-slip-unknown bit in the channel state. Any exception is swallowed, so a
        /// failed observation passes through unchanged.
        /// </summary>
        public void AdjustCycles(ref AlrinorMdbObservationRecord.ObsData obsData, GNSSTime obsTime)
        {
            try
            {
                // Observations without a valid phase or a valid PRN are left untouched.
                if ((obsData.unAvFlags & (ushort)RawData.MDBOrigObsAvFlags.ORIG_OBS_VALID_PHASE) == 0 ||
                    (obsData.unAvFlags & (ushort)RawData.MDBOrigObsAvFlags.ORIG_OBS_VALID_PRN) == 0)
                    return;

                if (FrequencyManager.IsSBASSatellite(obsData.byPrnID))
                    return;

                FrequencyType eFreqType = FrequencyManager.GetFrequencyType(obsData.ulChannelState);

                // get sat info
                SatInfo Sat = null;
                // The key packs the PRN into the high byte and the frequency type into the low
                // byte, so each frequency of a satellite has its own history. For example, PRN 5
                // with frequency type 2 gives key 0x0502.
                short sSatFreqCode = (short)((obsData.byPrnID << 8) | (int)eFreqType);
                if (!m_dicSatInfo.TryGetValue(sSatFreqCode, out Sat))
                {
                    Sat = new SatInfo(obsData.byPrnID);
                    m_dicSatInfo.Add(sSatFreqCode, Sat);
                }


				// retrieve frequency
				double dWaveLength = FrequencyManager.GetWaveLength(obsData);

                // calculate adjusted phase measurement in cycles
                double dPhase = obsData.dPhase;
                if (!double.IsNaN(Sat.dPhaseAdjustment))
                    dPhase = obsData.dPhase + Sat.dPhaseAdjustment;

                // calculate difference of range measurements in cycles
                double dAdjPhaseRangeDiff = obsData.dRange / dWaveLength - dPhase;

                // calculate time difference
                double dCurrObsTime = (double)obsTime.unGPSweek * CycleSlipDetector.SECONDS_PEER_WEEK + (double)obsTime.ulGPSMilliSeconds / 1000.0;

                // detect cycle slips
                bool bCycleSlipOccurred = false;
                if (double.IsNaN(Sat.dDiffToCode))
                {
                    // flag cycle-slip unkown
                    obsData.ulChannelState |= (uint)RawData.ChannelStateCodes.MDB_CHAN_STATE_CYCLESLIP_NOTKNOWN;
                }
                else
                {
                    // How far the code minus phase difference has moved since the previous
                    // observation.
                    double dLastAdjPhaseRangeDiff = Sat.dDiffToCode - dAdjPhaseRangeDiff;
                    // maximum allowed range difference deviation since the last observation
                    double dMaxRngDiffDeviation = double.IsNaN(Sat.m_dLastObsTime)
                                                ? 0
                                                : 6.0 * (dCurrObsTime - Sat.m_dLastObsTime);

                    if (dLastAdjPhaseRangeDiff > dMaxRngDiffDeviation
                       || dLastAdjPhaseRangeDiff < -dMaxRngDiffDeviation)
                    {
                        bCycleSlipOccurred = true;
                        // reset cycle slip occurred bit,
                        obsData.ulChannelState = obsData.ulChannelState &
                            ~(uint)RawData.ChannelStateCodes.MDB_CHAN_STATE_CYCLESLIP_NOTKNOWN;

                        log.Info(string.Format("Cycle slip on satellite {0} detected.", obsData.byPrnID));
                    }
                }

                // if cycle slip was detected or no adjacent observations available reset difference
                if (bCycleSlipOccurred || double.IsNaN(Sat.dDiffToCode))
                {
                    // After a slip or on the first observation, a new integer adjustment is taken,
                    // with the fractional part dropped by Floor, so the adjusted phase lines up
                    // with the code range again.
                    Sat.dDiffToCode = 0;
                    // calculate phase adjustment
                    Sat.dPhaseAdjustment = Math.Floor(obsData.dRange / dWaveLength - obsData.dPhase);
                }
                else
                {
                    Sat.dDiffToCode = dAdjPhaseRangeDiff;
                    obsData.ulChannelState = obsData.ulChannelState |
                        (uint)RawData.ChannelStateCodes.MDB_CHAN_STATE_CYCLESLIP_NOTKNOWN;
                }

                // The time is stored after the check so the next call measures its gap from this
                // observation.
                Sat.m_dLastObsTime = dCurrObsTime;


                // adjust phase
                obsData.dPhase += Sat.dPhaseAdjustment;

            }
            catch (Exception)
            {
            }
        }
        #endregion
        #region member variables
        private readonly static log4net.ILog log = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.Utilities.CycleSlipDetector");
        private const double SECONDS_PEER_WEEK = 604800.0;
        private Dictionary<short, SatInfo> m_dicSatInfo = new Dictionary<short, SatInfo>();
        #endregion
    }
}
