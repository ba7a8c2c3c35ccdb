// Stand-in for the Infragistics combo editor: a WinForms ComboBox filled from a value list (its items, sorted
// as the list says); Value is the selected item's data value.
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraComboEditor : ComboBox, ISupportInitialize
    {
        private ValueList _list = new ValueList();
        public event EventHandler ValueChanged;

        public new ValueListItemsCollection Items { get { return _list.ValueListItems; } }
        public ValueList ValueList { get { return _list; } set { _list = value ?? new ValueList(); Fill(); } }
        public ValueListSortStyle SortStyle { get { return _list.SortStyle; } set { _list.SortStyle = value; Fill(); } }
        public object Value
        {
            // Typed text that matches no item gives null here; Infragistics returns the text
            // itself as the Value in the DropDown style.
            get { Fill(); var i = SelectedItem as ValueListItem; return i == null ? null : i.DataValue; }
            set { Fill(); SelectedItem = _list.ValueListItems.Find(i => Equals(i.DataValue, value) || (value != null && Equals(Convert.ToString(i.DataValue), Convert.ToString(value)))); }
        }
        public new Infragistics.Win.DropDownStyle DropDownStyle
        {
            get { return base.DropDownStyle == ComboBoxStyle.DropDownList ? Infragistics.Win.DropDownStyle.DropDownList : Infragistics.Win.DropDownStyle.DropDown; }
            set { base.DropDownStyle = value == Infragistics.Win.DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }
        /// <summary>
        /// Stored only; Infragistics uses it to choose the editor's look.
        /// </summary>
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }

        protected override void OnDropDown(EventArgs e) { Fill(); base.OnDropDown(e); }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); if (base.DropDownStyle != ComboBoxStyle.DropDownList) ValueChanged?.Invoke(this, e); }
        /// <summary>A chosen item changes the value (Mono raises no TextChanged for a list choice).</summary>
        protected override void OnSelectedIndexChanged(EventArgs e) { base.OnSelectedIndexChanged(e); if (base.DropDownStyle == ComboBoxStyle.DropDownList) ValueChanged?.Invoke(this, e); }

        private void Fill()
        {
            var items = _list.Sorted().ToArray();
            if (base.Items.Cast<object>().SequenceEqual(items)) return;
            string text = Text;
            base.Items.Clear();
            base.Items.AddRange(items);
            Text = text;
        }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
