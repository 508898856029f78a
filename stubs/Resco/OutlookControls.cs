// Stand-in for Resco.Controls.OutlookControls.ImageButton: an owner-drawn Windows Forms button that
// paints its gradient, image and text, shows pressed/focused colours, raises Click on mouse and on
// Enter/Space, and keeps a Checked state (CheckStateChanged) for push/pull buttons.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Resco.Controls.OutlookControls
{
    public class ImageButton : Control, System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        public enum ButtonType { Outlook, AppearanceBorder, Flat, Gradient, GradientContent, NoButton, ProgramWindow, PushPull, TextOnly, Transparent, TransparentContent, UpDown }

        private bool _pressed, _checked;
        private GradientColor _gradientColors;

        public ImageButton()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable | ControlStyles.SupportsTransparentBackColor, true);
            BackColor = SystemColors.Control;
        }

        public event EventHandler CheckStateChanged;

        public Image ImageDefault { get; set; }
        public Image ImageVgaDefault { get; set; }
        public Image ImagePressed { get; set; }
        public bool StretchImage { get; set; }
        public Size MaxStretchImageSize { get; set; }
        public Alignment ImageAlignment { get; set; } = Alignment.MiddleCenter;
        public Alignment TextAlignment { get; set; } = Alignment.MiddleCenter;
        public Point TextLocation { get; set; } = new Point(-1, -1);
        public ButtonType ButtonStyle { get; set; } = ButtonType.Gradient;
        public RescoBorderStyle BorderStyle { get; set; } = RescoBorderStyle.Single;
        public Color BorderColor { get; set; } = Color.Black;
        public int BorderSize { get; set; } = 1;
        public Color FocusedBackColor { get; set; } = Color.Empty;
        public Color PressedBackColor { get; set; } = Color.Empty;
        public Color PressedForeColor { get; set; } = Color.Empty;
        public Color PressedBorderColor { get; set; } = Color.Empty;
        public GradientColor GradientColors { get { return _gradientColors; } set { _gradientColors = value; Invalidate(); } }
        public GradientColor GradientColorsPressed { get; set; }
        public Size VistaButtonInflate { get; set; }
        public Color DisabledForeColor { get; set; } = SystemColors.GrayText;
        public Color FocusedBorderColor { get; set; } = Color.Empty;
        /// <summary>Top-left of the image; -1 in a coordinate means placed by ImageAlignment.</summary>
        public Point ImageLocation { get; set; } = new Point(-1, -1);
        public bool WordWrap { get; set; }
        public int BorderCornerSize { get; set; }
        public bool AutoTransparent { get; set; }
        public new bool Focused { get { return base.Focused; } }

        public bool Checked
        {
            get { return _checked; }
            set { if (_checked == value) return; _checked = value; Invalidate(); if (CheckStateChanged != null) CheckStateChanged(this, EventArgs.Empty); }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left) { _pressed = true; Focus(); Invalidate(); }
            base.OnMouseDown(e);
        }
        protected override void OnMouseUp(MouseEventArgs e)
        {
            bool was = _pressed;
            _pressed = false; Invalidate();
            if (was && ButtonStyle == ButtonType.PushPull) Checked = !Checked;
            base.OnMouseUp(e);
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (!e.Handled && (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Space) && Enabled)
            {
                if (ButtonStyle == ButtonType.PushPull) Checked = !Checked;
                OnClick(EventArgs.Empty); e.Handled = true;
            }
        }
        protected override bool IsInputKey(Keys keyData) { return (keyData & Keys.KeyCode) == Keys.Enter || base.IsInputKey(keyData); }
        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
        protected override void OnEnabledChanged(EventArgs e) { base.OnEnabledChanged(e); Invalidate(); }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }

        /// <summary>Places image or text by its alignment, a margin (a quarter of the font's height) off the edges.</summary>
        private RectangleF Place(Rectangle area, SizeF size, Alignment a)
        {
            string n = a.ToString();
            int m = Math.Max(2, Font.Height / 4);
            float x = n.Contains("Left") || n == "Near" ? area.X + m : n.Contains("Right") || n == "Far" ? area.Right - size.Width - m : area.X + (area.Width - size.Width) / 2;
            float y = n.StartsWith("Top") ? area.Y + m : n.StartsWith("Bottom") ? area.Bottom - size.Height - m : area.Y + (area.Height - size.Height) / 2;
            return new RectangleF(x, y, size.Width, size.Height);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            var r = ClientRectangle;
            bool down = _pressed || _checked;
            Color back = down && !PressedBackColor.IsEmpty ? PressedBackColor : Focused && !FocusedBackColor.IsEmpty ? FocusedBackColor : BackColor;
            if (back.A != 0) using (var b = new SolidBrush(back)) g.FillRectangle(b, r);
            var grad = down && GradientColorsPressed != null && GradientColorsPressed.CanDraw ? GradientColorsPressed : GradientColors;
            if (grad != null && grad.CanDraw && ButtonStyle != ButtonType.TextOnly && ButtonStyle != ButtonType.Transparent) grad.Draw(g, r);

            var img = ImageDefault ?? ImageVgaDefault;
            if (down && ImagePressed != null) img = ImagePressed;
            RectangleF imgRect = RectangleF.Empty;
            if (img != null)
            {
                SizeF sz = img.Size;
                if (StretchImage || !MaxStretchImageSize.IsEmpty && (sz.Width > MaxStretchImageSize.Width || sz.Height > MaxStretchImageSize.Height))
                {
                    var max = MaxStretchImageSize.IsEmpty ? new Size(r.Height - 4, r.Height - 4) : MaxStretchImageSize;
                    float f = Math.Min(max.Width / sz.Width, max.Height / sz.Height);
                    sz = new SizeF(sz.Width * f, sz.Height * f);
                }
                imgRect = Place(r, sz, ImageAlignment);
                if (ImageLocation.X >= 0) imgRect.X = ImageLocation.X;
                if (ImageLocation.Y >= 0) imgRect.Y = ImageLocation.Y;
                if (Enabled) g.DrawImage(img, imgRect);
                else System.Windows.Forms.ControlPaint.DrawImageDisabled(g, img, (int)imgRect.X, (int)imgRect.Y, back);
            }
            if (!string.IsNullOrEmpty(Text))
            {
                Color fore = !Enabled ? DisabledForeColor : down && !PressedForeColor.IsEmpty ? PressedForeColor : ForeColor;
                var ts = g.MeasureString(Text, Font);
                RectangleF tr;
                if (TextLocation.X >= 0) tr = new RectangleF(TextLocation.X, TextLocation.Y >= 0 ? TextLocation.Y : (r.Height - ts.Height) / 2, ts.Width, ts.Height);
                else
                {
                    var area = r;
                    if (!imgRect.IsEmpty && ImageAlignment.ToString().Contains("Left")) area = new Rectangle((int)imgRect.Right, r.Y, Math.Max(0, r.Right - (int)imgRect.Right), r.Height);
                    else if (!imgRect.IsEmpty && ImageAlignment.ToString().Contains("Right")) area = new Rectangle(r.X, r.Y, Math.Max(0, (int)imgRect.Left - r.X), r.Height);
                    else if (!imgRect.IsEmpty && ImageAlignment.ToString().StartsWith("Top")) area = new Rectangle(r.X, (int)imgRect.Bottom, r.Width, Math.Max(0, r.Bottom - (int)imgRect.Bottom));
                    tr = Place(area, ts, TextAlignment);
                }
                if (WordWrap && TextLocation.X < 0) tr = new RectangleF(r.X + 2, r.Y, r.Width - 4, r.Height);
                using (var sf = new StringFormat { Alignment = WordWrap ? StringAlignment.Center : StringAlignment.Near, LineAlignment = WordWrap ? StringAlignment.Center : StringAlignment.Near })
                using (var b = new SolidBrush(fore)) g.DrawString(Text, Font, b, tr, sf);
            }
            if (BorderStyle != RescoBorderStyle.None && ButtonStyle != ButtonType.NoButton)
            {
                Color bc = down && !PressedBorderColor.IsEmpty ? PressedBorderColor : Focused && !FocusedBorderColor.IsEmpty ? FocusedBorderColor : BorderColor;
                using (var p = new Pen(bc, Math.Max(1, BorderSize))) g.DrawRectangle(p, 0, 0, r.Width - 1, r.Height - 1);
            }
            if (Focused) System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(r, -2, -2));
            base.OnPaint(e);
        }
    }
}
