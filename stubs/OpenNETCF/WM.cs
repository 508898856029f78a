// Stand-in for OpenNETCF.Win32.WM: the window message numbers the callers compare.
namespace OpenNETCF.Win32
{
    public enum WM
    {
        KEYDOWN = 0x0100,
        KEYUP = 0x0101
    }
}
