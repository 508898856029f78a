// Stand-in for Janus.Windows.EditControls.UICheckBox: a Windows Forms check box.
using System.Windows.Forms;

namespace Janus.Windows.EditControls
{
    public class UICheckBox : CheckBox
    {
        public Janus.Windows.UI.VisualStyle VisualStyle { get; set; }
    }
}
