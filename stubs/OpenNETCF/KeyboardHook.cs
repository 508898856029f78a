// Stand-in for OpenNETCF.Windows.Forms.KeyboardHook (a Windows CE system-wide keyboard hook).
// Here it sees the keys pressed on the whole X display, whatever window has the focus (X11's RECORD
// extension, which leaves them to the focused program), and raises KeyDetected for each of them on
// the thread that enabled it, with the key's virtual key code (F1-F24, letters, digits; others 0).
using System;
using System.Runtime.InteropServices;
using System.Threading;
using OpenNETCF.Win32;

namespace OpenNETCF.Windows.Forms
{
    public delegate void KeyHookEventHandler(WM keyMessage, KeyData keyData);

    public class KeyboardHook
    {
        private bool _enabled;
        private Thread _aufnahme;
        private SynchronizationContext _aufrufer;
        private IntPtr _anzeige;
        private X11.RecordCallback _rückruf;

        public event KeyHookEventHandler KeyDetected;

        public bool Enabled
        {
            get { return _enabled; }
            set
            {
                _enabled = value;
                if (!value || _aufnahme != null) return;
                _aufrufer = SynchronizationContext.Current ?? new SynchronizationContext();
                _anzeige = X11.XOpenDisplay(null);
                _rückruf = Erhalten;
                _aufnahme = new Thread(Aufnehmen) { IsBackground = true };
                _aufnahme.Start();
            }
        }

        private void Aufnehmen()
        {
            IntPtr bereich = X11.XRecordAllocRange();
            Marshal.WriteByte(bereich, 18, 2); // device_events: KeyPress …
            Marshal.WriteByte(bereich, 19, 3); // … to KeyRelease
            IntPtr alleClients = new IntPtr(3);
            IntPtr kontext = X11.XRecordCreateContext(_anzeige, 0, ref alleClients, 1, ref bereich, 1);
            X11.XSync(_anzeige, false);
            // The recorded data come on a second connection, which this call keeps reading.
            X11.XRecordEnableContext(X11.XOpenDisplay(null), kontext, _rückruf, IntPtr.Zero);
        }

        private void Erhalten(IntPtr closure, IntPtr daten)
        {
            // XRecordInterceptData: category after id_base, server_time and client_seq; data after client_swapped.
            IntPtr ereignis = Marshal.ReadIntPtr(daten, IntPtr.Size * 3 + 8);
            if (_enabled && Marshal.ReadInt32(daten, IntPtr.Size * 3) == 0 && ereignis != IntPtr.Zero)
            {
                WM nachricht = Marshal.ReadByte(ereignis) == 2 ? WM.KEYDOWN : WM.KEYUP;
                long keysym = X11.XkbKeycodeToKeysym(_anzeige, Marshal.ReadByte(ereignis, 1), 0, 0).ToInt64();
                int code = keysym >= 0xFFBE && keysym <= 0xFFD5 ? 0x70 + (int)(keysym - 0xFFBE)
                    : keysym >= 'a' && keysym <= 'z' ? (int)keysym - 0x20 : keysym >= '0' && keysym <= '9' ? (int)keysym : 0;
                _aufrufer.Post(delegate { if (KeyDetected != null) KeyDetected(nachricht, new KeyData(code)); }, null);
            }
            X11.XRecordFreeData(daten);
        }
    }
}
