/*
 * Holds the delegate signatures for GNSS device connection and antenna changes, satellite
 * visibility and tracking, positioning results and binary data logging. Each holder class is
 * abstract with a protected constructor, so it serves only as a scope for its nested delegate
 * types and cannot be created on its own.
 */
using System.Collections.Generic;
using ALRINOR.Zeno.CoordinateSystem;
using ALRINOR.Zeno.GNSS.NMEA;
using System.IO;

namespace ALRINOR.Zeno.GNSS.Devices
{
    #region Delegates
    internal abstract class GNSSDeviceEvents
    {
        protected GNSSDeviceEvents()
        {
        }

        public delegate void OnConnectEventHandler();
        public delegate void OnConnectedEventHandler();
        public delegate void OnDisconnectEventHandler();
        public delegate void OnDisconnectedEventHandler();
        public delegate void OnRoverAntennaChangedEventHandler();
        public delegate void OnReferenceAntennaChangedEventHandler();
    }

    internal abstract class GNSSSatelliteInfoSystemEvents
    {
        protected GNSSSatelliteInfoSystemEvents()
        {
        }

        /// <summary>
        /// Satellite counts arrive together with the GNSS system they belong to.
        /// </summary>
        public delegate void OnVisibleSatellitesChangedEventHandler(GNSSSystem System, int nNumSatellites);
        public delegate void OnTrackedSatellitesChangedEventHandler(GNSSSystem System, int nNumSatellites);
        public delegate void OnSatellitesInfoChangedEventHandler(IEnumerable<IGNSSSatelliteInfo> Satellites);
    }

    internal abstract class GNSSPositioningSystemEvents
    {
        protected GNSSPositioningSystemEvents()
        {
        }

        /// <summary>
        /// DOP values, positions, accuracy and solution type each have their own delegate, and
        /// position loss takes no argument.
        /// </summary>
        public delegate void OnDOPValuesChangedEventHandler(IGNSSPositionDOP DOPValues);
        public delegate void OnAntennaHeightChangedEventHandler(double AntennaHeight);
        public delegate void OnNewPositionEventHandler(IGNSSPosition NewPosition);
        public delegate void OnPositionAccuracyChangedEventHandler(double PositionAccuracy);
        public delegate void OnPositionLostEventHandler();
        public delegate void OnPositionTypeChangedEventHandler(GNSSSolutionType PositionType);
    }

    internal abstract class GNSSDataLoggingSystemEvents
    {
        protected GNSSDataLoggingSystemEvents()
        {
        }

	    /// <summary>
	    /// Each binary message is handed over as a Stream.
	    /// </summary>
	    public delegate void OnNewBinaryMessageEventHandler(Stream Msg);
    }

    #endregion
}
