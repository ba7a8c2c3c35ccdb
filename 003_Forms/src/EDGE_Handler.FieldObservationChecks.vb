' Keeps lake and stream field-observation rows in step with edits to sample rows, and flags
' missing or invalid values as columns change. Each handler takes a DataColumnChangeEventArgs and
' branches on the lower-cased column name. The handlers that carry sample edits into observation
' rows share two fields. The currentUpdatingRow cache avoids repeating a DataTable.Select for each
' edit. The updatingRecord flag is raised by the rename handler while it rewrites sys_sample_code,
' and the value-copy handlers return while it is set. Required-value checks go through
' ValueExistCheck, which both raises and clears the Need_All_items error.
Imports SyreRa.Common
Imports SyreRa.Common.Meas_Unit
Imports SyreRa.EDP
Imports System.IO
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Meas_Unit
Imports SyreRa.EDGE.Extra

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

#Region "Field_Change"
    ''' <summary>
    ''' Copies an edited sample column into the matching LakeFieldObsrv row, found by sys_loc_code
    ''' plus sys_sample_code. It does nothing while loading, outside EDGE mode, during a rename
    ''' cascade, or when the sample has no code.
    ''' </summary>
    Private Sub UpdateSampleLakeRecordValues(ByVal e As System.Data.DataColumnChangeEventArgs)
        'Update LakeFieldObsrv value after lakesample change
        If IsLoading OrElse Not IsEdge OrElse
                   updatingRecord OrElse e.Row.IsNull("sys_sample_code") Then Return
        Dim NewSampleCode As String = e.Row("sys_sample_code").ToString

        ' The cached row is reused only while it is still attached, belongs to LakeFieldObsrv and
        ' carries both of this sample's keys. A stream row or a stale row left by an earlier edit
        ' therefore forces a fresh lookup.
        If currentUpdatingRow Is Nothing OrElse currentUpdatingRow.RowState = DataRowState.Detached OrElse
                Not currentUpdatingRow.Table.TableName.Equals(LakeFieldObsrv.TableName) OrElse
                    Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingRow("sys_loc_code").ToString) OrElse
                    Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingRow("sys_sample_code").ToString) Then
            ' Single quotes are doubled for DataTable filter syntax, so a code O'Neil becomes
            ' 'O''Neil' rather than ending the literal early.
            Dim rows() As DataRow = LakeFieldObsrv.Select("sys_loc_code = '" & e.Row("sys_loc_code").ToString().Replace("'", "''") & "' and sys_sample_code = '" & e.Row("sys_sample_code").ToString().Replace("'", "''") & "'")
            If rows.Length > 0 Then 'We have to get and use LastOrDefault 
                ' When several observation rows share both keys, the last one returned by Select
                ' is the one kept in sync.
                currentUpdatingRow = rows(rows.Length - 1)
            Else
                ' Clearing the cache stops a later edit from writing into a row that no longer
                ' matches.
                currentUpdatingRow = Nothing
            End If
        End If
        If currentUpdatingRow Is Nothing Then
            Return
        End If
        ' Sample column names map onto differently named observation columns, for example comment
        ' to fieldobservations and sampler to collectedby. Columns not listed are not copied.
        Select Case e.Column.ColumnName.ToLower
            Case "comment"
                currentUpdatingRow("fieldobservations") = e.ProposedValue
            Case "sample_date"
            Case "task_code"
                currentUpdatingRow("task_code") = e.ProposedValue
            Case "sample_type_code"
                currentUpdatingRow("activitytypecode") = e.ProposedValue
            Case "parent_sample_code"
                currentUpdatingRow("parent_sample_code") = e.ProposedValue
            Case "sampler"
                currentUpdatingRow("collectedby") = e.ProposedValue
            Case "start_depth"
                currentUpdatingRow("sampledepthtop") = e.ProposedValue
            Case "end_depth"
                currentUpdatingRow("sampledepthbot") = e.ProposedValue
        End Select

    End Sub
    ''' <summary>
    ''' Carries a rename of the sample code into the matching StreamFieldObsrv row. The lookup uses
    ''' the code currently stored in e.Row, and the write uses e.ProposedValue.
    ''' </summary>
    Private Sub UpdateSampleStreamRecord(ByVal e As System.Data.DataColumnChangeEventArgs)
        'update stream field observation value when stream sample name is changed
        If IsLoading OrElse Not IsEdge OrElse
                   updatingRecord OrElse e.Row.IsNull("sys_sample_code") Then Return


        ' While this is True, the value-copy handlers return at once, so the write below does not
        ' set off another round of copying.
        updatingRecord = True
        If currentUpdatingRow Is Nothing OrElse currentUpdatingRow.RowState = DataRowState.Detached OrElse
               Not currentUpdatingRow.Table.TableName.Equals(StreamFieldObsrv.TableName) OrElse
                   Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingRow("sys_loc_code").ToString) OrElse
                   Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingRow("sys_sample_code").ToString) Then
            Dim rows() As DataRow = StreamFieldObsrv.Select("sys_loc_code = '" & e.Row("sys_loc_code").ToString().Replace("'", "''") & "' and sys_sample_code = '" & e.Row("sys_sample_code").ToString().Replace("'", "''") & "'")
            If rows.Length > 0 Then 'We have to get and use LastOrDefault 
                currentUpdatingRow = rows(rows.Length - 1)
            Else
                currentUpdatingRow = Nothing
            End If
        End If
        If currentUpdatingRow IsNot Nothing Then
            ' After this write the cached row holds the new code. A later edit on a sample row
            ' carrying that code passes the key test and skips the Select.
            currentUpdatingRow.Item("sys_sample_code") = e.ProposedValue
        End If
        updatingRecord = False
    End Sub

    ''' <summary>
    ''' The stream counterpart of the lake copy. It has no depth columns and adds sampling_method,
    ''' which maps to StreamSampleType. It shares the same cache, so a lake row left in
    ''' currentUpdatingRow fails the table-name test and is looked up again.
    ''' </summary>
    Private Sub UpdateSampleStreamRecordValues(ByVal e As System.Data.DataColumnChangeEventArgs)
        'Update StreamFIeldObsrv value after stream sample is changed
        If IsLoading OrElse Not IsEdge OrElse
                   updatingRecord OrElse e.Row.IsNull("sys_sample_code") Then Return
        If currentUpdatingRow Is Nothing OrElse currentUpdatingRow.RowState = DataRowState.Detached OrElse
               Not currentUpdatingRow.Table.TableName.Equals(StreamFieldObsrv.TableName) OrElse
                   Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingRow("sys_loc_code").ToString) OrElse
                   Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingRow("sys_sample_code").ToString) Then
            Dim rows() As DataRow = StreamFieldObsrv.Select("sys_loc_code = '" & e.Row("sys_loc_code").ToString().Replace("'", "''") & "' and sys_sample_code = '" & e.Row("sys_sample_code").ToString().Replace("'", "''") & "'")
            If rows.Length > 0 Then 'We have to get and use LastOrDefault 
                currentUpdatingRow = rows(rows.Length - 1)
            Else
                currentUpdatingRow = Nothing
            End If

        End If
        If currentUpdatingRow Is Nothing Then
            Return
        End If


        Select Case e.Column.ColumnName.ToLower
            Case "comment"
                currentUpdatingRow("FieldObservations") = e.ProposedValue
            Case "sample_date"
            Case "task_code"
                currentUpdatingRow("task_code") = e.ProposedValue
            Case "sample_type_code"
                currentUpdatingRow("ActivityTypeCode") = e.ProposedValue
            Case "sampler"
                currentUpdatingRow("collectedby") = e.ProposedValue
            Case "parent_sample_code"
                currentUpdatingRow("parent_sample_code") = e.ProposedValue
            Case "sampling_method"
                currentUpdatingRow("StreamSampleType") = e.ProposedValue
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Fills ais_information on the changed row from custom_field_2 of its location in the
    ''' location_v1 table, when the dataset has that table.
    ''' </summary>
    Private Sub CopyCustomField2FromLocation(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        If Efd IsNot Nothing AndAlso Efd.Tables.Contains("location_v1") AndAlso
           Not e.Row.IsNull("sys_loc_code") Then

            'get location row of selected sample
            Dim dtLocl As DataTable = Efd.Tables("location_v1")
            ' Uses the same quote doubling as the observation lookups so that location codes
            ' containing apostrophes still match.
            Dim rowLocl() As DataRow = dtLocl.Select(String.Format("sys_loc_code = '{0}'", e.Row.Item("sys_loc_code").ToString().Replace("'", "''")))

            If rowLocl.Length > 0 Then
                ' If no location row matches or custom_field_2 is null, ais_information keeps
                ' whatever it already held.
                If Not rowLocl(0).IsNull("custom_field_2") Then
                    e.Row("ais_information") = rowLocl(0).Item("custom_field_2")
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Runs the lake validation rules for the changed column. Almost every listed column runs
    ''' EDGE_LnS_ERR01 with "lake". A few columns also run ERR02, ERR05 or ERR06, and unlisted
    ''' columns run nothing.
    ''' </summary>
    Private Sub CheckLakeFieldObsrv(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)


        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code"
                ' For a location change, ERR02 runs first with the LakeName column, then the
                ' general lake check.
                EDGE_LnS_ERR02(e, "LakeName")
                EDGE_LnS_ERR01(e, "lake")
            Case "datetaken"
                EDGE_LnS_ERR01(e, "lake")
            Case "timetaken"
                EDGE_LnS_ERR01(e, "lake")
            Case "sampledepthtop"
                EDGE_LnS_ERR01(e, "lake")
            Case "sampledepthbot"
                EDGE_LnS_ERR01(e, "lake")
            Case "activitytypecode"
                EDGE_LnS_ERR01(e, "lake")
                EDGE_LnS_ERR06(e)
            Case "sampleinterval"
                EDGE_LnS_ERR01(e, "lake")
                EDGE_LnS_ERR06(e)
            Case "ph"
                EDGE_LnS_ERR01(e, "lake")
            Case "domgl"
                EDGE_LnS_ERR01(e, "lake")
            Case "orp"
                EDGE_LnS_ERR01(e, "lake")
            Case "cond"
                EDGE_LnS_ERR01(e, "lake")
            Case "secchidepth"
                EDGE_LnS_ERR01(e, "lake")
                EDGE_LnS_ERR06(e)
            Case "secchidepthbottom"
                EDGE_LnS_ERR01(e, "lake")
                EDGE_LnS_ERR05(e)
            Case "watertemp"
                EDGE_LnS_ERR01(e, "lake")
            Case "watercolor"
                EDGE_LnS_ERR01(e, "lake")
            Case "suitforrec"
                EDGE_LnS_ERR01(e, "lake")
            Case "physicalappearance"
                EDGE_LnS_ERR01(e, "lake")
        End Select

    End Sub
    ''' <summary>
    ''' The stream counterpart of the lake checks. It passes "stream" to ERR01 and FieldName to
    ''' ERR02.
    ''' </summary>
    Private Sub CheckStreamFieldObsrv(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code"
                EDGE_LnS_ERR02(e, "FieldName")
                EDGE_LnS_ERR01(e, "stream")
            Case "datetaken"
                EDGE_LnS_ERR01(e, "stream")
            Case "timetaken"
                EDGE_LnS_ERR01(e, "stream")
            Case "activitytypecode"
                EDGE_LnS_ERR01(e, "stream")
            Case "ph"
                EDGE_LnS_ERR01(e, "stream")
            Case "cond"
                EDGE_LnS_ERR01(e, "stream")
            Case "watertemp"
                EDGE_LnS_ERR01(e, "stream")
            Case "domgl"
                EDGE_LnS_ERR01(e, "stream")
            Case "orp"
                EDGE_LnS_ERR01(e, "stream")
            Case "turbidity"
                EDGE_LnS_ERR01(e, "stream")
            Case "tapedowndistance"
                EDGE_LnS_ERR01(e, "stream")
            Case "wlgage"
                EDGE_LnS_ERR01(e, "stream")
            Case "transparency60"
                EDGE_LnS_ERR01(e, "stream")
            Case "transparency100"
                EDGE_LnS_ERR01(e, "stream")
            Case "transparencysecchi"
                EDGE_LnS_ERR01(e, "stream")
            Case "streamcondition"
                EDGE_LnS_ERR01(e, "stream")
            Case "streamflow"
                EDGE_LnS_ERR01(e, "stream")
            Case "suitforrec"
                EDGE_LnS_ERR01(e, "stream")
            Case "physicalappearance"
                EDGE_LnS_ERR01(e, "stream")
            Case "color_pcu"
                EDGE_LnS_ERR01(e, "stream")
            Case "transparency60max"
                EDGE_LnS_ERR01(e, "stream")
                ' The three maximum-transparency columns also call ERR07, each with its own fixed
                ' argument: 60, 100 or 101.
                EDGE_LnS_ERR07(e, 60)
            Case "transparency100max"
                EDGE_LnS_ERR01(e, "stream")
                EDGE_LnS_ERR07(e, 100)
            Case "transparencysecchimax"
                EDGE_LnS_ERR01(e, "stream")
                EDGE_LnS_ERR07(e, 101)
        End Select

    End Sub


    ''' <summary>
    ''' Adds the Need_All_items error to the column when it is null, and removes it otherwise. With
    ''' forceRemove True the error is always removed, whatever the value, which lets a caller
    ''' withdraw a requirement that no longer applies.
    ''' </summary>
    Friend Sub ValueExistCheck(ByVal dataRow As DataRow, ByVal columnName As String, Optional ByVal forceRemove As Boolean = False)
        If Not forceRemove AndAlso dataRow.IsNull(columnName) Then
            AddError(dataRow, dataRow.Table.Columns.Item(columnName), EddErrors.Need_All_items)
        Else
            RemoveError(dataRow, dataRow.Table.Columns.Item(columnName), EddErrors.Need_All_items)
        End If
    End Sub

    Private Sub FieldSampleDataCheck(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        ' Until a sample has both a date and a type, nothing is added or removed, so errors from
        ' earlier checks stay as they were.
        If e.Row.IsNull("sample_date") OrElse e.Row.IsNull("sample_type_code") Then
            Exit Sub
        End If
        ' Types beginning with NST, in any letter case, require their own column set. For example,
        ' with type NSTX and a null fld_qualifier, changing sample_date raises the error on
        ' fld_qualifier and clears any error on sampling_method.
        If e.Row.Item("sample_type_code").ToString.StartsWith("NST", StringComparison.CurrentCultureIgnoreCase) Then
            Select Case e.Column.ColumnName.ToLower
                ' A date or type change rechecks the whole NST set. Changing a single column
                ' rechecks only that column.
                Case "sample_date", "sample_type_code"
                    ValueExistCheck(e.Row, "fld_qualifier")
                    ValueExistCheck(e.Row, "fld_qualifier_note")
                    ValueExistCheck(e.Row, "sent_to_lab_date")
                    ValueExistCheck(e.Row, "sampler")
                    ValueExistCheck(e.Row, "sampling_company_code")

                    ' These four are required only for non-NST types. Force-removing them clears
                    ' errors left from when the row had a non-NST type.
                    ValueExistCheck(e.Row, "sampling_method", True)
                    ValueExistCheck(e.Row, "custom_field_2", True)
                    ValueExistCheck(e.Row, "custom_field_4", True)
                    ValueExistCheck(e.Row, "weather_condition_1", True)
                Case "fld_qualifier"
                    ValueExistCheck(e.Row, "fld_qualifier")
                Case "fld_qualifier_note"
                    ValueExistCheck(e.Row, "fld_qualifier_note")
                Case "sent_to_lab_date"
                    ValueExistCheck(e.Row, "sent_to_lab_date")
                Case "sampler"
                    ValueExistCheck(e.Row, "sampler")
                Case "sampling_company_code"
                    ValueExistCheck(e.Row, "sampling_company_code")
            End Select
            Exit Sub
        End If

        ' For non-NST types the same pattern runs in reverse. sent_to_lab_date, sampler and
        ' sampling_company_code are required for both kinds of type.
        Select Case e.Column.ColumnName.ToLower
            Case "sample_date", "sample_type_code"
                ValueExistCheck(e.Row, "sampling_method")
                ValueExistCheck(e.Row, "custom_field_2")
                ValueExistCheck(e.Row, "custom_field_4")
                ValueExistCheck(e.Row, "weather_condition_1")
                ValueExistCheck(e.Row, "sent_to_lab_date")
                ValueExistCheck(e.Row, "sampler")
                ValueExistCheck(e.Row, "sampling_company_code")

                ' The fld_qualifier columns are required only for NST types, so any error left
                ' from an NST type is cleared here.
                ValueExistCheck(e.Row, "fld_qualifier", True)
                ValueExistCheck(e.Row, "fld_qualifier_note", True)
            Case "sampling_method"
                ValueExistCheck(e.Row, "sampling_method")
            Case "custom_field_2"
                ValueExistCheck(e.Row, "custom_field_2")
            Case "custom_field_4"
                ValueExistCheck(e.Row, "custom_field_4")
            Case "weather_condition_1"
                ValueExistCheck(e.Row, "weather_condition_1")
            Case "sent_to_lab_date"
                ValueExistCheck(e.Row, "sent_to_lab_date")
            Case "sampler"
                ValueExistCheck(e.Row, "sampler")
            Case "sampling_company_code"
                ValueExistCheck(e.Row, "sampling_company_code")
        End Select

    End Sub

End Class
