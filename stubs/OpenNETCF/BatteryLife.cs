// Stand-in for OpenNETCF.Windows.Forms.BatteryLife: a control that shows the battery charge of this
// machine (PowerStatus) as a bar with the percentage, refreshed by UpdateBatteryLife.
using System.Drawing;
using System.Windows.Forms;

namespace OpenNETCF.Windows.Forms
{
    public class BatteryLife : Control
    {
        private PowerStatus _status = new PowerStatus();

        public BatteryLife()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
        }

        public PowerStatus PowerStatus { get { return _status; } }

        public void UpdateBatteryLife()
        {
            _status = new PowerStatus();
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            int p = _status.BatteryLifePercent;
            var r = new Rectangle(0, 0, Width - 1, Height - 1);
            if (p >= 0 && p <= 100)
                using (var b = new SolidBrush(p < 20 ? Color.Red : Color.Green))
                    e.Graphics.FillRectangle(b, 1, 1, (Width - 2) * p / 100, Height - 2);
            e.Graphics.DrawRectangle(Pens.Gray, r);
            TextRenderer.DrawText(e.Graphics, p <= 100 ? p + "%" : "?", Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            base.OnPaint(e);
        }
    }
}
