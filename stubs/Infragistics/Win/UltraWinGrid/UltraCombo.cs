// Stand-in for the Infragistics grid combo: a WinForms ComboBox over a list (a DataTable or a list of
// objects), whose entries are the combo's rows.
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraCombo : System.Windows.Forms.ComboBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        private readonly UltraGridBand _band = new UltraGridBand(null);
        private List<UltraGridRow> _rows = new List<UltraGridRow>();

        public UltraCombo() { DisplayLayout = new UltraGridLayout(_band); }
        public UltraGridLayout DisplayLayout { get; private set; }
        /// <summary>
        /// Stored only: the list shows no check boxes here, unlike Infragistics, where
        /// CheckStateMember adds them.
        /// </summary>
        public CheckedListSettings CheckedListSettings { get; } = new CheckedListSettings();
        public RowsCollection Rows { get { return new RowsCollection(_rows); } }
        public object Value { get { return SelectedValue ?? (object)Text; } set { if (value == null) SelectedIndex = -1; else SelectedValue = value; } }
        public event InitializeLayoutEventHandler InitializeLayout;

        public UltraGridRow SelectedRow
        {
            get { return _rows.FirstOrDefault(r => r.ListObject == SelectedItem) ?? _rows.FirstOrDefault(r => GetItemText(r.ListObject) == Text); }
        }

        public new object DataSource
        {
            get { return base.DataSource; }
            set
            {
                string text = Text;
                IList list = value is DataTable ? ((DataTable)value).DefaultView : value as IList;
                _rows = list == null ? new List<UltraGridRow>() : list.Cast<object>().Select(o => new UltraGridRow(o, this)).ToList();
                _band.SetColumns(list == null ? null : System.Windows.Forms.ListBindingHelper.GetListItemProperties(list),
                    DisplayLayout.NewColumnLoadStyle == NewColumnLoadStyle.Hide);
                base.DataSource = list;
                if (list == null) Items.Clear();
                SelectedIndex = -1;
                Text = text;
                if (list != null && InitializeLayout != null) InitializeLayout(this, new InitializeLayoutEventArgs(DisplayLayout));
            }
        }

        /// <summary>
        /// Makes the shown text the value member's, overriding any DisplayMember set before, unlike
        /// Infragistics, which keeps the two apart.
        /// </summary>
        protected override void OnValueMemberChanged(System.EventArgs e) { base.OnValueMemberChanged(e); DisplayMember = ValueMember; }
    }

    public class CheckedListSettings
    {
        public string CheckStateMember { get; set; }
        public EditorWithComboValueSource EditorValueSource { get; set; }
        public string ListSeparator { get; set; }
    }
}
