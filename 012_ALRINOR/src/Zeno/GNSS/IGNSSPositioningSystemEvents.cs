namespace ALRINOR.Zeno.GNSS
{
    namespace Devices
    {
        /// <summary>
        /// Used to access events of GNSS positioning used by rover applications.
        /// </summary>
        interface IGNSSPositioningSystemEvents
        {
            /// <summary>
            /// Fired when a new position is available.
            /// </summary>
            event GNSSPositioningSystemEvents.OnNewPositionEventHandler OnNewPosition;

            /// <summary>
            /// Fired when antenna height of GNSS position changes.
            /// </summary>
            event GNSSPositioningSystemEvents.OnAntennaHeightChangedEventHandler OnAntennaHeightChanged;

            /// <summary>
            /// Fired when GNSS position is lost.
            /// </summary>
            event GNSSPositioningSystemEvents.OnPositionLostEventHandler OnPositionLost;

            /// <summary>
            /// Fired when DOP values change.
            /// </summary>
            event GNSSPositioningSystemEvents.OnDOPValuesChangedEventHandler OnDOPValuesChanged;

            /// <summary>
            /// Fired when estimated horizontal position accuracy changes.
            /// </summary>
            event GNSSPositioningSystemEvents.OnPositionAccuracyChangedEventHandler OnPositionAccuracyChanged;

            /// <summary>
            /// Fired when GNSS solution type changes.
            /// </summary>
            event GNSSPositioningSystemEvents.OnPositionTypeChangedEventHandler OnPositionTypeChanged;
        }
    }
}
