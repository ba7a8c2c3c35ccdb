' Hosts a field-samples tab: a sample grid bound to an EDD master table, plus sub-tabs for water
' level and purge rows, field chemistry results, chain of custody and containers in the second
' panel of a split container. Two DataTableProxyMulti objects bind the sample grid and the purge
' grid to their tables, and each format, EDD, filter and tab event is passed on to both proxies
' and to the chemistry and custody controls. Whenever the sample selection, a sample code, a
' filter or a deletion changes, FilterChildren collects the selected samples, or all visible ones
' when none are selected, and narrows the sub-tab controls to them. Sub-tab visibility, splitter
' orientation and distance, and task dependence are saved per format tab through Main and restored
' when a format opens. Most remaining interface members forward to the sample proxy or to shared
' BaseFormMenu routines.
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports log4net
Imports SyreRa.EDGE.Extra.COC
Imports SyreRa.EDGE.BaseForms.Forms

Imports SyreRa.EDP
Imports SyreRa.EDGE
Imports SyreRa.EDGE.BaseForms
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDGE.GenericForms
Imports SyreRa.EDGE.Data
Imports SyreRa.EDGE.Helpers
Imports SyreRa.EDGE.BaseForms.Interfaces
Imports SyreRa.EDGE.Probes
Imports SyreRa.EDGE.Extra
Imports SyreRa.EDGE.Enums



Namespace Forms
  ''' <summary>
  ''' Most interface members forward to dmProxySamples, the chemistry control or BaseFormMenu; the
  ''' form adds its own work only for layout persistence, child filtering and keeping purge and
  ''' bottle rows in step with sample edits and deletions.
  ''' </summary>
  Public Class TabFieldSamples
    Inherits BaseFormMenu
    Implements ITabForm, ITabFormDataStatus, IReceiverSensorData, ITabExporterLite, ICustomFileForm, ICustomGridForm, ICustomViewForm, ICustomAttachmentsForm, ICustomNavigateForm, ICustomEditForm, IIgnoredColumnChangedEdd

    ''' <summary>
    ''' Shared logger for the exceptions that FixSplitterDistance, SelectLocation, AddRecord and
    ''' DelRecord catch and swallow.
    ''' </summary>
    Private Shared _Log As ILog = SyreRa.Common.log4net.GetLogger(GetType(TabFieldSamples))

    ''' <summary>
    ''' These index UltraTabControl1.Tabs directly in UpdateTabVisivility and in the tool handler,
    ''' so each number must match the position of its sub-tab in the designer's tab order.
    ''' </summary>
    Private Shared TAB_INDEX_WL As Integer = 0
    Private Shared TAB_INDEX_FR As Integer = 1
    Private Shared TAB_INDEX_COC As Integer = 2
    Private Shared TAB_INDEX_CONT As Integer = 3

    ' value
    Private Shared ReadOnly VALUE_SPLITTER_ORIENTATION As String = "splitterOrientation"
    ''' <summary>
    ''' Width and height are saved under separate keys, so the vertical and horizontal layouts each
    ''' remember their own splitter distance; FixSplitterDistance reads the one for the current
    ''' orientation.
    ''' </summary>
    Private Shared ReadOnly VALUE_SPLITTER_WIDTH As String = "splitterWidth"
    Private Shared ReadOnly VALUE_SPLITTER_HEIGHT As String = "splitterHeight"
    ''' <summary>
    ''' These strings are both the toolbar tool keys and the names under which Checked states are
    ''' saved. dmToolWL is created with VALUE_SHOW_FR and dmToolFR with VALUE_SHOW_WL, and both the
    ''' tool handler and Handler_AfterFormatOpened use that same pairing, so the value saved as
    ''' "showFR" is the one read back into dmToolWL.
    ''' </summary>
    Private Shared ReadOnly VALUE_SHOW_WL As String = "showWL"
    Private Shared ReadOnly VALUE_SHOW_FR As String = "showFR"
    Private Shared ReadOnly VALUE_SHOW_COC As String = "showCOC"
    Private Shared ReadOnly VALUE_SHOW_CONT As String = "showCont"
    ''' <summary>
    ''' Restored with a default of False, unlike the four show keys, which default to True.
    ''' </summary>
    Private Shared ReadOnly VALUE_TASK_DEPENDENT As String = "isTaskDependent"

    ''' <summary>
    ''' Proxy over the field samples master table; it owns gridSamples and is the target of nearly
    ''' every grid, file and attachment command below.
    ''' </summary>
    Private dmProxySamples As DataTableProxyMulti
    ''' <summary>
    ''' Set once in the Load handler; Handler_SplitterMoved ignores moves until then, so splitter
    ''' changes made while the form is still being built are not saved.
    ''' </summary>
    Private dmLoaded As Boolean = False
    Private dmProxyWLPurge As DataTableProxyMulti
    ''' <summary>
    ''' Purge rows whose location and sample match the active sample row, captured in
    ''' gridSamples_BeforeCellActivate before an edit and consumed by gridSamples_AfterCellUpdate so
    ''' those rows follow a changed key.
    ''' </summary>
    Private listRowsToUpdate As DataRow()

    ' toogle buttons - add group Layout
    Private dmToolWL As StateButtonTool
    Private dmToolFR As StateButtonTool
    Private dmToolCOC As StateButtonTool
    Private dmToolCont As StateButtonTool
    Private dmToolIsTaskDependent As StateButtonTool

    ''' <summary>
    ''' Resolved in the constructor after the mappings are in place; SysSampleCodeUpdated compares
    ''' changed column names against it.
    ''' </summary>
    Private sysSampleCodeColumn As String = String.Empty
    ''' <summary>
    ''' True only while Handler_AfterEddOpen runs, so ColumnChanged events raised by loading do not
    ''' call FilterChildren once per row.
    ''' </summary>
    Private eddLoading As Boolean = False
    ''' <summary>
    ''' Set at the end of Handler_AfterFormatOpened; until then tool toggles do not select tabs and
    ''' UpdateTabVisivility does not refresh the location chooser.
    ''' </summary>
    Private dmFormatOpened As Boolean = False

    Private dmHelperSelectionReducerSamples As UltraGridHelper_SelectionReducer
    Private dmFormat As SyreRa.EDGE.Format
    Private dmLiteManager As LiteManager

    ''' <summary>
    ''' Builds both proxies fully (mappings, shown columns, checks) before assigning each to its
    ''' grid, then creates the layout tools, wires the menus and hooks the proxy table events;
    ''' layout is suspended for the whole setup.
    ''' </summary>
    Public Sub New()
      InitializeComponent()
      Me.SuspendLayout()

      ' Grid for Samples
      dmHelperSelectionReducerSamples = New UltraGridHelper_SelectionReducer(gridSamples)
      ' The selection reducer raises its own AfterSelectChange, which is routed to FilterChildren
      ' so the sub-tabs follow the sample selection.
      AddHandler dmHelperSelectionReducerSamples.AfterSelectChange, AddressOf Me.gridSamples_AfterSelectChange

      'prepare legacy proxy for handling the parent samples
      dmProxySamples = New DataTableProxyMulti
      ' In each mapping the second name is the one used afterwards for this table:
      ' ShowColumnMaster, the completeness checks and GetValueFromRowMaster refer to
      ' "sample_matrix_code", "comment" and "task_code", not to the first names.
      dmProxySamples.TableNameMaster = FormatInfoEQEDD.TABLE_FieldSamples
      dmProxySamples.TableSpm = DataTableProxyMulti.SpmTables.FieldSample
      dmProxySamples.AddMappingMaster("sys_sample_code", "sys_sample_code")
      dmProxySamples.AddMappingMaster("sample_name", "sample_name")
      dmProxySamples.AddMappingMaster("sys_loc_code", "sys_loc_code")
      dmProxySamples.AddMappingMaster("matrix_code", "sample_matrix_code")
      dmProxySamples.AddMappingMaster("parent_sample_code", "parent_sample_code")
      dmProxySamples.AddMappingMaster("start_depth", "start_depth")
      dmProxySamples.AddMappingMaster("end_depth", "end_depth")
      dmProxySamples.AddMappingMaster("depth_unit", "depth_unit")
      dmProxySamples.AddMappingMaster("composite_yn", "composite_yn")
      dmProxySamples.AddMappingMaster("sample_class", "sample_class")
      dmProxySamples.AddMappingMaster("sampler", "sampler")
      dmProxySamples.AddMappingMaster("sampling_company_code", "sampling_company_code")
      dmProxySamples.AddMappingMaster("sample_source", "sample_source")
      dmProxySamples.AddMappingMaster("sample_type_code", "sample_type_code")
      dmProxySamples.AddMappingMaster("sample_method", "sampling_method")
      dmProxySamples.AddMappingMaster("scheduled_task_code", "task_code")
      dmProxySamples.AddMappingMaster("remark", "comment")
      dmProxySamples.AddMappingMaster("medium_code", "medium")
      dmProxySamples.AddMappingMaster("sample_id", "spm_sample_id")

      dmProxySamples.ShowColumnMaster("sys_sample_code", GetType(String), "Sample ID", False)
      ' Location Code gets a dynamic column configured from the location table key, and Location
      ' Name is a reference value looked up in the location table through the same sys_loc_code
      ' column.
      dmProxySamples.ShowColumnMaster_DynamicColumn("sys_loc_code", "Location Code", New ProxyColumnConfigurator_Location(FormatInfo.GetInstance.GetLocationTableKey), False)
      dmProxySamples.ShowColumnMaster_RefValue("sys_loc_code", "Location Name", FormatInfoEQEDD.TABLE_Location, FormatInfoEQEDD.FIELD_LocationNameKey)
      dmProxySamples.ShowColumnMaster("sampler", GetType(String), "Sampler", False)
      dmProxySamples.ShowColumnMaster("sampling_company_code", GetType(String), "Sampling Company", False)
      dmProxySamples.ShowColumnMaster("sample_date", GetType(DateTime), "Sampling Date", False)
      dmProxySamples.ShowColumnMaster("sent_to_lab_date", GetType(DateTime), "Sent to Lab Date", False)
      dmProxySamples.ShowColumnMaster("sample_type_code", GetType(String), "Sample Type", False)
      dmProxySamples.ShowColumnMaster("sample_matrix_code", GetType(String), "Matrix", False)
      dmProxySamples.ShowColumnMaster("start_depth", GetType(String), "Start Depth", False)
      dmProxySamples.ShowColumnMaster("end_depth", GetType(String), "End Depth", False)
      dmProxySamples.ShowColumnMaster("depth_unit", GetType(String), "Depth Unit", False)
      dmProxySamples.ShowColumnMaster("composite_yn", GetType(String), "Composite (Y/N)", False)
      dmProxySamples.ShowColumnMaster("composite_desc", GetType(String), "Composite Description", False)
      ' The parent sample column is configured with the sample code, parent code and location
      ' columns so its choices can be built from those three values.
      dmProxySamples.ShowColumnMaster_DynamicColumn("parent_sample_code", "Parent Sample ID", New ProxyColumnConfigurator_ParentSample("sys_sample_code", "parent_sample_code", "sys_loc_code"), False)
      dmProxySamples.ShowColumnMaster("comment", GetType(String), "Remark", False)

      ' Six columns are registered for the completeness check: sample ID, location, sampling date,
      ' sample type, matrix and sampler.
      dmProxySamples.AddCompletnessCheckAll("sys_sample_code")
      dmProxySamples.AddCompletnessCheckAll("sys_loc_code")
      dmProxySamples.AddCompletnessCheckAll("sample_date")
      dmProxySamples.AddCompletnessCheckAll("sample_type_code")
      dmProxySamples.AddCompletnessCheckAll("sample_matrix_code")
      dmProxySamples.AddCompletnessCheckAll("sampler")

      ' A copied row does not carry its sample ID, so RowCopyPaste and RowCopyPasteLocation do not
      ' create duplicate sample codes.
      dmProxySamples.DoNotCopyColumnOnCopy("sys_sample_code")

      ' assign ultraGrid
      dmProxySamples.AssignUltraGrid(gridSamples, Me)
      ' The same width is set again in gridSamples_InitializeLayout, so it still applies after the
      ' grid lays itself out anew.
      dmProxySamples.DefaultWidthForCardView = 250

      AddHandler gridSamples.InitializeLayout, AddressOf gridSamples_InitializeLayout

      dmProxyWLPurge = New DataTableProxyMulti()
      ' The purge proxy uses a fixed table name and no SPM table, unlike the sample proxy.
      dmProxyWLPurge.TableNameMaster = "WaterLevel_Purge"
      dmProxyWLPurge.TableSpm = DataTableProxyMulti.SpmTables.None

      ' water level and purge
      dmProxyWLPurge.AddMappingMaster("sys_loc_code", "sys_loc_code")
      ' Only location and task code are mapped; sys_sample_code, which links purge rows to
      ' samples, is a shown column filled when rows are added from selected samples.
      dmProxyWLPurge.AddMappingMaster("scheduled_task_code", "task_code")

      dmProxyWLPurge.ShowColumnMaster("sys_loc_code", GetType(String), "Location Code", True)
      dmProxyWLPurge.ShowColumnMaster("measurement_method", GetType(String), "Measurement Method", False)
      dmProxyWLPurge.ShowColumnMaster("custom_field_1", GetType(String), "Reference Point (TOC or Surf)", False)
      dmProxyWLPurge.ShowColumnMaster("historical_reference_elev", GetType(String), "Historical Reference Elev", False)
      dmProxyWLPurge.ShowColumnMaster("dip_or_elevation", GetType(String), "Dip or Elevation", False)
      dmProxyWLPurge.ShowColumnMaster("measurement_time", GetType(DateTime), "Measurement Time", False)
      dmProxyWLPurge.ShowColumnMaster("lnapl_depth", GetType(Decimal), "Depth to LNAPL", False)
      dmProxyWLPurge.ShowColumnMaster("water_level_depth", GetType(Decimal), "Depth to Water", False)
      dmProxyWLPurge.ShowColumnMaster("dnapl_depth", GetType(Decimal), "Depth to DNAPL", False)
      dmProxyWLPurge.ShowColumnMaster("measured_depth_of_well", GetType(Decimal), "Total Depth of Well", False)
      dmProxyWLPurge.ShowColumnMaster("depth_unit", GetType(String), "Depth Unit", False)
      dmProxyWLPurge.ShowColumnMaster("water_level_elev", GetType(Decimal), "Water level elevation", False)
      dmProxyWLPurge.ShowColumnMaster("lnapl_thickness", GetType(Decimal), "LNAPL Thickness", False)
      dmProxyWLPurge.ShowColumnMaster("dnapl_thickness", GetType(Decimal), "DNAPL Thickness", False)
      dmProxyWLPurge.ShowColumnMaster("length_of_water_column", GetType(Decimal), "Length of Water Column", False)
      dmProxyWLPurge.ShowColumnMaster("well_diameter", GetType(Decimal), "Diameter of Well", False)
      dmProxyWLPurge.ShowColumnMaster("diameter_unit", GetType(String), "Diameter Unit", False)
      dmProxyWLPurge.ShowColumnMaster("well_volume", GetType(Decimal), "Well Volume", False)
      dmProxyWLPurge.ShowColumnMaster("purge_vol_unit", GetType(String), "Volume Unit", False)
      dmProxyWLPurge.ShowColumnMaster("well_volumes_to_purge", GetType(Decimal), "Well Volumes to Purge", False)
      dmProxyWLPurge.ShowColumnMaster("purge_vol_calc", GetType(Decimal), "Calculated Purge Volume", False)
      dmProxyWLPurge.ShowColumnMaster("purge_method", GetType(String), "Purge Method", False)
      dmProxyWLPurge.ShowColumnMaster("purge_vol", GetType(Decimal), "Actual Purge Volume", False)
      dmProxyWLPurge.ShowColumnMaster("controller", GetType(String), "Purge Equipment Code", False)
      dmProxyWLPurge.ShowColumnMaster("remark", GetType(String), "Remarks", False)

      ' The Select filter in gridSamples_BeforeCellActivate and the rewrite in
      ' gridSamples_AfterCellUpdate both rely on this table having sys_loc_code and
      ' sys_sample_code columns with those exact names.
      dmProxyWLPurge.ShowColumnMaster("sys_sample_code", GetType(String), "Sample ID", True)

      ' Section headings are placed at fixed positions that are not derived from the column calls
      ' above, so they need checking whenever shown columns are added, removed or reordered.
      dmProxyWLPurge.ShowColumnMaster_Splitter("Water Level Data", 1)
      dmProxyWLPurge.ShowColumnMaster_Splitter("Volume Calculations", 16)
      dmProxyWLPurge.ShowColumnMaster_Splitter("Purging Data", 22)

      ' Don't show on menu
      dmProxyWLPurge.DisableProxyColumnFile = True

      ' assign ultraGrid
      dmProxyWLPurge.AssignUltraGrid(gridPurge, Me)

      ' set default width for card view
      dmProxyWLPurge.DefaultWidthForCardView = 250

      AddHandler gridPurge.InitializeLayout, AddressOf gridPurge_InitializeLayout

      ' ucFieldChemistry
      ucFieldChemistry.TableNameSample = FormatInfoEQEDD.TABLE_FieldSamples
      ' The chemistry control is told which tables hold samples, results, calibration and
      ' equipment before it receives any format or EDD events.
      ucFieldChemistry.TableNameResult = FormatInfoEQEDD.TABLE_FieldResults
      ucFieldChemistry.TableNameCalibration = FormatInfo.TABLE_Calibration
      ucFieldChemistry.TableNameEquipment = FormatInfo.TABLE_Equipment

      ' Registers sample_matrix_code and field_lab_name_code with the chemistry proxy's
      ' CopyMasterToDetail.
      ucFieldChemistry.GetProxy.CopyMasterToDetail("sample_matrix_code")
      ucFieldChemistry.GetProxy.CopyMasterToDetail("field_lab_name_code")

      ' add tools
      dmToolWL = New StateButtonTool(VALUE_SHOW_FR)
      ' dmToolWL carries the key VALUE_SHOW_FR; see the key pairing noted on the constants.
      dmToolWL.SharedProps.Caption = My.Resources.Resources.ShowWL
      dmToolWL.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText
      dmToolWL.Checked = True

      dmToolFR = New StateButtonTool(VALUE_SHOW_WL)
      dmToolFR.SharedProps.Caption = My.Resources.Resources.ShowFR
      dmToolFR.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText
      dmToolFR.Checked = True

      dmToolCOC = New StateButtonTool(VALUE_SHOW_COC)
      dmToolCOC.SharedProps.Caption = My.Resources.Resources.ShowCOC
      dmToolCOC.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText
      dmToolCOC.Checked = True

      dmToolCont = New StateButtonTool(VALUE_SHOW_CONT)
      dmToolCont.SharedProps.Caption = My.Resources.Resources.ShowContainers
      dmToolCont.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText
      dmToolCont.Checked = True

      ' Kept as a local because the handler matches it by key prefix and never reads its Checked
      ' state; what gets saved is the splitter orientation itself.
      Dim _dmToolSwitch As New StateButtonTool(VALUE_SPLITTER_ORIENTATION)
      _dmToolSwitch.SharedProps.Caption = My.Resources.Resources.SwitchPosition
      _dmToolSwitch.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText
      _dmToolSwitch.Checked = False

      ' Left unchecked here; Handler_AfterFormatOpened sets it from the saved value. Unlike the
      ' others it goes in the Configuration_Options popup rather than the Layout group.
      dmToolIsTaskDependent = New StateButtonTool(VALUE_TASK_DEPENDENT)
      dmToolIsTaskDependent.SharedProps.Caption = My.Resources.Resources.TaskDependent

      ' Add handler for menu action
      AddHandler MyBase.CustomMenuActionExecuted, AddressOf Me.Handler_GridMenu1_ActionCustomTool

      ' add the last tool to the TAB_SAMPLE tabular form
      Me.AddTool(dmToolCont, My.Resources.Resources.Layout)
      ' The order of these calls is the order the tools are added to the Layout group.
      Me.AddTool(dmToolWL, My.Resources.Resources.Layout)
      Me.AddTool(dmToolFR, My.Resources.Resources.Layout)
      Me.AddTool(dmToolCOC, My.Resources.Resources.Layout)
      Me.AddTool(_dmToolSwitch, My.Resources.Resources.Layout)
      ' Assumes the toolbar manager already has a tool keyed "Configuration_Options" that is a
      ' PopupMenuTool; the CType fails otherwise.
      Me.AddTool(dmToolIsTaskDependent, CType(Me.ToolBarManager.Tools("Configuration_Options"), PopupMenuTool))

      ' hide audio and sign tools - enable (to hide) specific menu options for tabs
      Me.HideTool(MenuActions.signature, False)
      Me.HideTool(MenuActions.audio, False)
      Me.HideTool(MenuActions.sketch, False)

      ' grid selection option
      Me.HideTool(MenuActions.gridSelectAll, False)
      Me.HideTool(MenuActions.gridSelectInvert, False)

      ' Selection Reducer feature (gridSelection)
      Me.HideTool(MenuActions.gridSelection, False)

      AddHandler MyBase.StandardMenuActionExecuted, AddressOf Me.Handler_GridMenu1_GridMenuAction

      ' Only these three actions are raised to Handler_GridMenu1_GridMenuAction, which throws for
      ' any other action, so each action raised here needs a case there.
      Me.RaiseEventFor(MenuActions.gridSelectionElectsAll)
      Me.RaiseEventFor(MenuActions.gridSelectionInvert)
      Me.RaiseEventFor(MenuActions.gridSelectionNone)

      ' Proxy column chooser (for sub-tab)
      Me.UcGridMenu2.HideTool(ucGridMenu.GridMenuActions.GridMenuAction_contractMagSPM_connect_to_print)
      Me.UcGridMenu2.HideTool(ucGridMenu.GridMenuActions.NextLocation)
      Me.UcGridMenu2.AssignProxyMulti(dmProxyWLPurge)
      Me.UcGridMenu2.RaiseEventFor(ucGridMenu.GridMenuActions.GridMenuAction_addRow)
      AddHandler Me.UcGridMenu2.GridMenuAction, AddressOf Me.Handler_GridMenu2_GridMenuAction

      ' Starting layout; Handler_AfterFormatOpened replaces it when an orientation has been saved
      ' for the format.
      SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
      sysSampleCodeColumn = dmProxySamples.GetColumnNameMasterFromEDD("sys_sample_code")
      ' The proxy is hooked as a DataTable so changes to its sample-code column and row deletions
      ' reach this form.
      AddHandler CType(dmProxySamples, DataTable).ColumnChanged, AddressOf SysSampleCodeUpdated
      AddHandler CType(dmProxySamples, DataTable).RowDeleting, AddressOf proxySamples_RowDeleting

      ' Showing or hiding a chemistry column repopulates the touch UI field list for this form.
      AddHandler ucFieldChemistry.GetProxy.ColumnVisibleChanged, AddressOf ucFieldChemistry_ColumnVisibleChanged

      Me.ResumeLayout()
    End Sub
    Private Sub ucFieldChemistry_ColumnVisibleChanged(ByVal sender As Object, ByVal e As UltraGridColumn)
      TouchUI.PopulateFormFields(Me)
    End Sub
    ''' <summary>
    ''' Each show branch refreshes sub-tab visibility, saves the tool's Checked state as "True" or
    ''' "False", and, once a format is open, selects the tab just made visible; hiding a tab selects
    ''' nothing. Keys are compared ignoring case.
    ''' </summary>
    Private Sub Handler_GridMenu1_ActionCustomTool(ByVal sender As Object, ByVal tool As ToolBase)
      ' This key belongs to dmToolWL, so this branch saves dmToolWL's state and selects the water
      ' level tab; the next branch does the same for dmToolFR and the field results tab.
      If (String.Compare(VALUE_SHOW_FR, tool.Key, True) = 0) Then
        Me.UpdateTabVisivility()

        CType(Main.GetInstance, Main).SetValueForFormatTab(Me, VALUE_SHOW_FR, dmToolWL.Checked.ToString)

        If dmFormatOpened Then
          If dmToolWL.Checked Then
            Me.UltraTabControl1.Tabs(TAB_INDEX_WL).Selected = True
          End If
        End If


      ElseIf (String.Compare(VALUE_SHOW_WL, tool.Key, True) = 0) Then
        Me.UpdateTabVisivility()

        CType(Main.GetInstance, Main).SetValueForFormatTab(Me, VALUE_SHOW_WL, dmToolFR.Checked.ToString)

        If dmFormatOpened Then
          If Me.dmToolFR.Checked Then
            Me.UltraTabControl1.Tabs(TAB_INDEX_FR).Selected = True
          End If
        End If


      ElseIf (String.Compare(VALUE_SHOW_CONT, tool.Key, True) = 0) Then
        Me.UpdateTabVisivility()

        CType(Main.GetInstance, Main).SetValueForFormatTab(Me, VALUE_SHOW_CONT, dmToolCont.Checked.ToString)

        If dmFormatOpened Then
          If Me.dmToolCont.Checked Then
            Me.UltraTabControl1.Tabs(TAB_INDEX_CONT).Selected = True
          End If
        End If


      ElseIf (String.Compare(VALUE_SHOW_COC, tool.Key, True) = 0) Then
        Me.UpdateTabVisivility()

        CType(Main.GetInstance, Main).SetValueForFormatTab(Me, VALUE_SHOW_COC, dmToolCOC.Checked.ToString)

        If dmFormatOpened Then
          If dmToolCOC.Checked Then
            Me.UltraTabControl1.Tabs(TAB_INDEX_COC).Selected = True
          End If
        End If

      ElseIf (String.Compare(VALUE_TASK_DEPENDENT, tool.Key, True) = 0) Then
        ' Saves first, then writes the same value back through IsTaskDependant, then reapplies the
        ' row filter, which uses the current task code only when one is selected.
        CType(Main.GetInstance, Main).SetValueForFormatTab(Me, VALUE_TASK_DEPENDENT, dmToolIsTaskDependent.Checked.ToString)
        Me.IsTaskDependant = dmToolIsTaskDependent.Checked
        ShowHideRows()

      ElseIf tool.Key.StartsWith(VALUE_SPLITTER_ORIENTATION) Then
        ' The orientation switch does nothing while the second panel is collapsed, that is while
        ' every sub-tab is hidden. Vertical orientation puts the sample grid in card view;
        ' horizontal returns it to rows.
        If Not Me.SplitContainer1.Panel2Collapsed Then
          If (SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal) Then
            SplitContainer1.Orientation = System.Windows.Forms.Orientation.Vertical
            Me.gridSamples.DisplayLayout.Bands(0).CardView = True
            dmProxySamples.CardView(True, True)
          Else
            SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
            Me.gridSamples.DisplayLayout.Bands(0).CardView = False
            dmProxySamples.CardView(False, True)
          End If

          ' Each orientation has its own saved distance, so the distance must be re-applied after
          ' the orientation changes.
          FixSplitterDistance()

          ' Saved as the enum's integer, 0 for Horizontal and 1 for Vertical, and parsed back in
          ' Handler_AfterFormatOpened.
          CType(Main.GetInstance, Main).SetValueForFormatTab(Me, VALUE_SPLITTER_ORIENTATION, CStr(CInt(SplitContainer1.Orientation)))
        End If
      End If

    End Sub
    ''' <summary>
    ''' Applies task filtering to the sample rows. With the tool unchecked, or with no current task
    ''' code, IsTaskDependant is False, and that False is what reaches ShowHideGridRow.
    ''' </summary>
    Private Sub ShowHideRows()
      Dim mainTask As String = Main.GetNormalizedTaskCode
      Dim taskDependent As Boolean = IsTaskDependant

      ' Walks only gridSamples.Rows, the top-level rows, passing an empty string as the last
      ' argument for each.
      Dim list As RowEnumerator = gridSamples.Rows.GetEnumerator
      While list.MoveNext
        DataRowHelper.ShowHideGridRow(list.Current, taskDependent, mainTask, String.Empty)
      End While
    End Sub
    ''' <summary>
    ''' The second argument True is passed only here; the ICustomGridForm Select methods below call
    ''' SelectRows with the mode alone.
    ''' </summary>
    Private Sub Handler_GridMenu1_GridMenuAction(sender As Object, action As BaseFormMenu.MenuActions)
      Select Case action
        Case MenuActions.gridSelectionElectsAll
          dmProxySamples.SelectRows(RowSelectionMode.All, True)
        Case MenuActions.gridSelectionInvert
          dmProxySamples.SelectRows(RowSelectionMode.Invert, True)
        Case MenuActions.gridSelectionNone
          dmProxySamples.SelectRows(RowSelectionMode.None, True)
        Case Else
          Throw New NotSupportedException("Not supported toolbar action")
      End Select
    End Sub
    ''' <summary>
    ''' Adds purge rows for every selected sample, using the task code of the active row for all of
    ''' them, so the active row and the selection can differ. Actions other than add-row are ignored
    ''' here rather than thrown.
    ''' </summary>
    Private Sub Handler_GridMenu2_GridMenuAction(sender As Object, action As ucGridMenu.GridMenuActions)
      Select Case action
        Case ucGridMenu.GridMenuActions.GridMenuAction_addRow
          If gridSamples.ActiveRow Is Nothing Then
            MessageBox.Show("Please select a Sample first.")
          Else
            ' FilterChildren afterwards lets the sub-tabs pick up the new rows.
            dmProxyWLPurge.AddRows(dmProxySamples.GetSelectedRowsEdd(), CStr(dmProxySamples.GetValueFromRowMaster(gridSamples.ActiveRow, "task_code")), "Field Sample", True, Nothing, 1)
            FilterChildren()
          End If

      End Select

    End Sub
    ''' <summary>
    ''' Runs its body once per form instance; handing gridSamples to the chemistry control here, not
    ''' in the constructor, happens when the form first loads.
    ''' </summary>
    Private Sub TabFieldSamples_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      If Not dmLoaded Then

        ' assign the sample grid to the grid Chemistry Field
        ucFieldChemistry.SetGridSamples(gridSamples)

        dmLoaded = True

      End If ' not dmLoaded
    End Sub
    ''' <summary>
    ''' Saves the distance under the key for the current orientation, e.g. a move in vertical layout
    ''' to 420 saves "420" as the width.
    ''' </summary>
    Private Sub Handler_SplitterMoved(ByVal sender As System.Object, ByVal e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved
      If dmLoaded Then
        If SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal Then
          CType(Main.GetInstance, Main).SetValueForFormatTab(Me, VALUE_SPLITTER_HEIGHT, SplitContainer1.SplitterDistance.ToString)

        Else
          CType(Main.GetInstance, Main).SetValueForFormatTab(Me, VALUE_SPLITTER_WIDTH, SplitContainer1.SplitterDistance.ToString)
        End If
      End If
    End Sub
    ''' <summary>
    ''' The purge grid is always shown as cards, whatever the splitter orientation.
    ''' </summary>
    Private Sub gridPurge_InitializeLayout(sender As Object, e As InitializeLayoutEventArgs) Handles gridPurge.InitializeLayout
      Me.gridPurge.DisplayLayout.Bands(0).CardView = True
      dmProxyWLPurge.DefaultWidthForCardView = 250
    End Sub
    Private Sub gridSamples_InitializeLayout(sender As Object, e As InitializeLayoutEventArgs) Handles gridSamples.InitializeLayout
      dmProxySamples.DefaultWidthForCardView = 250
    End Sub
    ''' <summary>
    ''' The container control follows the chain of custody chosen in the custody control.
    ''' </summary>
    Private Sub ucFieldCoc_COCChange(sender As Object, e As SyreRa.EDGE.ucFieldCoc.COCEventArgs) Handles ucFieldCoc.COCChange

      Me.CocContainerControl1.COC_Id = e.COCId

    End Sub

#Region "Form Handlers"
    ''' <summary>
    ''' The format is kept even when the form is hidden, but only a visible form passes the event
    ''' on, restores tool states and hooks the task chooser, so a hidden tab keeps dmFormatOpened
    ''' False. The proxies parse the format before the saved layout is applied.
    ''' </summary>
    Public Sub Handler_AfterFormatOpened(sender As Object, e As EventArgsFormat) Implements ITabFormDataStatus.Handler_AfterFormatOpened
      ' keep a copy of the format object
      dmFormat = e.Format

      If MyBase.Visible Then

        ' pass the handler to the proxy to parse the format's configs
        dmProxySamples.Handler_AfterFormatOpened(sender, e)

        ' pass the handler to the proxy to parse the format's configs
        dmProxyWLPurge.Handler_AfterFormatOpened(sender, e)

        ucFieldChemistry.Handler_AfterFormatOpened(sender, e)

        ' pass the handler to the proxy to parse the format's configs
        ucFieldCoc.Handler_AfterFormatOpened(sender, e)

        ' Extra config ( Rethink)
        dmToolWL.Checked = System.Boolean.Parse(CType(Main.GetInstance, Main).GetValueForFormatTab(Me, VALUE_SHOW_FR, Boolean.TrueString))
        dmToolFR.Checked = System.Boolean.Parse(CType(Main.GetInstance, Main).GetValueForFormatTab(Me, VALUE_SHOW_WL, Boolean.TrueString))
        dmToolCOC.Checked = System.Boolean.Parse(CType(Main.GetInstance, Main).GetValueForFormatTab(Me, VALUE_SHOW_COC, Boolean.TrueString))
        dmToolCont.Checked = System.Boolean.Parse(CType(Main.GetInstance, Main).GetValueForFormatTab(Me, VALUE_SHOW_CONT, Boolean.TrueString))

        dmToolIsTaskDependent.Checked = System.Boolean.Parse(CType(Main.GetInstance, Main).GetValueForFormatTab(Me, VALUE_TASK_DEPENDENT, Boolean.FalseString))
        ' Runs after all four show tools are restored, so sub-tab visibility and the panel
        ' collapse reflect the saved state together.
        Me.UpdateTabVisivility()

        ' Switch position
        Dim storedValue As String = CType(Main.GetInstance, Main).GetValueForFormatTab(Me, VALUE_SPLITTER_ORIENTATION, Nothing)
        If Not storedValue = Nothing Then
          SplitContainer1.Orientation = CType(Integer.Parse(storedValue), System.Windows.Forms.Orientation)
          FixSplitterDistance()
        End If

        ' set the caption for the master table "sys_loc_code" == "Location Name"
        dmProxySamples.SetColumnCaption_Master_RefValue("sys_loc_code", "Location Name")

        ' Removing before adding keeps a single subscription when a format is opened more than
        ' once. The task chooser must be a ucTaskChooserMini for the DirectCast to succeed.
        RemoveHandler DirectCast(Main.GetInstance.GetTaskChooser(), ucTaskChooserMini).AfterTaskSelected, AddressOf Me.taskChooser_AfterTaskSelected
        AddHandler DirectCast(Main.GetInstance.GetTaskChooser(), ucTaskChooserMini).AfterTaskSelected, AddressOf Me.taskChooser_AfterTaskSelected

        dmFormatOpened = True
      End If
    End Sub

    ''' <summary>
    ''' A new task changes which rows the task filter hides when task dependence is on.
    ''' </summary>
    Private Sub taskChooser_AfterTaskSelected(ByVal sender As Object, ByVal e As System.EventArgs)
      ShowHideRows()
    End Sub

    ''' <summary>
    ''' Passes the event on in the same order used by the after-open handler: sample proxy, purge
    ''' proxy, chemistry, custody.
    ''' </summary>
    Public Sub Handler_BeforeEddOpen(sender As Object, e As EventArgsEdd) Implements IFormatHandlers.Handler_BeforeEddOpen
      ' pass the handler to the proxy to parse the edd
      dmProxySamples.Handler_BeforeEddOpened(sender, e)

      ' pass the handler to the proxy to parse the edd
      dmProxyWLPurge.Handler_BeforeEddOpened(sender, e)

      ucFieldChemistry.Handler_BeforeEddOpened(sender, e)

      ' pass the handler to the proxy to parse the edd
      ucFieldCoc.Handler_BeforeEddOpened(sender, e)

    End Sub
    ''' <summary>
    ''' Expects Handler_AfterFormatOpened to have set dmFormat, because the container control is
    ''' initialised from dmFormat.Edd's first comment indicator. Elapsed time is taken from ticks of
    ''' 100 ns, so 25,000,000 ticks divided by 10,000,000 gives 2.50 s in the message.
    ''' </summary>
    Public Sub Handler_AfterEddOpen(sender As Object, e As EventArgsEdd) Implements IFormatHandlers.Handler_AfterEddOpen

      eddLoading = True
      Dim start As Long = DateTime.Now.Ticks

      ' pass the handler to the proxy to parse the edd
      dmProxySamples.Handler_AfterEddOpened(sender, e)

      ' pass the handler to the proxy to parse the edd
      dmProxyWLPurge.Handler_AfterEddOpened(sender, e)

      ucFieldChemistry.Handler_AfterEddOpened(sender, e)

      ' pass the handler to the proxy to parse the edd
      ucFieldCoc.Handler_AfterEddOpened(sender, e)

      ' Row selectors are turned on for the sample grid after the proxies have loaded the new EDD.
      Me.gridSamples.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True

      ' No active cell or row is carried over from the previous EDD, so FilterChildren next works
      ' from the selection alone.
      Me.gridSamples.ActiveCell = Nothing
      Me.gridSamples.ActiveRow = Nothing

      ' keep the state of the tab filtered against the sub-tab that has focus
      FilterChildren()

      ' initialise the coc container control
      Me.CocContainerControl1.Initialise(e.Edd, e.Rvf, dmFormat.Edd.CommentIndicator(0).ToString())

      ' Re-enables the fill panel that Handler_AfterEddClosed disabled.
      Me.Enabled = True
      Dim totalSeconds As Double = (DateTime.Now.Ticks - start) / 10000000.0

      ' The row count reported is the sample master rows plus the chemistry control's rows.
      Main.GetInstance.GetIntelligentBar().AddLine(String.Format("Tab {0} processed {1} rows in {2} s", Me.Name, (dmProxySamples.GetTableMaster().Rows.Count + Me.ucFieldChemistry.GetRowCount()), totalSeconds.ToString("N2")))

      eddLoading = False

      TouchUI.PopulateFormFields(Me)

    End Sub
    Public Sub Handler_BeforeEddSave(sender As Object, e As EventArgsEdd) Implements IFormatHandlers.Handler_BeforeEddSave
    End Sub
    ''' <summary>
    ''' Only the fill panel is disabled, through the Enabled property, until the next EDD is opened.
    ''' </summary>
    Public Sub Handler_AfterEddClosed(sender As Object, e As EventArgsEdd) Implements IFormatHandlers.Handler_AfterEddClosed
      Me.Enabled = False

    End Sub
    ''' <summary>
    ''' Both proxies filter first; FilterChildren then narrows the chemistry and custody controls to
    ''' the samples left visible, which is how they follow the task filter.
    ''' </summary>
    Public Sub Handler_AfterTaskFilterChanged(sender As Object, e As EventArgsTaskFilter) Implements IFormatHandlers.Handler_AfterTaskFilterChanged
      ' pass the handler to the proxy to actually filter the data on the grid
      dmProxySamples.Handler_AfterTaskFilterChanged(sender, e)

      ' pass the handler to the proxy to actually filter the data on the grid
      dmProxyWLPurge.Handler_AfterTaskFilterChanged(sender, e)

      ' keep the state of the tab filtered against the sub-tab that has focus
      FilterChildren()

    End Sub
    ''' <summary>
    ''' Same sequence as the task filter: proxies first, then the sub-tabs follow the visible
    ''' samples.
    ''' </summary>
    Public Sub Handler_AfterLocationFilterChanged(sender As Object, e As EventArgsLocationFilter) Implements IFormatHandlers.Handler_AfterLocationFilterChanged
      ' pass the handler to the proxy to actually filter the data on the grid
      dmProxySamples.Handler_AfterLocationFilterChanged(sender, e)

      ' pass the handler to the proxy to actually filter the data on the grid
      dmProxyWLPurge.Handler_AfterLocationFilterChanged(sender, e)

      ' keep the state of the tab filtered against the sub-tab that has focus
      FilterChildren()

    End Sub
    Public Sub Handler_AfterLocationSelected(sender As Object, locationChooser As IApplicationComponentLocationChooser) Implements IFormatHandlers.Handler_AfterLocationSelected
    End Sub
#End Region

    ''' <summary>
    ''' Reads and writes BaseFormMenu_Fill_Panel.Enabled rather than the form's own Enabled.
    ''' </summary>
    Public Property Enabled As Boolean Implements ITabForm.Enabled
      Get
        Return MyBase.BaseFormMenu_Fill_Panel.Enabled
      End Get
      Set(ByVal value As Boolean)
        MyBase.BaseFormMenu_Fill_Panel.Enabled = value
      End Set
    End Property

    ' indoor sampling or not
    Public Property IsTaskDependant As Boolean
      Get
        ' True only when the tool is checked and a non-empty normalized task code is current; with
        ' the tool checked and no task chosen it returns False.
        Return Me.dmToolIsTaskDependent.Checked AndAlso Not String.IsNullOrEmpty(Main.GetNormalizedTaskCode())
      End Get
      Set(ByVal value As Boolean)
        ' Sets only the tool; the getter can still return False afterwards when no task code is
        ' current.
        Me.dmToolIsTaskDependent.Checked = value
      End Set
    End Property

    ' Form and control references
    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements ITabForm.Form
      Get
        Return Me
      End Get
    End Property
    ''' <summary>
    ''' Returns the type name, which appears in the intelligent bar message and is passed to
    ''' GetLiteForms; UpdateMenu uses MyBase.Name instead.
    ''' </summary>
    Public ReadOnly Property Name() As String Implements ITabForm.Name
      Get
        Return Me.GetType().Name
      End Get
    End Property
    Public Function GetToolTip() As ToolTip Implements ITabForm.GetToolTip
      Return Me.toolTip
    End Function

    ''' <summary>
    ''' Runs for every tab selection, not only this one; each receiver gets a flag telling whether
    ''' this tab is the selected one. The custody list is refreshed only when the custody manager
    ''' reports it was closed, and that flag is cleared afterwards.
    ''' </summary>
    Public Sub Handler_AfterTabSelected(sender As Object, selectedTab As ITabForm) Implements ITabForm.Handler_AfterTabSelected
      ' mark the format as modified
      ' this has to happen on tab selected because the FrmSamples has an ultraGrid

      ' tell the proxy
      dmProxySamples.Handler_AfterTabSelected(sender, selectedTab, selectedTab Is Me)

      ' tell the proxy
      Me.ucFieldChemistry.Handler_AfterTabSelected(sender, selectedTab, selectedTab Is Me)

      ' Maybe find a better way to update the menu
      Me.UpdateMenu()

      ' refresh if needed, and if set to a table
      If (Me.ucFieldCoc.COCManagerClosed) Then
        ' refresh the COC List
        Me.CocContainerControl1.RefreshData()
        ' reset the flag
        Me.ucFieldCoc.COCManagerClosed = False
      End If

      ' store the name of the form in the touchUI
      TouchUI.CurrentFormKey = Me.GetFormKey

    End Sub

    ''' <summary>
    ''' Prints the sample proxy only, not the sub-tabs.
    ''' </summary>
    Public Sub Print() Implements ICustomViewForm.Print, ITabForm.Print
      Me.dmProxySamples.Print()
    End Sub
    ''' <summary>
    ''' An empty list is passed to CheckCompatibleFormat by IsCompatibleFormat.
    ''' </summary>
    Public Function GetUsedTableNames() As System.Collections.Generic.List(Of String) Implements ITabFormTables.GetUsedTableNames
      Return New List(Of String)
    End Function
    Public Function IsCompatibleFormat(ByVal aFormat As SyreRa.EDGE.Format) As Boolean Implements ITabFormTables.IsCompatibleFormat
      Return CheckCompatibleFormat(aFormat, Me.GetUsedTableNames)
    End Function

    ''' <summary>
    ''' Rebuilds the proxy, configuration, file and sensor menus; the sensor step assumes the first
    ''' ribbon tab has a group keyed "Sensors".
    ''' </summary>
    Public Overrides Sub UpdateMenu()

      UpdateProxyMenu(Me)

      ' fiddle with the config tools so they stay where they belong
      UpdateFormOptionsTool(Me.ToolBarManager.Tools("Configuration_Options"))

      ' update the file tool menus and things
      UpdateFileTool(Me.ToolBarManager, dmFormat, dmProxySamples)

      ' set the text for the sensor connection tool to reflect the ports
      SetSensorRibbon(Main.GetInstance.Format.Config.GetTabCaption(MyBase.Name), Me.ToolBarManager.Ribbon.Tabs(0).Groups("Sensors"), Me.ToolBarManager)

    End Sub

    ''' <summary>
    ''' Refilters the sub-tabs only when the sample-code column changes outside EDD loading; the
    ''' name match is case-sensitive.
    ''' </summary>
    Private Sub SysSampleCodeUpdated(sender As Object, e As DataColumnChangeEventArgs)
      If Not eddLoading AndAlso e.Column.ColumnName.Equals(sysSampleCodeColumn) Then
        FilterChildren()
      End If
    End Sub

#Region "GridSampless"

    ''' <summary>
    ''' Refilters the sub-tabs, then, only for the sample-code or location columns, captures the
    ''' purge rows matching the row's current values. The capture is cleared first, so a value left
    ''' from an earlier activation is never reused.
    ''' </summary>
    Private Sub gridSamples_BeforeCellActivate(sender As Object, e As CancelableCellEventArgs) Handles gridSamples.BeforeCellActivate
      FilterChildren()

      Dim columnNameMaster As String = dmProxySamples.GetColumnNameMasterFromProxy(e.Cell.Column.Key)
      listRowsToUpdate = Nothing
      Dim rowMaster As DataRow = dmProxySamples.GetEddMasterRow(DirectCast(e.Cell.Row.ListObject, DataRowView).Row)


      If rowMaster IsNot Nothing Then
        If String.Compare(columnNameMaster, "sys_sample_code", True) = 0 OrElse String.Compare(columnNameMaster, "sys_loc_code", True) = 0 Then

          Dim sysLocCode As String = String.Empty
          Dim sysSampleCode As String = String.Empty
          If Not rowMaster.IsNull("sys_loc_code") Then
            sysLocCode = CType(rowMaster("sys_loc_code"), String)
          End If

          If Not rowMaster.IsNull("sys_sample_code") Then
            sysSampleCode = CType(rowMaster("sys_sample_code"), String)
          End If

          ' Each value is turned into the comparison part that follows the column name in the
          ' Select filter below.
          sysLocCode = DataRowHelper.GetEqualsString(sysLocCode)
          sysSampleCode = DataRowHelper.GetEqualsString(sysSampleCode)

          ' find the water level / purge rows with the same location and sample
          listRowsToUpdate = dmProxyWLPurge.GetTableMaster.Select(String.Format("sys_loc_code {0} AND sys_sample_code {1}", sysLocCode, sysSampleCode))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Writes the cell's new text into the same-named column of every captured purge row. Example:
    ''' sample S1 at location L1 renamed S2 changes each purge row with L1 and S1 to S2. The capture
    ''' is then cleared.
    ''' </summary>
    Private Sub gridSamples_AfterCellUpdate(sender As Object, e As CellEventArgs) Handles gridSamples.AfterCellUpdate
      If listRowsToUpdate IsNot Nothing AndAlso listRowsToUpdate.Count() <> 0 Then
        Dim columnNameMaster As String = dmProxySamples.GetColumnNameMasterFromProxy(e.Cell.Column.Key)
        If String.Compare(columnNameMaster, "sys_sample_code", True) = 0 OrElse String.Compare(columnNameMaster, "sys_loc_code", True) = 0 Then
          ' set the new value on each of the listed rows
          For Each aRow As DataRow In listRowsToUpdate
            aRow(columnNameMaster) = e.Cell.Text
          Next
          listRowsToUpdate = Nothing
          FilterChildren()

        End If
      End If
    End Sub

    Private Sub gridSamples_AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs)
      FilterChildren()
    End Sub
    ''' <summary>
    ''' Removes every ContractMagSPM_Bottles row that refers to the deleted sample, doubling single
    ''' quotes so a code like A'B becomes 'A''B' in the filter. Needs dmFormat set. FilterChildren
    ''' runs even when the row has no sample code.
    ''' </summary>
    Private Sub proxySamples_RowDeleting(sender As Object, e As DataRowChangeEventArgs)

      Dim sysSampleCode As String = ""
      Dim sysSampleCodeColumnName As String = dmProxySamples.GetColumnNameMasterFromEDD("sys_sample_code")
      If e.Row(sysSampleCodeColumnName) IsNot Nothing AndAlso Not IsDBNull(e.Row(sysSampleCodeColumnName)) Then
        sysSampleCode = CType(e.Row(sysSampleCodeColumnName), String)

        ' remove reference from the Mag Spm bottle associations
        Dim tblMagSpm As DataTable = dmFormat.Edd.Tables("ContractMagSPM_Bottles")
        Dim magSPMTable As String = FormatInfoEQEDD.TABLE_ContractMagSPM
        If tblMagSpm IsNot Nothing Then
          ' do we have a row?
          Dim rows As DataRow() = tblMagSpm.Select(String.Format("{0} = '{1}'", "sys_sample_code", sysSampleCode.Replace("'", "''")))

          ' remove the rows from the bottles table
          If rows.Count > 0 Then
            For Each row As DataRow In rows
              tblMagSpm.Rows.Remove(row)
            Next

            ' AcceptChanges commits the whole bottles table, including any other pending edits in
            ' it.
            tblMagSpm.AcceptChanges()
          End If

        End If
      End If

      FilterChildren()
    End Sub
#End Region

#Region "ucFieldChemistry processEddRowsEvent"
    ''' <summary>
    ''' The sensor data members all forward to the field chemistry control unchanged.
    ''' </summary>
    Public Function IsValidToReceiveSensorData(ByRef notReadyReasonMessage As String) As Boolean Implements IReceiverSensorData.IsValidToReceiveSensorData
      Return ucFieldChemistry.IsValidToReceiveSensorData(notReadyReasonMessage)
    End Function
    Public Sub DisplayData(ByRef ultraGrid As UltraGrid, displayFlag As Boolean) Implements IReceiverSensorData.DisplayData
      ucFieldChemistry.DisplayData(ultraGrid, displayFlag)
    End Sub
    Public Sub MergeData(ByRef rowEdd As DataRow, ByVal eddColumnName As String, ByVal value As Object) Implements IReceiverSensorData.MergeData
      ucFieldChemistry.MergeData(rowEdd, eddColumnName, value)
    End Sub

#Region "Sensor Data Management"
    Public Sub ReceiveSensorData(ByRef sd As SensorData) Implements IReceiverSensorData.ReceiveSensorData
      ucFieldChemistry.ReceiveSensorData(sd)

    End Sub
    Public Sub ReceiveSensorDataEntry(ByRef sde As List(Of SensorDataEntry)) Implements IReceiverSensorData.ReceiveSensorDataEntry
      ucFieldChemistry.ReceiveSensorDataEntry(sde)
    End Sub

#End Region 'Sensor Data Management

#End Region 'ucFieldChemistry processEddRowsEvent

#Region "Helper functions"
    ''' <summary>
    ''' Builds two deduplicated lists from the selected sample rows: sample codes for the chemistry
    ''' control and EDGE_RowID values for the custody and container controls. Rows with no master
    ''' EDD row add a code but no row ID.
    ''' </summary>
    Private Sub FilterChildren()
      ' determine what samples are selected in the grid

      Dim selectedSamples As New List(Of String)
      Dim selectedSamplesRowId As New List(Of String)
      Dim selectedRows As List(Of UltraGridRow) = UltraGridHelper.GetSelectedRowsUltra(gridSamples)
      For Each row As UltraGridRow In selectedRows
        Dim sysSampleCode As String = CStr(dmProxySamples.GetValueFromRowMaster(row, FormatInfoEQEDD.FIELD_FieldSampleCode))

        If Not selectedSamples.Contains(sysSampleCode) Then
          selectedSamples.Add(sysSampleCode)
        End If
        Dim rowMaster As DataRow = dmProxySamples.GetEddMasterRow(DirectCast(row.ListObject, DataRowView).Row)
        If rowMaster IsNot Nothing Then
          If Not selectedSamplesRowId.Contains(CStr(rowMaster("EDGE_RowID"))) Then
            selectedSamplesRowId.Add(CStr(rowMaster("EDGE_RowID")))
          End If
        End If
      Next

      ' zero selected rows, then add all the samples
      If selectedRows.Count = 0 Then
        ' With nothing selected, every row not hidden by itself or through its parents is used;
        ' e.g. three rows with one filtered out give two codes.
        For Each row As UltraGridRow In gridSamples.Rows
          If Not (row.Hidden Or row.HiddenResolved) Then
            Dim sysSampleCode As String = CStr(dmProxySamples.GetValueFromRowMaster(row, FormatInfoEQEDD.FIELD_FieldSampleCode))
            If Not selectedSamples.Contains(sysSampleCode) Then
              selectedSamples.Add(sysSampleCode)
            End If
            Dim rowMaster As DataRow = dmProxySamples.GetEddMasterRow(DirectCast(row.ListObject, DataRowView).Row)
            If rowMaster IsNot Nothing Then
              If Not selectedSamplesRowId.Contains(CStr(rowMaster("EDGE_RowID"))) Then
                selectedSamplesRowId.Add(CStr(rowMaster("EDGE_RowID")))
              End If
            End If
          End If

        Next
      End If

      ucFieldChemistry.FilterSamples(selectedSamples)
      ucFieldCoc.FilterSamples(selectedSamplesRowId)
      Me.CocContainerControl1.FilterSamples(selectedSamplesRowId)

    End Sub
    ''' <summary>
    ''' Reads the saved distance for the current orientation. A zero, missing or unparsable value
    ''' falls back to half the container; a parse failure is logged. Example: height 601 with
    ''' nothing saved gives 300.5, and CInt rounds half to even, so 300.
    ''' </summary>
    Private Sub FixSplitterDistance()
      If SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal Then
        Dim storedValue As String = CType(Main.GetInstance, Main).GetValueForFormatTab(Me, VALUE_SPLITTER_HEIGHT, Nothing)
        Try
          Dim height As Integer = Integer.Parse(storedValue)
          If height = 0 Then
            SplitContainer1.SplitterDistance = CInt(SplitContainer1.Height / 2)
          Else
            SplitContainer1.SplitterDistance = height
          End If
        Catch ex As Exception
          _Log.Error(ex.Message, ex)
          SplitContainer1.SplitterDistance = CInt(SplitContainer1.Height / 2)
        End Try

      ElseIf SplitContainer1.Orientation = System.Windows.Forms.Orientation.Vertical Then
        Dim storedValue As String = CType(Main.GetInstance, Main).GetValueForFormatTab(Me, VALUE_SPLITTER_WIDTH, Nothing)
        Try
          Dim width As Integer = Integer.Parse(storedValue)
          If width = 0 Then
            SplitContainer1.SplitterDistance = CInt(SplitContainer1.Width / 2)
          Else
            SplitContainer1.SplitterDistance = width
          End If
        Catch ex As Exception
          _Log.Error(ex.Message, ex)
          SplitContainer1.SplitterDistance = CInt(SplitContainer1.Width / 2)
        End Try
      End If
    End Sub
    ''' <summary>
    ''' The second panel collapses only when all four sub-tab tools are unchecked. After a format is
    ''' open, the location chooser refreshes its data status.
    ''' </summary>
    Private Sub UpdateTabVisivility()

      Me.UltraTabControl1.Tabs(TAB_INDEX_WL).Visible = Me.dmToolWL.Checked
      Me.UltraTabControl1.Tabs(TAB_INDEX_FR).Visible = Me.dmToolFR.Checked
      Me.UltraTabControl1.Tabs(TAB_INDEX_COC).Visible = Me.dmToolCOC.Checked
      Me.UltraTabControl1.Tabs(TAB_INDEX_CONT).Visible = Me.dmToolCont.Checked
      Me.SplitContainer1.Panel2Collapsed = Not (Me.dmToolWL.Checked OrElse Me.dmToolFR.Checked OrElse Me.dmToolCOC.Checked OrElse Me.dmToolCont.Checked)
      If dmFormatOpened Then
        Main.GetInstance.GetLocationChooser().UpdateDataStatus(Nothing)
      End If

    End Sub

#End Region

#Region "Implementation of ITabExporterLite"

    ''' <summary>
    ''' Returns before storing the manager when the form is hidden or the proxies or format are
    ''' missing. Export needs the task code column, the location column and a primary key on the
    ''' master table; without all three the toolbar is hidden even when enableFlag is True.
    ''' </summary>
    Public Sub EnableExportToLite(liteManager As SyreRa.EDGE.LiteManager, enableFlag As Boolean) Implements SyreRa.EDGE.Forms.ITabExporterLite.EnableExportToLite
      ' possible to introduce some kind of policies for this part

      ' for check all the requirements, don't activate if it is already
      If Not MyBase.Visible Then
        Return
      End If

      If (dmProxySamples Is Nothing OrElse ucFieldChemistry.GetProxy Is Nothing OrElse dmProxySamples.GetFormat() Is Nothing) Then
        Return
      End If

      dmLiteManager = liteManager

      ' avoid wrong usage
      If enableFlag AndAlso dmLiteManager Is Nothing Then

        MyBase.SetToolbarVisibility(False)

        Throw New NotSupportedException("Unable to enable EDGE Lite functionality, EDGE Lite manager is not assigned.")
      End If


      ' In order to activate the EDGE Lite export, a set of basic requirements need to be fulfilled
      ' 1 - the master table has to contains the task code and location code col names
      ' 2 - the master table has to contains all the primary key fields

      Dim eddTaskCodeKey As String = dmFormat.FormatInfo.GetTaskCodeKey
      ' Both keys come from dmFormat, the format stored by Handler_AfterFormatOpened.
      Dim eddLocationCodeKey As String = dmFormat.FormatInfo.GetLocationColKey

      Dim masterTable As EddTable = dmProxySamples.GetTableMaster

      Dim hasTC As Boolean = masterTable.Columns.Contains(eddTaskCodeKey)
      Dim hasLC As Boolean = masterTable.Columns.Contains(eddLocationCodeKey)
      Dim hasPk As Boolean = masterTable.PrimaryKey.Length > 0
      Dim enableExport As Boolean = hasTC AndAlso hasLC AndAlso hasPk

      ' Equivalent to enableExport AndAlso enableFlag: True and True shows the toolbar, any False
      ' hides it.
      MyBase.SetToolbarVisibility(If(enableExport, enableFlag, enableExport))

      If enableExport AndAlso enableFlag Then

        MyBase.SetToolbarMessageInfo("Export Enabled")

      Else

        MyBase.SetToolbarMessageInfo(String.Empty)
      End If

    End Sub

    ''' <summary>
    ''' Collects the sample groups from the sample proxy, then adds field results and purge sections
    ''' only for sub-tabs whose tools are checked. With field results shown but no visible result
    ''' columns, the whole export is abandoned with a message.
    ''' </summary>
    Public Sub Handler_LiteToolbar_AddItemsToExport(sender As Object) Implements SyreRa.EDGE.Forms.ITabExporterLite.Handler_LiteToolbar_AddItemsToExport
      ' first let's gather all the useful info
      Dim errorString As String = String.Empty

      If dmLiteManager Is Nothing Then

        Throw New NotSupportedException("EDGE Lite Export is not possible, EDGE Lite Manager is not set.")
      End If

      ' grab the form group object
      Dim listOfGroups As List(Of LiteForm) = dmProxySamples.GetLiteForms(Me.Name, errorString)

      If listOfGroups Is Nothing OrElse listOfGroups.Count = 0 Then

        MessageBox.Show(errorString, "Unable to export data.", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Return
      End If

      ' Extra configuration here

      If dmToolFR.Checked Then

        If Not ucFieldChemistry.GetProxy().IsVisibleResultColumns() Then

          MessageBox.Show("Unable to export data." & Environment.NewLine & Environment.NewLine & "There are no visible field results.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

          Return
        End If

        ' plz rethink
        Dim currentDetailProxy As DataTableProxyMulti = ucFieldChemistry.GetProxy
        For Each group As LiteForm In listOfGroups
          currentDetailProxy.AddToLiteForm_Detail(group, "Field Results", False)
        Next

      End If

      ' dmToolWL is the tool that shows the water level tab, so a hidden water level tab is left
      ' out of the export.
      If dmToolWL.Checked Then

        For Each group As LiteForm In listOfGroups
          dmProxyWLPurge.AddToLiteForm_Master(group, "Water Level / Purge")
        Next
      End If

      ' call the lite manager add to export
      dmLiteManager.AddToExport(listOfGroups)

    End Sub

    ''' <summary>
    ''' Counting is done by the sample proxy alone; purge and chemistry rows are not counted.
    ''' </summary>
    Public Function TabRowsCount(ByVal locationRow As DataRow) As Integer Implements SyreRa.EDGE.Forms.ITabExporterLite.TabRowsCount
      ' count not deleted rows only
      Return dmProxySamples.TabRowsCount(locationRow)
    End Function

    Public Function HasSPMRows(locationRow As DataRow) As Boolean Implements ITabExporterLite.HasSPMRows
      Return CBool(dmProxySamples.HasSPMRows(locationRow))
    End Function

    ''' <summary>
    ''' The error callback is reassigned on each call. The purge proxy is checked only when the
    ''' samples show no error, and SPM rows count as an error only when neither does and the
    ''' ErrorIfSPM option is on.
    ''' </summary>
    Public Function TabInError(ByVal locationRow As DataRow) As Boolean Implements SyreRa.EDGE.Forms.ITabExporterLite.TabInError
      ' for one(or more) inError rows, return true

      Dim tabHasError As Boolean = False

      ' re-assign the tableInError functions
      dmProxySamples.TabHasError = AddressOf EDGE_Configuration.Forms.IgnoreErrorsDialog.RowHasError
      dmProxyWLPurge.TabHasError = AddressOf EDGE_Configuration.Forms.IgnoreErrorsDialog.RowHasError

      tabHasError = tabHasError OrElse dmProxySamples.TabInError(locationRow)

      tabHasError = tabHasError OrElse dmProxyWLPurge.TabInError(locationRow)

      If (Not tabHasError) AndAlso OptionsEdge.GetInstance.ErrorIfSPM Then
        tabHasError = HasSPMRows(locationRow)
      End If

      Return tabHasError

    End Function

#End Region
#Region "Implementation of ICustomFileForm"

    ''' <summary>
    ''' Both file members return True whatever the shared load or save routine does.
    ''' </summary>
    Private Function LoadEDD() As Boolean Implements ICustomFileForm.LoadEDD
      BaseFormMenu.loadEdd()
      Return True
    End Function
    Private Function SaveEDD() As Boolean Implements ICustomFileForm.SaveEDD
      BaseFormMenu.saveEdd()
      Return True
    End Function



#End Region 'Implementation of ICustomFileForm


#Region "Implementation of ICustomGridForm"

    ''' <summary>
    ''' All grid commands act on the sample grid through its proxy; the purge grid has its own menu.
    ''' </summary>
    Public Sub ColumnChooser() Implements ICustomGridForm.ColumnChooser
      dmProxySamples.ColumnChooser()
    End Sub
    Public Sub ExcelCopy() Implements ICustomGridForm.ExcelCopy
      dmProxySamples.ExcelCopy()
    End Sub
    Public Sub ExcelPaste() Implements ICustomGridForm.ExcelPaste
      dmProxySamples.ExcelPaste()
    End Sub
    Public Sub ExcelUndo() Implements ICustomGridForm.ExcelUndo
      dmProxySamples.ExcelUndo()
    End Sub
    Public Sub Filter() Implements ICustomGridForm.Filter
      dmProxySamples.FilteringOnOff()
    End Sub
    ''' <summary>
    ''' Both copy the selected sample rows; the pasted copies differ only in the flag, True for the
    ''' location variant.
    ''' </summary>
    Public Sub RowCopyPaste() Implements ICustomGridForm.RowCopyPaste
      dmProxySamples.CopyRows()
      dmProxySamples.PasteRows(False)
    End Sub
    Public Sub RowCopyPasteLocation() Implements ICustomGridForm.RowCopyPasteLocation
      dmProxySamples.CopyRows()
      dmProxySamples.PasteRows(True)
    End Sub
    Public Sub SelectAll() Implements ICustomGridForm.SelectAll
      dmProxySamples.SelectRows(RowSelectionMode.All)
    End Sub
    Public Sub SelectInvert() Implements ICustomGridForm.SelectInvert
      dmProxySamples.SelectRows(RowSelectionMode.Invert)
    End Sub
    Public Sub SelectNone() Implements ICustomGridForm.SelectNone
      dmProxySamples.SelectRows(RowSelectionMode.None)
    End Sub
    Public Sub RefreshAll() Implements ICustomGridForm.RefreshAll
      dmProxySamples.RefreshTable(True)
    End Sub
    Public Sub RefreshSelected() Implements ICustomGridForm.RefreshSelected
      dmProxySamples.RefreshRows()
    End Sub
    Public Sub AutoFill() Implements ICustomGridForm.AutoFill
      dmProxySamples.AutoFill()
    End Sub
    Public Sub ToggleView(DisplayMode As DataDisplayMode) Implements ICustomGridForm.ToggleView
      dmProxySamples.DisplayDataAs(DisplayMode)
    End Sub
    Public Function Config() As Boolean
      Throw New NotImplementedException()
    End Function

#End Region 'Implementation of ICustomGridForm

#Region "Implementation of ICustomViewForm"
    Private Sub MaxRestore() Implements ICustomViewForm.MaxRestore
      BaseFormMenu.MaxRestore()
    End Sub
#End Region 'Implementation of ICustomViewForm


#Region "Implementation of ICustomAttachmentsForm"

    Public Sub AttachFile() Implements ICustomAttachmentsForm.AttachFile

      dmProxySamples.AttachFile()
    End Sub
    Public Function currentTask() As String Implements ICustomAttachmentsForm.currentTask
      Return Main.GetInstance.GetTaskChooser().GetTaskCode()
    End Function
    ''' <summary>
    ''' Uses the first selected location only, or an empty code when none is selected.
    ''' </summary>
    Public Function currentLocation() As String Implements ICustomAttachmentsForm.currentLocation
      'get current location
      Dim locs As List(Of DataRow) = Main.GetInstance.GetLocationChooser.GetSelectedLocations

      Dim locationCode As String
      If locs.Count > 0 Then
        locationCode = CStr(locs(0)("sys_loc_code"))
      Else
        locationCode = ""
      End If
      Return locationCode
    End Function
    ''' <summary>
    ''' Eight digits, year, month and day, used in attachment file names.
    ''' </summary>
    Public Function currentDate() As String Implements ICustomAttachmentsForm.currentDate
      Return Now.ToString("yyyyMMdd")
    End Function
    ''' <summary>
    ''' Only when the proxy supplies attachment data is the recording started; the file name is
    ''' location, task and date joined by underscores, e.g. MW-1, T1 and the date, cleaned by
    ''' PhotoManager and given .mp3.
    ''' </summary>
    Public Sub AttachVoice() Implements ICustomAttachmentsForm.AttachVoice

      'bring up voice screen
      Dim parentRow As DataRow = Nothing
      Dim extraData As DataRow = Nothing

      If dmProxySamples.GetAttachmentData(parentRow, extraData, False) Then
        BaseFormMenu.AttachVoice(Me.FileTool, dmFormat, parentRow, extraData, PhotoManager.CleanFileName(currentLocation() & "_" & currentTask() & "_" & currentDate()) & ".mp3")
      End If
    End Sub
    Public Sub Sign()
      Throw New NotImplementedException()
    End Sub
    Public Sub AttachSketch() Implements ICustomAttachmentsForm.AttachSketch

      'get current location
      Dim parentRow As DataRow = Nothing
      Dim extraData As DataRow = Nothing

      If dmProxySamples.GetAttachmentData(parentRow, extraData, False) Then
        ' Sketches use an empty name and a fixed 640 by 480 canvas.
        BaseFormMenu.AttachSketch(Me.FileTool, dmFormat, parentRow, "", 640, 480)
      End If

    End Sub

#End Region 'Implementation of ICustomAttachmentsForm

#Region "Implementation of ICustomNavigateForm"
    Public Function SelectRecord() As Boolean
      Throw New NotImplementedException()
    End Function
    Public Function FirstRecord() As Boolean
      Throw New NotImplementedException()
    End Function
    Public Function NextRecord() As Boolean
      Throw New NotImplementedException()
    End Function
    Public Function PrevRecord() As Boolean
      Throw New NotImplementedException()
    End Function
    Public Function LastRecord() As Boolean
      Throw New NotImplementedException()
    End Function
    ''' <summary>
    ''' Any exception from the shared location routine is logged and reported as False.
    ''' </summary>
    Private Function SelectLocation() As Boolean Implements ICustomNavigateForm.SelectLocation

      Try
        BaseFormMenu.SelectLocation(Me)
        Return True
      Catch ex As Exception
        _Log.Error(ex.Message, ex)
        Return False
      End Try
    End Function

#End Region 'Implementation of ICustomNavigateForm

#Region "Implementation of ICustomEditForm"
    ''' <summary>
    ''' Same AddRows call shape as the purge add in Handler_GridMenu2_GridMenuAction, but keyed from
    ''' the location chooser's selection and the current task code.
    ''' </summary>
    Public Function AddRecord() As Boolean Implements ICustomEditForm.AddRecord
      Try
        Dim main_ As Main = CType(Main.GetInstance, Main)
        ' True only when at least one row was added. Any exception, including one from the
        ' choosers, is logged and returns False.
        Return dmProxySamples.AddRows(main_.GetLocationChooser.GetSelectedLocations, main_.GetTaskChooser.GetTaskCode, "location", True, Nothing, 1).Count > 0
      Catch ex As Exception
        _Log.Error(ex.Message, ex)
        Return False
      End Try

    End Function
    ''' <summary>
    ''' If RemoveRows deletes rows from the proxy table, proxySamples_RowDeleting runs for each,
    ''' clearing bottle references and refiltering the sub-tabs.
    ''' </summary>
    Public Function DelRecord() As Boolean Implements ICustomEditForm.DelRecord
      Try
        dmProxySamples.RemoveRows()
        Return True
      Catch ex As Exception
        _Log.Error(ex.Message, ex)
        Return False
      End Try
    End Function
    Public Sub DeleteSignatures()
      Throw New NotImplementedException()
    End Sub
    Public Sub AttachPhoto() Implements ICustomEditForm.AttachPhoto
      Dim parentRow As DataRow = Nothing
      Dim extraData As DataRow = Nothing

      If dmProxySamples.GetAttachmentData(parentRow, extraData, False) Then
        ' Unlike voice and sketch, the photo call also passes the form's active control.
        BaseFormMenu.AttachPhoto(Me.FileTool, dmFormat, parentRow, Me.ActiveControl, "")
      End If
    End Sub
    Public Sub PrintConfig() Implements ICustomEditForm.PrintConfig
      ' Maybe minimize the coupling here isn't the best
      ' an interface like ICustomForm e.g. base forms interfaces can add Config(BaseForm)
      ' whose implementation can give us an handly access to the form defined properties
      BaseFormMenu.PrintConfig(Me)
    End Sub
    Public Sub ChangeHeaderOrientation()
      Throw New NotImplementedException()
    End Sub


#End Region 'Implementation of ICustomEditForm

#Region "Implementation of IIgnoredColumnChangedEdd"
    ''' <summary>
    ''' Which column stands in for the ignored one is decided by the sample proxy.
    ''' </summary>
    Public Function IgnoredColumnChangedEdd(ignoreColumn As DataColumn) As DataColumn Implements IIgnoredColumnChangedEdd.IgnoredColumnChangedEdd
      Return dmProxySamples.IgnoredColumnChangedEdd(ignoreColumn)
    End Function
#End Region

  End Class
End Namespace
