' Builds the Field Samples tab: a samples grid in the first split panel and, in the second, tabs
' for water-level/purge records, field chemistry results and chain-of-custody data, each filtered
' to the samples chosen in the grid. Two DataTableProxyMulti objects bind the sample and purge
' grids to their SPM tables, and the format and EDD lifecycle calls this tab receives are passed
' on to those proxies and to the field chemistry and COC controls. FilterChildren is the hub: grid
' selection, sample-code edits, task and location filter changes and EDD opening all lead to it,
' and it hands one list of sample codes to every child control. Tab visibility, splitter
' orientation and splitter distance are saved per format through Main.SetValueForFormatTab and
' read back in Handler_AfterFormatOpened, and the tool handlers only switch tabs once that has
' run. An edit to a sample's ID or location is copied to the matching purge rows by a
' capture-then-apply pair of grid cell events.
Imports Syrera.EDGE.Data
Imports Syrera.EDGE.Forms
Imports Infragistics.Win.UltraWinToolbars
Imports Syrera.EDGE.FormatInfoEQEDD
Imports Infragistics.Win.UltraWinGrid
Imports Syrera.EDGE.Helpers
Imports Syrera.EDGE
Imports Syrera.EDGE.Enums

Public Class TabFieldSamples
    Implements ITabForm, ITabFormDataStatus, IReceiverSensorData

#Region " Fields "
    ' ---------------------------------------------------------------------
    ' --- Constants  ------------------------------------------------------
    ' ---------------------------------------------------------------------
    Public Shared ReadOnly TAB_NAME As String = "Field Samples"
    ''' <summary>
    ''' Positions of the water-level, field-result and COC tabs in UltraTabControl1.Tabs;
    ''' UpdateTabVisivility and EvaluateErrorCounter index the tabs through these three values.
    ''' </summary>
    Private Shared TAB_INDEX_WL As Integer = 0
    Private Shared TAB_INDEX_FR As Integer = 1
    Private Shared TAB_INDEX_COC As Integer = 2

    ''' <summary>
    ''' Keys used both as toolbar tool keys and as names of the per-format settings stored through
    ''' Main; a key shared by a tool and a setting must stay identical in the constructor,
    ''' Handler_GridMenu1_ActionCustomTool and Handler_AfterFormatOpened.
    ''' </summary>
    Private Shared ReadOnly VALUE_SPLITTER_ORIENTATION As String = "splitterOrientation"
    Private Shared ReadOnly VALUE_SPLITTER_WIDTH As String = "splitterWidth"
    Private Shared ReadOnly VALUE_SPLITTER_HEIGHT As String = "splitterHeight"
    Private Shared ReadOnly VALUE_SHOW_WL As String = "showWL"
    Private Shared ReadOnly VALUE_SHOW_FR As String = "showFR"
    Private Shared ReadOnly VALUE_SHOW_COC As String = "showCOC"

    ' ---------------------------------------------------------------------
    ' --- Data controller -------------------------------------------------
    ' ---------------------------------------------------------------------
    Private dmProxySamples As DataTableProxyMulti
    ''' <summary>
    ''' Set by the first Load; until then splitter moves are not saved, and it keeps
    ''' ucFieldChemistry from being handed the samples grid a second time.
    ''' </summary>
    Private dmLoaded As Boolean = False

    ''' <summary>
    ''' Proxy for the water-level/purge grid; its rows are looked up by location and sample code
    ''' when a sample's identity is edited.
    ''' </summary>
    Private dmProxyWLPurge As DataTableProxyMulti
    ''' <summary>
    ''' Purge rows that matched the sample's old location and sample code, captured in
    ''' BeforeCellActivate and rewritten in AfterCellUpdate; Nothing when no identity column is
    ''' being edited.
    ''' </summary>
    Private listRowsToUpdate() As DataRow

    ' --- Buttons ---------------------------------------------------------
    Private dmToolWL As StateButtonTool
    ''' <summary>
    ''' Toggle buttons that show or hide the three detail tabs; their Checked state also decides
    ''' whether WL and FR errors are counted.
    ''' </summary>
    Private dmToolFR As StateButtonTool
    Private dmToolCOC As StateButtonTool
    ''' <summary>
    ''' Master-table name of the sys_sample_code column, resolved once in the constructor so
    ''' SysSampleCodeUpdated can compare column names cheaply.
    ''' </summary>
    Private sysSampleCodeColumn As String = String.Empty

    ''' <summary>
    ''' True while Handler_AfterEddOpen fills the proxies, so the per-cell ColumnChanged handler
    ''' does not refilter the children for every loaded value.
    ''' </summary>
    Private eddLoading As Boolean = False

    ' Flag to know if the control is ready to raise events handlers
    Private dmFormatOpened As Boolean = False

    ' --------------------------------------------------------------------- ' 
    ' --- Tool wrapping for other components --- -------------------------- '
    Private dmHelperSelectionReducerSamples As UltraGridHelper_SelectionReducer

    ''' <summary>
    ''' Format passed in by the most recent Handler_AfterFormatOpened.
    ''' </summary>
    Private dmFormat As Syrera.EDGE.Format

#End Region

#Region " Set up & Initialisation "
    ' ---------------------------------------------------------------------
    ' --- Set up & Initialisation -----------------------------------------
    ' ---------------------------------------------------------------------
    Public Sub New()
        ' The order below matters: the proxies must be configured and bound to their grids before
        ' the menus are given them, and sysSampleCodeColumn can only be resolved after the
        ' mappings exist.
        MyBase.New()
        InitializeComponent()

        ' --- Samples and details -----------------------------------------
        ' --- Helper to apply color to the selected samples ---------------
        dmHelperSelectionReducerSamples = New UltraGridHelper_SelectionReducer(gridSamples)
        ' The selection reducer raises its own AfterSelectChange, which leads to FilterChildren so
        ' the detail tabs follow the selected samples.
        AddHandler dmHelperSelectionReducerSamples.AfterSelectChange, AddressOf gridSamples_AfterSelectChange

        ' --- Create the data controller ----------------------------------
        dmProxySamples = New DataTableProxyMulti()
        ' The master table is the EDD field-sample table, and the proxy mirrors rows from the SPM
        ' fieldsample table.
        dmProxySamples.TableNameMaster = FormatInfoEQEDD.TABLE_FieldSamples
        dmProxySamples.TableSpm = DataTableProxyMulti.SpmTables.fieldsample

        ' --- Mapping to SPM table ----------------------------------------------------
        dmProxySamples.AddMappingMaster("sys_sample_code", "sys_sample_code")
        ' Each mapping pairs a SPM column with a master column; the second name is the one the
        ' ShowColumnMaster calls and completeness checks below use, e.g. matrix_code is read into
        ' sample_matrix_code and remark into comment.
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

        dmProxySamples.ShowColumnMaster("sys_sample_code", GetType(String), "Sample ID", False)
        ' The location column takes its allowed values from a configurator built on the current
        ' location table key, and the next line adds a read-only location name looked up from
        ' TABLE_Location by the same code.
        dmProxySamples.ShowColumnMaster_DynamicColumn("sys_loc_code", "Location Code", New ProxyColumnConfigurator_Location(FormatInfo.GetInstance().GetLocationTableKey()), False)
        dmProxySamples.ShowColumnMaster_RefValue("sys_loc_code", "Location Name", TABLE_Location, FIELD_LocationNameKey)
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
        ' The parent sample column is configured from the sample, parent and location columns,
        ' which lets its choices depend on the row's own location.
        dmProxySamples.ShowColumnMaster_DynamicColumn("parent_sample_code", "Parent Sample ID", New ProxyColumnConfigurator_ParentSample("sys_sample_code", "parent_sample_code", "sys_loc_code"), False)
        dmProxySamples.ShowColumnMaster("comment", GetType(String), "Remark", False)

        ' Rows missing any of these six values count as incomplete for the whole table.
        dmProxySamples.AddCompletnessCheckAll("sys_sample_code")
        dmProxySamples.AddCompletnessCheckAll("sys_loc_code")
        dmProxySamples.AddCompletnessCheckAll("sample_date")
        dmProxySamples.AddCompletnessCheckAll("sample_type_code")
        dmProxySamples.AddCompletnessCheckAll("sample_matrix_code")
        dmProxySamples.AddCompletnessCheckAll("sampler")

        ' --- Creation of the data proxies --------------------------------
        dmProxySamples.DoNotCopyColumnOnCopy("sys_sample_code")
        ' Copied rows leave out the sample ID, so a copy never carries the same key that
        ' FilterChildren and the purge lookup match on.
        dmProxySamples.AssignUltraGrid(gridSamples, Me)
        dmProxySamples.DefaultWidthForCardView = 250
        AddHandler gridSamples.InitializeLayout, AddressOf gridSamples_InitializeLayout

        dmProxyWLPurge = New DataTableProxyMulti()
        dmProxyWLPurge.TableNameMaster = "WaterLevel_Purge"
        ' Purge rows come from the SPM waterlevel table, matched on location and task code.
        dmProxyWLPurge.TableSpm = DataTableProxyMulti.SpmTables.waterlevel

        dmProxyWLPurge.AddMappingMaster("sys_loc_code", "sys_loc_code")
        dmProxyWLPurge.AddMappingMaster("scheduled_task_code", "task_code")

        ' Only location code and sample ID, the two columns the identity-edit logic rewrites, are
        ' passed True here, unlike every other purge column.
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
        dmProxyWLPurge.ShowColumnMaster("sys_sample_code", GetType(String), "Sample ID", True)

        ' Three titled splitters group the purge columns into water level, volume calculation and
        ' purging sections.
        dmProxyWLPurge.ShowColumnMaster_Splitter("Water Level Data", 1)

        dmProxyWLPurge.ShowColumnMaster_Splitter("Volume Calculations", 16)

        dmProxyWLPurge.ShowColumnMaster_Splitter("Purging Data", 22)

        dmProxyWLPurge.DisableProxyColumnFile = True
        ' Bound after DisableProxyColumnFile is set, so the binding already sees that setting.
        dmProxyWLPurge.AssignUltraGrid(gridPurge, Me)
        dmProxyWLPurge.DefaultWidthForCardView = 250
        AddHandler gridPurge.InitializeLayout, AddressOf gridPurge_InitializeLayout

        ' --- Field chemistry ---------------------------------------------
        ' --- Set the names of the tables ---------------------------------
        ucFieldChemistry.TableNameSample = FormatInfoEQEDD.TABLE_FieldSamples
        ' Field chemistry works on the same sample table as this tab, so its results can be
        ' filtered by the sample codes FilterChildren sends.
        ucFieldChemistry.TableNameResult = FormatInfoEQEDD.TABLE_FieldResults
        ucFieldChemistry.TableNameCalibration = FormatInfo.TABLE_Calibration
        ucFieldChemistry.TableNameEquipment = FormatInfo.TABLE_Equipment
        ' --- Copy data from sample to field chemistry --------------------
        ucFieldChemistry.GetProxy().CopyMasterToDetail("sample_matrix_code")
        ' When a result row is created under a sample, the sample's matrix code and field lab name
        ' code are copied down to it.
        ucFieldChemistry.GetProxy().CopyMasterToDetail("field_lab_name_code")

        ' --- Toolbar -----------------------------------------------------
        ' --- Assign proxies ----------------------------------------------
        UcGridMenu1.AssignProxyMulti(dmProxySamples)

        ' --- Create tool to show hide WL measurements --------------------
        dmToolWL = New StateButtonTool(VALUE_SHOW_FR)
        ' The WL button is keyed VALUE_SHOW_FR and the FR button VALUE_SHOW_WL; the tool handler
        ' and Handler_AfterFormatOpened use the same pairing, so each button's state is saved and
        ' restored under its own key.
        dmToolWL.SharedProps.Caption = "Show WL"
        dmToolWL.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText
        ' All three tabs start visible; Handler_AfterFormatOpened later replaces these states with
        ' the stored ones, defaulting to True.
        dmToolWL.Checked = True

        dmToolFR = New StateButtonTool(VALUE_SHOW_WL)
        dmToolFR.SharedProps.Caption = "Show FR"
        dmToolFR.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText
        dmToolFR.Checked = True

        dmToolCOC = New StateButtonTool(VALUE_SHOW_COC)
        dmToolCOC.SharedProps.Caption = "Show COC"
        dmToolCOC.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText
        dmToolCOC.Checked = True

        Dim dmToolOrientation As ButtonTool = New ButtonTool(VALUE_SPLITTER_ORIENTATION)
        dmToolOrientation.SharedProps.Caption = "Switch Position"
        dmToolOrientation.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.ImageAndText

        ' Custom tool clicks go to Handler_GridMenu1_ActionCustomTool; standard menu actions go to
        ' Handler_GridMenu1_GridMenuAction.
        AddHandler UcGridMenu1.GridMenuActionCustomTool, AddressOf Handler_GridMenu1_ActionCustomTool
        UcGridMenu1.AddTool(dmToolWL, 14)
        UcGridMenu1.AddTool(dmToolFR, 15)
        UcGridMenu1.AddTool(dmToolCOC, 16)
        UcGridMenu1.AddTool(dmToolOrientation, 17)
        UcGridMenu1.HideTool(ucGridMenu.GridMenuActions.CustomLayoutLoad)
        UcGridMenu1.HideTool(ucGridMenu.GridMenuActions.CustomLayoutSave)
        '###### Menu ###### '
        AddHandler UcGridMenu1.GridMenuAction, AddressOf Handler_GridMenu1_GridMenuAction

        '####### Inizialize events ########
        UcGridMenu1.RaiseEventFor(ucGridMenu.GridMenuActions.SelectAll)
        ' Only these three select actions are raised as events, which is why the matching handler
        ' can throw for any other action.
        UcGridMenu1.RaiseEventFor(ucGridMenu.GridMenuActions.SelectNone)
        UcGridMenu1.RaiseEventFor(ucGridMenu.GridMenuActions.SelectInvert)

        ' --- Creation of the toolbar on the purge screen -----------------
        UcGridMenu2.HideTool(ucGridMenu.GridMenuActions.CustomCopyDown)
        UcGridMenu2.HideTool(ucGridMenu.GridMenuActions.BaseColumnsConfiguration)
        UcGridMenu2.AssignProxyMulti(dmProxyWLPurge)
        ' The purge menu raises only the create-from-selected-samples action, which
        ' Handler_GridMenu2_GridMenuAction handles.
        UcGridMenu2.RaiseEventFor(ucGridMenu.GridMenuActions.CustomNewFromSelectedExceptComposite)

        AddHandler UcGridMenu2.GridMenuAction, AddressOf Handler_GridMenu2_GridMenuAction

        ' Default layout puts the samples grid above the details; a saved orientation replaces it
        ' once a format opens.
        SplitContainer1.Orientation = Orientation.Horizontal

        sysSampleCodeColumn = dmProxySamples.GetColumnNameMasterFromEDD("sys_sample_code")
        ' The proxy is used as a DataTable here so that every column change reaches
        ' SysSampleCodeUpdated, which filters out all but sample-code edits.
        AddHandler CType(dmProxySamples, DataTable).ColumnChanged, New DataColumnChangeEventHandler(AddressOf SysSampleCodeUpdated)
    End Sub
#End Region

#Region " GUI event handlers "
    ' ---------------------------------------------------------------------
    ' --- GUI event handlers ----------------------------------------------
    ' ---------------------------------------------------------------------
    Private Sub Handler_GridMenu1_ActionCustomTool(ByVal sender As Object, ByVal tool As ToolBase)
        ' --- Show / hide WL
        If String.Compare(VALUE_SHOW_FR, tool.Key, True) = 0 Then
            ' Visibility is applied before the state is saved; a just-shown tab is only selected
            ' once a format is open, so the restore in Handler_AfterFormatOpened does not jump
            ' between tabs.
            UpdateTabVisivility()
            Main.GetInstance().SetValueForFormatTab(Me, VALUE_SHOW_FR, dmToolWL.Checked)
            If dmFormatOpened AndAlso dmToolWL.Checked Then
                UltraTabControl1.Tabs(TAB_INDEX_WL).Selected = True
            End If

            ' --- Show / hide FR
        ElseIf String.Compare(VALUE_SHOW_WL, tool.Key, True) = 0 Then
            UpdateTabVisivility()
            Main.GetInstance().SetValueForFormatTab(Me, VALUE_SHOW_WL, dmToolFR.Checked)
            If dmFormatOpened AndAlso dmToolFR.Checked Then
                UltraTabControl1.Tabs(TAB_INDEX_FR).Selected = True
            End If

            ' --- Show / hide COC
        ElseIf String.Compare(VALUE_SHOW_COC, tool.Key, True) = 0 Then
            UpdateTabVisivility()
            Main.GetInstance().SetValueForFormatTab(Me, VALUE_SHOW_COC, dmToolCOC.Checked)
            If dmFormatOpened AndAlso dmToolCOC.Checked Then
                UltraTabControl1.Tabs(TAB_INDEX_COC).Selected = True
            End If

        ElseIf tool.Key.StartsWith(VALUE_SPLITTER_ORIENTATION) Then
            ' With every detail tab hidden the second panel is collapsed, so there is nothing to
            ' rearrange.
            If SplitContainer1.Panel2Collapsed Then Return
            ' Horizontal means samples above details; switching to side-by-side turns on card view
            ' for the samples grid, e.g. a narrow left panel shows each sample as a 250-wide card
            ' instead of a wide row.
            Dim vertical As Boolean = (SplitContainer1.Orientation = Orientation.Horizontal)
            If vertical Then
                SplitContainer1.Orientation = Orientation.Vertical
                Me.gridSamples.DisplayLayout.Bands(0).CardView = True
                Me.dmProxySamples.CardView(True, True)
            Else
                SplitContainer1.Orientation = Orientation.Horizontal
                Me.gridSamples.DisplayLayout.Bands(0).CardView = False
                Me.dmProxySamples.CardView(False, True)
            End If
            ' The stored distance for the new orientation is applied first, then the orientation
            ' itself is saved as its integer enum value, which Handler_AfterFormatOpened parses
            ' back.
            FixSplitterDistance()
            Main.GetInstance().SetValueForFormatTab(Me, VALUE_SPLITTER_ORIENTATION, CInt(SplitContainer1.Orientation))
        End If
    End Sub

    Private Sub Handler_GridMenu1_GridMenuAction(ByVal sender As Object, ByVal action As ucGridMenu.GridMenuActions)
        Select Case action
            Case ucGridMenu.GridMenuActions.SelectAll
                dmProxySamples.SelectRows(RowSelectionMode.SelectAll, True)
            Case ucGridMenu.GridMenuActions.SelectNone
                dmProxySamples.SelectRows(RowSelectionMode.SelectNone, True)
            Case ucGridMenu.GridMenuActions.SelectInvert
                dmProxySamples.SelectRows(RowSelectionMode.SelectInvert, True)
            Case Else
                ' Reaching this case means an action was raised that the constructor did not
                ' register with RaiseEventFor.
                Throw New NotSupportedException("Not supported toolbar action")
        End Select
    End Sub

    Private Sub Handler_GridMenu2_GridMenuAction(ByVal sender As Object, ByVal action As ucGridMenu.GridMenuActions)
        Select Case action
            Case ucGridMenu.GridMenuActions.CustomNewFromSelectedExceptComposite
                Dim rowSelected As Infragistics.Win.UltraWinGrid.UltraGridRow = gridSamples.ActiveRow
                ' Purge rows need a sample to attach to; the active row is checked even though the
                ' new rows are built from all selected samples.
                If rowSelected Is Nothing Then
                    MessageBox.Show("Please select a Sample first.")
                    Return
                End If
                ' New purge rows are made from every selected sample, and all of them take the
                ' task code of the active row, labelled as coming from a field sample.
                dmProxyWLPurge.AddRows(dmProxySamples.GetSelectedRowsEdd(), dmProxySamples.GetValueFromRowMaster(gridSamples.ActiveRow, "task_code"), "Field Sample", True, Nothing)
                ' Refiltering makes the detail tabs reflect the new purge rows.
                FilterChildren()

        End Select
    End Sub
#End Region

#Region " Handlers for other events "
    Private Sub TabFieldSamples_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load can run again when the control is re-created or re-shown, so the setup below is
        ' done only once.
        If dmLoaded Then Return
        ucFieldChemistry.SetGridSamples(gridSamples)

        dmLoaded = True
    End Sub


    Private Sub Handler_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        ' Moves made before the first Load come from layout, not the user, and are not saved.
        If Not dmLoaded Then Return
        ' Height and width are stored separately, so switching orientation restores each layout's
        ' own distance through FixSplitterDistance.
        If SplitContainer1.Orientation = Orientation.Horizontal Then
            Main.GetInstance().SetValueForFormatTab(Me, VALUE_SPLITTER_HEIGHT, SplitContainer1.SplitterDistance)
        Else
            Main.GetInstance().SetValueForFormatTab(Me, VALUE_SPLITTER_WIDTH, SplitContainer1.SplitterDistance)
        End If

    End Sub

    Private Sub gridPurge_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles gridPurge.InitializeLayout
        ' The purge grid is always shown in card view, which suits its long list of per-location
        ' fields.
        Me.gridPurge.DisplayLayout.Bands(0).CardView = True
        dmProxyWLPurge.DefaultWidthForCardView = 250
    End Sub
    Private Sub gridSamples_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles gridSamples.InitializeLayout
        dmProxySamples.DefaultWidthForCardView = 250
    End Sub

    Private Sub ucFieldCoc_COCChange(ByVal sender As Object, ByVal e As ucFieldCoc.COCEventArgs) Handles ucFieldCoc.COCChange
        ' Selecting a chain of custody in the COC list shows that chain in the container control.
        CocContainerControl1.COC_Id = e.COCId
    End Sub
#End Region

#Region " Component specific handlers "
    Public Sub Handler_AfterFormatOpened(ByVal sender As Object, ByVal e As EventArgsFormat) Implements IComponentFormat.Handler_AfterFormatOpened
        ' Each child component is told of the new format before this tab reads its own saved
        ' settings for that format.
        dmFormat = e.Format

        dmProxySamples.Handler_AfterFormatOpened(sender, e)
        dmProxyWLPurge.Handler_AfterFormatOpened(sender, e)
        ucFieldChemistry.Handler_AfterFormatOpened(sender, e)
        ucFieldCoc.Handler_AfterFormatOpened(sender, e)

        ' The default TrueString makes every tab visible for a format with no stored choice; a
        ' stored value that is not a boolean makes Boolean.Parse throw.
        dmToolWL.Checked = Boolean.Parse(Main.GetInstance().GetValueForFormatTab(Me, VALUE_SHOW_FR, Boolean.TrueString))
        dmToolFR.Checked = Boolean.Parse(Main.GetInstance().GetValueForFormatTab(Me, VALUE_SHOW_WL, Boolean.TrueString))
        dmToolCOC.Checked = Boolean.Parse(Main.GetInstance().GetValueForFormatTab(Me, VALUE_SHOW_COC, Boolean.TrueString))

        UpdateTabVisivility()

        Dim splitterOrientation As String = Main.GetInstance().GetValueForFormatTab(Me, VALUE_SPLITTER_ORIENTATION, Nothing)
        ' With no stored orientation the current one is kept and the splitter distance is left as
        ' it is.
        If splitterOrientation <> Nothing Then
            SplitContainer1.Orientation = CType(Int32.Parse(splitterOrientation), Orientation)
            FixSplitterDistance()
        End If

        ' Set last so that the UpdateTabVisivility call above skips the data-status refresh and no
        ' tool handler switches tabs while settings are being restored.
        dmFormatOpened = True
    End Sub
    ''' <summary>
    ''' Forwards the notice to the two proxies and the two child controls in a fixed order, before
    ''' the EDD data arrives.
    ''' </summary>
    Public Sub Handler_BeforeEddOpen(ByVal sender As Object, ByVal e As EventArgsEdd) Implements IComponentEdd.Handler_BeforeEddOpen
        dmProxySamples.Handler_BeforeEddOpened(sender, e)
        dmProxyWLPurge.Handler_BeforeEddOpened(sender, e)
        ucFieldChemistry.Handler_BeforeEddOpened(sender, e)
        ucFieldCoc.Handler_BeforeEddOpened(sender, e)

    End Sub
    Public Sub Handler_AfterEddOpen(ByVal sender As Object, ByVal e As EventArgsEdd) Implements IComponentEdd.Handler_AfterEddOpen
        ' Suppresses SysSampleCodeUpdated refiltering while the proxies load; a single
        ' FilterChildren runs after loading instead.
        eddLoading = True

        Dim initTick As Long = DateTime.Now.Ticks

        dmProxySamples.Handler_AfterEddOpened(sender, e)
        dmProxyWLPurge.Handler_AfterEddOpened(sender, e)
        ucFieldChemistry.Handler_AfterEddOpened(sender, e)
        ucFieldCoc.Handler_AfterEddOpened(sender, e)

        Me.gridSamples.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
        Me.gridSamples.ActiveCell = Nothing
        ' No sample is left active after loading, so FilterChildren falls back to all visible
        ' samples unless some are selected.
        Me.gridSamples.ActiveRow = Nothing

        FilterChildren()

        CocContainerControl1.Initialise(e.Edd, e.Rvf)
        ' Re-enables the panel that Handler_AfterEddClosed disabled.
        Me.Enabled = True

        ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds; e.g. 25,000,000
        ' ticks gives 2.5, shown as "2.50".
        Dim durationS As Double = (DateTime.Now.Ticks - initTick) / 10000000.0
        ' The row total counts samples plus field chemistry rows only; purge rows are not
        ' included.
        Main.GetInstance().GetIntelligentBar().AddLine(String.Format("Tab {0} processed {1} rows in {2} s", Name, dmProxySamples.Rows.Count + ucFieldChemistry.GetRowCount(), durationS.ToString("N2")))

        eddLoading = False
    End Sub

    Public Sub Handler_BeforeEddSave(ByVal sender As Object, ByVal e As EventArgsEdd) Implements IComponentEdd.Handler_BeforeEddSave

    End Sub
    Public Sub Handler_AfterEddClosed(ByVal sender As Object, ByVal e As EventArgsEdd) Implements IComponentEdd.Handler_AfterEddClosed
        ' Only the inner panel is disabled, through the Enabled property, so the tab stays visible
        ' but cannot be edited until an EDD is opened again.
        Me.Enabled = False
    End Sub

    Public Sub Handler_AfterTaskFilterChanged(ByVal sender As Object, ByVal e As EventArgsTaskFilter) Implements IComponentTasks.Handler_AfterTaskFilterChanged
        dmProxySamples.Handler_AfterTaskFilterChanged(sender, e)
        dmProxyWLPurge.Handler_AfterTaskFilterChanged(sender, e)
        ' The sample and purge proxies filter first, then FilterChildren rebuilds the detail
        ' filter from the samples that are still visible.
        FilterChildren()

    End Sub
    Public Sub Handler_AfterLocationFilterChanged(ByVal sender As Object, ByVal e As EventArgsLocationFilter) Implements IComponentLocationFilter.Handler_AfterLocationFilterChanged
        dmProxySamples.Handler_AfterLocationFilterChanged(sender, e)
        dmProxyWLPurge.Handler_AfterLocationFilterChanged(sender, e)
        FilterChildren()
    End Sub
    Public Sub Handler_AfterLocationSelected(ByVal sender As Object, ByVal locationChooser As IApplicationComponentLocationChooser) Implements IComponentLocationSelectedChanged.Handler_AfterLocationSelected
    End Sub
    Public Property Enabled() As Boolean Implements IApplicationComponent.Enabled
        Get
            ' Enabled reads and writes panelContainer rather than the form itself, so the toolbar
            ' state outside that panel is not affected.
            Return Me.panelContainer.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.panelContainer.Enabled = value
        End Set
    End Property
    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IApplicationComponent.Form
        Get
            Return Me
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements IComponentTasks.Name
        Get
            Return TAB_NAME
        End Get
    End Property
#End Region

#Region " Interface implementation "
    Public Function GetToolTip() As System.Windows.Forms.ToolTip Implements ITabForm.GetToolTip
        Return toolTip
    End Function

    Public Sub Handler_AfterTabSelected(ByVal sender As Object, ByVal selectedTab As ITabForm) Implements ITabForm.Handler_AfterTabSelected
        ' Every tab receives this call; the proxy reacts only when this tab is the one selected.
        If System.Object.ReferenceEquals(Me, selectedTab) Then dmProxySamples.Handler_AfterParentTabSelected(sender)
    End Sub

    Public Sub Print() Implements ITabForm.Print
        dmProxySamples.Print()
    End Sub
#End Region

#Region " Data status "
    ' ---------------------------------------------------------------------
    ' --- Data status -----------------------------------------------------
    ' ---------------------------------------------------------------------
    Public Function GetTabDataRows(ByVal tasks As List(Of Syrera.EDGE.Task), ByVal locationRow As DataRow) As List(Of DataRow) Implements ITabFormDataStatus.GetTabDataRows
        ' Rows are gathered from the sample, field result and purge proxies for the given tasks
        ' and location.
        Dim rowByLocationTaskSamples As List(Of DataRow) = dmProxySamples.GetTabDataRows(tasks, locationRow)
        Dim rowByLocationTaskFR As List(Of DataRow) = ucFieldChemistry.GetProxy().GetTabDataRows(tasks, locationRow)
        Dim rowByLocationTaskWL As List(Of DataRow) = dmProxyWLPurge.GetTabDataRows(tasks, locationRow)

        ' The first non-null list becomes the result and later lists are appended to it in place
        ' rather than to a copy; if all three are Nothing the result is Nothing.
        Dim totalRows As List(Of DataRow) = Nothing
        If Not rowByLocationTaskSamples Is Nothing Then
            totalRows = rowByLocationTaskSamples
        End If
        If Not rowByLocationTaskFR Is Nothing Then
            If totalRows Is Nothing Then
                totalRows = rowByLocationTaskFR
            Else
                totalRows.AddRange(rowByLocationTaskFR)
            End If
        End If
        If Not rowByLocationTaskWL Is Nothing Then
            If totalRows Is Nothing Then
                totalRows = rowByLocationTaskWL
            Else
                totalRows.AddRange(rowByLocationTaskWL)
            End If
        End If
        Return totalRows
    End Function
    Public Sub EvaluateErrorCounter(ByVal tabRows As List(Of DataRow), ByRef countErrors As Integer) Implements ITabFormDataStatus.EvaluateErrorCounter
        ' Separate counters let the WL and FR tabs be coloured from their own totals before
        ' everything is added to countErrors.
        Dim temp As Integer = 0
        Dim tempWL As Integer = 0
        Dim tempFR As Integer = 0

        dmProxySamples.EvaluateErrorCounter(tabRows, temp)

        ' Hidden WL or FR tabs contribute no errors, so their counters stay 0 and their tabs are
        ' reset below.
        If dmToolWL.Checked Then
            dmProxyWLPurge.EvaluateErrorCounter(tabRows, tempWL)
        End If
        If dmToolFR.Checked Then
            ucFieldChemistry.GetProxy().EvaluateErrorCounter(tabRows, tempFR)
        End If

        ' --- Tab background if rows ------------------------------------------ ' 
        Dim selectedLocations As List(Of DataRow) = Main.GetInstance().GetLocationChooser().GetSelectedLocations()
        Dim selectedLocationsCount As Integer = selectedLocations.Count
        ' A tab is red only when it has errors and some location is selected; e.g. tempWL = 3 with
        ' no selected location still resets the WL tab. The COC tab is never coloured here.
        If tempWL = 0 OrElse selectedLocationsCount = 0 Then
            Me.UltraTabControl1.Tabs(TAB_INDEX_WL).Appearance.Reset()
        Else
            Me.UltraTabControl1.Tabs(TAB_INDEX_WL).Appearance.BackColor = Color.Red
        End If
        If tempFR = 0 OrElse selectedLocationsCount = 0 Then
            Me.UltraTabControl1.Tabs(TAB_INDEX_FR).Appearance.Reset()
        Else
            Me.UltraTabControl1.Tabs(TAB_INDEX_FR).Appearance.BackColor = Color.Red
        End If

        ' Adds to the caller's running total instead of replacing it; e.g. temp 2, tempWL 1,
        ' tempFR 0 adds 3.
        countErrors += temp + tempWL + tempFR
    End Sub

    Public Sub EvaluateRowCounters(ByVal tabRows As List(Of DataRow), ByRef countSpm As Integer, ByRef countSpmEdd As Integer, ByRef countEddAdHoc As Integer) Implements ITabFormDataStatus.EvaluateRowCounters
        ' All three proxies add to the same ByRef counters, so the results are totals across
        ' samples, purge rows and field results.
        dmProxySamples.EvaluateRowCounters(tabRows, countSpm, countSpmEdd, countEddAdHoc)
        dmProxyWLPurge.EvaluateRowCounters(tabRows, countSpm, countSpmEdd, countEddAdHoc)
        ucFieldChemistry.GetProxy().EvaluateRowCounters(tabRows, countSpm, countSpmEdd, countEddAdHoc)
    End Sub
#End Region

#Region " Set standard handlers "
    Private Sub SysSampleCodeUpdated(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ' ColumnChanged fires for every column of every row; only a sample-code change outside EDD
        ' loading can change which children belong to the selection.
        If (Not eddLoading AndAlso e.Column.ColumnName.Equals(sysSampleCodeColumn)) Then
            FilterChildren()
        End If
    End Sub

    Private Sub gridSamples_BeforeCellActivate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles gridSamples.BeforeCellActivate
        ' Refiltering happens on every cell activation, before the old identity values are read.
        FilterChildren()
        '##### Only if Sample ID or location is changed the children may also change
        Dim sysColumn As String = dmProxySamples.GetColumnNameMasterFromProxy(e.Cell.Column.Key)

        ' Cleared first so a list captured for a previous cell is never applied to this edit.
        listRowsToUpdate = Nothing
        ' The grid row is matched back to its EDD master row; a row with no master (Nothing) has
        ' nothing to propagate.
        Dim rowDetail As DataRow = dmProxySamples.GetEddMasterRow(CType(e.Cell.Row.ListObject, DataRowView).Row)

        If (rowDetail Is Nothing) Then
            Return
        End If
        If (String.Compare(sysColumn, "sys_sample_code", True) = 0 OrElse String.Compare(sysColumn, "sys_loc_code", True) = 0) Then
            Dim sysLocCode, sysSampleCode As String
            sysLocCode = String.Empty
            sysSampleCode = String.Empty

            If Not rowDetail.IsNull("sys_loc_code") Then
                sysLocCode = CType(rowDetail("sys_loc_code"), String)
            End If
            If Not rowDetail.IsNull("sys_sample_code") Then
                sysSampleCode = CType(rowDetail("sys_sample_code"), String)
            End If

            ' Each value is turned into a comparison fragment placed after its column name in the
            ' Select filter below, so a null value still yields a valid expression.
            sysLocCode = DataRowHelper.GetEqualsString(sysLocCode)
            sysSampleCode = DataRowHelper.GetEqualsString(sysSampleCode)

            ' The purge rows found here carry the old location and sample code, which is why they
            ' must be captured before the edit commits.
            listRowsToUpdate = CType(dmProxyWLPurge.GetTableMaster(), DataTable).Select(String.Format("sys_loc_code {0} AND sys_sample_code {1}", sysLocCode, sysSampleCode))
        End If

    End Sub

    Private Sub gridSamples_AfterCellUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles gridSamples.AfterCellUpdate
        ' Only edits that began on a sample ID or location cell with matching purge rows have
        ' anything to carry over.
        If (listRowsToUpdate Is Nothing OrElse listRowsToUpdate.Count() = 0) Then
            Return
        End If
        Dim sysColumn As String = dmProxySamples.GetColumnNameMasterFromProxy(e.Cell.Column.Key)
        If (String.Compare(sysColumn, "sys_sample_code", True) = 0 OrElse String.Compare(sysColumn, "sys_loc_code", True) = 0) Then
            Dim rowWato As DataRow
            For index As Integer = 0 To listRowsToUpdate.Length - 1
                rowWato = listRowsToUpdate(index)
                ' The purge column is addressed by the same master column name as the edited
                ' sample column, and it receives the cell's displayed text; e.g. renaming sample
                ' S1 to S2 writes S2 into each captured purge row.
                rowWato(sysColumn) = e.Cell.Text
            Next
            ' Released after one use, so a later edit in the same cell cannot rewrite these rows
            ' again.
            listRowsToUpdate = Nothing
            FilterChildren()
        End If
    End Sub

    Private Sub gridSamples_AfterSelectChange(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs)
        FilterChildren()
    End Sub
#End Region

#Region " IReceiverSensorData "
    Public Sub DisplayData(ByRef ultraGrid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal displayFlag As Boolean) Implements IReceiverSensorData.DisplayData
        ' Sensor data display and merging are handled entirely by the field chemistry control.
        ucFieldChemistry.DisplayData(ultraGrid, displayFlag)
    End Sub
    Public Sub MergeData(ByRef rowEdd As DataRow, ByVal eddColumnName As String, ByVal value As Object) Implements IReceiverSensorData.MergeData
        ucFieldChemistry.MergeData(rowEdd, eddColumnName, value)
    End Sub
#End Region

#Region " Local functions "
    Private Sub FilterChildren()
        ' The list is built without duplicates; e.g. selected rows with codes A, B, A give [A, B].
        Dim sampleList As New List(Of String)

        ' --- Filter field result -------------------------------------
        Dim selectedRows As List(Of UltraGridRow) = UltraGridHelper.GetSelectedRowsUltra(gridSamples)

        For Each r In selectedRows
            Dim sysSampleCode As String = CType(dmProxySamples.GetValueFromRowMaster(r, FIELD_FieldSampleCode), String)
            If (Not sampleList.Contains(sysSampleCode)) Then
                sampleList.Add(sysSampleCode)
            End If
        Next
        ' With no selection, every row that is neither hidden nor hidden by a parent or filter is
        ' used, so the details show everything currently visible in the samples grid.
        If selectedRows.Count() = 0 Then
            For Each r In gridSamples.Rows
                If (r.Hidden Or r.HiddenResolved) Then
                    Continue For
                End If
                Dim sysSampleCode As String = CType(dmProxySamples.GetValueFromRowMaster(r, FIELD_FieldSampleCode), String)
                If (Not sampleList.Contains(sysSampleCode)) Then
                    sampleList.Add(sysSampleCode)
                End If
            Next
        End If
        ' All three detail views get the same list, so they always describe the same set of
        ' samples.
        ucFieldChemistry.FilterSamples(sampleList)
        ucFieldCoc.FilterSamples(sampleList)
        Me.CocContainerControl1.FilterSamples(sampleList)
    End Sub

    ''' <summary>
    ''' Reads the saved distance for the current orientation; a missing or unreadable value makes
    ''' Int32.Parse throw, and the catch, like a saved 0, splits the panel in half.
    ''' </summary>
    Private Sub FixSplitterDistance()
        Dim splitterHeight As String
        If SplitContainer1.Orientation = Orientation.Horizontal Then
            splitterHeight = Main.GetInstance().GetValueForFormatTab(Me, VALUE_SPLITTER_HEIGHT, Nothing)
            Try
                Dim splitterValue As Integer = Int32.Parse(splitterHeight)
                If splitterValue = 0 Then
                    ' CInt rounds halves to even; e.g. a height of 601 gives 300.5, which becomes
                    ' 300, while 603 gives 302.
                    SplitContainer1.SplitterDistance = CInt(SplitContainer1.Height / 2)
                Else
                    SplitContainer1.SplitterDistance = splitterValue
                End If
            Catch ex As Exception
                SplitContainer1.SplitterDistance = CInt(SplitContainer1.Height / 2)
            End Try
        ElseIf SplitContainer1.Orientation = Orientation.Vertical Then
            Dim splitterWidth As String = Main.GetInstance().GetValueForFormatTab(Me, VALUE_SPLITTER_WIDTH, Nothing)
            Try
                Dim splitterValue As Integer = Int32.Parse(splitterWidth)
                If splitterValue = 0 Then
                    SplitContainer1.SplitterDistance = CInt(SplitContainer1.Width / 2)
                Else
                    SplitContainer1.SplitterDistance = splitterValue
                End If
            Catch ex As Exception
                SplitContainer1.SplitterDistance = CInt(SplitContainer1.Width / 2)
            End Try
        End If
    End Sub
    Private Sub UpdateTabVisivility()
        UltraTabControl1.Tabs(TAB_INDEX_WL).Visible = dmToolWL.Checked
        UltraTabControl1.Tabs(TAB_INDEX_FR).Visible = dmToolFR.Checked
        UltraTabControl1.Tabs(TAB_INDEX_COC).Visible = dmToolCOC.Checked

        ' The second panel collapses only when all three tabs are hidden; the orientation switch
        ' does nothing while it is collapsed.
        SplitContainer1.Panel2Collapsed = (Not (dmToolWL.Checked OrElse dmToolFR.Checked OrElse dmToolCOC.Checked))

        ' Tab visibility changes which errors count, so the location chooser's data status is
        ' refreshed, but only once a format is open.
        If dmFormatOpened Then
            Main.GetInstance().GetLocationChooser().UpdateDataStatus(Nothing)
        End If
    End Sub
#End Region

End Class
