// Stand-in for Janus.Windows.EditControls.UIComboBoxItem: an entry of a UIComboBox with the text shown
// and the value it stands for.
namespace Janus.Windows.EditControls
{
    public class UIComboBoxItem
    {
        public UIComboBoxItem() { }
        public UIComboBoxItem(string text, object value) { Text = text; Value = value; }

        public string Text { get; set; }
        public object Value { get; set; }

        public override string ToString() { return Text ?? string.Empty; }
    }
}
