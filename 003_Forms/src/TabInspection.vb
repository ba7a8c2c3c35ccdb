' Implements the "Activities" tab, which shows inspection rows of the opened EDD together with
' planned (spm) activities in an Infragistics grid, all through one DataTableProxyMulti. The
' constructor sets the proxy's column mappings, visible columns and completeness checks, and hooks
' the grid menu so chosen locations become new rows. The host calls the ITabForm handlers: opening
' a format fills the activity type dropdown, opening an EDD enables the panel and closing it
' disables the panel again. Each handler hands on to the proxy. Picking a value in the dropdown
' filters the master rows by activity type.
Imports Syrera.EDP
Imports Syrera.EDP.EdmLib
Imports Syrera.Diagnostics
Imports Syrera.EDGE
Imports Syrera.EDGE.Forms

Partial Public Class TabInspection
    Implements ITabForm, ITabFormDataStatus

    Public Shared ReadOnly TAB_NAME As String = "Activities"

    ''' <summary>
    ''' Created in the constructor and used by every handler; each ITabForm and ITabFormDataStatus
    ''' member hands its work to this proxy.
    ''' </summary>
    Private dmProxy As Syrera.EDGE.Data.DataTableProxyMulti

    Public Sub New()
        InitializeComponent()

        Me.dmProxy = New Syrera.EDGE.Data.DataTableProxyMulti
        With Me.dmProxy
            .TableNameMaster = FormatInfoEQEDD.Table_Inspection
            .TableSpm = Syrera.EDGE.Data.DataTableProxyMulti.SpmTables.LOCATION_INSPECTION_V2
            .TableSpmActivityType = Nothing

            'master (EDD) to spm
            .AddMappingMaster("sys_loc_code", "sys_loc_code")
            ' The second names (parameter_code, task_code, parameter_unit) are the ones shown as
            ' master columns below, so each pair links an spm column to the EDD column it fills.
            .AddMappingMaster("activity_code", "parameter_code")
            .AddMappingMaster("scheduled_task_code", "task_code")
            .AddMappingMaster("unit", "parameter_unit")


            .ShowColumnMaster("sys_loc_code", GetType(String), "Location", True)
            .ShowColumnMaster_RefValue("sys_loc_code", "Location Name", FormatInfoEQEDD.TABLE_Location, FormatInfoEQEDD.FIELD_LocationNameKey)
            .ShowColumnMaster("measurement_date", GetType(DateTime), "Date", False)
            .ShowColumnMaster("parameter_code", GetType(String), "Inspection Items", True)
            ' Cell setup for the value column is taken per row from that row's parameter_code.
            .ShowColumnMaster_DynamicColumn("parameter_value", "Value", New ProxyColumnConfigurator_LocationParameterValue("parameter_code"), False)
            .ShowColumnMaster("parameter_unit", GetType(String), "Unit", False)
            .ShowColumnMaster("remark", GetType(String), "Sampler/Remark", False)

            ' Rows missing location, date or value count as incomplete.
            .AddCompletnessCheckAll("sys_loc_code")
            .AddCompletnessCheckAll("measurement_date")
            .AddCompletnessCheckAll("parameter_value")
        End With

        Me.UcGridMenu1.AssignProxyMulti(Me.dmProxy)
        ' The menu raises GridMenuAction for this action, so the handler below handles it rather
        ' than the menu itself.
        Me.UcGridMenu1.RaiseEventFor(ucGridMenu.GridMenuActions.AddSelectedLocations)

        AddHandler Me.UcGridMenu1.GridMenuAction, AddressOf Handler_GridMenu_MenuAction
    End Sub

    Private Sub Handler_GridMenu_MenuAction(ByVal sender As Object, ByVal action As ucGridMenu.GridMenuActions)
        Select Case action
            Case ucGridMenu.GridMenuActions.AddSelectedLocations
                ' New rows use the locations from the location chooser, the current task code and
                ' the chosen activity type, which may be Nothing when the blank item is selected.
                Me.dmProxy.AddRows_Master_Activity(Main.GetInstance().GetLocationChooser().GetSelectedLocations(), Main.GetInstance().GetTaskChooser().GetTaskCode(), Me.ddlActivityType.Value)
        End Select
    End Sub
#Region "Form event handlers"
    Private Sub TabInspection_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Binds the proxy to the grid once the form loads; grid_InitializeLayout then runs on that
        ' layout.
        Me.dmProxy.AssignUltraGrid(Me.grid, Me)
    End Sub

#End Region

#Region "Grid event handlers"

    Private Sub grid_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grid.InitializeLayout
        ' Turns parameter_code into a dropdown of rt_location_param_type codes with their
        ' descriptions.
        Me.dmProxy.AddDropDown_FromTable("parameter_code", "rt_location_param_type", "param_code", "param_desc", False)

        'restrict the sort to location and activity order, 
        'since the detailed sort is done in the db
        With grid.DisplayLayout.Bands(0)
            .SortedColumns.Clear()
            ' Keys follow the proxy's "source|table|column" naming; the Exists checks skip a sort
            ' column the layout lacks instead of throwing. The False argument sorts ascending.
            If .Columns.Exists("master|LocationParameter_v1|sys_loc_code") Then
                .SortedColumns.Add("master|LocationParameter_v1|sys_loc_code", False)
            End If
            If .Columns.Exists("spm|activity_order") Then
                .SortedColumns.Add("spm|activity_order", False)
            End If
        End With
    End Sub
    Private Sub UltraComboEditor1_ValueChanged(sender As Object, e As EventArgs) Handles ddlActivityType.ValueChanged

        ' With spm data the filter uses the spm activity_type; otherwise it matches the EDD's own
        ' activity_type column against a one-item list.
        If Me.dmProxy.HasSpmData() Then
            Me.dmProxy.FilterMasterTable_SPM("activity_type", Me.ddlActivityType.Value)
        Else
            Dim filterDisplayValue As New List(Of Object)
            filterDisplayValue.Add(Me.ddlActivityType.Value)
            Me.dmProxy.FilterMasterTable_Master("activity_type", filterDisplayValue, True)
        End If

    End Sub

#End Region

#Region "ITabFormDataStatus Members"

    Sub EvaluateErrorCounter(ByVal tabRows As List(Of System.Data.DataRow), ByRef countErrors As Integer) Implements ITabFormDataStatus.EvaluateErrorCounter
        ' The counters are ByRef, so the proxy adds to the caller's running totals.
        Me.dmProxy.EvaluateErrorCounter(tabRows, countErrors)
    End Sub

    Sub EvaluateRowCounters(ByVal tabRows As List(Of System.Data.DataRow), ByRef countSpm As Integer, ByRef countSpmEdd As Integer, ByRef countEddAdHoc As Integer) Implements ITabFormDataStatus.EvaluateRowCounters
        Me.dmProxy.EvaluateRowCounters(tabRows, countSpm, countSpmEdd, countEddAdHoc)
    End Sub

    Function GetTabDataRows(ByVal tasks As System.Collections.Generic.List(Of Syrera.EDGE.Task), ByVal locationRow As System.Data.DataRow) As System.Collections.Generic.List(Of System.Data.DataRow) Implements ITabFormDataStatus.GetTabDataRows
        Return Me.dmProxy.GetTabDataRows(tasks, locationRow)
    End Function

#End Region

#Region "ITabForm Members"

    Sub Handler_AfterFormatOpened(ByVal sender As Object, ByVal e As EventArgsFormat) Implements ITabForm.Handler_AfterFormatOpened
        Try
            ' Clearing first keeps a reopened format from duplicating items.
            Me.ddlActivityType.Items.Clear()
            Dim dtRtGroup As DataTable = e.Format.Rvf.Tables("rt_group")
            ' Only spm_activity groups become items, keyed by group_code and labelled with
            ' group_desc, or with the code when the description is DBNull or cannot be read.
            Dim drRows As DataRow() = dtRtGroup.Select("group_type='spm_activity'")
            Dim dr As DataRow, objValue As Object, objText As Object
            For Each dr In drRows
                objValue = dr("group_code")
                objText = dr("group_desc")
                Try
                    If objText IsNot DBNull.Value Then
                        Me.ddlActivityType.Items.Add(objValue, objText)
                    Else
                        Me.ddlActivityType.Items.Add(objValue, objValue)
                    End If
                Catch ex As Exception
                    Me.ddlActivityType.Items.Add(objValue, objValue)
                End Try
            Next
            ' The blank item goes last, so the list holds every activity plus one empty choice.
            Me.ddlActivityType.Items.Add(Nothing, Nothing)
            Me.ddlActivityType.Visible = True
            Me.lblActivityTypeNA.Visible = False
        Catch ex As Exception
            Me.ddlActivityType.Visible = False
            Me.lblActivityTypeNA.Visible = True

        End Try
        Me.dmProxy.Handler_AfterFormatOpened(sender, e)
    End Sub

    Sub Handler_BeforeEddOpen(ByVal sender As Object, ByVal e As EventArgsEdd) Implements ITabForm.Handler_BeforeEddOpen
        Me.dmProxy.Handler_BeforeEddOpened(sender, e)
    End Sub

    Sub Handler_AfterEddOpen(ByVal sender As Object, ByVal e As EventArgsEdd) Implements ITabForm.Handler_AfterEddOpen
        Dim t1 As Long = DateTime.Now.Ticks
        Me.dmProxy.Handler_AfterEddOpened(sender, e)
        Me.Enabled = True
        ' A count of 2 means one real activity plus the blank item, so that activity is
        ' preselected, which raises ValueChanged and filters the grid.
        If Me.ddlActivityType.Items.Count = 2 Then
            Me.ddlActivityType.SelectedIndex = 0
        End If
        ' Ticks are 100 ns, so dividing by 10,000,000 yields seconds, matching the message; e.g.
        ' 25,000,000 ticks gives 2.5, printed "2.50".
        Dim durationMillisecs As Double = (DateTime.Now.Ticks - t1) / 10000000
        With Main.GetInstance.GetIntelligentBar()
            .AddLine(String.Format("Tab {0} processed {1} rows in {2} s", Me.Name, Me.dmProxy.Rows.Count, durationMillisecs.ToString("N2")))
        End With
    End Sub
    Sub Handler_AfterEddClosed(ByVal sender As Object, ByVal e As EventArgsEdd) Implements ITabForm.Handler_AfterEddClosed
        ' The panel stays disabled until the next EDD opens.
        Me.Enabled = False
    End Sub

    ''' <summary>
    ''' No action is needed before saving.
    ''' </summary>
    Sub Handler_BeforeEddSave(ByVal sender As Object, ByVal e As EventArgsEdd) Implements ITabForm.Handler_BeforeEddSave
    End Sub

    Sub Handler_AfterTabSelected(ByVal sender As Object, ByVal selectedTab As ITabForm) Implements ITabForm.Handler_AfterTabSelected
        ' Every tab gets this notification; only the tab that was selected passes it to its proxy.
        If Me Is selectedTab Then
            Me.dmProxy.Handler_AfterParentTabSelected(sender)
        End If
    End Sub

    Sub Handler_AfterLocationFilterChanged(ByVal sender As Object, ByVal e As EventArgsLocationFilter) Implements ITabForm.Handler_AfterLocationFilterChanged
        Me.dmProxy.Handler_AfterLocationFilterChanged(sender, e)
    End Sub

    Sub Handler_AfterLocationSelected(ByVal sender As Object, ByVal locationChooser As IApplicationComponentLocationChooser) Implements ITabForm.Handler_AfterLocationSelected
        Me.dmProxy.Handler_AfterLocationSelected(sender, locationChooser)
    End Sub

    Sub Handler_AfterTaskFilterChanged(ByVal sender As Object, ByVal e As EventArgsTaskFilter) Implements ITabForm.Handler_AfterTaskFilterChanged
        Me.dmProxy.Handler_AfterTaskFilterChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Maps to panelContainer, so turning a tab off disables its contents while the form itself
    ''' stays enabled.
    ''' </summary>
    Property Enabled() As Boolean Implements ITabForm.Enabled
        Get
            Return Me.panelContainer.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.panelContainer.Enabled = value
        End Set
    End Property

    ReadOnly Property Form() As System.Windows.Forms.Form Implements ITabForm.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Returns TAB_NAME, so Me.Name in the timing message reads "Activities".
    ''' </summary>
    ReadOnly Property Name() As String Implements ITabForm.Name
        Get
            Return TAB_NAME
        End Get
    End Property

    Function GetToolTip() As System.Windows.Forms.ToolTip Implements ITabForm.GetToolTip
        Return Me.toolTip
    End Function


    Sub Print() Implements ITabForm.Print
        ' The proxy prints the grid contents.
        Me.dmProxy.Print()
    End Sub

#End Region


End Class
