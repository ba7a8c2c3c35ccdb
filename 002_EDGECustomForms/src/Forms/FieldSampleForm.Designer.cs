namespace EDGE.CustomForms.Forms
{
    partial class FieldSampleForm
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("UltraToolbar1");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("New");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Save");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Print");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool("max_restore");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool1 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("SampleID");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Water_Purge_Columns");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool("lock");
            Infragistics.Win.UltraWinToolbars.LabelTool labelTool1 = new Infragistics.Win.UltraWinToolbars.LabelTool("Parameters");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool3 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu.MAG");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool4 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu.Analyte");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_results");
            Infragistics.Win.UltraWinToolbars.LabelTool labelTool2 = new Infragistics.Win.UltraWinToolbars.LabelTool("cocLabel");
            Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxTool1 = new Infragistics.Win.UltraWinToolbars.ComboBoxTool("currentCocSelected");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool8 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NEW_COC");
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar2 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("UltraToolbar2");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool9 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.label");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool10 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.configure");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool11 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.export");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool12 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.cancel");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool13 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.info");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool14 = new Infragistics.Win.UltraWinToolbars.ButtonTool("New");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool15 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool16 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Save");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool17 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Print");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool5 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("SampleID");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool18 = new Infragistics.Win.UltraWinToolbars.ButtonTool("max_restore");
            Infragistics.Win.UltraWinToolbars.LabelTool labelTool3 = new Infragistics.Win.UltraWinToolbars.LabelTool("Parameters");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool6 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu.MAG");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool7 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu.Analyte");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool19 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_results");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool20 = new Infragistics.Win.UltraWinToolbars.ButtonTool("lock");
            Infragistics.Win.UltraWinToolbars.LabelTool labelTool4 = new Infragistics.Win.UltraWinToolbars.LabelTool("cocLabel");
            Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxTool2 = new Infragistics.Win.UltraWinToolbars.ComboBoxTool("currentCocSelected");
            Infragistics.Win.ValueList valueList1 = new Infragistics.Win.ValueList(0);
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool21 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NEW_COC");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool8 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Water_Purge_Columns");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool22 = new Infragistics.Win.UltraWinToolbars.ButtonTool("LOCATION_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool23 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SAMPLE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool24 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CLIMATE_CONDITIONS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool25 = new Infragistics.Win.UltraWinToolbars.ButtonTool("WATER_LEVEL_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool26 = new Infragistics.Win.UltraWinToolbars.ButtonTool("VOLUMNE_PURGE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool27 = new Infragistics.Win.UltraWinToolbars.ButtonTool("WATER_LEVEL_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool28 = new Infragistics.Win.UltraWinToolbars.ButtonTool("VOLUMNE_PURGE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool29 = new Infragistics.Win.UltraWinToolbars.ButtonTool("LOCATION_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool30 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SAMPLE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool31 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CLIMATE_CONDITIONS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool32 = new Infragistics.Win.UltraWinToolbars.ButtonTool("aaa");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool33 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.label");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool34 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.configure");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool35 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.export");
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool36 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.cancel");
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool37 = new Infragistics.Win.UltraWinToolbars.ButtonTool("edef.info");
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance28 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance29 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance30 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance31 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance32 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance33 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance34 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance35 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance36 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance37 = new Infragistics.Win.Appearance();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.ultraToolbarsManager1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.GroundwaterForm_Fill_Panel = new System.Windows.Forms.Panel();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.ultraButton1 = new Infragistics.Win.Misc.UltraButton();
            this._titleLabel = new System.Windows.Forms.Label();
            this._locationUltraExpandableGroupBox = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel5 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.sampleUltraExpandableGroupBox = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel6 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.proxyControl9 = new EDGE.CustomForms.Controls.ProxyControl();
            this.proxyControl8 = new EDGE.CustomForms.Controls.ProxyControl();
            this.proxyControl20 = new EDGE.CustomForms.Controls.ProxyControl();
            this.ultraExpandableGroupBox4 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel4 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this._waterLevelDataUltraExpandableGroupBox = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this._waterLevelDataUltraExpandableGroupBoxPanel = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this._volumnePurgeUltraExpandableGroupBox = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this._volumnePurgeUltraExpandableGroupBoxPanel = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraExpandableGroupBox3 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel3 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.flowLayoutPanel3 = new System.Windows.Forms.FlowLayoutPanel();
            this._resultUltraGrid = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.ultraExpandableGroupBox2 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel2 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this.cocSelector1 = new EDGE.CustomForms.Controls.COCSelector();
            this.cocContainerControl1 = new SyreRa.EDGE.Extra.COC.COCContainerControl();
            this._labUltraTextEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.label1 = new System.Windows.Forms.Label();
            this.ultraGrid1 = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.edgePrintDocument1 = new SyreRa.EDGE.Extra.Controls.EDGEPrintDocument();
            this.ultraPrintPreviewDialog1 = new Infragistics.Win.Printing.UltraPrintPreviewDialog(this.components);
            this.ultraExpandableGroupBox1 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel1 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ucSignature1 = new SyreRa.EDGE.ucSignature();
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).BeginInit();
            this.GroundwaterForm_Fill_Panel.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._locationUltraExpandableGroupBox)).BeginInit();
            this._locationUltraExpandableGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.sampleUltraExpandableGroupBox)).BeginInit();
            this.sampleUltraExpandableGroupBox.SuspendLayout();
            this.ultraExpandableGroupBoxPanel6.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox4)).BeginInit();
            this.ultraExpandableGroupBox4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._waterLevelDataUltraExpandableGroupBox)).BeginInit();
            this._waterLevelDataUltraExpandableGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._volumnePurgeUltraExpandableGroupBox)).BeginInit();
            this._volumnePurgeUltraExpandableGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox3)).BeginInit();
            this.ultraExpandableGroupBox3.SuspendLayout();
            this.ultraExpandableGroupBoxPanel3.SuspendLayout();
            this.flowLayoutPanel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._resultUltraGrid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox2)).BeginInit();
            this.ultraExpandableGroupBox2.SuspendLayout();
            this.ultraExpandableGroupBoxPanel2.SuspendLayout();
            this.flowLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._labUltraTextEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGrid1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox1)).BeginInit();
            this.ultraExpandableGroupBox1.SuspendLayout();
            this.ultraExpandableGroupBoxPanel1.SuspendLayout();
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
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.Size = new System.Drawing.Size(831, 50);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // ultraToolbarsManager1
            // 
            this.ultraToolbarsManager1.DesignerFlags = 1;
            this.ultraToolbarsManager1.DockWithinContainer = this;
            this.ultraToolbarsManager1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            this.ultraToolbarsManager1.ShowFullMenusDelay = 500;
            ultraToolbar1.DockedColumn = 0;
            ultraToolbar1.DockedRow = 0;
            ultraToolbar1.FloatingSize = new System.Drawing.Size(381, 72);
            popupMenuTool2.InstanceProps.IsFirstInGroup = true;
            buttonTool6.InstanceProps.IsFirstInGroup = true;
            labelTool2.InstanceProps.IsFirstInGroup = true;
            ultraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool1,
            buttonTool2,
            buttonTool3,
            buttonTool4,
            buttonTool5,
            popupMenuTool1,
            popupMenuTool2,
            buttonTool6,
            labelTool1,
            popupMenuTool3,
            popupMenuTool4,
            buttonTool7,
            labelTool2,
            comboBoxTool1,
            buttonTool8});
            ultraToolbar1.Text = "UltraToolbar1";
            ultraToolbar2.DockedColumn = 0;
            ultraToolbar2.DockedRow = 1;
            ultraToolbar2.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool9,
            buttonTool10,
            buttonTool11,
            buttonTool12,
            buttonTool13});
            ultraToolbar2.Text = "UltraToolbar2";
            this.ultraToolbarsManager1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            ultraToolbar1,
            ultraToolbar2});
            buttonTool14.SharedPropsInternal.Caption = "New";
            buttonTool14.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool15.SharedPropsInternal.Caption = "Delete";
            buttonTool15.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool16.SharedPropsInternal.Caption = "Save";
            buttonTool16.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool17.SharedPropsInternal.Caption = "Print";
            buttonTool17.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool5.SharedPropsInternal.Caption = "Sample:";
            buttonTool18.SharedPropsInternal.Caption = "Max/Restore";
            buttonTool18.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            labelTool3.SharedPropsInternal.Caption = "Parameters:";
            labelTool3.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool6.SharedPropsInternal.Caption = "Group";
            popupMenuTool7.SharedPropsInternal.Caption = "Individual";
            buttonTool19.SharedPropsInternal.Caption = "New Reading";
            buttonTool19.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool20.SharedPropsInternal.Caption = "Lock";
            buttonTool20.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            labelTool4.SharedPropsInternal.Caption = "Current COC:";
            labelTool4.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            comboBoxTool2.SharedPropsInternal.Caption = "ComboBoxTool1";
            comboBoxTool2.ValueList = valueList1;
            buttonTool21.SharedPropsInternal.Caption = "New";
            buttonTool21.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool8.SharedPropsInternal.Caption = "Columns";
            popupMenuTool8.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool22,
            buttonTool23,
            buttonTool24,
            buttonTool25,
            buttonTool26});
            buttonTool27.SharedPropsInternal.Caption = "Water Level Purge";
            buttonTool28.SharedPropsInternal.Caption = "Volume & Purge";
            buttonTool29.SharedPropsInternal.Caption = "Location";
            buttonTool30.SharedPropsInternal.Caption = "Sample";
            buttonTool31.SharedPropsInternal.Caption = "Climate Conditions";
            buttonTool32.SharedPropsInternal.Caption = "aaa";
            appearance1.Image = global::EDGE.CustomForms.Properties.Resources.WindowCascadeConfigure16;
            buttonTool33.SharedPropsInternal.AppearancesSmall.Appearance = appearance1;
            buttonTool33.SharedPropsInternal.Caption = "EDGE Lite:";
            buttonTool33.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
            appearance2.Image = global::EDGE.CustomForms.Properties.Resources.Settings16;
            buttonTool34.SharedPropsInternal.AppearancesSmall.Appearance = appearance2;
            buttonTool34.SharedPropsInternal.Caption = "Configure Export";
            buttonTool34.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
            appearance3.Image = global::EDGE.CustomForms.Properties.Resources.Move_Next__Arrow__Black2432;
            buttonTool35.SharedPropsInternal.AppearancesSmall.Appearance = appearance3;
            buttonTool35.SharedPropsInternal.Caption = "Export Selected Items";
            buttonTool35.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
            appearance4.Image = global::EDGE.CustomForms.Properties.Resources.remove_32x32;
            buttonTool36.SharedPropsInternal.AppearancesSmall.Appearance = appearance4;
            buttonTool36.SharedPropsInternal.Caption = "Cancel Export of Selected Items";
            buttonTool36.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
            appearance5.Image = global::EDGE.CustomForms.Properties.Resources.Info_16x16;
            buttonTool37.SharedPropsInternal.AppearancesSmall.Appearance = appearance5;
            buttonTool37.SharedPropsInternal.Caption = "EDGE Lite Message: N/A";
            buttonTool37.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
            this.ultraToolbarsManager1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool14,
            buttonTool15,
            buttonTool16,
            buttonTool17,
            popupMenuTool5,
            buttonTool18,
            labelTool3,
            popupMenuTool6,
            popupMenuTool7,
            buttonTool19,
            buttonTool20,
            labelTool4,
            comboBoxTool2,
            buttonTool21,
            popupMenuTool8,
            buttonTool27,
            buttonTool28,
            buttonTool29,
            buttonTool30,
            buttonTool31,
            buttonTool32,
            buttonTool33,
            buttonTool34,
            buttonTool35,
            buttonTool36,
            buttonTool37});
            this.ultraToolbarsManager1.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.UltraToolbarsManagerToolClick);
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Location = new System.Drawing.Point(0, 699);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Size = new System.Drawing.Size(831, 0);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Left
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.Location = new System.Drawing.Point(0, 50);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Left";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.Size = new System.Drawing.Size(0, 649);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Right
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Location = new System.Drawing.Point(831, 50);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Right";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Size = new System.Drawing.Size(0, 649);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // GroundwaterForm_Fill_Panel
            // 
            this.GroundwaterForm_Fill_Panel.AutoScroll = true;
            this.GroundwaterForm_Fill_Panel.Controls.Add(this.flowLayoutPanel1);
            this.GroundwaterForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default;
            this.GroundwaterForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroundwaterForm_Fill_Panel.Location = new System.Drawing.Point(0, 50);
            this.GroundwaterForm_Fill_Panel.Name = "GroundwaterForm_Fill_Panel";
            this.GroundwaterForm_Fill_Panel.Size = new System.Drawing.Size(831, 649);
            this.GroundwaterForm_Fill_Panel.TabIndex = 8;
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.flowLayoutPanel1.Controls.Add(this.panel1);
            this.flowLayoutPanel1.Controls.Add(this._locationUltraExpandableGroupBox);
            this.flowLayoutPanel1.Controls.Add(this.sampleUltraExpandableGroupBox);
            this.flowLayoutPanel1.Controls.Add(this.ultraExpandableGroupBox4);
            this.flowLayoutPanel1.Controls.Add(this._waterLevelDataUltraExpandableGroupBox);
            this.flowLayoutPanel1.Controls.Add(this._volumnePurgeUltraExpandableGroupBox);
            this.flowLayoutPanel1.Controls.Add(this.ultraExpandableGroupBox3);
            this.flowLayoutPanel1.Controls.Add(this.ultraExpandableGroupBox2);
            this.flowLayoutPanel1.Controls.Add(this.ultraExpandableGroupBox1);
            this.flowLayoutPanel1.Controls.Add(this.ultraGrid1);
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(813, 966);
            this.flowLayoutPanel1.TabIndex = 0;
            this.flowLayoutPanel1.WrapContents = false;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.ultraButton1);
            this.panel1.Controls.Add(this._titleLabel);
            this.panel1.Location = new System.Drawing.Point(3, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(800, 30);
            this.panel1.TabIndex = 101;
            // 
            // ultraButton1
            // 
            appearance6.ForeColor = System.Drawing.Color.Red;
            this.ultraButton1.Appearance = appearance6;
            this.ultraButton1.AutoSize = true;
            this.ultraButton1.Location = new System.Drawing.Point(6, 3);
            this.ultraButton1.Name = "ultraButton1";
            this.ultraButton1.Size = new System.Drawing.Size(75, 24);
            this.ultraButton1.TabIndex = 8;
            this.ultraButton1.Text = "ultraButton1";
            this.ultraButton1.Visible = false;
            this.ultraButton1.Click += new System.EventHandler(this.ultraButton1_Click);
            // 
            // _titleLabel
            // 
            this._titleLabel.AutoSize = true;
            this._titleLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._titleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this._titleLabel.Location = new System.Drawing.Point(239, 4);
            this._titleLabel.Name = "_titleLabel";
            this._titleLabel.Size = new System.Drawing.Size(275, 24);
            this._titleLabel.TabIndex = 7;
            this._titleLabel.Text = "Surface Field Samples Form";
            // 
            // _locationUltraExpandableGroupBox
            // 
            appearance7.FontData.BoldAsString = "True";
            this._locationUltraExpandableGroupBox.Appearance = appearance7;
            this._locationUltraExpandableGroupBox.Controls.Add(this.ultraExpandableGroupBoxPanel5);
            this._locationUltraExpandableGroupBox.ExpandedSize = new System.Drawing.Size(800, 30);
            this._locationUltraExpandableGroupBox.Location = new System.Drawing.Point(3, 39);
            this._locationUltraExpandableGroupBox.Name = "_locationUltraExpandableGroupBox";
            this._locationUltraExpandableGroupBox.Size = new System.Drawing.Size(800, 30);
            this._locationUltraExpandableGroupBox.TabIndex = 11;
            this._locationUltraExpandableGroupBox.Text = "Location";
            // 
            // ultraExpandableGroupBoxPanel5
            // 
            this.ultraExpandableGroupBoxPanel5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel5.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel5.Name = "ultraExpandableGroupBoxPanel5";
            this.ultraExpandableGroupBoxPanel5.Size = new System.Drawing.Size(794, 8);
            this.ultraExpandableGroupBoxPanel5.TabIndex = 0;
            // 
            // sampleUltraExpandableGroupBox
            // 
            appearance8.FontData.BoldAsString = "True";
            this.sampleUltraExpandableGroupBox.Appearance = appearance8;
            this.sampleUltraExpandableGroupBox.Controls.Add(this.ultraExpandableGroupBoxPanel6);
            this.sampleUltraExpandableGroupBox.ExpandedSize = new System.Drawing.Size(800, 63);
            this.sampleUltraExpandableGroupBox.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.sampleUltraExpandableGroupBox.Location = new System.Drawing.Point(3, 75);
            this.sampleUltraExpandableGroupBox.Name = "sampleUltraExpandableGroupBox";
            this.sampleUltraExpandableGroupBox.Size = new System.Drawing.Size(800, 63);
            this.sampleUltraExpandableGroupBox.TabIndex = 108;
            this.sampleUltraExpandableGroupBox.Text = "Sample";
            // 
            // ultraExpandableGroupBoxPanel6
            // 
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.proxyControl9);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.proxyControl8);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.proxyControl20);
            this.ultraExpandableGroupBoxPanel6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel6.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel6.Name = "ultraExpandableGroupBoxPanel6";
            this.ultraExpandableGroupBoxPanel6.Size = new System.Drawing.Size(794, 41);
            this.ultraExpandableGroupBoxPanel6.TabIndex = 0;
            // 
            // proxyControl9
            // 
            this.proxyControl9.Location = new System.Drawing.Point(13, 3);
            this.proxyControl9.Name = "proxyControl9";
            this.proxyControl9.ProxyControlSpacing = 5;
            this.proxyControl9.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.TextBox;
            this.proxyControl9.ProxyDefaultTextboxWidth = null;
            this.proxyControl9.ProxyFixedWidth = 100;
            this.proxyControl9.ProxyLabelOverride = null;
            this.proxyControl9.ProxyLayout = EDGE.CustomForms.Controls.ProxyControl.Layout.SideBySide;
            this.proxyControl9.ProxyListOverride = null;
            this.proxyControl9.ProxyMultiLineTextBox = false;
            this.proxyControl9.ProxySectionField = "sys_sample_code";
            this.proxyControl9.ProxySectionName = "FieldSample_v1";
            this.proxyControl9.ProxySizeMethod = EDGE.CustomForms.Controls.ProxyControl.SizeMethod.FixedLabel;
            this.proxyControl9.RadioCheckDisplayText = true;
            this.proxyControl9.RadioCheckTextAbove = false;
            this.proxyControl9.Size = new System.Drawing.Size(380, 22);
            this.proxyControl9.TabIndex = 18;
            this.proxyControl9.ToggleButtonLeftToRightFlow = true;
            // 
            // proxyControl8
            // 
            this.proxyControl8.Location = new System.Drawing.Point(413, 3);
            this.proxyControl8.Name = "proxyControl8";
            this.proxyControl8.ProxyControlSpacing = 5;
            this.proxyControl8.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.Date;
            this.proxyControl8.ProxyDefaultTextboxWidth = null;
            this.proxyControl8.ProxyFixedWidth = 100;
            this.proxyControl8.ProxyLabelOverride = null;
            this.proxyControl8.ProxyLayout = EDGE.CustomForms.Controls.ProxyControl.Layout.SideBySide;
            this.proxyControl8.ProxyListOverride = null;
            this.proxyControl8.ProxyMultiLineTextBox = false;
            this.proxyControl8.ProxySectionField = "sample_date";
            this.proxyControl8.ProxySectionName = "FieldSample_v1";
            this.proxyControl8.ProxySizeMethod = EDGE.CustomForms.Controls.ProxyControl.SizeMethod.FixedLabel;
            this.proxyControl8.RadioCheckDisplayText = true;
            this.proxyControl8.RadioCheckTextAbove = false;
            this.proxyControl8.Size = new System.Drawing.Size(230, 22);
            this.proxyControl8.TabIndex = 17;
            this.proxyControl8.ToggleButtonLeftToRightFlow = true;
            // 
            // proxyControl20
            // 
            this.proxyControl20.Location = new System.Drawing.Point(649, 3);
            this.proxyControl20.Name = "proxyControl20";
            this.proxyControl20.ProxyControlSpacing = 5;
            this.proxyControl20.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.Time;
            this.proxyControl20.ProxyDefaultTextboxWidth = null;
            this.proxyControl20.ProxyFixedWidth = 0;
            this.proxyControl20.ProxyLabelOverride = "0";
            this.proxyControl20.ProxyLayout = EDGE.CustomForms.Controls.ProxyControl.Layout.SideBySide;
            this.proxyControl20.ProxyListOverride = null;
            this.proxyControl20.ProxyMultiLineTextBox = false;
            this.proxyControl20.ProxySectionField = "sample_date";
            this.proxyControl20.ProxySectionName = "FieldSample_v1";
            this.proxyControl20.ProxySizeMethod = EDGE.CustomForms.Controls.ProxyControl.SizeMethod.FixedLabel;
            this.proxyControl20.RadioCheckDisplayText = true;
            this.proxyControl20.RadioCheckTextAbove = false;
            this.proxyControl20.Size = new System.Drawing.Size(144, 22);
            this.proxyControl20.TabIndex = 19;
            this.proxyControl20.ToggleButtonLeftToRightFlow = true;
            // 
            // ultraExpandableGroupBox4
            // 
            appearance9.FontData.BoldAsString = "True";
            this.ultraExpandableGroupBox4.Appearance = appearance9;
            this.ultraExpandableGroupBox4.Controls.Add(this.ultraExpandableGroupBoxPanel4);
            this.ultraExpandableGroupBox4.ExpandedSize = new System.Drawing.Size(800, 27);
            this.ultraExpandableGroupBox4.Location = new System.Drawing.Point(3, 144);
            this.ultraExpandableGroupBox4.Name = "ultraExpandableGroupBox4";
            this.ultraExpandableGroupBox4.Size = new System.Drawing.Size(800, 27);
            this.ultraExpandableGroupBox4.TabIndex = 107;
            this.ultraExpandableGroupBox4.Text = "Climate Conditions";
            // 
            // ultraExpandableGroupBoxPanel4
            // 
            this.ultraExpandableGroupBoxPanel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel4.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel4.Name = "ultraExpandableGroupBoxPanel4";
            this.ultraExpandableGroupBoxPanel4.Size = new System.Drawing.Size(794, 5);
            this.ultraExpandableGroupBoxPanel4.TabIndex = 0;
            // 
            // _waterLevelDataUltraExpandableGroupBox
            // 
            appearance10.FontData.BoldAsString = "True";
            this._waterLevelDataUltraExpandableGroupBox.Appearance = appearance10;
            this._waterLevelDataUltraExpandableGroupBox.Controls.Add(this._waterLevelDataUltraExpandableGroupBoxPanel);
            this._waterLevelDataUltraExpandableGroupBox.ExpandedSize = new System.Drawing.Size(800, 25);
            this._waterLevelDataUltraExpandableGroupBox.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._waterLevelDataUltraExpandableGroupBox.Location = new System.Drawing.Point(3, 177);
            this._waterLevelDataUltraExpandableGroupBox.Name = "_waterLevelDataUltraExpandableGroupBox";
            this._waterLevelDataUltraExpandableGroupBox.Size = new System.Drawing.Size(800, 25);
            this._waterLevelDataUltraExpandableGroupBox.TabIndex = 106;
            this._waterLevelDataUltraExpandableGroupBox.Text = "Water Level Data";
            // 
            // _waterLevelDataUltraExpandableGroupBoxPanel
            // 
            this._waterLevelDataUltraExpandableGroupBoxPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this._waterLevelDataUltraExpandableGroupBoxPanel.Location = new System.Drawing.Point(3, 19);
            this._waterLevelDataUltraExpandableGroupBoxPanel.Name = "_waterLevelDataUltraExpandableGroupBoxPanel";
            this._waterLevelDataUltraExpandableGroupBoxPanel.Size = new System.Drawing.Size(794, 3);
            this._waterLevelDataUltraExpandableGroupBoxPanel.TabIndex = 0;
            // 
            // _volumnePurgeUltraExpandableGroupBox
            // 
            appearance11.FontData.BoldAsString = "True";
            this._volumnePurgeUltraExpandableGroupBox.Appearance = appearance11;
            this._volumnePurgeUltraExpandableGroupBox.Controls.Add(this._volumnePurgeUltraExpandableGroupBoxPanel);
            this._volumnePurgeUltraExpandableGroupBox.ExpandedSize = new System.Drawing.Size(800, 29);
            this._volumnePurgeUltraExpandableGroupBox.Location = new System.Drawing.Point(3, 208);
            this._volumnePurgeUltraExpandableGroupBox.Name = "_volumnePurgeUltraExpandableGroupBox";
            this._volumnePurgeUltraExpandableGroupBox.Size = new System.Drawing.Size(800, 29);
            this._volumnePurgeUltraExpandableGroupBox.TabIndex = 12;
            this._volumnePurgeUltraExpandableGroupBox.Text = "Volume Calculations and Purge";
            // 
            // _volumnePurgeUltraExpandableGroupBoxPanel
            // 
            this._volumnePurgeUltraExpandableGroupBoxPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this._volumnePurgeUltraExpandableGroupBoxPanel.Location = new System.Drawing.Point(3, 19);
            this._volumnePurgeUltraExpandableGroupBoxPanel.Name = "_volumnePurgeUltraExpandableGroupBoxPanel";
            this._volumnePurgeUltraExpandableGroupBoxPanel.Size = new System.Drawing.Size(794, 7);
            this._volumnePurgeUltraExpandableGroupBoxPanel.TabIndex = 0;
            // 
            // ultraExpandableGroupBox3
            // 
            appearance12.FontData.BoldAsString = "True";
            this.ultraExpandableGroupBox3.Appearance = appearance12;
            this.ultraExpandableGroupBox3.Controls.Add(this.ultraExpandableGroupBoxPanel3);
            this.ultraExpandableGroupBox3.ExpandedSize = new System.Drawing.Size(797, 194);
            this.ultraExpandableGroupBox3.Location = new System.Drawing.Point(3, 243);
            this.ultraExpandableGroupBox3.Name = "ultraExpandableGroupBox3";
            this.ultraExpandableGroupBox3.Size = new System.Drawing.Size(797, 194);
            this.ultraExpandableGroupBox3.TabIndex = 105;
            this.ultraExpandableGroupBox3.Text = "Field Analysis";
            // 
            // ultraExpandableGroupBoxPanel3
            // 
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.flowLayoutPanel3);
            this.ultraExpandableGroupBoxPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel3.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel3.Name = "ultraExpandableGroupBoxPanel3";
            this.ultraExpandableGroupBoxPanel3.Size = new System.Drawing.Size(791, 172);
            this.ultraExpandableGroupBoxPanel3.TabIndex = 0;
            // 
            // flowLayoutPanel3
            // 
            this.flowLayoutPanel3.AutoSize = true;
            this.flowLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flowLayoutPanel3.Controls.Add(this._resultUltraGrid);
            this.flowLayoutPanel3.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel3.Location = new System.Drawing.Point(0, 3);
            this.flowLayoutPanel3.Name = "flowLayoutPanel3";
            this.flowLayoutPanel3.Size = new System.Drawing.Size(794, 147);
            this.flowLayoutPanel3.TabIndex = 12;
            this.flowLayoutPanel3.SizeChanged += new System.EventHandler(this.flowLayoutPanel3_SizeChanged);
            // 
            // _resultUltraGrid
            // 
            appearance13.BackColor = System.Drawing.SystemColors.Window;
            appearance13.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this._resultUltraGrid.DisplayLayout.Appearance = appearance13;
            this._resultUltraGrid.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this._resultUltraGrid.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance14.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance14.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance14.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance14.BorderColor = System.Drawing.SystemColors.Window;
            this._resultUltraGrid.DisplayLayout.GroupByBox.Appearance = appearance14;
            appearance15.ForeColor = System.Drawing.SystemColors.GrayText;
            this._resultUltraGrid.DisplayLayout.GroupByBox.BandLabelAppearance = appearance15;
            this._resultUltraGrid.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance16.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance16.BackColor2 = System.Drawing.SystemColors.Control;
            appearance16.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance16.ForeColor = System.Drawing.SystemColors.GrayText;
            this._resultUltraGrid.DisplayLayout.GroupByBox.PromptAppearance = appearance16;
            this._resultUltraGrid.DisplayLayout.MaxColScrollRegions = 1;
            this._resultUltraGrid.DisplayLayout.MaxRowScrollRegions = 1;
            appearance17.BackColor = System.Drawing.SystemColors.Window;
            appearance17.ForeColor = System.Drawing.SystemColors.ControlText;
            this._resultUltraGrid.DisplayLayout.Override.ActiveCellAppearance = appearance17;
            appearance18.BackColor = System.Drawing.SystemColors.Highlight;
            appearance18.ForeColor = System.Drawing.SystemColors.HighlightText;
            this._resultUltraGrid.DisplayLayout.Override.ActiveRowAppearance = appearance18;
            this._resultUltraGrid.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this._resultUltraGrid.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance19.BackColor = System.Drawing.SystemColors.Window;
            this._resultUltraGrid.DisplayLayout.Override.CardAreaAppearance = appearance19;
            appearance20.BorderColor = System.Drawing.Color.Silver;
            appearance20.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this._resultUltraGrid.DisplayLayout.Override.CellAppearance = appearance20;
            this._resultUltraGrid.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText;
            this._resultUltraGrid.DisplayLayout.Override.CellPadding = 0;
            appearance21.BackColor = System.Drawing.SystemColors.Control;
            appearance21.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance21.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance21.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance21.BorderColor = System.Drawing.SystemColors.Window;
            this._resultUltraGrid.DisplayLayout.Override.GroupByRowAppearance = appearance21;
            appearance22.TextHAlignAsString = "Left";
            this._resultUltraGrid.DisplayLayout.Override.HeaderAppearance = appearance22;
            this._resultUltraGrid.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this._resultUltraGrid.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance23.BackColor = System.Drawing.SystemColors.Window;
            appearance23.BorderColor = System.Drawing.Color.Silver;
            this._resultUltraGrid.DisplayLayout.Override.RowAppearance = appearance23;
            this._resultUltraGrid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True;
            appearance24.BackColor = System.Drawing.SystemColors.ControlLight;
            this._resultUltraGrid.DisplayLayout.Override.TemplateAddRowAppearance = appearance24;
            this._resultUltraGrid.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this._resultUltraGrid.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this._resultUltraGrid.DisplayLayout.UseFixedHeaders = true;
            this._resultUltraGrid.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this._resultUltraGrid.Location = new System.Drawing.Point(3, 3);
            this._resultUltraGrid.Name = "_resultUltraGrid";
            this._resultUltraGrid.Size = new System.Drawing.Size(788, 141);
            this._resultUltraGrid.TabIndex = 11;
            this._resultUltraGrid.Text = "UltraGrid1";
            // 
            // ultraExpandableGroupBox2
            // 
            this.ultraExpandableGroupBox2.Controls.Add(this.ultraExpandableGroupBoxPanel2);
            this.ultraExpandableGroupBox2.ExpandedSize = new System.Drawing.Size(797, 178);
            appearance25.FontData.BoldAsString = "True";
            this.ultraExpandableGroupBox2.HeaderAppearance = appearance25;
            this.ultraExpandableGroupBox2.Location = new System.Drawing.Point(3, 443);
            this.ultraExpandableGroupBox2.Name = "ultraExpandableGroupBox2";
            this.ultraExpandableGroupBox2.Size = new System.Drawing.Size(797, 178);
            this.ultraExpandableGroupBox2.TabIndex = 104;
            this.ultraExpandableGroupBox2.Text = "Lab COC && Analysis";
            // 
            // ultraExpandableGroupBoxPanel2
            // 
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this.flowLayoutPanel2);
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this._labUltraTextEditor);
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this.label1);
            this.ultraExpandableGroupBoxPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel2.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel2.Name = "ultraExpandableGroupBoxPanel2";
            this.ultraExpandableGroupBoxPanel2.Size = new System.Drawing.Size(791, 156);
            this.ultraExpandableGroupBoxPanel2.TabIndex = 0;
            // 
            // flowLayoutPanel2
            // 
            this.flowLayoutPanel2.AutoSize = true;
            this.flowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flowLayoutPanel2.Controls.Add(this.cocSelector1);
            this.flowLayoutPanel2.Controls.Add(this.cocContainerControl1);
            this.flowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel2.Location = new System.Drawing.Point(0, 38);
            this.flowLayoutPanel2.Name = "flowLayoutPanel2";
            this.flowLayoutPanel2.Size = new System.Drawing.Size(794, 100);
            this.flowLayoutPanel2.TabIndex = 24;
            this.flowLayoutPanel2.SizeChanged += new System.EventHandler(this.flowLayoutPanel2_SizeChanged);
            // 
            // cocSelector1
            // 
            this.cocSelector1.AutoSize = true;
            this.cocSelector1.Location = new System.Drawing.Point(3, 3);
            this.cocSelector1.Name = "cocSelector1";
            this.cocSelector1.Size = new System.Drawing.Size(788, 44);
            this.cocSelector1.TabIndex = 19;
            // 
            // cocContainerControl1
            // 
            this.cocContainerControl1.AutoExpandControlHeightToGrid = true;
            this.cocContainerControl1.COC_Id = "";
            this.cocContainerControl1.DisplayPrintCheckbox = true;
            this.cocContainerControl1.DisplaySysSampleId = true;
            this.cocContainerControl1.Location = new System.Drawing.Point(3, 53);
            this.cocContainerControl1.MinimumSize = new System.Drawing.Size(788, 44);
            this.cocContainerControl1.Name = "cocContainerControl1";
            this.cocContainerControl1.Size = new System.Drawing.Size(788, 44);
            this.cocContainerControl1.TabIndex = 23;
            // 
            // _labUltraTextEditor
            // 
            this._labUltraTextEditor.Location = new System.Drawing.Point(114, 11);
            this._labUltraTextEditor.Name = "_labUltraTextEditor";
            this._labUltraTextEditor.ReadOnly = true;
            this._labUltraTextEditor.Size = new System.Drawing.Size(275, 21);
            this._labUltraTextEditor.TabIndex = 22;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 15);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(28, 13);
            this.label1.TabIndex = 20;
            this.label1.Text = "Lab:";
            // 
            // ultraGrid1
            // 
            appearance26.BackColor = System.Drawing.SystemColors.Window;
            appearance26.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ultraGrid1.DisplayLayout.Appearance = appearance26;
            this.ultraGrid1.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGrid1.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance27.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance27.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance27.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance27.BorderColor = System.Drawing.SystemColors.Window;
            this.ultraGrid1.DisplayLayout.GroupByBox.Appearance = appearance27;
            appearance28.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ultraGrid1.DisplayLayout.GroupByBox.BandLabelAppearance = appearance28;
            this.ultraGrid1.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance29.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance29.BackColor2 = System.Drawing.SystemColors.Control;
            appearance29.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance29.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ultraGrid1.DisplayLayout.GroupByBox.PromptAppearance = appearance29;
            this.ultraGrid1.DisplayLayout.MaxColScrollRegions = 1;
            this.ultraGrid1.DisplayLayout.MaxRowScrollRegions = 1;
            appearance30.BackColor = System.Drawing.SystemColors.Window;
            appearance30.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ultraGrid1.DisplayLayout.Override.ActiveCellAppearance = appearance30;
            appearance31.BackColor = System.Drawing.SystemColors.Highlight;
            appearance31.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ultraGrid1.DisplayLayout.Override.ActiveRowAppearance = appearance31;
            this.ultraGrid1.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ultraGrid1.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance32.BackColor = System.Drawing.SystemColors.Window;
            this.ultraGrid1.DisplayLayout.Override.CardAreaAppearance = appearance32;
            appearance33.BorderColor = System.Drawing.Color.Silver;
            appearance33.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ultraGrid1.DisplayLayout.Override.CellAppearance = appearance33;
            this.ultraGrid1.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText;
            this.ultraGrid1.DisplayLayout.Override.CellPadding = 0;
            appearance34.BackColor = System.Drawing.SystemColors.Control;
            appearance34.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance34.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance34.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance34.BorderColor = System.Drawing.SystemColors.Window;
            this.ultraGrid1.DisplayLayout.Override.GroupByRowAppearance = appearance34;
            appearance35.TextHAlignAsString = "Left";
            this.ultraGrid1.DisplayLayout.Override.HeaderAppearance = appearance35;
            this.ultraGrid1.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ultraGrid1.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance36.BackColor = System.Drawing.SystemColors.Window;
            appearance36.BorderColor = System.Drawing.Color.Silver;
            this.ultraGrid1.DisplayLayout.Override.RowAppearance = appearance36;
            this.ultraGrid1.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            appearance37.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ultraGrid1.DisplayLayout.Override.TemplateAddRowAppearance = appearance37;
            this.ultraGrid1.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ultraGrid1.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ultraGrid1.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy;
            this.ultraGrid1.Location = new System.Drawing.Point(3, 846);
            this.ultraGrid1.Name = "ultraGrid1";
            this.ultraGrid1.Size = new System.Drawing.Size(789, 80);
            this.ultraGrid1.TabIndex = 102;
            this.ultraGrid1.Text = "ultraGrid1";
            this.ultraGrid1.Visible = false;
            // 
            // edgePrintDocument1
            // 
            this.edgePrintDocument1.Control = this.flowLayoutPanel1;
            this.edgePrintDocument1.HorazontalPresentationValue = SyreRa.EDGE.Extra.Controls.EDGEPrintDocument.HorazontalPresentation.FitToPage;
            this.edgePrintDocument1.IgnorePanels = false;
            this.edgePrintDocument1.PageBreakOnControl = false;
            this.edgePrintDocument1.VerticalPresentationValue = SyreRa.EDGE.Extra.Controls.EDGEPrintDocument.VerticalPresentation.MultiplePages;
            // 
            // ultraPrintPreviewDialog1
            // 
            this.ultraPrintPreviewDialog1.Document = this.edgePrintDocument1;
            this.ultraPrintPreviewDialog1.Name = "ultraPrintPreviewDialog1";
            // 
            // ultraExpandableGroupBox1
            // 
            this.ultraExpandableGroupBox1.Controls.Add(this.ultraExpandableGroupBoxPanel1);
            this.ultraExpandableGroupBox1.ExpandedSize = new System.Drawing.Size(807, 213);
            this.ultraExpandableGroupBox1.Location = new System.Drawing.Point(3, 627);
            this.ultraExpandableGroupBox1.Name = "ultraExpandableGroupBox1";
            this.ultraExpandableGroupBox1.Size = new System.Drawing.Size(807, 213);
            this.ultraExpandableGroupBox1.TabIndex = 111;
            this.ultraExpandableGroupBox1.Text = "Signature";
            // 
            // ultraExpandableGroupBoxPanel1
            // 
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.ucSignature1);
            this.ultraExpandableGroupBoxPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel1.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel1.Name = "ultraExpandableGroupBoxPanel1";
            this.ultraExpandableGroupBoxPanel1.Size = new System.Drawing.Size(801, 191);
            this.ultraExpandableGroupBoxPanel1.TabIndex = 0;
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
            // FieldSampleForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(831, 699);
            this.Controls.Add(this.GroundwaterForm_Fill_Panel);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top);
            this.Name = "FieldSampleForm";
            this.Text = "GroundwaterForm";
            this.Load += new System.EventHandler(this.FieldSampleForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).EndInit();
            this.GroundwaterForm_Fill_Panel.ResumeLayout(false);
            this.GroundwaterForm_Fill_Panel.PerformLayout();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._locationUltraExpandableGroupBox)).EndInit();
            this._locationUltraExpandableGroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.sampleUltraExpandableGroupBox)).EndInit();
            this.sampleUltraExpandableGroupBox.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel6.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox4)).EndInit();
            this.ultraExpandableGroupBox4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._waterLevelDataUltraExpandableGroupBox)).EndInit();
            this._waterLevelDataUltraExpandableGroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._volumnePurgeUltraExpandableGroupBox)).EndInit();
            this._volumnePurgeUltraExpandableGroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox3)).EndInit();
            this.ultraExpandableGroupBox3.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel3.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel3.PerformLayout();
            this.flowLayoutPanel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._resultUltraGrid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox2)).EndInit();
            this.ultraExpandableGroupBox2.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel2.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel2.PerformLayout();
            this.flowLayoutPanel2.ResumeLayout(false);
            this.flowLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._labUltraTextEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGrid1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox1)).EndInit();
            this.ultraExpandableGroupBox1.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private Infragistics.Win.UltraWinToolbars.UltraToolbarsManager ultraToolbarsManager1;
        private System.Windows.Forms.Panel GroundwaterForm_Fill_Panel;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Left;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Right;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Top;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        internal Infragistics.Win.UltraWinGrid.UltraGrid _resultUltraGrid;
        private EDGE.CustomForms.Controls.COCSelector cocSelector1;
        private System.Windows.Forms.Panel panel1;
        internal System.Windows.Forms.Label _titleLabel;
        private SyreRa.EDGE.Extra.Controls.EDGEPrintDocument edgePrintDocument1;
        private Infragistics.Win.Printing.UltraPrintPreviewDialog ultraPrintPreviewDialog1;
        private Infragistics.Win.UltraWinGrid.UltraGrid ultraGrid1;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox2;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel2;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox3;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel3;
        private Infragistics.Win.Misc.UltraExpandableGroupBox _volumnePurgeUltraExpandableGroupBox;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel _volumnePurgeUltraExpandableGroupBoxPanel;
        private Infragistics.Win.Misc.UltraExpandableGroupBox _waterLevelDataUltraExpandableGroupBox;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel _waterLevelDataUltraExpandableGroupBoxPanel;
        private Infragistics.Win.Misc.UltraExpandableGroupBox _locationUltraExpandableGroupBox;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel5;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox4;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel4;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor _labUltraTextEditor;
        private System.Windows.Forms.Label label1;
        private SyreRa.EDGE.Extra.COC.COCContainerControl cocContainerControl1;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel3;
        private Infragistics.Win.Misc.UltraExpandableGroupBox sampleUltraExpandableGroupBox;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel6;
        private EDGE.CustomForms.Controls.ProxyControl proxyControl9;
        private EDGE.CustomForms.Controls.ProxyControl proxyControl8;
        private EDGE.CustomForms.Controls.ProxyControl proxyControl20;
        private Infragistics.Win.Misc.UltraButton ultraButton1;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox1;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel1;
        private SyreRa.EDGE.ucSignature ucSignature1;
    }
}
