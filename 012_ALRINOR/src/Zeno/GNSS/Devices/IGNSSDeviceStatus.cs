using ALRINOR.Zeno.GNSS.Realtime;

namespace ALRINOR.Zeno.GNSS.Devices
{
    /// <summary>
    /// Interface represents state & status information about GNSS device.
    /// </summary>
    interface IGNSSDeviceStatus
    {
        /// <summary>
        /// Returns the battery state of a connected battery in a device.
        /// </summary>
        byte BatteryState { get; }
    }
}
