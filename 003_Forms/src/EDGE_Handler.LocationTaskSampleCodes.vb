Imports SyreRa.EDP
Imports SyreRa.EDP.EddConstants
Imports SyreRa.EDP.EddUtils

Imports EDGE.ApplicationLogging
Imports SyreRa.Common.ErrorFacade
Imports SyreRa.Common

Imports SyreRa.EDGEForms.Extra

Imports EDGE.ModularPipeline.InputProcessing

Imports EDGE.ModularPipeline.ExecutionProcessing.Rules
Imports EDGE.ModularPipeline.ExecutionProcessing

Imports EDGE.Analysis
Imports EDGE.Analysis.SyreRa.EDGE.Analysis
Imports SyreRa.Common.Security
'05/27/2014, import Data Quality class
Imports EDGE.DataQuality
Imports EDGE.StatusFlags
Imports SyreRa.EDGEForms.Interfaces
Imports SyreRa.EDGE.DataLoader.EDDFramework

Imports EDGE.Security
Imports SyreRa.EDGE.Consts
Imports SyreRa.EDGEForms.Extra.Columns
Imports EDGE.ModularPipeline.InputProcessing.ResultProcessing.Attachments


Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    ''-- SampleSPM_v1 code set based on location code
    Private Sub EDGE_Loc(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)

        ' Builds sys_sample_code from sys_loc_code alone. It runs from a column-change event, so
        ' every assignment below to the same row can raise the event again. When sys_loc_code is
        ' empty, or the SampleSPM_v1 check below fails, the row is left untouched.
        Dim dr As System.Data.DataRow = e.Row

        ' Generation runs only for edits made while not loading and only when IsEdge is set. Rows
        ' filled during a load keep the codes they arrived with.
        If Not IsLoading AndAlso IsEdge Then
            Dim blnSyscodeNull As Boolean = String.IsNullOrEmpty(dr("sys_sample_code").ToString())
            Dim sycodevalStr As String = String.Empty

            If blnSyscodeNull = False Then
                sycodevalStr = dr("sys_sample_code").ToString()
            End If

            ' This looks for the row's current code, not the new one. An empty current code
            ' becomes the filter sys_sample_code='', so only SampleSPM_v1 rows holding an empty
            ' string count.
            Dim sampleSPMCount = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", sycodevalStr.Replace("'", "''"))).Length
            Dim sampleSPMExist As Boolean = sampleSPMCount > 0

            ' The code is regenerated when schemaSPM is "REPLACE" (any case) or when no
            ' SampleSPM_v1 row uses the current code. Otherwise an existing SPM link keeps its
            ' code.
            If ((schemaSPM.ToUpper = "REPLACE") OrElse sampleSPMExist = False) Then
                Dim syscode As String = String.Empty

                Dim rowcode As String = String.Empty

                Dim samptype As String = String.Empty
                If Not dr("sample_type_code").ToString().Length = 0 Then
                    samptype = dr("sample_type_code").ToString()
                End If

                Dim formatDate As String = String.Empty
                If Not schemaDate = String.Empty Then
                    formatDate = schemaDate
                End If

                Dim parsedDate As DateTime = Nothing
                If (dr("sample_date").ToString().Length > 0) Then
                    If Not DateTime.TryParse(dr("sample_date").ToString(), parsedDate) Then
                        parsedDate = Nothing
                    End If
                End If

                If dr("sys_loc_code").ToString.Length > 0 Then
                    syscode += String.Format("{0}", dr("sys_loc_code").ToString)

                    ' Rows without an EDGE_rowID go through the duplicate check and the purge
                    ' update. Rows that have one always take the new code and skip both.
                    If String.IsNullOrEmpty(dr("EDGE_rowID").ToString()) Then
                        ''check for duplicate code
                        Dim crit As String = String.Format("sys_sample_code='{0}'", syscode.Replace("'", "''"))
                        ' This counts rows in the edited table that already hold the candidate
                        ' code. The row being edited may be one of them.
                        Dim res_count As Double = Efd.Tables(e.Row.Table.TableName).Select(crit).Count

                        ''this is for normal rows.  make sure code doesn't already exist, should only be one for normals
                        If res_count < (2 - copyCounter) Then
                            ''set sys_sample_code if unique
                            dr("sys_sample_code") = syscode

                            'set parent code, not sure if this is in the right place
                            '08/08/2014, bug fix, only process when row being modified is input or the parent.sample_type_code
                            Dim loccode As String = dr("sys_loc_code").ToString
                            ' Quotes in the location are doubled for DataTable filter syntax. Only
                            ' normal rows (normalType) at the same location can become the parent.
                            For Each row As DataRow In dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loccode.Replace("'", "''")))
                                'for normals when the sample code is found
                                If Not row.Equals(e.Row) AndAlso row("sys_sample_code") IsNot System.DBNull.Value Then


                                    ' ParentSampleCodeRequired decides by sample type whether the
                                    ' row gets a parent. Any other type has its parent cleared,
                                    ' but only when some other coded normal exists.
                                    If Not (e.Row.IsNull("sample_type_code")) AndAlso ParentSampleCodeRequired(e.Row("sample_type_code")) Then
                                        dr("parent_sample_code") = row("sys_sample_code")

                                    Else
                                        dr("parent_sample_code") = DBNull.Value
                                    End If

                                End If

                            Next

                            'make changes for related water level purge records
                            For Each sampRow As DataRow In WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", dr("sys_loc_code").ToString().Replace("'", "''"), sycodevalStr.Replace("'", "''")))
                                ' Purge rows are found by location and the code captured before
                                ' the change. This keeps them linked to the sample after it is
                                ' renamed.
                                sampRow("sys_sample_code") = syscode
                                ' parsedDate stays Nothing (DateTime.MinValue) when sample_date is
                                ' empty or unparseable. In that case the purge rows keep their own
                                ' sample_date.
                                If parsedDate <> Nothing Then
                                    sampRow("sample_date") = parsedDate
                                End If
                            Next
                        Else


                            ''This is for QC samples that will have duplicate codes.  These should use 0x for the duplicate sample
                            If copyCounter = 0 Then
                                ' copyCounter flips on every duplicate. The next check then allows
                                ' two existing rows (counter 0) or one existing row (counter 1).
                                ' The field is shared by all four generators and every row.
                                copyCounter = 1
                            Else
                                copyCounter = 0
                            End If
                            ' The suffix is the FieldSample_v1 row count plus one, whichever table
                            ' is being edited. For example, "MW-01" with 12 FieldSample_v1 rows
                            ' becomes "MW-01-13".
                            dr("sys_sample_code") = syscode & "-" & (FieldSample_v1.Rows.Count + 1).ToString

                        End If
                    Else
                        ''set sys_sample_code if unique
                        dr("sys_sample_code") = syscode

                        'set parent code, not sure if this is in the right place
                        '08/08/2014, bug fix, only process when row being modified is input or the parent.sample_type_code
                        Dim loccode As String = dr("sys_loc_code").ToString
                        For Each row As DataRow In dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loccode.Replace("'", "''")))
                            'for normals when the sample code is found
                            If Not row.Equals(e.Row) AndAlso row("sys_sample_code") IsNot System.DBNull.Value Then

                                If Not (e.Row.IsNull("sample_type_code")) AndAlso ParentSampleCodeRequired(e.Row("sample_type_code")) Then
                                    dr("parent_sample_code") = row("sys_sample_code")

                                Else
                                    dr("parent_sample_code") = DBNull.Value
                                End If

                            End If
                        Next

                    End If
                End If
                dr = Nothing
            End If
        End If

    End Sub

    ''-- SampleSPM_v1 code set based on location code and date
    Private Sub EDGE_LocDate(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)

        ' Builds sys_sample_code from location and date. Types in sampleQCTypes instead get a
        ' numbered "QC" prefix with no location. Empty location or date, or an unparseable date,
        ' leaves the row unchanged.
        Dim dr As System.Data.DataRow = e.Row

        If Not IsLoading AndAlso IsEdge Then
            Dim blnSyscodeNull As Boolean = String.IsNullOrEmpty(dr("sys_sample_code").ToString())
            Dim sycodevalStr As String = String.Empty

            If blnSyscodeNull = False Then
                sycodevalStr = dr("sys_sample_code").ToString()
            End If

            Dim sampleSPMCount = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", sycodevalStr.Replace("'", "''"))).Length
            Dim sampleSPMExist As Boolean = sampleSPMCount > 0

            If ((schemaSPM.ToUpper = "REPLACE") OrElse sampleSPMExist = False) Then
                Dim syscode As String = String.Empty

                Dim samptype As String = String.Empty
                If (Not dr.IsNull("sample_type_code")) AndAlso dr("sample_type_code").ToString.Length > 0 Then
                    samptype = dr("sample_type_code").ToString
                End If

                ' A separator of "_" is the default. schemaSep "X" means no separator, and any
                ' other value is used literally, so "-" gives "MW-01-<date>".
                Dim sep As String = "_"
                If Not schemaSep = String.Empty Then
                    'use string seperator
                    If schemaSep = "X" Then
                        sep = "" 'remove string
                    Else
                        sep = schemaSep
                    End If

                End If

                ' The default format gives 12 digits: year, month, day, hour and minute. Two
                ' samples at one location within the same minute therefore collide and fall into
                ' the numbering loop below.
                Dim date_format As String = "yyyyMMddHHmm"

                If Not schemaDate = String.Empty Then
                    date_format = schemaDate
                End If

                ''make the code based on regular code gen, plus the date
                If dr("sys_loc_code").ToString.Length > 0 AndAlso
                                    dr("sample_date").ToString.Length > 0 Then


                    Dim dt As DateTime
                    If DateTime.TryParse(dr("sample_date").ToString(), dt) Then
                        Dim i As Integer
                        '8/13/2010, add QC type sample_type_abbr to sample-date-time based on parameter in EDD upload form
                        If sampleQCTypes.Contains(samptype) Then
                            i = 1
                            ' QC codes start at "QC01". The counter is padded to two digits, so
                            ' past 99 it grows to three.
                            syscode = String.Format("QC{0}{1}{2}", i.ToString("00"), sep, dt.ToString(date_format))
                            ' The loop steps the counter until no row holds the code or the row
                            ' being edited already holds it. The second case lets a re-edit keep
                            ' its own code instead of moving to the next number.
                            While Efd.Tables(e.Row.Table.TableName).Select(String.Format("sys_sample_code='{0}'", syscode)).Count > 0
                                'while sample code exists, step up code until find non-existing code
                                If e.Row("sys_sample_code").ToString = syscode Then
                                    'found the same code, then exit while

                                    Exit While
                                Else
                                    i += 1
                                    syscode = String.Format("QC{0}{1}{2}", i.ToString("00"), sep, dt.ToString(date_format))
                                End If
                            End While

                        Else
                            Dim iloc As Integer = 1
                            ' The first candidate has no counter. On a collision the next one is
                            ' "_02", never "_01", and that "_" is fixed whatever schemaSep is. For
                            ' example, "MW-01_<date>" is followed by "MW-01_<date>_02".
                            syscode = String.Format("{0}{1}{2}", dr("sys_loc_code").ToString, sep, dt.ToString(date_format))
                            While Efd.Tables(e.Row.Table.TableName).Select(String.Format("sys_sample_code='{0}'", syscode.Replace("'", "''"))).Count > 0
                                'while sample code exists, step up code until find non-existing code
                                If e.Row("sys_sample_code").ToString = syscode Then
                                    'found the same code, then exit while
                                    Exit While
                                Else
                                    iloc += 1
                                    '07/02/2015, bug fix, code was incrementing start_depth and not the code.
                                    syscode = String.Format("{0}{1}{2}_{3}", dr("sys_loc_code").ToString, sep, dt.ToString(date_format), iloc.ToString("00"))
                                End If
                            End While

                        End If

                        If String.IsNullOrEmpty(dr("EDGE_rowID").ToString()) Then
                            ''check for duplicate code
                            Dim crit As String = String.Format("sys_sample_code='{0}'", syscode.Replace("'", "''"))
                            ' After the loop above, the candidate is normally unused or already
                            ' held by this row. So a count at the threshold means other rows share
                            ' the code as well.
                            Dim res_count As Double = Efd.Tables(e.Row.Table.TableName).Select(crit).Count

                            ''this is for normal rows.  make sure code doesn't already exist, should only be one for normals
                            If res_count < (2 - copyCounter) Then
                                ''set sys_sample_code if unique
                                dr("sys_sample_code") = syscode

                                'set parent code, not sure if this is in the right place
                                '08/08/2014, bug fix, only process when row being modified is input or the parent.sample_type_code
                                Dim loccode As String = dr("sys_loc_code").ToString
                                For Each row As DataRow In dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loccode.Replace("'", "''")))
                                    'for normals when the sample code is found
                                    If Not row.Equals(e.Row) AndAlso row("sys_sample_code") IsNot System.DBNull.Value Then

                                        If Not (e.Row.IsNull("sample_type_code")) AndAlso ParentSampleCodeRequired(e.Row("sample_type_code")) Then
                                            dr("parent_sample_code") = row("sys_sample_code")

                                        Else
                                            dr("parent_sample_code") = DBNull.Value
                                        End If
                                    End If
                                Next

                                'make changes for related water level purge records
                                For Each sampRow As DataRow In WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", dr("sys_loc_code").ToString().Replace("'", "''"), sycodevalStr.Replace("'", "''")))
                                    sampRow("sys_sample_code") = syscode
                                    sampRow("sample_date") = dt
                                Next

                            Else
                                ''This is for QC samples that will have duplicate codes.  These should use 0x for the duplicate sample
                                If copyCounter = 0 Then
                                    copyCounter = 1
                                Else
                                    copyCounter = 0
                                End If
                                ' The duplicate suffix is appended after any QC counter or "_nn"
                                ' counter. For example, "QC01_<date>" can become "QC01_<date>-8".
                                dr("sys_sample_code") = syscode & "-" & (FieldSample_v1.Rows.Count + 1).ToString

                            End If
                        Else
                            '08/08/2013, proceess all samples
                            '08/11/2023, handle child rows sample_type_code that dont have code_rules
                            'fixes scenario where the top row in a new parent/child record is blank and needs to be copied to create children rows
                            'set sys_sample_code if unique
                            dr("sys_sample_code") = syscode

                            'set parent code, not sure if this is in the right place
                            '08/08/2014, bug fix, only process when row being modified is input or the parent.sample_type_code
                            Dim loccode As String = dr("sys_loc_code").ToString
                            For Each row As DataRow In dr.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loccode.Replace("'", "''")))
                                'for normals when the sample code is found
                                If Not row.Equals(e.Row) AndAlso row("sys_sample_code") IsNot System.DBNull.Value Then

                                    If Not (e.Row.IsNull("sample_type_code")) AndAlso ParentSampleCodeRequired(e.Row("sample_type_code")) Then
                                        dr("parent_sample_code") = row("sys_sample_code")

                                    Else
                                        dr("parent_sample_code") = DBNull.Value
                                    End If

                                End If
                            Next

                        End If
                    End If
                End If
                dr = Nothing
            End If
        End If
    End Sub

    ''-- SampleSPM_v1 code set based on task, date and depth
    Private Sub EDGE_TaskDateDepth(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)

        ' Builds sys_sample_code from task, date and start depth. Empty task or date, or an
        ' unparseable date, leaves the row unchanged.
        Dim dr As System.Data.DataRow = e.Row

        If Not IsLoading AndAlso IsEdge Then
            Dim blnSyscodeNull As Boolean = String.IsNullOrEmpty(dr("sys_sample_code").ToString())
            Dim sycodevalStr As String = String.Empty

            If blnSyscodeNull = False Then
                sycodevalStr = dr("sys_sample_code").ToString()
            End If

            Dim sampleSPMCount = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", sycodevalStr.Replace("'", "''"))).Length
            Dim sampleSPMExist As Boolean = sampleSPMCount > 0

            If ((schemaSPM.ToUpper = "REPLACE") OrElse sampleSPMExist = False) Then
                Dim syscode As String = String.Empty

                Dim sep As String = "_"
                If Not schemaSep = String.Empty Then
                    'use string seperator
                    If schemaSep = "X" Then
                        sep = "" 'remove string
                    Else
                        sep = schemaSep
                    End If

                End If

                'set the sample_type_codes
                Dim samptype As String = String.Empty
                If Not dr("sample_type_code").ToString().Length = 0 Then
                    samptype = dr("sample_type_code").ToString()
                End If

                ' The default date part is 8 digits: year, month and day, with no time. Same-day
                ' samples for one task and depth produce the same candidate, and only the
                ' duplicate suffix separates them.
                Dim date_format As String = "yyyyMMdd"
                If Not schemaDate = String.Empty Then
                    date_format = schemaDate
                End If

                ' "X" marks an empty start_depth. The depth is then left out of the code and out
                ' of the parent filter. A start_depth whose text is "X" is treated the same way.
                Dim startdepth As String = Nothing
                If Not dr("start_depth").ToString().Length = 0 Then
                    startdepth = dr("start_depth").ToString()
                Else
                    startdepth = "X"
                End If

                'make the code based on regular code gen, plus the date
                If dr("task_code").ToString.Length > 0 AndAlso
                                    dr("sample_date").ToString.Length > 0 Then

                    Dim dt As DateTime
                    If DateTime.TryParse(dr("sample_date").ToString(), dt) Then
                        ' Shapes with sep "_", task "T1" and depth "5": no depth gives
                        ' "T1_<date>", DATE_TO_END gives "T1_5_<date>", and otherwise
                        ' "T1_<date>_5".
                        If startdepth = "X" Then  'If the startdepth is X, then we do not include the depth in the code.
                            syscode += String.Format("{0}{1}{2}", dr("task_code").ToString, sep, dt.ToString(date_format))
                        ElseIf schemaDateToEnd = "DATE_TO_END" Then
                            syscode += String.Format("{0}{1}{2}{1}{3}", dr("task_code").ToString, sep, startdepth, dt.ToString(date_format))
                        Else
                            syscode += String.Format("{0}{1}{2}{1}{3}", dr("task_code").ToString, sep, dt.ToString(date_format), startdepth)
                        End If

                        If String.IsNullOrEmpty(dr("EDGE_rowID").ToString()) Then
                            ''check for duplicate code
                            Dim crit As String = String.Format("sys_sample_code='{0}'", syscode.Replace("'", "''"))
                            Dim res_count As Double = Efd.Tables(e.Row.Table.TableName).Select(crit).Count

                            ''this is for normal rows.  make sure code doesn't already exist, should only be one for normals
                            If res_count < (2 - copyCounter) Then
                                ''set sys_sample_code if unique
                                dr("sys_sample_code") = syscode

                                'set parent code, not sure if this is in the right place
                                Dim taskcode As String = dr("task_code").ToString
                                Dim parsRow() As DataRow
                                If startdepth = "X" Then
                                    parsRow = dr.Table.Select(String.Format("sample_type_code = '{0}' and task_code='{1}'", normalType, taskcode.Replace("'", "''")))
                                Else
                                    ' The depth is compared as text. Parent and child must have
                                    ' the same start_depth string, so "5" and "5.0" do not match.
                                    parsRow = dr.Table.Select(String.Format("sample_type_code = '{0}' and task_code='{1}' and start_depth='{2}'", normalType, taskcode.Replace("'", "''"), startdepth))
                                End If

                                For Each row As DataRow In parsRow
                                    If Not row.Equals(e.Row) AndAlso row("sys_sample_code") IsNot System.DBNull.Value Then

                                        '1/7/2014, added new sample_type_code FR(field replicate) to the list of QC samples where parent_code is required.
                                        If samptype.ToUpper = "FD" Or samptype.ToUpper.Equals("FR") Then
                                            dr("parent_sample_code") = row("sys_sample_code")
                                        Else
                                            dr("parent_sample_code") = DBNull.Value
                                        End If

                                    End If
                                Next

                                'make changes for related water level purge records
                                For Each sampRow As DataRow In WaterLevel_Purge.Select(String.Format("task_code = '{0}' and sys_sample_code = '{1}'", dr("task_code").ToString().Replace("'", "''"), sycodevalStr.Replace("'", "''")))
                                    sampRow("sys_sample_code") = syscode
                                    sampRow("sample_date") = dt
                                Next

                            Else
                                ''This is for QC samples that will have duplicate codes.  These should use 0x for the duplicate sample
                                If copyCounter = 0 Then
                                    copyCounter = 1
                                Else
                                    copyCounter = 0
                                End If
                                ' The suffix comes from the FieldSample_v1 row count at the time
                                ' of the edit. For example, 20 rows gives "<code>-21".
                                dr("sys_sample_code") = syscode & "-" & (FieldSample_v1.Rows.Count + 1).ToString
                            End If
                        Else

                            ''set sys_sample_code if unique
                            dr("sys_sample_code") = syscode

                            'set parent code, not sure if this is in the right place
                            Dim taskcode As String = dr("task_code").ToString
                            Dim parsRow() As DataRow
                            If startdepth = "X" Then
                                parsRow = dr.Table.Select(String.Format("sample_type_code = '{0}' and task_code='{1}'", normalType, taskcode.Replace("'", "''")))
                            Else
                                parsRow = dr.Table.Select(String.Format("sample_type_code = '{0}' and task_code='{1}' and start_depth='{2}'", normalType, taskcode.Replace("'", "''"), startdepth))
                            End If

                            For Each row As DataRow In parsRow
                                If Not row.Equals(e.Row) AndAlso row("sys_sample_code") IsNot System.DBNull.Value Then

                                    '1/7/2014, added new sample_type_code FR(field replicate) to the list of QC samples where parent_code is required.
                                    If samptype.ToUpper = "FD" Or samptype.ToUpper.Equals("FR") Then
                                        dr("parent_sample_code") = row("sys_sample_code")
                                    Else
                                        dr("parent_sample_code") = DBNull.Value
                                    End If

                                End If
                            Next

                        End If
                    End If
                End If
                dr = Nothing
            End If
        End If
    End Sub

    ''-- SampleSPM_v1 code set based on task, location code, date and depth
    Private Sub EDGE_TaskLocDateDepth(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal adder As Integer)

        ' Builds sys_sample_code from task, location, date and start depth. All of task, location
        ' and date must be present and the date must parse, or the row is left unchanged.
        Dim dr As System.Data.DataRow = e.Row

        If Not IsLoading AndAlso IsEdge Then
            Dim blnSyscodeNull As Boolean = String.IsNullOrEmpty(dr("sys_sample_code").ToString())
            Dim sycodevalStr As String = String.Empty

            If blnSyscodeNull = False Then
                sycodevalStr = dr("sys_sample_code").ToString()
            End If

            Dim sampleSPMCount = Efd.Tables("SampleSPM_v1").Select(String.Format("sys_sample_code='{0}'", sycodevalStr.Replace("'", "''"))).Length
            Dim sampleSPMExist As Boolean = sampleSPMCount > 0

            If ((schemaSPM.ToUpper = "REPLACE") OrElse sampleSPMExist = False) Then
                Dim syscode As String = String.Empty

                Dim sep As String = "_"
                If Not schemaSep = String.Empty Then
                    'use string seperator
                    If schemaSep = "X" Then
                        sep = "" 'remove string
                    Else
                        sep = schemaSep
                    End If

                End If

                'set the sample_type_codes
                Dim samptype As String = String.Empty
                If Not dr("sample_type_code").ToString().Length = 0 Then
                    samptype = dr("sample_type_code").ToString()
                End If
                Dim pubSampleType As String = String.Empty
                If Not dr("sample_type_code").ToString.Length = 0 Then
                    pubSampleType = dr("sample_type_code").ToString
                End If

                ' The default date part is year, month and day with no time, so same-day repeats
                ' rely on the duplicate suffix.
                Dim date_format As String = "yyyyMMdd"
                If Not schemaDate = String.Empty Then
                    date_format = schemaDate
                End If

                ' "X" marks an empty start_depth. The depth is then dropped from the code and from
                ' the parent filter.
                Dim startDepth As String = Nothing
                If Not dr("start_depth").ToString().Length = 0 Then
                    startDepth = dr("start_depth").ToString()
                Else
                    startDepth = "X"
                End If

                'make the code based on regular code gen, plus the date
                If dr("task_code").ToString.Length > 0 AndAlso
                    dr("sys_loc_code").ToString.Length > 0 AndAlso
                   dr("sample_date").ToString.Length > 0 Then

                    Dim dt As DateTime
                    If DateTime.TryParse(dr("sample_date").ToString(), dt) Then
                        ' Shapes with sep "_", task "T1", location "MW-01" and depth "5": no depth
                        ' gives "T1_MW-01_<date>", DATE_TO_END gives "T1_MW-01_5_<date>", and
                        ' otherwise "T1_MW-01_<date>_5".
                        If startDepth = "X" Then
                            syscode += String.Format("{0}{1}{2}{1}{3}", dr("task_code").ToString, sep,
                                                     dr("sys_loc_code").ToString, dt.ToString(date_format))
                        ElseIf schemaDateToEnd = "DATE_TO_END" Then
                            ' Placeholder {4} is the depth and {3} the date. Swapping their order
                            ' in the template is what moves the date to the end.
                            syscode += String.Format("{0}{1}{2}{1}{4}{1}{3}", dr("task_code").ToString, sep,
                                                     dr("sys_loc_code").ToString, dt.ToString(date_format),
                                                     dr("start_depth").ToString)
                        Else
                            syscode += String.Format("{0}{1}{2}{1}{3}{1}{4}", dr("task_code").ToString, sep,
                                                     dr("sys_loc_code").ToString, dt.ToString(date_format),
                                                     dr("start_depth").ToString)
                        End If


                        If String.IsNullOrEmpty(dr("EDGE_rowID").ToString()) Then
                            ''check for duplicate code
                            Dim crit As String = String.Format("sys_sample_code='{0}'", syscode.Replace("'", "''"))
                            Dim res_count As Double = Efd.Tables(e.Row.Table.TableName).Select(crit).Count

                            ''this is for normal rows.  make sure code doesn't already exist, should only be one for normals
                            If res_count < (2 - copyCounter) Then
                                ''set sys_sample_code if unique
                                dr("sys_sample_code") = syscode

                                'set parent code, not sure if this is in the right place
                                Dim taskcode As String = dr("task_code").ToString
                                Dim loccode As String = dr("sys_loc_code").ToString
                                Dim parsRow() As DataRow
                                If startDepth = "X" Then
                                    ' The parent must share task, location and, when known, the
                                    ' depth text. Task and location quotes are doubled for the
                                    ' filter.
                                    parsRow = dr.Table.Select(String.Format("sample_type_code = '{0}' and task_code='{1}' and sys_loc_code='{2}'", normalType, taskcode.Replace("'", "''"), loccode.Replace("'", "''")))
                                Else
                                    parsRow = dr.Table.Select(
                                    String.Format(
                                        "sample_type_code = '{0}' and task_code='{1}' and sys_loc_code='{2}' and start_depth='{3}'",
                                        normalType, taskcode.Replace("'", "''"), loccode.Replace("'", "''"), startDepth))

                                End If
                                For Each row As DataRow In parsRow
                                    If Not row.Equals(e.Row) AndAlso row("sys_sample_code") IsNot System.DBNull.Value Then

                                        '1/7/2014, added new sample_type_code FR(field replicate) to the list of QC samples where parent_code is required.
                                        If samptype.ToUpper = "FD" Or samptype.ToUpper.Equals("FR") Then
                                            dr("parent_sample_code") = row("sys_sample_code")
                                        Else
                                            dr("parent_sample_code") = DBNull.Value
                                        End If

                                    End If
                                Next

                                'make changes for related water level purge records
                                For Each sampRow As DataRow In WaterLevel_Purge.Select(
                                String.Format("task_code = '{0}' and sys_sample_code = '{1}' and sys_loc_code='{2}'",
                                               dr("task_code").ToString().Replace("'", "''"), sycodevalStr.Replace("'", "''"),
                                               dr("sys_loc_code").ToString().Replace("'", "''")))
                                    sampRow("sys_sample_code") = syscode
                                    sampRow("sample_date") = dt
                                Next
                            Else
                                ''This is for QC samples that will have duplicate codes.  These should use 0x for the duplicate sample
                                If copyCounter = 0 Then
                                    copyCounter = 1
                                Else
                                    copyCounter = 0
                                End If
                                ' The suffix comes from the FieldSample_v1 row count, so two
                                ' duplicates made back to back get different numbers as long as
                                ' rows were added in between.
                                dr("sys_sample_code") = syscode & "-" & (FieldSample_v1.Rows.Count + 1).ToString

                            End If
                        Else
                            '08/08/2013, proceess all samples
                            ''08/11/2023, handle child rows sample_type_code that dont have code_rules
                            ''fixes scenario where the top row in a new parent/child record is blank and needs to be copied to create children rows
                            ''set sys_sample_code if unique
                            dr("sys_sample_code") = syscode

                            'set parent code, not sure if this is in the right place
                            Dim taskcode As String = dr("task_code").ToString
                            Dim loccode As String = dr("sys_loc_code").ToString
                            Dim parsRow() As DataRow
                            If startDepth = "X" Then
                                parsRow =
                            dr.Table.Select(
                                String.Format("sample_type_code = '{0}' and task_code='{1}' and sys_loc_code='{2}'",
                                              normalType, taskcode.Replace("'", "''"), loccode.Replace("'", "''")))
                            Else
                                parsRow =
                                dr.Table.Select(
                                    String.Format(
                                        "sample_type_code = '{0}' and task_code='{1}' and sys_loc_code='{2}' and start_depth='{3}'",
                                        normalType, taskcode.Replace("'", "''"), loccode.Replace("'", "''"), startDepth))

                            End If
                            For Each row As DataRow In parsRow
                                If Not row.Equals(e.Row) AndAlso row("sys_sample_code") IsNot System.DBNull.Value Then

                                    '1/7/2014, added new sample_type_code FR(field replicate) to the list of QC samples where parent_code is required.
                                    If samptype.ToUpper = "FD" Or samptype.ToUpper.Equals("FR") Then
                                        dr("parent_sample_code") = row("sys_sample_code")
                                    Else
                                        dr("parent_sample_code") = DBNull.Value
                                    End If

                                End If
                            Next

                        End If
                    End If
                End If
                dr = Nothing
            End If
        End If
    End Sub
End Class
