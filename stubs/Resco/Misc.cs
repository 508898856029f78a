// Stand-in for Resco.Controls.ProgressBar, Resco.Controls.NumericUpDown and Resco.Controls.RichTextBox:
// an owner-drawn progress bar (value bar, optional text, marquee), the Windows Forms NumericUpDown and
// RichTextBox under the Resco names.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Resco.Controls.ProgressBar
{
    public class MarginPadding
    {
        public MarginPadding(int left, int top, int right, int bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
        public int Left { get; set; }
        public int Top { get; set; }
        public int Right { get; set; }
        public int Bottom { get; set; }
    }

    public class ProgressBar : Control, System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private int _value, _max = 100, _min;
        private readonly Timer _marquee = new Timer { Interval = 100 };
        private int _marqueePos;
        public ProgressBar()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            _marquee.Tick += (s, e) => { _marqueePos = (_marqueePos + 5) % Math.Max(1, Width); Invalidate(); };
        }
        public int Value { get { return _value; } set { _value = Math.Max(_min, Math.Min(_max, value)); Invalidate(); } }
        public int Maximum { get { return _max; } set { _max = value; if (_value > value) _value = value; Invalidate(); } }
        public int Minimum { get { return _min; } set { _min = value; if (_value < value) _value = value; Invalidate(); } }
        public Color BarColor { get; set; } = Color.SteelBlue;
        public GradientColor BarGradientColor { get; set; }
        public MarginPadding BarMargins { get; set; } = new MarginPadding(0, 0, 0, 0);
        public Color BackgroundColor { get { return BackColor; } set { BackColor = value; } }
        public ProgressBarBorderStyle BorderStyle { get; set; }
        public int BarBlockWidth { get; set; }
        public bool ShowText { get; set; }
        public int MarqueeBlockCount { get; set; } = 5;
        public int MarqueeWidth { get; set; } = 20;
        public Color BorderColor { get; set; } = SystemColors.ControlDark;
        public void StartMarquee() { _marquee.Enabled = true; }
        public void StopMarquee() { _marquee.Enabled = false; Invalidate(); }
        public ProgressBarMarqueeStyle MarqueeStyle { get; set; }
        private ProgressBarBarStyle _style = ProgressBarBarStyle.Normal;
        public ProgressBarBarStyle BarStyle
        {
            get { return _style; }
            set { _style = value; _marquee.Enabled = value == ProgressBarBarStyle.Marquee && Visible; Invalidate(); }
        }
        protected override void OnVisibleChanged(EventArgs e) { base.OnVisibleChanged(e); _marquee.Enabled = _style == ProgressBarBarStyle.Marquee && Visible; }
        protected override void Dispose(bool disposing) { if (disposing) _marquee.Dispose(); base.Dispose(disposing); }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            var m = BarMargins ?? new MarginPadding(0, 0, 0, 0);
            var inner = new Rectangle(m.Left, m.Top, Math.Max(0, Width - m.Left - m.Right), Math.Max(0, Height - m.Top - m.Bottom));
            Rectangle bar;
            if (_style == ProgressBarBarStyle.Marquee) bar = new Rectangle(inner.X + _marqueePos, inner.Y, Math.Max(4, MarqueeWidth), inner.Height);
            else bar = new Rectangle(inner.X, inner.Y, _max > _min ? (int)((long)inner.Width * (_value - _min) / (_max - _min)) : 0, inner.Height);
            if (bar.Width > 0)
            {
                if (BarGradientColor != null && BarGradientColor.CanDraw) BarGradientColor.Draw(g, bar);
                else using (var b = new SolidBrush(BarColor)) g.FillRectangle(b, bar);
            }
            if (ShowText && !string.IsNullOrEmpty(Text)) TextRenderer.DrawText(g, Text, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            if (BorderStyle != ProgressBarBorderStyle.None) using (var p = new Pen(BorderColor)) g.DrawRectangle(p, 0, 0, Width - 1, Height - 1);
            base.OnPaint(e);
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
    }
}

namespace Resco.Controls.NumericUpDown
{
    public class NumericUpDown : System.Windows.Forms.NumericUpDown { }
}

namespace Resco.Controls.RichTextBox
{
    public class RichTextBox : System.Windows.Forms.RichTextBox
    {
        public new float ZoomFactor { get { return _zoom; } set { _zoom = value; try { base.ZoomFactor = value; } catch (Exception) { } } }
        private float _zoom = 1f;
        /// <summary>When set, the text cannot be selected (a click only scrolls).</summary>
        public bool DisableSelection { get; set; }
        protected override void OnSelectionChanged(System.EventArgs e) { if (DisableSelection && SelectionLength > 0) SelectionLength = 0; base.OnSelectionChanged(e); }
    }
}
