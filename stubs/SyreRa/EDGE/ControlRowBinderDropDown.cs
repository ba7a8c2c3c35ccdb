// Stand-in for the host's drop-down binder: the column's enumeration or lookup values as the combo's list.
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class ControlRowBinderDropDown : ControlRowBinder
    {
        public ControlRowBinderDropDown(ref UltraComboEditor combo, ref EddFormatDefinition edd, string table, string column)
            : base(combo, table, column)
        {
            Fill(combo, edd, table, column);
        }

        public ControlRowBinderDropDown(Control control, EddFormatDefinition edd, string table, string column, string caption)
            : base(control, edd, table, column, caption)
        {
            var combo = control as UltraComboEditor;
            if (combo != null) Fill(combo, edd, table, column);
        }

        public void AddConditionDropDown(string column, string value) { AddCondition(column, value); }

        private static void Fill(UltraComboEditor combo, EddFormatDefinition edd, string table, string column)
        {
            var col = edd.Tables.Contains(table) ? edd.Tables[table].Columns[column] as EddColumn : null;
            var values = col == null ? null : (System.Collections.IEnumerable)col.Lookup ?? col.Enumeration;
            if (combo.Items.Count == 0 && values != null)
                foreach (var value in values) combo.Items.Add(value);
        }
    }
}
