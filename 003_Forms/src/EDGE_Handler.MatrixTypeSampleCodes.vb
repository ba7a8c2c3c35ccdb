' These routines rebuild a row's sys_sample_code from its other columns after a column change.
' They run only when IsLoading is False and IsEdge is True. The first three share one path: read
' the current code, and skip the row if SampleSPM_v1 already holds it (unless schemaSPM is
' "REPLACE"). They then pick a separator and date format from the schema settings, join parts in
' an order set by schemaDateToEnd and the sample type, and add a filtered suffix. New rows are
' checked for duplicates, and parent codes and WaterLevel_Purge rows are kept in step.
' CountRecordsByDate serves EDGE_LocDateType, and copyCounter carries duplicate state from one
' call to the next.
Imports SyreRa.EDP
Imports log4net

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    Private Sub EDGE_LocMatrixDateType(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)
        Dim myRow As System.Data.DataRow = e.Row
        If Not IsLoading Then
            If IsEdge Then
                Dim blankSample_code As Boolean = String.IsNullOrEmpty(myRow.Item("sys_sample_code").ToString)
                ' Stays empty when the column is null or blank; the old code is needed later to
                ' find WaterLevel_Purge rows still carrying it.
                Dim curSample_code As String = String.Empty
                If Not blankSample_code Then
                    curSample_code = myRow.Item("sys_sample_code").ToString
                End If
                ' Single quotes are doubled to fit DataTable filter syntax; a match means the
                ' current code already appears in SampleSPM_v1.
                Dim SampleSPMset As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", curSample_code.Replace("'", "''"))).Length > 0
                ' The comparison ignores case. Outside "REPLACE" mode, a code that SampleSPM_v1
                ' already uses is left untouched so the two tables keep matching.
                If schemaSPM.ToUpper = "REPLACE" OrElse Not SampleSPMset Then
                    Dim newConcat As String = String.Empty
                    ' The separator defaults to "_". A schemaSep of "X" means no separator at all,
                    ' and any other non-empty value is used as given.
                    Dim sepChar As String = "_"
                    If Not schemaSep = String.Empty Then
                        If schemaSep = "X" Then
                            sepChar = ""
                        Else
                            sepChar = schemaSep
                        End If
                    End If
                    Dim Stype As String = String.Empty
                    If myRow.Item("sample_type_code").ToString.Length <> 0 Then
                        Stype = myRow.Item("sample_type_code").ToString
                    End If
                    ' This is a .NET custom date format string; schemaDate replaces the default
                    ' when it is set.
                    Dim DateFormatCode As String = "yyyyMMdd"
                    If Not schemaDate = String.Empty Then
                        DateFormatCode = schemaDate
                    End If
                    Dim smatrix As String = String.Empty
                    ' With no matrix code nothing is generated and the row keeps whatever code it
                    ' has.
                    If myRow.Item("sample_matrix_code").ToString.Length <> 0 Then
                        smatrix = myRow.Item("sample_matrix_code").ToString
                        Dim sdate As DateTime
                        ' TryParse uses the current culture, so a date it cannot read leaves the
                        ' code unchanged.
                        If myRow.Item("sys_loc_code").ToString.Length > 0 AndAlso myRow.Item("sample_date").ToString.Length > 0 AndAlso DateTime.TryParse(myRow.Item("sample_date").ToString, sdate) Then
                            Dim recordCounter As Double
                            ' The filter matches on sample_type_code alone, so the count covers
                            ' every row of that type in the table, whatever its location or date.
                            Dim countFilterStr As String = String.Format("sample_type_code = '{0}'", myRow.Item("sample_type_code"), String.Format("{0}", myRow.Item("sample_type_code")))
                            ' The caller shifts the count with adder. Example: three rows of type
                            ' "FD" and adder 1 give 4. That Double formats as "4", with no
                            ' decimals.
                            recordCounter = e.Row.Table.Select(countFilterStr).Count + adder

                            ' The compare is case-sensitive. "DATE_TO_END" puts the type before
                            ' the date; any other value puts the date before the type.
                            If schemaDateToEnd = "DATE_TO_END" Then
                                ' Types "FD" and "FR" leave out the location. Example: matrix
                                ' "WG", separator "_", counter 4 give "WG_FD_" + date + "_4".
                                If Stype.ToUpper = "FD" Or Stype.ToUpper = "FR" Then
                                    newConcat = String.Format("{0}{1}{2}{3}{4}{5}{6}", smatrix, sepChar, Stype, sepChar, sdate.ToString(DateFormatCode), sepChar, recordCounter)
                                Else
                                    ' Types "FB" and "TB" carry no counter, so two such rows with
                                    ' the same matrix and date produce the same code and fall to
                                    ' the duplicate handling below.
                                    If Stype.ToUpper.Equals("FB") Or Stype.ToUpper.Equals("TB") Then
                                        newConcat = String.Format("{0}{1}{2}{3}{4}", smatrix, sepChar, Stype, sepChar, sdate.ToString(DateFormatCode))
                                    Else
                                        ' All other types use location, matrix, type, date and
                                        ' counter. Example: "MW1_WG_N_" + date + "_2".
                                        newConcat = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}", myRow.Item("sys_loc_code").ToString, sepChar, smatrix, sepChar, Stype, sepChar, sdate.ToString(DateFormatCode), sepChar, recordCounter)
                                    End If
                                End If
                            Else
                                ' These are the same three branches with date and type swapped.
                                If Stype.ToUpper = "FD" Or Stype.ToUpper = "FR" Then
                                    newConcat = String.Format("{0}{1}{2}{3}{4}{5}{6}", smatrix, sepChar, sdate.ToString(DateFormatCode), sepChar, Stype, sepChar, recordCounter)
                                Else
                                    If Stype.ToUpper.Equals("FB") Or Stype.ToUpper.Equals("TB") Then
                                        ' Example: "WG_" + date + "_FB".
                                        newConcat = String.Format("{0}{1}{2}{3}{4}", smatrix, sepChar, sdate.ToString(DateFormatCode), sepChar, Stype)
                                    Else
                                        ' Example: "MW1_WG_" + date + "_N_2".
                                        newConcat = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}", myRow.Item("sys_loc_code").ToString, sepChar, smatrix, sepChar, sdate.ToString(DateFormatCode), sepChar, Stype, sepChar, recordCounter)
                                    End If
                                End If
                            End If
                            ' The suffix is always "_F", whatever the separator. It needs
                            ' filtered_screened to equal "filtered" in any case and filtered_id to
                            ' equal "y".
                            If Not String.IsNullOrEmpty(myRow.Item("filtered_screened").ToString) AndAlso myRow.Item("filtered_screened").ToString.ToLower = "filtered" AndAlso filtered_id.ToLower = "y" Then
                                newConcat = String.Format("{0}_F", newConcat)

                            End If
                            ' An empty EDGE_rowID marks a row that has not been saved yet. Only
                            ' such rows go through the duplicate check and the WaterLevel_Purge
                            ' rename.
                            If String.IsNullOrEmpty(myRow.Item("EDGE_rowID").ToString) Then 'New Record
                                Dim checkSC_FilterStr As String = String.Format("sys_sample_code='{0}'", newConcat.Replace("'", "''"))
                                ' The check counts rows in the Efd table of the same name that
                                ' already hold the new code. With copyCounter 0 the code is
                                ' accepted while fewer than two rows hold it, which allows for the
                                ' edited row itself. With copyCounter 1 it is accepted only when
                                ' no row holds it.
                                If Efd.Tables(e.Row.Table.TableName).Select(checkSC_FilterStr).Count < (2 - copyCounter) Then
                                    myRow.Item("sys_sample_code") = newConcat
                                    Dim sys_loc_code As String = myRow.Item("sys_loc_code").ToString
                                    ' Candidate parents are rows at the same location whose type
                                    ' is normalType. When several qualify, the last one visited
                                    ' sets parent_sample_code. ParentSampleCodeRequired decides
                                    ' whether this row keeps a parent at all.
                                    For Each parentDR As DataRow In myRow.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, sys_loc_code.Replace("'", "''")))
                                        If Not parentDR.Equals(e.Row) AndAlso Not parentDR.Item("sys_sample_code") Is DBNull.Value Then
                                            If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(e.Row.Item("sample_type_code")) Then
                                                myRow.Item("parent_sample_code") = parentDR.Item("sys_sample_code")
                                            Else
                                                myRow.Item("parent_sample_code") = DBNull.Value
                                            End If
                                        End If
                                    Next
                                    ' Purge rows linked to the old code at this location move to
                                    ' the new code and the parsed date, so they stay joined to
                                    ' this sample.
                                    For Each WL_Purge_dr As System.Data.DataRow In WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", myRow.Item("sys_loc_code").ToString.Replace("'", "''"), curSample_code.Replace("'", "''")))
                                        WL_Purge_dr.Item("sys_sample_code") = newConcat
                                        WL_Purge_dr.Item("sample_date") = sdate
                                    Next
                                Else 'code 1 composite
                                    ' On a collision copyCounter flips between 0 and 1, which
                                    ' changes the threshold the next new row is checked against.
                                    If copyCounter = 0 Then
                                        copyCounter = 1
                                    Else
                                        copyCounter = 0
                                    End If
                                    ' Example: "WG_FD_" + date + "_4" with 10 rows in
                                    ' FieldSample_v1 becomes "WG_FD_" + date + "_4-11".
                                    myRow.Item("sys_sample_code") = String.Format("{0}-{1}", newConcat, FieldSample_v1.Rows.Count + 1)
                                End If
                            Else 'Update Record
                                ' Saved rows take the new code with no duplicate check, and their
                                ' WaterLevel_Purge rows are not renamed on this path.
                                myRow.Item("sys_sample_code") = newConcat
                                Dim sys_loc_code As String = myRow.Item("sys_loc_code").ToString
                                For Each parentDR As DataRow In myRow.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, sys_loc_code.Replace("'", "''")))
                                    If Not parentDR.Equals(e.Row) AndAlso Not parentDR.Item("sys_sample_code") Is DBNull.Value Then
                                        If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(e.Row.Item("sample_type_code")) Then
                                            myRow.Item("parent_sample_code") = parentDR.Item("sys_sample_code")
                                        Else
                                            myRow.Item("parent_sample_code") = DBNull.Value
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        ' This only clears the local reference; the row itself stays in its table.
                        myRow = Nothing
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts rows matched by sel whose dateField falls on the same calendar day as filterDate,
    ''' ignoring the time of day. Null or unparseable dates are not counted. Example: rows at 08:00
    ''' and 14:30 on the filter day plus one on the next day give 2.
    ''' </summary>
    Private Function CountRecordsByDate(ByVal tbl As DataTable, sel As String, dateField As String, filterDate As DateTime) As Integer
        Dim countRecords As Integer = 0
        Dim recDate As DateTime = DateTime.MinValue
        For Each dr In tbl.Select(sel)
            ' recDate is reused and overwritten by each TryParse; the Compare looks only at the
            ' date part.
            If DateTime.TryParse(dr.Item(dateField).ToString, recDate) AndAlso DateTime.Compare(recDate.Date, filterDate.Date) = 0 Then countRecords += 1
        Next
        Return countRecords
    End Function
    ''' <summary>
    ''' Builds a code from location, type and date, with a counter only when more than one row of
    ''' the same type shares that location and day. There is no matrix part.
    ''' </summary>
    Private Sub EDGE_LocDateType(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)
        Dim myRow As System.Data.DataRow = e.Row
        If Not IsLoading Then
            If IsEdge Then
                Dim blankSample_code As Boolean = String.IsNullOrEmpty(myRow.Item("sys_sample_code").ToString)
                Dim curSample_code As String = String.Empty
                If Not blankSample_code Then
                    curSample_code = myRow.Item("sys_sample_code").ToString
                End If
                Dim SampleSPMset As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", curSample_code.Replace("'", "''"))).Length > 0
                If schemaSPM.ToUpper = "REPLACE" OrElse Not SampleSPMset Then
                    Dim newConcat As String = String.Empty
                    Dim sepChar As String = "_"
                    If Not schemaSep = String.Empty Then
                        If schemaSep = "X" Then
                            sepChar = ""
                        Else
                            sepChar = schemaSep
                        End If
                    End If
                    Dim Stype As String = String.Empty
                    If myRow.Item("sample_type_code").ToString.Length <> 0 Then
                        Stype = myRow.Item("sample_type_code").ToString
                    End If
                    Dim DateFormatCode As String = "yyyyMMdd"
                    If Not schemaDate = String.Empty Then
                        DateFormatCode = schemaDate
                    End If

                    Dim sdate As DateTime
                    ' Unlike the matrix variant, this path also needs a sample type, but it needs
                    ' no matrix code.
                    If myRow.Item("sys_loc_code").ToString.Length > 0 AndAlso myRow.Item("sample_type_code").ToString.Length > 0 AndAlso myRow.Item("sample_date").ToString.Length > 0 AndAlso DateTime.TryParse(myRow.Item("sample_date").ToString, sdate) Then
                        Dim recordCounter As Double
                        Dim msgCounter As String
                        ' The filter narrows to the same type and location; CountRecordsByDate
                        ' then keeps only rows on the same day.
                        Dim countFilterStr As String = String.Format("sample_type_code = '{0}' AND sys_loc_code = '{1}' ", myRow.Item("sample_type_code"), myRow.Item("sys_loc_code").ToString.Replace("'", "''"))
                        recordCounter = CountRecordsByDate(e.Row.Table, countFilterStr, "sample_date", sdate) + adder
                        ' The first sample of a day gets no suffix. Example: two same-day rows
                        ' with adder 0 give "_2"; a single row gives an empty suffix. The
                        ' separator is part of msgCounter.
                        If recordCounter <= 1 Then
                            msgCounter = String.Empty
                        Else
                            msgCounter = sepChar + recordCounter.ToString
                        End If
                        If schemaDateToEnd = "DATE_TO_END" Then
                            ' Types found in qctypelist (compared in upper case) leave out the
                            ' location. Example: "FB_" + date, against "MW1_N_" + date + "_2" for
                            ' other types.
                            If qctypelist.Contains(Stype.ToUpper) Then
                                newConcat = String.Format("{0}{1}{2}{3}", Stype, sepChar, sdate.ToString(DateFormatCode), msgCounter)
                            Else
                                newConcat = String.Format("{0}{1}{2}{3}{4}{5}", myRow.Item("sys_loc_code").ToString, sepChar, Stype, sepChar, sdate.ToString(DateFormatCode), msgCounter)
                            End If
                        Else
                            If qctypelist.Contains(Stype.ToUpper) Then
                                ' With the date first, a qctypelist type gives date + "_FB", and
                                ' other types give "MW1_" + date + "_N".
                                newConcat = String.Format("{0}{1}{2}{3}", sdate.ToString(DateFormatCode), sepChar, Stype, msgCounter)
                            Else
                                newConcat = String.Format("{0}{1}{2}{3}{4}{5}", myRow.Item("sys_loc_code").ToString, sepChar, sdate.ToString(DateFormatCode), sepChar, Stype, msgCounter)
                            End If
                        End If
                        ' Here the filtered suffix uses the chosen separator, so with schemaSep
                        ' "X" the code simply ends in "F".
                        If Not String.IsNullOrEmpty(myRow.Item("filtered_screened").ToString) AndAlso myRow.Item("filtered_screened").ToString.ToLower = "filtered" AndAlso filtered_id.ToLower = "y" Then
                            newConcat = String.Format("{0}{1}F", newConcat, sepChar)
                        End If
                        If String.IsNullOrEmpty(myRow.Item("EDGE_rowID").ToString) Then 'New Record
                            Dim checkSC_FilterStr As String = String.Format("sys_sample_code='{0}'", newConcat.Replace("'", "''"))
                            ' Same duplicate threshold and copyCounter rule as the matrix variant.
                            If Efd.Tables(e.Row.Table.TableName).Select(checkSC_FilterStr).Count < (2 - copyCounter) Then
                                myRow.Item("sys_sample_code") = newConcat
                                Dim sys_loc_code As String = myRow.Item("sys_loc_code").ToString
                                For Each parentDR As DataRow In myRow.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, sys_loc_code.Replace("'", "''")))
                                    If Not parentDR.Equals(e.Row) AndAlso Not parentDR.Item("sys_sample_code") Is DBNull.Value Then
                                        If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(e.Row.Item("sample_type_code")) Then
                                            myRow.Item("parent_sample_code") = parentDR.Item("sys_sample_code")
                                        Else
                                            myRow.Item("parent_sample_code") = DBNull.Value
                                        End If
                                    End If
                                Next
                                ' Purge rows on the old code at this location follow the new code
                                ' and date.
                                For Each WL_Purge_dr As System.Data.DataRow In WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", myRow.Item("sys_loc_code").ToString.Replace("'", "''"), curSample_code.Replace("'", "''")))
                                    WL_Purge_dr.Item("sys_sample_code") = newConcat
                                    WL_Purge_dr.Item("sample_date") = sdate
                                Next
                            Else 'code 1 composite
                                ' On a collision copyCounter flips, and the code gets "-" plus one
                                ' more than the FieldSample_v1 row count.
                                If copyCounter = 0 Then
                                    copyCounter = 1
                                Else
                                    copyCounter = 0
                                End If
                                myRow.Item("sys_sample_code") = String.Format("{0}-{1}", newConcat, FieldSample_v1.Rows.Count + 1)
                            End If
                        Else 'Update Record
                            ' Saved rows are overwritten directly, with parents re-linked as for
                            ' new rows.
                            myRow.Item("sys_sample_code") = newConcat
                            Dim sys_loc_code As String = myRow.Item("sys_loc_code").ToString
                            For Each parentDR As DataRow In myRow.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, sys_loc_code.Replace("'", "''")))
                                If Not parentDR.Equals(e.Row) AndAlso Not parentDR.Item("sys_sample_code") Is DBNull.Value Then
                                    If Not e.Row.IsNull("sample_type_code") AndAlso ParentSampleCodeRequired(e.Row.Item("sample_type_code")) Then
                                        myRow.Item("parent_sample_code") = parentDR.Item("sys_sample_code")
                                    Else
                                        myRow.Item("parent_sample_code") = DBNull.Value
                                    End If
                                End If
                            Next
                        End If
                    End If

                    myRow = Nothing
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Prefixes the facility code and adds a depth part when a start depth exists. Here the counter
    ''' is raised by one only when the changed column is sample_type_code.
    ''' </summary>
    Private Sub EDGE_FacLocMatrixDateDepth(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)
        Dim myRow As System.Data.DataRow = e.Row
        If Not IsLoading Then
            If IsEdge Then
                Dim blankSample_code As Boolean = String.IsNullOrEmpty(myRow.Item("sys_sample_code").ToString)
                Dim curSample_code As String = String.Empty
                If Not blankSample_code Then
                    curSample_code = myRow.Item("sys_sample_code").ToString
                End If
                Dim SampleSPMset As Boolean = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", curSample_code.Replace("'", "''"))).Length > 0
                If schemaSPM.ToUpper = "REPLACE" OrElse Not SampleSPMset Then
                    Dim sys_matrix_code As String = String.Empty
                    Dim sampleType As String = String.Empty
                    Dim start_depth As String
                    Dim end_depth As String
                    Dim depth As String = String.Empty
                    Dim sdate As DateTime
                    Dim newFacCode As String = String.Empty
                    ' The default separator here is "-", not "_"; schemaSep overrides it as in the
                    ' other routines.
                    Dim sepChar As String = "-"
                    If Not schemaSep = String.Empty Then
                        If schemaSep = "X" Then
                            sepChar = ""
                        Else
                            sepChar = schemaSep
                        End If
                    End If
                    ' The facility code comes first in every layout below.
                    newFacCode = GetFacilityCode()
                    If myRow.Item("sample_type_code").ToString.Length <> 0 Then
                        sampleType = myRow.Item("sample_type_code").ToString
                    End If
                    If myRow.Item("sample_matrix_code").ToString.Length <> 0 Then
                        sys_matrix_code = myRow.Item("sample_matrix_code").ToString
                        Dim DateFormatCode As String = "yyyyMMdd"
                        If Not schemaDate = String.Empty Then
                            DateFormatCode = schemaDate
                        End If
                        ' "X" marks a missing start depth and selects the layouts without depth;
                        ' any end depth is then dropped too.
                        If myRow.Item("start_depth").ToString.Length <> 0 Then
                            start_depth = myRow.Item("start_depth").ToString
                        Else
                            start_depth = "X"
                        End If
                        ' The end depth always gets a literal "-", whatever the separator.
                        ' Example: start "0.5" and end "1.5" give "0.5-1.5"; with no end depth the
                        ' part is just "0.5".
                        If myRow.Item("end_depth").ToString.Length <> 0 Then
                            end_depth = "-" + myRow.Item("end_depth").ToString
                        Else
                            end_depth = ""
                        End If
                        If myRow.Item("sys_loc_code").ToString.Length > 0 AndAlso myRow.Item("sample_date").ToString.Length > 0 AndAlso DateTime.TryParse(myRow.Item("sample_date").ToString, sdate) Then
                            Dim recordCounter As Double
                            ' The count covers every row with the same sample_type_code in the
                            ' table.
                            Dim countFilterStr As String = String.Format("sample_type_code = '{0}'", myRow.Item("sample_type_code"), String.Format("{0}", myRow.Item("sample_type_code")))
                            recordCounter = e.Row.Table.Select(countFilterStr).Count
                            ' Example: two rows of the type already exist and the type column was
                            ' just edited, giving a counter of 3.
                            If e.Column.ColumnName.Equals("sample_type_code") Then
                                recordCounter += 1
                            End If
                            ' Without depth, "FD"/"FR" use facility, matrix, date and counter.
                            ' "FB"/"TB" use facility, type, matrix and date. Other types use
                            ' facility, location, matrix and date, with no type or counter.
                            ' Example: "F1-SO-" + date + "-3".
                            If start_depth = "X" Then
                                If schemaDateToEnd = "DATE_TO_END" Then
                                    If sampleType.ToUpper = "FD" Or sampleType.ToUpper = "FR" Then
                                        depth = String.Format("{0}{1}{2}{3}{4}{5}{6}", newFacCode, sepChar, sys_matrix_code, sepChar, sdate.ToString(DateFormatCode), sepChar, recordCounter)
                                    Else
                                        If sampleType.ToUpper.Equals("FB") OrElse sampleType.ToUpper.Equals("TB") Then
                                            ' Blank types are identified by the type code, not by
                                            ' location.
                                            depth = String.Format("{0}{1}{2}{3}{4}{5}{6}", newFacCode, sepChar, sampleType, sepChar, sys_matrix_code, sepChar, sdate.ToString(DateFormatCode))
                                        Else
                                            ' No counter here, so two normal samples at one
                                            ' location, matrix and day collide and go to the
                                            ' duplicate handling.
                                            depth = String.Format("{0}{1}{2}{3}{4}{5}{6}", newFacCode, sepChar, myRow.Item("sys_loc_code"), sepChar, sys_matrix_code, sepChar, sdate.ToString(DateFormatCode))
                                        End If
                                    End If
                                Else
                                    If sampleType.ToUpper = "FD" Or sampleType.ToUpper = "FR" Then
                                        depth = String.Format("{0}{1}{2}{3}{4}{5}{6}", newFacCode, sepChar, sdate.ToString(DateFormatCode), sepChar, sys_matrix_code, sepChar, recordCounter)
                                    Else
                                        If sampleType.ToUpper.Equals("FB") OrElse sampleType.ToUpper.Equals("TB") Then
                                            depth = String.Format("{0}{1}{2}{3}{4}{5}{6}", newFacCode, sepChar, sdate.ToString(DateFormatCode), sepChar, sampleType, sepChar, sys_matrix_code)
                                        Else
                                            depth = String.Format("{0}{1}{2}{3}{4}{5}{6}", newFacCode, sepChar, myRow.Item("sys_loc_code"), sepChar, sdate.ToString(DateFormatCode), sepChar, sys_matrix_code)
                                        End If
                                    End If
                                End If
                            Else
                                ' With depth, each layout above gains separator + start depth +
                                ' end depth. Example: "F1-MW1-SO-" + date + "-0.5-1.5".
                                If schemaDateToEnd = "DATE_TO_END" Then
                                    If sampleType.ToUpper = "FD" Or sampleType.ToUpper = "FR" Then
                                        depth = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", newFacCode, sepChar, sys_matrix_code, sepChar, sdate.ToString(DateFormatCode), sepChar, recordCounter, sepChar, start_depth, end_depth)
                                    Else
                                        If sampleType.ToUpper.Equals("FB") OrElse sampleType.ToUpper.Equals("TB") Then
                                            depth = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", newFacCode, sepChar, sampleType, sepChar, sys_matrix_code, sepChar, sdate.ToString(DateFormatCode), sepChar, start_depth, end_depth)
                                        Else
                                            depth = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", newFacCode, sepChar, myRow.Item("sys_loc_code"), sepChar, sys_matrix_code, sepChar, sdate.ToString(DateFormatCode), sepChar, start_depth, end_depth)
                                        End If
                                    End If
                                Else
                                    If sampleType.ToUpper = "FD" Or sampleType.ToUpper = "FR" Then
                                        depth = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", newFacCode, sepChar, sdate.ToString(DateFormatCode), sepChar, sys_matrix_code, sepChar, recordCounter, sepChar, start_depth, end_depth)
                                    Else
                                        If sampleType.ToUpper.Equals("FB") OrElse sampleType.ToUpper.Equals("TB") Then
                                            depth = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", newFacCode, sepChar, sdate.ToString(DateFormatCode), sepChar, sampleType, sepChar, sys_matrix_code, sepChar, start_depth, end_depth)
                                        Else
                                            depth = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", newFacCode, sepChar, myRow.Item("sys_loc_code"), sepChar, sdate.ToString(DateFormatCode), sepChar, sys_matrix_code, sepChar, start_depth, end_depth)
                                        End If
                                    End If
                                End If
                            End If
                            ' The suffix is fixed as "_F" here, even though the default separator
                            ' is "-".
                            If Not String.IsNullOrEmpty(myRow.Item("filtered_screened").ToString) AndAlso myRow.Item("filtered_screened").ToString.ToLower = "filtered" AndAlso filtered_id.ToLower = "y" Then
                                depth = String.Format("{0}_F", depth)

                            End If
                            If String.IsNullOrEmpty(myRow.Item("EDGE_rowID").ToString) Then 'New Record
                                Dim checkSC_FilterStr As String = String.Format("sys_sample_code='{0}'", depth.Replace("'", "''"))
                                If Efd.Tables(e.Row.Table.TableName).Select(checkSC_FilterStr).Count < (2 - copyCounter) Then
                                    myRow.Item("sys_sample_code") = depth
                                    Dim sys_loc_code As String = myRow.Item("sys_loc_code").ToString
                                    ' When the start depth is known, the parent must also share
                                    ' it, so each depth interval links to its own parent.
                                    For Each parentDR As DataRow In If(start_depth = "X", myRow.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, sys_loc_code.Replace("'", "''"))), myRow.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, sys_loc_code.Replace("'", "''"), start_depth)))
                                        If Not parentDR.Equals(e.Row) AndAlso Not parentDR.Item("sys_sample_code") Is DBNull.Value Then
                                            ' Unlike the other routines, only "FD" and "FR" keep a
                                            ' parent here; ParentSampleCodeRequired is not
                                            ' consulted.
                                            If sampleType.ToUpper = "FD" Or sampleType.ToUpper.Equals("FR") Then
                                                myRow.Item("parent_sample_code") = parentDR.Item("sys_sample_code")
                                            Else
                                                myRow.Item("parent_sample_code") = DBNull.Value
                                            End If
                                        End If
                                    Next
                                    ' Purge rows on the old code at this location are renamed and
                                    ' re-dated as in the other routines.
                                    For Each WL_Purge_dr As System.Data.DataRow In WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", myRow.Item("sys_loc_code").ToString.Replace("'", "''"), curSample_code.Replace("'", "''")))
                                        WL_Purge_dr.Item("sys_sample_code") = depth
                                        WL_Purge_dr.Item("sample_date") = sdate
                                    Next
                                Else 'code 1 composite
                                    If copyCounter = 0 Then
                                        copyCounter = 1
                                    Else
                                        copyCounter = 0
                                    End If
                                    myRow.Item("sys_sample_code") = String.Format("{0}-{1}", depth, FieldSample_v1.Rows.Count + 1)
                                End If
                            Else 'Update Record
                                myRow.Item("sys_sample_code") = depth
                                Dim sys_loc_code As String = myRow.Item("sys_loc_code").ToString
                                ' Saved rows use the same depth-aware parent lookup as new rows.
                                For Each parentDR As DataRow In If(start_depth = "X", myRow.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, sys_loc_code.Replace("'", "''"))), myRow.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}' and start_depth='{2}'", normalType, sys_loc_code.Replace("'", "''"), start_depth)))
                                    If Not parentDR.Equals(e.Row) AndAlso Not parentDR.Item("sys_sample_code") Is DBNull.Value Then
                                        If sampleType.ToUpper = "FD" Or sampleType.ToUpper.Equals("FR") Then
                                            myRow.Item("parent_sample_code") = parentDR.Item("sys_sample_code")
                                        Else
                                            myRow.Item("parent_sample_code") = DBNull.Value
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        myRow = Nothing
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds location "." date-time "." three-digit depth plus one letter. There is no
    ''' SampleSPM_v1 check on the main path and no duplicate or parent handling.
    ''' </summary>
    Private Sub EDGE_LocDateTimeDepth_MN(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim myRow As System.Data.DataRow = e.Row
        If Not IsLoading Then
            If IsEdge Then
                Dim depth As String = String.Empty
                Dim sdate As DateTime
                Dim calc_depth As String = String.Empty
                Dim midchar As String = "S"
                If myRow.Item("start_depth").ToString.Length <> 0 Then
                    Dim startvalue As Object = myRow.Item("start_depth")
                    Dim start_depth_float As Double = 0
                    If Double.TryParse(startvalue, start_depth_float) Then
                        ' The depth times ten is formatted with "###", which rounds to a whole
                        ' number and gives "" for zero. Examples: 2.5 gives "25", then "025";
                        ' 12.34 gives "123"; 0 gives "" and then "000".
                        calc_depth = String.Format("{0:###}", start_depth_float * 10)
                    End If
                    ' An empty result comes from a failed parse or a value that rounds to zero.
                    ' Values of 100 or more give four or more digits, which are kept unpadded.
                    If calc_depth = String.Empty Then calc_depth = "000"
                    If calc_depth.Length < 3 Then
                        If calc_depth.Length = 2 Then
                            calc_depth = "0" + calc_depth
                        Else
                            calc_depth = "00" + calc_depth
                        End If
                    End If
                Else
                    calc_depth = "000"
                End If
                If myRow.Item("sample_type_code").ToString.Length <> 0 Then
                    Dim typecode As String = myRow.Item("sample_type_code").ToString.ToLower
                    ' The type codes compare without case; these three turn the letter from "S" to
                    ' "F".
                    If typecode = "fmo" OrElse typecode = "field data only" OrElse typecode = "field msr/obs" Then
                        midchar = "F"
                    End If
                End If
                If myRow.Item("sys_loc_code").ToString.Length > 0 AndAlso myRow.Item("sample_date").ToString.Length > 0 AndAlso DateTime.TryParse(myRow.Item("sample_date").ToString, sdate) Then
                    ' The minutes are part of the code. Example: location "MW1", depth "025" and
                    ' letter "S" give "MW1." + yyMMddHHmm + ".025S".
                    depth = String.Format("{0}.{1}.{2}{3}", myRow.Item("sys_loc_code"), sdate.ToString("yyMMddHHmm"), calc_depth, midchar)
                Else
                    ' This fallback can yield a code only when the date parses, which means in
                    ' effect when sys_loc_code is an empty string rather than null. It also
                    ' requires that SampleSPM_v1 exists and does not contain the current code.
                    If IsEdge Then
                        If Not myRow.IsNull("sys_sample_code") AndAlso Not myRow.IsNull("sys_loc_code") AndAlso Not myRow.IsNull("sample_date") AndAlso Efd.Tables.Contains("SampleSPM_v1") AndAlso Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", myRow.Item("sys_sample_code").ToString)).Length = 0 Then
                            If DateTime.TryParse(myRow.Item("sample_date").ToString, sdate) Then
                                depth = String.Format("{0}.{1}.{2}{3}", myRow.Item("sys_loc_code"), sdate.ToString("yyMMddHHmm"), calc_depth, midchar)
                            End If
                        End If
                    End If
                End If
                ' When no code was built, the existing sys_sample_code stays as it is.
                If depth.Length > 0 Then myRow.Item("sys_sample_code") = depth
                myRow = Nothing
            End If
        End If
    End Sub
End Class
