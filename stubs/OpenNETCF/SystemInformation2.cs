// Stand-in for OpenNETCF.Windows.Forms.SystemInformation2 (Smart Device Framework): system facts of this machine.
namespace OpenNETCF.Windows.Forms
{
    public static class SystemInformation2
    {
        public static PowerStatus PowerStatus
        {
            get { return new PowerStatus(); }
        }
    }
}
