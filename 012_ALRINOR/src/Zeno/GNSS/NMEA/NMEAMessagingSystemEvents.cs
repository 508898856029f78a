/*
 * Declares the delegate that hands each new NMEA message to listeners.
 */
namespace ALRINOR.Zeno.GNSS.NMEA
{
    internal abstract class NMEAMessagingSystemEvents
    {
        protected NMEAMessagingSystemEvents()
        {
        }

        public delegate void OnNewNMEAMessageEventHandler(INMEAMessage Message);
    }
}
