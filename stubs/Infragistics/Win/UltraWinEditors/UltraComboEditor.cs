// Stand-in for the Infragistics combo editor: a WinForms ComboBox whose items take value list items.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraComboEditor : ComboBox
    {
        public new ItemsCollection Items { get { return new ItemsCollection(base.Items); } }

        public class ItemsCollection
        {
            private readonly ObjectCollection _items;
            public ItemsCollection(ObjectCollection items) { _items = items; }
            public int Count { get { return _items.Count; } }
            public int Add(object item) { return _items.Add(item); }
            public void AddRange(params ValueListItem[] items) { _items.AddRange(items); }
        }
    }
}
