Namespace Forms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class TabFieldSamples
        Inherits SyreRa.EDGE.BaseForms.Forms.BaseFormMenu

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ButtonTool1")
      Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ButtonTool2")
      Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TabFieldSamples))
      Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
      Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
      Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab(True)
      Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
      Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
      Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
      Me.gridPurge = New Infragistics.Win.UltraWinGrid.UltraGrid()
      Me.UcGridMenu2 = New SyreRa.EDGE.GenericForms.ucGridMenu()
      Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
      Me.ucFieldChemistry = New SyreRa.EDGE.ucFieldChemistry()
      Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
      Me.ucFieldCoc = New SyreRa.EDGE.ucFieldCoc()
      Me.UltraTabPageControl4 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
      Me.CocContainerControl1 = New SyreRa.EDGE.Extra.COC.COCContainerControl()
      Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
      Me.ultraToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
      Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
      Me.UltraGroupBox1 = New Infragistics.Win.Misc.UltraGroupBox()
      Me.gridSamples = New Infragistics.Win.UltraWinGrid.UltraGrid()
      Me.UltraTabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
      Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
      Me.BaseFormMenu_Fill_Panel.ClientArea.SuspendLayout()
      Me.BaseFormMenu_Fill_Panel.SuspendLayout()
      CType(Me.ToolBarManager, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.UltraTabPageControl1.SuspendLayout()
      CType(Me.gridPurge, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.UltraTabPageControl2.SuspendLayout()
      Me.UltraTabPageControl3.SuspendLayout()
      Me.UltraTabPageControl4.SuspendLayout()
      CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SplitContainer1.Panel1.SuspendLayout()
      Me.SplitContainer1.Panel2.SuspendLayout()
      Me.SplitContainer1.SuspendLayout()
      CType(Me.UltraGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.UltraGroupBox1.SuspendLayout()
      CType(Me.gridSamples, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.UltraTabControl1.SuspendLayout()
      Me.SuspendLayout()
      '
      'BaseFormMenu_Fill_Panel
      '
      Me.BaseFormMenu_Fill_Panel.ClientArea.Controls.Add(Me.SplitContainer1)
      resources.ApplyResources(Me.BaseFormMenu_Fill_Panel, "BaseFormMenu_Fill_Panel")
      '
      '_BaseForm_Toolbars_Dock_Area_Top
      '
      resources.ApplyResources(Me._BaseForm_Toolbars_Dock_Area_Top, "_BaseForm_Toolbars_Dock_Area_Top")
      '
      '_BaseForm_Toolbars_Dock_Area_Bottom
      '
      resources.ApplyResources(Me._BaseForm_Toolbars_Dock_Area_Bottom, "_BaseForm_Toolbars_Dock_Area_Bottom")
      '
      '_BaseForm_Toolbars_Dock_Area_Right
      '
      resources.ApplyResources(Me._BaseForm_Toolbars_Dock_Area_Right, "_BaseForm_Toolbars_Dock_Area_Right")
      '
      '_BaseForm_Toolbars_Dock_Area_Left
      '
      resources.ApplyResources(Me._BaseForm_Toolbars_Dock_Area_Left, "_BaseForm_Toolbars_Dock_Area_Left")
      '
      'ToolBarManager
      '
      Me.ToolBarManager.MenuSettings.LabelDisplayStyle = Infragistics.Win.UltraWinToolbars.LabelMenuDisplayStyle.Text
      Me.ToolBarManager.MenuSettings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType
      Me.ToolBarManager.MenuSettings.UseLargeImages = Infragistics.Win.DefaultableBoolean.[True]
      Me.ToolBarManager.Ribbon.QuickAccessToolbar.Visible = False
      Me.ToolBarManager.Ribbon.Visible = True
      Me.ToolBarManager.ToolbarSettings.ForceSerialization = True
      resources.ApplyResources(ButtonTool1.SharedPropsInternal, "ButtonTool1.SharedPropsInternal")
      ButtonTool1.ForceApplyResources = "SharedPropsInternal"
      resources.ApplyResources(ButtonTool2.SharedPropsInternal, "ButtonTool2.SharedPropsInternal")
      ButtonTool2.ForceApplyResources = "SharedPropsInternal"
      Me.ToolBarManager.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2})
      '
      'UltraTabPageControl1
      '
      Me.UltraTabPageControl1.Controls.Add(Me.gridPurge)
      Me.UltraTabPageControl1.Controls.Add(Me.UcGridMenu2)
      resources.ApplyResources(Me.UltraTabPageControl1, "UltraTabPageControl1")
      Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
      '
      'gridPurge
      '
      Appearance1.BackColor = System.Drawing.SystemColors.Window
      Appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption
      Me.gridPurge.DisplayLayout.Appearance = Appearance1
      Me.gridPurge.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
      Me.gridPurge.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
      Appearance2.BackColor = System.Drawing.SystemColors.ActiveBorder
      Appearance2.BackColor2 = System.Drawing.SystemColors.ControlDark
      Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
      Appearance2.BorderColor = System.Drawing.SystemColors.Window
      Me.gridPurge.DisplayLayout.GroupByBox.Appearance = Appearance2
      Appearance3.ForeColor = System.Drawing.SystemColors.GrayText
      Me.gridPurge.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance3
      Me.gridPurge.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
      Appearance4.BackColor = System.Drawing.SystemColors.ControlLightLight
      Appearance4.BackColor2 = System.Drawing.SystemColors.Control
      Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
      Appearance4.ForeColor = System.Drawing.SystemColors.GrayText
      Me.gridPurge.DisplayLayout.GroupByBox.PromptAppearance = Appearance4
      Me.gridPurge.DisplayLayout.MaxColScrollRegions = 1
      Me.gridPurge.DisplayLayout.MaxRowScrollRegions = 1
      Appearance5.BackColor = System.Drawing.SystemColors.Window
      Appearance5.ForeColor = System.Drawing.SystemColors.ControlText
      Me.gridPurge.DisplayLayout.Override.ActiveCellAppearance = Appearance5
      Appearance6.BackColor = System.Drawing.SystemColors.Highlight
      Appearance6.ForeColor = System.Drawing.SystemColors.HighlightText
      Me.gridPurge.DisplayLayout.Override.ActiveRowAppearance = Appearance6
      Me.gridPurge.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
      Me.gridPurge.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
      Appearance7.BackColor = System.Drawing.SystemColors.Window
      Me.gridPurge.DisplayLayout.Override.CardAreaAppearance = Appearance7
      Appearance8.BorderColor = System.Drawing.Color.Silver
      Appearance8.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
      Me.gridPurge.DisplayLayout.Override.CellAppearance = Appearance8
      Me.gridPurge.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
      Me.gridPurge.DisplayLayout.Override.CellPadding = 0
      Appearance9.BackColor = System.Drawing.SystemColors.Control
      Appearance9.BackColor2 = System.Drawing.SystemColors.ControlDark
      Appearance9.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
      Appearance9.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
      Appearance9.BorderColor = System.Drawing.SystemColors.Window
      Me.gridPurge.DisplayLayout.Override.GroupByRowAppearance = Appearance9
      resources.ApplyResources(Appearance10, "Appearance22")
      Me.gridPurge.DisplayLayout.Override.HeaderAppearance = Appearance10
      Me.gridPurge.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
      Me.gridPurge.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
      Appearance11.BackColor = System.Drawing.SystemColors.Window
      Appearance11.BorderColor = System.Drawing.Color.Silver
      Me.gridPurge.DisplayLayout.Override.RowAppearance = Appearance11
      Me.gridPurge.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
      Me.gridPurge.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
      Me.gridPurge.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
      Me.gridPurge.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Extended
      Appearance12.BackColor = System.Drawing.SystemColors.ControlLight
      Me.gridPurge.DisplayLayout.Override.TemplateAddRowAppearance = Appearance12
      Me.gridPurge.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
      Me.gridPurge.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
      Me.gridPurge.DisplayLayout.UseFixedHeaders = True
      Me.gridPurge.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
      resources.ApplyResources(Me.gridPurge, "gridPurge")
      Me.gridPurge.Name = "gridPurge"
      '
      'UcGridMenu2
      '
      resources.ApplyResources(Me.UcGridMenu2, "UcGridMenu2")
      Me.UcGridMenu2.Name = "UcGridMenu2"
      '
      'UltraTabPageControl2
      '
      Me.UltraTabPageControl2.Controls.Add(Me.ucFieldChemistry)
      resources.ApplyResources(Me.UltraTabPageControl2, "UltraTabPageControl2")
      Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
      '
      'ucFieldChemistry
      '
      Me.ucFieldChemistry.DefaultDeleteAnswerIsYes = False
      resources.ApplyResources(Me.ucFieldChemistry, "ucFieldChemistry")
      Me.ucFieldChemistry.FieldName_FieldParameter = "cas_rn"
      Me.ucFieldChemistry.Name = "ucFieldChemistry"
      Me.ucFieldChemistry.TableNameCalibration = Nothing
      Me.ucFieldChemistry.TableNameEquipment = Nothing
      Me.ucFieldChemistry.TableNameResult = Nothing
      Me.ucFieldChemistry.TableNameSample = Nothing
      Me.ucFieldChemistry.UnitLock = False
      '
      'UltraTabPageControl3
      '
      Me.UltraTabPageControl3.Controls.Add(Me.ucFieldCoc)
      resources.ApplyResources(Me.UltraTabPageControl3, "UltraTabPageControl3")
      Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
      '
      'ucFieldCoc
      '
      resources.ApplyResources(Me.ucFieldCoc, "ucFieldCoc")
      Me.ucFieldCoc.Name = "ucFieldCoc"
      '
      'UltraTabPageControl4
      '
      Me.UltraTabPageControl4.Controls.Add(Me.CocContainerControl1)
      resources.ApplyResources(Me.UltraTabPageControl4, "UltraTabPageControl4")
      Me.UltraTabPageControl4.Name = "UltraTabPageControl4"
      '
      'CocContainerControl1
      '
      Me.CocContainerControl1.AutoExpandControlHeightToGrid = False
      Me.CocContainerControl1.COC_Id = ""
      Me.CocContainerControl1.DisplayPrintCheckbox = True
      Me.CocContainerControl1.DisplaySysSampleId = True
      resources.ApplyResources(Me.CocContainerControl1, "CocContainerControl1")
      Me.CocContainerControl1.Name = "CocContainerControl1"
      '
      'ultraToolTipManager
      '
      Me.ultraToolTipManager.ContainingControl = Me
      '
      'SplitContainer1
      '
      resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
      Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
      Me.SplitContainer1.Name = "SplitContainer1"
      '
      'SplitContainer1.Panel1
      '
      Me.SplitContainer1.Panel1.Controls.Add(Me.UltraGroupBox1)
      '
      'SplitContainer1.Panel2
      '
      Me.SplitContainer1.Panel2.Controls.Add(Me.UltraTabControl1)
      '
      'UltraGroupBox1
      '
      Me.UltraGroupBox1.Controls.Add(Me.gridSamples)
      resources.ApplyResources(Me.UltraGroupBox1, "UltraGroupBox1")
      Me.UltraGroupBox1.Name = "UltraGroupBox1"
      Me.UltraGroupBox1.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
      '
      'gridSamples
      '
      Appearance13.BackColor = System.Drawing.SystemColors.Window
      Appearance13.BorderColor = System.Drawing.SystemColors.InactiveCaption
      Me.gridSamples.DisplayLayout.Appearance = Appearance13
      Me.gridSamples.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
      Me.gridSamples.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
      Appearance14.BackColor = System.Drawing.SystemColors.ActiveBorder
      Appearance14.BackColor2 = System.Drawing.SystemColors.ControlDark
      Appearance14.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
      Appearance14.BorderColor = System.Drawing.SystemColors.Window
      Me.gridSamples.DisplayLayout.GroupByBox.Appearance = Appearance14
      Appearance15.ForeColor = System.Drawing.SystemColors.GrayText
      Me.gridSamples.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance15
      Me.gridSamples.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
      Appearance16.BackColor = System.Drawing.SystemColors.ControlLightLight
      Appearance16.BackColor2 = System.Drawing.SystemColors.Control
      Appearance16.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
      Appearance16.ForeColor = System.Drawing.SystemColors.GrayText
      Me.gridSamples.DisplayLayout.GroupByBox.PromptAppearance = Appearance16
      Me.gridSamples.DisplayLayout.MaxColScrollRegions = 1
      Me.gridSamples.DisplayLayout.MaxRowScrollRegions = 1
      Appearance17.BackColor = System.Drawing.SystemColors.Window
      Appearance17.ForeColor = System.Drawing.SystemColors.ControlText
      Me.gridSamples.DisplayLayout.Override.ActiveCellAppearance = Appearance17
      Appearance18.BackColor = System.Drawing.SystemColors.Highlight
      Appearance18.ForeColor = System.Drawing.SystemColors.HighlightText
      Me.gridSamples.DisplayLayout.Override.ActiveRowAppearance = Appearance18
      Me.gridSamples.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
      Me.gridSamples.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
      Appearance19.BackColor = System.Drawing.SystemColors.Window
      Me.gridSamples.DisplayLayout.Override.CardAreaAppearance = Appearance19
      Appearance20.BorderColor = System.Drawing.Color.Silver
      Appearance20.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
      Me.gridSamples.DisplayLayout.Override.CellAppearance = Appearance20
      Me.gridSamples.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
      Me.gridSamples.DisplayLayout.Override.CellPadding = 0
      Appearance21.BackColor = System.Drawing.SystemColors.Control
      Appearance21.BackColor2 = System.Drawing.SystemColors.ControlDark
      Appearance21.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
      Appearance21.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
      Appearance21.BorderColor = System.Drawing.SystemColors.Window
      Me.gridSamples.DisplayLayout.Override.GroupByRowAppearance = Appearance21
      resources.ApplyResources(Appearance22, "Appearance10")
      Me.gridSamples.DisplayLayout.Override.HeaderAppearance = Appearance22
      Me.gridSamples.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
      Me.gridSamples.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
      Appearance23.BackColor = System.Drawing.SystemColors.Window
      Appearance23.BorderColor = System.Drawing.Color.Silver
      Me.gridSamples.DisplayLayout.Override.RowAppearance = Appearance23
      Me.gridSamples.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
      Me.gridSamples.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
      Me.gridSamples.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
      Me.gridSamples.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Extended
      Appearance24.BackColor = System.Drawing.SystemColors.ControlLight
      Me.gridSamples.DisplayLayout.Override.TemplateAddRowAppearance = Appearance24
      Me.gridSamples.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
      Me.gridSamples.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
      Me.gridSamples.DisplayLayout.UseFixedHeaders = True
      Me.gridSamples.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
      resources.ApplyResources(Me.gridSamples, "gridSamples")
      Me.gridSamples.Name = "gridSamples"
      '
      'UltraTabControl1
      '
      Me.UltraTabControl1.AllowTabClosing = False
      Me.UltraTabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
      Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl1)
      Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl2)
      Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl3)
      Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl4)
      resources.ApplyResources(Me.UltraTabControl1, "UltraTabControl1")
      Appearance25.BackColor = System.Drawing.Color.Gold
      Appearance25.ForeColor = System.Drawing.Color.RoyalBlue
      Me.UltraTabControl1.HotTrackAppearance = Appearance25
      Me.UltraTabControl1.Name = "UltraTabControl1"
      Me.UltraTabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
      Me.UltraTabControl1.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.WindowsVista
      UltraTab1.TabPage = Me.UltraTabPageControl1
      resources.ApplyResources(UltraTab1, "UltraTab1")
      UltraTab1.ForceApplyResources = ""
      UltraTab2.TabPage = Me.UltraTabPageControl2
      resources.ApplyResources(UltraTab2, "UltraTab2")
      UltraTab2.ForceApplyResources = ""
      UltraTab3.TabPage = Me.UltraTabPageControl3
      resources.ApplyResources(UltraTab3, "UltraTab3")
      UltraTab3.ForceApplyResources = ""
      UltraTab4.TabPage = Me.UltraTabPageControl4
      resources.ApplyResources(UltraTab4, "UltraTab4")
      UltraTab4.ForceApplyResources = ""
      Me.UltraTabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4})
      Me.UltraTabControl1.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
      Me.UltraTabControl1.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio2005
      '
      'UltraTabSharedControlsPage1
      '
      resources.ApplyResources(Me.UltraTabSharedControlsPage1, "UltraTabSharedControlsPage1")
      Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
      '
      'TabFieldSamples
      '
      resources.ApplyResources(Me, "$this")
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      MyBase.Name = "TabFieldSamples"
      Me.helpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
      Me.BaseFormMenu_Fill_Panel.ClientArea.ResumeLayout(False)
      Me.BaseFormMenu_Fill_Panel.ResumeLayout(False)
      CType(Me.ToolBarManager, System.ComponentModel.ISupportInitialize).EndInit()
      Me.UltraTabPageControl1.ResumeLayout(False)
      Me.UltraTabPageControl1.PerformLayout()
      CType(Me.gridPurge, System.ComponentModel.ISupportInitialize).EndInit()
      Me.UltraTabPageControl2.ResumeLayout(False)
      Me.UltraTabPageControl3.ResumeLayout(False)
      Me.UltraTabPageControl4.ResumeLayout(False)
      Me.SplitContainer1.Panel1.ResumeLayout(False)
      Me.SplitContainer1.Panel2.ResumeLayout(False)
      CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
      Me.SplitContainer1.ResumeLayout(False)
      CType(Me.UltraGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
      Me.UltraGroupBox1.ResumeLayout(False)
      CType(Me.gridSamples, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
      Me.UltraTabControl1.ResumeLayout(False)
      Me.ResumeLayout(False)

    End Sub
    Friend WithEvents toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ultraToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents UltraGroupBox1 As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents gridSamples As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UltraTabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents gridPurge As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UcGridMenu2 As SyreRa.EDGE.GenericForms.ucGridMenu
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ucFieldChemistry As SyreRa.EDGE.ucFieldChemistry
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ucFieldCoc As SyreRa.EDGE.ucFieldCoc
    Friend WithEvents UltraTabPageControl4 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents CocContainerControl1 As SyreRa.EDGE.Extra.COC.COCContainerControl
  End Class
End Namespace
