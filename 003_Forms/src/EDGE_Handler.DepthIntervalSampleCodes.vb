' Derives sys_sample_code, and often parent_sample_code, for a data row whose column has changed,
' building it from the row's location, sample date, depth, sample type and matrix, plus lookup
' tables. Each handler takes DataColumnChangeEventArgs and writes straight into e.Row, and each
' does nothing while IsLoading is set or IsEdge is false. The two schema-driven handlers share
' copyCounter, which toggles when a generated code collides. They also share the settings
' schemaSep, schemaDate, schemaDateToEnd, schemaSPM, filtered_id and normalType, and when they
' rename a row, matching WaterLevel_Purge rows are renamed too so they stay linked. Every
' DataTable.Select filter doubles single quotes in the values it embeds.
Imports SyreRa.EDP
Imports System.Text.RegularExpressions
Imports SyreRa.Common
Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Builds a dotted code
    ''' "&lt;loc&gt;.&lt;datetime&gt;.&lt;depth&gt;&lt;class&gt;&lt;medium&gt;", or
    ''' "QC.&lt;datetime&gt;.&lt;xx&gt;" for sample types whose class is LAB. Nothing is written
    ''' unless both sys_loc_code and sample_type_code are non-empty.
    ''' </summary>
    Private Sub EDGE_LocDateTimeDepth_MN2(e As DataColumnChangeEventArgs)
        If IsEdge And Not IsLoading Then
            Dim samptype As String = e.Row.Item("sample_type_code").ToString
            Dim sys_loc_code As String = e.Row.Item("sys_loc_code").ToString
            If Not String.IsNullOrEmpty(sys_loc_code) AndAlso Not String.IsNullOrEmpty(samptype) Then
                ' depth stays "000" when start_depth does not parse. An end_depth alone, without a
                ' start, is ignored.
                Dim depth As String = "000"
                Dim depth_dec As Decimal = Nothing
                Dim endDepth_dec As Decimal = Nothing
                ' Only a parsable start_depth decides whether a depth is encoded. end_depth then
                ' picks between an interval and a point depth.
                If Not String.IsNullOrEmpty(depth_dec) AndAlso _
                 Decimal.TryParse(e.Row.Item("start_depth").ToString, depth_dec) Then
                    If Decimal.TryParse(e.Row.Item("end_depth").ToString, endDepth_dec) Then
                        If Not depth_dec = endDepth_dec Then
                            ' An interval encodes only its thickness in tenths, not where it
                            ' starts. For example, start 1.5 and end 3.0 give (3.0 - 1.5) * 10 =
                            ' 15, so the depth is "I15".
                            depth = "I" & ((endDepth_dec - depth_dec) * 10).ToString("00")
                        Else
                            ' Equal start and end count as a point depth. For example, 2.5 * 10 =
                            ' 25 is formatted as "025".
                            depth = (depth_dec * 10).ToString("000")
                        End If
                    Else
                        depth = (depth_dec * 10).ToString("000")
                    End If
                End If


                ' With no parsable sample_date the ten zeros stay in place. Otherwise the value is
                ' a two-digit year, month, day, hour and minute, which is also ten characters.
                Dim datetime As String = "0000000000"
                Dim dateTime_date As Date = Nothing
                If Date.TryParse(e.Row.Item("sample_date").ToString, dateTime_date) Then
                    datetime = dateTime_date.ToString("yyMMddHHmm")
                End If

                ' The class comes from rt_sample_type's SAMPLE_TYPE_CLASS for the first matching
                ' row. It stays empty if the table is absent, nothing matches or the class is
                ' null.
                Dim sampleSuffix As String = String.Empty
                Dim dr As DataRow()
                If Efd.package.Tables.Contains("rt_sample_type") Then
                    dr = Efd.package.Tables("rt_sample_type").Select(String.Format("SAMPLE_TYPE_CODE = '{0}'", samptype.Replace("'", "''")))
                    If dr.Length > 0 AndAlso Not dr(0).IsNull("SAMPLE_TYPE_CLASS") Then
                        sampleSuffix = dr(0).Item("SAMPLE_TYPE_CLASS").ToString
                    End If
                End If
                Dim SampleMedium As String = String.Empty
                If Not e.Row.IsNull("Medium") Then
                    ' String.Compare with ignoreCase True skips any casing of "Water", so water
                    ' rows get no medium part at all.
                    If String.Compare(e.Row.Item("Medium").ToString, "Water", True) <> 0 Then
                        If Efd.package.Tables.Contains("rt_medium") Then
                            dr = Efd.package.Tables("rt_medium").Select(String.Format("medium_code = '{0}'", e.Row.Item("Medium").ToString.Replace("'", "''")))
                            ' The medium part comes from rt_medium's remark. A remark that
                            ' mentions sys_sample_code contributes only its last character, and
                            ' any other remark is used whole.
                            If dr.Length > 0 AndAlso Not dr(0).IsNull("remark") Then
                                If dr(0).Item("remark").ToString.Contains("sys_sample_code") Then
                                    Dim tempString As String = dr(0).Item("remark").ToString
                                    SampleMedium = tempString(tempString.Length - 1)
                                Else
                                    SampleMedium = dr(0).Item("remark").ToString
                                End If
                            End If
                        End If
                    End If
                End If

                ' The class is compared upper-cased, so "lab" and "Lab" also take the QC branch.
                If sampleSuffix.ToUpper.Equals("LAB") Then
                    ' Strings.Right keeps the last two characters, for example "QC-FB" gives "FB".
                    ' A shorter type is used whole.
                    Dim right_samptype As String = Strings.Right(samptype, 2)
                    e.Row.Item("sys_sample_code") = String.Format("QC.{0}.{1}", datetime, right_samptype)
                    If Not e.Row.IsNull("parent_sample_code") Then
                        e.Row.Item("parent_sample_code") = DBNull.Value
                    End If
                Else
                    ' For example, loc "MW1", depth "025", class "N" and no medium give
                    ' "MW1.<datetime>.025N", with no separator between depth, class and medium.
                    e.Row.Item("sys_sample_code") = String.Format("{0}.{1}.{2}{3}{4}", sys_loc_code, _
                                                              datetime, _
                                                              depth, _
                                                              sampleSuffix, _
                                                              SampleMedium)

                    ' Plain "SAMPLE" rows lose any parent. Types other than SAMPLE and QC-FR leave
                    ' parent_sample_code as it is.
                    If samptype.ToUpper.Equals("SAMPLE") Then
                        If Not e.Row.IsNull("parent_sample_code") Then
                            e.Row.Item("parent_sample_code") = DBNull.Value
                        End If
                    ElseIf samptype.ToUpper.Equals("QC-FR") Then
                        ' The parent is built with a fixed "S" where the class goes and no medium
                        ' part. It therefore equals a parent's own code only when that parent's
                        ' class is "S" and its medium part is empty.
                        e.Row.Item("parent_sample_code") = String.Format("{0}.{1}.{2}S", sys_loc_code, datetime, depth)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Numbers samples per location as "&lt;loc&gt;-e&lt;n&gt;", where n is one past the highest
    ''' number already used by other rows of that location. For matrix "SO",
    ''' "(&lt;start&gt;-&lt;end&gt;&lt;unit&gt;)" is appended.
    ''' </summary>
    Private Sub EDGE_ifMatrixSO_LocCountSDepthEDepth(e As DataColumnChangeEventArgs)
        Dim dr As DataRow = e.Row

        If Not IsLoading Then
            ' Comment rows, as judged by Efd.IsCommentRow, never get a code.
            If IsEdge AndAlso Not Efd.IsCommentRow(e.Row) Then
                If IsEdge AndAlso Not dr.IsNull("sys_loc_code") AndAlso Not dr.IsNull("sample_matrix_code") Then

                    Dim sampleIndex As String

                    ' An "SO" row needs start_depth, end_depth and depth_unit all present.
                    ' Otherwise the method leaves the row unchanged.
                    If (dr.Item("sample_matrix_code").ToString.ToUpper = "SO") AndAlso (dr.IsNull("start_depth") OrElse dr.IsNull("end_depth") OrElse dr.IsNull("depth_unit")) Then
                        Exit Sub
                    End If

                    ' The index comes from text inside parentheses in task_code, for example
                    ' "T(3)" gives "3". A "(" at position 0, or a ")" that does not follow the
                    ' "(", yields no index.
                    If dr.Item("task_code").ToString.IndexOf("(") > 0 AndAlso dr.Item("task_code").ToString.IndexOf(")") > dr.Item("task_code").ToString.IndexOf("(") Then
                        sampleIndex = dr.Item("task_code").ToString.Substring(dr.Item("task_code").ToString.IndexOf("(") + 1, dr.Item("task_code").ToString.IndexOf(")") - dr.Item("task_code").ToString.IndexOf("(") - 1)
                    Else
                        sampleIndex = ""
                    End If

                    Dim dblSampleIndex As Double

                    Dim sys_loc_code As String = dr.Item("sys_loc_code").ToString

                    ' The LIKE pattern picks codes beginning "<loc>-e". The extra equality keeps
                    ' rows from other locations out even when their codes share that prefix.
                    Dim drs As DataRow() = dr.Table.Select(String.Format("sys_sample_code like '{0}-e%' and sys_loc_code='{0}'", sys_loc_code.Replace("'", "''")))

                    If drs.Length > 0 Then
                        'We will find samples that followed the pattern
                        Dim tempLoc As String = sys_loc_code
                        Dim tempLen As Integer = tempLoc.Length
                        ' shortLen is where the number starts. For loc "B12" it is 3 + 2 = 5, so
                        ' "B12-e7" yields segment "7", and "B12-e7-2" cuts at the next hyphen and
                        ' also yields "7".
                        Dim shortLen As Integer = tempLen + "-e".Length
                        Dim lastIndex As Integer = 0

                        For Each row As DataRow In drs
                            ' The row being edited is skipped so that its own old number cannot
                            ' raise the maximum.
                            If Not row.Equals(e.Row) Then
                                Dim j As Integer
                                Dim fullCode As String = row.Item("sys_sample_code").ToString
                                Dim segmentCode As String
                                If fullCode.IndexOf("-", shortLen) < 1 Then
                                    segmentCode = fullCode.Substring(shortLen)
                                Else
                                    segmentCode = fullCode.Substring(shortLen, fullCode.IndexOf("-", shortLen) - shortLen)
                                End If
                                ' Only segments that parse as whole numbers count toward the
                                ' maximum. Anything else is ignored, and lastIndex stays 0 if none
                                ' parse.
                                If Int32.TryParse(segmentCode, j) Then
                                    If j > lastIndex Then
                                        lastIndex = j
                                    End If
                                End If
                            End If
                        Next

                        If dr.Item("sample_matrix_code").ToString.ToUpper = "SO" Then
                            ' + binds tighter than &, so lastIndex + 1 is added before joining.
                            ' For example, lastIndex 3 with depths 0 and 2 in "ft" gives
                            ' "B12-e4(0-2ft)".
                            dr.Item("sys_sample_code") = sys_loc_code & "-e" & lastIndex + 1 & "(" & dr.Item("start_depth").ToString & "-" & dr.Item("end_depth").ToString & dr.Item("depth_unit").ToString & ")"

                        Else

                            If Not String.IsNullOrEmpty(sampleIndex) Then
                                ' A non-numeric task index leaves sys_sample_code unchanged on
                                ' this path.
                                If Double.TryParse(sampleIndex.ToString, dblSampleIndex) Then
                                    ' The task index is added on top of the next number. For
                                    ' example, lastIndex 3 and index 2 give "B12-e6".
                                    dr.Item("sys_sample_code") = sys_loc_code & "-e" & lastIndex + 1 + dblSampleIndex

                                End If
                            Else
                                dr.Item("sys_sample_code") = sys_loc_code & "-e" & lastIndex + 1
                            End If

                        End If

                    Else
                        ' With no earlier codes at the location, counting starts at 1.
                        If dr.Item("sample_matrix_code").ToString.ToUpper = "SO" Then
                            dr.Item("sys_sample_code") = sys_loc_code & "-e" & 1 & "(" & dr.Item("start_depth").ToString & "-" & dr.Item("end_depth").ToString & dr.Item("depth_unit").ToString & ")"

                        Else

                            If Not String.IsNullOrEmpty(sampleIndex) Then

                                If Double.TryParse(sampleIndex.ToString, dblSampleIndex) Then
                                    ' With no earlier codes, the task index is used directly as
                                    ' the number, for example "B12-e2". A fractional index is kept
                                    ' in Double's default text form.
                                    dr.Item("sys_sample_code") = sys_loc_code & "-e" & dblSampleIndex

                                End If

                            Else
                                dr.Item("sys_sample_code") = sys_loc_code & "-e" & 1
                            End If

                        End If

                    End If


                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds "&lt;loc&gt;&lt;sep&gt;&lt;date&gt;[&lt;sep&gt;&lt;start&gt;[-&lt;end&gt;]]", or the
    ''' same with the date moved to the end, and links parent rows and water-level rows to the new
    ''' code.
    ''' </summary>
    Private Sub EDGE_LocSDepthEDepthDate(e As DataColumnChangeEventArgs, adder As Integer)
        Dim dr As DataRow = e.Row

        If Not IsLoading Then
            If IsEdge Then

                Dim isEmpty As Boolean = String.IsNullOrEmpty(dr.Item("sys_sample_code").ToString)
                Dim CurrentCode As String = String.Empty
                If Not isEmpty Then
                    CurrentCode = dr.Item("sys_sample_code").ToString
                End If
                ' CurrentCode is captured before any overwrite. It is used both here and later to
                ' find WaterLevel_Purge rows that still carry the old code.
                Dim SPM_exists As Boolean = ((Efd.Tables("SampleSPM_v1")).Select(String.Format("sys_sample_code='{0}'", CurrentCode.Replace("'", "''")))).Length > 0

                ' The code is regenerated when schemaSPM is "REPLACE" in any casing, or when no
                ' SampleSPM_v1 row already uses the current code.
                If schemaSPM.ToUpper = "REPLACE" OrElse SPM_exists = False Then
                    Dim new_SamplecodePart1 As String = String.Empty
                    ' The separator defaults to "_". A schemaSep of "X" means no separator, and
                    ' any other value is used as given.
                    Dim separator As String = "_"
                    If Not schemaSep = String.Empty Then
                        If schemaSep = "X" Then
                            separator = ""
                        Else
                            separator = schemaSep
                        End If
                    End If

                    ' schemaDate, when set, is used as a .NET custom date format string in place
                    ' of "yyyyMMdd".
                    Dim new_datetime As String = "yyyyMMdd"
                    If Not schemaDate = String.Empty Then
                        new_datetime = schemaDate
                    End If

                    ' "X" marks a missing depth, and the layout and parent lookup below test for
                    ' that marker.
                    Dim new_startDepth As String
                    If Not dr.Item("start_depth").ToString.Length = 0 Then
                        new_startDepth = dr.Item("start_depth").ToString
                    Else
                        new_startDepth = "X"
                    End If

                    Dim new_endDepth As String
                    If Not dr.Item("end_depth").ToString.Length = 0 Then
                        new_endDepth = dr.Item("end_depth").ToString
                    Else
                        new_endDepth = "X"
                    End If

                    Dim new_datetime_date As Date
                    ' The row needs a non-empty sys_loc_code and a parsable sample_date. Otherwise
                    ' no code is produced and nothing changes.
                    If Not dr.Item("sys_loc_code").ToString.Length <= 0 AndAlso dr.Item("sample_date").ToString.Length > 0 AndAlso Date.TryParse(dr.Item("sample_date").ToString, new_datetime_date) Then

                        ' With separator "_", loc "MW1", start 5 and end 10, the results are: no
                        ' start gives "MW1_<date>", and an end is then ignored; start only gives
                        ' "MW1_<date>_5"; both give "MW1_<date>_5-10". DATE_TO_END moves the date
                        ' last, as in "MW1_5-10_<date>".
                        If new_startDepth = "X" Then
                            new_SamplecodePart1 = String.Format("{0}{1}{2}", dr.Item("sys_loc_code").ToString, separator, new_datetime_date.ToString(new_datetime))

                        ElseIf new_endDepth = "X" Then
                            If schemaDateToEnd = "DATE_TO_END" Then
                                new_SamplecodePart1 = String.Format("{0}{1}{2}{3}{4}", dr.Item("sys_loc_code").ToString, separator, new_startDepth, separator, new_datetime_date.ToString(new_datetime))
                            Else
                                new_SamplecodePart1 = String.Format("{0}{1}{2}{3}{4}", dr.Item("sys_loc_code").ToString, separator, new_datetime_date.ToString(new_datetime), separator, new_startDepth)
                            End If
                        Else
                            If schemaDateToEnd = "DATE_TO_END" Then
                                new_SamplecodePart1 = String.Format("{0}{1}{2}-{3}{4}{5}", dr.Item("sys_loc_code").ToString, separator, new_startDepth, new_endDepth, separator, new_datetime_date.ToString(new_datetime))
                            Else
                                new_SamplecodePart1 = String.Format("{0}{1}{2}{3}{4}-{5}", dr.Item("sys_loc_code").ToString, separator, new_datetime_date.ToString(new_datetime), separator, new_startDepth, new_endDepth)
                            End If
                        End If

                        ' "_F" is appended only when filtered_screened reads "filtered" in any
                        ' casing and filtered_id is "y".
                        If Not String.IsNullOrEmpty(dr.Item("filtered_screened").ToString) AndAlso dr.Item("filtered_screened").ToString.ToLower = "filtered" AndAlso filtered_id.ToLower = "y" Then
                            new_SamplecodePart1 = new_SamplecodePart1 + "_F"

                        End If

                        ' An empty EDGE_rowID takes the new-row path, which checks for collisions
                        ' and renames water-level rows. A non-empty one assigns the code directly.
                        If String.IsNullOrEmpty(dr.Item("EDGE_rowID").ToString) Then
                            'If New Row -----------------------------------------------
                            Dim str As String = String.Format("sys_sample_code='{0}'", new_SamplecodePart1.Replace("'", "''"))
                            ' Rows already holding the new code are counted in the Efd table that
                            ' shares this row's table name.
                            Dim count = Efd.Tables(e.Row.Table.TableName).Select(str).Count
                            ' With copyCounter 0, one existing holder is tolerated. With
                            ' copyCounter 1, any holder counts as a collision.
                            If count < (2 - copyCounter) Then

                                dr.Item("sys_sample_code") = new_SamplecodePart1

                                Dim loc As String = dr.Item("sys_loc_code").ToString

                                Dim parentDataRows As DataRow()
                                ' Parent candidates are normalType rows at the same location, and
                                ' also at the same start_depth when one is known.
                                If new_startDepth = "X" Then
                                    parentDataRows = dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loc.Replace("'", "''")))
                                Else
                                    parentDataRows = dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, loc.Replace("'", "''"), new_startDepth))
                                End If

                                ' The loop overwrites on each candidate, so the last one with a
                                ' code wins. A row whose type does not need a parent gets its
                                ' parent cleared, but only when some candidate exists.
                                For Each row As DataRow In parentDataRows
                                    If Not row.Equals(e.Row) Then
                                        If Not row.Item("sys_sample_code") Is DBNull.Value Then
                                            If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(e.Row.Item("sample_type_code")) Then
                                                dr.Item("parent_sample_code") = row.Item("sys_sample_code")
                                            Else
                                                dr.Item("parent_sample_code") = DBNull.Value
                                            End If
                                        End If
                                    End If
                                Next

                                ' WaterLevel_Purge rows that held the old code at this location
                                ' take the new code and the parsed sample date, so they stay
                                ' attached.
                                Dim waterLevelDataRows As DataRow() = Me.WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", dr.Item("sys_loc_code").ToString.Replace("'", "''"), CurrentCode.Replace("'", "''")))
                                For Each row As DataRow In waterLevelDataRows
                                    row.Item("sys_sample_code") = new_SamplecodePart1
                                    row.Item("sample_date") = new_datetime_date
                                Next

                            Else
                                ' On a collision copyCounter flips, which changes the tolerance of
                                ' the next check. The suffix is the FieldSample_v1 row count plus
                                ' one, so 40 rows give "<code>-41".
                                If copyCounter = 0 Then
                                    copyCounter = 1
                                Else
                                    copyCounter = 0
                                End If
                                ' On this path, parent_sample_code and water-level rows are not
                                ' updated.
                                dr.Item("sys_sample_code") = new_SamplecodePart1 & "-" & (Me.FieldSample_v1.Rows.Count + 1).ToString


                            End If
                        Else
                            '--------second time through ----------------------------------
                            dr.Item("sys_sample_code") = new_SamplecodePart1

                            ' On this path the code is set without a collision check and
                            ' water-level rows are not renamed. Only the parent link is refreshed,
                            ' by the same rules as above.
                            Dim loc As String = dr.Item("sys_loc_code").ToString
                            Dim parentDataRows As DataRow()

                            If new_startDepth = "X" Then
                                parentDataRows = dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loc.Replace("'", "''")))
                            Else
                                parentDataRows = dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, loc.Replace("'", "''"), new_startDepth))
                            End If

                            For Each row As DataRow In parentDataRows
                                If Not row.Equals(e.Row) Then
                                    If Not row.Item("sys_sample_code") Is DBNull.Value Then
                                        If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(e.Row.Item("sample_type_code")) Then
                                            dr.Item("parent_sample_code") = row.Item("sys_sample_code")
                                        Else
                                            dr.Item("parent_sample_code") = DBNull.Value
                                        End If
                                    End If
                                End If
                            Next

                        End If

                    End If
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' A variant of the layout above that adds sample_matrix_code. For FD, FR, FB and TB types it
    ''' leaves out the location and appends the type and an index.
    ''' </summary>
    Private Sub EDGE_LocDateMatrixDepth_Type2(e As DataColumnChangeEventArgs, adder As Integer)
        Dim dr As DataRow = e.Row

        If Not IsLoading Then
            If IsEdge Then

                Dim isEmpty As Boolean = String.IsNullOrEmpty(dr.Item("sys_sample_code").ToString)
                Dim CurrentCode As String = String.Empty
                If Not isEmpty Then
                    CurrentCode = dr.Item("sys_sample_code").ToString
                End If
                Dim SPM_exists As Boolean = ((Efd.Tables("SampleSPM_v1")).Select(String.Format("sys_sample_code='{0}'", CurrentCode.Replace("'", "''")))).Length > 0

                ' The same regeneration rule as in EDGE_LocSDepthEDepthDate applies, based on
                ' schemaSPM and SampleSPM_v1.
                If schemaSPM.ToUpper = "REPLACE" OrElse SPM_exists = False Then
                    Dim new_SamplecodePart1 As String = String.Empty
                    Dim separator As String = "_"
                    If Not schemaSep = String.Empty Then
                        If schemaSep = "X" Then
                            separator = ""
                        Else
                            separator = schemaSep
                        End If
                    End If
                    Dim new_sampleType As String = String.Empty

                    If Not dr.Item("sample_type_code").ToString.Length = 0 Then
                        new_sampleType = dr.Item("sample_type_code").ToString

                    End If
                    Dim new_datetime As String = "yyyyMMdd"
                    If Not schemaDate = String.Empty Then
                        new_datetime = schemaDate
                    End If

                    Dim new_startDepth As String
                    If Not dr.Item("start_depth").ToString.Length = 0 Then
                        new_startDepth = dr.Item("start_depth").ToString
                    Else
                        new_startDepth = "X"
                    End If

                    Dim new_sampleMatrix As String = String.Empty
                    ' A non-empty sample_matrix_code is also required. Without it the row is left
                    ' unchanged.
                    If Not dr.Item("sample_matrix_code").ToString.Length = 0 Then
                        new_sampleMatrix = dr.Item("sample_matrix_code").ToString

                        Dim new_datetime_date As Date
                        If Not dr.Item("sys_loc_code").ToString.Length <= 0 AndAlso dr.Item("sample_date").ToString.Length > 0 AndAlso Date.TryParse(dr.Item("sample_date").ToString, new_datetime_date) Then

                            ' FB and TB never compute an index, so their codes end in the type and
                            ' 0, as in "_FB_0".
                            Dim dbl_indexFromSampleCode As Double = 0


                            If new_sampleType.ToUpper() = "FD" Or new_sampleType.ToUpper() = "FR" Then

                                'Get duplicate index from sample value instead of number of FD or FR samples currently in view
                                'EX: Instead of FD2 being renamed to FD3 because there was already an FD1, keep sample code as FD2 and use that value to rename sys_sample_code
                                Dim str_indexFromSampleCode As String = String.Empty
                                ' The digits after FD or FR and the separator are taken, with an
                                ' optional "_F" at the end, so "SW_FD_2" and "SW_FD_2_F" yield
                                ' "2". When no digits follow, the string stays empty and the
                                ' parse below fails, so the index is recounted below.
                                Dim regIndex As String = "(FD|FR)" + Regex.Escape(separator) + "(\d*)(_F)?$"
                                Dim indexMatch As Match = Regex.Match(CurrentCode, regIndex)
                                If indexMatch.Success Then
                                    str_indexFromSampleCode = indexMatch.Groups(2).Value
                                End If

                                'EX: if sample_type_code is "FD", we check to see if sys_sample_code is "FDSample, FD_Sample, FDX, FD-Sample, etc."
                                'in which case we get the value of the number written at the end of sys_sample_code to set dbl_indexFromSampleCode
                                If Not (Regex.IsMatch(CurrentCode, regIndex) AndAlso Double.TryParse(str_indexFromSampleCode, dbl_indexFromSampleCode)) Then

                                    ' When the current code carries no readable index, the
                                    ' fallback counts the rows of the same sample_type_code, this
                                    ' row included, and adds adder. For example, two FD rows with
                                    ' adder 1 give 3.
                                    Dim new_sampleCodeCondition As String = String.Format("sample_type_code = '{0}'", dr.Item("sample_type_code").ToString.Replace("'", "''"), String.Format("{0}", dr.Item("sample_type_code")))
                                    dbl_indexFromSampleCode = e.Row.Table.Select(new_sampleCodeCondition).Count + adder

                                End If
                            End If

                            ' With separator "_", matrix "WG", type FD and index 2, the results
                            ' are: no depth gives "<date>_WG_FD_2", or "WG_<date>_FD_2" with
                            ' DATE_TO_END; other types give "MW1_<date>_WG", or "MW1_WG_<date>".
                            If new_startDepth = "X" Then

                                If schemaDateToEnd = "DATE_TO_END" Then
                                    If new_sampleType.ToUpper = "FD" Or new_sampleType.ToUpper = "FR" Or new_sampleType.ToUpper.Equals("FB") Or new_sampleType.ToUpper.Equals("TB") Then
                                        new_SamplecodePart1 = String.Format("{0}{1}{2}{1}{3}{1}{4}", new_sampleMatrix, separator, new_datetime_date.ToString(new_datetime), new_sampleType, dbl_indexFromSampleCode)

                                    Else
                                        new_SamplecodePart1 = String.Format("{0}{1}{2}{1}{3}", dr.Item("sys_loc_code").ToString, separator, new_sampleMatrix, new_datetime_date.ToString(new_datetime))
                                    End If

                                Else
                                    If new_sampleType.ToUpper = "FD" Or new_sampleType.ToUpper = "FR" Or new_sampleType.ToUpper.Equals("FB") Or new_sampleType.ToUpper.Equals("TB") Then
                                        new_SamplecodePart1 = String.Format("{0}{1}{2}{1}{3}{1}{4}", new_datetime_date.ToString(new_datetime), separator, new_sampleMatrix, new_sampleType, dbl_indexFromSampleCode)
                                    Else
                                        new_SamplecodePart1 = String.Format("{0}{1}{2}{1}{3}", dr.Item("sys_loc_code").ToString, separator, new_datetime_date.ToString(new_datetime), new_sampleMatrix)
                                    End If
                                End If

                            Else
                                ' With start depth 5, QC types give "<date>_WG_5_FD_2", or
                                ' "WG_5_<date>_FD_2" with DATE_TO_END. Other types give
                                ' "MW1_<date>_WG_5", or "MW1_WG_5_<date>".
                                If schemaDateToEnd = "DATE_TO_END" Then
                                    If new_sampleType.ToUpper = "FD" Or new_sampleType.ToUpper = "FR" Or new_sampleType.ToUpper.Equals("FB") Or new_sampleType.ToUpper.Equals("TB") Then
                                        new_SamplecodePart1 = String.Format("{0}{1}{2}{1}{3}{1}{4}{1}{5}", new_sampleMatrix, separator, new_startDepth, new_datetime_date.ToString(new_datetime), new_sampleType, dbl_indexFromSampleCode)
                                    Else
                                        new_SamplecodePart1 = String.Format("{0}{1}{2}{1}{3}{1}{4}", dr.Item("sys_loc_code").ToString, separator, new_sampleMatrix, new_startDepth, new_datetime_date.ToString(new_datetime))
                                    End If


                                Else
                                    If new_sampleType.ToUpper = "FD" Or new_sampleType.ToUpper = "FR" Or new_sampleType.ToUpper.Equals("FB") Or new_sampleType.ToUpper.Equals("TB") Then
                                        new_SamplecodePart1 = String.Format("{0}{1}{2}{1}{3}{1}{4}{1}{5}", new_datetime_date.ToString(new_datetime), separator, new_sampleMatrix, new_startDepth, new_sampleType, dbl_indexFromSampleCode)
                                    Else
                                        new_SamplecodePart1 = String.Format("{0}{1}{2}{1}{3}{1}{4}", dr.Item("sys_loc_code").ToString, separator, new_datetime_date.ToString(new_datetime), new_sampleMatrix, new_startDepth)
                                    End If
                                End If
                            End If

                            ' The same "_F" rule applies as in EDGE_LocSDepthEDepthDate.
                            If Not String.IsNullOrEmpty(dr.Item("filtered_screened").ToString) AndAlso dr.Item("filtered_screened").ToString.ToLower = "filtered" AndAlso filtered_id.ToLower = "y" Then
                                new_SamplecodePart1 = new_SamplecodePart1 + "_F"

                            End If

                            If String.IsNullOrEmpty(dr.Item("EDGE_rowID").ToString) Then
                                'If New Row -----------------------------------------------
                                Dim str As String = String.Format("sys_sample_code='{0}'", new_SamplecodePart1.Replace("'", "''"))
                                ' The collision check and copyCounter tolerance work as in
                                ' EDGE_LocSDepthEDepthDate.
                                Dim count = Efd.Tables(e.Row.Table.TableName).Select(str).Count
                                If count < (2 - copyCounter) Then

                                    dr.Item("sys_sample_code") = new_SamplecodePart1

                                    Dim loc As String = dr.Item("sys_loc_code").ToString

                                    Dim parentDataRows As DataRow()
                                    ' Parent candidates are found the same way: normalType rows at
                                    ' the location, narrowed by start_depth when one is known.
                                    If new_startDepth = "X" Then
                                        parentDataRows = dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loc.Replace("'", "''")))
                                    Else
                                        parentDataRows = dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, loc.Replace("'", "''"), new_startDepth))
                                    End If


                                    For Each row As DataRow In parentDataRows
                                        If Not row.Equals(e.Row) Then
                                            If Not row.Item("sys_sample_code") Is DBNull.Value Then
                                                If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(e.Row.Item("sample_type_code")) Then
                                                    dr.Item("parent_sample_code") = row.Item("sys_sample_code")
                                                Else
                                                    dr.Item("parent_sample_code") = DBNull.Value
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' CurrentCode still holds the pre-rename code here, which is
                                    ' what lets these water-level rows be found.
                                    Dim waterLevelDataRows As DataRow() = Me.WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", dr.Item("sys_loc_code").ToString.Replace("'", "''"), CurrentCode.Replace("'", "''")))
                                    For Each row As DataRow In waterLevelDataRows
                                        row.Item("sys_sample_code") = new_SamplecodePart1
                                        row.Item("sample_date") = new_datetime_date
                                    Next

                                Else
                                    If copyCounter = 0 Then
                                        copyCounter = 1
                                    Else
                                        copyCounter = 0
                                    End If
                                    ' On a collision the row-count suffix is used, and parent and
                                    ' water-level rows are left untouched.
                                    dr.Item("sys_sample_code") = new_SamplecodePart1 & "-" & (Me.FieldSample_v1.Rows.Count + 1).ToString
                                End If
                            Else
                                '--------second time through ----------------------------------
                                dr.Item("sys_sample_code") = new_SamplecodePart1

                                ' Existing rows get the code directly, and only the parent link is
                                ' recomputed.
                                Dim loc As String = dr.Item("sys_loc_code").ToString
                                Dim parentDataRows As DataRow()

                                If new_startDepth = "X" Then
                                    parentDataRows = dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loc.Replace("'", "''")))
                                Else
                                    parentDataRows = dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, loc.Replace("'", "''"), new_startDepth))
                                End If

                                For Each row As DataRow In parentDataRows
                                    If Not row.Equals(e.Row) Then
                                        If Not row.Item("sys_sample_code") Is DBNull.Value Then
                                            If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(e.Row.Item("sample_type_code")) Then
                                                dr.Item("parent_sample_code") = row.Item("sys_sample_code")
                                            Else
                                                dr.Item("parent_sample_code") = DBNull.Value
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                        End If
                    End If
                End If
            End If

        End If
    End Sub

End Class
