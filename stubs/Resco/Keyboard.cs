// Stand-in for Resco.Controls.Keyboard: CustomKeyboard paints the keys of its active Layout, raises
// KeyboardKeyUp for a tapped key and, unless a handler set Handled, types the key into the focused
// control of its form (text into a text box at the caret, virtual keys such as Back/Enter/Tab as keys).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Resco.Controls.Keyboard
{
    public class KeyDescriptor
    {
        public enum KeyDataSource { UnicodeChar, VirtualKey }
        public string Name { get; set; }
        public string Text { get; set; } = "";
        public string KeyText { get; set; } = "";
        public Keys Keys { get; set; }
        public KeyDataSource KeyValueSource { get; set; }
        public Rectangle Bounds { get; set; }
        public Font Font { get; set; } = Control.DefaultFont;
        public Color BackColor { get; set; } = SystemColors.Control;
        public Color ForeColor { get; set; } = SystemColors.ControlText;
        public Color SelectedBackColor { get; set; } = SystemColors.Highlight;
        public Color SelectedForeColor { get; set; } = SystemColors.HighlightText;
        public GradientColor GradientBackColor { get; set; }
        public Alignment TextAlignment { get; set; }
        public bool Enabled { get; set; } = true;
    }

    public class Layout
    {
        public string Name { get; set; }
        public List<KeyDescriptor> KeyDescriptors { get; } = new List<KeyDescriptor>();
        public int Width { get; set; }
        public int Height { get; set; }
        public SkinType UseSkin { get; set; }
    }

    public class KeyPressedEventArgs : EventArgs
    {
        public KeyPressedEventArgs(KeyDescriptor key) { Key = key; }
        public KeyDescriptor Key { get; private set; }
        public bool Handled { get; set; }
    }
    public delegate void KeyPressedEventHandler(object sender, KeyPressedEventArgs e);

    public class CustomKeyboard : Control, System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private int _active;
        private KeyDescriptor _pressed;

        public CustomKeyboard()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.Selectable, false);
            TabStop = false;
        }

        public List<Layout> KeyboardLayouts { get; } = new List<Layout>();
        public bool AutoCorrectForVgaDevice { get; set; }
        public event KeyPressedEventHandler KeyboardKeyDown;
        public event KeyPressedEventHandler KeyboardKeyUp;

        public int ActiveLayoutIndex
        {
            get { return _active; }
            set { if (value >= 0 && value < Math.Max(1, KeyboardLayouts.Count)) { _active = value; Invalidate(); } }
        }

        private Layout Active { get { return _active < KeyboardLayouts.Count ? KeyboardLayouts[_active] : null; } }

        /// <summary>The keyboard is as large as its active layout says (Width, Height), where the layout gives a size.</summary>
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            var l = Active;
            if (l != null && l.Width > 0 && l.Height > 0) { width = l.Width; height = l.Height; }
            base.SetBoundsCore(x, y, width, height, specified);
        }

        /// <summary>Key bounds scaled from the layout size to the control size.</summary>
        private Rectangle Scaled(Layout l, Rectangle r)
        {
            float fx = l.Width > 0 ? ClientSize.Width / (float)l.Width : 1f, fy = l.Height > 0 ? ClientSize.Height / (float)l.Height : 1f;
            return new Rectangle((int)(r.X * fx), (int)(r.Y * fy), (int)(r.Width * fx), (int)(r.Height * fy));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var l = Active;
            if (l == null) return;
            var g = e.Graphics;
            foreach (var k in l.KeyDescriptors)
            {
                var r = Scaled(l, k.Bounds);
                bool sel = k == _pressed;
                if (!sel && k.GradientBackColor != null && k.GradientBackColor.CanDraw && l.UseSkin != SkinType.Complete) k.GradientBackColor.Draw(g, r);
                else using (var b = new SolidBrush(sel ? k.SelectedBackColor : k.BackColor)) g.FillRectangle(b, r);
                g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width - 1, r.Height - 1);
                TextRenderer.DrawText(g, k.Text, k.Font ?? Font, r, !k.Enabled ? SystemColors.GrayText : sel ? k.SelectedForeColor : k.ForeColor,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.NoPrefix);
            }
            base.OnPaint(e);
        }

        private KeyDescriptor KeyAt(Point p)
        {
            var l = Active;
            if (l == null) return null;
            foreach (var k in l.KeyDescriptors) if (k.Enabled && Scaled(l, k.Bounds).Contains(p)) return k;
            return null;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            _pressed = KeyAt(e.Location);
            if (_pressed == null) return;
            Invalidate();
            if (KeyboardKeyDown != null) KeyboardKeyDown(this, new KeyPressedEventArgs(_pressed));
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            var k = _pressed;
            _pressed = null;
            Invalidate();
            if (k != null && KeyAt(e.Location) == k) PressKey(k);
        }

        /// <summary>Raises KeyboardKeyUp for the key and types it unless a handler took it.</summary>
        public void PressKey(KeyDescriptor key)
        {
            var args = new KeyPressedEventArgs(key);
            if (KeyboardKeyUp != null) KeyboardKeyUp(this, args);
            if (!args.Handled) TypeKey(key);
        }

        private Control FocusedControl()
        {
            var f = FindForm();
            Control c = f != null ? f.ActiveControl : null;
            while (c is ContainerControl && ((ContainerControl)c).ActiveControl != null) c = ((ContainerControl)c).ActiveControl;
            return c;
        }

        private void TypeKey(KeyDescriptor key)
        {
            var target = FocusedControl();
            var tb = target as TextBoxBase;
            if (key.KeyValueSource == KeyDescriptor.KeyDataSource.UnicodeChar && !string.IsNullOrEmpty(key.KeyText))
            {
                if (tb != null && !tb.ReadOnly) { tb.SelectedText = key.KeyText; return; }
                if (target != null) SendKeys.SendWait(Escape(key.KeyText));
                return;
            }
            Keys k = key.Keys;
            if (tb != null && !tb.ReadOnly)
            {
                if (k == Keys.Back)
                {
                    if (tb.SelectionLength > 0) tb.SelectedText = "";
                    else if (tb.SelectionStart > 0) { int s = tb.SelectionStart; tb.Text = tb.Text.Remove(s - 1, 1); tb.SelectionStart = s - 1; }
                    return;
                }
                if (k == Keys.Space) { tb.SelectedText = " "; return; }
                if (k == Keys.Left) { if (tb.SelectionStart > 0) tb.SelectionStart--; tb.SelectionLength = 0; return; }
                if (k == Keys.Right) { if (tb.SelectionStart < tb.TextLength) tb.SelectionStart++; tb.SelectionLength = 0; return; }
            }
            string code = k == Keys.Back ? "{BACKSPACE}" : k == Keys.Enter ? "{ENTER}" : k == Keys.Tab ? "{TAB}" : k == Keys.Space ? " " : k == Keys.Left ? "{LEFT}" : k == Keys.Right ? "{RIGHT}" : k == Keys.Delete ? "{DEL}" : null;
            if (code != null && target != null) SendKeys.SendWait(code);
        }

        private static string Escape(string s)
        {
            var sb = new System.Text.StringBuilder();
            foreach (char c in s) { if ("+^%~(){}[]".IndexOf(c) >= 0) sb.Append('{').Append(c).Append('}'); else sb.Append(c); }
            return sb.ToString();
        }
    }
}
