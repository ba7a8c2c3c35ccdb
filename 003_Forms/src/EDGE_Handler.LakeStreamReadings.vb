' Derives target-table values for lake and stream readings from a raw EDD row and from tables
' already loaded in the target row's DataSet. Several getters locate the dt_sample row with the
' same sys_loc_code and calendar day, and take a time, task code or sample id from it. The
' IsPopulated predicates gate on whether a source column holds DBNull. The sample-id and test-id
' getters each keep Static copies of their last key and result, and they filter the shared
' DefaultView of dt_sample, dt_test or dt_field_sample. That RowFilter stays set after the call,
' and the test-id getters obtain their sample ids from the sample-id getters first.
Option Explicit On
Option Strict On

Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.Common.Windows
Imports SyreRa.Common
Imports SyreRa.Common.NET
Imports SyreRa.Common.Collections
Imports SyreRa.EDP
Imports SyreRa.Common.Data
Imports SyreRa.EDP.IO.Windows

Imports System.Windows.Forms
Imports System.Text
Imports SyreRa.EDP.EddCustomHandler


Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ''' <summary>
    ''' Builds a reading timestamp from Reading_Date and a time string. The time comes from the
    ''' matching dt_sample row when there is one, and otherwise from Reading_Time.
    ''' </summary>
    Public Function GetLoggerDate(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As DateTime

        ' Only a row with both columns null returns MinValue, which GetTestIDLnS treats as "no
        ' date" and leaves out of its dt_test filter. A row with just one of them null still goes
        ' on to the parse below.
        If eddRow.IsNull("Reading_Date") AndAlso eddRow.IsNull("Reading_Time") Then
            Return DateTime.MinValue
        End If

        Dim eddDate As String = eddRow("Reading_Date").ToString

        ' Takes the first two characters, characters three and four, and the last two characters,
        ' joined by slashes, so a six-digit value becomes a two/two/two slash string.
        Dim sampleDate As String = String.Format("{0}/{1}/{2}", Left(eddDate, 2), Mid(eddDate, 3, 2), Right(eddDate, 2))

        ' A time from the matching sample row wins over Reading_Time, so readings at the same
        ' location and day share that sample's time.
        Dim eddTime As String = GetSampleTime(eddRow, targetRow)

        If eddTime.Equals(String.Empty) Then

            Dim sampleTime As String = eddRow("Reading_Time").ToString
            ' Drops the last two characters, so "143005" becomes "1430". Math.Max keeps Left from
            ' getting a negative length when Reading_Time has fewer than two characters.
            eddTime = Left(sampleTime, Math.Max(0, sampleTime.Length - 2))

            ' Normalises the hour-minute digits to hh:mm. An empty result becomes midnight, and
            ' lengths other than 0, 3 and 4 pass through unchanged.
            If eddTime.Length = 0 Then eddTime = "00:00"
            ' A three-digit value has a one-digit hour, so "930" becomes "09:30".
            If eddTime.Length = 3 Then eddTime = "0" & Left(eddTime, 1) & ":" & Right(eddTime, 2)
            If eddTime.Length = 4 Then eddTime = Left(eddTime, 2) & ":" & Right(eddTime, 2)

        End If

        ' DateTime.Parse uses the current culture, so the order of day and month and the century
        ' of the two-digit year follow that culture's rules.
        Return DateTime.Parse(String.Format("{0} {1}", sampleDate, eddTime))

    End Function

    ''' <summary>
    ''' Returns Depth1 unless it is missing or zero, in which case it returns Depth2. It returns 0
    ''' when both are null.
    ''' </summary>
    Public Function GetLoggerDepth(ByVal eddRow As DataRow) As Double

        If eddRow.IsNull("Depth1") AndAlso eddRow.IsNull("Depth2") Then Return 0

        Dim depth1 As Double = 0
        If Not eddRow.IsNull("Depth1") Then depth1 = CDbl(eddRow("Depth1"))
        ' With Depth1 = 0 and Depth2 = 2.5 the result is 2.5. With Depth1 = 3 the result is 3 and
        ' Depth2 is ignored.
        If depth1 = 0 OrElse eddRow.IsNull("Depth1") Then depth1 = CDbl(eddRow("Depth2"))

        Return depth1

    End Function

    ''' <summary>
    ''' Returns the short time string of the first dt_sample row whose sys_loc_code and calendar day
    ''' match the EDD row. It returns String.Empty when either key column is null or no row matches.
    ''' </summary>
    Public Function GetSampleTime(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        If eddRow.IsNull("sys_loc_code") Then Return String.Empty
        If eddRow.IsNull("Reading_Date") Then Return String.Empty

        Dim locid As String = eddRow("sys_loc_code").ToString

        Dim sampleDate As String = eddRow("Reading_Date").ToString
        sampleDate = String.Format("{0}/{1}/{2}", Left(sampleDate, 2), Mid(sampleDate, 3, 2), Right(sampleDate, 2))

        Dim dt_sample As DataTable
        Dim dr_sample As DataRow

        Dim SampleTime As String = String.Empty

        ' The reshaped date is parsed and reformatted with ToShortDateString so that it compares
        ' as the same culture text as each dt_sample date below.
        Dim formatDate As DateTime = CDate(sampleDate)
        sampleDate = formatDate.ToShortDateString

        Dim thisSampleDate1 As String = String.Empty
        Dim thisSampleDate2 As String = String.Empty

        ' dt_sample must already be a table in the target row's DataSet.
        dt_sample = targetRow.Table.DataSet.Tables("dt_sample")

        For Each dr_sample In dt_sample.Rows

            Dim thisLocid As String = dr_sample("sys_loc_code").ToString
            formatDate = CDate(dr_sample("sample_date"))
            thisSampleDate2 = formatDate.ToShortDateString

            ' Only the day is compared, so the first row in table order wins when a location has
            ' several samples on one day.
            If (thisLocid = locid) AndAlso (thisSampleDate2 = sampleDate) Then

                formatDate = CDate(dr_sample("sample_date"))
                ' The time comes out in the current culture's short time format, and GetLoggerDate
                ' parses it back with the same culture.
                SampleTime = formatDate.ToShortTimeString
                Exit For

            End If

        Next

        Return SampleTime

    End Function

    ''' <summary>
    ''' Uses the same location-and-day scan of dt_sample as GetSampleTime but returns task_code. It
    ''' returns String.Empty when a key is null or nothing matches.
    ''' </summary>
    Public Function GetProjectID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        If eddRow.IsNull("sys_loc_code") Then Return String.Empty
        If eddRow.IsNull("Reading_Date") Then Return String.Empty

        Dim locid As String = eddRow("sys_loc_code").ToString

        Dim sampleDate As String = eddRow("Reading_Date").ToString
        sampleDate = String.Format("{0}/{1}/{2}", Left(sampleDate, 2), Mid(sampleDate, 3, 2), Right(sampleDate, 2))

        Dim dt_sample As DataTable
        Dim dr_sample As DataRow

        Dim ProjectID As String = String.Empty

        Dim formatDate As DateTime = CDate(sampleDate)
        sampleDate = formatDate.ToShortDateString

        Dim thisSampleDate1 As String = String.Empty
        Dim thisSampleDate2 As String = String.Empty

        dt_sample = targetRow.Table.DataSet.Tables("dt_sample")

        For Each dr_sample In dt_sample.Rows

            Dim thisLocid As String = dr_sample("sys_loc_code").ToString
            formatDate = CDate(dr_sample("sample_date"))
            thisSampleDate2 = formatDate.ToShortDateString

            If (thisLocid = locid) AndAlso (thisSampleDate2 = sampleDate) Then

                ' The first matching row supplies the value, even if its task_code is empty.
                ProjectID = dr_sample("task_code").ToString
                Exit For

            End If

        Next

        Return ProjectID

    End Function

    ''' <summary>
    ''' Finds the sample for this location and day, then reads the sampler from the first
    ''' dt_field_sample row with that sample_id.
    ''' </summary>
    Public Function GetSampler(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        If eddRow.IsNull("sys_loc_code") Then Return String.Empty
        If eddRow.IsNull("Reading_Date") Then Return String.Empty

        Dim locid As String = eddRow("sys_loc_code").ToString

        Dim sampleDate As String = eddRow("Reading_Date").ToString
        sampleDate = String.Format("{0}/{1}/{2}", Left(sampleDate, 2), Mid(sampleDate, 3, 2), Right(sampleDate, 2))

        Dim sampler As String = String.Empty
        Dim sampleID As Integer = -1

        Dim dt_sample As DataTable
        Dim dr_sample As DataRow
        Dim dv_field_sample As DataView

        Dim formatDate As DateTime = CDate(sampleDate)
        sampleDate = formatDate.ToShortDateString

        Dim thisSampleDate1 As String = String.Empty
        Dim thisSampleDate2 As String = String.Empty

        dt_sample = targetRow.Table.DataSet.Tables("dt_sample")

        For Each dr_sample In dt_sample.Rows
            Dim thisLocid As String = dr_sample("sys_loc_code").ToString
            formatDate = CDate(dr_sample("sample_date"))
            thisSampleDate2 = formatDate.ToShortDateString
            If (thisLocid = locid) AndAlso (thisSampleDate2 = sampleDate) Then
                sampleID = CInt(dr_sample("sample_id"))
                Exit For
            End If
        Next

        ' An unmatched scan leaves sampleID at -1. Any id of zero or below therefore returns
        ' String.Empty without touching dt_field_sample.
        If sampleID > 0 Then
            dv_field_sample = targetRow.Table.DataSet.Tables("dt_field_sample").DefaultView
            ' This replaces the filter on the table's shared DefaultView, and the filter stays in
            ' place after the method returns.
            dv_field_sample.RowFilter = "sample_id = " & sampleID.ToString
            If dv_field_sample.Count > 0 Then
                sampler = dv_field_sample(0)("sampler").ToString
            Else
                ' A sample that exists but has no field-sample row is credited to the fixed name
                ' "HydroLab".
                sampler = "HydroLab"
            End If
        End If

        Return sampler

    End Function

    ''' <summary>
    ''' True for any value other than DBNull, so an empty string counts as populated. The
    ''' IsPopulated predicates below apply the same test, each to its own column.
    ''' </summary>
    Public Function IsPopulatedVOL(ByVal eddRow As DataRow) As Boolean

        If eddRow("ChlFilterVol") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Same DBNull test, applied to SecchiDepth.
    ''' </summary>
    Public Function IsPopulatedSECCHI(ByVal eddRow As DataRow) As Boolean

        If eddRow("SecchiDepth") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedPhysicalAppearance(ByVal eddRow As DataRow) As Boolean

        If eddRow("PhysicalAppearance") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Same DBNull test, applied to SuitforRec.
    ''' </summary>
    Public Function IsPopulatedSUITFORREC(ByVal eddRow As DataRow) As Boolean

        If eddRow("SuitforRec") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' True when the row has a DepthAtSite value that is not already stored for the same location
    ''' and day in dt_location_parameter. It is false when DepthAtSite, sys_loc_code or DateTaken is
    ''' null.
    ''' </summary>
    Public Function IsPopulatedDepthAtSite(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean

        If eddRow.IsNull("DepthAtSite") Then
            Return False
        End If

        If eddRow.IsNull("sys_loc_code") Then
            Return False
        End If

        If eddRow.IsNull("DateTaken") Then
            Return False
        End If

        Dim isPopulated As Boolean = True

        ' Only the calendar day of this date is used, compared as short date text with each
        ' measurement_date.
        Dim sampleDate As Date = GetActivityStartDateField(eddRow)
        ' Quotes are kept as they are, since the value is compared directly, not placed in a filter
        ' expression.
        Dim locationID As String = eddRow("sys_loc_code").ToString
        Dim value As String = eddRow("DepthAtSite").ToString
        Dim dataView As DataView = targetRow.Table.DataSet.Tables("dt_location_parameter").DefaultView
        ' This walks the DefaultView, so any RowFilter already set on that view limits which rows
        ' are checked.
        For Each dataRowView As DataRowView In dataView
            If dataRowView("sys_loc_code").ToString = locationID Then
                If CDate(dataRowView("measurement_date")).ToShortDateString = sampleDate.ToShortDateString Then
                    If dataRowView("param_code").ToString = "DepthAtSite" Then
                        ' The values are compared as text, so a stored "2.0" does not match an
                        ' incoming "2", and the row is still treated as populated.
                        If dataRowView("param_value").ToString = value Then
                            isPopulated = False
                            Exit For
                        Else
                            ' Finding an equal value ends the loop with False. Any other outcome,
                            ' including no matching rows, returns True.
                            isPopulated = True
                        End If
                    End If
                End If
            End If
        Next

        Return isPopulated

    End Function

    Public Function IsPopulatedWaterColor(ByVal eddRow As DataRow) As Boolean

        If eddRow("WaterColor") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedColor_PCU(ByVal eddRow As DataRow) As Boolean

        If eddRow("Color_PCU") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedTurbidity(ByVal eddRow As DataRow) As Boolean

        If eddRow("Turbidity") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedTapeDownDistance(ByVal eddRow As DataRow) As Boolean

        If eddRow("TapeDownDistance") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedWLgage(ByVal eddRow As DataRow) As Boolean

        If eddRow("WLgage") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedTransparency60(ByVal eddRow As DataRow) As Boolean

        If eddRow("Transparency60") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedTransparency100(ByVal eddRow As DataRow) As Boolean

        If eddRow("Transparency100") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedTransparencySecchi(ByVal eddRow As DataRow) As Boolean

        If eddRow("TransparencySecchi") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedStreamCondition(ByVal eddRow As DataRow) As Boolean

        If eddRow("StreamCondition") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function IsPopulatedStreamFlow(ByVal eddRow As DataRow) As Boolean

        If eddRow("StreamFlow") Is DBNull.Value Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the facility_id whose facility_code equals OrganizationIdentifier, or a newly issued
    ''' id when none exists. The result is also stored in FacilityID.
    ''' </summary>
    Public Function NewFacilityID(ByVal eddRow As DataRow) As Integer


        Try
            ' Doubling single quotes keeps a code such as O'Brien inside the SQL string literal as
            ' 'O''Brien'.
            Dim filterExpression As String = String.Format("select facility_id from dt_facility where facility_code='{0}'", eddRow("OrganizationIdentifier").ToString.Replace("'", "''"))
            Dim dataset As New DataSet
            Me.Efd.Package.Connection.Fill(dataset, "facility", filterExpression)
            ' When several facilities share the code, the first row returned is used.
            If dataset.Tables("facility").Rows.Count > 0 Then
                FacilityID = CInt(dataset.Tables("facility").Rows(0)("facility_id"))
            Else
                ' The new id comes from the connection's id source for dt_facility. No facility
                ' row is inserted here.
                FacilityID = Me.Efd.Package.Connection.NewId(SyreRa.Common.Data.Connection.Ids.dt_facility)
            End If
        Catch ex As Exception
            ' Any failure in the query or the id request is reported as Integer.MinValue instead
            ' of an exception.
            FacilityID = Integer.MinValue
        End Try
        Return FacilityID

    End Function

    ''' <summary>
    ''' Maps the row's sample code to a sample_id in dt_sample and returns -1 when none matches.
    ''' Which column supplies the code depends on the source table's name.
    ''' </summary>
    Public Function GetSampleIDLnS(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer

        ' Static locals in an instance method persist per instance between calls. They cache the
        ' last code looked up and its id.
        Static fieldsamplecode As String = String.Empty
        Static sampleid As Integer = -1

        Dim dv As DataView
        Dim fsc As String

        ' Field-observation tables carry sys_sample_code, Hydrolab_MS5 rows get their code from
        ' GetFieldSampleCode, and every other table uses ActivityIdentifier.
        If eddRow.Table.TableName = "LakeFieldObsrv" Or eddRow.Table.TableName = "StreamFieldObsrv" Then
            fsc = eddRow("sys_sample_code").ToString
        ElseIf eddRow.Table.TableName = "Hydrolab_MS5" Then
            fsc = GetFieldSampleCode(eddRow, targetRow)
        Else
            fsc = eddRow("ActivityIdentifier").ToString
        End If

        ' The dt_sample lookup runs only when the code differs from the last one. Consecutive rows
        ' of one sample therefore reuse the cached id, and an empty code on the first call returns
        ' -1 with no lookup.
        If Not fieldsamplecode.Equals(fsc) Then
            fieldsamplecode = fsc
            dv = targetRow.Table.DataSet.Tables("dt_sample").DefaultView
            ' The filter sys_sample_code = 'O''X' matches the code O'X. The filter stays set on
            ' dt_sample's shared DefaultView.
            dv.RowFilter = "sys_sample_code = '" & fieldsamplecode.Replace("'", "''") & "'"
            If dv.Count > 0 Then
                sampleid = CInt(dv(0)("sample_id"))
            Else
                sampleid = -1
            End If
        End If

        Return sampleid

    End Function

    ''' <summary>
    ''' Works like GetSampleIDLnS but reads sys_sample_code_field, with its own separate cache.
    ''' </summary>
    Public Function GetSampleIDfield(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer

        Static fieldsamplecode As String = String.Empty
        Static sampleid As Integer = -1

        Dim dv As DataView
        Dim fsc As String

        ' Tables other than the two field-observation tables and Hydrolab_MS5 keep this empty
        ' code, so they look up, or reuse, the id for an empty sys_sample_code.
        fsc = String.Empty

        If eddRow.Table.TableName = "LakeFieldObsrv" Or eddRow.Table.TableName = "StreamFieldObsrv" Then
            fsc = eddRow("sys_sample_code_field").ToString
        ElseIf eddRow.Table.TableName = "Hydrolab_MS5" Then
            fsc = GetFieldSampleCode(eddRow, targetRow)
        End If

        If Not fieldsamplecode.Equals(fsc) Then
            fieldsamplecode = fsc
            dv = targetRow.Table.DataSet.Tables("dt_sample").DefaultView
            dv.RowFilter = "sys_sample_code = '" & fieldsamplecode.Replace("'", "''") & "'"
            If dv.Count > 0 Then
                sampleid = CInt(dv(0)("sample_id"))
            Else
                sampleid = -1
            End If
        End If

        Return sampleid

    End Function

    ''' <summary>
    ''' Looks up the chemical_name in rt_analyte for the target row's cas_rn. It returns
    ''' String.Empty when cas_rn is null or has no match.
    ''' </summary>
    Public Function GetChemicalName(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        Dim chemical_name As String
        Dim cRow As DataRow = CType(targetRow, DataRow)

        If Not cRow.IsNull("cas_rn") Then
            ' rt_analyte is read from the package cast to a DataSet, and the first matching row
            ' supplies the name.
            Dim drs As DataRow() = CType(Me.Efd.Package, DataSet).Tables("rt_analyte").Select(String.Format("cas_rn='{0}'", cRow("cas_rn").ToString.Replace("'", "''")))
            If drs.Length > 0 Then
                chemical_name = CStr(drs(0)("chemical_name"))
                Return chemical_name
            End If
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Builds the alternate key that identifies a test and returns the matching test_id from
    ''' dt_test, or -1 when there is none. The last key and its id are cached between calls.
    ''' </summary>
    Public Function GetTestIDLnS(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer

        Static testID As Integer
        Static testAlternateKey As WqxTestAlternateKey

        Dim thisAlternateKey As WqxTestAlternateKey
        Dim dv_test As DataView

        With thisAlternateKey
            ' This call always runs, so GetSampleIDLnS updates its cache even for
            ' field-observation rows, whose sample_id is replaced just below.
            .sample_id = Me.GetSampleIDLnS(eddRow, targetRow)
            ' Note: Analytic_Method comes from Remap table which must return only one value; 
            ' otherwise, it returns the first value mapped to Analytic_Method in Remap table.
            If eddRow.Table.TableName = "LakeFieldObsrv" Or eddRow.Table.TableName = "StreamFieldObsrv" Then
                ' Field observations use the field sample id and fixed values for method,
                ' fraction, test type, intent and taxon, dated by GetActivityStartDateField.
                .sample_id = Me.GetSampleIDfield(eddRow, targetRow)
                .analytic_method = "FLD"
                .analysis_date = Me.GetActivityStartDateField(eddRow)
                .fraction = "Total"
                .column_number = String.Empty
                .test_type = "Initial"
                .biological_intent = "None"
                .taxon = "None"
            ElseIf eddRow.Table.TableName = "Hydrolab_MS5" Then
                .analytic_method = "FLD"
                .analysis_date = Me.GetLoggerDate(eddRow, targetRow)
                .fraction = "Total"
                .column_number = String.Empty
                .test_type = "Initial"
                .biological_intent = "None"
                .taxon = "None"
            Else
                ' Other rows take the method, date and fraction from the EDD row, with fraction
                ' passed through Remap. Null intent or taxon columns become empty strings, which
                ' drops them from the filter.
                .analytic_method = Me.GetAnalyticMethodLnS(eddRow)
                .analysis_date = Me.GetAnalysisStartDate(eddRow)
                .fraction = CStr(Me.Remap(eddRow("ResultSampleFractionText").ToString, "ResultSampleFractionText", eddRow, "fraction", targetRow))
                .column_number = String.Empty
                .test_type = "INITIAL"
                .biological_intent = CStr(IIf(eddRow.IsNull("BiologicalIntentName"), String.Empty, eddRow("BiologicalIntentName")))
                .taxon = CStr(IIf(eddRow.IsNull("SubjectTaxonomicName"), String.Empty, eddRow("SubjectTaxonomicName")))
            End If
        End With

        ' A new lookup runs only when any key part differs from the cached key. Before any lookup,
        ' the cached testID is 0.
        If Not testAlternateKey.Equals(thisAlternateKey) Then
            testAlternateKey = thisAlternateKey
            Dim filter As StringBuilder = New StringBuilder(255)
            With thisAlternateKey
                ' sample_id is written as a quoted string, for example "sample_id = '42' AND
                ' analytic_method = 'FLD'". Each single quote inside a text part is doubled.
                filter.Append("sample_id = '" & .sample_id & "' AND analytic_method = '" & .analytic_method.Replace("'", "''") & "' ")
                ' The invariant "yyyy/MM/dd HH:mm:ss" pattern inside #...# gives a date literal
                ' that the DataView filter reads the same way in every culture. A MinValue date
                ' adds no date condition.
                If Not .analysis_date.Equals(DateTime.MinValue) Then filter.Append(" AND analysis_date = #" & .analysis_date.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# ")
                ' Empty text parts add no condition, so column_number, which is always empty here,
                ' never narrows the filter.
                If .fraction.Length > 0 Then filter.Append(" AND fraction = '" & .fraction.Replace("'", "''") & "' ")
                If .column_number.Length > 0 Then filter.Append(" AND column_number = '" & .column_number.Replace("'", "''") & "' ")
                If .test_type.Length > 0 Then filter.Append(" AND test_type = '" & .test_type.Replace("'", "''") & "' ")
                If .biological_intent.Length > 0 Then filter.Append(" AND biological_intent = '" & .biological_intent.Replace("'", "''") & "' ")
                If .taxon.Length > 0 Then filter.Append(" AND taxon = '" & .taxon.Replace("'", "''") & "' ")
                dv_test = targetRow.Table.DataSet.Tables("dt_test").DefaultView
                dv_test.RowFilter = filter.ToString
            End With
            ' With several matching tests, the first row in the view's order supplies the id.
            If dv_test.Count > 0 Then
                testID = CInt(dv_test(0)("test_id"))
            Else
                testID = -1
            End If
        End If

        Return testID

    End Function

    ''' <summary>
    ''' Returns the test_id for the field sample's FLD TTUBE60 test, dated by
    ''' GetActivityStartDateField. Its cache is separate from the other test-id getters.
    ''' </summary>
    Public Function GetTestIDTT60(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer

        Static testIDTT60 As Integer
        Static testAlternateKeyTT60 As WqxTestAlternateKey

        Dim thisAlternateKey As WqxTestAlternateKey
        Dim sampleID As Integer = GetSampleIDfield(eddRow, targetRow)
        Dim dv_test As DataView

        With thisAlternateKey
            .sample_id = sampleID
            .analytic_method = "FLD TTUBE60"
            .analysis_date = GetActivityStartDateField(eddRow)
            .fraction = "Total"
            .column_number = String.Empty
            .test_type = "Initial"
            .biological_intent = "None"
            .taxon = "None"
        End With

        ' Builds the same filter shape as GetTestIDLnS and runs it only when the key differs from
        ' this method's last key.
        If Not testAlternateKeyTT60.Equals(thisAlternateKey) Then
            testAlternateKeyTT60 = thisAlternateKey
            Dim filter As StringBuilder = New StringBuilder(255)
            With thisAlternateKey
                filter.Append("sample_id = '" & .sample_id & "' AND analytic_method = '" & .analytic_method.Replace("'", "''") & "' ")
                If Not .analysis_date.Equals(DateTime.MinValue) Then filter.Append(" AND analysis_date = #" & .analysis_date.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# ")
                If .fraction.Length > 0 Then filter.Append(" AND fraction = '" & .fraction.Replace("'", "''") & "' ")
                If .column_number.Length > 0 Then filter.Append(" AND column_number = '" & .column_number.Replace("'", "''") & "' ")
                If .test_type.Length > 0 Then filter.Append(" AND test_type = '" & .test_type.Replace("'", "''") & "' ")
                If .biological_intent.Length > 0 Then filter.Append(" AND biological_intent = '" & .biological_intent.Replace("'", "''") & "' ")
                If .taxon.Length > 0 Then filter.Append(" AND taxon = '" & .taxon.Replace("'", "''") & "' ")
                dv_test = targetRow.Table.DataSet.Tables("dt_test").DefaultView
                dv_test.RowFilter = filter.ToString
            End With
            If dv_test.Count > 0 Then
                testIDTT60 = CInt(dv_test(0)("test_id"))
            Else
                testIDTT60 = -1
            End If
        End If

        Return testIDTT60

    End Function

    ''' <summary>
    ''' Same as GetTestIDTT60 but for analytic method FLD TTUBE100, with its own cached key and id.
    ''' </summary>
    Public Function GetTestIDTT100(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer

        Static testIDTT100 As Integer
        Static testAlternateKeyTT100 As WqxTestAlternateKey

        Dim thisAlternateKey As WqxTestAlternateKey
        Dim sampleID As Integer = GetSampleIDfield(eddRow, targetRow)
        Dim dv_test As DataView

        With thisAlternateKey
            .sample_id = sampleID
            .analytic_method = "FLD TTUBE100"
            .analysis_date = GetActivityStartDateField(eddRow)
            .fraction = "Total"
            .column_number = String.Empty
            .test_type = "Initial"
            .biological_intent = "None"
            .taxon = "None"
        End With

        ' Because the cache is per method, alternating TT60 and TT100 calls do not force each
        ' other to repeat their lookups.
        If Not testAlternateKeyTT100.Equals(thisAlternateKey) Then
            testAlternateKeyTT100 = thisAlternateKey
            Dim filter As StringBuilder = New StringBuilder(255)
            With thisAlternateKey
                filter.Append("sample_id = '" & .sample_id & "' AND analytic_method = '" & .analytic_method.Replace("'", "''") & "' ")
                If Not .analysis_date.Equals(DateTime.MinValue) Then filter.Append(" AND analysis_date = #" & .analysis_date.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# ")
                If .fraction.Length > 0 Then filter.Append(" AND fraction = '" & .fraction.Replace("'", "''") & "' ")
                If .column_number.Length > 0 Then filter.Append(" AND column_number = '" & .column_number.Replace("'", "''") & "' ")
                If .test_type.Length > 0 Then filter.Append(" AND test_type = '" & .test_type.Replace("'", "''") & "' ")
                If .biological_intent.Length > 0 Then filter.Append(" AND biological_intent = '" & .biological_intent.Replace("'", "''") & "' ")
                If .taxon.Length > 0 Then filter.Append(" AND taxon = '" & .taxon.Replace("'", "''") & "' ")
                dv_test = targetRow.Table.DataSet.Tables("dt_test").DefaultView
                dv_test.RowFilter = filter.ToString
            End With
            If dv_test.Count > 0 Then
                testIDTT100 = CInt(dv_test(0)("test_id"))
            Else
                testIDTT100 = -1
            End If
        End If

        Return testIDTT100

    End Function

    ''' <summary>
    ''' Same as GetTestIDTT60 but for analytic method FLD SECCHI TUBE, with its own cached key and
    ''' id.
    ''' </summary>
    Public Function GetTestIDTTsecchi(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer

        Static testIDTTsecchi As Integer
        Static testAlternateKeyTTSecchi As WqxTestAlternateKey

        Dim thisAlternateKey As WqxTestAlternateKey
        Dim sampleID As Integer = GetSampleIDfield(eddRow, targetRow)
        Dim dv_test As DataView

        With thisAlternateKey
            .sample_id = sampleID
            .analytic_method = "FLD SECCHI TUBE"
            .analysis_date = GetActivityStartDateField(eddRow)
            .fraction = "Total"
            .column_number = String.Empty
            .test_type = "Initial"
            .biological_intent = "None"
            .taxon = "None"
        End With

        If Not testAlternateKeyTTSecchi.Equals(thisAlternateKey) Then
            testAlternateKeyTTSecchi = thisAlternateKey
            Dim filter As StringBuilder = New StringBuilder(255)
            With thisAlternateKey
                filter.Append("sample_id = '" & .sample_id & "' AND analytic_method = '" & .analytic_method.Replace("'", "''") & "' ")
                If Not .analysis_date.Equals(DateTime.MinValue) Then filter.Append(" AND analysis_date = #" & .analysis_date.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# ")
                If .fraction.Length > 0 Then filter.Append(" AND fraction = '" & .fraction.Replace("'", "''") & "' ")
                If .column_number.Length > 0 Then filter.Append(" AND column_number = '" & .column_number.Replace("'", "''") & "' ")
                If .test_type.Length > 0 Then filter.Append(" AND test_type = '" & .test_type.Replace("'", "''") & "' ")
                If .biological_intent.Length > 0 Then filter.Append(" AND biological_intent = '" & .biological_intent.Replace("'", "''") & "' ")
                If .taxon.Length > 0 Then filter.Append(" AND taxon = '" & .taxon.Replace("'", "''") & "' ")
                dv_test = targetRow.Table.DataSet.Tables("dt_test").DefaultView
                dv_test.RowFilter = filter.ToString
            End With
            If dv_test.Count > 0 Then
                testIDTTsecchi = CInt(dv_test(0)("test_id"))
            Else
                testIDTTsecchi = -1
            End If
        End If

        Return testIDTTsecchi

    End Function

    ''' <summary>
    ''' Returns the test_id for the field sample's test with analytic method 8025, using the same
    ''' key shape and a cache of its own.
    ''' </summary>
    Public Function GetTestIDcolor(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer

        Static testIDColor As Integer
        Static testAlternateKeyColor As WqxTestAlternateKey

        Dim thisAlternateKey As WqxTestAlternateKey
        Dim sampleID As Integer = GetSampleIDfield(eddRow, targetRow)
        Dim dv_test As DataView

        With thisAlternateKey
            .sample_id = sampleID
            .analytic_method = "8025"
            .analysis_date = GetActivityStartDateField(eddRow)
            .fraction = "Total"
            .column_number = String.Empty
            .test_type = "Initial"
            .biological_intent = "None"
            .taxon = "None"
        End With

        If Not testAlternateKeyColor.Equals(thisAlternateKey) Then
            testAlternateKeyColor = thisAlternateKey
            Dim filter As StringBuilder = New StringBuilder(255)
            With thisAlternateKey
                filter.Append("sample_id = '" & .sample_id & "' AND analytic_method = '" & .analytic_method.Replace("'", "''") & "' ")
                If Not .analysis_date.Equals(DateTime.MinValue) Then filter.Append(" AND analysis_date = #" & .analysis_date.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# ")
                If .fraction.Length > 0 Then filter.Append(" AND fraction = '" & .fraction.Replace("'", "''") & "' ")
                If .column_number.Length > 0 Then filter.Append(" AND column_number = '" & .column_number.Replace("'", "''") & "' ")
                If .test_type.Length > 0 Then filter.Append(" AND test_type = '" & .test_type.Replace("'", "''") & "' ")
                If .biological_intent.Length > 0 Then filter.Append(" AND biological_intent = '" & .biological_intent.Replace("'", "''") & "' ")
                If .taxon.Length > 0 Then filter.Append(" AND taxon = '" & .taxon.Replace("'", "''") & "' ")
                dv_test = targetRow.Table.DataSet.Tables("dt_test").DefaultView
                dv_test.RowFilter = filter.ToString
            End With
            If dv_test.Count > 0 Then
                testIDColor = CInt(dv_test(0)("test_id"))
            Else
                testIDColor = -1
            End If
        End If

        Return testIDColor

    End Function

    ''' <summary>
    ''' Returns "Minimum" only when SecchiDepth has text and SecchiDepthBottom is exactly "Yes".
    ''' Every other case returns String.Empty.
    ''' </summary>
    Public Function GetSecchiDepthBottom(ByVal eddrow As DataRow) As String

        Dim row As DataRow = CType(eddrow, DataRow)

        ' ToString turns DBNull into an empty string, so a null SecchiDepth also takes this
        ' branch. The comparison is case-sensitive, so "yes" does not match.
        If String.IsNullOrEmpty(row("SecchiDepth").ToString) OrElse row.IsNull("SecchiDepthBottom") Then
            Return String.Empty
        ElseIf row("SecchiDepthBottom").ToString = "Yes" Then
            Return "Minimum"
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Same rule as GetSecchiDepthBottom, applied to Transparency60 and its Transparency60Max flag.
    ''' </summary>
    Public Function GetTransparency60Max(ByVal eddrow As DataRow) As String

        Dim row As DataRow = CType(eddrow, DataRow)

        ' An empty or null Transparency60 wins over the flag, so "Yes" alone still returns
        ' String.Empty.
        If String.IsNullOrEmpty(row("Transparency60").ToString) OrElse row.IsNull("Transparency60Max") Then
            Return String.Empty
        ElseIf row("Transparency60Max").ToString = "Yes" Then
            Return "Minimum"
        Else
            Return String.Empty
        End If

    End Function

End Class
