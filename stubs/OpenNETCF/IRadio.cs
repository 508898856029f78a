// Stand-in for OpenNETCF.WindowsMobile.IRadio: a radio of the device (phone, WiFi, Bluetooth) that can be switched.
namespace OpenNETCF.WindowsMobile
{
    public interface IRadio
    {
        RadioState RadioState { get; set; }
    }
}
