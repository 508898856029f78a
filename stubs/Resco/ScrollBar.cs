// Stand-in for Resco.Controls.ScrollBar: the Windows Forms scroll bars under the Resco names, with the
// look properties (buttons, thumb, tracks) the designers set kept as plain values.
using System.Drawing;
using System.Windows.Forms;

namespace Resco.Controls.ScrollBar
{
    public class ScrollBarButton
    {
        public enum ScrollBarButtonArrowImageLayout { Stretch, Center }
        public Color Color { get; set; }
        public Image ArrowImage { get; set; }
        public ScrollBarButtonArrowImageLayout ArrowImageLayout { get; set; }
        public Color ArrowImageTransparentColor { get; set; }
        public bool BorderClosed { get; set; }
        public GradientColor GradientColor { get; set; } = new GradientColor();
    }

    public class ScrollBarThumb
    {
        public enum ScrollBarThumbGripStyle { Themed, None }
        public GradientColor GradientColor { get; set; } = new GradientColor();
        public Image GripImage { get; set; }
        public Color Color { get; set; }
        public Color GripImageTransparentColor { get; set; }
        public ScrollBarThumbGripStyle GripStyle { get; set; }
        public ScrollBarBorderStyle BorderStyle { get; set; }
        public Color GripColor { get; set; }
    }

    public class ScrollBarTrack
    {
        public Color BorderColor { get; set; }
        public ScrollBarBorderStyle BorderStyle { get; set; }
        public GradientColor GradientColor { get; set; } = new GradientColor();
    }

    public class HScrollBar : System.Windows.Forms.HScrollBar
    {
        public HScrollBar() { Maximum = 100; LargeChange = 1; }
        public ScrollBarButton LeftButton { get; set; } = new ScrollBarButton();
        public ScrollBarButton RightButton { get; set; } = new ScrollBarButton();
        public ScrollBarThumb Thumb { get; set; } = new ScrollBarThumb();
        public ScrollBarTrack LowTrack { get; set; } = new ScrollBarTrack();
        public ScrollBarTrack HighTrack { get; set; } = new ScrollBarTrack();
        public int LeftButtonWidth { get; set; } = 13;
        public int RightButtonWidth { get; set; } = 13;
        public int MinimumThumbWidth { get; set; } = 8;
        public int ExtensionHeight { get; set; }
        public bool ExtensionVisible { get; set; }
        public ScrollBarTrackClickBehavior TrackClickBehavior { get; set; }
        public ScrollBarArrowButtonsLayout ArrowButtonsLayout { get; set; }
        public new Color BackColor { get; set; }
        public new Color ForeColor { get; set; }
        public new Font Font { get; set; }
    }

    public class VScrollBar : System.Windows.Forms.VScrollBar
    {
        public VScrollBar() { Maximum = 100; LargeChange = 1; }
        public ScrollBarButton UpButton { get; set; } = new ScrollBarButton();
        public ScrollBarButton DownButton { get; set; } = new ScrollBarButton();
        public ScrollBarThumb Thumb { get; set; } = new ScrollBarThumb();
        public ScrollBarTrack LowTrack { get; set; } = new ScrollBarTrack();
        public ScrollBarTrack HighTrack { get; set; } = new ScrollBarTrack();
        public int UpButtonHeight { get; set; } = 13;
        public int DownButtonHeight { get; set; } = 13;
        public int MinimumThumbHeight { get; set; } = 8;
        public int ExtensionWidth { get; set; }
        public bool ExtensionVisible { get; set; }
        public ScrollBarTrackClickBehavior TrackClickBehavior { get; set; }
        public ScrollBarArrowButtonsLayout ArrowButtonsLayout { get; set; }
        public new Color BackColor { get; set; }
        public new Color ForeColor { get; set; }
        public new Font Font { get; set; }
    }
}
