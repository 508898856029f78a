// Stand-in for OpenNETCF.WindowsMobile.RadioState.
namespace OpenNETCF.WindowsMobile
{
    public enum RadioState
    {
        Off = 0,
        On = 1,
    }
}
