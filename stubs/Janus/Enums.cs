// Stand-in for the Janus style enums (Janus.Windows.UI, .Dock, .Ribbon): designer settings that the
// stand-in controls keep but do not draw.
namespace Janus.Windows.UI
{
    public enum OfficeColorScheme { Blue, Silver, Black, DarkGray }
    public enum VisualStyle { Standard, Office2003, Office2007, Office2010 }
    public enum InheritableBoolean { Default, True, False }
    public enum BackgroundGradientMode { Horizontal, Vertical }
}

namespace Janus.Windows.UI.Dock
{
    public enum PanelVisualStyle { Standard, Office2003, Office2007, Office2010 }
    public enum PanelDockStyle { Left, Right, Top, Bottom, Fill }
    public enum PanelInnerAreaStyle { Default, Flat, UseFormatStyle, Window }
}

namespace Janus.Windows.Ribbon
{
    public enum OfficeColorScheme { Blue, Silver, Black, DarkGray }
    public enum VisualStyle { Standard, Office2007, Office2010 }
}
