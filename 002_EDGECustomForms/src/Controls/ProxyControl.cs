/*
 * Wraps one data-bound field in a label plus a generated editor: a combo, a text editor, a
 * date/time editor, or a flow panel of check boxes or radio buttons. Most property setters call
 * UpdateContolTypeDisplay, which clears the editor panel, looks the section table and field up in
 * the Format's Edd, creates the matching editor and a ControlRowBinder over it, then calls
 * UpdateLayout to size the label and editor cells. ProxySectionName and ProxySectionField do not
 * rebuild on their own, so they must be set before a rebuilding property such as EdgeFormat.
 * DisplayRow, DisplayRows and Reset then drive the primary binder and any extra binders added by
 * key, and NoRowPresent re-raises every binder's no-row event.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDGE;
using SyreRa.EDP;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace EDGE.CustomForms.Controls
{
    /// <summary>
    /// Represents a Control that will Databind to a Column and Generate It's Controls
    /// </summary>
    public partial class ProxyControl : UserControl
    {
        /// <summary>
        /// Kind of editor UpdateContolTypeDisplay builds. TextBoxDropDown, the default, becomes a
        /// combo when the bound column has a lookup or enumeration or ProxyListOverride is set, and
        /// a text editor otherwise.
        /// </summary>
        public enum ControlType
        {
            TextBox,
            DropDown,
            CheckBox,
            Radio,
            /// <summary>
            /// DateTime, Date and Time all produce an UltraDateTimeEditor; CreateUltraDateTime only
            /// gives each a different input mask.
            /// </summary>
            DateTime,
            Date,
            Time,
            TextBoxDropDown
        }
        /// <summary>
        /// SideBySide puts the label in column 0 and the editor in column 1 of a single row;
        /// TopBottom puts the label in row 0 and the editor in row 1 of a single column.
        /// </summary>
        public enum Layout
        {
            SideBySide,
            TopBottom
        }
        /// <summary>
        /// Read by UpdateLayout only in SideBySide layout; TopBottom leaves the column styles
        /// alone.
        /// </summary>
        public enum SizeMethod
        {
            Auto,
            FixedLabel,
            FixedControl,
            FixedMinLabel
        }

        /// <summary>
        /// Starts as Auto, the first enum member, until the property is set.
        /// </summary>
        private SizeMethod _sizeMethod;


        /// <summary>
        /// Added, together with a fixed 5 pixels, to the measured label width in Auto and
        /// FixedMinLabel sizing.
        /// </summary>
        private int _controlSpacing = 5;
        /// <summary>
        /// Absolute column width for FixedLabel and FixedControl, and the minimum label column
        /// width for FixedMinLabel.
        /// </summary>
        private int _fixedWidth = 40;
        /// <summary>
        /// When false, each check or radio button is created with empty Text while its Tag still
        /// holds the item string.
        /// </summary>
        private bool _radioCheckDisplayText = true;
        private ControlType _proxyControlType = ControlType.TextBoxDropDown;
        /// <summary>
        /// Extra binders keyed by the caller's key, each binding the already generated editor to
        /// another section field; AddExtraBinder uses Dictionary.Add, so a repeated key throws.
        /// </summary>
        private Dictionary<string, ControlRowBinder> _extraControlRowBinders = new Dictionary<string, ControlRowBinder>();
        /// <summary>
        /// Primary binder, replaced on each successful bound rebuild; null until the first one.
        /// </summary>
        private ControlRowBinder _controlRowBinder;
        private SyreRa.EDGE.Format _edgeFormat;
        private Layout _layout;
        private bool _radioCheckTextAbove = false;
        private bool _multiLineTextBox = false;
        private string _proxyLabelOverride;
        private bool _toggleButtonLeftToRightFlow = true;
        /// <summary>
        /// Static, so one design-time Format is shared by every instance and built only once.
        /// </summary>
        private static SyreRa.EDGE.Format DesignTimeFormat;

        /// <summary>
        /// The Size Method that will be used to Layout the Proxy Control
        /// FixedLabel = Far Left
        /// FixedControl = Far Right
        /// FixedMinLabel = Fixed Label sized as small as possible but never smaller than ProxyControlSpacing
        /// Auto = Label will fit text and control will take up the rest of the space
        /// </summary>
        public SizeMethod ProxySizeMethod
        {
            get { return _sizeMethod; }
            set
            {
                // Rebuilds only when the value actually changes, so assigning the same value is
                // cheap.
                if (value != _sizeMethod)
                {
                    _sizeMethod = value;
                    UpdateContolTypeDisplay();
                }
            }
        }
        /// <summary>
        /// Sets the width of the fixed width control
        /// </summary>
        public int ProxyFixedWidth 
        { 
            get
            {
                return _fixedWidth;
            }
            // No rebuild here; the new width takes effect on the next UpdateLayout, which runs
            // only from UpdateContolTypeDisplay.
            set
            {
                _fixedWidth = value;
            }
        }
        /// <summary>
        /// The Type of Control to be Generated. Possible options are:
        /// TextBox
        /// DropDown
        /// CheckBox
        /// Radio
        /// Date
        /// Time
        /// DateTime
        /// </summary>
        public ControlType ProxyControlType
        {
            get
            {
                return _proxyControlType;
            }
            set
            {
                // A changed type discards the current editor and binder and builds new ones.
                if (_proxyControlType != value)
                {
                    _proxyControlType = value;
                    UpdateContolTypeDisplay();
                }
            }
        }
        /// <summary>
        /// The Size of the pading between the label and control;
        /// </summary>
        public int ProxyControlSpacing
        {
            get
            {
                return _controlSpacing;
            }
            // No rebuild here; the spacing is read on the next UpdateLayout.
            set
            {
                _controlSpacing = value;
            }
        }
        /// <summary>
        /// If set, instead of automatically determining the size of a textbox, a textbox with this width's size will be used
        /// </summary>
        public int? ProxyDefaultTextboxWidth { get; set; }
        /// <summary>
        /// The Section Field name that the control will be bound to for editing.
        /// </summary>
        public string ProxySectionField { get; set; }
        /// <summary>
        /// The Section Table name that the control will be bound to for editing.
        /// </summary>
        public string ProxySectionName { get; set; }
        /// <summary>
        /// The text to be displayed on the label, when this property is set it will override any other "label caption"
        /// </summary>
        public string ProxyLabelOverride
        {
            get
            {
                return _proxyLabelOverride;
            }
            set
            {
                if (_proxyLabelOverride != value)
                {
                    // The value is stored before the rebuild runs, so it stays set even if the
                    // rebuild throws; that exception does not reach the caller.
                    try
                    {
                        _proxyLabelOverride = value;
                        UpdateContolTypeDisplay();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }
        /// <summary>
        /// The layout of the label and control. 
        /// TopBottom: Label is stacked on top of control
        /// SideBySide: Label and control are next to each other
        /// </summary>
        public Layout ProxyLayout
        {
            get { return _layout; }
            set
            {
                if (_layout != value)
                {
                    _layout = value;
                    UpdateContolTypeDisplay();
                }
            }
        }
        /// <summary>
        /// The EDGE format to be used.
        /// </summary>
        public SyreRa.EDGE.Format EdgeFormat
        {
            get
            {
                // In the designer the getter returns the shared design-time Format instead of
                // _edgeFormat, so UpdateContolTypeDisplay finds a real Edd and can show
                // bound-style controls.
                if (this.DesignMode)
                {
                    return GetDesignTimeFormat();
                }
                return _edgeFormat;
            }

            set
            {
                if (_edgeFormat != value)
                {
                    _edgeFormat = value;
                    // ProxySectionName and ProxySectionField must already be set here, or the Edd
                    // lookup fails and only preview controls appear.
                    UpdateContolTypeDisplay();
                }
            }
        }
        /// <summary>
        /// Puts check/radio text above the box; combined with RadioCheckDisplayText each item grows
        /// 10 px taller and the label gets 18 px of top padding to line up with the boxes.
        /// </summary>
        public bool RadioCheckTextAbove
        {
            get
            {
                return _radioCheckTextAbove;
            }
            set
            {
                if (_radioCheckTextAbove != value)
                {
                    _radioCheckTextAbove = value;
                    UpdateContolTypeDisplay();
                }
            }
        }
        public bool RadioCheckDisplayText
        {
            get
            {
                return _radioCheckDisplayText;
            }
            set
            {
                if (_radioCheckDisplayText != value)
                {
                    _radioCheckDisplayText = value;
                    UpdateContolTypeDisplay();
                }
            }
        }
        /// <summary>
        /// Only the text editor path reads this; a multiline editor takes the panel height minus 2.
        /// </summary>
        public bool ProxyMultiLineTextBox
        {
            get
            {
                return _multiLineTextBox;
            }
            set
            {
                if (_multiLineTextBox != value)
                {
                    _multiLineTextBox = value;
                    UpdateContolTypeDisplay();
                }
            }
        }
        /// <summary>
        /// The ControlRowBinder of the control that is generated for the initial binding. Should not be set by developer.
        /// </summary>
        public ControlRowBinder ProxyControlRowBinder
        {
            get
            {
                return _controlRowBinder;
            }
        }
        /// <summary>
        /// The control that is generated for the initial binding.
        /// </summary>
        public Control ProxyFormControl
        {
            get
            {
                // Returns the first generated child; when nothing has been generated the empty
                // panel itself is returned, so the getter never yields null.
                if (_controlPanel.Controls.Count > 0)
                {
                    return _controlPanel.Controls[0];
                }
                else
                {
                    return _controlPanel;
                }
                
            }
        }
        /// <summary>
        /// Used as an override when setting the controls list field in the data binding
        /// </summary>
        public List<string> ProxyListOverride { get; set; }
        /// <summary>
        /// Changes the flow of the radio buttons and check buttons from left to right (true) or right to left (false)
        /// </summary>
        public bool ToggleButtonLeftToRightFlow
        {
            get
            {
                return _toggleButtonLeftToRightFlow;
            }
            // No rebuild here; the value is read only when check or radio panels are next created.
            set
            {
                _toggleButtonLeftToRightFlow = value;
            }
        }
        public DataRow DisplayedRow
        {
            get
            {
                // Row the primary binder currently shows; null before any bound rebuild has
                // created a binder.
                if (_controlRowBinder != null)
                    return _controlRowBinder.GetRow();
                else
                    return null;
            }
        }

        public ProxyControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Clears the editor panel and rebuilds it: a bound editor with a new ControlRowBinder when
        /// the Edd holds the field, otherwise a sample control for previewing. Layout runs last
        /// because auto sizing measures the final label text.
        /// </summary>
        private void UpdateContolTypeDisplay()
        {
            _controlPanel.SuspendLayout();
            _controlPanel.Controls.Clear();
            // All four checks must pass: a Format, the section table, the field in that table, and
            // the field being an EddColumn; any failure sends control to the preview branches.
            if (EdgeFormat != null &&
                EdgeFormat.Edd.Tables.Contains(ProxySectionName) &&
                EdgeFormat.Edd.Tables[ProxySectionName].Columns.Contains(ProxySectionField) &&
                EdgeFormat.Edd.Tables[ProxySectionName].Columns[ProxySectionField] is EddColumn)
            {
                if (_controlRowBinder != null)
                {
                    // The old binder's handler is detached before the binder is replaced, so it
                    // can no longer raise NoRowPresent through this control.
                    _controlRowBinder.NoRowPresentForDataEntry -= ControlRowBinderNoRowPresentForDataEntry;
                }
                EddFormatDefinition edd = EdgeFormat.Edd;
                // Here an empty override counts as unset and the column caption is used; the
                // preview branches below test only for null.
                if (!string.IsNullOrEmpty(ProxyLabelOverride))
                {
                    _label.Text = ProxyLabelOverride;
                }
                else
                {
                    _label.Text = EdgeFormat.Config.GetColumnCaption(ProxySectionName, ProxySectionField);
                }
                // Example: TextBoxDropDown on a column with an Enumeration yields a combo; the
                // same type on a column with neither Lookup nor Enumeration and no
                // ProxyListOverride falls through to the text editor at the final else.
                if ((ProxyControlType == ControlType.DropDown) ||
                    ((ProxyControlType == ControlType.TextBoxDropDown) && (LookupPresent(edd, ProxySectionName, ProxySectionField) || ProxyListOverride != null)))
                {
                    
                    UltraComboEditor cboControl = CreateUltraComboEditor();
                    _controlPanel.Controls.Add(cboControl);
                    // Binder constructors take the editor and the Edd by ref, so locals are passed
                    // rather than the fields directly.
                    _controlRowBinder = new ControlRowBinderDropDown(ref cboControl, ref edd, ProxySectionName, ProxySectionField);
                }
                else if (ProxyControlType == ControlType.CheckBox)
                {
                    FlowLayoutPanel pnlCheckBoxes = new FlowLayoutPanel();
                    EddColumn enumCol = EdgeFormat.Edd.Tables[ProxySectionName].Columns[ProxySectionField] as EddColumn;
                    // Without an enumeration the empty FlowLayoutPanel created above is added and
                    // bound, so no check boxes appear.
                    if (enumCol.Enumeration != null)
                    {
                        pnlCheckBoxes = CreateCheckBoxes(_label.Text, new List<string>(enumCol.Enumeration.Cast<string>()));
                    }
                    _controlPanel.Controls.Add(pnlCheckBoxes);
                    Control ctrlPanel = pnlCheckBoxes;

                    _controlRowBinder = new ControlRowBinderCheckBoxPanel(ref ctrlPanel, ref edd, ProxySectionName, ProxySectionField);
                }
                else if (ProxyControlType == ControlType.Radio)
                {
                    FlowLayoutPanel pnlRadioButtons = new FlowLayoutPanel(); 
                    // Item sources in order: a non-empty ProxyListOverride, then the column
                    // Lookup, then its Enumeration; with none of these the radio panel stays
                    // empty.
                    if (ProxyListOverride != null && ProxyListOverride.Count > 0)
                    {
                        pnlRadioButtons = CreateRadioButtons(_label.Text, ProxyListOverride);
                    }
                    else
                    {
                        EddColumn radioCol = EdgeFormat.Edd.Tables[ProxySectionName].Columns[ProxySectionField] as EddColumn;
                        if (radioCol.Lookup != null)
                        {
                            // Cast<string> throws InvalidCastException if any lookup item is not a
                            // string.
                            pnlRadioButtons = CreateRadioButtons(_label.Text, new List<string>(radioCol.Lookup.Cast<string>()));
                        }
                        else if (radioCol.Enumeration != null)
                        {
                            pnlRadioButtons = CreateRadioButtons(_label.Text, new List<string>(radioCol.Enumeration.Cast<string>()));
                        }
                    }
                    _controlPanel.Controls.Add(pnlRadioButtons);
                    Control ctrlPanel = pnlRadioButtons;

                    _controlRowBinder = new ControlRowBinderRadioPanel(ref ctrlPanel, ref edd, ProxySectionName, ProxySectionField);
                }
                else if (ProxyControlType == ControlType.DateTime || ProxyControlType == ControlType.Date  || ProxyControlType == ControlType.Time)
                {
                    // Date, Time and DateTime share the plain ControlRowBinder; only the editor's
                    // mask differs.
                    Control dteControl = CreateUltraDateTime(ProxyControlType);
                    _controlPanel.Controls.Add(dteControl);
                    _controlRowBinder = new ControlRowBinder(ref dteControl, ref edd, ProxySectionName, ProxySectionField);
                }
                else
                {
                    // Reached for TextBox and for TextBoxDropDown with no lookup, enumeration or
                    // override.
                    Control controlTextbox = CreateUltraTextEditor();
                    _controlPanel.Controls.Add(controlTextbox);
                    _controlRowBinder = new ControlRowBinder(ref controlTextbox, ref edd, ProxySectionName, ProxySectionField);
                }
                // Attached once per newly created binder, matching the detach done before
                // replacement.
                _controlRowBinder.NoRowPresentForDataEntry += ControlRowBinderNoRowPresentForDataEntry;
            }
            else if (ProxyControlType == ControlType.DropDown)
            {
                // Preview branches: the field was not found in an Edd, so sample controls are
                // shown and no binder is created; _controlRowBinder keeps whatever it held before.
                if (ProxyLabelOverride != null)
                {
                    _label.Text = ProxyLabelOverride;
                }
                else
                {
                    _label.Text = "DropDown Test";
                }
                UltraComboEditor cboControl = CreateUltraComboEditor();
                // Two sample items, both with null data values, just to give the combo visible
                // content.
                cboControl.Items.AddRange(
                    new Infragistics.Win.ValueListItem(null, "Test1"), 
                    new Infragistics.Win.ValueListItem(null, "Test1")
                    );
                _controlPanel.Controls.Add(cboControl);
            }
            else if (ProxyControlType == ControlType.CheckBox)
            {
                // Only in the designer and without an override; CreateCheckBoxes sets _label.Text
                // to controlText as a side effect.
                if (this.DesignMode && ProxyListOverride == null)
                {
                    string controlText = "CheckBox Test";
                    if (ProxyLabelOverride != null)
                    {
                        controlText = ProxyLabelOverride;
                    }
                    FlowLayoutPanel pnlCheckBoxes = CreateCheckBoxes(controlText, new List<string> { "Test1", "Test2" });
                }

            }
            else if (ProxyControlType == ControlType.Radio)
            {
                // Same rule as the check box preview; CreateRadioButtons sets the label text.
                if (this.DesignMode && ProxyListOverride == null)
                {
                    string controlText = "Radio Test";
                    if (ProxyLabelOverride != null)
                    {
                        controlText = ProxyLabelOverride;
                    }
                    FlowLayoutPanel pnlRadioButtons = CreateRadioButtons(controlText, new List<string> { "Test1", "Test2" });
                }
            }
            else if (ProxyControlType == ControlType.DateTime)
            {
                if (ProxyLabelOverride != null)
                {
                    _label.Text = ProxyLabelOverride;
                }
                else
                {
                    _label.Text = "DateTime Test";
                }
                // Only DateTime gets a date/time preview; unbound Date and Time fall to the text
                // editor preview below.
                UltraDateTimeEditor dateTimeControl = CreateUltraDateTime(ControlType.DateTime);
                _controlPanel.Controls.Add(dateTimeControl);
            }
            else
            {
                // Reached for TextBox, TextBoxDropDown, Date and Time when no Edd field was found.
                if (ProxyLabelOverride != null)
                {
                    _label.Text = ProxyLabelOverride;
                }
                else
                {
                    _label.Text = "Textbox Test";
                }
                UltraTextEditor controlTextbox = CreateUltraTextEditor();
                _controlPanel.Controls.Add(controlTextbox);
            }
            // Runs after the label text is final, because Auto and FixedMinLabel widths are
            // measured from _label.Text.
            UpdateLayout();

            _controlPanel.ResumeLayout();
        }
        /// <summary>
        /// True when the table and field exist and the column is an EddColumn with a Lookup or an
        /// Enumeration; a null format or a missing table or field gives false.
        /// </summary>
        private bool LookupPresent(EddFormatDefinition eddFormat, string ProxySectionName, string ProxySectionField)
        {
            bool lookupPresent = false;
            if (eddFormat != null &&
                eddFormat.Tables.Contains(ProxySectionName) &&
                eddFormat.Tables[ProxySectionName].Columns.Contains(ProxySectionField) )
            {
                // The as cast gives null for a column that is not an EddColumn, which leaves the
                // result false.
                EddColumn col = eddFormat.Tables[ProxySectionName].Columns[ProxySectionField] as EddColumn;
                if (col != null)
                {
                    lookupPresent = col.Lookup != null || col.Enumeration != null;
                }
            }
            return lookupPresent;
        }

        #region Data Binder

        /// <summary>
        /// Re-raises a binder's no-row event to NoRowPresent subscribers, passing sender on by ref;
        /// nothing happens when no one is subscribed.
        /// </summary>
        private void ControlRowBinderNoRowPresentForDataEntry(ref IControlRowBinder sender, string value)
        {
            if (NoRowPresent != null)
            {
                NoRowPresent(ref sender, value);
            }
        }
        #endregion

        //!--------------------[ControlGeneration]-------------------- !//
        #region Control Generation Code

        private void UpdateLayout()
        {
            // Rearranges the designer's table to match ProxyLayout and sets the column widths for
            // the current size method.
            if (ProxyLayout == Layout.SideBySide)
            {
                // The designer builds the table with 2 rows, so the first SideBySide call, or one
                // after TopBottom, collapses it to one row; later calls skip this.
                if (tableLayoutPanel1.RowCount > 1)
                {
                    tableLayoutPanel1.SuspendLayout();
                    tableLayoutPanel1.ColumnCount = 2;
                    tableLayoutPanel1.RowCount = 1;
                    // The cells are cleared and refilled so the label and editor panels move to
                    // their new positions.
                    tableLayoutPanel1.Controls.Clear();
                    tableLayoutPanel1.Controls.Add(_labelPanel, 0, 0);
                    tableLayoutPanel1.Controls.Add(_controlPanel, 1, 0);
                    tableLayoutPanel1.ResumeLayout();
                }
                if (ProxySizeMethod == SizeMethod.FixedLabel)
                {
                    // Example: with the default 40, the label column is 40 px and the editor
                    // column takes 100% of the remaining width.
                    tableLayoutPanel1.ColumnStyles[0].SizeType = SizeType.Absolute;
                    tableLayoutPanel1.ColumnStyles[0].Width = ProxyFixedWidth;
                    tableLayoutPanel1.ColumnStyles[1].SizeType = SizeType.Percent;
                    tableLayoutPanel1.ColumnStyles[1].Width = 100;
                }
                else if (ProxySizeMethod == SizeMethod.FixedControl)
                {
                    // FixedControl mirrors FixedLabel: the editor column is fixed and the label
                    // column takes the rest.
                    tableLayoutPanel1.ColumnStyles[1].SizeType = SizeType.Absolute;
                    tableLayoutPanel1.ColumnStyles[1].Width = ProxyFixedWidth;
                    tableLayoutPanel1.ColumnStyles[0].SizeType = SizeType.Percent;
                    tableLayoutPanel1.ColumnStyles[0].Width = 100;
                }
                else
                {
                    //AutoSize/FixedMinSize
                    tableLayoutPanel1.ColumnStyles[0].SizeType = SizeType.Absolute;
                    // Example: a label measuring 62.7 px truncates to 62, plus 5 plus the default
                    // spacing 5 gives a 72 px column.
                    tableLayoutPanel1.ColumnStyles[0].Width = GetControlWidth(_label) + 5 + ProxyControlSpacing;
                    if (ProxySizeMethod == SizeMethod.FixedMinLabel)
                    {
                        // FixedMinLabel example: a label measuring 20 gives 30, which is below the
                        // default 40 and so is raised to 40; a 72 px column stays 72.
                        if (tableLayoutPanel1.ColumnStyles[0].Width < ProxyFixedWidth)
                        {
                            tableLayoutPanel1.ColumnStyles[0].Width = ProxyFixedWidth;
                        }
                    }
                    tableLayoutPanel1.ColumnStyles[1].SizeType = SizeType.Percent;
                    tableLayoutPanel1.ColumnStyles[1].Width = 100;
                }
            }
            else //TopBottom
            {
                // The designer starts with 2 columns, so the first TopBottom call rebuilds to a
                // single column; the size method has no effect in this layout.
                if (tableLayoutPanel1.ColumnCount > 1)
                {
                    tableLayoutPanel1.SuspendLayout();
                    tableLayoutPanel1.ColumnCount = 1;
                    tableLayoutPanel1.RowCount = 2;
                    tableLayoutPanel1.Controls.Clear();
                    tableLayoutPanel1.Controls.Add(_labelPanel, 0, 0);
                    tableLayoutPanel1.Controls.Add(_controlPanel, 0, 1);
                    tableLayoutPanel1.ResumeLayout();
                }
            }
        }

        private void ute_ValueChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Combo placed at (1,1); width follows the same rule as the text and date editors.
        /// </summary>
        private UltraComboEditor CreateUltraComboEditor()
        {
            UltraComboEditor control = new UltraComboEditor();
            control.Location = new Point(1, 1);
            // With ProxyDefaultTextboxWidth set the combo keeps that fixed width and the default
            // Top|Left anchor; otherwise it is sized to the panel and anchored left and right so
            // it stretches with it.
            if (ProxyDefaultTextboxWidth != null && ProxyDefaultTextboxWidth != null)
                control.Width = (int)ProxyDefaultTextboxWidth;
            else
            {
                // Example: a 265 px panel gives a 263 px combo, leaving one pixel at each side.
                control.Width = _controlPanel.Width - 2;
                control.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            }

            return control;
        }

        /// <summary>
        /// Builds the text editor with a fixed or panel-based width, optionally multiline.
        /// </summary>
        private UltraTextEditor CreateUltraTextEditor()
        {
            UltraTextEditor control = new UltraTextEditor();
            control.Location = new Point(1, 1);
            if (ProxyDefaultTextboxWidth != null && ProxyDefaultTextboxWidth != null)
            {
                control.Width = (int)ProxyDefaultTextboxWidth;
                // A multiline editor takes the panel height minus 2 and is anchored to the bottom
                // so it grows vertically with the panel.
                if (ProxyMultiLineTextBox)
                {
                    control.Multiline = ProxyMultiLineTextBox;
                    control.Height = _controlPanel.Height - 2;
                    control.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
                }
                else
                {
                    control.Anchor = (AnchorStyles.Top | AnchorStyles.Left);
                }
            }
            else
            {
                // Without a default width the editor stretches horizontally with the panel.
                control.Width = _controlPanel.Width - 2;

                if (ProxyMultiLineTextBox)
                {
                    control.Multiline = ProxyMultiLineTextBox;
                    control.Height = _controlPanel.Height - 2;
                    control.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
                }
                else
                {
                    control.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
                }
            }
            return control;
        }

        private UltraDateTimeEditor CreateUltraDateTime(ControlType dateTimeType)
        {
            UltraDateTimeEditor control = new UltraDateTimeEditor();
            // Time gets an hours-and-minutes mask and an always visible dropdown button; Date gets
            // a date mask; DateTime gets a date mask followed by hours and minutes.
            if (dateTimeType == ControlType.Time)
            {
                control.MaskInput = "hh:mm";
                control.DropDownButtonDisplayStyle = ButtonDisplayStyle.Always;
            }
            else if (dateTimeType == ControlType.Date)
            {
                control.MaskInput = "{date}";
                control.ValueChanged += new EventHandler(ute_ValueChanged);
            }
            else
            {
                control.MaskInput = "{date} hh:mm (24hr)";
                control.ValueChanged += new EventHandler(ute_ValueChanged);
            }
            // Positioned and sized by the same rules as the combo and text editors.
            control.Location = new Point(1, 1);
            if (ProxyDefaultTextboxWidth != null && ProxyDefaultTextboxWidth != null)
                control.Width = (int)ProxyDefaultTextboxWidth;
            else
            {
                control.Width = _controlPanel.Width - 2;
                control.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            }

            return control;
        }

        /// <summary>
        /// Creates a FlowLayout panel of radio buttons based upon a passed list
        /// </summary>
        private FlowLayoutPanel CreateRadioButtons(string labelText, List<string> radioButtons)
        {
            FlowLayoutPanel pnlControl = new FlowLayoutPanel();
            // Example: items [A, B, C] are reversed to [C, B, A]; with RightToLeft flow C lands
            // rightmost, so reading left to right still shows A, B, C, aligned to the right.
            if (!_toggleButtonLeftToRightFlow)
            {
                pnlControl.FlowDirection = FlowDirection.RightToLeft;
                // List.Reverse works in place, so when ProxyListOverride is passed in, that list
                // itself is reordered.
                radioButtons.Reverse();
            }
            pnlControl.Dock = DockStyle.Fill;
            // Need to set Padding after text is set or control is too wide
            _label.Text = labelText;

            foreach (string radio in radioButtons)
            {
                RadioButton rad = new RadioButton();
                // Tag and Text both receive the item string; Text may be cleared later, but Tag
                // keeps the item.
                rad.Tag = rad.Text = radio;
                if (RadioCheckTextAbove)
                {
                    if (RadioCheckDisplayText)
                    {
                        rad.Height += 10;
                        rad.TextAlign = ContentAlignment.BottomCenter;
                        rad.CheckAlign = ContentAlignment.BottomCenter;
                        // Every item sets the same 18 px top padding, lowering the label text
                        // toward the bottom-aligned item text.
                        _label.Padding = new Padding(0, 18, 0, 0);
                    }
                    else
                    {
                        rad.TextAlign = ContentAlignment.MiddleCenter;
                        rad.CheckAlign = ContentAlignment.MiddleCenter;
                    }
                    // No extra width is added here because the box sits above or behind the text
                    // rather than beside it.
                    UpdateControlWidth(rad, 0);
                }
                else
                {
                    //Add 20 pixels to compensate for the radio button (There are no control SetSize values for Controls)
                    UpdateControlWidth(rad, 20);
                }
                // Text is cleared only after the width was measured, so a hidden-text button keeps
                // the width its text would need.
                if (!RadioCheckDisplayText)
                {
                    rad.Text = string.Empty;
                }
                pnlControl.Controls.Add(rad);
            }
            return pnlControl;
        }

        /// <summary>
        /// Creates a FlowLayout panel of checkboxes based upon a passed list
        /// </summary>
        private FlowLayoutPanel CreateCheckBoxes(string labelText, List<string> checkBoxes)
        {
            // Unlike CreateRadioButtons, the label text is set before the panel is created; the
            // effect is the same.
            _label.Text = labelText;
            FlowLayoutPanel pnlControl = new FlowLayoutPanel();
            if (!_toggleButtonLeftToRightFlow)
            {
                pnlControl.FlowDirection = FlowDirection.RightToLeft;
                // Reversed in place for the same reading order as the radio buttons.
                checkBoxes.Reverse();
            }
            pnlControl.Dock = DockStyle.Fill;

            foreach (string check in checkBoxes)
            {
                CheckBox chk = new CheckBox();
                // Item string kept in both Tag and Text, as for radio buttons.
                chk.Tag = chk.Text = check;
                
                if (RadioCheckTextAbove)
                {
                    if (RadioCheckDisplayText)
                    {
                        chk.Height += 10;
                        chk.TextAlign = ContentAlignment.BottomCenter;
                        chk.CheckAlign = ContentAlignment.BottomCenter;
                        _label.Padding = new Padding(0, 18, 0, 0);
                    }
                    else
                    {
                        chk.TextAlign = ContentAlignment.MiddleCenter;
                        chk.CheckAlign = ContentAlignment.MiddleCenter;
                    }
                    UpdateControlWidth(chk, 0);
                }
                else
                {
                    //Add 20 pixels to compensate for the radio button (There are no control SetSize values for Controls)
                    UpdateControlWidth(chk, 20);
                }
                if (!RadioCheckDisplayText)
                {
                    chk.Text = string.Empty;
                }
                pnlControl.Controls.Add(chk);
            }

            return pnlControl;
        }

        /// <summary>
        /// Sets the width to the measured text width plus controlWidth, which defaults to 20.
        /// </summary>
        private void UpdateControlWidth(Control control, int controlWidth = 20)
        {
            control.Width = GetControlWidth(control) + controlWidth;
        }

        /// <summary>
        /// Measures the control's Text in its Font using a Graphics from CreateGraphics; the
        /// fraction is truncated and padding is not included, hence the 5 and 20 pixel allowances
        /// callers add.
        /// </summary>
        private int GetControlWidth(Control control)
        {
            //create a graphics object for the component
            Graphics g = control.CreateGraphics();
           
            //determine the size of the string to display
            //pass the component that we want to get the width of in the perameters
            return (int)g.MeasureString(control.Text, control.Font).Width;
        }

        #endregion
        //!--------------------[RowBinding]-------------------- !//
        #region RowBinding Code

        public void DisplayRow(DataRow row)
        {
            // Wraps the single row in a one-element array and shows it through DisplayRows.
            DisplayRows(new DataRow[] { row });
        }

        public void DisplayRows(DataRow[] rows)
        {
            // Does nothing until a bound rebuild has created a primary binder.
            if (_controlRowBinder != null)
            {
                // Extra binders are cleared first so they do not keep showing rows from an earlier
                // call; DisplayExtraRows must be called after this to fill them again.
                foreach (ControlRowBinder binder in _extraControlRowBinders.Values)
                {
                    binder.ClearRow();
                }
                // The binder is enabled before the rows are passed to it by ref.
                _controlRowBinder.Enabled = true;
                _controlRowBinder.DisplayRows(ref rows);
            }
        }

        /// <summary>
        /// Binds another section field, under the caller's key, to the editor already generated;
        /// only the table and field are checked, so the editor must exist before this call.
        /// </summary>
        public void AddExtraBinder(string key, string sectionName, string fieldName)
        {
            if (EdgeFormat != null &&
                EdgeFormat.Edd.Tables.Contains(sectionName) &&
                EdgeFormat.Edd.Tables[sectionName].Columns.Contains(fieldName))
            {
                EddFormatDefinition edd = EdgeFormat.Edd;
                if (ProxyControlType == ControlType.DropDown)
                {
                    // The as cast gives null when the generated editor is not a combo.
                    UltraComboEditor controlCombo = _controlPanel.Controls[0] as UltraComboEditor;
                    _extraControlRowBinders.Add(key, new ControlRowBinderDropDown(ref controlCombo, ref edd, sectionName, fieldName));
                }
                else if (ProxyControlType == ControlType.CheckBox)
                {
                    // For check boxes and radio buttons the binder is given _controlPanel itself,
                    // which contains the generated flow panel.
                    Control ctrlPanel = _controlPanel;
                    _extraControlRowBinders.Add(key, new ControlRowBinderCheckBoxPanel(ref ctrlPanel, ref edd, sectionName, fieldName));
                }
                else if (ProxyControlType == ControlType.Radio)
                {
                    Control ctrlPanel = _controlPanel;
                    _extraControlRowBinders.Add(key, new ControlRowBinderRadioPanel(ref ctrlPanel, ref edd, sectionName, fieldName));
                }
                else if (ProxyControlType == ControlType.DateTime)
                {
                    // Precondition: an editor must already be in _controlPanel, or indexing
                    // Controls[0] throws.
                    Control controlDTE = _controlPanel.Controls[0];
                    _extraControlRowBinders.Add(key, new ControlRowBinder(ref controlDTE, ref edd, sectionName, fieldName));
                }
                else
                {
                    Control controlText = _controlPanel.Controls[0];
                    _extraControlRowBinders.Add(key, new ControlRowBinder(ref controlText, ref edd, sectionName, fieldName));
                }
                // Extra binders report missing rows through the same NoRowPresent event as the
                // primary binder.
                _extraControlRowBinders[key].NoRowPresentForDataEntry += ControlRowBinderNoRowPresentForDataEntry;
            }
        }

        public void RemoveExtraBinder(string key)
        {
            // An unknown key is ignored; a known one has its handler detached before removal.
            if (_extraControlRowBinders.ContainsKey(key))
            {
                _extraControlRowBinders[key].NoRowPresentForDataEntry -= ControlRowBinderNoRowPresentForDataEntry;
                _extraControlRowBinders.Remove(key);
            }
        }

        public void DisplayExtraRows(string key, DataRow[] rows)
        {
            // An unknown key is ignored; unlike DisplayRows, the other binders are left as they
            // are.
            if (_extraControlRowBinders.ContainsKey(key))
            {
                _extraControlRowBinders[key].Enabled = true;
                _extraControlRowBinders[key].DisplayRows(ref rows);
            }
        }

        /// <summary>
        /// Clears all current bindings on the control. Should be called before dislaying a new row.
        /// </summary>
        public void Reset()
        {
            // Extra binders are cleared first, then the primary binder is reset, then every extra
            // binder is reset.
            foreach (ControlRowBinder binder in _extraControlRowBinders.Values)
            {
                binder.ClearRow();
            }
            if (_controlRowBinder != null)
            {
                _controlRowBinder.Reset();
            }
            foreach (ControlRowBinder binder in _extraControlRowBinders.Values)
            {
                binder.Reset();
            }
        }

        /// <summary>
        /// At Design Time we cannot see the controls because we do not have a Edd to Bind Them too. This method generates a default
        /// EDGE Format that allows the controls to be seen during Design Time.
        /// </summary>
        private SyreRa.EDGE.Format GetDesignTimeFormat()
        {
            // Built once and kept in the static field; a failed build leaves it null, so the next
            // getter call tries again.
            if (DesignTimeFormat == null)
            {
                try
                {
                    // Parent is passed to the constructor, so whichever instance builds the Format
                    // first supplies it for every later instance.
                    DesignTimeFormat = new SyreRa.EDGE.Format(
                        @"D:\Syrera\Hg\EDGE\EDGE\Formats\EDGE_SPM\EDGE.xsd",
                        "EDGE",
                        Parent,
                        @"D:\Syrera\Hg\EDGE\EDGE\Formats\EDGE_SPM\EDGE.rvf");

                }
                catch (Exception)
                {
                    DesignTimeFormat = null;
                }

            }
            return DesignTimeFormat;
        }

        /// <summary>
        /// Walks the control tree and returns all Proxy Controls
        /// </summary>
        public static List<ProxyControl> GetProxyControls(Control control)
        {
            // Depth-first walk in Controls order; a ProxyControl's own children are not searched,
            // so nested ones inside it are not returned.
            List<ProxyControl> proxyControls = new List<ProxyControl>();
            foreach (Control ctrl in control.Controls)
            {
                if (ctrl is ProxyControl)
                {
                    proxyControls.Add(ctrl as ProxyControl);
                }
                else if (ctrl.Controls.Count > 0)
                {
                    proxyControls.AddRange(GetProxyControls(ctrl));
                }
            }
            return proxyControls;
        }

        #endregion
        /// <summary>
        /// Raised whenever the primary binder or any extra binder reports that no row is present
        /// for data entry.
        /// </summary>
        public event IControlRowBinder.NoRowPresentForDataEntryEventHandler NoRowPresent;
    }
}
