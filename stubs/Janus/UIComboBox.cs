// Stand-in for Janus.Windows.EditControls.UIComboBox: a Windows Forms combo box (drop-down list) whose
// entries are UIComboBoxItems; SelectedItem is the chosen entry, SelectedValue its value.
using System.Windows.Forms;

namespace Janus.Windows.EditControls
{
    public class UIComboBox : ComboBox
    {
        private readonly UIComboBoxItemCollection _items;

        public UIComboBox()
        {
            _items = new UIComboBoxItemCollection(this);
            DropDownStyle = ComboBoxStyle.DropDownList;
        }

        internal ObjectCollection BasisItems { get { return base.Items; } }

        public new UIComboBoxItemCollection Items { get { return _items; } }

        public new UIComboBoxItem SelectedItem
        {
            get { return SelectedIndex < 0 ? null : _items[SelectedIndex]; }
        }

        public new object SelectedValue
        {
            get { UIComboBoxItem i = SelectedItem; return i == null ? null : i.Value; }
        }

        public Janus.Windows.UI.VisualStyle VisualStyle { get; set; }
    }
}
