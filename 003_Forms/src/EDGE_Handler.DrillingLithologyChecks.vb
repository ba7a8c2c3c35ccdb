' Reacts to grid edits and cell-button clicks, fills file metadata into a bound row, and supplies
' row predicates that test whether particular columns exist and hold a value. A cell-button click
' picks a file, writes its bare name into the cell and hands the full path and the row's DataRow
' to PopulatedFileFields, which sets file_type, file_date, a fresh EDGE_rowID and content.
' GetEndDepth derives a layer's end depth from the next deeper start depth in the same borehole,
' falling back to the location's total depth. The conditional_* predicates share state with
' isPopulatedDrillParam and isPopulateddownhole: they set a flag that those two functions return,
' so the conditionals for a row must run before the flag is read.
Imports System.Text
Imports System.IO
Imports SyreRa.EDP
Imports SyreRa.Registration
Imports log4net

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region "declarations"

#End Region

''' <summary>
''' When any of the five datum columns changes, AfterCellUpdate is called again on the same row's
''' datum_start_date cell, so that cell's update handling also runs after an edit to one of these
''' related columns.
''' </summary>
Private Sub Well_Refresh(ByVal sender As System.Object, ByVal e As Object, ByVal edp As Object)
    ' The key is lowercased once, so the names compared below must be written in lowercase to
    ' match.
    Dim columnKey As Object = e.Cell.Column.Key.ToLower()
    If (columnKey = "datum_value" OrElse columnKey = "datum_unit" OrElse columnKey = "step_or_linear" OrElse columnKey = "datum_collection_method_code" OrElse columnKey = "datum_desc") Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells("datum_start_date"))
    End If
End Sub

''' <summary>
''' An edit to material triggers the update handling of the same row's End_Depth cell; the column
''' test is on the lowercased key, while the cell is fetched by its own key "End_Depth".
''' </summary>
Private Sub Lithology_field_geo_Refresh(ByVal sender As System.Object, ByVal e As Object, ByVal edp As Object)
    If e.Cell.Column.Key.ToLower() = "material" Then
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells("End_Depth"))
    End If
End Sub

''' <summary>
''' Same pattern for this table: a change to material_type triggers the update handling of the
''' end_depth cell.
''' </summary>
Private Sub Lithology_v1_Refresh(ByVal sender As System.Object, ByVal e As Object, ByVal edp As Object)
    If e.Cell.Column.Key.ToLower() = "material_type" Then
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells("end_depth"))
    End If
End Sub

''' <summary>
''' Opens a file picker from a cell button; the cell gets only the file name, while the full path
''' goes to PopulatedFileFields, which needs it to test existence and read the creation time.
''' </summary>
Public Overrides Sub Grid_ClickCellButton(ByVal sender As System.Object, ByVal e As Object, ByVal edp As Object)
    Dim openFileDialog As New OpenFileDialog
    openFileDialog.Title = "Select File"
    ' With no FilterIndex set, the first entry, all files, is the filter shown when the dialog
    ' opens.
    openFileDialog.Filter = "All Files (*.*)|*.*|PDF Files (*.pdf)|*.pdf|Image Files (*.jpg; *jpeg; *.bmp; *.png; *.gif)|*.jpg; *.jpeg; *.bmp; *.png; *.gif"
    ' Only Cancel is treated as no selection; every other dialog result proceeds with FileName.
    If Not openFileDialog.ShowDialog() = DialogResult.Cancel Then
        e.Cell.Value = System.IO.Path.GetFileName(openFileDialog.FileName)
        ' ListObject.Row reaches the DataRow behind the grid row, so the extra file columns are
        ' written to the data and not through grid cells.
        PopulatedFileFields(e.Cell.Row.ListObject.Row, openFileDialog.FileName)
    End If
End Sub


#Region "file handling"
    ''' <summary>
    ''' The row must have file_type, file_date and content columns, because they are indexed
    ''' directly. For an existing file all three are filled and a new row ID is set; for a missing
    ''' path, an empty one included, the three are cleared to DBNull and EDGE_rowID is left as it
    ''' was.
    ''' </summary>
    Public Sub PopulatedFileFields(ByVal fileRow As System.Data.DataRow, ByVal filename As String)
        If System.IO.File.Exists(filename) Then
            ' The file_type column definition of Files_v1 decides the stored type. Without a
            ' lookup, the raw extension is stored; for example "report.pdf" stores ".pdf", with
            ' the leading dot and the original letter case.
            Dim type As EddColumn = Files_v1.Columns("file_type")
            If type.Lookup Is Nothing Then
                fileRow("file_type") = System.IO.Path.GetExtension(filename)
            Else
                ' The extension, dot included, is the search key. When several lookup rows match,
                ' the first one wins, and its file_type value replaces the raw extension.
                Dim rows() = type.Lookup.FindRows(System.IO.Path.GetExtension(filename))
                If rows.Length > 0 Then
                    fileRow("file_type") = rows(0)("file_type")
                Else
                    fileRow("file_type") = System.IO.Path.GetExtension(filename)
                End If
            End If
            ' The creation time is used, not the last-write time, and it is in local time.
            fileRow("file_date") = System.IO.File.GetCreationTime(filename)

            ' A new ID is generated each time a file is attached, so picking a file again for the
            ' same row also replaces its EDGE_rowID.
            SetRowID(fileRow)
            ' The stream is opened before the Try, so a file that cannot be opened for reading
            ' raises an exception to the caller, not a logged error. Once the stream is open, the
            ' Finally block closes it.
            Dim fs As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)
            Try
                'set the data to string so mustang can read it
                Dim uni As UnicodeEncoding = New UnicodeEncoding
                ' content does not hold the file's bytes. It holds Base64 of the UTF-16
                ' little-endian bytes of "edp.file::" plus the full path. For "C:\a.pdf" the text
                ' is 18 characters, which gives 36 bytes and 48 Base64 characters.
                fileRow("content") = Convert.ToBase64String(uni.GetBytes("edp.file::" & filename))
            Catch ex As Exception
                ' A failure here is only logged, and the file_type, file_date and EDGE_rowID
                ' values set above stay in the row.
                _Log.Error(ex.Message, ex)
            Finally
                fs.Close()
            End Try
        Else
            ' Clearing all three keeps metadata from an earlier file from staying on the row after
            ' the path stops pointing at an existing file.
            fileRow("file_type") = DBNull.Value
            fileRow("file_date") = DBNull.Value
            fileRow("content") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Builds "1-", the machine's ComputerId, "-", and the current local time in ticks. Two calls
    ''' on one machine that read the same clock value return the same string.
    ''' </summary>
    Public Shared Function GetNewID() As String
        Return "1-" & MachineInfo.ComputerId().ToString & "-" & DateTime.Now.Ticks.ToString
    End Function 'GetNewID

    ''' <summary>
    ''' A table without an EDGE_rowID column is left untouched, so the method can be called for any
    ''' row.
    ''' </summary>
    Public Sub SetRowID(ByRef row As System.Data.DataRow)
        'eliminate conflicts
        If (row.Table.Columns.Contains("EDGE_rowID")) Then
            row("EDGE_rowID") = EDGE_Handler.GetNewID()
        End If
    End Sub

#End Region

#Region "validation"
    ''' <summary>
    ''' check the water level depth if null
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns>true if populated</returns>
    Public Function CheckWaterLevel(ByVal eddRow As System.Data.DataRow) As Boolean
        ' Unlike the Contains-guarded checks further down, this check and the single-column checks
        ' that follow index the column directly, so a table without that column raises an
        ' exception instead of returning False.
        Return Not eddRow.IsNull("water_level_depth")
    End Function

    ''' <summary>
    ''' check the purge volume depth if null
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns>true if populated</returns>
    Public Function CheckPurgeVolumn(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("purge_vol")
    End Function

    ''' <summary>
    ''' check if any condition in the groups
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns>true if populated</returns>
    Public Function IsPopulatedType(ByVal eddRow As System.Data.DataRow) As Boolean
        ' Each IsPopulated* function tests exactly one column for DBNull; none of them combines
        ' several conditions.
        Return Not eddRow.Item("ContaminationType") Is DBNull.Value
    End Function

    ''' <summary>
    ''' check if any condition in the groups
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns>true if populated</returns>
    Public Function IsPopulatedSmell(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.Item("ContaminationSmell") Is DBNull.Value
    End Function

    ''' <summary>
    ''' check if any condition in the groups
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns>true if populated</returns>
    Public Function IsPopulatedVisual(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.Item("ContaminationVisual") Is DBNull.Value
    End Function

    ''' <summary>
    ''' check if any condition in the groups
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns>true if populated</returns>
    Public Function IsPopulatedHumidity(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.Item("Humidity") Is DBNull.Value
    End Function

    ''' <summary>
    ''' check if any condition in the groups
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns>true if populated</returns>
    Public Function IsPopulatedPID(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.Item("PID") Is DBNull.Value
    End Function

    ''' <summary>
    ''' check if any condition in the groups
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns>true if populated</returns>
    Public Function IsPopulatedLEL(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.Item("LEL") Is DBNull.Value
    End Function

    ''' <summary>
    ''' Same DBNull test on inner_diameter, which must exist in the row's table.
    ''' </summary>
    Public Function IsPopulatedInner(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.Item("inner_diameter") Is DBNull.Value
    End Function
    ''' <summary>
    ''' Or is not short-circuiting, so all twelve checks run every time. The result is True when any
    ''' of the twelve columns both exists and holds a value; a table that has none of them gives
    ''' False.
    ''' </summary>
    Public Function IsPopulateLithology(ByVal eddRow As System.Data.DataRow) As Boolean
        If IsClassifications(eddRow) Or Ismaterial(eddRow) Or Isgeounit1(eddRow) Or Isgeounit2(eddRow) Or IsCustom1(eddRow) Or IsCustom2(eddRow) Or IsCustom3(eddRow) Or IsCustom4(eddRow) Or IsCustom5(eddRow) Or Isremark_2(eddRow) Or Isconsolidated(eddRow) Or IsObservation(eddRow) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns "" when the material, sys_loc_code or start depth of the row is null. Otherwise it
    ''' returns the smallest start depth in tableName that is greater than this row's, among rows of
    ''' the same borehole that have a material; if there is none, it returns Location_v1's
    ''' total_depth. For example, with layers starting at 0, 1.5 and 3, the row at 1.5 gets "3", and
    ''' the row at 3 gets the total depth.
    ''' </summary>
    Public Function GetEndDepth(ByVal eddRow As System.Data.DataRow, ByVal tableName As String, ByVal materialCol As String, ByVal startDepthCol As String) As String
        If eddRow.IsNull(materialCol) Then
            Return ""
        End If

        If eddRow.IsNull("sys_loc_code") OrElse eddRow.IsNull(startDepthCol) Then
            Return ""
        End If

        Dim Material As String = CType(eddRow.Item(materialCol), String)
        Dim boreholeName As String = CType(eddRow.Item("sys_loc_code"), String)
        ' This row's start depth goes through CType, which throws when the value cannot be
        ' converted; the other rows' start depths are parsed with TryParse below.
        Dim startDepth As Decimal = CType(eddRow.Item(startDepthCol), Decimal)
        ' Doubling single quotes keeps a borehole code such as O'Neil valid inside the Select
        ' filter, and brackets allow column names with special characters. Rows without a material
        ' are left out, so they never mark the end of a layer.
        Dim foundRows() As DataRow = Efd.Tables(tableName).Select(String.Format("sys_loc_code = '{0}' and [{1}] is not null", boreholeName.Replace("'", "''"), materialCol))
        If foundRows.Length > 0 Then
            Dim depthsAfterStart As New List(Of Decimal)
            For Each depthRow As DataRow In foundRows
                Dim depth As Decimal
                ' Only strictly greater depths count, so the row itself is skipped and two layers
                ' with the same start share the next deeper start. Start depths that are empty or
                ' do not parse as Decimal in the current culture are ignored.
                If Decimal.TryParse(depthRow.Item(startDepthCol).ToString, depth) AndAlso depth > startDepth Then
                    depthsAfterStart.Add(depth)
                End If
            Next
            If depthsAfterStart.Count > 0 Then
                ' Min is a Decimal, and converting it to String uses the current culture's
                ' formatting.
                Return CType(depthsAfterStart.Min(), String)
            End If
        End If

        'if there is another material record we will not get here, we get here if this is the greatest start depth for this borehole
        Dim locRows() As DataRow = Efd.Tables("Location_v1").Select(String.Format("sys_loc_code = '{0}'", boreholeName.Replace("'", "''")))
        ' Only the first location row with this code is used; with no row, or a null total_depth,
        ' the result is "".
        If locRows.Length > 0 Then
            If Not locRows(0).IsNull("total_depth") Then
                Return CType(locRows(0)("total_depth"), String)
            End If
            Return ""
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The Contains guard lets the same predicate serve tables that lack the column: a missing
    ''' column counts as not populated, and no exception is raised.
    ''' </summary>
    Public Function IsClassifications(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("Classifications") Then
            Return Not eddRow.IsNull("Classifications")
        Else
            Return False
        End If
    End Function
    Public Function Ismaterial(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("material") Then
            Return Not eddRow.IsNull("material")
        Else
            Return False
        End If
    End Function
    Public Function Isgeounit1(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("geo_unit_code_1") Then
            Return Not eddRow.IsNull("geo_unit_code_1")
        Else
            Return False
        End If
    End Function
    Public Function Isgeounit2(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("geo_unit_code_2") Then
            Return Not eddRow.IsNull("geo_unit_code_2")
        Else
            Return False
        End If
    End Function
    Public Function IsCustom1(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("custom_field_1") Then
            Return Not eddRow.IsNull("custom_field_1")
        Else
            Return False
        End If
    End Function
    Public Function IsCustom2(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("custom_field_2") Then
            Return Not eddRow.IsNull("custom_field_2")
        Else
            Return False
        End If
    End Function
    Public Function IsCustom3(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("custom_field_3") Then
            Return Not eddRow.IsNull("custom_field_3")
        Else
            Return False
        End If
    End Function
    Public Function IsCustom4(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("custom_field_4") Then
            Return Not eddRow.IsNull("custom_field_4")
        Else
            Return False
        End If
    End Function
    Public Function IsCustom5(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("custom_field_5") Then
            Return Not eddRow.IsNull("custom_field_5")
        Else
            Return False
        End If
    End Function
    Public Function Isremark_2(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("remark_2") Then
            Return Not eddRow.IsNull("remark_2")
        Else
            Return False
        End If
    End Function
    Public Function Isconsolidated(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("consolidated_yn") Then
            Return Not eddRow.IsNull("consolidated_yn")
        Else
            Return False
        End If
    End Function
    Public Function IsObservation(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("Observation") Then
            Return Not eddRow.IsNull("Observation")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The shared flag isPopulatedSampleParamBool is set as soon as the column exists, even when
    ''' the value is null. The flag records that the table carries the column, while the return
    ''' value reports the value itself. Each of the six sample predicates sets it the same way.
    ''' </summary>
    Function IsGeoSampleBlowCount1(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount1") Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("blowcount1")
        Else
            Return False
        End If
    End Function
    Function IsGeoSampleBlowCount2(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount2") Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("blowcount2")
        Else
            Return False
        End If
    End Function
    Function IsGeoSampleBlowCount3(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount3") Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("blowcount3")
        Else
            Return False
        End If
    End Function
    Function IsGeoSampleBlowCount4(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount4") Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("blowcount4")
        Else
            Return False
        End If
    End Function
    Function IsGeoSamplePercentRecovery(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("percent_recovery") Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("percent_recovery")
        Else
            Return False
        End If
    End Function
    Function IsGeoSampleRecoveryLength(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("recovery_length") Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("recovery_length")
        Else
            Return False
        End If
    End Function

#End Region

#Region "dt_drill_param"

    ''' <summary>
    ''' eddRow is ignored; the result is the flag that the conditional_dt_drill_parameter_*
    ''' functions set. It is False until one of them has run with its column present and map_param
    ''' equal to "dt_drill_parameter". None of the methods here reset it, so once it is True it
    ''' stays True for later rows.
    ''' </summary>
    Function isPopulatedDrillParam(ByVal eddRow As DataRow) As Boolean
        Return isPopulatedDrillParamBool
    End Function


    ''' <summary>
    ''' The nineteen drill-parameter conditionals each pair one column with the "dt_drill_parameter"
    ''' mode. They cover downforce, hammer, blowcount1 to 4, percent_recovery, recovery_length,
    ''' param_1 to param_10 and PID. And evaluates both sides. The flag is set whenever the column
    ''' exists and the mode matches, whether or not the value is null.
    ''' </summary>
    Function conditional_dt_drill_parameter_1(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("downforce") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("downforce")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_2(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("hammer") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("hammer")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_3(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount1") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("blowcount1")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_4(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount2") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("blowcount2")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_5(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount3") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("blowcount3")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_6(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount4") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("blowcount4")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_7(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("percent_recovery") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("percent_recovery")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_8(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("recovery_length") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("recovery_length")
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Conditionals 9 to 18 map one to one onto param_1 through param_10.
    ''' </summary>
    Function conditional_dt_drill_parameter_9(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_1") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_1")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_10(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_2") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_2")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_11(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_3") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_3")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_12(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_4") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_4")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_13(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_5") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_5")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_14(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_6") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_6")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_15(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_7") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_7")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_16(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_8") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_8")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_17(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_9") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_9")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_drill_parameter_18(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_10") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("param_10")
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' PID is also checked by IsPopulatedPID, but only this version depends on map_param and sets
    ''' the drill-parameter flag.
    ''' </summary>
    Function conditional_dt_drill_parameter_19(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("PID") And map_param = "dt_drill_parameter" Then
            isPopulatedDrillParamBool = True
            Return Not eddRow.IsNull("PID")
        Else
            Return False
        End If
    End Function

#End Region

#Region "dt_downhole_point_data"

    ''' <summary>
    ''' Works like isPopulatedDrillParam, but returns a separate flag, so the drill-parameter and
    ''' downhole modes are tracked independently.
    ''' </summary>
    Function isPopulateddownhole(ByVal eddRow As DataRow) As Boolean
        Return isPopulateddownholeBool
    End Function

    ''' <summary>
    ''' The five downhole conditionals cover downforce, hammer and blowcount1 to 3, and apply only
    ''' when map_param is "dt_downhole_point_data". Like the drill-parameter set, they raise the
    ''' flag whenever the column exists, even when the value is null.
    ''' </summary>
    Function conditional_dt_downhole_point_data_1(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("downforce") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("downforce")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_downhole_point_data_2(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("hammer") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("hammer")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_downhole_point_data_3(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount1") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("blowcount1")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_downhole_point_data_4(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount2") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("blowcount2")
        Else
            Return False
        End If
    End Function
    Function conditional_dt_downhole_point_data_5(ByVal eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount3") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("blowcount3")
        Else
            Return False
        End If
    End Function
#End Region

#Region "dt_sample_param"


#End Region

End Class
