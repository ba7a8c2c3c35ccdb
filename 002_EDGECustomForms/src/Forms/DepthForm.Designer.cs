namespace EDGE.CustomForms.Forms
{
    partial class DepthForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("UltraToolbar1");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("New");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Save");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Print");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("max_restore");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool1 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("drill_settings");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Settings_Tool");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool("New");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Save");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool8 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Print");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool3 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("SampleID");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool9 = new Infragistics.Win.UltraWinToolbars.ButtonTool("max_restore");
            Infragistics.Win.UltraWinToolbars.LabelTool labelTool1 = new Infragistics.Win.UltraWinToolbars.LabelTool("Parameters");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool4 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu.MAG");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool5 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu.Analyte");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool10 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_results");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool11 = new Infragistics.Win.UltraWinToolbars.ButtonTool("lock");
            Infragistics.Win.UltraWinToolbars.LabelTool labelTool2 = new Infragistics.Win.UltraWinToolbars.LabelTool("cocLabel");
            Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxTool1 = new Infragistics.Win.UltraWinToolbars.ComboBoxTool("currentCocSelected");
            Infragistics.Win.ValueList valueList1 = new Infragistics.Win.ValueList(0);
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool12 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NEW_COC");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool6 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Water_Purge_Columns");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool13 = new Infragistics.Win.UltraWinToolbars.ButtonTool("LOCATION_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool14 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SAMPLE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool15 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CLIMATE_CONDITIONS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool16 = new Infragistics.Win.UltraWinToolbars.ButtonTool("WATER_LEVEL_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool17 = new Infragistics.Win.UltraWinToolbars.ButtonTool("VOLUMNE_PURGE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool18 = new Infragistics.Win.UltraWinToolbars.ButtonTool("WATER_LEVEL_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool19 = new Infragistics.Win.UltraWinToolbars.ButtonTool("VOLUMNE_PURGE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool20 = new Infragistics.Win.UltraWinToolbars.ButtonTool("LOCATION_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool21 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SAMPLE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool22 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CLIMATE_CONDITIONS");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool7 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Settings_Tool");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool23 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_depth_column");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool24 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_depth_column");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool8 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("drill_settings");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool25 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_section");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool26 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_section");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Signature_Button", "");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.ultraToolbarsManager1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.GeoForm_Fill_Panel = new System.Windows.Forms.Panel();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.ultraButton1 = new Infragistics.Win.Misc.UltraButton();
            this._titleLabel = new System.Windows.Forms.Label();
            this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this._depthUltraExpandableGroupBox = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel1 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this._depthGridControl = new EDGE.CustomForms.Controls.DepthGridControl();
            this.ultraExpandableGroupBox1 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel2 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ucSignature1 = new SyreRa.EDGE.ucSignature();
            this._edgePrintDocument = new SyreRa.EDGE.Extra.Controls.EDGEPrintDocument();
            this._ultraPrintPreviewDialog = new Infragistics.Win.Printing.UltraPrintPreviewDialog(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).BeginInit();
            this.GeoForm_Fill_Panel.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            this.panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._depthUltraExpandableGroupBox)).BeginInit();
            this._depthUltraExpandableGroupBox.SuspendLayout();
            this.ultraExpandableGroupBoxPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox1)).BeginInit();
            this.ultraExpandableGroupBox1.SuspendLayout();
            this.ultraExpandableGroupBoxPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Top
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.Location = new System.Drawing.Point(0, 0);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Top";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.Size = new System.Drawing.Size(930, 25);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // ultraToolbarsManager1
            // 
            this.ultraToolbarsManager1.DesignerFlags = 1;
            this.ultraToolbarsManager1.DockWithinContainer = this;
            this.ultraToolbarsManager1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            ultraToolbar1.DockedColumn = 0;
            ultraToolbar1.DockedRow = 0;
            ultraToolbar1.FloatingSize = new System.Drawing.Size(381, 72);
            popupMenuTool1.InstanceProps.IsFirstInGroup = true;
            ultraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool1,
            buttonTool2,
            buttonTool3,
            buttonTool4,
            popupMenuTool1,
            popupMenuTool2});
            ultraToolbar1.Text = "UltraToolbar1";
            this.ultraToolbarsManager1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            ultraToolbar1});
            buttonTool5.SharedPropsInternal.Caption = "New";
            buttonTool5.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool6.SharedPropsInternal.Caption = "Delete";
            buttonTool6.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool7.SharedPropsInternal.Caption = "Save";
            buttonTool7.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool8.SharedPropsInternal.Caption = "Print";
            buttonTool8.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool3.SharedPropsInternal.Caption = "Sample:";
            buttonTool9.SharedPropsInternal.Caption = "Max/Restore";
            buttonTool9.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            labelTool1.SharedPropsInternal.Caption = "Parameters:";
            labelTool1.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool4.SharedPropsInternal.Caption = "Group";
            popupMenuTool5.SharedPropsInternal.Caption = "Individual";
            buttonTool10.SharedPropsInternal.Caption = "New Reading";
            buttonTool10.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool11.SharedPropsInternal.Caption = "Lock";
            buttonTool11.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            labelTool2.SharedPropsInternal.Caption = "Current COC:";
            labelTool2.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            comboBoxTool1.SharedPropsInternal.Caption = "ComboBoxTool1";
            comboBoxTool1.ValueList = valueList1;
            buttonTool12.SharedPropsInternal.Caption = "New";
            buttonTool12.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool6.SharedPropsInternal.Caption = "Columns";
            popupMenuTool6.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool13,
            buttonTool14,
            buttonTool15,
            buttonTool16,
            buttonTool17});
            buttonTool18.SharedPropsInternal.Caption = "Water Level";
            buttonTool19.SharedPropsInternal.Caption = "Volumne & Purge";
            buttonTool20.SharedPropsInternal.Caption = "Location";
            buttonTool21.SharedPropsInternal.Caption = "Sample";
            buttonTool22.SharedPropsInternal.Caption = "Climate Conditions";
            popupMenuTool7.SharedPropsInternal.Caption = "Depth Settings";
            popupMenuTool7.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool7.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool23});
            buttonTool24.SharedPropsInternal.Caption = "New Depth Column";
            popupMenuTool8.SharedPropsInternal.Caption = "Data Sections";
            popupMenuTool8.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool8.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool25});
            buttonTool26.SharedPropsInternal.Caption = "New Section";
            stateButtonTool1.SharedPropsInternal.Caption = "Signature";
            stateButtonTool1.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            this.ultraToolbarsManager1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool5,
            buttonTool6,
            buttonTool7,
            buttonTool8,
            popupMenuTool3,
            buttonTool9,
            labelTool1,
            popupMenuTool4,
            popupMenuTool5,
            buttonTool10,
            buttonTool11,
            labelTool2,
            comboBoxTool1,
            buttonTool12,
            popupMenuTool6,
            buttonTool18,
            buttonTool19,
            buttonTool20,
            buttonTool21,
            buttonTool22,
            popupMenuTool7,
            buttonTool24,
            popupMenuTool8,
            buttonTool26,
            stateButtonTool1});
            this.ultraToolbarsManager1.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.UltraToolbarsManagerToolClick);
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Location = new System.Drawing.Point(0, 662);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Size = new System.Drawing.Size(930, 0);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Left
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.Location = new System.Drawing.Point(0, 25);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Left";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.Size = new System.Drawing.Size(0, 637);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Right
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Location = new System.Drawing.Point(930, 25);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Right";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Size = new System.Drawing.Size(0, 637);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // GeoForm_Fill_Panel
            // 
            this.GeoForm_Fill_Panel.AutoScroll = true;
            this.GeoForm_Fill_Panel.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.GeoForm_Fill_Panel.Controls.Add(this.flowLayoutPanel1);
            this.GeoForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default;
            this.GeoForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GeoForm_Fill_Panel.Location = new System.Drawing.Point(0, 25);
            this.GeoForm_Fill_Panel.Name = "GeoForm_Fill_Panel";
            this.GeoForm_Fill_Panel.Size = new System.Drawing.Size(930, 637);
            this.GeoForm_Fill_Panel.TabIndex = 9;
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.Controls.Add(this.panel2);
            this.flowLayoutPanel1.Controls.Add(this.flowLayoutPanel2);
            this.flowLayoutPanel1.Controls.Add(this._depthUltraExpandableGroupBox);
            this.flowLayoutPanel1.Controls.Add(this.ultraExpandableGroupBox1);
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(819, 587);
            this.flowLayoutPanel1.TabIndex = 105;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.ultraButton1);
            this.panel2.Controls.Add(this._titleLabel);
            this.panel2.Location = new System.Drawing.Point(3, 3);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(813, 30);
            this.panel2.TabIndex = 103;
            // 
            // ultraButton1
            // 
            appearance1.ForeColor = System.Drawing.Color.Red;
            this.ultraButton1.Appearance = appearance1;
            this.ultraButton1.AutoSize = true;
            this.ultraButton1.Location = new System.Drawing.Point(6, 3);
            this.ultraButton1.Name = "ultraButton1";
            this.ultraButton1.Size = new System.Drawing.Size(75, 24);
            this.ultraButton1.TabIndex = 8;
            this.ultraButton1.Text = "ultraButton1";
            this.ultraButton1.Visible = false;
            // 
            // _titleLabel
            // 
            this._titleLabel.AutoSize = true;
            this._titleLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._titleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this._titleLabel.Location = new System.Drawing.Point(239, 4);
            this._titleLabel.Name = "_titleLabel";
            this._titleLabel.Size = new System.Drawing.Size(120, 24);
            this._titleLabel.TabIndex = 7;
            this._titleLabel.Text = "Depth Form";
            // 
            // flowLayoutPanel2
            // 
            this.flowLayoutPanel2.AutoSize = true;
            this.flowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel2.Location = new System.Drawing.Point(3, 39);
            this.flowLayoutPanel2.Name = "flowLayoutPanel2";
            this.flowLayoutPanel2.Size = new System.Drawing.Size(0, 0);
            this.flowLayoutPanel2.TabIndex = 108;
            // 
            // _depthUltraExpandableGroupBox
            // 
            this._depthUltraExpandableGroupBox.Controls.Add(this.ultraExpandableGroupBoxPanel1);
            this._depthUltraExpandableGroupBox.ExpandedSize = new System.Drawing.Size(807, 302);
            appearance2.FontData.BoldAsString = "True";
            this._depthUltraExpandableGroupBox.HeaderAppearance = appearance2;
            this._depthUltraExpandableGroupBox.Location = new System.Drawing.Point(3, 45);
            this._depthUltraExpandableGroupBox.Name = "_depthUltraExpandableGroupBox";
            this._depthUltraExpandableGroupBox.Size = new System.Drawing.Size(807, 302);
            this._depthUltraExpandableGroupBox.TabIndex = 108;
            this._depthUltraExpandableGroupBox.Text = "Depth Grid";
            // 
            // ultraExpandableGroupBoxPanel1
            // 
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this._depthGridControl);
            this.ultraExpandableGroupBoxPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel1.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel1.Name = "ultraExpandableGroupBoxPanel1";
            this.ultraExpandableGroupBoxPanel1.Size = new System.Drawing.Size(801, 280);
            this.ultraExpandableGroupBoxPanel1.TabIndex = 0;
            // 
            // _depthGridControl
            // 
            this._depthGridControl.AutoExpandHeight = false;
            this._depthGridControl.AutoHeightSize = 50;
            this._depthGridControl.DepthWidthPercent = 0;
            this._depthGridControl.EDGEFormat = null;
            this._depthGridControl.Location = new System.Drawing.Point(3, 3);
            this._depthGridControl.Name = "_depthGridControl";
            this._depthGridControl.Size = new System.Drawing.Size(795, 274);
            this._depthGridControl.TabIndex = 107;
            // 
            // ultraExpandableGroupBox1
            // 
            this.ultraExpandableGroupBox1.Controls.Add(this.ultraExpandableGroupBoxPanel2);
            this.ultraExpandableGroupBox1.ExpandedSize = new System.Drawing.Size(807, 213);
            this.ultraExpandableGroupBox1.Location = new System.Drawing.Point(3, 353);
            this.ultraExpandableGroupBox1.Name = "ultraExpandableGroupBox1";
            this.ultraExpandableGroupBox1.Size = new System.Drawing.Size(807, 213);
            this.ultraExpandableGroupBox1.TabIndex = 110;
            this.ultraExpandableGroupBox1.Text = "Signature";
            // 
            // ultraExpandableGroupBoxPanel2
            // 
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this.ucSignature1);
            this.ultraExpandableGroupBoxPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel2.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel2.Name = "ultraExpandableGroupBoxPanel2";
            this.ultraExpandableGroupBoxPanel2.Size = new System.Drawing.Size(801, 191);
            this.ultraExpandableGroupBoxPanel2.TabIndex = 0;
            // 
            // ucSignature1
            // 
            this.ucSignature1.DataRow = null;
            this.ucSignature1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucSignature1.EDGEFormat = null;
            this.ucSignature1.Location = new System.Drawing.Point(0, 0);
            this.ucSignature1.Name = "ucSignature1";
            this.ucSignature1.SaveFolder = null;
            this.ucSignature1.ShowControlPanel = true;
            this.ucSignature1.SignatureName = null;
            this.ucSignature1.Size = new System.Drawing.Size(801, 191);
            this.ucSignature1.TabIndex = 109;
            this.ucSignature1.TabName = null;
            // 
            // _edgePrintDocument
            // 
            this._edgePrintDocument.Control = this.flowLayoutPanel1;
            this._edgePrintDocument.HorazontalPresentationValue = SyreRa.EDGE.Extra.Controls.EDGEPrintDocument.HorazontalPresentation.Center;
            this._edgePrintDocument.IgnorePanels = false;
            this._edgePrintDocument.PageBreakOnControl = false;
            this._edgePrintDocument.VerticalPresentationValue = SyreRa.EDGE.Extra.Controls.EDGEPrintDocument.VerticalPresentation.Top;
            // 
            // _ultraPrintPreviewDialog
            // 
            this._ultraPrintPreviewDialog.Document = this._edgePrintDocument;
            this._ultraPrintPreviewDialog.Name = "_ultraPrintPreviewDialog";
            // 
            // DepthForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(930, 662);
            this.Controls.Add(this.GeoForm_Fill_Panel);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top);
            this.Name = "DepthForm";
            this.ShowIcon = false;
            this.Text = "GeoForm";
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).EndInit();
            this.GeoForm_Fill_Panel.ResumeLayout(false);
            this.GeoForm_Fill_Panel.PerformLayout();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._depthUltraExpandableGroupBox)).EndInit();
            this._depthUltraExpandableGroupBox.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox1)).EndInit();
            this.ultraExpandableGroupBox1.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel2.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private Infragistics.Win.UltraWinToolbars.UltraToolbarsManager ultraToolbarsManager1;
        private System.Windows.Forms.Panel GeoForm_Fill_Panel;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Left;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Right;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Top;
        private System.Windows.Forms.Panel panel2;
        private Infragistics.Win.Misc.UltraButton ultraButton1;
        internal System.Windows.Forms.Label _titleLabel;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private EDGE.CustomForms.Controls.DepthGridControl _depthGridControl;
        private Infragistics.Win.Misc.UltraExpandableGroupBox _depthUltraExpandableGroupBox;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel1;
        private SyreRa.EDGE.Extra.Controls.EDGEPrintDocument _edgePrintDocument;
        private Infragistics.Win.Printing.UltraPrintPreviewDialog _ultraPrintPreviewDialog;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
        private SyreRa.EDGE.ucSignature ucSignature1;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox1;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel2;
    }
}
