' Generates sys_sample_code values for sample rows when a column changes, from location, sample
' date, optional start depth and, in two handlers, sample matrix and sample type. Each handler
' runs only when IsLoading is false and IsEdge is true, and it keeps a code found in SampleSPM_v1
' unless schemaSPM is REPLACE. Separator, date format and field order come from schemaSep,
' schemaDate and schemaDateToEnd. Rows without an EDGE_rowID are checked for duplicates with the
' shared copyCounter field, and matching WaterLevel_Purge rows are renamed. All three then link
' the row to a normal-type row through parent_sample_code.
Imports SyreRa.EDP
Imports System.Text.RegularExpressions

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region " Constants/Variables"

#End Region

#Region "EDGE Samples"

    ''' <summary>
    ''' Builds location, date, depth codes, or location, depth, date when schemaDateToEnd is
    ''' DATE_TO_END, with "_" as the default separator. For location MW1 and depth 5 under default
    ''' settings the result is MW1_, then the yyyyMMdd date, then _5. A blank start_depth drops the
    ''' depth part, giving MW1_ plus the date. Nothing is written unless sys_loc_code and
    ''' sample_date are filled and the date parses.
    ''' </summary>
    Private Sub EDGE_LocDateDepth(e As DataColumnChangeEventArgs, adder As Integer)
        With e.Row
            If Not IsLoading AndAlso IsEdge Then
                ' The code as it stands before regeneration is captured first, because the same
                ' value is the key for the SPM lookup and for the WaterLevel_Purge rows that must
                ' follow the rename.
                Dim blankCode As Boolean = String.IsNullOrEmpty(.Item("sys_sample_code").ToString())
                Dim oldCode As String = String.Empty
                If Not blankCode Then
                    oldCode = .Item("sys_sample_code").ToString()
                End If

                ' Apostrophes are doubled so the value forms a valid DataTable filter literal.
                ' When the old code is listed in SampleSPM_v1, the row is left untouched unless
                ' schemaSPM equals REPLACE in any letter case.
                Dim inSpm As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", oldCode.Replace("'", "''"))).Length > 0
                If schemaSPM.ToUpper() = "REPLACE" OrElse Not inSpm Then
                    Dim sampleCode As String = String.Empty
                    Dim separator As String = "_"
                    ' A schemaSep of X means no separator at all, so the parts run together, for
                    ' example MW1 directly followed by the date. Any other non-empty value
                    ' replaces the default.
                    If schemaSep <> String.Empty Then
                        If schemaSep = "X" Then
                            separator = ""
                        Else
                            separator = schemaSep
                        End If
                    End If

                    Dim sampleType As String = String.Empty
                    If .Item("sample_type_code").ToString().Length <> 0 Then
                        sampleType = .Item("sample_type_code").ToString()
                    End If

                    ' schemaDate, when set, goes straight into DateTime.ToString, so it follows
                    ' .NET format rules. A single letter there acts as a standard format
                    ' specifier, not a custom pattern.
                    Dim dateFormat As String = "yyyyMMdd"
                    If schemaDate <> String.Empty Then
                        dateFormat = schemaDate
                    End If

                    Dim depth As String
                    ' X marks a missing depth. Every later branch tests for it, and it also
                    ' decides whether the parent lookup filters on start_depth.
                    If .Item("start_depth").ToString().Length <> 0 Then
                        depth = .Item("start_depth").ToString()
                    Else
                        depth = "X"
                    End If

                    Dim sampleDate As DateTime
                    ' DateTime.TryParse reads sample_date with the current culture. If the
                    ' location is blank or the date cannot be parsed, the whole method ends
                    ' without changing the row.
                    If .Item("sys_loc_code").ToString().Length > 0 AndAlso .Item("sample_date").ToString().Length > 0 AndAlso DateTime.TryParse(.Item("sample_date").ToString(), sampleDate) Then
                        If depth = "X" Then
                            sampleCode = String.Format("{0}{1}{2}", .Item("sys_loc_code").ToString(), separator, sampleDate.ToString(dateFormat))
                        ElseIf schemaDateToEnd = "DATE_TO_END" Then
                            sampleCode = String.Format("{0}{1}{2}{3}{4}", .Item("sys_loc_code").ToString(), separator, depth, separator, sampleDate.ToString(dateFormat))
                        Else
                            sampleCode = String.Format("{0}{1}{2}{3}{4}", .Item("sys_loc_code").ToString(), separator, sampleDate.ToString(dateFormat), separator, depth)
                        End If

                        ' Rows with no EDGE_rowID go through the duplicate check and the
                        ' WaterLevel_Purge rename. Rows that have one take the new code directly
                        ' in the Else branch below.
                        If String.IsNullOrEmpty(.Item("EDGE_rowID").ToString()) Then
                            Dim codeFilter As String = String.Format("sys_sample_code='{0}'", sampleCode.Replace("'", "''"))
                            ' With copyCounter at 0, the new code is accepted while at most one
                            ' row in the table already carries it. With copyCounter at 1, it is
                            ' accepted only when none does. For example, if one other row holds
                            ' MW1_<date>_5 and copyCounter is 1, the check fails and the suffix
                            ' path runs.
                            If Efd.Tables(e.Row.Table.TableName).Select(codeFilter).Count() < 2 - copyCounter Then
                                .Item("sys_sample_code") = sampleCode
                                ' The row is looked up by location for its normal-type partner.
                                ' The location is escaped the same way as the codes.
                                Dim locCode As String = .Item("sys_loc_code").ToString()
                                Dim normalRows As DataRow()
                                ' Without a depth, the candidate parents are all normal-type rows
                                ' at the location. With a depth, start_depth must also match as
                                ' text, so 5 and 5.0 are different values.
                                If depth = "X" Then
                                    normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                                Else
                                    normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, locCode.Replace("'", "''"), depth))
                                End If
                                ' Every qualifying row overwrites parent_sample_code, so the last
                                ' match in Select order decides the result. The current row itself
                                ' and rows with a null code are skipped. If nothing qualifies,
                                ' parent_sample_code keeps its earlier value.
                                For Each normalRow As DataRow In normalRows
                                    If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                        ' Only FD and FR types, compared in upper case, receive
                                        ' the parent's code. Any other type has parent_sample_code
                                        ' cleared whenever a candidate row exists.
                                        If sampleType.ToUpper() = "FD" Or sampleType.ToUpper().Equals("FR") Then
                                            .Item("parent_sample_code") = normalRow("sys_sample_code")
                                        Else
                                            .Item("parent_sample_code") = DBNull.Value
                                        End If
                                    End If
                                Next

                                ' WaterLevel_Purge rows that pointed at the old code at this
                                ' location take the new code and the parsed sample date. This
                                ' keeps them linked after the rename.
                                For Each levelRow As DataRow In WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", .Item("sys_loc_code").ToString().Replace("'", "''"), oldCode.Replace("'", "''")))
                                    levelRow("sys_sample_code") = sampleCode
                                    levelRow("sample_date") = sampleDate
                                Next
                            Else
                                ' On a collision copyCounter flips between 0 and 1, which changes
                                ' the threshold used by the next call. The row is then given a
                                ' numbered variant of the code.
                                If copyCounter = 0 Then
                                    copyCounter = 1
                                Else
                                    copyCounter = 0
                                End If
                                ' The suffix is the FieldSample_v1 row count plus one. With 12
                                ' rows, MW1_<date>_5 becomes MW1_<date>_5-13. WaterLevel_Purge
                                ' rows and parent_sample_code are not touched on this path.
                                .Item("sys_sample_code") = sampleCode & "-" & (FieldSample_v1.Rows.Count + 1).ToString()
                            End If
                        Else
                            ' When EDGE_rowID is set, the code is written without the duplicate
                            ' check and without renaming WaterLevel_Purge rows. Only the parent
                            ' link is recomputed.
                            .Item("sys_sample_code") = sampleCode
                            Dim locCode As String = .Item("sys_loc_code").ToString()
                            Dim normalRows As DataRow()
                            If depth = "X" Then
                                normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                            Else
                                normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, locCode.Replace("'", "''"), depth))
                            End If
                            For Each normalRow As DataRow In normalRows
                                If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                    If sampleType.ToUpper() = "FD" Or sampleType.ToUpper().Equals("FR") Then
                                        .Item("parent_sample_code") = normalRow("sys_sample_code")
                                    Else
                                        .Item("parent_sample_code") = DBNull.Value
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds sample_matrix_code to the code, with "-" as the default separator. Nothing happens when
    ''' the matrix is blank. Default order is location, date, matrix, depth; with DATE_TO_END it is
    ''' location, matrix, depth, date. For location MW1, matrix WG and depth 5 the default result is
    ''' MW1-, then the date, then -WG-5. The duplicate check, collision suffix and WaterLevel_Purge
    ''' rename follow the same rules as EDGE_LocDateDepth.
    ''' </summary>
    Private Sub EDGE_LocDateMatrixDepth(e As DataColumnChangeEventArgs, adder As Integer)
        With e.Row
            If Not IsLoading AndAlso IsEdge Then
                Dim blankCode As Boolean = String.IsNullOrEmpty(.Item("sys_sample_code").ToString())
                Dim oldCode As String = String.Empty
                If Not blankCode Then
                    oldCode = .Item("sys_sample_code").ToString()
                End If

                ' This uses the same SPM rule as the other handlers: a code listed in SampleSPM_v1
                ' survives unless schemaSPM is REPLACE.
                Dim inSpm As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", oldCode.Replace("'", "''"))).Length > 0
                If schemaSPM.ToUpper() = "REPLACE" OrElse Not inSpm Then
                    Dim sampleCode As String = String.Empty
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

                    Dim depth As String
                    If .Item("start_depth").ToString().Length <> 0 Then
                        depth = .Item("start_depth").ToString()
                    Else
                        depth = "X"
                    End If

                    Dim matrix As String = String.Empty
                    ' The matrix is mandatory here, and every later step sits inside this check. A
                    ' blank sample_matrix_code therefore leaves the existing code unchanged.
                    If .Item("sample_matrix_code").ToString().Length <> 0 Then
                        matrix = .Item("sample_matrix_code").ToString()
                        Dim sampleDate As DateTime
                        If .Item("sys_loc_code").ToString().Length > 0 AndAlso .Item("sample_date").ToString().Length > 0 AndAlso DateTime.TryParse(.Item("sample_date").ToString(), sampleDate) Then
                            ' Without a depth the code has three parts, with the matrix either
                            ' last or just before the date. The two branches after this one add
                            ' depth as a fourth part.
                            If depth = "X" Then
                                If schemaDateToEnd = "DATE_TO_END" Then
                                    sampleCode = String.Format("{0}{1}{2}{3}{4}", .Item("sys_loc_code").ToString(), separator, matrix, separator, sampleDate.ToString(dateFormat))
                                Else
                                    sampleCode = String.Format("{0}{1}{2}{3}{4}", .Item("sys_loc_code").ToString(), separator, sampleDate.ToString(dateFormat), separator, matrix)
                                End If
                            ElseIf schemaDateToEnd = "DATE_TO_END" Then
                                sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", .Item("sys_loc_code").ToString(), separator, matrix, separator, depth, separator, sampleDate.ToString(dateFormat))
                            Else
                                sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", .Item("sys_loc_code").ToString(), separator, sampleDate.ToString(dateFormat), separator, matrix, separator, depth)
                            End If

                            If String.IsNullOrEmpty(.Item("EDGE_rowID").ToString()) Then
                                Dim codeFilter As String = String.Format("sys_sample_code='{0}'", sampleCode.Replace("'", "''"))
                                ' This applies the same copyCounter threshold as in
                                ' EDGE_LocDateDepth: below 2 when the counter is 0, below 1 when
                                ' it is 1.
                                If Efd.Tables(e.Row.Table.TableName).Select(codeFilter).Count() < 2 - copyCounter Then
                                    .Item("sys_sample_code") = sampleCode
                                    Dim locCode As String = .Item("sys_loc_code").ToString()
                                    Dim normalRows As DataRow()
                                    If depth = "X" Then
                                        normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                                    Else
                                        normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, locCode.Replace("'", "''"), depth))
                                    End If
                                    For Each normalRow As DataRow In normalRows
                                        If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                            ' Unlike EDGE_LocDateDepth, the parent link depends on
                                            ' ParentSampleCodeRequired for the row's
                                            ' sample_type_code rather than a fixed FD or FR test.
                                            ' A null type always clears the link when a candidate
                                            ' exists.
                                            If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(CStr(e.Row("sample_type_code"))) Then
                                                .Item("parent_sample_code") = normalRow("sys_sample_code")
                                            Else
                                                .Item("parent_sample_code") = DBNull.Value
                                            End If
                                        End If
                                    Next

                                    ' Linked WaterLevel_Purge rows are moved from the old code to
                                    ' the new one, together with the parsed date.
                                    For Each levelRow As DataRow In WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", .Item("sys_loc_code").ToString().Replace("'", "''"), oldCode.Replace("'", "''")))
                                        levelRow("sys_sample_code") = sampleCode
                                        levelRow("sample_date") = sampleDate
                                    Next
                                Else
                                    If copyCounter = 0 Then
                                        copyCounter = 1
                                    Else
                                        copyCounter = 0
                                    End If
                                    ' The collision suffix is again the FieldSample_v1 row count
                                    ' plus one, appended after a hyphen whatever schemaSep holds.
                                    .Item("sys_sample_code") = sampleCode & "-" & (FieldSample_v1.Rows.Count + 1).ToString()
                                End If
                            Else
                                ' Rows with an EDGE_rowID skip the duplicate test and the
                                ' WaterLevel_Purge update.
                                .Item("sys_sample_code") = sampleCode
                                Dim locCode As String = .Item("sys_loc_code").ToString()
                                Dim normalRows As DataRow()
                                If depth = "X" Then
                                    normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                                Else
                                    normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, locCode.Replace("'", "''"), depth))
                                End If
                                For Each normalRow As DataRow In normalRows
                                    If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                        If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(CStr(e.Row("sample_type_code"))) Then
                                            .Item("parent_sample_code") = normalRow("sys_sample_code")
                                        Else
                                            .Item("parent_sample_code") = DBNull.Value
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Extends the matrix and depth layout with sample type. FD and FR rows get a numbered
    ''' replicate code that starts with the matrix or the date instead of the location. FB and TB
    ''' rows start with the type. Other types start with the location. A filtered row may receive a
    ''' trailing _F. The adder argument shifts the replicate count when no number can be recovered
    ''' from the old code.
    ''' </summary>
    Private Sub EDGE_LocDateMatrixDepth_Type(e As DataColumnChangeEventArgs, adder As Integer)
        With e.Row
            If Not IsLoading AndAlso IsEdge Then
                Dim blankCode As Boolean = String.IsNullOrEmpty(.Item("sys_sample_code").ToString())
                Dim oldCode As String = String.Empty
                If Not blankCode Then
                    oldCode = .Item("sys_sample_code").ToString()
                End If

                Dim inSpm As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", oldCode.Replace("'", "''"))).Length > 0
                If schemaSPM.ToUpper() = "REPLACE" OrElse Not inSpm Then
                    Dim sampleCode As String = String.Empty
                    Dim separator As String = "_"
                    If schemaSep <> String.Empty Then
                        If schemaSep = "X" Then
                            separator = ""
                        Else
                            separator = schemaSep
                        End If
                    End If

                    ' The type is kept as entered and placed into FD, FR, FB and TB codes in that
                    ' form. Only the comparisons use upper case.
                    Dim sampleType As String = String.Empty
                    If .Item("sample_type_code").ToString().Length <> 0 Then
                        sampleType = .Item("sample_type_code").ToString()
                    End If

                    Dim dateFormat As String = "yyyyMMdd"
                    If schemaDate <> String.Empty Then
                        dateFormat = schemaDate
                    End If

                    Dim depth As String
                    If .Item("start_depth").ToString().Length <> 0 Then
                        depth = .Item("start_depth").ToString()
                    Else
                        depth = "X"
                    End If

                    Dim matrix As String = String.Empty
                    If .Item("sample_matrix_code").ToString().Length <> 0 Then
                        matrix = .Item("sample_matrix_code").ToString()
                        Dim sampleDate As DateTime
                        If .Item("sys_loc_code").ToString().Length > 0 AndAlso .Item("sample_date").ToString().Length > 0 AndAlso DateTime.TryParse(.Item("sample_date").ToString(), sampleDate) Then
                            ' replicateNumber is a Double. String.Format prints whole values
                            ' without decimals, so 3 appears as 3 in the code.
                            Dim replicateNumber As Double = 0
                            If sampleType.ToUpper() = "FD" Or sampleType.ToUpper() = "FR" Then
                                Dim suffix As String = String.Empty
                                ' The digits after "FD" or "FR" and the separator are taken, with
                                ' an optional "_F" at the end, e.g. "..._FD_2" yields "2". When
                                ' nothing follows, suffix stays empty and does not parse.
                                Dim pattern As String = "(FD|FR)" & Regex.Escape(separator) & "(\d*)(_F)?$"
                                ' Reusing the number already in the old code keeps a replicate's
                                ' number stable when another column changes and the code is
                                ' rebuilt. The optional _F group lets a filtered code such as
                                ' ..._FD_2_F still yield 2.
                                Dim replicateMatch As Match = Regex.Match(oldCode, pattern)
                                If replicateMatch.Success Then
                                    suffix = replicateMatch.Groups(2).Value
                                End If
                                ' The number is counted afresh when the old code does not end in
                                ' the FD or FR pattern or no digits follow it. It is then the
                                ' number of rows in this table with the same sample_type_code plus
                                ' adder. With three FD rows and adder 1 the replicate becomes 4.
                                If Not Regex.IsMatch(oldCode, pattern) OrElse Not Double.TryParse(suffix, replicateNumber) Then
                                    Dim typeFilter As String = String.Format("sample_type_code = '{0}'", .Item("sample_type_code"), String.Format("{0}", .Item("sample_type_code")))
                                    replicateNumber = e.Row.Table.Select(typeFilter).Count() + adder
                                End If
                            End If

                            ' The branches form a grid over whether a depth exists, whether the
                            ' date goes to the end, and the type group. For FD with depth 5,
                            ' matrix WG and the default order, the code is the date, _WG_5_FD_,
                            ' then the replicate number. Note that FD and FR codes never contain
                            ' sys_loc_code.
                            If depth = "X" Then
                                If schemaDateToEnd = "DATE_TO_END" Then
                                    If sampleType.ToUpper() = "FD" Or sampleType.ToUpper() = "FR" Then
                                        sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", matrix, separator, sampleDate.ToString(dateFormat), separator, sampleType, separator, replicateNumber)
                                    ElseIf sampleType.ToUpper().Equals("FB") Or sampleType.ToUpper().Equals("TB") Then
                                        sampleCode = String.Format("{0}{1}{2}{3}{4}", sampleType, separator, matrix, separator, sampleDate.ToString(dateFormat))
                                    Else
                                        sampleCode = String.Format("{0}{1}{2}{3}{4}", .Item("sys_loc_code").ToString(), separator, matrix, separator, sampleDate.ToString(dateFormat))
                                    End If
                                ElseIf sampleType.ToUpper() = "FD" Or sampleType.ToUpper() = "FR" Then
                                    sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", sampleDate.ToString(dateFormat), separator, matrix, separator, sampleType, separator, replicateNumber)
                                ElseIf sampleType.ToUpper().Equals("FB") Or sampleType.ToUpper().Equals("TB") Then
                                    sampleCode = String.Format("{0}{1}{2}{3}{4}", sampleType, separator, sampleDate.ToString(dateFormat), separator, matrix)
                                Else
                                    sampleCode = String.Format("{0}{1}{2}{3}{4}", .Item("sys_loc_code").ToString(), separator, sampleDate.ToString(dateFormat), separator, matrix)
                                End If
                            ElseIf schemaDateToEnd = "DATE_TO_END" Then
                                If sampleType.ToUpper() = "FD" Or sampleType.ToUpper() = "FR" Then
                                    sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}", matrix, separator, depth, separator, sampleDate.ToString(dateFormat), separator, sampleType, separator, replicateNumber)
                                ElseIf sampleType.ToUpper().Equals("FB") Or sampleType.ToUpper().Equals("TB") Then
                                    sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", sampleType, separator, matrix, separator, depth, separator, sampleDate.ToString(dateFormat))
                                Else
                                    sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", .Item("sys_loc_code").ToString(), separator, matrix, separator, depth, separator, sampleDate.ToString(dateFormat))
                                End If
                            ElseIf sampleType.ToUpper() = "FD" Or sampleType.ToUpper() = "FR" Then
                                sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}", sampleDate.ToString(dateFormat), separator, matrix, separator, depth, separator, sampleType, separator, replicateNumber)
                            ElseIf sampleType.ToUpper().Equals("FB") Or sampleType.ToUpper().Equals("TB") Then
                                sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", sampleType, separator, sampleDate.ToString(dateFormat), separator, matrix, separator, depth)
                            Else
                                sampleCode = String.Format("{0}{1}{2}{3}{4}{5}{6}", .Item("sys_loc_code").ToString(), separator, sampleDate.ToString(dateFormat), separator, matrix, separator, depth)
                            End If

                            ' _F is appended only when filtered_screened reads filtered in any
                            ' case and filtered_id is y in any case. The literal underscore
                            ' matches the _F the replicate pattern accepts, so a rebuilt filtered
                            ' FD code still recovers its number.
                            If Not String.IsNullOrEmpty(.Item("filtered_screened").ToString()) AndAlso .Item("filtered_screened").ToString().ToLower() = "filtered" AndAlso filtered_id.ToLower() = "y" Then
                                sampleCode &= "_F"
                            End If

                            ' Duplicate checking, collision suffixing and the WaterLevel_Purge
                            ' rename apply only to rows without an EDGE_rowID, as in the other
                            ' handlers.
                            If String.IsNullOrEmpty(.Item("EDGE_rowID").ToString()) Then
                                Dim codeFilter As String = String.Format("sys_sample_code='{0}'", sampleCode.Replace("'", "''"))
                                ' The copyCounter threshold is the same as in EDGE_LocDateDepth.
                                ' The code under test already includes any _F suffix.
                                If Efd.Tables(e.Row.Table.TableName).Select(codeFilter).Count() < 2 - copyCounter Then
                                    .Item("sys_sample_code") = sampleCode
                                    Dim locCode As String = .Item("sys_loc_code").ToString()
                                    Dim normalRows As DataRow()
                                    If depth = "X" Then
                                        normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                                    Else
                                        normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, locCode.Replace("'", "''"), depth))
                                    End If
                                    For Each normalRow As DataRow In normalRows
                                        If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                            ' The parent link follows ParentSampleCodeRequired for
                                            ' the row's type. As elsewhere, the last qualifying
                                            ' normal-type row in Select order wins.
                                            If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(CStr(e.Row("sample_type_code"))) Then
                                                .Item("parent_sample_code") = normalRow("sys_sample_code")
                                            Else
                                                .Item("parent_sample_code") = DBNull.Value
                                            End If
                                        End If
                                    Next

                                    ' WaterLevel_Purge rows that still reference the previous code
                                    ' at this location are moved to the new code and date.
                                    For Each levelRow As DataRow In WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", .Item("sys_loc_code").ToString().Replace("'", "''"), oldCode.Replace("'", "''")))
                                        levelRow("sys_sample_code") = sampleCode
                                        levelRow("sample_date") = sampleDate
                                    Next
                                Else
                                    If copyCounter = 0 Then
                                        copyCounter = 1
                                    Else
                                        copyCounter = 0
                                    End If
                                    ' When the check fails, the code becomes the FD, FB or other
                                    ' code with a hyphen and the FieldSample_v1 row count plus
                                    ' one. For example, 7 rows give -8.
                                    .Item("sys_sample_code") = sampleCode & "-" & (FieldSample_v1.Rows.Count + 1).ToString()
                                End If
                            Else
                                ' Rows that already carry an EDGE_rowID are renamed directly. Only
                                ' their parent link is refreshed.
                                .Item("sys_sample_code") = sampleCode
                                Dim locCode As String = .Item("sys_loc_code").ToString()
                                Dim normalRows As DataRow()
                                If depth = "X" Then
                                    normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, locCode.Replace("'", "''")))
                                Else
                                    normalRows = .Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, locCode.Replace("'", "''"), depth))
                                End If
                                For Each normalRow As DataRow In normalRows
                                    If Not normalRow.Equals(e.Row) AndAlso normalRow("sys_sample_code") IsNot DBNull.Value Then
                                        If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(CStr(e.Row("sample_type_code"))) Then
                                            .Item("parent_sample_code") = normalRow("sys_sample_code")
                                        Else
                                            .Item("parent_sample_code") = DBNull.Value
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub

#End Region

End Class
