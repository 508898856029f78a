// Stand-in for OpenNETCF.Windows.Forms.KeyboardHook (a Windows CE system-wide keyboard hook).
// Here it filters the key messages that reach this application's message loop and raises
// KeyDetected for each of them.
using System.Windows.Forms;
using OpenNETCF.Win32;

namespace OpenNETCF.Windows.Forms
{
    public delegate void KeyHookEventHandler(WM keyMessage, KeyData keyData);

    public class KeyboardHook : IMessageFilter
    {
        private bool _enabled;

        public event KeyHookEventHandler KeyDetected;

        public bool Enabled
        {
            get { return _enabled; }
            set
            {
                if (value == _enabled) return;
                _enabled = value;
                if (value) Application.AddMessageFilter(this); else Application.RemoveMessageFilter(this);
            }
        }

        public bool PreFilterMessage(ref Message m)
        {
            if (_enabled && (m.Msg == (int)WM.KEYDOWN || m.Msg == (int)WM.KEYUP) && KeyDetected != null)
                KeyDetected((WM)m.Msg, new KeyData((int)m.WParam.ToInt64()));
            return false;
        }
    }
}
