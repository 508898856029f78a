/*
 * A user control that pairs a caption with a numeric spin box for an angle in degrees, shown to
 * one decimal place. AngleValue converts between the box's decimal and a double.
 */
using System;
using System.Windows.Forms;

namespace ALRINOR.Zeno.Components
{
    /// <summary>Edits the elevation (cut-off) angle in degrees, 0 to 90.</summary>
    internal class ElevationAngle : UserControl
    {
        private readonly Label m_lblCaption = new Label();
        private readonly NumericUpDown m_nudAngle = new NumericUpDown();

        public ElevationAngle()
        {
            m_lblCaption.Text = "Cut-off angle [°]";
            m_lblCaption.SetBounds(0, 3, 110, 20);
            m_nudAngle.SetBounds(112, 0, 70, 22);
            m_nudAngle.Minimum = 0;
            m_nudAngle.Maximum = 90;
            m_nudAngle.DecimalPlaces = 1;
            Controls.Add(m_lblCaption);
            Controls.Add(m_nudAngle);
            Height = 26;
        }

        public double AngleValue
        {
            get { return (double)m_nudAngle.Value; }
            // Values outside 0 to 90 are clamped before the decimal conversion. For example,
            // setting 95.3 shows 90.0 rather than letting the spin box reject an out-of-range
            // value.
            set { m_nudAngle.Value = (decimal)Math.Max(0.0, Math.Min(90.0, value)); }
        }
    }
}
