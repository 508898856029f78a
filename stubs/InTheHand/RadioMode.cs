// Stand-in for InTheHand.Net.Bluetooth.RadioMode (32feet).
namespace InTheHand.Net.Bluetooth
{
    public enum RadioMode
    {
        PowerOff = 0,
        Connectable = 1,
        Discoverable = 2
    }
}
