// Stand-in for OpenNETCF.Windows.Forms.SendKeys (Windows CE: keys typed into the window that has the focus).
// Plain text is typed into the focused text field of this process, where the desktop's SendKeys
// would need a window manager to find the active window; key codes ({ESC}, %, ^, +) go through
// the desktop framework's SendKeys.
using System.Windows.Forms;

namespace OpenNETCF.Windows.Forms
{
    public static class SendKeys
    {
        public static void Send(string keys)
        {
            TextBoxBase feld = Fokussiert() as TextBoxBase;
            if (feld != null && keys.IndexOfAny("{}%^+~()".ToCharArray()) < 0)
                feld.SelectedText = keys;
            else
                System.Windows.Forms.SendKeys.Send(keys);
        }

        private static Control Fokussiert()
        {
            foreach (Form f in Application.OpenForms)
            {
                Control c = f;
                while (c != null && !c.Focused)
                {
                    Control innen = null;
                    foreach (Control k in c.Controls) if (k.ContainsFocus) { innen = k; break; }
                    c = innen;
                }
                if (c != null) return c;
            }
            return null;
        }
    }
}
