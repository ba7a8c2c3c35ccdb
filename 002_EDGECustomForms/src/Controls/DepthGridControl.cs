/*
 * Lays out one location's depth intervals as a vertical strip chart. A labelled depth scale sits
 * on the left, then one column per configured section, with each row of that section's table drawn
 * as a box spanning its top-to-bottom depth. RefreshForm is the entry point: it stores the
 * sections and location code, clears every child control, finds the deepest bottom depth, then
 * calls DrawDepthColumn and DrawSection so that all of them share one pixels-per-depth scale.
 * Clicking a box or a section's New button opens DataInput on a row, and both handlers call
 * RefreshForm again to rebuild everything. EDGEFormat must be set before RefreshForm receives a
 * non-empty location code.
 */
using System;
using System.Windows.Forms;
using EDGE.CustomForms.Forms;
using SyreRa.EDGE;
using System.Data;
using System.Linq;
using System.Text;
using SyreRa.EDGE.Helpers;
using System.Collections.Generic;
using SyreRa.EDGE.Forms;

namespace EDGE.CustomForms.Controls
{
  public partial class DepthGridControl : UserControl
  {
    /// <summary>
    /// One column definition, carried as a pipe-separated string and converted by Parse and
    /// ToString.
    /// </summary>
    public struct FormatSection
    {
      public string SectionName;
      public string SectionDisplayName;
      public int WidthPercent;
      public string TopDepthField;
      public string BottomDepthField;
      public int BackColor;
      public List<string> FieldsDisplay;

      /// <summary>
      /// Expects width|table|topField|bottomField|displayName|backColor followed by any number of
      /// display fields, so at least six parts, and the first must be an integer. Example:
      /// "40|T|TOP|BOT|Title|0|A|B" gives WidthPercent 40, SectionName T, BackColor 0 and
      /// FieldsDisplay [A, B]. On failure the out value is a default struct with null strings and a
      /// null FieldsDisplay.
      /// </summary>
      public static bool Parse(string s, out FormatSection formatSection)
      {
        var parsed = false;
        var fields = s.Split(new[] { '|' }).ToList();

        var percent = 100;
        if (fields.Count > 5 && int.TryParse(fields[0], out percent))
        {
          formatSection = new FormatSection();
          formatSection.WidthPercent = percent;
          formatSection.SectionName = fields[1];
          formatSection.TopDepthField = fields[2];
          formatSection.BottomDepthField = fields[3];
          formatSection.SectionDisplayName = fields[4];
          // A non-integer colour does not make parsing fail; TryParse leaves BackColor at 0.
          int.TryParse(fields[5], out formatSection.BackColor);
          // Once the six fixed parts are dropped, the rest of the same list becomes FieldsDisplay;
          // with exactly six parts it is empty, not null.
          fields.RemoveRange(0, 6);
          formatSection.FieldsDisplay = fields;
          parsed = true;
        }
        else
        {
          formatSection = new FormatSection();
        }

        return parsed;
      }

      /// <summary>
      /// Writes the fields back in Parse's order, so parsing the result gives the same values; it
      /// enumerates FieldsDisplay, so that list must not be null.
      /// </summary>
      public override string ToString()
      {
        var fsString = new StringBuilder();
        fsString.Append(WidthPercent);
        fsString.Append("|" + SectionName);
        fsString.Append("|" + TopDepthField);
        fsString.Append("|" + BottomDepthField);
        fsString.Append("|" + SectionDisplayName);
        fsString.Append("|" + BackColor.ToString());
        foreach (var field in FieldsDisplay)
        {
          fsString.Append("|" + field);
        }
        return fsString.ToString();
      }
    }
        /// <summary>
        /// Heights in pixels of the title row above the chart and of the strip below it that holds
        /// the 54-pixel-high buttons.
        /// </summary>
        private const int HEADER_HEIGHT = 22;
        private const int FOOTER_HEIGHT = 60;

        public DepthGridControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Supplies the data tables (Edd) and the captions and defaults (Config) that every drawing
        /// method and handler reads.
        /// </summary>
        public Format EDGEFormat { get; set; }

        /// <summary>
        /// Share of the usable width, in whole percent, given to the depth scale on the left; the
        /// sections split what is left.
        /// </summary>
        public int DepthWidthPercent { get; set; }

        private bool _autoExpandHeight = false;

        public bool AutoExpandHeight
        {
            get { return _autoExpandHeight; }
            set { _autoExpandHeight = value; }
        }

        /// <summary>
        /// Pixels per whole depth unit when AutoExpandHeight makes RefreshForm resize the control.
        /// </summary>
        private int _autoHeightSize = 50;

        public int AutoHeightSize
        {
            get { return _autoHeightSize; }
            set { _autoHeightSize = value; }
        }

        /// <summary>
        /// Kept from the last RefreshForm so the click handlers can redraw and stamp new rows with
        /// the same location.
        /// </summary>
        private string _sysLocCode = string.Empty;

        private List<FormatSection> _sections = new List<FormatSection>();

        /// <summary>
        /// Column that must hold the location code in a section's table for that section to be
        /// drawn or counted in the depth range.
        /// </summary>
        public const string SYS_LOC_CODE = "SYS_LOC_CODE";

        public const string TASK_CODE = "TASK_CODE";

        /// <summary>
        /// Rebuilds the control from scratch on every call.
        /// </summary>
        public void RefreshForm(List<FormatSection> Sections, string sysLocCode)
        {
            _sysLocCode = sysLocCode;
            _sections = Sections;

            // Detaches the click handler from the old labels, including the SectionLabel boxes,
            // before they are removed from the control.
            foreach (var l in Controls.OfType<System.Windows.Forms.Label>())
            {
                l.Click -= LabelClick;
            }

            Controls.Clear();

            // With no location, nothing is drawn and the control is disabled.
            if (String.IsNullOrEmpty(sysLocCode))
            {
                this.Enabled = false;
                return;
            }
            this.Enabled = true;


            var totalSectionWidthPercent = 0.0;
            var maxSectionDepth = 0.0;
            double depth;

            // Every section adds its width percent, even one that is skipped here or later in
            // DrawSection, so a skipped section still takes up its column as blank space.
            foreach (var section in Sections)
            {
                totalSectionWidthPercent += section.WidthPercent;
                if (!EDGEFormat.Edd.Tables.Contains(section.SectionName)
                    || !EDGEFormat.Edd.Tables[section.SectionName].Columns.Contains(SYS_LOC_CODE)
                    || !EDGEFormat.Edd.Tables[section.SectionName].Columns.Contains(section.BottomDepthField))
                {
                    continue;
                }
                // Single quotes are doubled so the code can sit inside the quoted literal of the
                // DataTable.Select filter expression.
                foreach (DataRow dr in EDGEFormat.Edd.Tables[section.SectionName].Select(String.Format("{0} = '{1}'", SYS_LOC_CODE, sysLocCode.Replace("'", "''"))))
                {
                    if (double.TryParse(dr[section.BottomDepthField].ToString(), out depth)
                       && depth > maxSectionDepth)
                    {
                        maxSectionDepth = depth;
                    }
                }
            }

            // When no usable depth is found, the scale still gets one unit, so the height
            // divisions below never divide by zero.
            if (maxSectionDepth == 0)
            {
                maxSectionDepth = 1;
            }
            if (AutoExpandHeight)
            {
                // Example: with AutoHeightSize 50, a deepest bottom of 7.3 rounds up to 8 units,
                // so Height = 400 + 22 + 60 = 482.
                Height = AutoHeightSize * (int)Math.Ceiling(maxSectionDepth) + HEADER_HEIGHT + FOOTER_HEIGHT;
            }
            DrawDepthColumn(maxSectionDepth);


            // The integer division truncates before the percent is applied: a 621-pixel width with
            // no padding and DepthWidthPercent 20 gives 621 / 100 = 6, times 20 = 120 pixels.
            // DrawDepthColumn repeats this formula, so the first section starts exactly at the
            // scale's right edge.
            var currentXPosition = (Width - Padding.Left - Padding.Right) / 100 * DepthWidthPercent;
            var adjustedWidth = (double)Width - Padding.Left - Padding.Right - currentXPosition;


            foreach (var section in Sections)
            {
                // Continuing the example, 501 pixels are left; sections of 60 and 40 percent get
                // 300 and 200 pixels, with the fractions dropped by the cast.
                var sectionWidth = (int)(adjustedWidth / totalSectionWidthPercent * section.WidthPercent);

                DrawSection(this, EDGEFormat, section, currentXPosition, sectionWidth, maxSectionDepth, sysLocCode);
                currentXPosition += sectionWidth;
            }
        }

        /// <summary>
        /// Shows or hides the New and End buttons; RefreshForm creates fresh, visible buttons, so
        /// this has to be called again after each redraw.
        /// </summary>
        public void HideButtons(bool hide)
        {
          foreach (var button in Controls.OfType<Infragistics.Win.Misc.UltraButton>())
          {
            button.Visible = !hide;
          }
        }

        /// <summary>
        /// Draws nothing unless the table, its location column and both depth columns exist.
        /// </summary>
        private void DrawSection(Control control, Format edgeFormat, FormatSection section, int currentXPosition, int sectionWidth, double maxDepth, string sysLocCode)
        {
            if (maxDepth > 0 && edgeFormat.Edd.Tables.Contains(section.SectionName)
              && edgeFormat.Edd.Tables[section.SectionName].Columns.Contains(SYS_LOC_CODE)
              && edgeFormat.Edd.Tables[section.SectionName].Columns.Contains(section.TopDepthField)
              && edgeFormat.Edd.Tables[section.SectionName].Columns.Contains(section.BottomDepthField)
              )
            {
                // Pixels per depth unit over the area between header and footer, kept as a double.
                // Example: height 502, no padding, deepest bottom 7.3 gives (502 - 82) / 8 = 52.5,
                // so a row from 2 to 3.5 is drawn at y = 22 + 105 = 127 with height (int)78.75 =
                // 78.
                var heightUnit = (control.Height - control.Padding.Top - control.Padding.Bottom - HEADER_HEIGHT - FOOTER_HEIGHT) / Math.Ceiling(maxDepth);

                var headerLabel = new Label();
                headerLabel.Location = new System.Drawing.Point(currentXPosition, Padding.Top);
                headerLabel.Size = new System.Drawing.Size(sectionWidth, HEADER_HEIGHT);
                headerLabel.Text = section.SectionDisplayName;
                headerLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", headerLabel.Font.Size, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
                headerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;

                Controls.Add(headerLabel);

                double sectionTop = 0;
                double sectionBottom = 0;
                foreach (DataRow r in edgeFormat.Edd.Tables[section.SectionName].Select(String.Format("{0} = '{1}'", SYS_LOC_CODE, sysLocCode.Replace("'", "''"))))
                {
                    // Rows with a null or non-numeric top or bottom depth get no box.
                    if (!r.IsNull(section.TopDepthField) && !r.IsNull(section.BottomDepthField)
                        && Double.TryParse(r[section.TopDepthField].ToString(), out sectionTop)
                        && Double.TryParse(r[section.BottomDepthField].ToString(), out sectionBottom))
                    {
                        var sectionLabel = new SectionLabel();
                        sectionLabel.BackColor = System.Drawing.Color.FromArgb(section.BackColor);
                        sectionLabel.Location = new System.Drawing.Point(currentXPosition, control.Padding.Top + HEADER_HEIGHT + (int)(sectionTop * heightUnit));
                        sectionLabel.AutoSize = false;
                        sectionLabel.BorderStyle = BorderStyle.FixedSingle;
                        sectionLabel.Size = new System.Drawing.Size(sectionWidth, (int)((sectionBottom - sectionTop) * heightUnit));
                        var text = new StringBuilder();

                        // Adds one line per display field, as caption: value; each listed field
                        // must be a column of the table, because the row is indexed by that name.
                        foreach (var fieldDisplay in section.FieldsDisplay)
                        {
                            text.AppendLine(edgeFormat.Config.GetColumnCaption(section.SectionName, fieldDisplay) + ": " + r[fieldDisplay].ToString());
                        }
                        // The row and section travel with the label so LabelClick can reopen the
                        // same row.
                        sectionLabel.Row = r;
                        sectionLabel.FormatSection = section;
                        sectionLabel.Text = text.ToString();
                        sectionLabel.Click += LabelClick;

                        control.Controls.Add(sectionLabel);
                    }
                }

                // Tag carries the section so SectionAddClick knows which table to add a row to.
                var addButton = new Infragistics.Win.Misc.UltraButton();
                addButton.Tag = section;
                addButton.Text = "New";
                addButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
                addButton.ImageSize = new System.Drawing.Size(32, 32);
                var buttonAppearance = new Infragistics.Win.Appearance();
                buttonAppearance.ImageHAlign = Infragistics.Win.HAlign.Center;
                buttonAppearance.ImageVAlign = Infragistics.Win.VAlign.Middle;
                buttonAppearance.TextVAlignAsString = "Middle";
                buttonAppearance.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent;
                buttonAppearance.Image = Properties.Resources.Add_New;
                addButton.Appearance = buttonAppearance;

                int buttonWidth = 56;
                int xLoc = currentXPosition;
                // The button is 56 pixels wide and centred; a section narrower than 60 pixels
                // shrinks it to the section width less 4, with a 2-pixel left margin. Example:
                // width 200 puts it at x + 72; width 40 makes it 36 wide at x + 2.
                if (sectionWidth < buttonWidth + 4)
                {
                    buttonWidth = sectionWidth - 4;
                    xLoc += 2;
                }
                else
                {
                    xLoc += (sectionWidth - buttonWidth) / 2;
                }
                // Starts 4 pixels into the footer; at 54 pixels high it ends 2 pixels above the
                // footer's bottom.
                addButton.Location = new System.Drawing.Point(xLoc, control.Height - control.Padding.Bottom - FOOTER_HEIGHT + 4);
                addButton.Size = new System.Drawing.Size(buttonWidth, 54);

                control.Controls.Add(addButton);

                addButton.Click += SectionAddClick;
            }
        }

        /// <summary>
        /// Draws the depth tick labels and the End button in the left column.
        /// </summary>
        private void DrawDepthColumn(double maxDepth)
        {
            if (maxDepth > 0)
            {

                var currentXPosition = (Width - Padding.Left - Padding.Right) / 100 * DepthWidthPercent;
                var iMaxDepth = (int)Math.Ceiling(maxDepth);
                // This step uses integer division: 420 pixels over 8 units gives 52, where
                // DrawSection's double gives 52.5.
                var heightUnit = (Height - Padding.Top - Padding.Bottom - HEADER_HEIGHT - FOOTER_HEIGHT) / iMaxDepth;
                var yShift = 0;
                // One label per whole depth from 0 to the rounded-up maximum inclusive, so a
                // maximum of 7.3 gives nine labels, 0 to 8.
                for (int i = 0; i < iMaxDepth + 1; i++)
                {
                    var depthLabel = new Label();
                    depthLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
                    depthLabel.Text = i.ToString() + "-";
                    depthLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", depthLabel.Font.Size, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
                    // Moves each 22-pixel label up by 12 so its middle-aligned text sits on its
                    // depth line instead of just below it.
                    yShift = -12;

                    depthLabel.Location = new System.Drawing.Point(Padding.Left, Padding.Top + HEADER_HEIGHT + i * heightUnit + yShift);
                    depthLabel.Size = new System.Drawing.Size(currentXPosition, HEADER_HEIGHT);
                    Controls.Add(depthLabel);
                }
                var button = new Infragistics.Win.Misc.UltraButton();

                button.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
                button.ImageSize = new System.Drawing.Size(32, 32);
                var buttonAppearance = new Infragistics.Win.Appearance();
                buttonAppearance.ImageHAlign = Infragistics.Win.HAlign.Center;
                buttonAppearance.ImageVAlign = Infragistics.Win.VAlign.Middle;
                buttonAppearance.TextVAlignAsString = "Middle";
                buttonAppearance.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent;
                buttonAppearance.Image = Properties.Resources.End;
                button.Appearance = buttonAppearance;
                button.Text = "End";
                int buttonWidth = 56;
                int xLoc;


                // Same 56-pixel sizing rule as the New buttons, measured against the width of the
                // scale column.
                if (currentXPosition < buttonWidth + 4)
                {
                    buttonWidth = currentXPosition - 4;
                    xLoc = Padding.Left + 2;
                }
                else
                {
                    xLoc = Padding.Left + (currentXPosition - buttonWidth) / 2;
                }
                button.Location = new System.Drawing.Point(xLoc, Height - Padding.Bottom - FOOTER_HEIGHT + 4);
                button.Size = new System.Drawing.Size(buttonWidth, 54);

                Controls.Add(button);

                button.Click += EndClick;
                // Raises the button above controls added earlier, such as the bottom tick label
                // near the footer.
                button.BringToFront();
            }
        }

        /// <summary>
        /// Adds a row to the clicked button's section table, lets the user edit it, then redraws.
        /// </summary>
        private void SectionAddClick(object sender, EventArgs e)
        {
            var button = sender as Infragistics.Win.Misc.UltraButton;
            if (button != null
                && !String.IsNullOrEmpty(button.Tag.ToString())
                && button.Tag is FormatSection)
            {
                var section = (FormatSection)button.Tag;
                var row = EDGEFormat.Edd.Tables[section.SectionName].NewRow();
                // The new row gets the current location code so it appears in this control after
                // the redraw.
                if (EDGEFormat.Edd.Tables[section.SectionName].Columns.Contains(SYS_LOC_CODE))
                {
                    row[SYS_LOC_CODE] = _sysLocCode;
                }
                // Task code is filled only when the table has that column and the options require
                // it. With no current task, the user is asked to select or create one, and if that
                // returns null nothing is added.
                if (EDGEFormat.Edd.Tables[section.SectionName].Columns.Contains(TASK_CODE)
                    && OptionsEdge.GetInstance().EddTaskCodeRequired)
                {
                    if (Main.GetInstance().GetTaskChooser().GetTask() == null)
                    {
                        var tasks = Main.GetInstance().GetTaskChooser().GetTasks();
                        var format = EDGEFormat;
                        if (TaskHelper.SelectOrCreate(ref format, true, "Please select or create a task first.", true, ref tasks) == null)
                        {
                            return;
                        }
                    }
                    row[TASK_CODE] = Main.GetInstance().GetTaskChooser().GetTask().TaskCode;
                }

                // Columns that are still empty (DBNull prints as an empty string) take the
                // configured default when that default is a non-empty string; the location and
                // task codes already set are left alone.
                foreach (DataColumn dc in row.Table.Columns)
                {
                    if (String.IsNullOrEmpty(row[dc].ToString()))
                    {
                        var value = EDGEFormat.Config.GetColumnDefaultValue(row.Table.TableName, dc.ColumnName) as string;
                        if (!String.IsNullOrEmpty(value))
                        {
                            row[dc] = value;
                        }
                    }
                }
                // The row is added to the table before the dialog opens and removed again on
                // Cancel, so a cancelled add leaves the table as it was.
                EDGEFormat.Edd.Tables[section.SectionName].Rows.Add(row);
                var dataInput = new DataInput(EDGEFormat, section.SectionName, row, new List<string> { section.TopDepthField, section.BottomDepthField });

                if (System.Windows.Forms.DialogResult.Cancel == dataInput.ShowDialog())
                {
                    EDGEFormat.Edd.Tables[section.SectionName].Rows.Remove(row);
                }

                RefreshForm(_sections, _sysLocCode);
            }
        }

        /// <summary>
        /// A box label that remembers the data row and section it was drawn from.
        /// </summary>
        public class SectionLabel : Label
        {
            public FormatSection FormatSection { get; set; }

            public DataRow Row { get; set; }
        }

        /// <summary>
        /// Opens the clicked box's row for editing and redraws afterwards.
        /// </summary>
        private void LabelClick(object sender, EventArgs e)
        {
            var label = sender as SectionLabel;
            if (label != null)
            {
                var dataRow = label.Row;

                if (dataRow != null)
                {
                    var dataInput = new DataInput(EDGEFormat, dataRow.Table.TableName, dataRow, new List<string> { label.FormatSection.TopDepthField, label.FormatSection.BottomDepthField });

                    // Cancel here removes the existing row from its table, the same as for a new
                    // row in SectionAddClick.
                    if (System.Windows.Forms.DialogResult.Cancel == dataInput.ShowDialog())
                    {
                        dataRow.Table.Rows.Remove(dataRow);
                    }

                    RefreshForm(_sections, _sysLocCode);
                }
            }
        }

        /// <summary>
        /// Only shows a message; this handler changes no data.
        /// </summary>
        private void EndClick(object sender, EventArgs e)
        {
          MessageBox.Show("End depths have been added to location and drill activity");
        }
    }
}
