/*
 * Hides chosen error texts of the open format's EDD. Ignored() caches the set read from the
 * format's ignore file and rereads it whenever that path differs from the one last loaded.
 * RowHasError tests a row's errors against that set, and Execute lets the user tick which current
 * or ignored texts to hide, then replaces both the cache and the file on OK.
 */
namespace EDGE_Configuration.Forms
{
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Windows.Forms;
    using SyreRa.EDGE;
    using SyreRa.EDGE.Forms;

    /// <summary>
    /// The errors the user chose to ignore: the error texts of the open EDD, checked to ignore them.
    /// They are kept in &lt;FormatFolder&gt;\&lt;FormatName&gt;_IgnoredErrors.txt, one a line.
    /// </summary>
    public static class IgnoreErrorsDialog
    {
        /// <summary>
        /// Path the cache belongs to; null when no format is open.
        /// </summary>
        private static string _file;
        private static HashSet<string> _ignored = new HashSet<string>();

        private static HashSet<string> Ignored()
        {
            Format format = Main.GetInstance() == null ? null : Main.GetInstance().GetFormat();
            string file = format == null ? null : Path.Combine(format.FormatFolder, format.FormatName + "_IgnoredErrors.txt");
            if (file != _file)
            {
                _file = file;
                // A missing file gives an empty set, so nothing is ignored.
                _ignored = new HashSet<string>(file != null && File.Exists(file) ? File.ReadAllLines(file) : new string[0]);
            }
            return _ignored;
        }

        /// <summary>
        /// Whether the row has an error that is not ignored.
        /// </summary>
        public static bool RowHasError(DataRow row)
        {
            if (!row.HasErrors) return false;
            var ignored = Ignored();
            // A row-level text counts only if it is non-empty. For example, a row whose sole error
            // is an ignored column text gives false, while one more unignored column text makes it
            // true.
            return (row.RowError.Length > 0 && !ignored.Contains(row.RowError))
                || row.GetColumnsInError().Any(c => !ignored.Contains(row.GetColumnError(c)));
        }

        /// <summary>
        /// Shows the errors of the open EDD and those ignored; the checked ones are ignored from then on.
        /// </summary>
        public static bool Execute()
        {
            var ignored = Ignored();
            // Ignored() must run first to set _file; null means no format is open, so the dialog
            // is not shown.
            if (_file == null) return false;
            // Seeding with the ignored set keeps texts that no longer occur in the EDD in the
            // list, so they can be unticked.
            var errors = new SortedSet<string>(ignored);
            foreach (DataTable table in Main.GetInstance().GetFormat().Edd.Tables)
                foreach (DataRow row in table.GetErrors())
                {
                    if (row.RowError.Length > 0) errors.Add(row.RowError);
                    foreach (DataColumn c in row.GetColumnsInError()) errors.Add(row.GetColumnError(c));
                }

            using (var form = new Form { Text = "Ignored errors", Width = 600, Height = 400, StartPosition = FormStartPosition.CenterParent })
            {
                var list = new CheckedListBox { Name = "errors", Dock = DockStyle.Fill, CheckOnClick = true };
                foreach (string e in errors) list.Items.Add(e, ignored.Contains(e));
                var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 35, FlowDirection = FlowDirection.RightToLeft };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
                buttons.Controls.AddRange(new Control[] { cancel, ok });
                form.Controls.Add(list);
                form.Controls.Add(buttons);
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK) return false;
                // Unticked texts, including ones ignored before, drop out of both the cache and
                // the file.
                _ignored = new HashSet<string>(list.CheckedItems.Cast<string>());
                File.WriteAllLines(_file, _ignored);
                return true;
            }
        }
    }
}
