' Reacts to edits in sample data rows. Validation helpers pair AddError with RemoveError on the
' same column and error code, so each check can set an error and later clear it. Generation
' handlers dispatch on the changed column and the configured schemaID to a schema-specific EDGE_
' routine. SampleCodeGeneration is the central router and passes through only when a custom
' handler exists, pDisableSampleCodeGeneration is False and schemaSPM is not DISABLE. Settings
' such as sampleTypeCodeWarning, sampleDurationWarning and StartEndDepth turn checks on with a "y"
' compared without case. Two read-only properties lazily cache remap lookups in backing fields.
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.EDP.WinForms.UserControls
Imports SyreRa.EDGE.Extra.RemapFunctions.RemapPackages.AnalytePackageHelpers
Imports SyreRa.EDGE.DataAccessObjects
Imports SyreRa.EDGE.BaseForms

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ''' <summary>
    ''' Adds the NST error to the given column when the row's sample_type_code is NST in any case
    ''' and that column holds a value, and removes it otherwise. When sampleTypeCodeWarning is not
    ''' "y" nothing is touched, so an error set earlier stays on the row until the warning is on
    ''' again and the check reruns.
    ''' </summary>
    Private Sub CheckForNST(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal column As String)
        If Me.sampleTypeCodeWarning.ToLower.Equals("y") Then
            ' A row with a null sample type, a type other than NST, or a null value in the checked
            ' column falls to the removal branch.
            If Not e.Row.IsNull("sample_type_code") AndAlso e.Row("sample_type_code").ToString.ToUpper.Equals("NST") AndAlso Not e.Row.IsNull(column) Then
                Me.AddError(e.Row, e.Row.Table.Columns(column), SyreRa.EDP.EddErrors.NSTShouldNotBeReported)
            Else
                Me.RemoveError(e.Row, e.Row.Table.Columns(column), SyreRa.EDP.EddErrors.NSTShouldNotBeReported)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requires fld_qualifier_note when duration lies outside 1320 to 1560 inclusive. For example,
    ''' a duration of 1300 with an empty note gets FLD_QUALIFIER_NOT_IN_RECORD on the note column,
    ''' while 1400, or 1300 with any note text, clears it.
    ''' </summary>
    Private Sub DurationCheck(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' A null duration, or sampleDurationWarning not being "y", skips both branches and leaves
        ' any existing error in place.
        If Not e.Row.IsNull("duration") AndAlso Me.sampleDurationWarning.ToLower.Equals("y") Then
            Dim duration As Double
            ' When the duration text does not parse, duration stays at 0, which is below 1320, so
            ' the row then needs a note.
            Double.TryParse(e.Row("duration").ToString, duration)
            ' A null note reads as an empty string because DBNull.ToString returns String.Empty.
            If (duration < 1320 Or duration > 1560) AndAlso String.IsNullOrEmpty(e.Row("fld_qualifier_note").ToString) Then
                Me.AddError(e.Row, e.Row.Table.Columns("fld_qualifier_note"), SyreRa.EDP.EddErrors.FLD_QUALIFIER_NOT_IN_RECORD)
            Else
                Me.RemoveError(e.Row, e.Row.Table.Columns("fld_qualifier_note"), SyreRa.EDP.EddErrors.FLD_QUALIFIER_NOT_IN_RECORD)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Derives duration in minutes from the start and end dates. For example, start 08:00 and end
    ''' 10:30 on the same day give 150. An end before the start gives a negative value. If either
    ''' date is null or fails to parse, nothing is written and the previous duration stays.
    ''' </summary>
    Private Sub GenerateDuration(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim st, et As Date
        If Not e.Row.IsNull("sample_start_date") AndAlso Not e.Row.IsNull("sample_end_date") AndAlso Date.TryParse(e.Row("sample_start_date"), st) AndAlso Date.TryParse(e.Row("sample_end_date"), et) Then
            ' Assigning to the row raises the table's column-change events again for the duration
            ' column, so handlers on that table see this derived value as a new edit.
            e.Row("duration") = et.Subtract(st).TotalMinutes
        End If
    End Sub

    'Added 20181010 -- added to all the DPs to auto-populate the time for the action task
    Private Sub TaskCodeGeneration(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        ' Does nothing unless Efd has a custom handler attached.
        If Not Me.Efd.CustomHandler Is Nothing Then
            ' The plain and the 24-hour start date columns both lead to the same EDGE_FacDateTime
            ' call with a second argument of 0. Edits made while IsLoading is set, or when IsEdge
            ' is false, are skipped.
            Select Case e.Column.ColumnName.ToLower
                Case "start_date"
                    If Not Me.IsLoading AndAlso Me.IsEdge Then
                        EDGE_FacDateTime(e, 0) 'referencing Task Code Generation
                    End If
                Case "start_date(24hr)"
                    If Not Me.IsLoading AndAlso Me.IsEdge Then EDGE_FacDateTime(e, 0) 'referencing Task Code Generation
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Routes a column change to the sample-code routine that matches schemaID. The
    ''' edge_customsamplecode schema takes its own path. Every other schema goes through the Select
    ''' Case on the changed column, where an unlisted column, or a schemaID not listed under that
    ''' column, does nothing.
    ''' </summary>
    Private Sub SampleCodeGeneration(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        If Not Me.Efd.CustomHandler Is Nothing Then
            ' schemaSPM is upper-cased before the DISABLE and REPLACE comparisons, so any casing
            ' of these values works.
            If Me.pDisableSampleCodeGeneration = False Then
                ' Under edge_customsamplecode, any column except sys_sample_code and
                ' parent_sample_code triggers EDGE_CustomSampleId when one of three things holds:
                ' schemaSPM is REPLACE, sys_sample_code is empty, or no SampleSPM_v1 row carries
                ' that code. Leaving out the two code columns keeps an edit to the code itself
                ' from regenerating it. Single quotes are doubled so that a code containing an
                ' apostrophe stays a valid DataTable.Select literal.
                If schemaSPM.ToUpper <> "DISABLE" Then
                    'First we are going to check if its an edge_customsamplecodegeneration schema
                    If schemaID.ToLower = "edge_customsamplecode" Then
                        'If its the schema then we should make sure that the user is not editing the sys_sample_code (or parent_sample_code) field
                        If Not e.Column.ColumnName.ToLower.Equals("sys_sample_code") AndAlso Not e.Column.ColumnName.ToLower.Equals("parent_sample_code") AndAlso (schemaSPM.ToUpper = "REPLACE" OrElse String.IsNullOrEmpty(e.Row("sys_sample_code").ToString) OrElse Me.Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", e.Row("sys_sample_code").ToString.Replace("'", "''"))).Length = 0) Then
                            'This being the case we're going to call the defined sample ID workflow -- as long as the schemaSPM is not "DISABLE"
                            EDGE_CustomSampleId(e, 0) 'referencing Sample Code Generation

                        End If
                    Else
                        'These meanwhile will be the normal behavior -- updating the sample ID code according to the schema from the SPM field
                        Select Case e.Column.ColumnName.ToLower
                            ' A sample_date edit reaches the widest set of schemas.
                            ' EDGE_LocDateTimeDepth_MN and _MN2 take only the event args, while
                            ' the others here also get a second argument of 0.
                            Case "sample_date"
                                If schemaID.ToLower = "edge_loc" Then
                                    EDGE_Loc(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdate" Then
                                    EDGE_LocDate(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatedepth" Then
                                    EDGE_LocDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_locsdepthedepthdate" Then 'After EDGE 7 there are two more options
                                    EDGE_LocSDepthEDepthDate(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth" Then
                                    EDGE_LocDateMatrixDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type2" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type2(e, 0)
                                ElseIf schemaID.ToLower = "edge_locmatrixdatetype" Then 'After EDGE 7 there are two more options
                                    EDGE_LocMatrixDateType(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatetype" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateType(e, 0)
                                ElseIf schemaID.ToLower = "edge_faclocmatrixdatedepth" Then 'After EDGE 7 there are two more options
                                    EDGE_FacLocMatrixDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn" Then
                                    EDGE_LocDateTimeDepth_MN(e)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn2" Then
                                    EDGE_LocDateTimeDepth_MN2(e)
                                ElseIf schemaID.ToLower = "edge_faclocdate" Then
                                    EDGE_FacLocDate(e, 0)
                                ElseIf schemaID.ToLower = "edge_faclocdatetype" Then
                                    EDGE_FacLocDateType(e, 0)
                                ElseIf schemaID.ToLower = ("EDGE_MatrixDateTimeSampler").ToLower Then
                                    EDGE_MatrixDateTimeSampler(e, 0)
                                ElseIf schemaID.ToLower = "edge_taskdatedepth" Then
                                    EDGE_TaskDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_tasklocdatedepth" Then
                                    EDGE_TaskLocDateDepth(e, 0)
                                End If

                            ' Under sample_type_code, EDGE_LocDateMatrixDepth_Type and _Type2 are
                            ' passed 1 instead of the 0 they get for every other column. The
                            ' remaining schemas here still receive 0.
                            Case "sample_type_code"
                                If schemaID.ToLower = "edge_locdate" Then
                                    EDGE_LocDate(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type(e, 1)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type2" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type2(e, 1)
                                ElseIf schemaID.ToLower = "edge_locmatrixdatetype" Then 'After EDGE 7 there are two more options
                                    EDGE_LocMatrixDateType(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatetype" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateType(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn" Then
                                    EDGE_LocDateTimeDepth_MN(e)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn2" Then
                                    EDGE_LocDateTimeDepth_MN2(e)
                                ElseIf schemaID.ToLower = "edge_faclocmatrixdatedepth" Then
                                    EDGE_FacLocMatrixDateDepth(e, 0)
                                ElseIf schemaID.ToLower = ("EDGE_MatrixDateTimeSampler").ToLower Then
                                    EDGE_MatrixDateTimeSampler(e, 0)
                                ElseIf schemaID.ToLower = "edge_faclocdatetype" Then
                                    EDGE_FacLocDateType(e, 0)
                                End If


                            ' Location edits also reach edge_ifmatrixso_loccountsdepthedepth and
                            ' edge_tasklocdatedepth, but not edge_loc or edge_taskdatedepth. Those
                            ' two regenerate from sample_date, and edge_taskdatedepth also
                            ' regenerates from start_depth and task_code.
                            Case "sys_loc_code"
                                If schemaID.ToLower = "edge_locdate" Then
                                    EDGE_LocDate(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type2" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type2(e, 0)
                                ElseIf schemaID.ToLower = "edge_locmatrixdatetype" Then 'After EDGE 7 there are two more options
                                    EDGE_LocMatrixDateType(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatetype" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateType(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth" Then
                                    EDGE_LocDateMatrixDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_faclocmatrixdatedepth" Then
                                    EDGE_FacLocMatrixDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatedepth" Then
                                    EDGE_LocDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_locsdepthedepthdate" Then 'After EDGE 7 there are two more options
                                    EDGE_LocSDepthEDepthDate(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn" Then
                                    EDGE_LocDateTimeDepth_MN(e)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn2" Then
                                    EDGE_LocDateTimeDepth_MN2(e)
                                ElseIf schemaID.ToLower = "edge_ifmatrixso_loccountsdepthedepth" Then
                                    EDGE_ifMatrixSO_LocCountSDepthEDepth(e)
                                ElseIf schemaID.ToLower = "edge_faclocdate" Then
                                    EDGE_FacLocDate(e, 0)
                                ElseIf schemaID.ToLower = "edge_faclocdatetype" Then
                                    EDGE_FacLocDateType(e, 0)
                                ElseIf schemaID.ToLower = ("EDGE_MatrixDateTimeSampler").ToLower Then
                                    EDGE_MatrixDateTimeSampler(e, 0)
                                ElseIf schemaID.ToLower = "edge_tasklocdatedepth" Then
                                    EDGE_TaskLocDateDepth(e, 0)
                                End If

                            ' filtered_screened edits regenerate the code only when filtered_id is
                            ' "y". With any other value the change leaves the sample code as it
                            ' is.
                            Case "filtered_screened"
                                If filtered_id.ToLower = "y" Then
                                    If schemaID.ToLower = "edge_locdatematrixdepth_type" Then 'After EDGE 7 there are two more options
                                        EDGE_LocDateMatrixDepth_Type(e, 0)
                                    ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type2" Then 'After EDGE 7 there are two more options
                                        EDGE_LocDateMatrixDepth_Type2(e, 0)
                                    ElseIf schemaID.ToLower = "edge_locmatrixdatetype" Then 'After EDGE 7 there are two more options
                                        EDGE_LocMatrixDateType(e, 0)
                                    ElseIf schemaID.ToLower = "edge_locdatematrixdepth" Then
                                        EDGE_LocDateMatrixDepth(e, 0)
                                    ElseIf schemaID.ToLower = "edge_faclocmatrixdatedepth" Then
                                        EDGE_FacLocMatrixDateDepth(e, 0)
                                    ElseIf schemaID.ToLower = "edge_ifmatrixso_loccountsdepthedepth" Then
                                        EDGE_ifMatrixSO_LocCountSDepthEDepth(e)
                                    ElseIf schemaID.ToLower = ("EDGE_MatrixDateTimeSampler").ToLower Then
                                        EDGE_MatrixDateTimeSampler(e, 0)
                                    End If
                                End If

                            ' Routes to the same schemas as the filtered_screened case but with no
                            ' filtered_id gate, so a matrix edit regenerates regardless of that
                            ' setting.
                            Case "sample_matrix_code"

                                If schemaID.ToLower = "edge_locdatematrixdepth_type" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type2" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type2(e, 0)
                                ElseIf schemaID.ToLower = "edge_locmatrixdatetype" Then 'After EDGE 7 there are two more options
                                    EDGE_LocMatrixDateType(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth" Then
                                    EDGE_LocDateMatrixDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_faclocmatrixdatedepth" Then
                                    EDGE_FacLocMatrixDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_ifmatrixso_loccountsdepthedepth" Then
                                    EDGE_ifMatrixSO_LocCountSDepthEDepth(e)
                                ElseIf schemaID.ToLower = ("EDGE_MatrixDateTimeSampler").ToLower Then
                                    EDGE_MatrixDateTimeSampler(e, 0)
                                End If
                            ' start_depth reaches both task schemas and edge_locsdepthedepthdate,
                            ' none of which react to end_depth below.
                            Case "start_depth"
                                'for start depth for example the schema names, which can update the Sample Code
                                If schemaID.ToLower = "edge_locdatematrixdepth_type" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth_type2" Then 'After EDGE 7 there are two more options
                                    EDGE_LocDateMatrixDepth_Type2(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatedepth" Then
                                    EDGE_LocDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_locsdepthedepthdate" Then 'After EDGE 7 there are two more options
                                    EDGE_LocSDepthEDepthDate(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatematrixdepth" Then
                                    EDGE_LocDateMatrixDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_faclocmatrixdatedepth" Then
                                    EDGE_FacLocMatrixDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn" Then
                                    EDGE_LocDateTimeDepth_MN(e)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn2" Then
                                    EDGE_LocDateTimeDepth_MN2(e)
                                ElseIf schemaID.ToLower = "edge_ifmatrixso_loccountsdepthedepth" Then 'This means that the SPM will be updated and the Sample Code as well
                                    EDGE_ifMatrixSO_LocCountSDepthEDepth(e)
                                ElseIf schemaID.ToLower = "edge_taskdatedepth" Then
                                    EDGE_TaskDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_tasklocdatedepth" Then
                                    EDGE_TaskLocDateDepth(e, 0)
                                End If

                            ' Only these three schemas react to end_depth. Other depth schemas
                            ' regenerate on start_depth but leave the code unchanged when only the
                            ' end depth moves.
                            Case "end_depth"
                                'for end depth for example the schema names, which can update the Sample Code
                                If schemaID.ToLower = "edge_faclocmatrixdatedepth" Then 'The entry for "end_depth" 
                                    EDGE_FacLocMatrixDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_ifmatrixso_loccountsdepthedepth" Then 'The entry for "end_depth"
                                    EDGE_ifMatrixSO_LocCountSDepthEDepth(e)
                                ElseIf schemaID.ToLower = "edge_locdatetimedepth_mn2" Then
                                    EDGE_LocDateTimeDepth_MN2(e)
                                End If

                            Case "depth_unit"
                                'Only to be called when updating the unit of measure, depth_unit.
                                If schemaID.ToLower = "edge_ifmatrixso_loccountsdepthedepth" Then
                                    EDGE_ifMatrixSO_LocCountSDepthEDepth(e)
                                End If

                            ' edge_locdatetimedepth_mn2 is the only schema listening to medium.
                            ' The single-argument MN variant does not react to it.
                            Case "medium"
                                'others: medium: 'Only explicit shortcut, which does not depend on another function
                                If schemaID.ToLower = "edge_locdatetimedepth_mn2" Then
                                    EDGE_LocDateTimeDepth_MN2(e)
                                End If

                            ' sampler edits matter only to EDGE_MatrixDateTimeSampler. The other
                            ' schemas ignore this column.
                            Case "sampler"
                                If schemaID.ToLower = "EDGE_MatrixDateTimeSampler".ToLower Then
                                    EDGE_MatrixDateTimeSampler(e, 0)
                                End If

                            ' task_code edits feed the two task schemas, each with a second
                            ' argument of 0.
                            Case "task_code"
                                If schemaID.ToLower = "edge_taskdatedepth" Then
                                    EDGE_TaskDateDepth(e, 0)
                                ElseIf schemaID.ToLower = "edge_tasklocdatedepth" Then
                                    EDGE_TaskLocDateDepth(e, 0)

                                End If

                        End Select
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flags both depth columns when end_depth is numerically less than start_depth, for example
    ''' start 5 and end 3. Equal depths such as 5 and 5 pass. When StartEndDepth is not "Y", the
    ''' method changes nothing at all.
    ''' </summary>
    Private Sub CheckDepthValues(ByVal dataRow As System.Data.DataRow)
        If Me.StartEndDepth.ToUpper = "Y" Then
            Dim sdepth, edepth As Decimal
            ' If either depth is empty or not a decimal, the condition fails and both errors are
            ' removed.
            If Decimal.TryParse(dataRow("start_depth").ToString, sdepth) AndAlso Decimal.TryParse(dataRow("end_depth").ToString, edepth) AndAlso edepth < sdepth Then
                ' The same error code goes on both cells so the conflict shows on each one, and
                ' the removal branch clears both together.
                Me.AddError(dataRow, dataRow.Table.Columns("end_depth"), SyreRa.EDP.EddErrors.ValueMustBeAboveStartDepth)
                Me.AddError(dataRow, dataRow.Table.Columns("start_depth"), SyreRa.EDP.EddErrors.ValueMustBeAboveStartDepth)
            Else
                Me.RemoveError(dataRow, dataRow.Table.Columns("end_depth"), SyreRa.EDP.EddErrors.ValueMustBeAboveStartDepth)
                Me.RemoveError(dataRow, dataRow.Table.Columns("start_depth"), SyreRa.EDP.EddErrors.ValueMustBeAboveStartDepth)
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the edited column receives a non-empty value not in equipmentBlankingSampleTypes,
    ''' clears every equipment_code column in the measurement_equipment rows whose EDGE_parent_rowID
    ''' matches this row's EDGE_rowID.
    ''' </summary>
    Private Sub UpdateSampleEquipment(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' Membership is tested on the lowercased value. Nothing happens if measurement_equipment
        ' is absent from the DataSet or this row has no EDGE_rowID.
        If Not String.IsNullOrEmpty(e.Row(e.Column).ToString) AndAlso Not equipmentBlankingSampleTypes.Contains(e.Row(e.Column).ToString.ToLower) AndAlso e.Row.Table.DataSet.Tables.Contains("measurement_equipment") AndAlso Not String.IsNullOrEmpty(e.Row("EDGE_rowID").ToString) Then
            ' Quotes are doubled so the row id forms a valid filter literal for DataTable.Select.
            Dim dataRows As System.Data.DataRow() = e.Row.Table.DataSet.Tables("measurement_equipment").Select(String.Format("EDGE_parent_rowID = '{0}'", e.Row("EDGE_rowID").ToString.Replace("'", "''")))
            For Each row As System.Data.DataRow In dataRows
                For Each col As System.Data.DataColumn In row.Table.Columns
                    ' StartsWith matches any column whose name begins with equipment_code, so
                    ' columns with suffixes after that prefix are cleared as well.
                    If col.ColumnName.StartsWith("equipment_code") Then row(col.ColumnName) = DBNull.Value
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Requires depth_unit once start_depth has a value. For example, start_depth 2 with no unit
    ''' gets UnitOfMeasureRequired on depth_unit. Because DBNull reads as empty through ToString, a
    ''' null start_depth clears the error even when depth_unit is empty.
    ''' </summary>
    Private Sub UnitRequired(ByVal dataRow As System.Data.DataRow)
        If Not String.IsNullOrEmpty(dataRow("start_depth").ToString) AndAlso String.IsNullOrEmpty(dataRow("depth_unit").ToString) Then
            Me.AddError(dataRow, dataRow.Table.Columns("depth_unit"), SyreRa.EDP.EddErrors.UnitOfMeasureRequired)
        Else
            Me.RemoveError(dataRow, dataRow.Table.Columns("depth_unit"), SyreRa.EDP.EddErrors.UnitOfMeasureRequired)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the value through GetCachedRemapInternal with cas_rn, VOL_PURGE, edge_alert_purge
    ''' and the package from Efd, then keeps it in _volPurge.
    ''' </summary>
    Public ReadOnly Property VOL_PURGE As String
        Get
            ' In Visual Basic, a string compared with = Nothing is also true when it is empty, so
            ' an empty lookup result is fetched again on every read.
            If _volPurge = Nothing Then _volPurge = GetCachedRemapInternal("cas_rn", "VOL_PURGE", "edge_alert_purge", Me.Efd.package)
            Return _volPurge
        End Get
    End Property

    ''' <summary>
    ''' Follows the same lazy pattern as VOL_PURGE, but for ELAPSED_TIME, held in _ElaspsedTime. An
    ''' empty result is likewise refetched on each read.
    ''' </summary>
    Public ReadOnly Property Elasped_Time As String
        Get
            If _ElaspsedTime = Nothing Then _ElaspsedTime = GetCachedRemapInternal("cas_rn", "ELAPSED_TIME", "edge_alert_purge", Me.Efd.package)
            Return _ElaspsedTime
        End Get
    End Property

End Class
