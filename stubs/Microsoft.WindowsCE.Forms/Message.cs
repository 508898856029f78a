// Stand-in for Microsoft.WindowsCE.Forms.Message: a window message as MessageWindow.WndProc gets it.
using System;

namespace Microsoft.WindowsCE.Forms
{
    public struct Message
    {
        public IntPtr HWnd { get; set; }
        public int Msg { get; set; }
        public IntPtr WParam { get; set; }
        public IntPtr LParam { get; set; }
        public IntPtr Result { get; set; }

        public static Message Create(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
        {
            return new Message { HWnd = hWnd, Msg = msg, WParam = wParam, LParam = lParam };
        }
    }
}
