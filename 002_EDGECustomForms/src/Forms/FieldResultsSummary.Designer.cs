namespace EDGE.CustomForms.Forms
{
    partial class FieldResultsSummary
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed</param>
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
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("print");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("print");
            this.ucFieldChemistry1 = new SyreRa.EDGE.ucFieldChemistry();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.ultraToolbarsManager1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
            this.FieldDataSummary_Fill_Panel = new System.Windows.Forms.Panel();
            this._FieldDataSummary_Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._FieldDataSummary_Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._FieldDataSummary_Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.ultraPrintPreviewDialog1 = new Infragistics.Win.Printing.UltraPrintPreviewDialog(this.components);
            this.edgePrintDocument1 = new SyreRa.EDGE.Extra.Controls.EDGEPrintDocument();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).BeginInit();
            this.FieldDataSummary_Fill_Panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // ucFieldChemistry1
            // 
            this.ucFieldChemistry1.DefaultDeleteAnswerIsYes = false;
            this.ucFieldChemistry1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucFieldChemistry1.FieldName_FieldParameter = "cas_rn";
            this.ucFieldChemistry1.Location = new System.Drawing.Point(3, 3);
            this.ucFieldChemistry1.Name = "ucFieldChemistry1";
            this.ucFieldChemistry1.Size = new System.Drawing.Size(724, 459);
            this.ucFieldChemistry1.TabIndex = 0;
            this.ucFieldChemistry1.TableNameCalibration = null;
            this.ucFieldChemistry1.TableNameEquipment = null;
            this.ucFieldChemistry1.TableNameResult = null;
            this.ucFieldChemistry1.TableNameSample = null;
            this.ucFieldChemistry1.UnitLock = false;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.ucFieldChemistry1, 0, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(730, 465);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // ultraToolbarsManager1
            // 
            this.ultraToolbarsManager1.DesignerFlags = 1;
            this.ultraToolbarsManager1.DockWithinContainer = this;
            this.ultraToolbarsManager1.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            ultraToolbar1.DockedColumn = 0;
            ultraToolbar1.DockedRow = 0;
            ultraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool1});
            ultraToolbar1.Text = "UltraToolbar1";
            this.ultraToolbarsManager1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            ultraToolbar1});
            buttonTool2.SharedPropsInternal.Caption = "Print";
            buttonTool2.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;
            this.ultraToolbarsManager1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool2});
            this.ultraToolbarsManager1.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.UltraToolbarsManagerToolClick);
            // 
            // FieldDataSummary_Fill_Panel
            // 
            this.FieldDataSummary_Fill_Panel.Controls.Add(this.tableLayoutPanel1);
            this.FieldDataSummary_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default;
            this.FieldDataSummary_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FieldDataSummary_Fill_Panel.Location = new System.Drawing.Point(0, 25);
            this.FieldDataSummary_Fill_Panel.Name = "FieldDataSummary_Fill_Panel";
            this.FieldDataSummary_Fill_Panel.Size = new System.Drawing.Size(730, 465);
            this.FieldDataSummary_Fill_Panel.TabIndex = 0;
            // 
            // _FieldDataSummary_Toolbars_Dock_Area_Left
            // 
            this._FieldDataSummary_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._FieldDataSummary_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control;
            this._FieldDataSummary_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            this._FieldDataSummary_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
            this._FieldDataSummary_Toolbars_Dock_Area_Left.Location = new System.Drawing.Point(0, 25);
            this._FieldDataSummary_Toolbars_Dock_Area_Left.Name = "_FieldDataSummary_Toolbars_Dock_Area_Left";
            this._FieldDataSummary_Toolbars_Dock_Area_Left.Size = new System.Drawing.Size(0, 465);
            this._FieldDataSummary_Toolbars_Dock_Area_Left.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // _FieldDataSummary_Toolbars_Dock_Area_Right
            // 
            this._FieldDataSummary_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._FieldDataSummary_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control;
            this._FieldDataSummary_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this._FieldDataSummary_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            this._FieldDataSummary_Toolbars_Dock_Area_Right.Location = new System.Drawing.Point(730, 25);
            this._FieldDataSummary_Toolbars_Dock_Area_Right.Name = "_FieldDataSummary_Toolbars_Dock_Area_Right";
            this._FieldDataSummary_Toolbars_Dock_Area_Right.Size = new System.Drawing.Size(0, 465);
            this._FieldDataSummary_Toolbars_Dock_Area_Right.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // _FieldDataSummary_Toolbars_Dock_Area_Top
            // 
            this._FieldDataSummary_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._FieldDataSummary_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control;
            this._FieldDataSummary_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            this._FieldDataSummary_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
            this._FieldDataSummary_Toolbars_Dock_Area_Top.Location = new System.Drawing.Point(0, 0);
            this._FieldDataSummary_Toolbars_Dock_Area_Top.Name = "_FieldDataSummary_Toolbars_Dock_Area_Top";
            this._FieldDataSummary_Toolbars_Dock_Area_Top.Size = new System.Drawing.Size(730, 25);
            this._FieldDataSummary_Toolbars_Dock_Area_Top.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // _FieldDataSummary_Toolbars_Dock_Area_Bottom
            // 
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control;
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom.Location = new System.Drawing.Point(0, 490);
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom.Name = "_FieldDataSummary_Toolbars_Dock_Area_Bottom";
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom.Size = new System.Drawing.Size(730, 0);
            this._FieldDataSummary_Toolbars_Dock_Area_Bottom.ToolbarsManager = this.ultraToolbarsManager1;
            // 
            // ultraPrintPreviewDialog1
            // 
            this.ultraPrintPreviewDialog1.Document = this.edgePrintDocument1;
            this.ultraPrintPreviewDialog1.Name = "ultraPrintPreviewDialog1";
            // 
            // edgePrintDocument1
            // 
            this.edgePrintDocument1.Control = this.tableLayoutPanel1;
            this.edgePrintDocument1.HorazontalPresentationValue = SyreRa.EDGE.Extra.Controls.EDGEPrintDocument.HorazontalPresentation.Center;
            this.edgePrintDocument1.IgnorePanels = false;
            this.edgePrintDocument1.VerticalPresentationValue = SyreRa.EDGE.Extra.Controls.EDGEPrintDocument.VerticalPresentation.Top;
            // 
            // FieldResultsSummary
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(730, 490);
            this.Controls.Add(this.FieldDataSummary_Fill_Panel);
            this.Controls.Add(this._FieldDataSummary_Toolbars_Dock_Area_Left);
            this.Controls.Add(this._FieldDataSummary_Toolbars_Dock_Area_Right);
            this.Controls.Add(this._FieldDataSummary_Toolbars_Dock_Area_Bottom);
            this.Controls.Add(this._FieldDataSummary_Toolbars_Dock_Area_Top);
            this.Name = "FieldResultsSummary";
            this.Text = "Field Results Summary";
            this.tableLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).EndInit();
            this.FieldDataSummary_Fill_Panel.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private SyreRa.EDGE.ucFieldChemistry ucFieldChemistry1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsManager ultraToolbarsManager1;
        private System.Windows.Forms.Panel FieldDataSummary_Fill_Panel;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _FieldDataSummary_Toolbars_Dock_Area_Left;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _FieldDataSummary_Toolbars_Dock_Area_Right;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _FieldDataSummary_Toolbars_Dock_Area_Bottom;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _FieldDataSummary_Toolbars_Dock_Area_Top;
        private Infragistics.Win.Printing.UltraPrintPreviewDialog ultraPrintPreviewDialog1;
        private SyreRa.EDGE.Extra.Controls.EDGEPrintDocument edgePrintDocument1;
    }
}
