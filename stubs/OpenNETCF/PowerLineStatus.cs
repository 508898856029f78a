// Stand-in for OpenNETCF.Windows.Forms.PowerLineStatus (Smart Device Framework): mains power state.
namespace OpenNETCF.Windows.Forms
{
    public enum PowerLineStatus
    {
        Offline = 0,
        Online = 1,
        Unknown = 255
    }
}
