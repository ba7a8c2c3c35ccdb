// Stand-in for the host's alerts window: the errors of the given rows.
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using SyreRa.EDGE.Data;
namespace SyreRa.Common.Forms
{
    public class AlertErrorManager : Form
    {
        public AlertErrorManager(ref DataTableProxyMulti proxy, List<DataRow> rows)
        {
            Text = "Alerts"; Width = 420; Height = 300; StartPosition = FormStartPosition.Manual;
            var list = new ListBox { Dock = DockStyle.Fill };
            foreach (var row in rows)
            {
                if (row.RowError.Length > 0) list.Items.Add(row.Table.TableName + ": " + row.RowError);
                foreach (var column in row.GetColumnsInError()) list.Items.Add(row.Table.TableName + "." + column.ColumnName + ": " + row.GetColumnError(column));
            }
            Controls.Add(list);
        }
    }
}
