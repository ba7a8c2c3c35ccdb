// Stand-in for the host's filter builder: a row filter on a reference table, tried on the table
// before it is accepted.
using System;
using System.Data;
using System.Windows.Forms;

namespace SyreRa.EDGE.Forms
{
    public static class SelectBuilderForm
    {
        public static string SelectFilter { get; private set; }

        public static bool Execute(string filter, string table, string displayField, string valueField, Format format)
        {
            using (var form = new Form { Text = "Filter on " + table, Width = 520, Height = 160, StartPosition = FormStartPosition.CenterParent })
            {
                var box = new TextBox { Name = "filter", Text = filter, Left = 10, Top = 10, Width = 480 };
                var rows = new Label { Left = 10, Top = 40, Width = 480 };
                var ok = new Button { Text = "OK", Left = 330, Top = 80 };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 415, Top = 80 };
                ok.Click += (s, e) =>
                {
                    try
                    {
                        DataTable t = format.Rvf.Tables[table];
                        rows.Text = (t == null ? 0 : t.Select(box.Text).Length) + " rows";
                        form.DialogResult = DialogResult.OK;
                    }
                    catch (Exception ex) { rows.Text = ex.Message; }
                };
                form.Controls.AddRange(new Control[] { box, rows, ok, cancel });
                form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK) return false;
                SelectFilter = box.Text;
                return true;
            }
        }
    }
}
