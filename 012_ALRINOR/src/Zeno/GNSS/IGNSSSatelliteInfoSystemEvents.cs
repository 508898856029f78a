namespace ALRINOR.Zeno.GNSS
{
    namespace Devices
    {
        /// <summary>
        /// Interface providing access to satellite system events.
        /// </summary>
        interface IGNSSSatelliteInfoSystemEvents
        {
            /// <summary>
            /// Called when the number of tracked satellites changes.
            /// </summary>
            event GNSSSatelliteInfoSystemEvents.OnTrackedSatellitesChangedEventHandler OnTrackedSatellitesChanged;

            /// <summary>
            /// Called when the number of visible satellites changes.
            /// </summary>
            event GNSSSatelliteInfoSystemEvents.OnVisibleSatellitesChangedEventHandler OnVisibleSatellitesChanged;

            /// <summary>
            /// Fired when the number of used satellites changes.
            /// </summary>
            event GNSSSatelliteInfoSystemEvents.OnSatellitesInfoChangedEventHandler OnSatellitesInfoChanged;
        }
    }
}
