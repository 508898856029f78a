// Stand-in for OpenNETCF.Windows.Forms.KeyData: the virtual key code a keyboard hook reports.
namespace OpenNETCF.Windows.Forms
{
    public class KeyData
    {
        public KeyData(int keyCode) { KeyCode = keyCode; }

        public int KeyCode { get; private set; }
    }
}
