namespace ALRINOR.Zeno.GNSS
{
    #region Using directives.

    using System;
    using NMEA;

    #endregion

    /// <summary>
    /// Turns geodetic navigation messages into GGA sentences and raises OnNMEAMessage; all other
    /// message IDs are ignored.
    /// </summary>
    internal class SirfToNMEAConverter
    {
        #region Fields

        private static readonly log4net.ILog log =
            log4net.LogManager.GetLogger
            (System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        #endregion


        #region Delegates

        /// <summary>
        /// OnNMEAMessage - event handler.
        /// </summary>
        public delegate void OnNMEAMessageEventHandler(INMEAMessage msgNMEA);

        #endregion

        #region Events

        /// <summary>
        /// OnNMEAMessage - event handler.
        /// </summary>
        public event OnNMEAMessageEventHandler OnNMEAMessage;

        #endregion

        #region Public Methods

        /// <summary>
        /// Handle the new message.
        /// </summary>
        /// <remarks>
        /// Handle the new message received from the receiver.
        /// </remarks>
        /// <param name="msgSirf">SirfMessage object.</param>
        /// <exception cref="ArgumentNullException">if msgSirf is null</exception>
        /// <exception cref="ArgumentException">if argument type is invalid in any place or the value of
        /// the numeric value is out of range and/or the value is inconsistent with the internal structures of library internal data,
        /// e.g. ID in HandleMessage override does not match with the object type</exception>
        public void OnSirfMessage(SirfMessage msgSirf)
        {
            // The ID is compared before the cast, so only geodetic navigation data reaches the
            // cast to SirfMsg_GeodeticNavigationData. A null msgSirf throws here.
            if (SirfMessage.MsgType.GeodeticNavigationData == (SirfMessage.MsgType)msgSirf.ID)
            {
                SirfMsg_GeodeticNavigationData posmsg =
                    (SirfMsg_GeodeticNavigationData)msgSirf;

                GGAMessage nmeamsg = new GGAMessage();
                nmeamsg.HDOP = posmsg.HDOP;
                nmeamsg.PositionTime = posmsg.Time;
                nmeamsg.Latitude = posmsg.Latitude;
                nmeamsg.Longitude = posmsg.Longitude;
                // GGA height takes the orthometric height, and geoid undulation is sent
                // separately.
                nmeamsg.Height = posmsg.OthometricHeight;
                nmeamsg.GeoidUndulation = posmsg.GeoidUndulation;
                nmeamsg.NumUsedSatellites = posmsg.NumUsedSatellites;

                // Fix quality is derived as: invalid solution gives NoFix, valid without DGPS
                // corrections gives GPS, and valid with corrections gives DGPS.
                if (posmsg.IsSolutionValid() == false)
                {
                    nmeamsg.PositionSolution = NMEAPosSolutionType.NoFix;
                }
                else
                {
                    if (posmsg.IsDGPSCorrectionsApplied() == false)
                    {
                        nmeamsg.PositionSolution = NMEAPosSolutionType.GPS;
                    }
                    else
                    {
                        nmeamsg.PositionSolution = NMEAPosSolutionType.DGPS;
                    }
                }

                // Without subscribers the sentence is built and then dropped.
                if (OnNMEAMessage != null)
                {
                    OnNMEAMessage(nmeamsg);
                }
            }
        }

        #endregion

    }
}
