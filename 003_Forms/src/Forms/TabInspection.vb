' Shows inspection rows for the selected locations in an Infragistics grid and hands nearly all
' data work to a DataTableProxyMulti that the constructor sets up with column mappings, visible
' columns and completeness checks. The host drives the tab through the ITabForm handlers. When a
' format opens, the activity-type dropdown is filled from the format's rt_group table and the
' proxy is told. When an EDD opens the tab is enabled and its timing is reported, and closing the
' EDD disables it again. Grid, file, view and navigation commands forward to the proxy or to
' shared BaseFormMenu routines. The format captured when a format opens is reused by the
' attachment and menu calls, and export to Lite is offered only when the master table carries
' task, location and primary keys.
Imports SyreRa.EDGE
Imports EDGE_Configuration.Forms
Imports SyreRa.Common.ErrorHandling
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.EDGE.Enums
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDGE.Data
Imports SyreRa.EDGE.BaseForms.Forms
Imports SyreRa.EDGE.BaseForms.Interfaces
Imports log4net

Namespace Forms
Public Class TabInspection
    Inherits SyreRa.EDGE.BaseForms.Forms.BaseFormMenu
    Implements SyreRa.EDGE.Forms.ITabForm
    Implements SyreRa.EDGE.Forms.ITabFormDataStatus
    Implements SyreRa.EDGE.Forms.ITabExporterLite

    Implements ICustomEditForm
    Implements ICustomFileForm
    Implements ICustomGridForm
    Implements ICustomViewForm
    Implements ICustomNavigateForm
    Implements ICustomAttachmentsForm

    ''' <summary>
    ''' Shared by all instances; each catch block in this class logs through it and then swallows
    ''' the error.
    ''' </summary>
    Private Shared _Log As ILog = SyreRa.Common.log4net.GetLogger(GetType(TabInspection))

    ''' <summary>
    ''' Owns the master table, its links to the spm activity table and the grid binding; every grid
    ''' command here forwards to it.
    ''' </summary>
    Private dmProxy As DataTableProxyMulti
    ''' <summary>
    ''' Assigned only in EnableExportToLite and read by Handler_Form_LiteToolbar_AddItemsToExport,
    ''' so it stays Nothing until export enabling has run.
    ''' </summary>
    Private dmLiteManager As LiteManager
    ''' <summary>
    ''' Captured in Handler_AfterFormatOpened and passed to the attachment and file-tool routines;
    ''' it is Nothing before a format opens.
    ''' </summary>
    Private dmFormat As Format

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        dmProxy = New DataTableProxyMulti
        dmProxy.TableNameMaster = FormatInfoEQEDD.Table_Inspection
        dmProxy.TableSpm = DataTableProxyMulti.SpmTables.Activity
        dmProxy.TableSpmActivityType = Nothing
        ' Each call links two column names, such as activity_code with parameter_code and
        ' scheduled_task_code with task_code, so activity rows can line up with master rows.
        dmProxy.AddMappingMaster("sys_loc_code", "sys_loc_code")
        dmProxy.AddMappingMaster("activity_code", "parameter_code")
        dmProxy.AddMappingMaster("scheduled_task_code", "task_code")
        dmProxy.AddMappingMaster("unit", "parameter_unit")
        dmProxy.AddMappingMaster("activity_type", "activity_type")

        ' The columns below are shown in this order with captions from resources.
        dmProxy.ShowColumnMaster("sys_loc_code", GetType(String), My.Resources.Resources.Location, True)
        ' Adds a location-name column whose value is looked up from the location table through the
        ' location name key.
        dmProxy.ShowColumnMaster_RefValue("sys_loc_code", My.Resources.Resources.LocationName, FormatInfoEQEDD.TABLE_Location, FormatInfoEQEDD.FIELD_LocationNameKey)
        dmProxy.ShowColumnMaster("measurement_date", GetType(DateTime), My.Resources.Resources.Dates, False)
        dmProxy.ShowColumnMaster("parameter_code", GetType(String), My.Resources.Resources.InspectionItems, True)
        ' The value column is dynamic: its setup is handed to a configurator given parameter_code,
        ' so it can differ with the chosen inspection item.
        dmProxy.ShowColumnMaster_DynamicColumn("parameter_value", My.Resources.Resources.Value, New ProxyColumnConfigurator_LocationParameterValue("parameter_code"), False)
        dmProxy.ShowColumnMaster("parameter_unit", GetType(String), My.Resources.Resources.Unit, False)
        dmProxy.ShowColumnMaster("remark", GetType(String), My.Resources.Resources.SamplerRemark, False)

        ' Rows that lack a location, a date or a value fail the proxy's completeness check;
        ' inspection item, unit and remark are not checked.
        dmProxy.AddCompletnessCheckAll("sys_loc_code")
        dmProxy.AddCompletnessCheckAll("measurement_date")
        dmProxy.AddCompletnessCheckAll("parameter_value")


        ' Photo attachment, signing and picture-view actions are passed to HideTool so this tab
        ' does not show them.
        Me.HideTool(BaseForms.Forms.BaseFormMenu.MenuActions.Attach_Photo, False)
        Me.HideTool(BaseForms.Forms.BaseFormMenu.MenuActions.Sign_Delete_Sign, False)
        Me.HideTool(BaseForms.Forms.BaseFormMenu.MenuActions.Sign_Form, False)
        Me.HideTool(BaseForms.Forms.BaseFormMenu.MenuActions.View_no_Pictures, False)

    End Sub
    Private Sub TabInspection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Binding waits for Load, after InitializeComponent has created grid;
        ' grid_InitializeLayout then works on the columns the proxy supplies.
        dmProxy.AssignUltraGrid(Me.grid, Me)
    End Sub
    Private Sub grid_InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs) Handles grid.InitializeLayout

        'drop down and value list stuff
        'moved to Location_V1 Access DB table rt_location_param_type
        dmProxy.AddDropDown_FromTable("parameter_code", "rt_location_param_type", "param_code", "param_desc", False)

        ' The existing sort is cleared and then rebuilt ascending (descending = False): first by
        ' location, then by activity order within each location. Each key is added only when that
        ' composite column key exists in band 0.
        Me.grid.DisplayLayout.Bands(0).SortedColumns.Clear()
        If Me.grid.DisplayLayout.Bands(0).Columns.Exists("master|LocationParameter_v1|sys_loc_code") Then
            Me.grid.DisplayLayout.Bands(0).SortedColumns.Add("master|LocationParameter_v1|sys_loc_code", False)
        End If
        If Me.grid.DisplayLayout.Bands(0).Columns.Exists("spm|activity_order") Then
            Me.grid.DisplayLayout.Bands(0).SortedColumns.Add("spm|activity_order", False)
        End If

    End Sub
    Private Sub UltraComboEditor1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlActivityType.ValueChanged
        ' With spm data, the spm side is filtered by the chosen type as a string. Without it, the
        ' master table is filtered on activity_type with a one-item list of the chosen value.
        If dmProxy.HasSpmData = True Then
            dmProxy.FilterMasterTable_SPM("activity_type", CStr(Me.ddlActivityType.Value))
        Else
            Dim oList As New List(Of Object)
            oList.Add(Me.ddlActivityType.Value)
            dmProxy.FilterMasterTable_Master("activity_type", oList, True)
        End If
    End Sub
    Public Sub Handler_AfterFormatOpened(ByVal sender As Object, ByVal e As SyreRa.EDGE.EventArgsFormat) Implements SyreRa.EDGE.Forms.ITabForm.Handler_AfterFormatOpened
        Try
            ' Kept for the attachment and menu calls later in this class.
            dmFormat = e.Format

            Me.ddlActivityType.Items.Clear()
            ' Only rt_group rows with group_type 'spm_activity' become dropdown items: group_code
            ' is the value and group_desc is the text, or the code itself when the description is
            ' DBNull.
            For Each o As DataRow In e.Format.Rvf.Tables("rt_group").Select("group_type='spm_activity'")
                Dim iValue As Object = o("group_code")
                Dim iDisplay As Object = o("group_desc")
                ' A row whose text fails to convert falls back to its code, so one bad row does
                ' not empty the whole list.
                Try
                    If iDisplay IsNot DBNull.Value Then
                        Me.ddlActivityType.Items.Add(iValue, CStr(iDisplay))
                    Else
                        Me.ddlActivityType.Items.Add(iValue, CStr(iValue))
                    End If
                Catch ex As Exception
                    _Log.Error(ex.Message, ex)
                    Me.ddlActivityType.Items.Add(iValue, CStr(iValue))
                End Try
            Next
            ' A blank entry is always appended last. With exactly one activity group this makes
            ' Count equal to 2, which Handler_AfterEddOpen checks.
            Me.ddlActivityType.Items.Add(Nothing, Nothing)
            Me.ddlActivityType.Visible = True
            Me.lblActivityTypeNA.Visible = False
        Catch ex As Exception
            ' If rt_group is missing or the select fails, the dropdown is hidden and the
            ' not-available label is shown instead.
            _Log.Error(ex.Message, ex)
            Me.ddlActivityType.Visible = False
            Me.lblActivityTypeNA.Visible = True
        End Try


        ' This runs outside the Try, so the proxy gets the format even when the activity list
        ' could not be built; the location-name caption is set after the proxy has processed it.
        dmProxy.Handler_AfterFormatOpened(sender, e)
        dmProxy.SetColumnCaption_Master_RefValue("sys_loc_code", My.Resources.LocationName)
    End Sub
    Public Sub Handler_BeforeEddOpen(ByVal sender As Object, ByVal e As SyreRa.EDGE.EventArgsEdd) Implements SyreRa.EDGE.Forms.ITabForm.Handler_BeforeEddOpen
        dmProxy.Handler_BeforeEddOpened(sender, e)
    End Sub
    Public Sub Handler_AfterEddOpen(ByVal sender As Object, ByVal e As SyreRa.EDGE.EventArgsEdd) Implements SyreRa.EDGE.Forms.ITabForm.Handler_AfterEddOpen
        Dim tStart As Long = DateTime.Now.Ticks
        dmProxy.Handler_AfterEddOpened(sender, e)
        Me.Enabled = True

        ' Two items means one real activity type plus the blank entry, so that type is
        ' preselected; this raises ValueChanged when the value changes and so filters the rows to
        ' it.
        If Me.ddlActivityType.Items.Count = 2 Then
            Me.ddlActivityType.SelectedIndex = 0
        End If

        ' Elapsed ticks are divided by ticks per second. For example, 25,000,000 ticks gives 2.5,
        ' which the N2 format shows as 2.50.
        Dim tPassed As Double = (DateTime.Now.Ticks - tStart) / TimeSpan.TicksPerSecond
        Main.GetInstance().GetIntelligentBar().AddLine(String.Format(My.Resources.intelliTabProcessed, Me.Name, dmProxy.Rows.Count, tPassed.ToString("N2")))
    End Sub
    Public Sub Handler_AfterEddClosed(ByVal sender As Object, ByVal e As SyreRa.EDGE.EventArgsEdd) Implements SyreRa.EDGE.Forms.ITabForm.Handler_AfterEddClosed
        ' Goes through the Enabled property below, so only panelContainer is disabled;
        ' Handler_AfterEddOpen enables it again.
        Me.Enabled() = False
    End Sub
    Public Sub Handler_BeforeEddSave(ByVal sender As Object, ByVal e As SyreRa.EDGE.EventArgsEdd) Implements SyreRa.EDGE.Forms.ITabForm.Handler_BeforeEddSave
    End Sub
    Public Sub Handler_AfterTabSelected(ByVal sender As System.Object, ByVal selectedTab As SyreRa.EDGE.Forms.ITabForm) Implements SyreRa.EDGE.Forms.ITabForm.Handler_AfterTabSelected
        ' The event carries the selected tab; this tab forwards to the proxy only when it is that
        ' tab.
        If Me Is selectedTab Then
            dmProxy.Handler_AfterTabSelected(sender, selectedTab, True)
        End If
    End Sub
    Public Sub Handler_AfterLocationFilterChanged(ByVal sender As System.Object, ByVal e As SyreRa.EDGE.EventArgsLocationFilter) Implements SyreRa.EDGE.Forms.ITabForm.Handler_AfterLocationFilterChanged
        dmProxy.Handler_AfterLocationFilterChanged(sender, e)
    End Sub
    Public Sub Handler_AfterLocationSelected(ByVal sender As System.Object, ByVal locationChooser As SyreRa.EDGE.IApplicationComponentLocationChooser) Implements SyreRa.EDGE.Forms.ITabForm.Handler_AfterLocationSelected
        dmProxy.Handler_AfterLocationSelected(sender, locationChooser)
    End Sub
    Public Sub Handler_AfterTaskFilterChanged(ByVal sender As Object, ByVal e As SyreRa.EDGE.EventArgsTaskFilter) Implements SyreRa.EDGE.Forms.ITabForm.Handler_AfterTaskFilterChanged
        dmProxy.Handler_AfterTaskFilterChanged(sender, e)
    End Sub

    Property Enabled() As Boolean Implements SyreRa.EDGE.Forms.ITabForm.Enabled
        Get
            ' Enabled reads and writes panelContainer rather than the form itself.
            Return Me.panelContainer.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.panelContainer.Enabled = value
        End Set
    End Property
    ReadOnly Property Form() As System.Windows.Forms.Form Implements SyreRa.EDGE.Forms.ITabForm.Form
        Get
            Return Me
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements SyreRa.EDGE.Forms.ITabForm.Name
        Get
            ' Returns the class name; it appears in the processed-tab message and is passed to
            ' GetLiteForms.
            Return Me.GetType().Name
        End Get
    End Property
    Public Function GetToolTip() As System.Windows.Forms.ToolTip Implements SyreRa.EDGE.Forms.ITabForm.GetToolTip
        Return toolTip
    End Function
    Public Sub Print() Implements SyreRa.EDGE.Forms.ITabForm.Print
        dmProxy.Print()
    End Sub
    Public Function GetUsedTableNames() As System.Collections.Generic.List(Of String) Implements SyreRa.EDGE.Forms.ITabFormTables.GetUsedTableNames
        ' These table names are what IsCompatibleFormat checks a format against.
        Return New List(Of String) From {"Location_v1", "LocationParameter_v1", "Files_v1"}

    End Function
    Public Function IsCompatibleFormat(ByVal aFormat As Format) As Boolean Implements SyreRa.EDGE.Forms.ITabFormTables.IsCompatibleFormat
        Return CheckCompatibleFormat(aFormat, GetUsedTableNames())
    End Function
    Public Sub EnableExportToLite(liteManager As LiteManager, ByVal enableFlag As Boolean) Implements SyreRa.EDGE.Forms.ITabExporterLite.EnableExportToLite
        ' Leaves early when the tab is hidden or the proxy has no format yet; in that case
        ' dmLiteManager keeps its earlier value.
        If Me.Visible = False Then Exit Sub
        If dmProxy.GetFormat() Is Nothing Then Exit Sub

        dmLiteManager = liteManager

        If enableFlag Then
            ' Asking to enable without a manager hides the toolbar and then throws.
            If dmLiteManager Is Nothing Then
                Me.SetToolbarVisibility(False)
                Throw New NotSupportedException(My.Resources.msg_NoLiteManager)
            End If
        End If

        Dim aTaskKey As String = dmProxy.GetFormat().FormatInfo.GetTaskCodeKey()
        Dim aLocationKey As String = dmProxy.GetFormat().FormatInfo.GetLocationColKey()

        Dim dtData As DataTable = dmProxy.GetTableMaster()

        Dim hastaskKey As Boolean = dtData.Columns.Contains(aTaskKey)
        Dim hasLocationKey As Boolean = dtData.Columns.Contains(aLocationKey)
        Dim hasPKeys As Boolean = dtData.PrimaryKey.Length > 0

        Dim doEnable As Boolean = enableFlag
        ' Export is shown only when the master table has the task key column, the location key
        ' column and a primary key. For example, with enableFlag True but no primary key, the
        ' toolbar is hidden and the message is cleared.
        doEnable = If((Not (hastaskKey) OrElse Not (hasLocationKey) OrElse Not (hasPKeys)), False, enableFlag)

        Me.SetToolbarVisibility(doEnable)
        If doEnable Then
            Me.SetToolbarMessageInfo(My.Resources.msg_ExportEnabled)
        Else
            Me.SetToolbarMessageInfo(String.Empty)
        End If

    End Sub
    Public Sub Handler_Form_LiteToolbar_AddItemsToExport(sender As Object) Implements SyreRa.EDGE.Forms.ITabExporterLite.Handler_LiteToolbar_AddItemsToExport
        ' Needs a manager stored by EnableExportToLite first.
        If dmLiteManager Is Nothing Then
            Throw New NotSupportedException(My.Resources.LiteExportImpossible)
        End If

        Dim info As String = String.Empty
        ' The proxy fills info with the reason when it cannot build forms; an empty or Nothing
        ' list shows that reason and adds nothing to the export.
        Dim forms As List(Of LiteForm) = dmProxy.GetLiteForms(Me.Name, info)

        If forms Is Nothing OrElse forms.Count = 0 Then
            MessageBox.Show(My.Resources.msg_UnableToExportToLite & ControlChars.NewLine & ControlChars.NewLine & info, My.Resources.Title_Information, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        dmLiteManager.AddToExport(forms)

    End Sub
    Public Function TabRowsCount(ByVal locationRow As DataRow) As Integer Implements SyreRa.EDGE.Data.IProxyTable.TabRowsCount
        Return dmProxy.TabRowsCount(locationRow)
    End Function
    Public Function HasSPMRows(ByVal locationRow As DataRow) As Boolean Implements SyreRa.EDGE.Data.IProxyTable.HasSPMRows
        Return dmProxy.HasSPMRows(locationRow)
    End Function
    Public Function TabInError(ByVal locationRow As DataRow) As Boolean Implements SyreRa.EDGE.Data.IProxyTable.TabInError
        ' The row-error test from IgnoreErrorsDialog is installed before each check, so the proxy
        ' judges rows with it.
        dmProxy.TabHasError = AddressOf EDGE_Configuration.Forms.IgnoreErrorsDialog.RowHasError
        Dim modelHasError = dmProxy.TabInError(locationRow)

        ' With no row errors and the ErrorIfSPM option on, the location still counts as in error
        ' if it has spm rows. For example, clean rows with two spm rows give True.
        If (Not modelHasError AndAlso OptionsEdge.GetInstance().ErrorIfSPM) Then
            Return Me.HasSPMRows(locationRow)
        End If

        Return modelHasError
    End Function
    Public Sub ColumnChooser() Implements ICustomGridForm.ColumnChooser
        dmProxy.ColumnChooser()
    End Sub
    Public Sub ExcelCopy() Implements ICustomGridForm.ExcelCopy
        dmProxy.ExcelCopy()
    End Sub
    Public Sub ExcelPaste() Implements ICustomGridForm.ExcelPaste
        dmProxy.ExcelPaste()
    End Sub
    Public Sub ExcelUndo() Implements ICustomGridForm.ExcelUndo
        dmProxy.ExcelUndo()
    End Sub
    Public Sub Filter() Implements ICustomGridForm.Filter
        dmProxy.FilteringOnOff()
    End Sub
    ''' <summary>
    ''' Copies the selected rows and pastes them straight back; RowCopyPasteLocation differs only by
    ''' passing True to PasteRows.
    ''' </summary>
    Public Sub RowCopyPaste() Implements ICustomGridForm.RowCopyPaste
        dmProxy.CopyRows()
        dmProxy.PasteRows(False)
    End Sub
    Public Sub RowCopyPasteLocation() Implements ICustomGridForm.RowCopyPasteLocation
        dmProxy.CopyRows()
        dmProxy.PasteRows(True)
    End Sub
    Public Sub SelectAll() Implements ICustomGridForm.SelectAll
        dmProxy.SelectRows(RowSelectionMode.All)
    End Sub
    Public Sub SelectInvert() Implements ICustomGridForm.SelectInvert
        dmProxy.SelectRows(RowSelectionMode.Invert)
    End Sub
    Public Sub SelectNone() Implements ICustomGridForm.SelectNone
        dmProxy.SelectRows(RowSelectionMode.None)
    End Sub
    Public Sub RefreshAll() Implements ICustomGridForm.RefreshAll
        dmProxy.RefreshTable(True)
    End Sub
    Public Sub RefreshSelected() Implements ICustomGridForm.RefreshSelected
        dmProxy.RefreshRows()
    End Sub
    Public Sub AutoFill() Implements ICustomGridForm.AutoFill
        dmProxy.AutoFill()
    End Sub
    Public Function LoadEDD() As Boolean Implements ICustomFileForm.LoadEDD
        ' LoadEDD and SaveEDD log any exception and report it as False instead of passing it on.
        Try
            BaseFormMenu.loadEdd()
            Return True
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Return False
        End Try
    End Function

    Public Function SaveEDD() As Boolean Implements ICustomFileForm.SaveEDD
        Try
            BaseFormMenu.saveEdd()
            Return True
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Return False
        End Try
    End Function

    Public Sub MaxRestore() Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomEditForm.MaxRestore
        BaseFormMenu.MaxRestore()
    End Sub

    Private Sub Print_Impl() Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomViewForm.Print
        dmProxy.Print()
    End Sub

    Public Sub ToggleView(ByVal DisplayMode As SyreRa.EDGE.Enums.DataDisplayMode) Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomViewForm.ToggleView
        dmProxy.DisplayDataAs(DisplayMode)
    End Sub
    Public Sub AttachFile() Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomFileForm.AttachFile
        dmProxy.AttachFile()
    End Sub
    Public Function currentTask() As String Implements ICustomAttachmentsForm.currentTask
        ' The current task comes from the shared task chooser in Main.
        Dim tComponent As IApplicationComponentTaskChooser = Main.GetInstance().GetTaskChooser()
        Return tComponent.GetTaskCode()
    End Function
    Public Function currentLocation() As String Implements ICustomAttachmentsForm.currentLocation
        Dim tComponent As IApplicationComponentLocationChooser = Main.GetInstance().GetLocationChooser()
        Dim tSelected As List(Of DataRow) = tComponent.GetSelectedLocations()
        ' Takes sys_loc_code of the first selected location, or an empty string when none is
        ' selected.
        If tSelected.Count > 0 Then
            currentLocation = CStr(tSelected(0)("sys_loc_code"))
        Else
            currentLocation = ""
        End If
    End Function
    Public Function currentDate() As String Implements ICustomAttachmentsForm.currentDate
        ' Eight digits in year-month-day order, used in attachment file names.
        currentDate = Now.ToString("yyyyMMdd")
    End Function
    Public Sub AttachVoice() Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomFileForm.AttachVoice
        Dim dataRowLocation As DataRow = Nothing
        Dim dataRowFile As DataRow = Nothing
        ' Attaches only when the proxy supplies attachment rows. The file name joins location,
        ' task and date with underscores and is cleaned by PhotoManager.CleanFileName; for
        ' location L1 and task T2 it starts as L1_T2_ followed by the date, then gets .mp3.
        If dmProxy.GetAttachmentData(dataRowLocation, dataRowFile, False) Then
            BaseFormMenu.AttachVoice(Me.FileTool, dmFormat, dataRowLocation, dataRowFile, PhotoManager.CleanFileName(currentLocation() + "_" + currentTask() + "_" + currentDate()) + ".mp3")
        End If
    End Sub
    Public Sub AttachSketch() Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomFileForm.AttachSketch
        Dim dataRowLocation As DataRow = Nothing
        Dim dataRowFile As DataRow = Nothing
        If dmProxy.GetAttachmentData(dataRowLocation, dataRowFile, False) Then
            ' The sketch is requested at 640 by 480 with an empty string for the fifth argument.
            BaseFormMenu.AttachSketch(Me.FileTool, dmFormat, dataRowLocation, "", 640, 480)
        End If
    End Sub

    Public Function SelectLocation() As Boolean Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomNavigateForm.SelectLocation
        Try
            ' Errors while selecting a location are logged and returned as False.
            BaseFormMenu.SelectLocation(Me)
            Return True
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Return False
        End Try
    End Function

    Public Function AddRecord() As Boolean Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomGridForm.AddRecord
        Try
            ' New activity rows are built from the selected locations, the current task code and
            ' the chosen activity type; any failure is logged and returned as False.
            dmProxy.AddRows_Master_Activity(SyreRa.EDGE.Forms.Main.GetInstance().GetLocationChooser().GetSelectedLocations(), SyreRa.EDGE.Forms.Main.GetInstance().GetTaskChooser().GetTaskCode(), CStr(Me.ddlActivityType.Value))
            Return True
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Return False
        End Try
    End Function
    Public Function DelRecord() As Boolean Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomGridForm.DelRecord
        Try
            dmProxy.RemoveRows()
            Return True
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Return False
        End Try
    End Function
    Public Overrides Sub UpdateMenu()
        ' Refreshes the proxy menu items, the Configuration_Options tool and the file tool, which
        ' uses dmFormat.
        BaseFormMenu.UpdateProxyMenu(Me)
        BaseFormMenu.UpdateFormOptionsTool(ToolBarManager.Tools("Configuration_Options"))
        BaseFormMenu.UpdateFileTool(ToolBarManager, dmFormat, dmProxy)
    End Sub
    Public Sub AttachPhoto() Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomFileForm.AttachPhoto
        Dim dataRowLocation As DataRow = Nothing
        Dim dataRowFile As DataRow = Nothing
        ' As with voice, a photo is attached only when attachment rows exist; the active control
        ' is passed along with an empty string.
        If dmProxy.GetAttachmentData(dataRowLocation, dataRowFile, False) Then
            BaseFormMenu.AttachPhoto(Me.FileTool, dmFormat, dataRowLocation, Me.ActiveControl, "")
        End If
    End Sub
    Public Sub PrintConfig() Implements SyreRa.EDGE.BaseForms.Interfaces.ICustomViewForm.PrintConfig
        BaseFormMenu.PrintConfig(Me)
    End Sub
End Class
End Namespace
