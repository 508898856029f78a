// Stand-in for OpenNETCF.Windows.Forms.SendKeys (Windows CE: keys typed into the window that has the
// focus, whatever program owns it). Here the keys are pressed on the X display through XTEST, so they
// reach the focused window of any program. Text, {NAME} keys ({TAB}, {ENTER}, {ESC}, {F2}) and the
// prefixes + (Shift), ^ (Ctrl) and % (Alt) for the next key.
using System;
using System.Collections.Generic;

namespace OpenNETCF.Windows.Forms
{
    public static class SendKeys
    {
        private static IntPtr _anzeige;
        private static readonly Dictionary<string, string> _namen = new Dictionary<string, string> { { "ENTER", "Return" }, { "TAB", "Tab" }, { "ESC", "Escape" }, { "+", "Shift_L" }, { "^", "Control_L" }, { "%", "Alt_L" } };

        public static void Send(string keys)
        {
            if (_anzeige == IntPtr.Zero) _anzeige = X11.XOpenDisplay(null);
            List<byte> umschalter = new List<byte>();
            for (int i = 0; i < keys.Length; i++)
            {
                if ("+^%".IndexOf(keys[i]) >= 0) { umschalter.Add(Taste(keys[i].ToString())); continue; }
                IntPtr keysym = new IntPtr(keys[i] < 0x100 ? keys[i] : 0x1000000 | keys[i]);
                if (keys[i] == '{')
                {
                    int ende = keys.IndexOf('}', i + 2);
                    string name = keys.Substring(i + 1, ende - i - 1);
                    keysym = X11.XStringToKeysym(_namen.ContainsKey(name) ? _namen[name] : name);
                    i = ende;
                }
                byte taste = X11.XKeysymToKeycode(_anzeige, keysym);
                // A character on the key's second level (capitals, ':' …) needs Shift.
                if (X11.XkbKeycodeToKeysym(_anzeige, taste, 0, 0) != keysym) umschalter.Add(Taste("+"));
                foreach (byte u in umschalter) X11.XTestFakeKeyEvent(_anzeige, u, true, IntPtr.Zero);
                X11.XTestFakeKeyEvent(_anzeige, taste, true, IntPtr.Zero);
                X11.XTestFakeKeyEvent(_anzeige, taste, false, IntPtr.Zero);
                foreach (byte u in umschalter) X11.XTestFakeKeyEvent(_anzeige, u, false, IntPtr.Zero);
                umschalter.Clear();
            }
            X11.XFlush(_anzeige);
        }

        private static byte Taste(string vorsatz)
        {
            return X11.XKeysymToKeycode(_anzeige, X11.XStringToKeysym(_namen[vorsatz]));
        }
    }
}
