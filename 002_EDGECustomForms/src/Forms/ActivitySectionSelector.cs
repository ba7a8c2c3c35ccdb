/*
 * Asks for one activity code and two layout flags, reporting the choice through the dialog result
 * and three read-only properties. The first constructor fills the list with the group_code of
 * every rt_group row whose group_type is spm_activity, sorted by code. The second constructor
 * builds on it to edit an existing entry, locking the code and showing Remove. The caller reads
 * the properties after the dialog closes.
 */
namespace EDGE.CustomForms.Forms
{
    using System.Data;
    using System.Linq;
    using System.Windows.Forms;
    using SyreRa.EDGE;

    /// <summary>
    /// Dialog for choosing an activity section (an rt_group of type 'spm_activity') and its layout.
    /// Save gives OK, Remove (shown when editing) gives Abort, Cancel gives Cancel.
    /// </summary>
    public class ActivitySectionSelector : Form
    {
        private readonly ComboBox _activityComboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };
        private readonly CheckBox _complexLayoutCheckBox = new CheckBox { Text = "Complex layout", Dock = DockStyle.Top };
        private readonly CheckBox _codePlusRemarkCheckBox = new CheckBox { Text = "Code and remark in title", Dock = DockStyle.Top };
        /// <summary>
        /// Closes the dialog with Abort, distinct from Save's OK; it stays hidden unless the
        /// editing constructor shows it.
        /// </summary>
        private readonly Button _removeButton = new Button { Text = "Remove", DialogResult = DialogResult.Abort, Visible = false };

        public ActivitySectionSelector(Format edgeFormat)
        {
            Text = "Activity Section";
            Width = 360; Height = 180;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32, FlowDirection = FlowDirection.RightToLeft };
            buttons.Controls.Add(new Button { Text = "Cancel", DialogResult = DialogResult.Cancel });
            buttons.Controls.Add(_removeButton);
            var save = new Button { Text = "Save", DialogResult = DialogResult.OK };
            buttons.Controls.Add(save);
            // Top-docked controls stack in reverse order of adding, so the form shows the Activity
            // label, then the list, then the two check boxes.
            Controls.Add(_codePlusRemarkCheckBox);
            Controls.Add(_complexLayoutCheckBox);
            Controls.Add(_activityComboBox);
            Controls.Add(new Label { Text = "Activity", Dock = DockStyle.Top });
            Controls.Add(buttons);
            AcceptButton = save;

            // Without an RVF or an rt_group table the list stays empty, and Activity then gives an
            // empty string.
            if (edgeFormat != null && edgeFormat.Rvf != null && edgeFormat.Rvf.Tables.Contains("rt_group"))
            {
                foreach (DataRow row in edgeFormat.Rvf.Tables["rt_group"].Select("group_type = 'spm_activity'", "group_code"))
                {
                    _activityComboBox.Items.Add(row["group_code"].ToString());
                }
            }
        }

        public ActivitySectionSelector(Format edgeFormat, string activity, bool complexLayout, bool codePlusRemarkTitle)
            : this(edgeFormat)
        {
            // An activity missing from rt_group is added, so the saved value can still be selected
            // and kept.
            if (!_activityComboBox.Items.Contains(activity))
            {
                _activityComboBox.Items.Add(activity);
            }
            _activityComboBox.SelectedItem = activity;
            _activityComboBox.Enabled = false;
            _complexLayoutCheckBox.Checked = complexLayout;
            _codePlusRemarkCheckBox.Checked = codePlusRemarkTitle;
            _removeButton.Visible = true;
        }

        public string Activity
        {
            get { return _activityComboBox.SelectedItem as string ?? string.Empty; }
        }

        public bool ComplexLayout
        {
            get { return _complexLayoutCheckBox.Checked; }
        }

        public bool CodePlusRemarkTitle
        {
            get { return _codePlusRemarkCheckBox.Checked; }
        }
    }
}
