// Stand-in for Janus.Windows.EditControls.UITrackBar: a Windows Forms track bar.
using System.Windows.Forms;

namespace Janus.Windows.EditControls
{
    public class UITrackBar : TrackBar
    {
        public Janus.Windows.UI.VisualStyle VisualStyle { get; set; }
    }
}
