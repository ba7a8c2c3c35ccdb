' Keeps the FieldSample_v1 table in step with lake and stream field-observation rows. It also
' supplies small value helpers for file type, clock text and relative depth. The column-change
' handlers switch on the lower-cased column name and pass the event to update routines. Those
' routines find the matching FieldSample_v1 or LakeFieldObsrv row by sys_loc_code and
' sys_sample_code and copy the proposed value into the mapped column. They share two fields:
' currentUpdatingRow caches the last matched row so repeated edits to one sample skip the table
' search, and updatingRecord is raised for the length of an update so changes it triggers do not
' start another. The update routines defined here act only when IsLoading is false and IsEdge is
' true.
Imports SyreRa.EDP
Imports SyreRa.EDGE.Extra
Imports SyreRa.Common

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Uses an explicit ResultFileType when present; otherwise it takes the extension from
    ''' ResultFileName, starting at the last dot and keeping the dot, so "lab.results.csv" gives
    ''' ".csv". A name with no dot yields DBNull.Value, which is why the return type is Object
    ''' rather than String.
    ''' </summary>
    Public Function GetFileType(ByVal eddRow As DataRow) As Object

        If Not eddRow.IsNull("ResultFileType") Then
            Return eddRow("ResultFileType")
        Else
            Dim fileName As String = eddRow("ResultFileName").ToString
            Dim i As Integer
            i = fileName.LastIndexOf(".")
            If (i >= 0) Then
                Return fileName.Substring(i)
            Else
                Return System.DBNull.Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Converts compact clock text to colon form. Four characters get the colon after the first two
    ''' ("1430" becomes "14:30"). Three characters get it after the first digit ("930" becomes
    ''' "9:30"), and two characters also get it after the first character. Text that already
    ''' contains a colon, or has any other length, comes back unchanged.
    ''' </summary>
    Public Function ConvertMilitaryTime(ByVal TimeString As String) As String
        Dim len As Integer = TimeString.Length
        If Not TimeString.Contains(":") Then

            If len = 4 Then
                Return TimeString.Insert(2, ":")
            ElseIf len = 3 Then
                Return TimeString.Insert(1, ":")
            ElseIf len = 2 Then
                Return TimeString.Insert(1, ":")
            Else
                Return TimeString
            End If

        Else
            Return TimeString
        End If
    End Function

    ''' <summary>
    ''' Returns "Surface" only when SampleDepthTop is non-blank and parses to exactly 0 or 0.5.
    ''' Comment rows, a blank or unparseable top, and any other depth all give an empty string.
    ''' Unlike GetActivityRelativeDepthName, the bottom depth is not consulted.
    ''' </summary>
    Public Function GetActivityRelativeDepthName3(ByVal eddRow As System.Data.DataRow)

        If Efd.IsCommentRow(eddRow) Then
            Return String.Empty
        Else

            Dim topDepth As Double = 0
            Dim relativeDepth As String = String.Empty
            ' DBNull converts to an empty string, so this length test treats null and blank cells
            ' alike.
            If eddRow("SampleDepthTop").ToString.Length <> 0 Then
                If Double.TryParse(eddRow("SampleDepthTop"), topDepth) Then
                    If topDepth = 0 OrElse topDepth = 0.5 Then

                        relativeDepth = "Surface"

                    End If

                End If
            End If
            Return relativeDepth

        End If
    End Function

    ''' <summary>
    ''' Classifies the row by the value GetLoggerDepth returns for it: exactly 0 gives "Surface",
    ''' and any other value gives an empty string. Comment rows also give an empty string.
    ''' </summary>
    Public Function GetActivityRelativeDepthName2(ByVal eddRow As System.Data.DataRow)

        If Efd.IsCommentRow(eddRow) Then
            Return String.Empty
        Else

            Dim loggerDepth As Double = GetLoggerDepth(eddRow)
            Dim relativeDepth As String = String.Empty
            If loggerDepth = 0 Then
                relativeDepth = "Surface"
            End If
            Return relativeDepth

        End If
    End Function

    ''' <summary>
    ''' Decides "Surface" from both depths. The top must parse to 0 or 0.5, and the sample then
    ''' counts as surface unless a parseable bottom lies deeper than the top. For example, top 0
    ''' with bottom 1 gives an empty string, top 0.5 with bottom 0.5 gives "Surface", and top 0 with
    ''' a blank or non-numeric bottom also gives "Surface".
    ''' </summary>
    Public Function GetActivityRelativeDepthName(ByVal eddRow As System.Data.DataRow)

        If Efd.IsCommentRow(eddRow) Then
            Return String.Empty
        Else

            Dim topDepth As Double = 0
            Dim botDepth As Double = 0
            Dim relativeDepth As String = String.Empty
            ' A blank top skips every branch, so the initial empty string is returned.
            If eddRow("SampleDepthTop").ToString.Length <> 0 Then
                If Double.TryParse(eddRow("SampleDepthTop"), topDepth) Then
                    If topDepth = 0 OrElse topDepth = 0.5 Then
                        If eddRow("SampleDepthBot").ToString.Length <> 0 Then
                            If Double.TryParse(eddRow("SampleDepthBot"), botDepth) Then
                                ' A bottom equal to or shallower than the top still counts as a
                                ' surface sample.
                                If botDepth > topDepth Then
                                    relativeDepth = String.Empty
                                Else
                                    relativeDepth = "Surface"
                                End If
                            Else
                                relativeDepth = "Surface"
                            End If
                        Else
                            relativeDepth = "Surface"
                        End If
                    Else
                        relativeDepth = String.Empty
                    End If
                Else
                    relativeDepth = String.Empty
                End If
            End If
            Return relativeDepth

        End If
    End Function

    ''' <summary>
    ''' Stream observation column handler: a sampleinterval change goes to EDGE_LnS_ERR04, and a
    ''' sys_sample_code change is carried into the matching FieldSample_v1 row.
    ''' </summary>
    Private Sub ChangeStreamFieldObsrv(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sampleinterval" : EDGE_LnS_ERR04(e)
            Case "sys_sample_code" : UpdateStreamSampleRecord(e)
        End Select
    End Sub
    ''' <summary>
    ''' Sends edits of the stream columns that are mirrored in FieldSample_v1 to
    ''' UpdateStreamSampleRecordValues; other columns are ignored here.
    ''' </summary>
    Private Sub CheckStreamSampleFieldObsrv(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "datetaken", "timetaken", "activitytypecode", "fieldobservations", "task_code", "parent_sample_code", "streamsampletype", "collectedby" : UpdateStreamSampleRecordValues(e)
        End Select
    End Sub
    ''' <summary>
    ''' Carries a sample-code change from a stream observation row to FieldSample_v1, creating the
    ''' field sample row if none matches yet.
    ''' </summary>
    Private Sub UpdateStreamSampleRecord(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' While updatingRecord is set, any update routine reached through a change made below
        ' returns at once. A row whose sys_sample_code is null is skipped entirely.
        If Not IsLoading AndAlso IsEdge AndAlso Not updatingRecord Then
            If Not e.Row.IsNull("sys_sample_code") Then

                updatingRecord = True

                ' The cached row is reused only if it is still attached, belongs to FieldSample_v1
                ' and has the same location and sample code as the changing row; otherwise the
                ' table is searched again. The comparison uses e.Row's current code, which the
                ' proposed value then replaces below.
                If currentUpdatingRow Is Nothing OrElse currentUpdatingRow.RowState = DataRowState.Detached OrElse Not currentUpdatingRow.Table.TableName.Equals(FieldSample_v1.TableName) OrElse Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingRow("sys_loc_code").ToString) OrElse Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingRow("sys_sample_code").ToString) Then

                    ' Single quotes are doubled so a code containing an apostrophe stays a valid
                    ' literal in the filter expression. When several rows match, the last one
                    ' returned is used.
                    Dim rows() As DataRow = FieldSample_v1.Select("sys_loc_code = '" + e.Row("sys_loc_code").ToString.Replace("'", "''") + "' and sys_sample_code = '" + e.Row("sys_sample_code").ToString.Replace("'", "''") + "'")

                    If rows.Length > 0 Then
                        currentUpdatingRow = rows(rows.Length - 1)
                    Else
                        ' With no match, a new field sample is built with fixed medium Water and
                        ' matrix Wtr-Surf. Its comment, date, task, sampler, type and method are
                        ' copied from the observation.
                        currentUpdatingRow = FieldSample_v1.NewRow
                        currentUpdatingRow("medium") = "Water"
                        currentUpdatingRow("sample_matrix_code") = "Wtr-Surf"
                        currentUpdatingRow("comment") = e.Row("FieldObservations")
                        currentUpdatingRow("sample_date") = GetActivityStartDateField(e.Row)
                        currentUpdatingRow("task_code") = e.Row("task_code")
                        currentUpdatingRow("sampler") = e.Row("collectedby")
                        currentUpdatingRow("sample_type_code") = e.Row("ActivityTypeCode")
                        ' A null or empty parent code is not copied, leaving the new row's default
                        ' in place.
                        If Not e.Row.IsNull("parent_sample_code") AndAlso e.Row("parent_sample_code").ToString.Length > 0 Then
                            currentUpdatingRow("parent_sample_code") = e.Row("parent_sample_code")
                        End If
                        currentUpdatingRow("sampling_method") = e.Row("StreamSampleType")
                        currentUpdatingRow("sys_loc_code") = e.Row("sys_loc_code")
                        ' The row is added under the current code and receives the proposed code
                        ' in the next step.
                        currentUpdatingRow("sys_sample_code") = e.Row("sys_sample_code")
                        FieldSample_v1.Rows.Add(currentUpdatingRow)
                    End If
                End If

                ' Applies the new code to the found or created row, so both tables keep the same
                ' sys_sample_code for this sample.
                If currentUpdatingRow IsNot Nothing Then currentUpdatingRow("sys_sample_code") = e.ProposedValue

                updatingRecord = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies one edited stream column onto the matching FieldSample_v1 row. Unlike
    ''' UpdateStreamSampleRecord, it creates nothing: when no row matches, the cache is cleared and
    ''' the edit is not mirrored.
    ''' </summary>
    Private Sub UpdateStreamSampleRecordValues(ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso Not updatingRecord Then
            If Not e.Row.IsNull("sys_sample_code") Then

                updatingRecord = True

                If currentUpdatingRow Is Nothing OrElse currentUpdatingRow.RowState = DataRowState.Detached OrElse Not currentUpdatingRow.Table.TableName.Equals(FieldSample_v1.TableName) OrElse Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingRow("sys_loc_code").ToString) OrElse Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingRow("sys_sample_code").ToString) Then

                    Dim rows() As DataRow = FieldSample_v1.Select("sys_loc_code = '" + e.Row("sys_loc_code").ToString.Replace("'", "''") + "' and sys_sample_code = '" + e.Row("sys_sample_code").ToString.Replace("'", "''") + "'")

                    If rows.Length > 0 Then
                        currentUpdatingRow = rows(rows.Length - 1)
                    Else
                        currentUpdatingRow = Nothing
                    End If
                End If

                If currentUpdatingRow IsNot Nothing Then
                    Select Case e.Column.ColumnName.ToLower
                        Case "sys_sample_code" : currentUpdatingRow("sys_sample_code") = e.ProposedValue
                        Case "fieldobservations" : currentUpdatingRow("comment") = e.ProposedValue
                        ' Date and time feed one combined sample_date, rebuilt from the whole row
                        ' by GetActivityStartDateField instead of from the proposed value alone.
                        Case "datetaken", "timetaken" : currentUpdatingRow("sample_date") = GetActivityStartDateField(e.Row)
                        Case "task_code" : currentUpdatingRow("task_code") = e.ProposedValue
                        Case "activitytypecode" : currentUpdatingRow("sample_type_code") = e.ProposedValue
                        Case "collectedby" : currentUpdatingRow("sampler") = e.ProposedValue
                        ' A null or empty parent code leaves the existing parent_sample_code
                        ' untouched.
                        Case "parent_sample_code" : If Not IsDBNull(e.ProposedValue) AndAlso e.ProposedValue.ToString.Length > 0 Then currentUpdatingRow("parent_sample_code") = e.ProposedValue
                        Case "streamsampletype" : currentUpdatingRow("sampling_method") = e.ProposedValue
                    End Select
                    ' Each pass also writes the observation row's current sys_sample_code onto the
                    ' field sample row.
                    currentUpdatingRow("sys_sample_code") = e.Row("sys_sample_code")
                End If

                updatingRecord = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lake counterpart of ChangeStreamFieldObsrv, with the same two column cases.
    ''' </summary>
    Private Sub ChangeLakeFieldObsrv(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sampleinterval" : EDGE_LnS_ERR04(e)
            Case "sys_sample_code" : UpdateLakeSampleRecord(e)
        End Select
    End Sub
    ''' <summary>
    ''' Same routing as the stream check, plus the two depth columns that map to start_depth and
    ''' end_depth.
    ''' </summary>
    Private Sub CheckLakeSampleFieldObsrv(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "datetaken", "timetaken", "activitytypecode", "fieldobservations", "task_code", "parent_sample_code", "streamsampletype", "collectedby", "sampledepthtop", "sampledepthbot" : UpdateLakeSampleRecordValues(e)
        End Select
    End Sub
    ''' <summary>
    ''' Lake version of UpdateStreamSampleRecord. A newly created field sample also takes
    ''' start_depth and end_depth from the depth columns, and its sampling_method comes from
    ''' GetSampleMethodLake on the row rather than from the StreamSampleType value.
    ''' </summary>
    Private Sub UpdateLakeSampleRecord(ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso Not updatingRecord Then
            If Not e.Row.IsNull("sys_sample_code") Then

                updatingRecord = True

                If currentUpdatingRow Is Nothing OrElse currentUpdatingRow.RowState = DataRowState.Detached OrElse Not currentUpdatingRow.Table.TableName.Equals(FieldSample_v1.TableName) OrElse Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingRow("sys_loc_code").ToString) OrElse Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingRow("sys_sample_code").ToString) Then

                    Dim rows() As DataRow = FieldSample_v1.Select("sys_loc_code = '" + e.Row("sys_loc_code").ToString.Replace("'", "''") + "' and sys_sample_code = '" + e.Row("sys_sample_code").ToString.Replace("'", "''") + "'")

                    If rows.Length > 0 Then
                        currentUpdatingRow = rows(rows.Length - 1)
                    Else
                        currentUpdatingRow = FieldSample_v1.NewRow
                        currentUpdatingRow("medium") = "Water"
                        currentUpdatingRow("sample_matrix_code") = "Wtr-Surf"
                        currentUpdatingRow("comment") = e.Row("FieldObservations")
                        currentUpdatingRow("sample_date") = GetActivityStartDateField(e.Row)
                        currentUpdatingRow("task_code") = e.Row("task_code")
                        currentUpdatingRow("sampler") = e.Row("collectedby")
                        currentUpdatingRow("start_depth") = e.Row("SampleDepthTop")
                        currentUpdatingRow("end_depth") = e.Row("SampleDepthBot")
                        currentUpdatingRow("sample_type_code") = e.Row("ActivityTypeCode")
                        If Not e.Row.IsNull("parent_sample_code") AndAlso e.Row("parent_sample_code").ToString.Length > 0 Then
                            currentUpdatingRow("parent_sample_code") = e.Row("parent_sample_code")
                        End If
                        currentUpdatingRow("sampling_method") = GetSampleMethodLake(e.Row)
                        currentUpdatingRow("sys_loc_code") = e.Row("sys_loc_code")
                        currentUpdatingRow("sys_sample_code") = e.Row("sys_sample_code")
                        FieldSample_v1.Rows.Add(currentUpdatingRow)
                    End If
                End If

                If currentUpdatingRow IsNot Nothing Then currentUpdatingRow("sys_sample_code") = e.ProposedValue

                updatingRecord = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lake version of UpdateStreamSampleRecordValues. A streamsampletype edit recomputes
    ''' sampling_method through GetSampleMethodLake, and depth edits copy the proposed value
    ''' straight into start_depth or end_depth.
    ''' </summary>
    Private Sub UpdateLakeSampleRecordValues(ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso Not updatingRecord Then
            If Not e.Row.IsNull("sys_sample_code") Then

                updatingRecord = True

                If currentUpdatingRow Is Nothing OrElse currentUpdatingRow.RowState = DataRowState.Detached OrElse Not currentUpdatingRow.Table.TableName.Equals(FieldSample_v1.TableName) OrElse Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingRow("sys_loc_code").ToString) OrElse Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingRow("sys_sample_code").ToString) Then

                    Dim rows() As DataRow = FieldSample_v1.Select("sys_loc_code = '" + e.Row("sys_loc_code").ToString.Replace("'", "''") + "' and sys_sample_code = '" + e.Row("sys_sample_code").ToString.Replace("'", "''") + "'")

                    If rows.Length > 0 Then
                        currentUpdatingRow = rows(rows.Length - 1)
                    Else
                        currentUpdatingRow = Nothing
                    End If
                End If

                If currentUpdatingRow IsNot Nothing Then
                    Select Case e.Column.ColumnName.ToLower
                        Case "fieldobservations" : currentUpdatingRow("comment") = e.ProposedValue
                        Case "datetaken", "timetaken" : currentUpdatingRow("sample_date") = GetActivityStartDateField(e.Row)
                        Case "task_code" : currentUpdatingRow("task_code") = e.ProposedValue
                        Case "activitytypecode" : currentUpdatingRow("sample_type_code") = e.ProposedValue
                        Case "collectedby" : currentUpdatingRow("sampler") = e.ProposedValue
                        Case "parent_sample_code" : If Not IsDBNull(e.ProposedValue) AndAlso e.ProposedValue.ToString.Length > 0 Then currentUpdatingRow("parent_sample_code") = e.ProposedValue
                        Case "streamsampletype" : currentUpdatingRow("sampling_method") = GetSampleMethodLake(e.Row)
                        Case "sampledepthtop" : currentUpdatingRow("start_depth") = e.ProposedValue
                        Case "sampledepthbot" : currentUpdatingRow("end_depth") = e.ProposedValue
                    End Select
                    currentUpdatingRow("sys_sample_code") = e.Row("sys_sample_code")
                End If

                updatingRecord = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Routes field sample column edits by name, and only when Efd.CustomHandler is set. A
    ''' sys_loc_code change goes to CopyCustomField2FromLocation. Columns shared by both observation
    ''' kinds go to both the lake and the stream routine, depths go only to the lake routine, and
    ''' sampling_method goes only to the stream routine.
    ''' </summary>
    Private Sub CheckFieldSampleLakeStream_v1(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        If Efd.CustomHandler IsNot Nothing Then
            Select Case e.Column.ColumnName.ToLower
                Case "sys_loc_code" : CopyCustomField2FromLocation(sender, e)
                ' The lake call runs first; each routine checks updatingRecord on its own, so the
                ' second still runs once the first has cleared the flag.
                Case "parent_sample_code", "sample_date", "sample_type_code", "comment", "task_code", "sampler" : UpdateSampleLakeRecordValues(e) : UpdateSampleStreamRecordValues(e)
                Case "start_depth", "end_depth" : UpdateSampleLakeRecordValues(e)
                Case "sampling_method" : UpdateSampleStreamRecordValues(e)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reverse of UpdateLakeSampleRecord: it finds the LakeFieldObsrv row with the same location
    ''' and sample code and gives it the proposed sys_sample_code. No row is created when none
    ''' matches.
    ''' </summary>
    Private Sub UpdateSampleLakeRecord(ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso Not updatingRecord Then
            If Not e.Row.IsNull("sys_sample_code") Then

                updatingRecord = True

                ' currentUpdatingRow is shared with the routines that target FieldSample_v1, so
                ' the table-name test forces a fresh search whenever the cache holds a row from
                ' the other table.
                If currentUpdatingRow Is Nothing OrElse currentUpdatingRow.RowState = DataRowState.Detached OrElse Not currentUpdatingRow.Table.TableName.Equals(LakeFieldObsrv.TableName) OrElse Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingRow("sys_loc_code").ToString) OrElse Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingRow("sys_sample_code").ToString) Then

                    ' Same quote-doubled filter as the forward routines, applied to
                    ' LakeFieldObsrv; the last matching row wins.
                    Dim rows() As DataRow = LakeFieldObsrv.Select("sys_loc_code = '" + e.Row("sys_loc_code").ToString.Replace("'", "''") + "' and sys_sample_code = '" + e.Row("sys_sample_code").ToString.Replace("'", "''") + "'")

                    If rows.Length > 0 Then
                        currentUpdatingRow = rows(rows.Length - 1)
                    Else
                        currentUpdatingRow = Nothing
                    End If
                End If

                If currentUpdatingRow IsNot Nothing Then currentUpdatingRow("sys_sample_code") = e.ProposedValue

                updatingRecord = False
            End If
        End If
    End Sub

End Class
