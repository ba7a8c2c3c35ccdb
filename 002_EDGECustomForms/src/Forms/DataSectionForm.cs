namespace EDGE.CustomForms.Forms
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Forms;
    using SyreRa.EDGE;

    /// <summary>
    /// Dialog for choosing a data section, its display name and its columns.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Suppression okay because it's an app")]
    public partial class DataSectionForm : Form
    {
        /// <summary>
        /// Format whose Edd tables fill the section list and whose columns fill the column list.
        /// </summary>
        private Format _edgeFormat;

        /// <summary>
        /// Initializes a new instance of the <see cref="DataSectionForm" /> class.
        /// </summary>
        /// <param name="edgeFormat">The edge format.</param>
        public DataSectionForm(Format edgeFormat)
        {
            this.InitializeComponent();
            this._edgeFormat = edgeFormat;

            List<string> sectionList = new List<string>();

            foreach (SyreRa.EDP.EddTable table in this._edgeFormat.Edd.Tables)
            {
                sectionList.Add(table.TableName);
            }

            // Sections are listed alphabetically. Binding the list selects its first entry, and
            // the index-changed handler then loads that section's columns.
            sectionList.Sort();

            this._sectionComboBox.DataSource = sectionList;
            // A new section has nothing to remove, so Remove is shown only when editing an
            // existing one.
            this._removeButton.Visible = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataSectionForm" /> class.
        /// </summary>
        /// <param name="edgeFormat">The edge format.</param>
        /// <param name="sectionName">Name of the section.</param>
        /// <param name="displayName">The display name.</param>
        /// <param name="sectionColumns">The section columns.</param>
        public DataSectionForm(Format edgeFormat, string sectionName, string displayName, List<string> sectionColumns)
        {
            this.InitializeComponent();
            this._edgeFormat = edgeFormat;

            // When editing, the list holds only the existing section, so the user cannot switch to
            // another.
            List<string> sectionList = new List<string> { sectionName };

            // Binding raises SelectedIndexChanged, which clears the display name and rebuilds the
            // column list. The name and the checks must therefore be set after this line.
            this._sectionComboBox.DataSource = sectionList;
            int index = -1;
            this._displayNameTextBox.Text = displayName;
            foreach (string column in sectionColumns)
            {
                // Stored columns that no longer exist in the section give -1 and are skipped.
                index = this._columnCheckedListBox.Items.IndexOf(column);

                if (index >= 0)
                {
                    this._columnCheckedListBox.SetItemChecked(index, true);
                }
            }

            this._removeButton.Visible = true;
        }

        /// <summary>
        /// Gets the name of the section.
        /// </summary>
        /// <value>
        /// The name of the section.
        /// </value>
        public string SectionName
        {
            get
            {
                // Requires a selected section.
                return this._sectionComboBox.SelectedItem.ToString();
            }
        }

        /// <summary>
        /// Gets the name of the display.
        /// </summary>
        /// <value>
        /// The name of the display.
        /// </value>
        public string DisplayName
        {
            get
            {
                // A blank display name falls back to the section name. Whitespace alone still
                // counts as a name.
                if (this._displayNameTextBox.Text.Length > 0)
                {
                    return this._displayNameTextBox.Text;
                }

                return this.SectionName;
            }
        }

        /// <summary>
        /// Gets the section columns.
        /// </summary>
        /// <value>
        /// The section columns.
        /// </value>
        public List<string> SectionColumns
        {
            get
            {
                // Order follows the list, not the order in which items were checked.
                return this._columnCheckedListBox.CheckedItems.OfType<string>().ToList();
            }
        }

        /// <summary>
        /// Occurs when the selected index changes in the section combo box.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">Event args</param>
        private void SectionComboBoxSelectedIndexChanged(object sender, EventArgs e)
        {
            // Cleared first, so a section not found in Edd leaves an empty column list.
            this._columnCheckedListBox.Items.Clear();
            ComboBox senderCombo = sender as ComboBox;

            if (senderCombo != null && this._edgeFormat.Edd.Tables.Contains(senderCombo.SelectedItem.ToString()))
            {
                this._displayNameTextBox.Text = string.Empty;
                foreach (SyreRa.EDP.EddColumn column in this._edgeFormat.Edd.Tables[senderCombo.SelectedItem.ToString()].Columns.OfType<SyreRa.EDP.EddColumn>())
                {
                    this._columnCheckedListBox.Items.Add(column.ColumnName);
                }
            }
        }
    }
}
