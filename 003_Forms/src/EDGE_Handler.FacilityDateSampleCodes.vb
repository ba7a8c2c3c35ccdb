' Generates EDGE codes for a row as its columns change: sample codes from facility, location,
' type, date and a counter, a sample code from matrix, task, date and sampler, a task code from
' facility and start time, and location codes from location type and start date. Every generator
' acts only when IsLoading is false and IsEdge is true. Format settings come from shared fields
' such as schemaSep, schemaDate, schemaDateToEnd, schemaSPM and filtered_id. The first two sample
' generators also fill parent_sample_code through ParentSampleCodeRequired, carry a renamed code
' into WaterLevel_Purge, and toggle the shared copyCounter when a code is already taken. The rest
' are coded error checks that add or remove an EddErrors entry on one column, a cleanup of batch
' partners for nst samples, and a dispatcher for water level column changes.
Imports SyreRa.Common
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Extra
Imports SyreRa.EDP
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Types


Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    Private u As String

#Region "Code Generators"
    ''' <summary>
    ''' Builds sys_sample_code from facility, location, sample type, date and a per-type counter,
    ''' and puts the date before or after the type depending on schemaDateToEnd. The adder is added
    ''' to the counter so a caller can count a row that is not yet in the table. When the code
    ''' changes, the method also refreshes parent_sample_code and renames matching purge rows.
    ''' </summary>
    Private Sub EDGE_FacLocDateType(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)
        Dim row As DataRow = e.Row
        If Not IsLoading AndAlso IsEdge Then
            Dim noSampleCode As Boolean = String.IsNullOrEmpty(row("sys_sample_code").ToString)
            Dim oldSampleCode As String = String.Empty
            If Not noSampleCode Then
                oldSampleCode = row("sys_sample_code").ToString
            End If
            ' An existing code that is already in SampleSPM_v1 is kept unless schemaSPM is
            ' "REPLACE" in any letter case; otherwise a new code is built.
            Dim inSpm As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", oldSampleCode.Replace("'", "''"))).Length > 0
            If schemaSPM.ToUpper = "REPLACE" OrElse Not inSpm Then
                Dim sampleCode As String = String.Empty
                Dim separator As String = "_"
                ' The separator defaults to "_", the setting "X" means no separator, and any other
                ' non-empty setting is used as it stands.
                If schemaSep <> String.Empty Then
                    If schemaSep = "X" Then
                        separator = ""
                    Else
                        separator = schemaSep
                    End If
                End If
                Dim sampleType As String = String.Empty
                If row("sample_type_code").ToString.Length <> 0 Then
                    sampleType = row("sample_type_code").ToString
                End If
                Dim dateFormat As String = "yyyyMMdd"
                If schemaDate <> String.Empty Then
                    dateFormat = schemaDate
                End If
                Dim facilityCode As String = GetFacilityCode()
                Dim sampleDate As Date
                ' No code is built unless the row has a location and a sample_date that parses as
                ' a date, so a partly filled row keeps its current code.
                If row("sys_loc_code").ToString.Length > 0 AndAlso row("sample_date").ToString.Length > 0 AndAlso Date.TryParse(row("sample_date").ToString, sampleDate) Then
                    Dim count As Double
                    Dim filter As String = String.Format("sample_type_code = '{0}'", row("sample_type_code"), String.Format("{0}", row("sample_type_code")))
                    ' The counter is the number of rows in the same table with the same
                    ' sample_type_code, plus adder. For example, 2 matching rows and adder 0 give
                    ' 2.
                    count = e.Row.Table.Select(filter).Count + adder
                    ' A zero count becomes 1. For example, no matching rows and adder 0 give 1, so
                    ' a counted code never ends in 0.
                    If count = 0 Then
                        count = 1
                    End If
                    ' With DATE_TO_END, FD and FR codes drop the location, as in F1_FD_<date>_3,
                    ' FB and TB codes drop both location and counter, as in F1_TB_<date>, and
                    ' other types give F1_MW1_N_<date>_3.
                    If schemaDateToEnd = "DATE_TO_END" Then
                        If sampleType.ToUpper = "FD" Or sampleType.ToUpper = "FR" Then
                            sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", facilityCode, separator, sampleType, separator, sampleDate.ToString(dateFormat), separator, count)
                        ElseIf sampleType.ToUpper.Equals("FB") Or sampleType.ToUpper.Equals("TB") Then
                            sampleCode = String.Format("{0}{1}{2}{3}{4}", facilityCode, separator, sampleType, separator, sampleDate.ToString(dateFormat))
                        Else
                            sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}", facilityCode, separator, row("sys_loc_code").ToString, separator, sampleType, separator, sampleDate.ToString(dateFormat), separator, count)
                        End If
                    ElseIf sampleType.ToUpper = "FD" Or sampleType.ToUpper = "FR" Then
                        sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", facilityCode, separator, sampleDate.ToString(dateFormat), separator, sampleType, separator, count)
                    ElseIf sampleType.ToUpper.Equals("FB") Or sampleType.ToUpper.Equals("TB") Then
                        sampleCode = String.Format("{0}{1}{2}{3}{4}", facilityCode, separator, sampleDate.ToString(dateFormat), separator, sampleType)
                    Else
                        sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}", facilityCode, separator, row("sys_loc_code").ToString, separator, sampleDate.ToString(dateFormat), separator, sampleType, separator, count)
                    End If
                    ' The "_F" suffix always uses an underscore, whatever the separator, and is
                    ' added only when filtered_screened is "filtered" and filtered_id is "y", both
                    ' in any letter case.
                    If Not String.IsNullOrEmpty(row("filtered_screened").ToString) AndAlso row("filtered_screened").ToString.ToLower = "filtered" AndAlso filtered_id.ToLower = "y" Then
                        sampleCode &= "_F"
                    End If
                    ' Rows without an EDGE_rowID get a duplicate check before the code is written.
                    ' Rows that have one get the new code directly.
                    If String.IsNullOrEmpty(row("EDGE_rowID").ToString) Then
                        Dim codeFilter As String = String.Format("sys_sample_code='{0}'", sampleCode.Replace("'", "''"))
                        ' The code is accepted while fewer than 2 - copyCounter rows already carry
                        ' it. That means at most one other row when copyCounter is 0, and none
                        ' when it is 1.
                        If Efd.Tables(e.Row.Table.TableName).Select(codeFilter).Count < 2 - copyCounter Then
                            row("sys_sample_code") = sampleCode
                            Dim locCode As String = row("sys_loc_code").ToString
                            ' Each normal row at the same location that already has a code
                            ' overwrites parent_sample_code in turn, so the last such row returned
                            ' by Select becomes the parent. Rows whose type does not need a parent
                            ' are set to DBNull instead.
                            Dim normalRows As DataRow() = row.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                            For Each normalRow As DataRow In normalRows
                                If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                    If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(CStr(e.Row("sample_type_code"))) Then
                                        row("parent_sample_code") = normalRow("sys_sample_code")
                                    Else
                                        row("parent_sample_code") = DBNull.Value
                                    End If
                                End If
                            Next
                            ' Purge rows at this location that still carry the old code are moved
                            ' to the new code and date, so they stay linked to this sample.
                            Dim purgeRows As DataRow() = WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", row("sys_loc_code").ToString.Replace("'", "''"), oldSampleCode.Replace("'", "''")))
                            For Each purgeRow As DataRow In purgeRows
                                purgeRow("sys_sample_code") = sampleCode
                                purgeRow("sample_date") = sampleDate
                            Next
                        Else
                            ' copyCounter flips between 0 and 1 on each clash, which changes the
                            ' limit used in the check above on the next call.
                            If copyCounter = 0 Then
                                copyCounter = 1
                            Else
                                copyCounter = 0
                            End If
                            ' On a clash, the code gets a suffix built from the FieldSample_v1 row
                            ' count plus one. For example, 12 rows give F1_MW1_<date>_N_3-13.
                            row("sys_sample_code") = sampleCode & "-" & (FieldSample_v1.Rows.Count + 1).ToString
                        End If
                    Else
                        ' Rows with an EDGE_rowID skip the duplicate check and the purge update,
                        ' but parent_sample_code is still refreshed as above.
                        row("sys_sample_code") = sampleCode
                        Dim locCode As String = row("sys_loc_code").ToString
                        Dim normalRows As DataRow() = row.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                        For Each normalRow As DataRow In normalRows
                            If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(CStr(e.Row("sample_type_code"))) Then
                                    row("parent_sample_code") = normalRow("sys_sample_code")
                                Else
                                    row("parent_sample_code") = DBNull.Value
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same rules as EDGE_FacLocDateType, but the code is facility, location and date
    ''' only, as in F1_MW1_&lt;date&gt;, with no type and no counter.
    ''' </summary>
    Private Sub EDGE_FacLocDate(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)
        Dim row As DataRow = e.Row
        If Not IsLoading AndAlso IsEdge Then
            Dim noSampleCode As Boolean = String.IsNullOrEmpty(row("sys_sample_code").ToString)
            Dim oldSampleCode As String = String.Empty
            If Not noSampleCode Then
                oldSampleCode = row("sys_sample_code").ToString
            End If
            Dim inSpm As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", oldSampleCode.Replace("'", "''"))).Length > 0
            If schemaSPM.ToUpper = "REPLACE" OrElse Not inSpm Then
                Dim sampleCode As String = String.Empty
                Dim separator As String = "_"
                If schemaSep <> String.Empty Then
                    If schemaSep = "X" Then
                        separator = ""
                    Else
                        separator = schemaSep
                    End If
                End If
                Dim facilityCode As String = GetFacilityCode()
                Dim dateFormat As String = "yyyyMMdd"
                If schemaDate <> String.Empty Then
                    dateFormat = schemaDate
                End If
                Dim sampleDate As Date
                If row("sys_loc_code").ToString.Length > 0 AndAlso row("sample_date").ToString.Length > 0 AndAlso Date.TryParse(row("sample_date").ToString, sampleDate) Then
                    sampleCode = String.Format("{0}{1}{2}{3}{4}", facilityCode, separator, row("sys_loc_code").ToString, separator, sampleDate.ToString(dateFormat))
                    If Not String.IsNullOrEmpty(row("filtered_screened").ToString) AndAlso row("filtered_screened").ToString.ToLower = "filtered" AndAlso filtered_id.ToLower = "y" Then
                        sampleCode &= "_F"
                    End If
                    If String.IsNullOrEmpty(row("EDGE_rowID").ToString) Then
                        Dim codeFilter As String = String.Format("sys_sample_code='{0}'", sampleCode.Replace("'", "''"))
                        ' The same duplicate limit as in EDGE_FacLocDateType applies. Because
                        ' there is no counter, two samples at one location on one day share a
                        ' code, so the second one takes the clash branch.
                        If Efd.Tables(e.Row.Table.TableName).Select(codeFilter).Count < 2 - copyCounter Then
                            row("sys_sample_code") = sampleCode
                            Dim locCode As String = row("sys_loc_code").ToString
                            Dim normalRows As DataRow() = row.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                            For Each normalRow As DataRow In normalRows
                                If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                    If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(CStr(e.Row("sample_type_code"))) Then
                                        row("parent_sample_code") = normalRow("sys_sample_code")
                                    Else
                                        row("parent_sample_code") = DBNull.Value
                                    End If
                                End If
                            Next
                            Dim purgeRows As DataRow() = WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", row("sys_loc_code").ToString.Replace("'", "''"), oldSampleCode.Replace("'", "''")))
                            For Each purgeRow As DataRow In purgeRows
                                purgeRow("sys_sample_code") = sampleCode
                                purgeRow("sample_date") = sampleDate
                            Next
                        Else
                            If copyCounter = 0 Then
                                copyCounter = 1
                            Else
                                copyCounter = 0
                            End If
                            row("sys_sample_code") = sampleCode & "-" & (FieldSample_v1.Rows.Count + 1).ToString
                        End If
                    Else
                        row("sys_sample_code") = sampleCode
                        Dim locCode As String = row("sys_loc_code").ToString
                        Dim normalRows As DataRow() = row.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                        For Each normalRow As DataRow In normalRows
                            If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(CStr(e.Row("sample_type_code"))) Then
                                    row("parent_sample_code") = normalRow("sys_sample_code")
                                Else
                                    row("parent_sample_code") = DBNull.Value
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a sample code of the form matrix-task-date-sampler-counter, as in
    ''' WG-T1-&lt;date&gt;-AB-007, with "-" as the default separator.
    ''' </summary>
    Private Sub EDGE_MatrixDateTimeSampler(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)
        Dim row As DataRow = e.Row
        If Not IsLoading AndAlso IsEdge Then
            Dim noSampleCode As Boolean = String.IsNullOrEmpty(row("sys_sample_code").ToString)
            Dim oldSampleCode As String = String.Empty
            If Not noSampleCode Then
                oldSampleCode = row("sys_sample_code").ToString
            End If
            Dim inSpm As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", oldSampleCode.Replace("'", "''"))).Length > 0
            ' The code is built only when sample_matrix_code, task_code, sampler and sys_loc_code
            ' are all non-empty. A missing one leaves the current code unchanged.
            If schemaSPM.ToUpper = "REPLACE" OrElse Not inSpm Then
                Dim separator As String = "-"
                If schemaSep <> String.Empty Then
                    If schemaSep = "X" Then
                        separator = ""
                    Else
                        separator = schemaSep
                    End If
                End If
                Dim dateFormat As String = "yyyyMMdd"
                If schemaDate <> String.Empty Then
                    dateFormat = schemaDate
                End If
                Dim matrix As String = String.Empty
                If row("sample_matrix_code").ToString.Length <> 0 Then
                    matrix = row("sample_matrix_code").ToString
                    Dim taskCode As String = String.Empty
                    If row("task_code").ToString.Length <> 0 Then
                        taskCode = row("task_code").ToString
                        Dim sampler As String = String.Empty
                        If row("sampler").ToString.Length <> 0 Then
                            sampler = row("sampler").ToString
                            ' The counter is the FieldSample_v1 row count padded to three digits,
                            ' so 7 gives "007" and 1234 stays "1234". Nothing checks whether the
                            ' code already exists.
                            Dim rowCount As Integer = FieldSample_v1.Rows.Count
                            Dim counter As String = rowCount.ToString("000")
                            Dim sampleCode As String = String.Empty
                            Dim sampleDate As Date = Date.MinValue
                            ' The result of TryParse is ignored. A sample_date that does not parse
                            ' gives Date.MinValue, so the code still gets a date part.
                            Date.TryParse(row("sample_date").ToString, sampleDate)
                            If row("sys_loc_code").ToString.Length > 0 Then
                                sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}", matrix, separator, taskCode, separator, sampleDate.ToString(dateFormat), separator, sampler, separator, counter)
                                If Not String.IsNullOrEmpty(row("filtered_screened").ToString) AndAlso row("filtered_screened").ToString.ToLower = "filtered" AndAlso filtered_id.ToLower = "y" Then
                                    sampleCode &= "_F"
                                End If
                                row("sys_sample_code") = sampleCode
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds task_code as facilities_date_time, as in F1_&lt;yyyyMMdd&gt;_1405 for a start at
    ''' 14:05, or only date_time when GetFacilityCodes returns an empty string. It runs only when
    ''' the Trigger_Task_Code_Generator option is on.
    ''' </summary>
    Private Sub EDGE_FacDateTime(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)
        If OptionsEdge.GetInstance().Trigger_Task_Code_Generator Then
            Dim row As DataRow = e.Row
            ' A task_code that matches a scheduled_task_code in TaskSPM_v1 is left as it stands.
            If Not IsLoading AndAlso IsEdge AndAlso Efd.Tables("TaskSPM_v1").Select(String.Format("[{0}] = '{1}'", "scheduled_task_code", e.Row("task_code").ToString.Replace("'", "''"))).Count <= 0 Then
                Dim facilityCodes As String = GetFacilityCodes()
                Dim taskCode As String = String.Empty
                Dim separator As String = "_"
                ' Every branch sets the separator to "_", so task codes always use an underscore
                ' whatever schemaSep holds.
                If schemaSep <> String.Empty Then
                    If schemaSep = "X" Then
                        separator = "_"
                    Else
                        separator = "_"
                    End If
                End If
                Dim startDate As Date = Date.Now
                ' The date and time formats here are fixed and do not follow schemaDate. If
                ' start_date does not parse, task_code is not changed.
                If Date.TryParse(row("start_date").ToString, startDate) Then
                    If facilityCodes <> String.Empty Then
                        taskCode = String.Format("{0}{1}{2}{3}{4}", facilityCodes, separator, startDate.ToString("yyyyMMdd"), separator, startDate.ToString("HHmm"))
                    Else
                        taskCode = String.Format("{0}{1}{2}", startDate.ToString("yyyyMMdd"), separator, startDate.ToString("HHmm"))
                    End If
                    row("task_code") = taskCode
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds sys_loc_code as loc_type, start date and a sequence number, and keeps the loc_desc
    ''' error in line with the result.
    ''' </summary>
    Private Sub EDGE_LocTypeDate(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not IsLoading AndAlso IsEdge Then
            Dim dateFormat As String = "yyyyMMdd"
            If schemaDate <> String.Empty Then
                dateFormat = schemaDate
            End If
            Dim startDate As Date
            ' Only location types listed in edgeLocTypes that also have a start_date that parses
            ' get a generated code.
            If Not row.IsNull("loc_type") AndAlso row("loc_type").ToString.Length > 0 AndAlso edgeLocTypes.Contains(row("loc_type").ToString) AndAlso Not row.IsNull("start_date") AndAlso Date.TryParse(row("start_date").ToString, startDate) Then
                Dim count As Double
                ' The counter counts rows of the same loc_type whose code already starts with type
                ' plus date, then adds one. For example, SB<date>-1 and SB<date>-2 existing gives
                ' SB<date>-3. A code this row already holds with that prefix is counted as well.
                Dim filter As String = String.Format("loc_type = '{0}' and sys_loc_code LIKE '{1}%'", row("loc_type"), String.Format("{0}{1}", row("loc_type"), startDate.ToString(dateFormat)))
                count = e.Row.Table.Select(filter).Count + 1
                row("sys_loc_code") = String.Format("{0}{1}-{2}", row("loc_type"), startDate.ToString(dateFormat), count)
                ' The loc_desc error is raised only for generated locations that lack a
                ' description. It is cleared on every other path, including rows that get no
                ' generated code.
                If row("loc_desc") Is DBNull.Value Then
                    AddError(e.Row, row.Table.Columns("loc_desc"), CType(18, EddErrors))
                Else
                    RemoveError(e.Row, row.Table.Columns("loc_desc"), CType(18, EddErrors))
                End If
            Else
                RemoveError(e.Row, row.Table.Columns("loc_desc"), CType(18, EddErrors))
            End If
        End If
    End Sub
#End Region

#Region "Custom Functions"
    ''' <summary>
    ''' Check if a needs_parent_sample parent is required
    ''' </summary>
    ''' <param name="sampleTypeCode">String</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Default to not required</remarks>
    Public Function ParentSampleCodeRequired(ByVal sampleTypeCode As String) As Boolean
        ' Reads needs_parent_sample from the first rt_sample_type row for the type. A missing
        ' table, no matching row or a null flag all return False, and only "Y" in any letter case
        ' returns True.
        If Efd.package.Tables.Contains("rt_sample_type") Then
            Dim typeRows As DataRow()
            typeRows = Efd.package.Tables("rt_sample_type").Select(String.Format("sample_type_code = '{0}'", sampleTypeCode))
            If typeRows.Length > 0 AndAlso Not typeRows(0).IsNull("needs_parent_sample") Then
                Return typeRows(0)("needs_parent_sample").ToString.ToUpper.Equals("Y")
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the parsed value of the date column, or the current time when the column is null or
    ''' cannot be parsed.
    ''' </summary>
    Private Function GetDate(row As DataRow, dateFieldName As String) As Date
        Dim dateString As String = IIf(row.IsNull(dateFieldName), "", row(dateFieldName))
        Dim dateValue As Date = Date.Now
        If Not Date.TryParse(dateString, dateValue) Then
            dateValue = Date.Now
        End If
        Return dateValue
    End Function

    ''' <summary>
    ''' Returns the index of the row whose date lies closest to comparisonDate, within the size of
    ''' timeSpan, or -1 if none does. When allowLaterThan is False, rows after comparisonDate are
    ''' skipped.
    ''' </summary>
    Private Function GetNearestDateRowIndex(rows As DataRow(), dateFieldName As String, comparisonDate As Date, timeSpan As TimeSpan, Optional allowLaterThan As Boolean = True) As Integer
        Dim index As Integer = -1
        ' The starting minimum is the window plus 1000 ticks, so the first row inside the window
        ' always wins over it.
        Dim minDateTime As TimeSpan = timeSpan.Add(New TimeSpan(1000))
        Dim count As Integer = rows.Count - 1
        For i As Integer = 0 To count
            ' Rows with a null or unparseable date count as the current time, through GetDate.
            Dim thisDate As Date = GetDate(rows(i), dateFieldName)
            Dim thisSpan As TimeSpan = comparisonDate - thisDate
            If allowLaterThan OrElse Date.Compare(thisDate, comparisonDate) <= 0 Then
                ' Sign is dropped through Duration, so a row 10 minutes after beats one 30 minutes
                ' before when later rows are allowed. On ties, the strict less-than keeps the
                ' earlier index.
                If thisSpan.Duration() <= timeSpan.Duration() AndAlso thisSpan.Duration() < minDateTime.Duration() Then
                    minDateTime = thisSpan
                    index = i
                End If
            End If
        Next
        Return index
    End Function
#End Region

#Region "Coded Check Errors"

#Region "Static Error Methods"
#End Region

#Region "Instance Error Methods"
    ''' <summary>
    ''' Compares the upper-cased sample_type_code with normalType, and adds the error on
    ''' sys_loc_code only for normal samples without a location. Any other state clears it.
    ''' </summary>
    Friend Sub ERR19(e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        '[sys_loc_code] CANNOT BE NULL FOR 'NORMAL' SAMPLES
        If row("sample_type_code") IsNot DBNull.Value AndAlso SyreRa.Common.Utilities.String.ToUpper(row("sample_type_code")) = normalType AndAlso row("sys_loc_code") Is DBNull.Value Then
            AddError(e.Row, e.Row.Table.Columns("sys_loc_code"), CType(8, EddErrors))
        Else
            RemoveError(e.Row, e.Row.Table.Columns("sys_loc_code"), CType(8, EddErrors))
        End If
    End Sub
    ''' <summary>
    ''' Flags a missing parent_sample_code only when the row has a sample type that needs a parent
    ''' according to rt_sample_type.
    ''' </summary>
    Friend Sub ERR21(e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If (row("parent_sample_code") Is DBNull.Value) AndAlso (row("sample_type_code") IsNot DBNull.Value) AndAlso ParentSampleCodeRequired(e.Row("sample_type_code")) Then
            AddError(e.Row, e.Row.Table.Columns("parent_sample_code"), CType(10, EddErrors))
        Else
            RemoveError(e.Row, e.Row.Table.Columns("parent_sample_code"), CType(10, EddErrors))
        End If
    End Sub
    ''' <summary>
    ''' The error stays on datum_start_date while any listed datum column is set and the start date
    ''' is null. Every other state clears it.
    ''' </summary>
    Friend Sub ERR27(e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        'datum_start_date is required if any of the other datum fields are present
        If ((row("datum_value") IsNot DBNull.Value) OrElse (row("datum_unit") IsNot DBNull.Value) OrElse (row("step_or_linear") IsNot DBNull.Value) OrElse (row("datum_collection_method_code") IsNot DBNull.Value) OrElse (row("datum_desc") IsNot DBNull.Value)) Then
            If (row("datum_start_date") Is DBNull.Value) Then
                AddError(e.Row, row.Table.Columns("datum_start_date"), CType(66, EddErrors))
                Exit Sub
            End If
        End If
        RemoveError(e.Row, row.Table.Columns("datum_start_date"), CType(66, EddErrors))
    End Sub
    ''' <summary>
    ''' The column names are passed in, so one check serves any pair of material and end depth
    ''' columns. It raises the same error code as ERR27, on the end depth column.
    ''' </summary>
    Friend Sub ERR28(e As System.Data.DataColumnChangeEventArgs, materialCol As String, endDepthCol As String)
        'end_depth is required if material is present
        If ((e.Row.IsNull(endDepthCol) OrElse e.Row(endDepthCol).ToString.Equals("")) And (Not e.Row.IsNull(materialCol))) Then
            AddError(e.Row, e.Row.Table.Columns(endDepthCol), CType(66, EddErrors))
        Else
            RemoveError(e.Row, e.Row.Table.Columns(endDepthCol), CType(66, EddErrors))
        End If
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Acts only for rows whose sample_type_code is "nst" in any letter case.
    ''' </summary>
    Friend Sub RemoveBatchRows(row As DataRow)
        If row("sample_type_code").ToString.ToLower.Equals("nst") Then
            ' The group codes of every group that lists this row's location as a member are
            ' gathered and matched against the parent samples below.
            Dim nsts As DataRow() = Efd.package.Tables("rt_group_member").Select(String.Format("member_code='{0}'", row("sys_loc_code").ToString.Replace("'", "''")))
            Dim locs As New List(Of String)
            For Each nst As DataRow In nsts
                locs.Add(CStr(nst("group_code")))
            Next
            Dim batchRows As DataRow() = Efd.Tables("FieldBatchPartner").Select(String.Format("sys_sample_code='{0}'", row("sys_sample_code").ToString.Replace("'", "''")))
            For Each batchRow As DataRow In batchRows
                ' A batch partner's parent is found through its EDGE_parent_rowID, matched against
                ' EDGE_rowID in FieldSample_v1.
                Dim parentRows As DataRow() = Efd.Tables("FieldSample_v1").Select(String.Format("EDGE_rowID='{0}'", batchRow("EDGE_parent_rowID").ToString))
                For Each parentRow As DataRow In parentRows
                    'find a parent whose sys_loc_code is in our list of nsts under the well
                    If locs.Contains(parentRow("sys_loc_code").ToString) Then
                        'remove the field duplicate partner
                        batchRow.Delete()
                        ' Leaving the inner loop after Delete stops a second Delete call on the
                        ' same batch row when more than one parent matches.
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub

#Region "Copied Trigger Functions"
    ''' <summary>
    ''' Runs checks and derived values for the water level row, chosen by the lower-cased name of
    ''' the changed column. Cases with no calls do nothing.
    ''' </summary>
    Private Sub CheckWaterLevel_v1(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "sys_loc_code"
                EDGE_ERR06(e)
                RetrieveLNAPLCasRn(e)
                GetHistoricalWaterLevelCheck(e)
                HistoricalWaterLevelCheck(e)
                GetHistoricalLNAPLCheck(e)
                HistoricalLNAPLCheck(e)
                WaterLevelScreenDepthCheck(e)
                EDGE_GetWell_Info(e)
            Case "measurement_date"
                EDGE_ERR06(e)
            Case "water_level_depth"
                EDGE_ERR06(e)
                ERR03(e)
                HistoricalWaterLevelCheck(e)
                WaterLevelScreenDepthCheck(e)
                EDGE_WL_Warning(e)
                ' The depth and thickness columns are passed by name so that the thickness is
                ' refreshed whenever either depth changes.
                GetLnaplThickness(e.Row, "water_level_depth", "lnapl_depth", "lnapl_thickness_readonly")
            Case "lnapl_depth"
                HistoricalLNAPLCheck(e)
                GetLnaplThickness(e.Row, "water_level_depth", "lnapl_depth", "lnapl_thickness_readonly")
                LnaplERR(e)
            Case "historical_reference_elev"
                ERR03(e)
            Case "fld_qualifier"
                EDGE_WL_Warning(e)
            Case "dip_or_elevation"
                ERR03(e)
            Case "dtw_realtime"
            Case "bp_time_of_calibration"
            Case "bp_current"
            Case "depth_unit"
            Case "corrected_dtw"
            Case "logger_id"
        End Select
        ' water_level_elev has no case above. It triggers only the hydraulic gradient, and only
        ' when not loading, IsEdge is true and DoHydraulicContainmentCheck is on.
        If Not IsLoading AndAlso IsEdge AndAlso DoHydraulicContainmentCheck AndAlso e.Column.ColumnName.ToLower.Equals("water_level_elev") Then
            CalculateHydraulicGradient(e.Row)
        End If
    End Sub

#End Region

End Class
