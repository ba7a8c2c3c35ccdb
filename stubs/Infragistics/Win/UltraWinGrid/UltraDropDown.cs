// Stand-in for the Infragistics drop-down grid a column lists its values from: the rows of the list (each a
// DataRowView), hidden or shown; the values of the shown rows (ValueMember) are the cell's choices.
using System.Collections.Generic;
using System.Data;
using System.Linq;
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraDropDown : UltraGrid
    {
        private readonly List<UltraGridRow> _list = new List<UltraGridRow>();
        public UltraDropDown() { }
        public UltraDropDown(DataTable list, string valueMember) { ValueMember = valueMember; foreach (DataRowView v in list.DefaultView) _list.Add(new UltraGridRow(v, null)); }
        public string ValueMember { get; set; }
        public new RowsCollection Rows { get { return new RowsCollection(_list); } }
        internal ValueList Shown()
        {
            var shown = new ValueList();
            foreach (var r in _list.Where(r => !r.Hidden)) shown.ValueListItems.Add(((DataRowView)r.ListObject)[ValueMember]);
            return shown;
        }
    }
}
