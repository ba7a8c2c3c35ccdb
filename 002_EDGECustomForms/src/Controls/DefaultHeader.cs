/*
 * Shows a bold title above one line that lists each non-empty field of an EDD row as "caption:
 * value". Captions come from the format's configuration when one is loaded, else the column name.
 * UpdateControl rebuilds that line from scratch on each call.
 */
namespace EDGE.CustomForms.Controls
{
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;
    using SyreRa.EDGE;
    using SyreRa.EDGE.Forms;

    /// <summary>
    /// Header of a tab: a title, and below it the non-empty values of the EDD row shown, each
    /// with its column caption.
    /// </summary>
    public class DefaultHeader : UserControl, ITabFormHeaderControl
    {
        private readonly Label _titleLabel = new Label { Dock = DockStyle.Top, Height = 24 };
        private readonly Label _rowLabel = new Label { Dock = DockStyle.Fill };

        public DefaultHeader()
        {
            _titleLabel.Font = new Font(Font.FontFamily, 12, FontStyle.Bold);
            // Adding the Fill label first means the Top label is docked first, so the title keeps
            // its 24 pixels and the row text fills the rest; reversing the order would let the
            // fill label cover the title.
            Controls.Add(_rowLabel);
            Controls.Add(_titleLabel);
            Height = 60;
            MinimumSize = new Size(0, 60);
            Dock = DockStyle.Fill;
        }

        public string HeaderTitle
        {
            get { return _titleLabel.Text; }
            set { _titleLabel.Text = value; }
        }

        public void UpdateControl(DataRow eddRow, Format format)
        {
            var values = new List<string>();
            // A deleted row's values cannot be read without an exception, so such a row is treated
            // like null and leaves the line empty.
            if (eddRow != null && eddRow.RowState != DataRowState.Deleted)
            {
                foreach (DataColumn column in eddRow.Table.Columns)
                {
                    if (eddRow.IsNull(column) || eddRow[column].ToString().Length == 0) continue;
                    string caption = format != null && format.Config != null ? format.Config.GetColumnCaption(eddRow.Table.TableName, column.ColumnName) : column.ColumnName;
                    values.Add(caption + ": " + eddRow[column]);
                }
            }
            _rowLabel.Text = string.Join("    ", values);
        }
    }
}
