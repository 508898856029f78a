// Stand-in for Resco.Drawing (gradients, rounded rectangles, aliased circles) and the per-control
// GradientColor classes of the Resco MobileForms controls, painted with System.Drawing.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Resco.Drawing
{
    public enum FillDirection { Horizontal, BottomToTop, Fill_From_Left, ForwardDiagonal, LeftRight, LeftToRight, ToLeft, ToRight, TopToBottom, Vertical, VerticalLeftColor1 }
    public enum RoundedCornerStyles { All }

    /// <summary>Two- or four-colour gradient; the middle colours split the area at MiddleColor1/2 percent.</summary>
    public class GradientColor
    {
        public Color StartColor { get; set; }
        public Color MiddleColor1 { get; set; }
        public Color MiddleColor2 { get; set; }
        public Color EndColor { get; set; }
        public float MiddleValue1 { get; set; }
        public float MiddleValue2 { get; set; }
        /// <summary>True when the gradient paints along the height.</summary>
        public bool Vertical { get; set; }
        private object _fillDirection = FillDirection.Horizontal;

        public GradientColor() : this(Color.Transparent, Color.Transparent) { }
        public GradientColor(FillDirection fillDirection) : this() { FillDirection = fillDirection; }
        public GradientColor(Color startColor, Color endColor) : this(startColor, Color.Transparent, Color.Transparent, endColor, 50f, 50f) { }
        public GradientColor(Color startColor, Color endColor, FillDirection fillDirection) : this(startColor, endColor) { FillDirection = fillDirection; }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor) : this(startColor, middleColor1, middleColor2, endColor, 50f, 50f) { }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2)
        {
            StartColor = startColor; MiddleColor1 = middleColor1; MiddleColor2 = middleColor2; EndColor = endColor;
            MiddleValue1 = middleValue1; MiddleValue2 = middleValue2;
        }
        public GradientColor(Color startColor, Color middleColor1, Color middleColor2, Color endColor, float middleValue1, float middleValue2, FillDirection fillDirection)
            : this(startColor, middleColor1, middleColor2, endColor, middleValue1, middleValue2) { FillDirection = fillDirection; }

        public FillDirection FillDirection
        {
            get { return _fillDirection is FillDirection ? (FillDirection)_fillDirection : (Vertical ? FillDirection.Vertical : FillDirection.Horizontal); }
            set { SetDirection(value); }
        }

        /// <summary>Takes the direction of any of the per-control FillDirection enums.</summary>
        protected void SetDirection(Enum direction)
        {
            _fillDirection = direction;
            string n = direction.ToString();
            Vertical = n.Contains("Top") || n.Contains("Bottom") || n.Contains("Down") || n.Contains("Vertical") || n == "Center";
        }
        protected object Direction { get { return _fillDirection; } }

        /// <summary>False while no colour of the gradient is visible.</summary>
        public bool CanDraw
        {
            get { return StartColor.A != 0 || EndColor.A != 0 || MiddleColor1.A != 0 || MiddleColor2.A != 0; }
        }

        public void Draw(Graphics g, Rectangle r)
        {
            if (r.Width <= 0 || r.Height <= 0 || !CanDraw) return;
            bool four = MiddleColor1.A != 0 || MiddleColor2.A != 0;
            if (!four)
            {
                using (var b = new LinearGradientBrush(r, StartColor, EndColor, Vertical ? LinearGradientMode.Vertical : LinearGradientMode.Horizontal))
                    g.FillRectangle(b, r);
                return;
            }
            // Start->Middle1 over the first MiddleValue1 percent, Middle2->End over the rest.
            float p = Math.Max(1f, Math.Min(99f, MiddleValue1)) / 100f;
            Rectangle a, c;
            if (Vertical)
            {
                int h = (int)(r.Height * p);
                a = new Rectangle(r.X, r.Y, r.Width, Math.Max(1, h)); c = new Rectangle(r.X, r.Y + h, r.Width, Math.Max(1, r.Height - h));
            }
            else
            {
                int w = (int)(r.Width * p);
                a = new Rectangle(r.X, r.Y, Math.Max(1, w), r.Height); c = new Rectangle(r.X + w, r.Y, Math.Max(1, r.Width - w), r.Height);
            }
            var mode = Vertical ? LinearGradientMode.Vertical : LinearGradientMode.Horizontal;
            using (var b = new LinearGradientBrush(a, StartColor, MiddleColor1.A != 0 ? MiddleColor1 : EndColor, mode)) g.FillRectangle(b, a);
            using (var b = new LinearGradientBrush(c, MiddleColor2.A != 0 ? MiddleColor2 : StartColor, EndColor, mode)) g.FillRectangle(b, c);
        }
    }

    public static class GraphicsEx
    {
        public static void DrawGradient(Graphics g, GradientColor gradient, Rectangle rect)
        {
            if (gradient != null) gradient.Draw(g, rect);
        }

        public static void DrawVistaGradient(Graphics g, Color color, Rectangle rect, FillDirection direction)
        {
            var gc = new GradientColor(ControlPaint.Light(color), color, direction);
            gc.Draw(g, rect);
        }

        public static void FillRoundedRectangle(Graphics g, Color color, Rectangle rect, int radius, RoundedCornerStyles corners)
        {
            using (var path = RoundedPath(rect, radius))
            using (var b = new SolidBrush(color))
                g.FillPath(b, path);
        }

        public static void FillRoundedRectangle(Graphics g, Brush brush, Rectangle rect, int radius, RoundedCornerStyles corners)
        {
            using (var path = RoundedPath(rect, radius)) g.FillPath(brush, path);
        }

        internal static GraphicsPath RoundedPath(Rectangle r, int radius)
        {
            var path = new GraphicsPath();
            int d = Math.Max(1, Math.Min(radius * 2, Math.Min(r.Width, r.Height)));
            path.AddArc(r.X, r.Y, d, d, 180, 90);
            path.AddArc(r.Right - d, r.Y, d, d, 270, 90);
            path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90);
            path.AddArc(r.X, r.Bottom - d, d, d, 90, 90);
            path.CloseFigure();
            return path;
        }
    }

    internal static class ControlPaint
    {
        public static Color Light(Color c) { return System.Windows.Forms.ControlPaint.Light(c); }
    }

    public static class CircleDraw
    {
        public static void FillAliasedCircle(Graphics g, Point center, int radius, Color color, Color background, Rectangle clip)
        {
            var old = g.SmoothingMode; g.SmoothingMode = SmoothingMode.AntiAlias;
            using (var b = new SolidBrush(color)) g.FillEllipse(b, center.X - radius, center.Y - radius, radius * 2, radius * 2);
            g.SmoothingMode = old;
        }

        public static void DrawAliasedCircle(Graphics g, Point center, int radius, int width, Color color, Color background, Rectangle clip)
        {
            var old = g.SmoothingMode; g.SmoothingMode = SmoothingMode.AntiAlias;
            using (var p = new Pen(color, width)) g.DrawEllipse(p, center.X - radius, center.Y - radius, radius * 2, radius * 2);
            g.SmoothingMode = old;
        }
    }
}

namespace Resco.Controls
{
    /// <summary>Image list whose images the callers fill and read by index.</summary>
    public class ImageListEx : Component, ISupportInitialize
    {
        private readonly System.Windows.Forms.ImageList _list = new System.Windows.Forms.ImageList();
        public ImageListEx() { _list.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit; }
        public ImageListEx(IContainer container) : this() { container?.Add(this); }
        public System.Windows.Forms.ImageList.ImageCollection Images { get { return _list.Images; } }
        public Size ImageSize { get { return _list.ImageSize; } set { _list.ImageSize = new Size(Math.Min(256, value.Width), Math.Min(256, value.Height)); } }
        public SizeF AutoScaleDimensions { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
