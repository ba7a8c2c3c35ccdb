' Maps this EDD format to its tables, tabs, columns and file rows, and builds the tab forms, grid
' handlers and chain-of-custody ids that the shared editor asks for. Most members return one of
' the shared name constants declared below, or build a tab form around a proxy whose columns they
' list. PrepareForSignAndSubmit shows a dialog and then trims the EDD in place, following one of
' three paths: by chain of custody, by location, or by task. The two shared grid handlers pass
' state through shared WIZARD fields. BeforeCellActivate must record the old location and depth
' before AfterCellUpdate can copy an edit to the lithology rows that share them.
Imports SyreRa.Common
Imports SyreRa.EDGE.Data
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDP

Namespace SyreRa.EDGE
Partial Public Class FormatInfo
    Inherits FormatInfoEQEDD
    Implements IFormatInfoGeo
    Implements IFormatInfoFile
    Implements IFormatInfoSensorDataReceiver
    Implements IFormatInfoTabProvider
    Implements IFormatInfoCOCGeneration


#Region "Field Constants"

    ''' <summary>
    ''' Shared instance returned by GetInstance. The constructor also writes it, so it always points
    ''' at the most recently constructed FormatInfo.
    ''' </summary>
    Private Shared INSTANCE As FormatInfo


    ''' <summary>
    ''' WIZARD_Column, WIZARD_Location and WIZARD_Depth are set by
    ''' Handler_GridWithClassification_BeforeCellActivate when a location or depth cell is entered.
    ''' They hold the column and the row's key values from before the edit.
    ''' Handler_GridWithClassification_AfterCellUpdate reads them to find the lithology rows to
    ''' update.
    ''' </summary>
    Private Shared WIZARD_Column As DataColumn
    ''' <summary>
    ''' Location value of the activated row, captured before the user changes it.
    ''' </summary>
    Private Shared WIZARD_Location As Object
    ''' <summary>
    ''' Depth value of the activated row, captured before the user changes it.
    ''' </summary>
    Private Shared WIZARD_Depth As Object

#End Region


#Region "Table and Tab Constants"

    ''' <summary>
    ''' Tab names below are matched against tabName in CreateITabForm and listed by GetTabOrder and
    ''' GetITabNames. Several are also EDD table names, so a tab and its table share one string.
    ''' </summary>
    Public Shared TAB_NAME_Home As String = "Home"
    Public Shared TAB_NAME_LOCATION As String = "Location"
    Public Shared TAB_NAME_LOCATION_FILES As String = "Location Files"
    Public Shared TAB_NAME_ACTIVITIES_FORM As String = "ActivityForm"
    Public Shared TAB_NAME_FIELD_SAMPLE_FORM As String = "FieldSampleForm"

    ''' <summary>
    ''' Of the names in this group, only TAB_NAME_GEO_SAMPLE_SPECIMEN has a case in CreateITabForm.
    ''' This constant has no Shared type, so it is an Object holding a string.
    ''' </summary>
    Public Shared TAB_NAME_GEO_GA As String = "Groundwater_Abandonment"
    Public Shared TAB_NAME_GEO_SAMPLE_SPECIMEN = "Geo Sample-Specimen"
    Public Shared TAB_NAME_Injection As String = "Injection Process Data"
    Public Shared TAB_NAME_Drill_Parameter As String = "Drill Parameter"
    Public Shared TAB_NAME_SpeciesSample As String = "Species Sample"
    Public Shared TAB_NAME_Calibration As String = "Equipment Calibration"
    Public Shared TAB_NAME_Lithology As String = "Lithology Field"
    Public Shared TAB_NAME_History As String = "History: DTW"
    Public Shared TAB_NAME_HistoryFieldResults As String = "History: FieldResults"

    ''' <summary>
    ''' Same string as TABLE_Equipment. GetDefaultTables leaves that table out so that this name is
    ''' not listed twice by GetITabNames.
    ''' </summary>
    Public Shared TAB_NAME_Equipment As String = "Equipment_v1"

    ''' <summary>
    ''' These four names are tab identifiers created directly in CreateITabForm rather than derived
    ''' from a table name.
    ''' </summary>
    Public Shared TAB_NAME_WellConstruction As String = "TabWellConstruction"
    Public Shared TAB_NAME_Inspection As String = "TabInspection"
    Public Shared TAB_NAME_FieldLogger As String = "field_logger_data"

    ''' <summary>
    ''' These SPM activity and field-sample tab names are appended at the end of GetITabNames.
    ''' </summary>
    Public Shared TAB_NAME_ACTIVITYSPM_PURGE As String = "TabActivitySPM_Purge"
    Public Shared TAB_NAME_ACTIVITYSPM_WATERLEVEL As String = "TabActivitySPM_WaterLevel"
    Public Shared TAB_NAME_FIELD_SAMPLES As String = "TabFieldSamples"
    Public Shared TAB_NAME_FIELD_SAMPLES_2 As String = "TabFieldSamples2"

    ' v1
    Private Shared TABLE_Files As String = "Files_v1"

    ''' <summary>
    ''' Geo table names are returned by the IFormatInfoGeo getters and are left out of the generic
    ''' tab list in GetDefaultTables.
    ''' </summary>
    Public Shared TABLE_Geo_Groundwater As String = "Groundwater_Abandonment_geo"


    ''' <summary>
    ''' Not referenced by any code in this class.
    ''' </summary>
    Public Shared TABLE_Geo_Abandon As String = "Abandonment_Field_geo"
    Public Shared TABLE_Geo_Sample As String = "Sample_field_geo"
    Public Shared TABLE_Geo_SampleSpecimen As String = "Specimen_Field_geo"
    Public Shared TABLE_Geo_Lithology As String = "Lithology_field_geo"
    Public Shared TABLE_Geo_LithologyComponent As String = "Lithology_component_geo"

    ' v1



    Public Shared TABLE_Injection As String = "Injection_Pumping"
    ''' <summary>
    ''' Calibration and its notes table feed TabGenericCalibration together with TABLE_Equipment.
    ''' All three are left out of the generic tab list.
    ''' </summary>
    Public Shared TABLE_Calibration As String = "Equip_Calibration"
    Public Shared TABLE_CalibrationNotes As String = "Equip_Calibration_Notes"
    Public Shared TABLE_WLpurge As String = "WaterLevel_Purge"
    Public Shared TABLE_Drill_Parameter As String = "DrillParameter"
    Public Shared TABLE_SPECIES_SAMPLE As String = "SpeciesSample"
    Public Shared TABLE_FIELD_LOGGER_DATA As String = "field_logger_data"
    Public Shared TABLE_EQUIPMENT_DATA As String = "EquipmentData"


    ''' <summary>
    ''' Checked case-insensitively in GetAddRowsNeedParentRows and GetDefaultTables, so equipment
    ''' rows can be added without a parent and the table never gets a generic tab.
    ''' </summary>
    Public Shared TABLE_Equipment As String = "Equipment_v1"

#End Region


#Region "Field Constants"

    ''' <summary>
    ''' Column that holds the sample matrix class in the species sample table. The species tab shows
    ''' it beside the dynamic sample_matrix_code column.
    ''' </summary>
    Public Shared FIELD_SPECIES_MATRIX_CLASS As String = "sample_class"

    ''' <summary>
    ''' Column names in Files_v1 that GetFileRows and AddFileRow use to tie a file row to its owner
    ''' row. The Files_v1 matching loops in PrepareForSignAndSubmit compare the same columns by
    ''' literal name.
    ''' </summary>
    Private Shared FIELD_FileName As String = "file_name"
    Private Shared FIELD_PlaceCode As String = "place_code"
    Private Shared FIELD_PlaceSubCode As String = "place_subcode"
    Private Shared FIELD_PlaceType As String = "place_type"

    ''' <summary>
    ''' Geo column names returned by the IFormatInfoGeo getters for every table, whatever tableName
    ''' is passed. The grid handlers also use FIELD_Geo_Depth and FIELD_Geo_Classifications.
    ''' </summary>
    Public Shared FIELD_Geo_Classifications As String = "Classifications"
    Public Shared FIELD_Geo_Depth As String = "depth"

    Public Shared FIELD_Geo_Material As String = "material"
    Public Shared FIELD_Geo_ParentSampleNumber As String = "Parent_Smpl_No"
    Public Shared FIELD_Geo_SampleNumber As String = "Smpl_No"
    Public Shared FIELD_Geo_DepthEnd As String = "End_Depth"

#End Region

#Region "Instance"

    ''' <summary>
    ''' Lazily creates the shared instance on first call. After that it returns whatever the last
    ''' constructor call stored.
    ''' </summary>
    Public Shared Function GetInstance() As FormatInfo
        If INSTANCE Is Nothing Then
            INSTANCE = New FormatInfo()
        End If
        Return INSTANCE
    End Function

    ''' <summary>
    ''' Each construction replaces the shared instance, so GetInstance returns this object from now
    ''' on.
    ''' </summary>
    Public Sub New()
        INSTANCE = Me
    End Sub

#End Region

#Region "IFormatInfo Methods"

    ''' <summary>
    ''' Fixed order of the seven leading tabs. Tabs not listed here are not placed by this method.
    ''' </summary>
    Public Overrides Function GetTabOrder() As String()
        Return (New List(Of String) From {TAB_NAME_Home, TAB_NAME_LOCATION, TAB_NAME_WellConstruction, TAB_NAME_Inspection, TAB_NAME_FIELD_SAMPLES, TAB_NAME_FIELD_SAMPLE_FORM, TAB_NAME_ACTIVITIES_FORM}).ToArray()
    End Function

    ''' <summary>
    ''' Builds one Task per distinct task code, first from the task table and then, when
    ''' includeSpmTasks is true, from the SPM task table. The result is sorted by Task's default
    ''' ordering.
    ''' </summary>
    Public Overrides Function GetTasks(includeSpmTasks As Boolean) As List(Of Task)
        Dim ret As New List(Of Task)

        ' Codes already turned into tasks. It is shared by both loops, so an SPM task whose code
        ' matches a regular task is dropped and the first row for a code wins.
        Dim taskCodes As New List(Of String)

        'get tasks
        If Format.Edd.Tables.Contains(TABLE_Task) Then
            ' Select() with no filter returns the table's current rows.
            For Each row As DataRow In Format.Edd.Tables(TABLE_Task).Select()
                ' ignore comment line
                If Format.Edd.IsCommentRow(row) Then Continue For
                ' Task rows with no code are skipped, and so are SPM rows below.
                If row.IsNull(GetTaskCodeKey) Then Continue For
                'ignore duplicates
                If taskCodes.Contains(row(GetTaskCodeKey)) Then Continue For
                taskCodes.Add(row(GetTaskCodeKey))

                ' Each Task is built from its own EDD row and this format info, so its fields come
                ' from that row.
                Dim task As New Task(row, Me)
                ret.Add(task)
            Next
        End If

        'get spm tasks
        If includeSpmTasks Then
            ' SPM tasks are read only when the table exists, and they use their own code column
            ' key, GetSPMTaskColKey.
            If Format.Edd.Tables.Contains(TABLE_TaskSPM) Then
                For Each dr As DataRow In Format.Edd.Tables(TABLE_TaskSPM).Rows
                    ' ignore comment line
                    If Format.Edd.IsCommentRow(dr) Then Continue For

                    ' SPM rows with no code are skipped before the duplicate check, so no empty
                    ' code is ever added.
                    If dr.IsNull(GetSPMTaskColKey) Then Continue For
                    Dim code As Object = dr(GetSPMTaskColKey)
                    'ignore duplicates
                    If taskCodes.Contains(code) Then Continue For
                    taskCodes.Add(code)

                    Dim task As New Task(dr, Me)
                    ret.Add(task)
                Next
            End If
        End If

        ' Sorting after both loops mixes regular and SPM tasks into one ordered list.
        ret.Sort()
        Return ret
    End Function

    Public Overrides Sub Handler_AfterFormatOpened(ByVal sender As Object, ByVal e As EventArgsFormat)

    End Sub

    ''' <summary>
    ''' Allows the format info class to prepare the EDD for sign and submit. 
    ''' 
    ''' Typically handles filtering the tasks/locations out in the form.
    ''' </summary>
    ''' <returns>True if the prepare actions succeed completely. False if the process is canceled.</returns>
    ''' <remarks></remarks>
    Public Overrides Function PrepareForSignAndSubmit(ByRef edd As EddFormatDefinition, _
                                                      ByRef loadEDP As Boolean _
                                                      ) As Boolean

        ' The dialog decides the path: getChoice picks filtering by chain of custody, by location,
        ' or (for any other value) by task. Every path edits edd in place, and this method returns
        ' False only when the dialog is cancelled.
        Dim prepareForm As New SyreRa.EDGE.Forms.SignSubmitPrepare(Me)
        Dim names As New List(Of DataRow)
        Dim removeloc As New List(Of String)
        Dim removetask As New List(Of String)
        ' fileTemp gathers the Files_v1 rows to keep: form snapshots plus the files attached to
        ' every owner row that survives filtering. Files_v1 rows matching none of them are deleted
        ' at the end of the COC and location paths.
        Dim fileTemp As New List(Of DataRow)
        If prepareForm.ShowDialog(SyreRa.EDGE.Forms.Main.GetInstance) = DialogResult.Cancel Then
            prepareForm.Dispose()
            Return False
        End If
        loadEDP = prepareForm.LoadEDP

        ' Runs on every path before filtering. Non-comment bottle rows with an empty or null
        ' chain_of_custody are deleted; DBNull.ToString gives an empty string. The loop walks
        ' backwards because Delete on a newly added row removes it from Rows at once, which would
        ' shift any later index.
        For i = edd.Tables("ContractMagSPM_Bottles").Rows.Count - 1 To 0 Step -1
            If edd.Tables("ContractMagSPM_Bottles").Rows(i).Item("chain_of_custody").ToString().Equals(String.Empty) AndAlso Not edd.IsCommentRow(edd.Tables("ContractMagSPM_Bottles").Rows(i)) Then
                edd.Tables("ContractMagSPM_Bottles").Rows(i).Delete()
            End If
        Next
        'remove unselected coc data
        If prepareForm.getChoice = "SelectCoc" Then

            ' photo modifications
            fileTemp.AddRange(edd.Tables("Files_v1").Select("place_subcode = 'FormSnapshot'"))

            ' Selected COC ids are upper-cased here so that the later sample, location and task
            ' sets are compared in one case.
            Dim filteredCoc As List(Of String) = New List(Of String)()
            For Each item As Object In prepareForm.FilteredCocs
                Dim dri As DataRowView = TryCast(item, DataRowView)
                If dri IsNot Nothing Then
                    filteredCoc.Add(dri.Row("chain_of_custody").ToString().ToUpper())
                End If

            Next
            Dim coc_data As New List(Of DataRow)
            Dim coc_location As New List(Of String)
            Dim coc_task As New List(Of String)
            Dim sampleTable As New DataTable
            Dim coc_sampleid As New List(Of String)

            ' Each of these four tables keeps only its comment rows and the rows whose
            ' chain_of_custody is one of the selected ids. An empty selection leaves only comment
            ' rows.
            FilterCocName("COC_v1", edd, filteredCoc)
            FilterCocName("SampleCOCSPM_v1", edd, filteredCoc)
            FilterCocName("ContractMagSPM_Bottles", edd, filteredCoc)
            FilterCocName("coc_analysis", edd, filteredCoc)

            ' Called after the COC tables are filtered, so it sees only the selected chains of
            ' custody.
            CreateCOCAnalysisSection(edd, filteredCoc)
            ' Quotes in an id are doubled for the Select filter. For example, O'NEIL becomes
            ' chain_of_custody = 'O''NEIL'.
            For Each eachCoc In filteredCoc
                coc_data.AddRange(edd.Tables("SampleCOCSPM_v1").Select(String.Format("chain_of_custody = '{0}'", eachCoc.Replace("'", "''"))))
            Next
            ' Collects the distinct, upper-cased sample codes linked to the kept COCs. These
            ' decide which field samples and field results survive.
            For Each d As DataRow In coc_data
                Dim item As String = CType(d.Item("sys_sample_code"), String)
                If Not coc_sampleid.Contains(item.ToUpper) Then
                    coc_sampleid.Add(item.ToUpper)
                End If
            Next

            ' Backward walk over field samples. Non-comment rows with a sample code outside the
            ' COC set are deleted, and rows with a null code are kept. Kept rows add their
            ' location and task codes to the sets used next, and their attached files to fileTemp.
            For i = edd.Tables("FieldSample_v1").Rows.Count - 1 To 0 Step -1
                Dim id As Object = edd.Tables("FieldSample_v1").Rows(i).Item("sys_sample_code")
                If Not id.Equals(DBNull.Value) AndAlso Not edd.IsCommentRow(edd.Tables("FieldSample_v1").Rows(i)) Then
                    If Not coc_sampleid.Contains(id.ToUpper) Then
                        edd.Tables("FieldSample_v1").Rows(i).Delete()
                    Else
                        ' Upper-cased so that the Location_v1 and Task_v1 passes below, which
                        ' upper-case their own codes, match regardless of case.
                        Dim location As String = CType(edd.Tables("FieldSample_v1").Rows(i).Item("sys_loc_code"), String)
                        If Not coc_location.Contains(location.ToUpper) Then
                            coc_location.Add(location.ToUpper)
                        End If
                        Dim task As String = CType(edd.Tables("FieldSample_v1").Rows(i).Item("task_code"), String)
                        If Not coc_task.Contains(task.ToUpper) Then
                            coc_task.Add(task.ToUpper)
                        End If
                        ' photo modifications, copy snapshot
                        Dim t As DataRow = Format.Config.GetFileAttachementInfo("FieldSample_v1")
                        ' GetFileAttachementInfo returns Nothing when the table has no file
                        ' attachment settings. In that case no files are kept on behalf of these
                        ' rows.
                        If Not t Is Nothing Then
                            Dim rows As DataRow() = Forms.PhotoManager.GetFileRows(Format, edd.Tables("FieldSample_v1").Rows(i), t)
                            If Not rows Is Nothing Then
                                For Each f As DataRow In rows
                                    fileTemp.Add(f)
                                Next
                            End If
                        End If
                    End If
                End If
            Next
            ' Field results follow their sample: a non-comment result is deleted unless its sample
            ' code is one of the COC samples.
            For i = edd.Tables("FieldResults_v1").Rows.Count - 1 To 0 Step -1
                Dim id As Object = edd.Tables("FieldResults_v1").Rows(i).Item("sys_sample_code")
                If Not id.Equals(DBNull.Value) AndAlso Not edd.IsCommentRow(edd.Tables("FieldResults_v1").Rows(i)) Then
                    If Not coc_sampleid.Contains(id.ToUpper) Then
                        edd.Tables("FieldResults_v1").Rows(i).Delete()
                    End If
                End If
            Next


            ' Locations survive only if a kept field sample refers to them, and each surviving
            ' location's files are added to fileTemp.
            For i = edd.Tables("Location_v1").Rows.Count - 1 To 0 Step -1
                If edd.IsCommentRow(edd.Tables("Location_v1").Rows(i)) Then Continue For
                If Not coc_location.Contains(edd.Tables("Location_v1").Rows(i).Item("sys_loc_code").ToString().ToUpper()) Then
                    edd.Tables("Location_v1").Rows(i).Delete()
                Else
                    ' photo modifications, copy snapshot
                    Dim t As DataRow = Format.Config.GetFileAttachementInfo("Location_v1")
                    If Not t Is Nothing Then
                        Dim rows As DataRow() = Forms.PhotoManager.GetFileRows(Format, edd.Tables("Location_v1").Rows(i), t)
                        If Not rows Is Nothing Then
                            For Each f As DataRow In rows
                                fileTemp.Add(f)
                            Next
                        End If
                    End If
                End If
            Next
            ' Tasks survive only if a kept field sample refers to them, and each surviving task's
            ' files are added to fileTemp.
            For i = edd.Tables("Task_v1").Rows.Count - 1 To 0 Step -1
                If edd.IsCommentRow(edd.Tables("Task_v1").Rows(i)) Then Continue For
                If Not coc_task.Contains(edd.Tables("Task_v1").Rows(i).Item("task_code").ToString().ToUpper()) Then
                    edd.Tables("Task_v1").Rows.Item(i).Delete()
                Else
                    ' photo modifications, copy snapshot
                    Dim t As DataRow = Format.Config.GetFileAttachementInfo("Task_v1")
                    If Not t Is Nothing Then
                        Dim rows As DataRow() = Forms.PhotoManager.GetFileRows(Format, edd.Tables("Task_v1").Rows(i), t)
                        If Not rows Is Nothing Then
                            For Each f As DataRow In rows
                                fileTemp.Add(f)
                            Next
                        End If
                    End If
                End If
            Next

            ' A Files_v1 row is kept when some fileTemp row has the same file_name, place_code and
            ' place_type. For example, a.jpg at place MW-1 of type Location survives only if a
            ' kept row holds exactly those three values.
            For i = edd.Tables("Files_v1").Rows.Count - 1 To 0 Step -1
                ' paren stays True, meaning delete, until a matching fileTemp row is found.
                Dim paren As Boolean = True
                For Each row As DataRow In fileTemp
                    ' Reading Item on a row in the Deleted state throws, and a detached row has no
                    ' values. Both rows are checked before any column is compared.
                    If Not edd.Tables("Files_v1").Rows(i).RowState = DataRowState.Deleted AndAlso Not edd.Tables("Files_v1").Rows(i).RowState = DataRowState.Detached Then
                        If Not row.RowState = DataRowState.Deleted AndAlso Not row.RowState = DataRowState.Detached Then
                            If Not edd.IsCommentRow(edd.Tables("Files_v1").Rows(i)) Then
                                If row.Item("file_name").Equals(edd.Tables("Files_v1").Rows(i).Item("file_name")) Then
                                    If row.Item("place_code").Equals(edd.Tables("Files_v1").Rows(i).Item("place_code")) Then
                                        If row.Item("place_type").Equals(edd.Tables("Files_v1").Rows(i).Item("place_type")) Then
                                            paren = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' End of modified codes
                If paren = True Then
                    ' Comment rows and rows already deleted or detached are left as they are.
                    If Not edd.Tables("Files_v1").Rows(i).RowState = DataRowState.Deleted AndAlso
                        Not edd.Tables("Files_v1").Rows(i).RowState = DataRowState.Detached Then
                        If Not edd.IsCommentRow(edd.Tables("Files_v1").Rows(i)) Then
                            edd.Tables("Files_v1").Rows(i).Delete()
                        End If
                    End If
                End If
            Next


            ' Runs last, so the COC path ends with only the tables in RemoveTables' keep list.
            RemoveTables(edd)

            'remove unselected location data
        ElseIf prepareForm.getChoice = "SelectLocation" Then
            ' photo modifications, copy snapshot
            fileTemp.AddRange(edd.Tables("Files_v1").Select("place_subcode = 'FormSnapshot'"))

            ' Location codes are kept in their original case. List.Contains compares them exactly,
            ' so a case difference counts as unselected.
            Dim filteredLocations As List(Of String) = New List(Of String)()
            For Each item As Object In prepareForm.FilteredLocations
                Dim dri As DataRowView = TryCast(item, DataRowView)
                If dri IsNot Nothing Then
                    filteredLocations.Add(CType(dri.Row("sys_loc_code"), String))
                End If
            Next

            ' Tables with a sys_loc_code column, plus Files_v1, are filtered row by row. Every
            ' other table is emptied later.
            Dim tablestoclear As New List(Of String)
            Dim tablestodelete As New List(Of String)

            ' Partitioning happens before any change, so the later loops work from fixed name
            ' lists.
            For Each table As DataTable In edd.Tables
                If table.Columns.Contains("sys_loc_code") Then
                    tablestodelete.Add(table.TableName)
                ElseIf table.TableName.Equals("Files_v1") Then
                    tablestodelete.Add(table.TableName)
                Else
                    tablestoclear.Add(table.TableName)
                End If
            Next

            ' Files_v1 is in tablestodelete only so that it is not cleared. Its rows are filtered
            ' by the fileTemp matching further down.
            For Each table As String In tablestodelete
                If Not table.Equals("Files_v1") Then
                    ' Walks backwards so that deleting a newly added row does not shift the rows
                    ' still to be visited.
                    For i = edd.Tables(table).Rows.Count - 1 To 0 Step -1
                        Dim id As Object = edd.Tables(table).Rows(i).Item("sys_loc_code")
                        ' Rows with a null location and comment rows are always kept.
                        If Not id.Equals(DBNull.Value) AndAlso Not edd.IsCommentRow(edd.Tables(table).Rows(i)) Then
                            ' A selected row stays and its attached files are added to fileTemp,
                            ' so the matching step below keeps them.
                            If Not filteredLocations.Contains(id) Then
                                edd.Tables(table).Rows(i).Delete()
                            Else
                                ' photo modifications, copy snapshot
                                Dim t As DataRow = Format.Config.GetFileAttachementInfo(table)
                                If Not t Is Nothing Then
                                    Dim rows As DataRow() = Forms.PhotoManager.GetFileRows(Format, edd.Tables(table).Rows(i), t)
                                    If Not rows Is Nothing Then
                                        For Each f As DataRow In rows
                                            fileTemp.Add(f)
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            ' Same three-column match as the COC path. The guard is folded into one condition, so
            ' deleted, detached and comment rows are neither compared nor deleted.
            For i = edd.Tables("Files_v1").Rows.Count - 1 To 0 Step -1
                Dim paren As Boolean = True
                For Each row As DataRow In fileTemp
                    If Not edd.Tables("Files_v1").Rows(i).RowState = DataRowState.Deleted AndAlso Not edd.Tables("Files_v1").Rows(i).RowState = DataRowState.Detached AndAlso
                    Not edd.IsCommentRow(edd.Tables("Files_v1").Rows(i)) Then
                        If row.Item("file_name").Equals(edd.Tables("Files_v1").Rows(i).Item("file_name")) Then
                            If row.Item("place_code").Equals(edd.Tables("Files_v1").Rows(i).Item("place_code")) Then
                                If row.Item("place_type").Equals(edd.Tables("Files_v1").Rows(i).Item("place_type")) Then
                                    paren = False
                                End If
                            End If
                        End If
                    End If
                Next

                If paren = True Then
                    If Not edd.Tables("Files_v1").Rows(i).RowState = DataRowState.Deleted AndAlso Not edd.Tables("Files_v1").Rows(i).RowState = DataRowState.Detached AndAlso
                    Not edd.IsCommentRow(edd.Tables("Files_v1").Rows(i)) Then
                        edd.Tables("Files_v1").Rows(i).Delete()
                    End If
                End If

            Next

            ' Cleared only after Files_v1 is filtered, so that filtering still has its data.
            For Each table As String In tablestoclear
                edd.Tables(table).Clear()
            Next

            ' DataTableCollection.Remove(String) throws when the name is absent, so this path
            ' relies on every listed table being present. This path also removes COC_v1 and
            ' SampleCOC_v1.
            edd.Tables.Remove("ContractSPM_v1")
            edd.Tables.Remove("PlanSPM_v1")
            edd.Tables.Remove("ActivitySPM_v1")
            edd.Tables.Remove("ContainerSPM_v1")
            edd.Tables.Remove("ResultsSPM_v1")
            edd.Tables.Remove("SampleSPM_v1")
            edd.Tables.Remove("TaskSPM_v1")
            edd.Tables.Remove("COC_v1")
            edd.Tables.Remove("SampleCOC_v1")
            edd.Tables.Remove("ContractMethodSPM_v1")
            edd.Tables.Remove("COC_Historical")
            edd.Tables.Remove("Land_Access_v1")
            edd.Tables.Remove("SPM_Field_Instructions")
            edd.Tables.Remove("Mag_Method")
            edd.Tables.Remove("mag_members_addhoc")
            edd.Tables.Remove("mag_bottles_addhoc")
            edd.Tables.Remove("ContractContainerSPM_v1")
            edd.Tables.Remove("ContractMagSPM_v1")
            edd.Tables.Remove("SampleCOCSPM_v1")

            'remove unselected location data using default
        Else
            ' Parent links for file rows are captured before any deletion, so DeleteOrhpanFileRows
            ' can later tell which file rows lost their parent.
            Dim parent_row_dict As Dictionary(Of DataRow, List(Of DataRow)) =
                             SyreRa.EDGE.FormatInfoEQEDD_FileInfo.GetParentRowDictionary(edd, Me)

            'remove unselected 
            Dim alltasks As List(Of Task) = prepareForm.AllTasks
            ' Task filtering runs only when the dialog offers tasks and at least one is selected.
            ' With an empty selection every task's data stays.
            If Not alltasks Is Nothing AndAlso alltasks.Count > 0 Then
                Dim filteredTasks As List(Of Task) = prepareForm.FilteredTasks
                If Not filteredTasks Is Nothing AndAlso filteredTasks.Count > 0 Then
                    ' Each unselected task deletes its own data, and DeleteOtherTaskRows then
                    ' handles rows that belong to no selected task.
                    For Each t As Task In alltasks
                        If filteredTasks.Contains(t) = False Then
                            t.DeleteTaskData(edd, Me)
                        End If
                    Next

                    Task.DeleteOtherTaskRows(filteredTasks, edd, Me)
                End If
            End If

            ' Delete non activity information rows.
            Helpers.EdpHelper.DeleteUnrelatedNonTaskRows(edd, Me)


            ' Runs after task and non-task deletion, so file rows whose parents were just removed
            ' are deleted as well.
            SyreRa.EDGE.FormatInfoEQEDD_FileInfo.DeleteOrhpanFileRows(parent_row_dict)


            ' The reportable flag is read before the dialog is disposed two lines below.
            If prepareForm.MarkRecentResultsReportable Then
                MarkMostRecentResultAsReportable(Me, edd)
            End If
            ' Setting the form to Nothing keeps the final Dispose check from running a second time
            ' on this path.
            prepareForm.Dispose()
            prepareForm = Nothing

            ' Null value_type in field results becomes ACTUAL. Existing values are left unchanged.
            If edd.Tables.Contains(FormatInfoEQEDD.TABLE_FieldResults) Then
                For Each row As DataRow In edd.Tables(FormatInfoEQEDD.TABLE_FieldResults).Select
                    If row.IsNull("value_type") Then
                        row("value_type") = "ACTUAL"
                    End If
                Next
            End If

            ' Runs after task filtering, so only results that survived are copied into water
            ' levels.
            CopyDtwResultToWaterLevels(Me, edd)

            ' Passes Nothing where the COC path passes its selected ids.
            CreateCOCAnalysisSection(edd, Nothing)

            ' When the config flag is set, location rows whose edge_update_yn is empty, null or
            ' one character are set to N. Longer values are left unchanged: Y becomes N, and an
            ' empty value becomes N.
            Dim locationTable As DataTable = edd.Tables(Format.FormatInfo.GetLocationTableKey)
            'some lab are sensitivity about location name. Just remove all location until EDO issue is fixed.
            If Format.Config.EdpExport_DisableLocationLoading Then
                For Each row As DataRow In locationTable.Rows
                    If (row.Item("edge_update_yn").ToString().Length() <= 1) Then

                        row.Item("edge_update_yn") = "N"
                    End If
                Next
            End If

            ' Same table removals as the location path, except that COC_v1 and SampleCOC_v1 are
            ' kept on this path. Each name must exist, or Remove throws.
            edd.Tables.Remove("ContractSPM_v1")
            edd.Tables.Remove("PlanSPM_v1")
            edd.Tables.Remove("ActivitySPM_v1")
            edd.Tables.Remove("ContainerSPM_v1")
            edd.Tables.Remove("ResultsSPM_v1")
            edd.Tables.Remove("SampleSPM_v1")
            edd.Tables.Remove("TaskSPM_v1")
            edd.Tables.Remove("ContractMethodSPM_v1")
            edd.Tables.Remove("COC_Historical")
            edd.Tables.Remove("Land_Access_v1")
            edd.Tables.Remove("SPM_Field_Instructions")
            edd.Tables.Remove("Mag_Method")
            edd.Tables.Remove("mag_members_addhoc")
            edd.Tables.Remove("mag_bottles_addhoc")
            edd.Tables.Remove("ContractContainerSPM_v1")
            edd.Tables.Remove("ContractMagSPM_v1")
            edd.Tables.Remove("SampleCOCSPM_v1")


        End If
        ' Disposes the dialog on the COC and location paths. The task path has already disposed it
        ' and set it to Nothing.
        If Not prepareForm Is Nothing Then
            prepareForm.Dispose()
        End If
        ' Reached on every path once the dialog was confirmed, so True only means the user did not
        ' cancel.
        Return True
    End Function

#End Region


#Region "IFormatInfo File Functions"

    ' Photos
    Public Function GetTableFile() As String Implements IFormatInfoFile.GetTableFile
        ' Files_v1 is the one table that holds file rows for every owner table.
        Return TABLE_Files
    End Function
    ''' <summary>
    ''' Column read by the Files_v1 matching in PrepareForSignAndSubmit.
    ''' </summary>
    Public Function GetColumnFileName() As String Implements IFormatInfoFile.GetColumnFileName
        Return FIELD_FileName
    End Function

    ''' <summary>
    ''' Delegates to the shared file helper. It passes this object both as format info and as file
    ''' info, together with the place type, code and subcode column names that link a file row to
    ''' eddRow.
    ''' </summary>
    Public Function GetFileRows(ByRef eddRow As DataRow, ByRef infoRow As DataRow) As DataRow() Implements IFormatInfoFile.GetFileRows
        Return SyreRa.EDGE.FormatInfoEQEDD_FileInfo.GetFileRows(eddRow, infoRow, Me, Me, FIELD_PlaceType, FIELD_PlaceCode, FIELD_PlaceSubCode)
    End Function

    ''' <summary>
    ''' Same delegation as GetFileRows, but it creates and returns a new file row linked to eddRow.
    ''' </summary>
    Public Function AddFileRow(ByRef eddRow As DataRow, ByRef infoRow As DataRow) As DataRow Implements IFormatInfoFile.AddFileRow
        Return SyreRa.EDGE.FormatInfoEQEDD_FileInfo.AddFileRow(eddRow, infoRow, Me, Me, FIELD_PlaceType, FIELD_PlaceCode, FIELD_PlaceSubCode)
    End Function


#End Region

#Region "IFormatInfo Geo Functions"

    ''' <summary>
    ''' The geo table getters each return one fixed table name.
    ''' </summary>
    Public Function GetTableGeoGroundwater() As String Implements IFormatInfoGeo.GetTableGeoGroundwater
        Return TABLE_Geo_Groundwater
    End Function

    Public Function GetTableGeoSample() As String Implements IFormatInfoGeo.GetTableGeoSample
        Return TABLE_Geo_Sample
    End Function

    Public Function GetTableGeoSampleSpecimen() As String Implements IFormatInfoGeo.GetTableGeoSampleSpecimen
        Return TABLE_Geo_SampleSpecimen
    End Function

    Public Function GetTableGeoLithology() As String Implements IFormatInfoGeo.GetTableGeoLithology
        Return TABLE_Geo_Lithology
    End Function

    Public Function GetTableGeoLithologyComponent() As String Implements IFormatInfoGeo.GetTableGeoLithologyComponent
        Return TABLE_Geo_LithologyComponent
    End Function

    ''' <summary>
    ''' tableName is ignored: every geo column getter returns the same column name for every table.
    ''' </summary>
    Public Function GetColumnGeoClassification(tableName As String) As String Implements IFormatInfoGeo.GetColumnGeoClassification
        Return FIELD_Geo_Classifications
    End Function

    Public Function GetColumnGeoDepth(tableName As String) As String Implements IFormatInfoGeo.GetColumnGeoDepth
        Return FIELD_Geo_Depth
    End Function


    Public Function GetColumnGeoLithologyMaterial(tableName As String) As String Implements IFormatInfoGeo.GetColumnGeoLithologyMaterial
        Return FIELD_Geo_Material
    End Function

    Public Function GetColumnGeoParentSampleNumber(tableName As String) As String Implements IFormatInfoGeo.GetColumnGeoParentSampleNumber
        Return FIELD_Geo_ParentSampleNumber
    End Function

    Public Function GetColumnGeoSampleNumber(tableName As String) As String Implements IFormatInfoGeo.GetColumnGeoSampleNumber
        Return FIELD_Geo_SampleNumber
    End Function

    ''' <summary>
    ''' Finds specimen rows whose Parent_Smpl_No and depth both equal those of sampleRow. Any
    ''' failure, for example a missing column or CStr on a DBNull value, is logged and gives an
    ''' empty array instead of an exception.
    ''' </summary>
    Public Function GetSampleSpecimens(ByRef sampleRow As DataRow) As DataRow() Implements IFormatInfoGeo.GetSampleSpecimens
        Try
            ' Both values are read from sampleRow itself, using the column names returned for its
            ' table.
            Dim numberFie As String = CStr(sampleRow.Item(GetColumnGeoParentSampleNumber(sampleRow.Table.TableName)))
            Dim numberEd As String = CStr(sampleRow.Item(GetColumnGeoDepth(sampleRow.Table.TableName)))
            ' The specimen table is looked up in sampleRow's own DataSet, so sampleRow must belong
            ' to a table inside a DataSet.
            Dim sampleSpecimens As DataTable = sampleRow.Table.DataSet.Tables(GetTableGeoSampleSpecimen)
            ' Single quotes are doubled so that a value such as 1'A stays one literal in the
            ' Select expression.
            Dim filterText As String = GetColumnGeoParentSampleNumber(sampleSpecimens.TableName) & " = '" & numberFie.Replace("'", "''") & "' " _
                & "AND " & GetColumnGeoDepth(sampleSpecimens.TableName) & " = '" & numberEd.Replace("'", "''") & "'"

            Return sampleSpecimens.Select(filterText)
        Catch ex As Exception
            ' Logged with the exception attached, and then control falls through to the empty
            ' result.
            _Log.Error(ex.Message, ex)
        End Try
        ' Reached only after an exception, because the Try block returns on success.
        Return New DataRow() {}
    End Function

#End Region

#Region "IFormatInfoTabProvider"
    ''' <summary>
    ''' Tab names are derived from the field-group tables, with one derived name removed and the
    ''' dedicated tabs appended. CreateITabForm and CanCreateITabForm accept exactly these names.
    ''' </summary>
    Public Function GetITabNames() As List(Of String) Implements IFormatInfoTabProvider.GetITabNames
        Dim eddTableNames As New List(Of String)
        ' GetDefaultTables already leaves out tables that get a dedicated tab below, such as
        ' equipment and field_logger_data, so those names are not listed twice.
        Dim tables As List(Of DataTable) = GetDefaultTables()
        For Each t In tables

            ' Derived by stripping _v1 and _v2: Task_v1 becomes Task.
            Dim tabName As String = GetTabNameForTable(t)
            eddTableNames.Add(tabName)
        Next
        ' Drops the name a table called DrillParameter would derive. The Drill Parameter tab added
        ' below replaces it, and List.Remove removes only the first match.
        eddTableNames.Remove(TABLE_Drill_Parameter)

        ' Dedicated tabs are appended in this fixed order after the derived ones.
        eddTableNames.Add(TAB_NAME_FieldLogger)
        eddTableNames.Add(TAB_NAME_Equipment)
        eddTableNames.Add(TAB_NAME_History)
        eddTableNames.Add(TAB_NAME_HistoryFieldResults)
        eddTableNames.Add(TAB_NAME_Lithology)
        eddTableNames.Add(TAB_NAME_Calibration)
        eddTableNames.Add(TAB_NAME_Drill_Parameter)
        eddTableNames.Add(TAB_NAME_Injection)
        eddTableNames.Add(TAB_NAME_SpeciesSample)
        eddTableNames.Add(TAB_NAME_LOCATION_FILES)

        eddTableNames.Add(TAB_NAME_ACTIVITYSPM_PURGE)
        eddTableNames.Add(TAB_NAME_ACTIVITYSPM_WATERLEVEL)
        eddTableNames.Add(TAB_NAME_FIELD_SAMPLES)
        eddTableNames.Add(TAB_NAME_FIELD_SAMPLES_2)
        eddTableNames.Add(TAB_NAME_Inspection)
        eddTableNames.Add(TAB_NAME_WellConstruction)
        Return eddTableNames
    End Function

    ''' <summary>
    ''' Dedicated tabs are matched by exact string. Any other name goes to GetTableForTabName, which
    ''' compares case-insensitively. Nothing is returned when no table matches.
    ''' </summary>
    Public Function CreateITabForm(tabName As String) As ITabForm Implements IFormatInfoTabProvider.CreateITabForm
        Dim newObj As ITabForm = Nothing
        ' Select Case on strings compares with the file's Option Compare setting, which is binary
        ' unless set otherwise.
        Select Case tabName
            Case TAB_NAME_FieldLogger
                newObj = New GenericForms.Forms.FieldLoggerDataForm

            Case TAB_NAME_Equipment

                newObj = New GenericForms.Forms.EquipmentDataForm

            Case TAB_NAME_History

                ' The DTW history tab is built with DTW. ShowCurrentData then points it at the
                ' water level table, with measurement_date and water_level_depth as its two
                ' columns.
                newObj = New GenericForms.Forms.TabGenericHistory(TAB_NAME_History, "DTW")
                ' Called only for the DTW history. The FieldResults history tab gets no such call.
                CType(newObj, GenericForms.Forms.TabGenericHistory).ShowCurrentData(SyreRa.EDGE.FormatInfoEQEDD.TABLE_WaterLevel, "measurement_date", "water_level_depth")
            Case TAB_NAME_HistoryFieldResults

                newObj = New GenericForms.Forms.TabGenericHistory(TAB_NAME_HistoryFieldResults, "FieldResults")
            Case TAB_NAME_Lithology

                ' Gets this FormatInfo passed in, and its Name is set to the tab constant.
                newObj = New GenericForms.Forms.TabLithology(Me)
                CType(newObj, GenericForms.Forms.TabLithology).Name = TAB_NAME_Lithology

            Case TAB_NAME_LOCATION_FILES

                newObj = New Forms.TabLocationFiles(TAB_NAME_LOCATION_FILES)


            Case TAB_NAME_Calibration

                ' Calibration combines the equipment, calibration and calibration notes tables
                ' under one tab.
                newObj = New GenericForms.Forms.TabGenericCalibration(TABLE_Equipment, TABLE_Calibration, TABLE_CalibrationNotes, TAB_NAME_Calibration)

            Case TAB_NAME_ACTIVITYSPM_PURGE
                newObj = New TabActivitySPM_Purge

            Case TAB_NAME_ACTIVITYSPM_WATERLEVEL
                newObj = New SyreRa.EDGE.Forms.TabActivitySPM_WaterLevel

            Case TAB_NAME_FIELD_SAMPLES
                newObj = New Global.Forms.TabFieldSamples

            Case TAB_NAME_FIELD_SAMPLES_2
                newObj = New SyreRa.EDGE.Forms.TabFieldSamples2

            Case TAB_NAME_Inspection
                newObj = New Global.Forms.TabInspection

            Case TAB_NAME_WellConstruction
                newObj = New Global.Forms.TabWellConstruction

            Case TAB_NAME_Drill_Parameter
                ' Drill parameters use a multi-table proxy over the activity tables. All master
                ' columns are shown, plus a drill_event column configured by
                ' ProxyColumnConfigurator_DrillEvent.
                newObj = New GenericForms.Forms.TabGenericProxyMulti(TABLE_Drill_Parameter, Data.DataTableProxyMulti.SpmTables.Activity, TAB_NAME_Drill_Parameter)

                ' Both calls go through the proxy of the tab just created, so they must come after
                ' the constructor.
                CType(newObj, SyreRa.EDGE.GenericForms.Forms.TabGenericProxyMulti).GetProxy.ShowColumnMaster_All()
                CType(newObj, SyreRa.EDGE.GenericForms.Forms.TabGenericProxyMulti).GetProxy.ShowColumnMaster_DynamicColumn("drill_event", "drill_event", New ProxyColumnConfigurator_DrillEvent, False)

            Case TAB_NAME_Injection
                ' GetITabForm_Injection has no declared return type, so its result is cast here.
                newObj = CType(GetITabForm_Injection(), ITabForm)
            Case TAB_NAME_SpeciesSample
                newObj = GetITabForm_SpeciesSample()
            Case TAB_NAME_GEO_SAMPLE_SPECIMEN
                newObj = GetITabForm_SampleSpecimen()

            Case Else

                ' Fallback for derived tab names. The table's generic proxy form is built by
                ' GetITabForm_Generic.
                Dim table As DataTable = GetTableForTabName(tabName)
                If table IsNot Nothing Then
                    newObj = GetITabForm_Generic(table)
                End If
        End Select

        ' Nothing when the name matches no dedicated tab and no table.
        Return newObj
    End Function

    ''' <summary>
    ''' Rebuilds the full tab name list on every call, and the match is exact and case-sensitive.
    ''' </summary>
    Public Function CanCreateITabForm(tabName As String) As Boolean Implements IFormatInfoTabProvider.CanCreateITabForm
        Return GetITabNames().Contains(tabName)
    End Function


    ''' <summary>
    ''' Injection tab: a card-view proxy over the injection table. Its columns are declared in
    ''' display order and grouped by four splitters placed at the positions passed below.
    ''' </summary>
    Private Function GetITabForm_Injection()
        Dim tg As New GenericForms.Forms.TabGenericProxyMulti(TABLE_Injection, Data.DataTableProxyMulti.SpmTables.Activity, TAB_NAME_Injection)
        With tg
            ' Card view is set before the columns are declared. The card width is set next.
            .CardView = True
        End With

        ' foreach field
        tg.GetProxy.DefaultWidthForCardView = 250
        ' Columns appear in the order these calls are made.
        tg.GetProxy.ShowColumnMaster("sys_loc_code", GetType(String), My.Resources.LocationID, True)
        tg.GetProxy.ShowColumnMaster("injection_depth", GetType(String), My.Resources.InjectionDepth, False)
        tg.GetProxy.ShowColumnMaster("start_date", GetType(Date), My.Resources.Dates, False)
        tg.GetProxy.ShowColumnMaster("time_flag", GetType(String), My.Resources.TimeFlag, False)
        tg.GetProxy.ShowColumnMaster("duration", GetType(String), My.Resources.Duration, False)

        tg.GetProxy.ShowColumnMaster("pump_pressure", GetType(String), My.Resources.PumpPressure, False)
        tg.GetProxy.ShowColumnMaster("line_pressure_1", GetType(String), My.Resources.LinePressure1, False)
        tg.GetProxy.ShowColumnMaster("line_pressure_2", GetType(String), My.Resources.LinePressure2, False)
        tg.GetProxy.ShowColumnMaster("injection_flow_rate", GetType(String), My.Resources.InjectionFlowRate, False)
        tg.GetProxy.ShowColumnMaster("flow_rate_unit", GetType(String), My.Resources.FlowRateUnit, False)


        tg.GetProxy.ShowColumnMaster("reagent_ph", GetType(String), My.Resources.ReagentPh, False)
        tg.GetProxy.ShowColumnMaster("reagent_temp", GetType(String), My.Resources.ReagentTemp, False)

        tg.GetProxy.ShowColumnMaster("totalizer_volume", GetType(String), My.Resources.TotalizerReading, False)
        tg.GetProxy.ShowColumnMaster("injection_point_volume", GetType(String), My.Resources.InjectionPointVolume, False)
        tg.GetProxy.ShowColumnMaster("volume_unit", GetType(String), My.Resources.VolumeUnit, False)
        tg.GetProxy.ShowColumnMaster("remark", GetType(String), My.Resources.Comments, False)

        ' Splitters are added after all columns are declared, each with a label and a position
        ' argument.
        tg.GetProxy.ShowColumnMaster_Splitter(My.Resources.PressureData, 7)
        tg.GetProxy.ShowColumnMaster_Splitter(My.Resources.FlowRateData, 11)
        tg.GetProxy.ShowColumnMaster_Splitter(My.Resources.ReagentData, 14)
        tg.GetProxy.ShowColumnMaster_Splitter(My.Resources.VolumeData, 17)


        Return tg

    End Function

    ''' <summary>
    ''' Species sample tab: a card-view proxy over the species sample table, whose matrix code
    ''' column is built by the matrix class configurator.
    ''' </summary>
    Private Function GetITabForm_SpeciesSample() As ITabForm
        Dim tg As New GenericForms.Forms.TabGenericProxyMulti(TABLE_SPECIES_SAMPLE, Data.DataTableProxyMulti.SpmTables.Activity, TAB_NAME_SpeciesSample)
        With tg
            .CardView = True
        End With

        ' foreach field
        tg.GetProxy.DefaultWidthForCardView = 200
        tg.GetProxy.ShowColumnMaster("sys_loc_code", GetType(String), My.Resources.LocationID, True)
        tg.GetProxy.ShowColumnMaster("sampler", GetType(String), My.Resources.CollectedBy, False)
        tg.GetProxy.ShowColumnMaster("custom_field_3_ss", GetType(Date), My.Resources.CollectedDate, False)
        tg.GetProxy.ShowColumnMaster("sampling_company_code", GetType(String), My.Resources.ProcessedBy, False)
        tg.GetProxy.ShowColumnMaster("sample_date_ss", GetType(Date), My.Resources.ProcessDate, False)

        tg.GetProxy.ShowColumnMaster("sample_class", GetType(String), My.Resources.SampleMatrixClass, False)
        ' sample_matrix_code is configured by the shared ProxyColumnConfigurator_MatrixClass
        ' instance and declared right after sample_class.
        tg.GetProxy.ShowColumnMaster_DynamicColumn("sample_matrix_code", My.Resources.SampleMatrixCode,
                                                   ProxyColumnConfigurator_MatrixClass.GetInstance, False)

        tg.GetProxy.ShowColumnMaster("custom_field_1", GetType(String), My.Resources.SpeciesName, False)
        tg.GetProxy.ShowColumnMaster("sys_sample_code", GetType(String), My.Resources.SampleID, False)

        tg.GetProxy.ShowColumnMaster("length", GetType(String), My.Resources.TotalLength, False)
        tg.GetProxy.ShowColumnMaster("number", GetType(String), My.Resources.NumberProcessed, False)
        tg.GetProxy.ShowColumnMaster("total_weight", GetType(String), My.Resources.TotalWeight, False)
        tg.GetProxy.ShowColumnMaster("sampling_technique", GetType(String), My.Resources.SampleDesignation, False)
        tg.GetProxy.ShowColumnMaster("filet_weight", GetType(String), My.Resources.FilletWeight, False)
        tg.GetProxy.ShowColumnMaster("ground_filet_weight", GetType(String), My.Resources.GroundFilletWeight, False)
        tg.GetProxy.ShowColumnMaster("offal_weight", GetType(String), My.Resources.OffalWeight, False)
        tg.GetProxy.ShowColumnMaster("lab_weight", GetType(String), My.Resources.LabSampleWeight, False)
        tg.GetProxy.ShowColumnMaster("na2so4_weight", GetType(String), My.Resources.SodiumSulfateWeight, False)
        tg.GetProxy.ShowColumnMaster("sex", GetType(String), My.Resources.SexMF, False)
        tg.GetProxy.ShowColumnMaster("age", GetType(String), My.Resources.Age, False)
        tg.GetProxy.ShowColumnMaster("eggs", GetType(String), My.Resources.Eggs, False)
        tg.GetProxy.ShowColumnMaster("abnormalities", GetType(String), My.Resources.Abnormalities, False)
        tg.GetProxy.ShowColumnMaster("process_method", GetType(String), My.Resources.ProcessMethod, False)
        tg.GetProxy.ShowColumnMaster("sample_delivery_group", GetType(String), My.Resources.SampleDeliveryGroup, False)
        tg.GetProxy.ShowColumnMaster("chain_of_custody", GetType(String), My.Resources.ChainOfCustody, False)

        tg.GetProxy.ShowColumnMaster("lab_company_code", GetType(String), My.Resources.AnalyticalLab, False)
        tg.GetProxy.ShowColumnMaster("sent_to_lab_date_ss", GetType(Date), My.Resources.SentToLabDate, False)
        tg.GetProxy.ShowColumnMaster("sample_receipt_date_ss", GetType(Date), My.Resources.SampleReceiptDate, False)
        tg.GetProxy.ShowColumnMaster("comment", GetType(String), My.Resources.Comments, False)

        tg.GetProxy.ShowColumnMaster("task_code", GetType(String), My.Resources.TaskCode, False)

        ' These four date columns, each declared above as Date, are passed to SeparateDateTimeNot.
        tg.GetProxy.SeparateDateTimeNot("custom_field_3_ss") ' collected_date
        tg.GetProxy.SeparateDateTimeNot("sample_date_ss") ' process_date
        tg.GetProxy.SeparateDateTimeNot("sent_to_lab_date_ss")
        tg.GetProxy.SeparateDateTimeNot("sample_receipt_date_ss")

        Return tg
    End Function
    ''' <summary>
    ''' Geo sample and specimen tab. It gets this FormatInfo, and its two proxies are configured
    ''' separately: samples first, then specimens.
    ''' </summary>
    Private Function GetITabForm_SampleSpecimen() As ITabForm
        ' The sample proxy columns follow. Four SPT blow-count columns use literal captions
        ' instead of resources.
        Dim tg As New GenericForms.Forms.TabFieldSampleSpecimen(Me, TAB_NAME_GEO_SAMPLE_SPECIMEN)

        ' foreach field
        tg.GetProxySample.ShowColumnMaster_Boolean("is_sample", My.Resources.IsSample, Boolean.TrueString, Boolean.FalseString, False)
        tg.GetProxySample.ShowColumnMaster("Smpl_No", GetType(String), My.Resources.SampleNum, False)
        tg.GetProxySample.ShowColumnMaster("Rock_Soil", GetType(String), My.Resources.RockSoil, False)
        tg.GetProxySample.ShowColumnMaster("Type", GetType(String), My.Resources.SamplingMethods, False)
        tg.GetProxySample.ShowColumnMaster("Depth", GetType(String), My.Resources.From, False)
        tg.GetProxySample.ShowColumnMaster("Length", GetType(String), My.Resources.Tos, False)
        tg.GetProxySample.ShowColumnMaster("Blows_1st", GetType(String), "SPT N1", False)
        tg.GetProxySample.ShowColumnMaster("Blows_2nd", GetType(String), "SPT N2", False)
        tg.GetProxySample.ShowColumnMaster("Blows_3rd", GetType(String), "SPT N3", False)
        tg.GetProxySample.ShowColumnMaster("Blows_4th", GetType(String), "SPT N4", False)
        tg.GetProxySample.ShowColumnMaster("RQD_Length", GetType(String), My.Resources.RQDLength, False)
        tg.GetProxySample.ShowColumnMaster("Recovery_Length", GetType(String), My.Resources.Recovery, False)
        tg.GetProxySample.ShowColumnMaster("HP_Field", GetType(String), My.Resources.HP, False)
        tg.GetProxySample.ShowColumnMaster("Classifications", GetType(String), My.Resources.Classifications, True)
        tg.GetProxySample.ShowColumnMaster("Water_Notes", GetType(String), My.Resources.WaterNotes, False)
        tg.GetProxySample.ShowColumnMaster("Notes", GetType(String), My.Resources.DrillerNotes, False)

        ' Set on the specimen proxy only, before any of its columns are declared.
        tg.GetProxySpecimen.PersistColumnOrder = False

        tg.GetProxySpecimen.ShowColumnMaster("Smpl_No", GetType(String), My.Resources.SampleNum, False)
        tg.GetProxySpecimen.ShowColumnMaster("Depth", GetType(String), My.Resources.From, False)
        tg.GetProxySpecimen.ShowColumnMaster("Bottom", GetType(String), My.Resources.Tos, False)
        tg.GetProxySpecimen.ShowColumnMaster("HP_Field", GetType(String), My.Resources.HP, False)
        tg.GetProxySpecimen.ShowColumnMaster("Classifications", GetType(String), My.Resources.Classifications, False)


        Return tg
    End Function
    ''' <summary>
    ''' Generic tab for any table without a dedicated form, using the activity proxy and a tab name
    ''' derived from the table name.
    ''' </summary>
    Private Function GetITabForm_Generic(ByRef table As DataTable) As ITabForm

        Dim tabName As String = GetTabNameForTable(table)
        Dim tg As New GenericForms.Forms.TabGenericProxyMulti(table.TableName, Data.DataTableProxyMulti.SpmTables.Activity, tabName)
        ' Parent-row rule from GetAddRowsNeedParentRows: location and equipment tables never need
        ' one, and other tables need one only if they have a location column.
        tg.GetProxy.AddRowsNeedParentRows = GetAddRowsNeedParentRows(table)

        ' Logger tables are recognised by name prefix after lower-casing, so Solinst_Barologger_x
        ' and solinst_barologger_x both show comment lines.
        If table.TableName.ToLower.StartsWith("landtec") OrElse
            table.TableName.ToLower.StartsWith("in-situ_troll9500") OrElse
            table.TableName.ToLower.StartsWith("live_logger_data") OrElse
            table.TableName.ToLower.StartsWith("solinst_goldlevel") OrElse
            table.TableName.ToLower.StartsWith("solinst_barologger") OrElse
            table.TableName.ToLower.StartsWith("in-situ_leveltroll") OrElse
            table.TableName.ToLower.StartsWith("in-situ_level500") Then

            With tg
                .ShowCommentLines = True

            End With

        End If

        Return tg
    End Function

    ''' <summary>
    ''' Returns False for the location and equipment tables. Otherwise it returns True only when
    ''' some column matches the location column key case-insensitively.
    ''' </summary>
    Private Function GetAddRowsNeedParentRows(ByRef eddTable As EddTable)
        ' Location and equipment are tested before the column scan, so they return False even
        ' though the location table has the location column.
        If String.Compare(eddTable.TableName, TABLE_Location, True) = 0 Then
            Return False
        End If
        If String.Compare(eddTable.TableName, TABLE_Equipment, True) = 0 Then
            Return False
        End If

        ' The first matching column ends the scan. A table with no location column returns False.
        For Each col As DataColumn In eddTable.Columns
            Dim EXPECTED_COL_NAME As String = FIELD_LocationColKey
            If String.Compare(col.ColumnName, EXPECTED_COL_NAME, True) = 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Tables whose Group contains field, in any case, minus the fixed exclusions below. Exclusions
    ''' compare names case-insensitively.
    ''' </summary>
    Private Function GetDefaultTables() As List(Of DataTable)
        Dim ret As New List(Of DataTable)

        For Each table As EddTable In Format.Edd.Tables
            ' Tables outside the field group never get a generic tab.
            If Not table.Group.ToLower.Contains("field") Then
                Continue For
            End If
            ' Calibration, geo, species sample, field logger and equipment are among the
            ' exclusions; they are shown through dedicated tabs instead.
            If String.Compare(table.TableName, TABLE_COC, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_FieldResults, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_FieldSamples, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_WLpurge, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Purge, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_WaterLevel, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Inspection, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Calibration, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_CalibrationNotes, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Geo_Groundwater, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Geo_Sample, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Geo_SampleSpecimen, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Geo_Lithology, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Geo_LithologyComponent, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_SPECIES_SAMPLE, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_FIELD_LOGGER_DATA, True) = 0 Then
                Continue For
            End If
            If String.Compare(table.TableName, TABLE_Equipment, True) = 0 Then
                Continue For
            End If
            ret.Add(table)
        Next

        Return ret
    End Function
    ''' <summary>
    ''' Removes _v1 and _v2 wherever they occur in the name, not only at the end. For example,
    ''' Location_v1 becomes Location.
    ''' </summary>
    Private Function GetTabNameForTable(ByRef table As DataTable) As String
        Return table.TableName.Replace("_v1", "").Replace("_v2", "")
    End Function

    ''' <summary>
    ''' Returns the first table whose derived tab name equals tabName case-insensitively, or
    ''' Nothing. Two tables that differ only by _v1 or _v2 resolve to the first one.
    ''' </summary>
    Private Function GetTableForTabName(ByVal tabName As String) As DataTable
        For Each t As DataTable In Format.Edd.Tables
            Dim name As String = GetTabNameForTable(t)
            If 0 = String.Compare(tabName, name, True) Then
                Return t
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps only the non-comment rows of the named table whose chain_of_custody is in coc, and
    ''' does nothing when the table is absent. An empty coc list deletes every non-comment row.
    ''' </summary>
    Private Sub FilterCocName(ByVal eddTableName As String, ByRef edd As EddFormatDefinition, ByRef coc As List(Of String))
        Dim coc_data As New List(Of DataRow)
        ' A missing table yields Nothing, which the next check skips.
        Dim area As EddTable = edd.Tables(eddTableName)
        If Not area Is Nothing Then
            For Each eachcoc In coc
                coc_data.AddRange(area.Select(String.Format("chain_of_custody = '{0}'", eachcoc.Replace("'", "''"))))
            Next
            ' Walks backwards so that removing added rows does not shift indices still to be
            ' visited.
            For i = area.Rows.Count - 1 To 0 Step -1
                If Not area.IsCommentRow(area.Rows.Item(i)) Then
                    ' Matches are kept as row references, so the comparison uses the same DataRow
                    ' objects that Select returned.
                    If Not coc_data.Contains(area.Rows.Item(i)) Then
                        area.Rows.Item(i).Delete()
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' After COC filtering, drops every table whose name is not in this keep list. Names are
    ''' compared exactly and case-sensitively.
    ''' </summary>
    Private Sub RemoveTables(ByRef edd As EddFormatDefinition)

        Dim tablesToKeep As New List(Of String)
        tablesToKeep.Add("COC_v1")
        tablesToKeep.Add("ContractMagSPM_Bottles")
        tablesToKeep.Add("SampleCOCSPM_v1")
        tablesToKeep.Add("COC_Analysis_v1")
        tablesToKeep.Add("coc_analysis")

        tablesToKeep.Add("Task_v1")
        tablesToKeep.Add("Location_v1")
        tablesToKeep.Add("FieldResults_v1")
        tablesToKeep.Add("FieldSample_v1")
        tablesToKeep.Add("Files_v1")

        ' Walks backwards because each Remove shifts the later tables down by one index.
        For i = edd.Tables.Count - 1 To 0 Step -1
            If Not tablesToKeep.Contains(edd.Tables(i).TableName) Then
                edd.Tables.Remove(edd.Tables(i))
            End If
        Next
    End Sub


#End Region

#Region "Aquirids Grid Handlers"

    ''' <summary>
    ''' Runs before a grid cell is entered. On a location or depth cell it records the column and
    ''' the row's current location and depth in the WIZARD fields. On a classification cell it
    ''' blocks direct editing and opens the geo wizard.
    ''' </summary>
    Public Shared Sub Handler_GridWithClassification_BeforeCellActivate(e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs,
                                                           ByRef proxy As DataTableProxyMulti)

        ' The grid column and row are mapped back to the underlying EDD column and master row.
        Dim col As DataColumn = proxy.GetColumnEdd(e.Cell.Column)
        Dim dataRow As DataRow = proxy.GetEddMasterRow(proxy.GetProxyRow(e.Cell))

        ' Cells with no EDD column are ignored.
        If Not col Is Nothing Then
            ' The location column name comes from the format's FormatInfo and is compared
            ' case-insensitively.
            If col.ColumnName.ToLower() = proxy.GetFormat.FormatInfo.GetLocationColKey().ToLower Then
                WIZARD_Column = col
                WIZARD_Location = dataRow(proxy.GetFormat.FormatInfo.GetLocationColKey)
                WIZARD_Depth = dataRow(FormatInfo.FIELD_Geo_Depth)
            ElseIf col.ColumnName.ToLower() = FormatInfo.FIELD_Geo_Depth.ToLower Then
                ' Depth cells record the same three values. Here the location is read through
                ' FIELD_LocationColKey.
                WIZARD_Column = col
                WIZARD_Location = dataRow(FormatInfo.FIELD_LocationColKey)
                WIZARD_Depth = dataRow(FormatInfo.FIELD_Geo_Depth)
            ElseIf col.ColumnName.ToLower() = FormatInfo.FIELD_Geo_Classifications.ToLower Then
                ' Cancelling activation keeps the classification cell read-only, so it changes
                ' only through the wizard.
                e.Cancel = True

                ' A row with no depth cannot be classified. The user is told so and nothing else
                ' happens.
                If dataRow(FormatInfo.FIELD_Geo_Depth) Is DBNull.Value Then
                    SyreRa.Common.Message.Show(My.Resources.msg_DepthRequired, Message.Type.Information, My.Resources.Title_StartingDepthRequired, _
                                               MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)

                    Exit Sub
                End If
                ' With the wizard turned off in the options, the classification cell simply cannot
                ' be entered.
                If OptionsEdge.GetInstance.EnableGeoWizard Then

                    ' The wizard gets the master row, the format and the shared FormatInfo
                    ' instance.
                    Dim geoWizard As New GeoWizard(dataRow, proxy.GetFormat(), GetInstance())


                    ' Only OK writes the description into the row. The grid is refreshed and the
                    ' wizard disposed whatever the result.
                    If geoWizard.ShowDialog() = DialogResult.OK Then
                        dataRow(col) = geoWizard.GetDescription

                    End If
                    proxy.RefreshRows()
                    geoWizard.Dispose()
                    geoWizard = Nothing
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs after a cell value changes. When the changed column is the one recorded as
    ''' WIZARD_Column, the new value is copied to every lithology and lithology component row that
    ''' still has the old location and depth.
    ''' </summary>
    Public Shared Sub Handler_GridWithClassification_AfterCellUpdate(e As Infragistics.Win.UltraWinGrid.CellEventArgs,
                                                                     ByRef proxy As DataTableProxyMulti)

        Dim col As DataColumn = proxy.GetColumnEdd(e.Cell.Column)
        ' Cells with no EDD column are ignored.
        If col Is Nothing Then Exit Sub
        Dim dataRow As DataRow = proxy.GetEddMasterRow(proxy.GetProxyRow(e.Cell))
        ' Matched against lower-case names, so this relies on the location key and depth constants
        ' being lower case.
        Select Case col.ColumnName.ToLower
            Case FormatInfoEQEDD.FIELD_LocationColKey, FormatInfo.FIELD_Geo_Depth
                ' The reference check ensures that BeforeCellActivate recorded this same column.
                ' Otherwise no rows are touched.
                If col Is WIZARD_Column Then
                    If Not WIZARD_Column Is Nothing Then

                        Dim colName As String = WIZARD_Column.ColumnName
                        Dim value As Object = e.Cell.Value
                        ' Matches on the old values. For example, changing location MW-1 to MW-2
                        ' at depth 5 updates the rows with location MW-1 and depth 5.
                        Dim filter As String = String.Format("{0} = '{1}' AND {2} = '{3}'",
                                                             FormatInfoEQEDD.FIELD_LocationColKey, Convert.ToString(WIZARD_Location).Replace("'", "''"),
                                                            FIELD_Geo_Depth, Convert.ToString(WIZARD_Depth).Replace("'", "''"))


                        ' The edited column is written with the new cell value in each matching
                        ' lithology row.
                        For Each row As DataRow In proxy.GetFormat.Edd.Tables(TABLE_Geo_Lithology).Select(filter)

                            row(colName) = value
                        Next

                        ' Built from the same old values as the first filter, because the
                        ' lithology update does not change WIZARD_Location or WIZARD_Depth.
                        filter = String.Format("{0} = '{1}' AND {2} = '{3}'",
                                                FormatInfoEQEDD.FIELD_LocationColKey, Convert.ToString(WIZARD_Location).Replace("'", "''"),
                                               FIELD_Geo_Depth, Convert.ToString(WIZARD_Depth).Replace("'", "''"))

                        ' Component rows are matched on the same old location and depth.
                        For Each row As DataRow In proxy.GetFormat.Edd.Tables(TABLE_Geo_LithologyComponent).Select(filter)
                            ' A depth edit writes the component's depth column. Any other edit
                            ' writes the column with the same name.
                            If colName.ToLower = FormatInfo.FIELD_Geo_Depth.ToLower Then

                                row(FIELD_Geo_Depth) = value

                            Else
                                row(colName) = value
                            End If
                        Next

                    End If
                End If

        End Select


    End Sub


#End Region

#Region "IFormatInfoCOCGeneration"

    ''' <summary>
    ''' Returns an empty string unless the EDD's custom handler is an EDGE_Handler, which then
    ''' builds the id from the location, lab and sampler.
    ''' </summary>
    Public Function GenerateCOCId(sysLocCode As String, lab As String, sampler As String) As String Implements IFormatInfoCOCGeneration.GenerateCOCId
        Dim cocId As String = String.Empty
        ' The type test guards the TryCast below, so CreateCOCId is never called on Nothing.
        If TypeOf Format.Edd.CustomHandler Is EDGE_Handler Then
            cocId = TryCast(Format.Edd.CustomHandler, EDGE_Handler).CreateCOCId(sysLocCode, lab, sampler)
        End If
        Return cocId
    End Function

    ''' <summary>
    ''' Passes empty strings for location, lab and sampler to the three-argument overload.
    ''' </summary>
    Public Function GenerateCOCId() As String Implements IFormatInfoCOCGeneration.GenerateCOCId
        Return GenerateCOCId(String.Empty, String.Empty, String.Empty)
    End Function

#End Region

End Class
End Namespace
