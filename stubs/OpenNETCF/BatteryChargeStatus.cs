// Stand-in for OpenNETCF.Windows.Forms.BatteryChargeStatus (Smart Device Framework): battery state flags.
namespace OpenNETCF.Windows.Forms
{
    public enum BatteryChargeStatus
    {
        High = 1,
        Low = 2,
        Critical = 4,
        Charging = 8,
        NoSystemBattery = 128,
        Unknown = 255
    }
}
