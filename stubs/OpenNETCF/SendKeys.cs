// Stand-in for OpenNETCF.Windows.Forms.SendKeys (Windows CE: keys typed into the window that has the
// focus, whatever program owns it). Here the keys are pressed on the X display through XTEST, so they
// reach the focused window of any program. Text and {NAME} keys as the callers send them: {+},
// {ENTER}, {F1}…{F24}.
using System;
using System.Collections.Generic;

namespace OpenNETCF.Windows.Forms
{
    public static class SendKeys
    {
        private static IntPtr _anzeige;
        private static readonly Dictionary<string, string> _namen = new Dictionary<string, string> { { "ENTER", "Return" } };

        public static void Send(string keys)
        {
            if (_anzeige == IntPtr.Zero) _anzeige = X11.XOpenDisplay(null);
            byte umschalter = X11.XKeysymToKeycode(_anzeige, X11.XStringToKeysym("Shift_L"));
            for (int i = 0; i < keys.Length; i++)
            {
                string name = keys[i].ToString();
                if (keys[i] == '{')
                {
                    int ende = keys.IndexOf('}', i + 2);
                    name = keys.Substring(i + 1, ende - i - 1);
                    i = ende;
                }
                // One character is its own keysym ({+} is the plus sign), a longer name the key's name.
                IntPtr keysym = name.Length == 1 ? new IntPtr(name[0] < 0x100 ? name[0] : 0x1000000 | name[0])
                                                 : X11.XStringToKeysym(_namen.ContainsKey(name) ? _namen[name] : name);
                byte taste = X11.XKeysymToKeycode(_anzeige, keysym);
                // A character on the key's second level (capitals, '+', ':' …) needs Shift.
                bool umschalten = X11.XkbKeycodeToKeysym(_anzeige, taste, 0, 0) != keysym;
                if (umschalten) X11.XTestFakeKeyEvent(_anzeige, umschalter, true, IntPtr.Zero);
                X11.XTestFakeKeyEvent(_anzeige, taste, true, IntPtr.Zero);
                X11.XTestFakeKeyEvent(_anzeige, taste, false, IntPtr.Zero);
                if (umschalten) X11.XTestFakeKeyEvent(_anzeige, umschalter, false, IntPtr.Zero);
            }
            X11.XFlush(_anzeige);
        }
    }
}
