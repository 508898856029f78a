// Stand-in for Janus.Windows.GridEX.EditControls.EditBox: a Windows Forms text box.
using System.Windows.Forms;

namespace Janus.Windows.GridEX.EditControls
{
    public class EditBox : TextBox
    {
        public Janus.Windows.UI.VisualStyle VisualStyle { get; set; }
    }
}
