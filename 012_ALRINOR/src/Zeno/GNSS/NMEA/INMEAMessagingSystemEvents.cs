namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Representes the interface to retrieve NMEA messages.
    /// </summary>
    interface INMEAMessagingSystemEvents
    {
        /// <summary>
        /// Fired when a new NMEA message is received.
        /// </summary>
        event NMEAMessagingSystemEvents.OnNewNMEAMessageEventHandler OnNewNMEAMessage;
    }
}
