// Stand-in for the Infragistics combo editor: a WinForms ComboBox over a value list.
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinEditors
{
    public class UltraComboEditor : ComboBox, ISupportInitialize
    {
        public UltraComboEditor() { ValueList = new ValueList(); }
        private ValueList _list;
        public ValueList ValueList { get { return _list; } set { _list = value; RefreshItems(); } }
        public new ValueListItemsCollection Items { get { return _list.ValueListItems; } }
        public object Value
        {
            get { var i = SelectedItem as ValueListItem; return i == null ? null : i.DataValue; }
            set { RefreshItems(); SelectedItem = _list.ValueListItems.Find(i => Equals(i.DataValue, value) || (value != null && Equals(Convert.ToString(i.DataValue), Convert.ToString(value)))); }
        }
        public new Infragistics.Win.DropDownStyle DropDownStyle
        {
            get { return base.DropDownStyle == ComboBoxStyle.DropDownList ? Infragistics.Win.DropDownStyle.DropDownList : Infragistics.Win.DropDownStyle.DropDown; }
            set { base.DropDownStyle = value == Infragistics.Win.DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public event EventHandler ValueChanged;
        protected override void OnDropDown(EventArgs e) { RefreshItems(); base.OnDropDown(e); }
        protected override void OnSelectedIndexChanged(EventArgs e) { base.OnSelectedIndexChanged(e); ValueChanged?.Invoke(this, e); }
        private void RefreshItems()
        {
            if (_list == null || Items.Cast<object>().SequenceEqual(_list.ValueListItems)) return;
            var selected = SelectedItem;
            Items.Clear();
            Items.AddRange(_list.ValueListItems.ToArray());
            if (selected != null && Items.Contains(selected)) SelectedItem = selected;
        }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
