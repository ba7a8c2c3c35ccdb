' Field-sample and well-development helpers for an EDD custom handler. Column-change handlers
' recompute derived cells such as flow rate, running volume, product thickness and forebay, and
' they flag out-of-range pH or hand values to the action-level checks. Many small Boolean and
' value functions take an EDD row (and an unused target row) and report whether fields are
' populated or return a derived value. The ID lookups try the handler's dictionaries first, then
' the in-memory package tables, then the database connection, and store each result so later rows
' reuse it. GetCOCMagIdtable calls FindSampleIdtable and GetCOCIdtable first and builds its cache
' key from their results, so those two caches fill first.
Imports SyreRa.EDP
Imports SyreRa.Common
Imports SyreRa.Common.Data
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Extra
Imports System.Data
Imports SyreRa.Common.Extra
Imports System.Runtime.InteropServices

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ' minimal set of cacheable info for heavy duty EDD Scripts

#Region "Well_Development Checks"

    ''' <summary>
    ''' Writes interval volume divided by total time, rounded to two places, into the flow column
    ''' (for example 10 over 3 gives 3.33). If either input is null or does not parse as a Double,
    ''' it clears the flow cell to DBNull, so a stale value cannot survive a bad edit.
    ''' </summary>
    Private Sub CalculateFlowRateDev(eddRow As DataRow)
        Dim totalTimeDev As Double
        Dim intVolDev As Double
        If (Not eddRow.IsNull(COLUMN_WELL_DEV_TOTAL_TIME) AndAlso Not eddRow.IsNull(COLUMN_WELL_DEV_ITERVAL_VOL) AndAlso Double.TryParse(eddRow(COLUMN_WELL_DEV_TOTAL_TIME).ToString, totalTimeDev) AndAlso Double.TryParse(eddRow(COLUMN_WELL_DEV_ITERVAL_VOL).ToString, intVolDev)) Then
            eddRow(COLUMN_WELL_DEV_FLOW_DEV) = Math.Round(intVolDev / totalTimeDev, 2)
        Else
            eddRow(COLUMN_WELL_DEV_FLOW_DEV) = DBNull.Value
        End If
    End Sub


    ''' <summary>
    ''' Keeps a running total of interval volume for type "R" rows at the same location and date.
    ''' After the edited row is placed in start-time order, volumes are added in list order. Only
    ''' rows whose start time is at or after the edited row's get the total written, so earlier rows
    ''' keep their totals. For volumes 5, 3, 2 with the edited row second, the first row is
    ''' untouched, the second gets 8 and the third 10. Rows of any other type are never touched.
    ''' </summary>
    Private Sub CalculateTotalVolDev(eddRow As DataRow)
        Dim sumVolumeTotal As Double
        If (Not eddRow.IsNull(COLUMN_WELL_DEV_DATE) AndAlso Not eddRow.IsNull(COLUMN_WELL_DEV_TOTAL_TIME) AndAlso Not eddRow.IsNull(COLUMN_WELL_DEV_TYPE) AndAlso eddRow(COLUMN_WELL_DEV_TYPE) = "R") Then
            Dim volTotal As Double = 0.0
            ' The edited row may not yet be in the rows returned for this location, type and date,
            ' so it is merged in next.
            Dim sortedDates As List(Of DataRow) = GetTimeSortedRowsForDate(eddRow.Table, COLUMN_WELL_DEV_START_TIME, eddRow.Item("sys_loc_code").ToString, "R", eddRow(COLUMN_WELL_DEV_DATE).ToString)
            InsertInPlace(sortedDates, eddRow, COLUMN_WELL_DEV_START_TIME)
            For Each r As DataRow In sortedDates
                ' A row with an unparseable volume adds nothing to the total but still receives
                ' the current total if it is at or after the edited row.
                If Not r.IsNull(COLUMN_WELL_DEV_ITERVAL_VOL) AndAlso Not r.IsNull(COLUMN_WELL_DEV_START_TIME) Then
                    If Double.TryParse(r(COLUMN_WELL_DEV_ITERVAL_VOL).ToString, sumVolumeTotal) Then
                        volTotal += sumVolumeTotal
                    End If
                    If r(COLUMN_WELL_DEV_START_TIME) >= eddRow(COLUMN_WELL_DEV_START_TIME) Then
                        r(COLUMN_WELL_DEV_TOTAL_VOL_DEV) = volTotal
                    End If
                End If
            Next
        ElseIf (Not eddRow.IsNull(COLUMN_WELL_DEV_TYPE) AndAlso eddRow(COLUMN_WELL_DEV_TYPE) = "R") Then
            eddRow(COLUMN_WELL_DEV_TOTAL_VOL_DEV) = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Inserts the row before the first entry whose sort value is greater, comparing the values as
    ''' strings, or appends it when none is greater. For start times "08:00" and "10:00", a row at
    ''' "09:00" goes to index 1. If the list already contains the row, the list is left unchanged,
    ''' so repeated edits never duplicate it.
    ''' </summary>
    Private Sub InsertInPlace(rows As List(Of DataRow), eddRow As DataRow, sort_column As String)
        If (Not rows.Contains(eddRow)) Then
            For i As Integer = 0 To rows.Count - 1
                If rows(i).Item(sort_column).ToString > eddRow.Item(sort_column).ToString Then
                    rows.Insert(i, eddRow)
                    Return
                End If
            Next
            rows.Add(eddRow)
        End If
    End Sub

#End Region

#Region "IsDryIndicator"


    ''' <summary>
    ''' Returns true when dry_indicator_yn is "y" in any letter case. Otherwise it returns true when
    ''' any one of the three depth fields holds a value, through HasValueAny.
    ''' </summary>
    Public Function IsDryIndicator(eddRow As DataRow, targetRow As DataRow) As Boolean

        Dim dry As Boolean = False
        If eddRow.Item("dry_indicator_yn").ToString.ToLower = "y" Then
            dry = True
        Else
            dry = HasValueAny(eddRow, targetRow, "depth_to_water|depth_to_product|depth_to_bottom")
        End If

        Return dry
    End Function

#End Region

#Region "GetTestData"


    ''' <summary>
    ''' Matches the requested name case-insensitively against four keys and returns the handler's
    ''' current value of the matching field. An unrecognised name returns Nothing. The row arguments
    ''' are not read.
    ''' </summary>
    Public Function GetTestData(eddRow As DataRow, targetRow As DataRow, testData As String) As String
        Dim result As String = Nothing
        Select Case testData.ToLower
            Case "analyticmethod"
                result = analytic_method
            Case "fraction"
                result = fraction
            Case "testtype"
                result = test_type
            Case "columnnumber"
                result = column_number
        End Select
        Return result

    End Function


#End Region

#Region "CombineDateTime"


    ''' <summary>
    ''' Joins sample_date and sample_time with a space, parses the result and formats it with the
    ''' "g" pattern, the current culture's short date and short time. If either part is null or the
    ''' joined text does not parse, it returns Nothing.
    ''' </summary>
    Public Function CombineDateTime(eddRow As DataRow, targetRow As DataRow) As String
        Dim result As String = Nothing
        Dim dt As DateTime
        If Not (eddRow.IsNull("sample_date")) AndAlso Not eddRow.IsNull("sample_time") _
            AndAlso DateTime.TryParse(String.Format("{0} {1}", eddRow("sample_date").ToString, eddRow("sample_time").ToString), dt) Then
            result = dt.ToString("g")
        End If
        Return result

    End Function

#End Region

#Region "CheckThis"


    ''' <summary>
    ''' A row counts as a sample only when sys_sample_code is populated. IsValue relies on this.
    ''' </summary>
    Public Function IsSample(eddRow As DataRow, targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sys_sample_code")
    End Function

    ''' <summary>
    ''' The field name is trimmed before the lookup, and the result is true only when the field is
    ''' populated on a row that also has a sample code.
    ''' </summary>
    Public Function IsValue(eddRow As DataRow, targetRow As DataRow, field As String) As Boolean
        Return Not eddRow.IsNull(field.Trim) AndAlso IsSample(eddRow, targetRow)
    End Function

    Public Function HasValue(eddRow As DataRow, targetRow As DataRow, field1 As String) As Boolean
        Return Not eddRow.IsNull(field1.Trim)
    End Function

    ''' <summary>
    ''' Takes a pipe-separated list such as "depth_to_water|depth_to_product", trims each name, and
    ''' returns true at the first populated column. It returns false only when every listed column
    ''' is null.
    ''' </summary>
    Public Function HasValueAny(eddRow As DataRow, targetRow As DataRow, fields As String) As Boolean
        Dim fieldArray() As String = fields.Split("|"c)
        For Each fieldCheck As String In fieldArray
            If Not eddRow.IsNull(fieldCheck.Trim) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Copies the sample code from the first FieldSample_v1 row whose EDGE_rowID equals this row's
    ''' EDGE_parent_rowID. Comment rows, rows with no parent ID and rows whose parent is not found
    ''' keep their current code.
    ''' </summary>
    Private Sub RefreshFieldSampleMultiLocationData(eddTable As EddTable)
        ' If we renamed the sample code, update all the rows that are children of this row! 

        For Each r As DataRow In eddTable.Rows
            If Not Efd.IsCommentRow(r) AndAlso Not r.IsNull("EDGE_parent_rowID") Then
                Dim parentRows() As DataRow = FieldSample_v1.Select(String.Format("EDGE_rowID = '{0}'", r("EDGE_parent_rowID").ToString))
                If parentRows.Length > 0 Then
                    r("sys_sample_code") = parentRows(0)("sys_sample_code").ToString
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Routes each column change by lower-cased column name. pH always gets a check: the
    ''' action-level path when useAdvanceActionLevels is "y", otherwise the fixed 0 to 14 range. The
    ''' other measurements are checked only on the action-level path.
    ''' </summary>
    Private Sub CheckFieldSampleMultiLocation(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower()
            Case "sys_loc_code"
                EDGE_GetWell_Info(e)
            Case "depth_to_water", "depth_to_product"
                GetLnaplThickness(e.Row, "depth_to_water", "depth_to_product", "product_thickness")
            Case "field_ph"
                If useAdvanceActionLevels.ToLower.Equals("y") Then
                    ' cas_rn and unit come from the EDGE_FS_MULTI_LOC remap for the field_ph
                    ' column. sample_date is passed both as a value and as a column name.
                    EDGE_ActionLevel(e, e.Row("field_ph").ToString(), e.Row("sample_date").ToString, GetRemapInternal("EDGE_FS_MULTI_LOC", "cas_rn", "field_ph", Efd.package), GetRemapInternal("EDGE_FS_MULTI_LOC", "unit", "field_ph", Efd.package), String.Empty, e.Column.ColumnName.ToLower(), "sample_date", GetRemapInternal("EDGE_FS_MULTI_LOC", "unit", "field_ph", Efd.package))
                Else
                    CheckPh(e.Row)
                End If
            Case "field_temp", "field_do", "field_orp", "field_cond", "field_color", "field_odor", "field_sheen", "vol_bailed"
                If useAdvanceActionLevels.ToLower.Equals("y") Then
                    EDGE_ActionLevel(e, e.Row(e.Column.ColumnName).ToString(), e.Row("sample_date").ToString, GetRemapInternal("EDGE_FS_MULTI_LOC", "cas_rn", e.Column.ColumnName, Efd.package), GetRemapInternal("EDGE_FS_MULTI_LOC", "unit", e.Column.ColumnName, Efd.package), String.Empty, e.Column.ColumnName.ToLower(), "sample_date", GetRemapInternal("EDGE_FS_MULTI_LOC", "unit", e.Column.ColumnName, Efd.package))
                End If

            Case "cas_other1", "cas_other2", "cas_other3", "cas_other4", "cas_other5"
                If useAdvanceActionLevels.ToLower.Equals("y") Then
                    ' Unlike the fixed measurements, these columns take their unit from a sibling
                    ' column named after them with "_unit" appended, for example cas_other2_unit.
                    ' That column name is also passed as the last argument.
                    EDGE_ActionLevel(e, e.Row(e.Column.ColumnName).ToString(), e.Row("sample_date").ToString, GetRemapInternal("EDGE_FS_MULTI_LOC", "cas_rn", e.Column.ColumnName, Efd.package), e.Row(e.Column.ColumnName & "_unit").ToString(), String.Empty, e.Column.ColumnName.ToLower(), "sample_date", e.Column.ColumnName & "_unit")
                End If

            Case "lake_elevation"
                Calc_Forebay(e.Row)

        End Select
    End Sub

    ''' <summary>
    ''' Adds an OutOfBounds error when pH parses to a value below 0 or above 14, for example 14.5.
    ''' In every other case, including 7, a null cell or non-numeric text, it removes that error, so
    ''' correcting a cell clears the earlier flag.
    ''' </summary>
    Private Sub CheckPh(dataRow As DataRow)
        Dim fieldPh As Double
        If Not dataRow.IsNull("field_ph") AndAlso Double.TryParse(dataRow("field_ph").ToString(), fieldPh) Then
            If fieldPh < 0 OrElse fieldPh > 14 Then
                MyBase.AddError(dataRow, dataRow.Table.Columns("field_ph"), EddErrors.OutOfBounds)
                Return
            End If
        End If
        MyBase.RemoveError(dataRow, dataRow.Table.Columns("field_ph"), EddErrors.OutOfBounds)
    End Sub

    Public Function FieldCheck(eddRow As DataRow, targetRow As DataRow, field As String) As Boolean
        Return Not eddRow.IsNull(field)
    End Function

    ''' <summary>
    ''' Passes straight through to the base class GetSampleId with the same rows.
    ''' </summary>
    Public Function GetSampleIdtest(eddRow As DataRow, targetRow As DataRow) As Integer
        Return MyBase.GetSampleId(eddRow, targetRow)
    End Function

    ''' <summary>
    ''' The Static counter lives for the lifetime of this handler instance and grows by one on each
    ''' call, so the first call returns 45, the next 46, and so on. The row arguments are not read.
    ''' </summary>
    Public Function GetTempTestId(eddRow As DataRow, targetRow As DataRow) As Integer
        Static test_id As Integer = 44
        test_id += 1
        Return test_id
    End Function


    ''' <summary>
    ''' Runs only for equipment-activity rows whose parameter_code is the test-name parameter, with
    ''' a non-empty proposed value and a location. It writes parameter_value as facility code,
    ''' location and an eight-digit month-day-year measurement date joined by hyphens.
    ''' </summary>
    Private Sub GenerateTestNameSchema(e As DataColumnChangeEventArgs)
        Dim schedule As DataRow = Nothing
        Dim sys_code As String = String.Empty
        If e.Row("activity_type").ToString.Equals(equipmentActivityType) AndAlso Not e.ProposedValue.ToString.Equals(String.Empty) AndAlso e.Row("parameter_code").ToString.Equals(equipmentActivityTestname) _
            AndAlso Not e.Row("sys_loc_code").ToString.Equals(String.Empty) Then
            Dim facility_code As String, sampleLoc As String, datetoInsert As DateTime
            ' The facility row is the second row when the first is a comment row, else the first
            ' row. Without a facility row the code omits the facility prefix.
            If Facility_ReadOnly.Rows.Count > 1 AndAlso Efd.IsCommentRow(Facility_ReadOnly.Rows(0)) Then
                schedule = Facility_ReadOnly.Rows(1)
            ElseIf Facility_ReadOnly.Rows.Count > 0 AndAlso Not Efd.IsCommentRow(Facility_ReadOnly.Rows(0)) Then
                schedule = Facility_ReadOnly.Rows(0)
            End If

            If schedule IsNot Nothing Then
                facility_code = schedule("facility_code").ToString
                sampleLoc = e.Row("sys_loc_code").ToString
                datetoInsert = e.Row("measurement_date")
                sys_code = facility_code & "-" & sampleLoc & "-" & datetoInsert.ToString("MMddyyyy")
            Else
                ' Without a facility row the code is just location and date. CDate is used here,
                ' while the facility branch converts through a DateTime variable.
                sys_code = e.Row("sys_loc_code").ToString & "-" & CDate(e.Row("measurement_date")).ToString("MMddyyyy")
            End If
            e.Row("parameter_value") = sys_code
        End If
    End Sub


    ''' <summary>
    ''' Looks up an existing note ID by title and created date, using bound parameters, and opens
    ''' and closes the package connection around the single query. When either field is null, or the
    ''' query returns no row, ExecuteScalar yields Nothing and a new ID is drawn from the
    ''' connection.
    ''' </summary>
    Public Function GetNoteTableId(eddRow As DataRow, targetRow As DataRow) As Integer
        Dim noteId As Object = Nothing
        If Not eddRow.IsNull("note_title") AndAlso Not eddRow.IsNull("created_date") Then
            Efd.package.Connection.Open()
            Dim cmd As System.Data.IDbCommand = Efd.package.Connection.CreateCommand()
            cmd.CommandText = "Select note_id from dt_note where note_title=@title and created_date=@date"

            Dim param As System.Data.IDbDataParameter = cmd.CreateParameter()
            param.DbType = System.Data.DbType.String
            param.ParameterName = "@title"
            param.Value = eddRow("note_title").ToString
            cmd.Parameters.Add(param)

            param = cmd.CreateParameter()
            param.DbType = System.Data.DbType.String
            param.ParameterName = "@date"
            param.Value = eddRow("created_date").ToString
            cmd.Parameters.Add(param)

            noteId = cmd.ExecuteScalar()
            Efd.package.Connection.Close()
        End If

        If noteId Is Nothing Then
            noteId = Efd.package.Connection.NewId()
        End If
        Return CInt(noteId)
    End Function

    ''' <summary>
    ''' Uses the row's sample_type_code only when at least one field measurement is populated.
    ''' Otherwise it returns "NST". A populated measurement with a null sample_type_code gives an
    ''' empty string, because DBNull converts to "".
    ''' </summary>
    Public Function SampleTypeValue(eddRow As DataRow) As String
        Dim value As String
        If IsPopulatedSampleTypeCode(eddRow) Then
            value = eddRow("sample_type_code").ToString
        Else
            value = "NST"
        End If
        Return value
    End Function

    ''' <summary>
    ''' OrElse stops at the first populated column, so the result is true as soon as any
    ''' measurement, other-CAS value, bailed volume or recharge value is present.
    ''' </summary>
    Public Function IsPopulatedSampleTypeCode(eddRow As DataRow) As Boolean
        If HasFieldPh(eddRow) OrElse
            IsFieldDO(eddRow) OrElse
            IsFieldCond(eddRow) OrElse
            IsFieldORP(eddRow) OrElse
            IsFieldTemp(eddRow) OrElse
            IsFieldColour(eddRow) OrElse
            isFieldOdor(eddRow) OrElse
            isFieldSheen(eddRow) OrElse
            IsCasOther1(eddRow) OrElse
            IsCasOther2(eddRow) OrElse
            IsCasOther3(eddRow) OrElse
            IsCasOther4(eddRow) OrElse
            IsCasOther5(eddRow) OrElse
            IsVolBailed(eddRow) OrElse
            IsRecharge(eddRow) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsFieldDO(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_do")
    End Function

    Private Function IsFieldTemp(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_temp")
    End Function

    Private Function IsFieldORP(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_ORP")
    End Function

    Private Function isFieldOdor(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_odor")
    End Function

    Private Function isFieldSheen(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_sheen")
    End Function

    Private Function IsCasOther1(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("cas_other1")
    End Function

    Private Function IsCasOther2(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("cas_other2")
    End Function

    Private Function IsCasOther3(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("cas_other3")
    End Function

    Private Function IsCasOther4(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("cas_other4")
    End Function

    Private Function IsCasOther5(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("cas_other5")
    End Function


    Private Function IsVolBailed(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("vol_bailed")
    End Function

    Private Function IsRecharge(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("recharge")
    End Function

    Private Function IsFieldCond(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_cond")
    End Function

    Private Function IsFieldColour(eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_color")
    End Function

    ''' <summary>
    ''' Takes lake_ref_elev from the first non-comment facility row and sets forebay to that
    ''' reference minus (100 minus lake_elevation). A reference of 500 and a lake elevation of 96
    ''' give 496. If the elevation is empty or the reference is missing or not a decimal, forebay is
    ''' left unchanged.
    ''' </summary>
    Private Sub Calc_Forebay(eddRow As DataRow)
        Dim sLakeRef As String = String.Empty
        For Each wellRow As DataRow In Facility_ReadOnly.Rows
            If Not Efd.IsCommentRow(wellRow) Then
                sLakeRef = wellRow("lake_ref_elev").ToString
                Exit For
            End If
        Next

        Dim iLakeRef As Decimal
        If Not String.IsNullOrEmpty(eddRow("lake_elevation").ToString) AndAlso Not String.IsNullOrEmpty(sLakeRef) AndAlso Decimal.TryParse(sLakeRef, iLakeRef) Then
            eddRow("forebay") = iLakeRef - (100 - eddRow("lake_elevation"))
        End If
    End Sub

    ''' <summary>
    ''' Returns true unless edge_update_yn is "n" in any letter case, so a null flag counts as
    ''' update. The function declares no return type, so it returns Object.
    ''' </summary>
    Private Function UpdateYNPopulate(eddRow As DataRow)
        Return eddRow.IsNull("edge_update_yn") OrElse Not eddRow.Item("edge_update_yn").ToString.ToLower.Equals("n")
    End Function

#End Region

#Region "Equipment_Activity and Equipment_Location CHECKS"

    ''' <summary>
    ''' Marks the row for update only when the proposed value's text differs from the current
    ''' value's text. Re-entering the same value does not flag the row.
    ''' </summary>
    Private Sub CheckEquipmentLocation(sender As Object, e As System.Data.DataColumnChangeEventArgs)
        If Not e.ProposedValue.ToString.Equals(e.Row.Item(e.Column).ToString) Then
            UpdateEdgeUpdateYN(e)
        End If
    End Sub
    Public Function Populate_AT_Equipment_Location(eddRow As DataRow) As Boolean
        Return UpdateYNPopulate(eddRow)
    End Function
#End Region


#Region "Create Table Keys"


    ''' <summary>
    ''' True only when all three trimmed columns are populated. And, not AndAlso, evaluates all
    ''' three checks even after one fails.
    ''' </summary>
    Public Function COCAnalysisTableCreate(eddRow As DataRow, cc1 As String, cc2 As String, cc3 As String) As Boolean
        If Not eddRow.IsNull(cc1.Trim) And Not eddRow.IsNull(cc2.Trim) And Not eddRow.IsNull(cc3.Trim) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Resolves a sample ID by sys_sample_code: first the cache, then the database for this
    ''' facility, then the package's dt_sample table. If the package has no dt_sample table, -1 is
    ''' cached. Every cached entry, including -1, is reused for later rows with the same code.
    ''' </summary>
    Public Function FindSampleIdtable(eddRow As DataRow, cc1 As String) As Integer
        Dim sysSampleCode As String = eddRow(cc1.Trim).ToString
        If Not _sampleIdCache.ContainsKey(sysSampleCode) Then
            ' not in cache, look it up
            Dim sql As String = String.Format("select sample_id from dt_sample where facility_id={0} and sys_sample_code='{1}'",
                                      Efd.package.Connection.FacilityId,
                                      sysSampleCode.ToString.Replace("'", "''")) ' escape any apostrophes

            Dim o As Object = Efd.package.Connection.ExecuteScalar(sql)
            If Not o Is Nothing AndAlso o IsNot DBNull.Value Then
                _sampleIdCache.Add(sysSampleCode, o)    ' add to cache
            Else
                If Efd.package.Tables.Contains("dt_sample") Then
                    Dim sampleRows() As DataRow = Efd.package.Tables("dt_sample").Select(String.Format("facility_id={0} and sys_sample_code='{1}'",
                                             Efd.package.Connection.FacilityId,
                                             sysSampleCode.ToString.Replace("'", "''")))
                    If sampleRows.Length > 0 Then
                        _sampleIdCache.Add(sysSampleCode, sampleRows(0)("sample_id"))   ' add to cache
                    End If
                Else
                    _sampleIdCache.Add(sysSampleCode, -1)   ' add to cache
                End If
            End If
        End If
        Return _sampleIdCache.Item(sysSampleCode)  ' take it from the cache
    End Function


    ''' <summary>
    ''' Resolves a chain-of-custody ID in this order: cache, package dt_chain_of_custody table
    ''' (skipped when the row comes from COC_v1), then the database. With isUpdate False, a code
    ''' found nowhere is cached as -1 and logged once, and later rows reuse the -1 without another
    ''' lookup.
    ''' </summary>
    Public Function GetCOCIdtable(eddRow As DataRow, cc2 As String) As Integer
        Dim isUpdate As Boolean = False
        Dim coc As String = eddRow.Item(cc2.Trim).ToString
        If isUpdate AndAlso _cocIdCache.ContainsKey(coc) AndAlso _cocIdCache.Item(coc) = -1 Then
            _cocIdCache.Remove(coc)
        End If
        If Not _cocIdCache.ContainsKey(coc) Then  ' not found in cache
            ' if coc is being updated, look for the new one in the packagetable - we havent written to db yet
            If eddRow.Table.TableName <> "COC_v1" Then
                Dim row() As DataRow = Efd.package.Tables("dt_chain_of_custody").Select(String.Format("facility_id={0} and chain_of_custody='{1}'",
                                                                                     Efd.package.Connection.FacilityId,
                                                                                     coc.ToString.Replace("'", "''")))
                If row.Length > 0 Then
                    _cocIdCache.Add(coc, row(0)("chain_of_custody_id"))
                End If
            End If
            If Not _cocIdCache.ContainsKey(coc) Then
                ' not found in cache or in package table, look in database and cache it for later
                ' look it up
                Dim o As Object = Efd.package.Connection.ExecuteScalar(String.Format("select chain_of_custody_id from dt_chain_of_custody where facility_id={0} and chain_of_custody='{1}'",
                                              Efd.package.Connection.FacilityId,
                                              coc.ToString.Replace("'", "''")))
                If Not o Is Nothing AndAlso o IsNot DBNull.Value Then
                    _cocIdCache.Add(coc, o)    ' add to cache
                Else
                    ' if this is an update, the COC might not exist in the db yet, and this is perfectly valid at that point  
                    If isUpdate Then
                        _cocIdCache.Add(coc, Efd.package.Connection.NewId(SyreRa.Common.Data.Connection.Ids.CocID))
                    Else
                        _cocIdCache.Add(coc, -1)
                        _Log.Error("Unable to find chain_of_custody_id for " & coc.ToString)
                    End If
                End If
            End If
        End If
        ' take it from the cache
        Return _cocIdCache.Item(coc)
    End Function


    ''' <summary>
    ''' Builds a key of COC ID, sample ID and MAG code, for example "12-7-VOC", and resolves a
    ''' COC-MAG ID from the package table and then the database. Because isUpdate is True, a cached
    ''' -1 is discarded and retried, and a combination found nowhere gets a fresh CocMagId from the
    ''' connection.
    ''' </summary>
    Public Function GetCOCMagIdtable(eddRow As DataRow, cc1 As String, cc2 As String, cc3 As String) As Integer
        Dim isUpdate As Boolean = True
        Dim sample_id As Integer = FindSampleIdtable(eddRow, cc1.Trim)
        Dim coc_id As Integer = GetCOCIdtable(eddRow, cc2.Trim)
        Dim mag As String = eddRow.Item(cc3.Trim).ToString
        Dim cache_key As String = String.Format("{0}-{1}-{2}", coc_id, sample_id, mag)
        If isUpdate AndAlso CocMagIdsCache.ContainsKey(cache_key) AndAlso CocMagIdsCache.Item(cache_key) = -1 Then
            CocMagIdsCache.Remove(cache_key) ' during a refresh, an error value may have been cached (by a non-refresh import)... now it may have been fixed so update the record
        End If
        If Not CocMagIdsCache.ContainsKey(cache_key) Then
            ' An empty MAG code also matches rows whose method_analyte_group_code is null, so
            ' blank and null group codes resolve to the same record.
            Dim cocMagCriteria As String = If(String.IsNullOrEmpty(mag), " or method_analyte_group_code is null", String.Empty)
            Dim sql = String.Format("facility_id={0} and chain_of_custody_id={1} and sample_id={2} and (method_analyte_group_code='{3}'{4})",
                           Efd.package.Connection.FacilityId,
                           coc_id,
                           sample_id,
                           mag.Replace("'", "''"),
                           cocMagCriteria)

            ' look for change in curring batch, if in curr batch, then return it
            Dim row() As DataRow = Efd.package.Tables("dt_chain_of_custody_mag").Select(sql)
            Dim mag_id As Integer = 0   ' look for update in DB, in case the coc mag does already exist
            If row.Length > 0 Then
                mag_id = CInt(row(0)("chain_of_custody_mag_id"))
            Else
                Dim magQuery As String = String.Format("select chain_of_custody_mag_id from dt_chain_of_custody_mag where facility_id={0} and chain_of_custody_id={1} and sample_id={2} and (method_analyte_group_code='{3}'{4})",
                           Efd.package.Connection.FacilityId,
                           coc_id,
                           sample_id,
                           mag.Replace("'", "''"),
                           cocMagCriteria)
                Dim o As Object = Efd.package.Connection.ExecuteScalar(magQuery)
                If o > 0 Then
                    mag_id = CInt(o)
                End If
            End If
            If mag_id > 0 Then
                CocMagIdsCache.Add(cache_key, mag_id)    ' add to cache
            Else
                If isUpdate Then
                    ' The new ID is stored in the cache, so later rows with the same key share it
                    ' instead of each drawing another.
                    CocMagIdsCache.Item(cache_key) = Efd.package.Connection.NewId(SyreRa.Common.Data.Connection.Ids.CocMagId)
                Else
                    _Log.Error("Unable to find coc_mag_id for: (COCId-SAMPLEID-MAG)" & cache_key.ToString)
                    CocMagIdsCache.Add(cache_key, -1)
                End If
            End If
        End If
        ' take it from the cache
        Return CocMagIdsCache.Item(cache_key)
    End Function

#End Region

#Region "Formulas for Action Levels on EDGE_ActionLevel"

    ''' <summary>
    ''' Pairs a fixed code with an optional location. The one-argument constructor leaves Location
    ''' as Nothing, and Location can be reassigned later while Code cannot.
    ''' </summary>
    Private Class ActionLevel
        Private m_code As String
        Private m_location As String

        Public Sub New(ByVal code As String)
            Me.m_code = code
        End Sub

        Public Sub New(ByVal code As String, ByVal location As String)
            Me.m_code = code
            Me.m_location = location
        End Sub

        Public ReadOnly Property Code() As String
            Get
                Return m_code
            End Get
        End Property

        Public Property Location() As String
            Get
                Return m_location
            End Get
            Set(ByVal value As String)
                m_location = value
            End Set
        End Property

    End Class

#End Region

    ''' <summary>
    ''' Plain holder of public fields. Until assigned, the Doubles are 0 and waterConstFound is
    ''' False.
    ''' </summary>
    Public Class ConstanValues
        Public constandG As Double
        Public constandK As Double
        Public constandR As Double
        Public constandT As Double
        Public conversionRatio As Double
        Public waterConstFound As Boolean
        Public depthOfTransducer As Double
        Public collarElev As Double
    End Class

    ''' <summary>
    ''' Value-type key, so copies are independent and fields can be set one at a time.
    ''' </summary>
    Protected Structure WqxTestAlternateKey
        Public sample_id As Integer
        Public analytic_method As String
        Public analysis_date As DateTime
        Public fraction As String
        Public column_number As String
        Public test_type As String
        Public biological_intent As String
        Public taxon As String

        ''' <summary>
        ''' Produces semicolon-separated name=value pairs in a fixed field order, such as
        ''' "sample_id=7; analytic_method=...", with the date in the current culture's default
        ''' format.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("sample_id={0}; analytic_method={1}; analysis_date={2}; fraction={3}; column_number={4}; test_type={5}; biological_intent={6}; taxon={7}",
                                 sample_id, analytic_method, analysis_date, fraction, column_number, test_type, biological_intent, taxon)
        End Function
    End Structure

    ''' <summary>
    ''' HasC records whether an intercept was supplied. The two-argument constructor leaves
    ''' Intercept_C at 0 with HasC False, so code reading Intercept_C can check HasC first.
    ''' </summary>
    Public Structure Coefficients
        Public A As Double
        Public B As Double
        Public Intercept_C As Double
        Public HasC As Boolean

        Public Sub New(coeffA As Double, coeffB As Double)
            A = coeffA
            B = coeffB
            HasC = False
        End Sub

        Public Sub New(coeffA As Double, coeffB As Double, y_intercept_c As Double)
            A = coeffA
            B = coeffB
            Intercept_C = y_intercept_c
            HasC = True
        End Sub
    End Structure

End Class
