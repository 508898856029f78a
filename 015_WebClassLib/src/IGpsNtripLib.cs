/*
 * The NTRIP client a caller drives. gpsNtripInfo holds the session settings, and received data and
 * state changes come back through the events.
 */
namespace WebClassLib
{
    public interface IGpsNtripLib
    {
        GpsNtripInfo gpsNtripInfo { get; set; }
        event GpsNtripDataReceivedEventHandler GpsNtripDataReceived;
        event GpsNtripStateChangedEventHandler GpsNtripStateChanged;
        void SendGetLogin();
        void SendMsg(string data);
        void DisConnect();
    }
}
