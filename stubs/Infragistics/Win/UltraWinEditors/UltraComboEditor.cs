// Stand-in for the Infragistics combo editor: a WinForms ComboBox filled from value list items.
using System;
using System.Linq;

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraComboEditor : System.Windows.Forms.ComboBox
    {
        private ValueList _list = new ValueList();
        public event EventHandler ValueChanged;

        public new ValueListItemsCollection Items { get { return _list.ValueListItems; } }
        public ValueList ValueList { get { return _list; } set { _list = value ?? new ValueList(); Fill(); } }
        public ValueListSortStyle SortStyle { get { return _list.SortStyle; } set { _list.SortStyle = value; Fill(); } }

        protected override void OnDropDown(EventArgs e) { Fill(); base.OnDropDown(e); }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); ValueChanged?.Invoke(this, e); }

        private void Fill()
        {
            string text = Text;
            base.Items.Clear();
            base.Items.AddRange(_list.Sorted().Select(i => (object)i.DisplayText).ToArray());
            Text = text;
        }
    }
}
