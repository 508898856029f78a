// Stand-in for Microsoft.WindowsCE.Forms.HardwareKeys: the virtual-key codes of a device's application buttons.
namespace Microsoft.WindowsCE.Forms
{
    public enum HardwareKeys
    {
        None = 0,
        ApplicationKey1 = 0xC1,
        ApplicationKey2 = 0xC2,
        ApplicationKey3 = 0xC3,
        ApplicationKey4 = 0xC4,
        ApplicationKey5 = 0xC5,
        ApplicationKey6 = 0xC6
    }
}
