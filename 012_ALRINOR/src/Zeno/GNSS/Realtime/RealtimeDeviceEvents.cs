/*
 * Declares delegates for received correction data, given as a buffer with its length, and for
 * disconnection.
 */
namespace ALRINOR.Zeno.GNSS.Realtime
{
    internal abstract class RealtimeDeviceEvents
    {
        protected RealtimeDeviceEvents()
        {
        }

        public delegate void OnCorrectionDataReceivedEventHandler(byte[] Data, int DataLength);
        public delegate void OnDisconnectedEventHandler();
    }
}
