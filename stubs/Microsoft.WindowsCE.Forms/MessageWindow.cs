// Stand-in for Microsoft.WindowsCE.Forms.MessageWindow: a hidden window (a Windows Forms NativeWindow)
// whose messages reach the overridable WndProc; Hwnd is its handle.
using System;
using System.Windows.Forms;

namespace Microsoft.WindowsCE.Forms
{
    public class MessageWindow : IDisposable
    {
        private readonly Receiver _receiver;

        public MessageWindow()
        {
            _receiver = new Receiver(this);
            _receiver.CreateHandle(new CreateParams { Caption = "MessageWindow" });
        }

        public IntPtr Hwnd { get { return _receiver.Handle; } }

        protected virtual void WndProc(ref Message m) { }

        public void Dispose() { _receiver.DestroyHandle(); }

        private sealed class Receiver : NativeWindow
        {
            private readonly MessageWindow _owner;
            public Receiver(MessageWindow owner) { _owner = owner; }
            protected override void WndProc(ref System.Windows.Forms.Message m)
            {
                var ce = Message.Create(m.HWnd, m.Msg, m.WParam, m.LParam);
                _owner.WndProc(ref ce);
                m.Result = ce.Result;
                base.WndProc(ref m);
            }
        }
    }
}
