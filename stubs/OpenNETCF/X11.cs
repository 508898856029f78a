// Stand-in for the Windows CE calls behind OpenNETCF's KeyboardHook and SendKeys (a system-wide
// keyboard hook, keybd_event): here the keys of this machine's X display, through libX11 and libXtst
// (the RECORD extension sees the keys pressed, XTEST presses keys into the window that has the focus).
using System;
using System.Runtime.InteropServices;

namespace OpenNETCF.Windows.Forms
{
    internal static class X11
    {
        internal delegate void RecordCallback(IntPtr closure, IntPtr data);

        [DllImport("libX11.so.6")] internal static extern IntPtr XOpenDisplay(string name);
        [DllImport("libX11.so.6")] internal static extern int XFlush(IntPtr display);
        [DllImport("libX11.so.6")] internal static extern int XSync(IntPtr display, bool discard);
        [DllImport("libX11.so.6")] internal static extern IntPtr XStringToKeysym(string name);
        [DllImport("libX11.so.6")] internal static extern byte XKeysymToKeycode(IntPtr display, IntPtr keysym);
        [DllImport("libX11.so.6")] internal static extern IntPtr XkbKeycodeToKeysym(IntPtr display, byte keycode, int group, int level);
        [DllImport("libXtst.so.6")] internal static extern int XTestFakeKeyEvent(IntPtr display, uint keycode, bool press, IntPtr delay);
        [DllImport("libXtst.so.6")] internal static extern IntPtr XRecordAllocRange();
        [DllImport("libXtst.so.6")] internal static extern IntPtr XRecordCreateContext(IntPtr display, int flags, ref IntPtr clients, int nclients, ref IntPtr ranges, int nranges);
        [DllImport("libXtst.so.6")] internal static extern int XRecordEnableContext(IntPtr display, IntPtr context, RecordCallback callback, IntPtr closure);
        [DllImport("libXtst.so.6")] internal static extern void XRecordFreeData(IntPtr data);
    }
}
