// Stand-in for Janus.Windows.EditControls.UIComboBoxItemCollection: the entries of a UIComboBox; an
// added object that is no UIComboBoxItem becomes one with that object as value and its text as text.
using System.Collections;

namespace Janus.Windows.EditControls
{
    public class UIComboBoxItemCollection : CollectionBase
    {
        private readonly UIComboBox _owner;
        internal UIComboBoxItemCollection(UIComboBox owner) { _owner = owner; }

        public UIComboBoxItem this[int index] { get { return (UIComboBoxItem)List[index]; } }

        public int Add(object item)
        {
            UIComboBoxItem eintrag = item as UIComboBoxItem ?? new UIComboBoxItem(item == null ? string.Empty : item.ToString(), item);
            return List.Add(eintrag);
        }

        public void AddRange(UIComboBoxItem[] items) { foreach (UIComboBoxItem i in items) Add(i); }

        protected override void OnInsertComplete(int index, object value) { _owner.BasisItems.Insert(index, value); }
        protected override void OnRemoveComplete(int index, object value) { _owner.BasisItems.RemoveAt(index); }
        protected override void OnClearComplete() { _owner.BasisItems.Clear(); }
    }
}
