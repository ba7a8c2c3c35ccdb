namespace EDGE.CustomForms.Forms
{
    partial class ActivityForm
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
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool1 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("drill_settings");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool("New");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Delete");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool8 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Save");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool9 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Print");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("SampleID");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool10 = new Infragistics.Win.UltraWinToolbars.ButtonTool("max_restore");
            Infragistics.Win.UltraWinToolbars.LabelTool labelTool1 = new Infragistics.Win.UltraWinToolbars.LabelTool("Parameters");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool3 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu.MAG");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool4 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu.Analyte");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool11 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_results");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool12 = new Infragistics.Win.UltraWinToolbars.ButtonTool("lock");
            Infragistics.Win.UltraWinToolbars.LabelTool labelTool2 = new Infragistics.Win.UltraWinToolbars.LabelTool("cocLabel");
            Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxTool1 = new Infragistics.Win.UltraWinToolbars.ComboBoxTool("currentCocSelected");
            Infragistics.Win.ValueList valueList1 = new Infragistics.Win.ValueList(0);
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool13 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NEW_COC");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool5 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Water_Purge_Columns");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool14 = new Infragistics.Win.UltraWinToolbars.ButtonTool("LOCATION_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool15 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SAMPLE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool16 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CLIMATE_CONDITIONS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool17 = new Infragistics.Win.UltraWinToolbars.ButtonTool("WATER_LEVEL_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool18 = new Infragistics.Win.UltraWinToolbars.ButtonTool("VOLUMNE_PURGE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool19 = new Infragistics.Win.UltraWinToolbars.ButtonTool("WATER_LEVEL_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool20 = new Infragistics.Win.UltraWinToolbars.ButtonTool("VOLUMNE_PURGE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool21 = new Infragistics.Win.UltraWinToolbars.ButtonTool("LOCATION_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool22 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SAMPLE_COLUMNS");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool23 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CLIMATE_CONDITIONS");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool6 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Settings_Tool");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool24 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_depth_column");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool25 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_depth_column");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool7 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("drill_settings");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool26 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_section");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool27 = new Infragistics.Win.UltraWinToolbars.ButtonTool("new_section");
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.panel2 = new System.Windows.Forms.Panel();
            this._titleLabel = new System.Windows.Forms.Label();
            this._pageNavigationControl = new EDGE.CustomForms.Controls.NavigationControl();
            this.ultraExpandableGroupBox1 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel1 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this._measuredByProxyControl = new EDGE.CustomForms.Controls.ProxyControl();
            this._measuredTimeProxyControl = new EDGE.CustomForms.Controls.ProxyControl();
            this._measuredDateProxyControl = new EDGE.CustomForms.Controls.ProxyControl();
            this._taskProxyControl = new EDGE.CustomForms.Controls.ProxyControl();
            this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this._messageUltraExpandableGroupBox = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel3 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this._messageRichTextBox = new System.Windows.Forms.RichTextBox();
            this.ultraExpandableGroupBox2 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel2 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ucSignature1 = new SyreRa.EDGE.ucSignature();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.ultraToolbarsManager1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.ActivityForm_Fill_Panel = new System.Windows.Forms.Panel();
            this._ultraPrintPreviewDialog = new Infragistics.Win.Printing.UltraPrintPreviewDialog(this.components);
            this._edgePrintDocument = new SyreRa.EDGE.Extra.Controls.EDGEPrintDocument();
            this.flowLayoutPanel1.SuspendLayout();
            this.panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox1)).BeginInit();
            this.ultraExpandableGroupBox1.SuspendLayout();
            this.ultraExpandableGroupBoxPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._messageUltraExpandableGroupBox)).BeginInit();
            this._messageUltraExpandableGroupBox.SuspendLayout();
            this.ultraExpandableGroupBoxPanel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox2)).BeginInit();
            this.ultraExpandableGroupBox2.SuspendLayout();
            this.ultraExpandableGroupBoxPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).BeginInit();
            this.ActivityForm_Fill_Panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.flowLayoutPanel1.Controls.Add(this.panel2);
            this.flowLayoutPanel1.Controls.Add(this.ultraExpandableGroupBox1);
            this.flowLayoutPanel1.Controls.Add(this.flowLayoutPanel2);
            this.flowLayoutPanel1.Controls.Add(this._messageUltraExpandableGroupBox);
            this.flowLayoutPanel1.Controls.Add(this.ultraExpandableGroupBox2);
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(701, 476);
            this.flowLayoutPanel1.TabIndex = 1;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this._titleLabel);
            this.panel2.Controls.Add(this._pageNavigationControl);
            this.panel2.Location = new System.Drawing.Point(3, 3);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(679, 30);
            this.panel2.TabIndex = 104;
            // 
            // _titleLabel
            // 
            this._titleLabel.AutoSize = true;
            this._titleLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._titleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this._titleLabel.Location = new System.Drawing.Point(239, 4);
            this._titleLabel.Name = "_titleLabel";
            this._titleLabel.Size = new System.Drawing.Size(102, 24);
            this._titleLabel.TabIndex = 7;
            this._titleLabel.Text = "Take Five";
            // 
            // _pageNavigationControl
            // 
            this._pageNavigationControl.Location = new System.Drawing.Point(3, 0);
            this._pageNavigationControl.Name = "_pageNavigationControl";
            this._pageNavigationControl.PageTotal = 0;
            this._pageNavigationControl.Size = new System.Drawing.Size(212, 27);
            this._pageNavigationControl.TabIndex = 4;
            this._pageNavigationControl.PageChange += new System.EventHandler<EDGE.CustomForms.Controls.NavigationControl.PageChangeEventArgs>(this.PageNavigationControl_PageChange);
            // 
            // ultraExpandableGroupBox1
            // 
            this.ultraExpandableGroupBox1.Controls.Add(this.ultraExpandableGroupBoxPanel1);
            this.ultraExpandableGroupBox1.ExpandedSize = new System.Drawing.Size(679, 100);
            this.ultraExpandableGroupBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ultraExpandableGroupBox1.Location = new System.Drawing.Point(3, 39);
            this.ultraExpandableGroupBox1.Name = "ultraExpandableGroupBox1";
            this.ultraExpandableGroupBox1.Size = new System.Drawing.Size(679, 100);
            this.ultraExpandableGroupBox1.TabIndex = 0;
            this.ultraExpandableGroupBox1.Text = "General";
            // 
            // ultraExpandableGroupBoxPanel1
            // 
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this._measuredByProxyControl);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this._measuredTimeProxyControl);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this._measuredDateProxyControl);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this._taskProxyControl);
            this.ultraExpandableGroupBoxPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel1.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel1.Name = "ultraExpandableGroupBoxPanel1";
            this.ultraExpandableGroupBoxPanel1.Size = new System.Drawing.Size(673, 78);
            this.ultraExpandableGroupBoxPanel1.TabIndex = 0;
            // 
            // _measuredByProxyControl
            // 
            this._measuredByProxyControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._measuredByProxyControl.Location = new System.Drawing.Point(343, 2);
            this._measuredByProxyControl.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this._measuredByProxyControl.Name = "_measuredByProxyControl";
            this._measuredByProxyControl.ProxyControlSpacing = 5;
            this._measuredByProxyControl.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.TextBoxDropDown;
            this._measuredByProxyControl.ProxyDefaultTextboxWidth = null;
            this._measuredByProxyControl.ProxyFixedWidth = 40;
            this._measuredByProxyControl.ProxyLabelOverride = "";
            this._measuredByProxyControl.ProxyLayout = EDGE.CustomForms.Controls.ProxyControl.Layout.SideBySide;
            this._measuredByProxyControl.ProxyListOverride = null;
            this._measuredByProxyControl.ProxyMultiLineTextBox = false;
            this._measuredByProxyControl.ProxySectionField = "measured_by";
            this._measuredByProxyControl.ProxySectionName = "LocationParameter_v1";
            this._measuredByProxyControl.ProxySizeMethod = EDGE.CustomForms.Controls.ProxyControl.SizeMethod.Auto;
            this._measuredByProxyControl.RadioCheckDisplayText = true;
            this._measuredByProxyControl.RadioCheckTextAbove = false;
            this._measuredByProxyControl.Size = new System.Drawing.Size(327, 39);
            this._measuredByProxyControl.TabIndex = 3;
            this._measuredByProxyControl.ToggleButtonLeftToRightFlow = true;
            // 
            // _measuredTimeProxyControl
            // 
            this._measuredTimeProxyControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._measuredTimeProxyControl.Location = new System.Drawing.Point(343, 43);
            this._measuredTimeProxyControl.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this._measuredTimeProxyControl.Name = "_measuredTimeProxyControl";
            this._measuredTimeProxyControl.ProxyControlSpacing = 5;
            this._measuredTimeProxyControl.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.Time;
            this._measuredTimeProxyControl.ProxyDefaultTextboxWidth = null;
            this._measuredTimeProxyControl.ProxyFixedWidth = 40;
            this._measuredTimeProxyControl.ProxyLabelOverride = "Time:";
            this._measuredTimeProxyControl.ProxyLayout = EDGE.CustomForms.Controls.ProxyControl.Layout.SideBySide;
            this._measuredTimeProxyControl.ProxyListOverride = null;
            this._measuredTimeProxyControl.ProxyMultiLineTextBox = false;
            this._measuredTimeProxyControl.ProxySectionField = "measurement_date";
            this._measuredTimeProxyControl.ProxySectionName = "LocationParameter_v1";
            this._measuredTimeProxyControl.ProxySizeMethod = EDGE.CustomForms.Controls.ProxyControl.SizeMethod.Auto;
            this._measuredTimeProxyControl.RadioCheckDisplayText = true;
            this._measuredTimeProxyControl.RadioCheckTextAbove = false;
            this._measuredTimeProxyControl.Size = new System.Drawing.Size(327, 29);
            this._measuredTimeProxyControl.TabIndex = 2;
            this._measuredTimeProxyControl.ToggleButtonLeftToRightFlow = true;
            // 
            // _measuredDateProxyControl
            // 
            this._measuredDateProxyControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._measuredDateProxyControl.Location = new System.Drawing.Point(8, 40);
            this._measuredDateProxyControl.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this._measuredDateProxyControl.Name = "_measuredDateProxyControl";
            this._measuredDateProxyControl.ProxyControlSpacing = 5;
            this._measuredDateProxyControl.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.Date;
            this._measuredDateProxyControl.ProxyDefaultTextboxWidth = null;
            this._measuredDateProxyControl.ProxyFixedWidth = 40;
            this._measuredDateProxyControl.ProxyLabelOverride = "Date:";
            this._measuredDateProxyControl.ProxyLayout = EDGE.CustomForms.Controls.ProxyControl.Layout.SideBySide;
            this._measuredDateProxyControl.ProxyListOverride = null;
            this._measuredDateProxyControl.ProxyMultiLineTextBox = false;
            this._measuredDateProxyControl.ProxySectionField = "measurement_date";
            this._measuredDateProxyControl.ProxySectionName = "LocationParameter_v1";
            this._measuredDateProxyControl.ProxySizeMethod = EDGE.CustomForms.Controls.ProxyControl.SizeMethod.Auto;
            this._measuredDateProxyControl.RadioCheckDisplayText = true;
            this._measuredDateProxyControl.RadioCheckTextAbove = false;
            this._measuredDateProxyControl.Size = new System.Drawing.Size(327, 32);
            this._measuredDateProxyControl.TabIndex = 1;
            this._measuredDateProxyControl.ToggleButtonLeftToRightFlow = true;
            // 
            // _taskProxyControl
            // 
            this._taskProxyControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._taskProxyControl.Location = new System.Drawing.Point(10, 2);
            this._taskProxyControl.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this._taskProxyControl.Name = "_taskProxyControl";
            this._taskProxyControl.ProxyControlSpacing = 5;
            this._taskProxyControl.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.TextBoxDropDown;
            this._taskProxyControl.ProxyDefaultTextboxWidth = null;
            this._taskProxyControl.ProxyFixedWidth = 40;
            this._taskProxyControl.ProxyLabelOverride = null;
            this._taskProxyControl.ProxyLayout = EDGE.CustomForms.Controls.ProxyControl.Layout.SideBySide;
            this._taskProxyControl.ProxyListOverride = null;
            this._taskProxyControl.ProxyMultiLineTextBox = false;
            this._taskProxyControl.ProxySectionField = "task_code";
            this._taskProxyControl.ProxySectionName = "LocationParameter_v1";
            this._taskProxyControl.ProxySizeMethod = EDGE.CustomForms.Controls.ProxyControl.SizeMethod.Auto;
            this._taskProxyControl.RadioCheckDisplayText = true;
            this._taskProxyControl.RadioCheckTextAbove = false;
            this._taskProxyControl.Size = new System.Drawing.Size(327, 32);
            this._taskProxyControl.TabIndex = 0;
            this._taskProxyControl.ToggleButtonLeftToRightFlow = true;
            // 
            // flowLayoutPanel2
            // 
            this.flowLayoutPanel2.AutoSize = true;
            this.flowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel2.Location = new System.Drawing.Point(3, 145);
            this.flowLayoutPanel2.Name = "flowLayoutPanel2";
            this.flowLayoutPanel2.Size = new System.Drawing.Size(0, 0);
            this.flowLayoutPanel2.TabIndex = 106;
            // 
            // _messageUltraExpandableGroupBox
            // 
            this._messageUltraExpandableGroupBox.Controls.Add(this.ultraExpandableGroupBoxPanel3);
            this._messageUltraExpandableGroupBox.ExpandedSize = new System.Drawing.Size(679, 99);
            this._messageUltraExpandableGroupBox.Location = new System.Drawing.Point(3, 151);
            this._messageUltraExpandableGroupBox.Name = "_messageUltraExpandableGroupBox";
            this._messageUltraExpandableGroupBox.Size = new System.Drawing.Size(679, 99);
            this._messageUltraExpandableGroupBox.TabIndex = 107;
            this._messageUltraExpandableGroupBox.Text = "Message";
            // 
            // ultraExpandableGroupBoxPanel3
            // 
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this._messageRichTextBox);
            this.ultraExpandableGroupBoxPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel3.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel3.Name = "ultraExpandableGroupBoxPanel3";
            this.ultraExpandableGroupBoxPanel3.Size = new System.Drawing.Size(673, 77);
            this.ultraExpandableGroupBoxPanel3.TabIndex = 0;
            // 
            // _messageRichTextBox
            // 
            this._messageRichTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._messageRichTextBox.Location = new System.Drawing.Point(3, 0);
            this._messageRichTextBox.Name = "_messageRichTextBox";
            this._messageRichTextBox.ReadOnly = true;
            this._messageRichTextBox.Size = new System.Drawing.Size(667, 74);
            this._messageRichTextBox.TabIndex = 0;
            this._messageRichTextBox.Text = "";
            // 
            // ultraExpandableGroupBox2
            // 
            this.ultraExpandableGroupBox2.Controls.Add(this.ultraExpandableGroupBoxPanel2);
            this.ultraExpandableGroupBox2.ExpandedSize = new System.Drawing.Size(679, 185);
            this.ultraExpandableGroupBox2.Location = new System.Drawing.Point(3, 256);
            this.ultraExpandableGroupBox2.Name = "ultraExpandableGroupBox2";
            this.ultraExpandableGroupBox2.Size = new System.Drawing.Size(679, 185);
            this.ultraExpandableGroupBox2.TabIndex = 105;
            this.ultraExpandableGroupBox2.Text = "Signature";
            this.ultraExpandableGroupBox2.Visible = false;
            // 
            // ultraExpandableGroupBoxPanel2
            // 
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this.ucSignature1);
            this.ultraExpandableGroupBoxPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel2.Location = new System.Drawing.Point(3, 19);
            this.ultraExpandableGroupBoxPanel2.Name = "ultraExpandableGroupBoxPanel2";
            this.ultraExpandableGroupBoxPanel2.Size = new System.Drawing.Size(673, 163);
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
            this.ucSignature1.Size = new System.Drawing.Size(673, 163);
            this.ucSignature1.TabIndex = 0;
            this.ucSignature1.TabName = null;
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Top
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.Location = new System.Drawing.Point(0, 0);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Top";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.Size = new System.Drawing.Size(1016, 25);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // ultraToolbarsManager1
            // 
            this.ultraToolbarsManager1.DesignerFlags = 1;
            this.ultraToolbarsManager1.DockWithinContainer = this;
            this.ultraToolbarsManager1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            ultraToolbar1.DockedColumn = 0;
            ultraToolbar1.DockedRow = 0;
            ultraToolbar1.FloatingSize = new System.Drawing.Size(248, 48);
            popupMenuTool1.InstanceProps.IsFirstInGroup = true;
            ultraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool1,
            buttonTool2,
            buttonTool3,
            buttonTool4,
            buttonTool5,
            popupMenuTool1});
            ultraToolbar1.Text = "UltraToolbar1";
            this.ultraToolbarsManager1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            ultraToolbar1});
            buttonTool6.SharedPropsInternal.Caption = "New";
            buttonTool6.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool7.SharedPropsInternal.Caption = "Delete";
            buttonTool7.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool8.SharedPropsInternal.Caption = "Save";
            buttonTool8.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool9.SharedPropsInternal.Caption = "Print";
            buttonTool9.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool2.SharedPropsInternal.Caption = "Sample:";
            buttonTool10.SharedPropsInternal.Caption = "Max/Restore";
            buttonTool10.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            labelTool1.SharedPropsInternal.Caption = "Parameters:";
            labelTool1.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool3.SharedPropsInternal.Caption = "Group";
            popupMenuTool4.SharedPropsInternal.Caption = "Individual";
            buttonTool11.SharedPropsInternal.Caption = "New Reading";
            buttonTool11.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            buttonTool12.SharedPropsInternal.Caption = "Lock";
            buttonTool12.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            labelTool2.SharedPropsInternal.Caption = "Current COC:";
            labelTool2.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            comboBoxTool1.SharedPropsInternal.Caption = "ComboBoxTool1";
            comboBoxTool1.ValueList = valueList1;
            buttonTool13.SharedPropsInternal.Caption = "New";
            buttonTool13.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool5.SharedPropsInternal.Caption = "Columns";
            popupMenuTool5.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool14,
            buttonTool15,
            buttonTool16,
            buttonTool17,
            buttonTool18});
            buttonTool19.SharedPropsInternal.Caption = "Water Level";
            buttonTool20.SharedPropsInternal.Caption = "Volumne & Purge";
            buttonTool21.SharedPropsInternal.Caption = "Location";
            buttonTool22.SharedPropsInternal.Caption = "Sample";
            buttonTool23.SharedPropsInternal.Caption = "Climate Conditions";
            popupMenuTool6.SharedPropsInternal.Caption = "Depth Settings";
            popupMenuTool6.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool6.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool24});
            buttonTool25.SharedPropsInternal.Caption = "New Depth Column";
            popupMenuTool7.SharedPropsInternal.Caption = "Activity Sections";
            popupMenuTool7.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            popupMenuTool7.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool26});
            buttonTool27.SharedPropsInternal.Caption = "New Section";
            this.ultraToolbarsManager1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool6,
            buttonTool7,
            buttonTool8,
            buttonTool9,
            popupMenuTool2,
            buttonTool10,
            labelTool1,
            popupMenuTool3,
            popupMenuTool4,
            buttonTool11,
            buttonTool12,
            labelTool2,
            comboBoxTool1,
            buttonTool13,
            popupMenuTool5,
            buttonTool19,
            buttonTool20,
            buttonTool21,
            buttonTool22,
            buttonTool23,
            popupMenuTool6,
            buttonTool25,
            popupMenuTool7,
            buttonTool27});
            this.ultraToolbarsManager1.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.UltraToolbarsManager1ToolClick);
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Location = new System.Drawing.Point(0, 501);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom.Size = new System.Drawing.Size(1016, 0);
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
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.Size = new System.Drawing.Size(0, 476);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // _SurfaceWaterMonitoring_Toolbars_Dock_Area_Right
            // 
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Location = new System.Drawing.Point(1016, 25);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Name = "_SurfaceWaterMonitoring_Toolbars_Dock_Area_Right";
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.Size = new System.Drawing.Size(0, 476);
            this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // ActivityForm_Fill_Panel
            // 
            this.ActivityForm_Fill_Panel.AutoScroll = true;
            this.ActivityForm_Fill_Panel.Controls.Add(this.flowLayoutPanel1);
            this.ActivityForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default;
            this.ActivityForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ActivityForm_Fill_Panel.Location = new System.Drawing.Point(0, 25);
            this.ActivityForm_Fill_Panel.Name = "ActivityForm_Fill_Panel";
            this.ActivityForm_Fill_Panel.Size = new System.Drawing.Size(1016, 476);
            this.ActivityForm_Fill_Panel.TabIndex = 10;
            // 
            // _ultraPrintPreviewDialog
            // 
            this._ultraPrintPreviewDialog.Document = this._edgePrintDocument;
            this._ultraPrintPreviewDialog.Name = "_ultraPrintPreviewDialog";
            // 
            // _edgePrintDocument
            // 
            this._edgePrintDocument.Control = this.flowLayoutPanel1;
            this._edgePrintDocument.HorazontalPresentationValue = SyreRa.EDGE.Extra.Controls.EDGEPrintDocument.HorazontalPresentation.Center;
            this._edgePrintDocument.IgnorePanels = false;
            this._edgePrintDocument.PageBreakOnControl = false;
            this._edgePrintDocument.VerticalPresentationValue = SyreRa.EDGE.Extra.Controls.EDGEPrintDocument.VerticalPresentation.Top;
            // 
            // ActivityForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1016, 501);
            this.Controls.Add(this.ActivityForm_Fill_Panel);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Left);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Right);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom);
            this.Controls.Add(this._SurfaceWaterMonitoring_Toolbars_Dock_Area_Top);
            this.Name = "ActivityForm";
            this.Text = "ActivityForm";
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox1)).EndInit();
            this.ultraExpandableGroupBox1.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._messageUltraExpandableGroupBox)).EndInit();
            this._messageUltraExpandableGroupBox.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox2)).EndInit();
            this.ultraExpandableGroupBox2.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).EndInit();
            this.ActivityForm_Fill_Panel.ResumeLayout(false);
            this.ActivityForm_Fill_Panel.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsManager ultraToolbarsManager1;
        private System.Windows.Forms.Panel ActivityForm_Fill_Panel;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Left;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Right;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Bottom;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _SurfaceWaterMonitoring_Toolbars_Dock_Area_Top;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox1;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel1;
        private EDGE.CustomForms.Controls.ProxyControl _taskProxyControl;
        private EDGE.CustomForms.Controls.ProxyControl _measuredByProxyControl;
        private EDGE.CustomForms.Controls.ProxyControl _measuredTimeProxyControl;
        private EDGE.CustomForms.Controls.ProxyControl _measuredDateProxyControl;
        private System.Windows.Forms.Panel panel2;
        internal System.Windows.Forms.Label _titleLabel;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox2;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel2;
        private SyreRa.EDGE.ucSignature ucSignature1;
        private Infragistics.Win.Printing.UltraPrintPreviewDialog _ultraPrintPreviewDialog;
        private SyreRa.EDGE.Extra.Controls.EDGEPrintDocument _edgePrintDocument;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
        private Infragistics.Win.Misc.UltraExpandableGroupBox _messageUltraExpandableGroupBox;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel3;
        private EDGE.CustomForms.Controls.NavigationControl _pageNavigationControl;
        private System.Windows.Forms.RichTextBox _messageRichTextBox;
    }
}
