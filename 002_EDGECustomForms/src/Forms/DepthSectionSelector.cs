/*
 * Edits one depth column definition, DepthGridControl.FormatSection, whose fields the dialog's
 * controls mirror. Choosing a table refills the top, bottom and shown-column lists with that EDD
 * table's columns, so a table must be selected before those lists can be set. The editing
 * constructor follows that order, then locks the table and shows Remove. The FormatSection
 * property builds a fresh section from the controls each time it is read.
 */
namespace EDGE.CustomForms.Forms
{
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;
    using EDGE.CustomForms.Controls;
    using SyreRa.EDGE;

    /// <summary>
    /// Dialog for one depth column of the depth grid: its table, top and bottom depth columns,
    /// header, width weight, colour and the columns shown in each box. Save gives OK, Remove
    /// (shown when editing) gives Abort, Cancel gives Cancel.
    /// </summary>
    public class DepthSectionSelector : Form
    {
        /// <summary>
        /// Kept for ListColumns, which reads the EDD whenever the table choice changes.
        /// </summary>
        private readonly Format _edgeFormat;
        private readonly ComboBox _tableComboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 250 };
        private readonly ComboBox _topComboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 250 };
        private readonly ComboBox _bottomComboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 250 };
        private readonly TextBox _displayNameTextBox = new TextBox { Width = 250 };
        private readonly NumericUpDown _widthUpDown = new NumericUpDown { Minimum = 1, Maximum = 100, Value = 10 };
        private readonly Button _colorButton = new Button { Text = "Colour", BackColor = Color.LightSteelBlue };
        private readonly CheckedListBox _fieldsListBox = new CheckedListBox { Width = 250, Height = 150, CheckOnClick = true };
        private readonly Button _removeButton = new Button { Text = "Remove", DialogResult = DialogResult.Abort, Visible = false };

        public DepthSectionSelector(Format edgeFormat)
        {
            _edgeFormat = edgeFormat;
            Text = "Depth Column";
            Width = 300; Height = 560;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
            panel.Controls.AddRange(new Control[]
            {
                new Label { Text = "Table" }, _tableComboBox, new Label { Text = "Top depth" }, _topComboBox,
                new Label { Text = "Bottom depth" }, _bottomComboBox, new Label { Text = "Header" }, _displayNameTextBox,
                new Label { Text = "Width" }, _widthUpDown, _colorButton, new Label { Text = "Shown columns" }, _fieldsListBox
            });
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32, FlowDirection = FlowDirection.RightToLeft };
            buttons.Controls.Add(new Button { Text = "Cancel", DialogResult = DialogResult.Cancel });
            buttons.Controls.Add(_removeButton);
            buttons.Controls.Add(new Button { Text = "Save", DialogResult = DialogResult.OK });
            Controls.Add(panel);
            Controls.Add(buttons);

            _colorButton.Click += (s, e) =>
            {
                using (var dialog = new ColorDialog { Color = _colorButton.BackColor })
                {
                    if (dialog.ShowDialog(this) == DialogResult.OK) _colorButton.BackColor = dialog.Color;
                }
            };
            // Hooked before the list is filled; adding items selects nothing, so no refill happens
            // until a table is chosen.
            _tableComboBox.SelectedIndexChanged += (s, e) => ListColumns();
            if (edgeFormat != null && edgeFormat.Edd != null)
            {
                // Table names sorted by the default, culture-aware string order.
                _tableComboBox.Items.AddRange(edgeFormat.Edd.Tables.Cast<DataTable>().Select(t => (object)t.TableName).OrderBy(n => n).ToArray());
            }
        }

        public DepthSectionSelector(Format edgeFormat, DepthGridControl.FormatSection section)
            : this(edgeFormat)
        {
            if (!_tableComboBox.Items.Contains(section.SectionName)) _tableComboBox.Items.Add(section.SectionName);
            // Selecting the table fires ListColumns, which fills the column lists before the next
            // lines pick from them. Setting SelectedItem on a still-empty list would select
            // nothing.
            _tableComboBox.SelectedItem = section.SectionName;
            _tableComboBox.Enabled = false;
            // A saved depth field that is not a column of the table leaves its list unselected,
            // and it then reads back as an empty string.
            _topComboBox.SelectedItem = section.TopDepthField;
            _bottomComboBox.SelectedItem = section.BottomDepthField;
            _displayNameTextBox.Text = section.SectionDisplayName;
            // Clamps the saved weight into 1 to 100, because a NumericUpDown throws on a value
            // outside its range; for example, 150 becomes 100 and 0 becomes 1.
            _widthUpDown.Value = System.Math.Max(_widthUpDown.Minimum, System.Math.Min(_widthUpDown.Maximum, section.WidthPercent));
            // The colour is kept as a packed ARGB integer, the same form that FormatSection writes
            // with ToArgb.
            _colorButton.BackColor = Color.FromArgb(section.BackColor);
            for (int i = 0; i < _fieldsListBox.Items.Count; i++)
            {
                // Ticks each listed column that the saved section displays. Saved names that are
                // not columns of the table have no item, so they are absent when FormatSection is
                // read back.
                _fieldsListBox.SetItemChecked(i, section.FieldsDisplay != null && section.FieldsDisplay.Contains(_fieldsListBox.Items[i] as string));
            }
            _removeButton.Visible = true;
        }

        /// <summary>
        /// The depth column as chosen; the header falls back to the table name.
        /// </summary>
        public DepthGridControl.FormatSection FormatSection
        {
            get
            {
                var section = new DepthGridControl.FormatSection();
                section.SectionName = _tableComboBox.SelectedItem as string ?? string.Empty;
                section.TopDepthField = _topComboBox.SelectedItem as string ?? string.Empty;
                section.BottomDepthField = _bottomComboBox.SelectedItem as string ?? string.Empty;
                section.SectionDisplayName = _displayNameTextBox.Text.Length > 0 ? _displayNameTextBox.Text : section.SectionName;
                section.WidthPercent = (int)_widthUpDown.Value;
                section.BackColor = _colorButton.BackColor.ToArgb();
                // Checked columns come out in list order, which is the table's column order, not
                // the order in which they were ticked.
                section.FieldsDisplay = _fieldsListBox.CheckedItems.OfType<string>().ToList();
                return section;
            }
        }

        private void ListColumns()
        {
            var table = _tableComboBox.SelectedItem as string;
            var columns = table == null ? new List<string>() : _edgeFormat.Edd.Tables[table].Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToList();
            foreach (var combo in new[] { _topComboBox, _bottomComboBox })
            {
                // All three lists are cleared first, so switching tables discards earlier picks;
                // with no table selected they end up empty.
                combo.Items.Clear();
                combo.Items.AddRange(columns.ToArray());
            }
            _fieldsListBox.Items.Clear();
            _fieldsListBox.Items.AddRange(columns.ToArray());
        }
    }
}
