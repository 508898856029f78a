// Stand-in for Janus.Windows.EditControls.UIRadioButton: a Windows Forms radio button.
using System.Windows.Forms;

namespace Janus.Windows.EditControls
{
    public class UIRadioButton : RadioButton
    {
        public Janus.Windows.UI.VisualStyle VisualStyle { get; set; }
    }
}
