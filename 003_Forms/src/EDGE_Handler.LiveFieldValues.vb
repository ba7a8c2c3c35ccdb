' Provides the row-level functions that compute and validate live logger and species fields for
' EDGE data. RetrieveMatchedValue finds a series reading at a row's timestamp; it tries the
' database first and then the in-memory package table, and interpolates inside a time window when
' there is no exact match. GetLiveFieldGWElevation combines that barometric reading with reference
' rows from Live_Logger_Ref. CacheRemarkTiming fills RemarkTiming, which
' GetLiveLoggerDataStartTime and GetLiveLoggerDataDuration read afterwards, and
' CheckLiveLoggerRemark sets HeaderRowProcessed so the next cache call rebuilds it.
' StoreLabMatrixCode must run for a sample before GetSampleLabMatrixCode can return its code.
#Region "Imports"

Imports SyreRa.EDP
Imports SyreRa.Common.Data
Imports SyreRa.EDP.ExcelUtils
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Imports log4net

#End Region

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region "Variables"

#End Region

#Region " Initialization Functions "

#End Region

#Region " Public Functions "

#Region "Live Logger Data"

    ' Customized functions for Electro Type Live Fields
    Public Function RetrieveMatchedValue(ByVal eddRow As DataRow, ByVal seriesId As String) As Single?
        ' Stays Nothing unless one of the lookups below succeeds, so callers that unwrap it with
        ' .Value need some reading to exist.
        Dim valueResult As Single?
        Dim filter As String = Nothing

        ' baroTimeOffset is the half-width in hours of the search window used when there is no
        ' exact match, and it falls back to 3 when empty. For example, a row at 12:00 with offset
        ' 3 searches 09:00 to 15:00.
        Dim timeOffset As String = baroTimeOffset
        If timeOffset = String.Empty Then
            timeOffset = 3
        End If
        Dim dateutdt As DateTime
        ' When seriesId is Nothing or the row's date does not parse, no lookup runs and Nothing is
        ' returned.
        If seriesId IsNot Nothing AndAlso DateTime.TryParse(eddRow.Item("date").ToString(), dateutdt) Then
            Efd.package.Connection.Open()
            Dim cm As IDbCommand = Efd.package.Connection.CreateCommand()
            ' Exact match on series and timestamp. The date is passed in the sortable "s" format
            ' (yyyy-MM-ddTHH:mm:ss).
            cm.CommandText = "select datum_value from [dt_logger_datum] where logger_series_id = @loggerseriesid and datum_utc_dt = @date"
            Dim p As IDbDataParameter

            p = cm.CreateParameter()
            p.DbType = DbType.Int64
            p.ParameterName = "@loggerseriesid"
            p.Value = seriesId
            cm.Parameters.Add(p)

            p = cm.CreateParameter()
            p.DbType = DbType.String
            p.ParameterName = "@date"
            p.Value = dateutdt.ToString("s")
            cm.Parameters.Add(p)


            ' ExecuteScalar yields the first column of the first row, or Nothing when no row
            ' matches.
            Dim o As Object = cm.ExecuteScalar()
            Efd.package.Connection.Close()

            ' Only a Single result is accepted. Any other result type, including DBNull, falls
            ' through to the in-memory table.
            If o IsNot Nothing AndAlso TypeOf (o) Is Single Then
                valueResult = DirectCast(o, Single)
            Else
                ' The DataTable.Select expression needs the date inside # delimiters. Only a
                ' Decimal datum_value is accepted there, and it is converted to Single.
                filter = String.Format("logger_series_id = '{0}' and datum_utc_dt = #{1}#", seriesId, dateutdt.ToString("s"))
                If Efd.package.Tables.Contains("dt_logger_datum") Then
                    Dim rowArr As DataRow() = Efd.package.Tables("dt_logger_datum").Select(filter)
                    If rowArr.Length > 0 AndAlso TypeOf rowArr(0)("datum_value") Is Decimal Then
                        valueResult = Convert.ToSingle(DirectCast(rowArr(0)("datum_value"), Decimal))
                    End If
                End If
            End If

            ' With no exact reading, rows within ±timeOffset hours are loaded and
            ' InterpolatedValue estimates the value at dateutdt. The database is searched first
            ' and the in-memory table second.
            If Not valueResult.HasValue Then
                ' BETWEEN includes both ends of the window, whereas the in-memory filter below
                ' uses >= and <, so a reading exactly at the upper bound is found only by the
                ' database query.
                filter = String.Format("select datum_utc_dt, datum_value from [dt_logger_datum] where logger_series_id = '{0}' and datum_utc_dt BETWEEN  '{1}' and '{2}'", seriesId.Replace("'", "''"), dateutdt.Subtract(TimeSpan.FromHours(timeOffset)).ToString("s"), dateutdt.AddHours(timeOffset).ToString("s"))
                Dim ds As DataSet = New DataSet()
                Efd.package.Connection.Fill(ds, "dt_logger_datum", New SafeSqlString(filter))

                ' The table is checked both for existence and for rows before interpolation,
                ' because an empty window must not reach InterpolatedValue.
                If ds.Tables.Contains("dt_logger_datum") AndAlso ds.Tables("dt_logger_datum").Rows.Count > 0 Then
                    ' The interpolation result is unwrapped directly, so InterpolatedValue must
                    ' produce a value whenever at least one row is passed.
                    valueResult = InterpolatedValue(ds.Tables("dt_logger_datum").Select(), dateutdt).Value
                Else
                    filter = String.Format("logger_series_id = '{0}' and datum_utc_dt >= #{1}# and datum_utc_dt < #{2}#", seriesId, dateutdt.Subtract(TimeSpan.FromHours(timeOffset)).ToString("s"), dateutdt.AddHours(timeOffset).ToString("s"))
                    If Efd.package.Tables.Contains("dt_logger_datum") Then
                        Dim rowArr As DataRow() = Efd.package.Tables("dt_logger_datum").Select(filter)
                        If rowArr.Length > 0 Then
                            valueResult = InterpolatedValue(rowArr, dateutdt).Value
                        End If
                    End If
                End If
            End If
        End If

        Return valueResult
    End Function

    ' Customized functions for Electro Type Live Fields
    Public Function GetLiveFieldGWElevation(ByVal eddRow As DataRow, ByVal targetRow As DataRow)

        ' retValue is never assigned, so the early return below yields Nothing.
        Dim retValue As Object

        If Location_v1 Is Nothing Then
            Return retValue
        End If

        ' Logger, reference-elevation and barometric rows are matched on this row's sys_loc_code,
        ' while the FLAG_SERIES and WS_BAROP rows are taken from any location.
        Dim sysLocCode As String = GetLiveSysLocCode(eddRow)
        Dim logger As String = "TROLL_BP"
        Dim noHeaderReason As String = "WS_BAROP"
        Dim depthToWaterField As String = "Level Depth To Water"
        Dim baroPressureField As String = "LOCATION_BARO"
        Dim refElevationField As String = "REFELEV"
        Dim serieNameFlagSeries As String = "FLAG_SERIES"
        Dim pressureUnitBaro As String = "PSI"

        'sgw = 2.31 height of water at 62 degree - ft

        Dim loggerRows As DataRow() = eddRow.Table.DataSet.Tables("Live_Logger_Ref").Select(String.Format("value_parameter = '{0}' and sys_loc_code = '{1}'", logger, sysLocCode))
        Dim refElevationRows As DataRow() = eddRow.Table.DataSet.Tables("Live_Logger_Ref").Select(String.Format("value_parameter = '{0}' and sys_loc_code = '{1}'", refElevationField, sysLocCode))
        Dim atmosphericPressureRows As DataRow() = eddRow.Table.DataSet.Tables("Live_Logger_Ref").Select(String.Format("value_parameter = '{0}' and sys_loc_code = '{1}'", baroPressureField, sysLocCode))
        Dim serieNameRows As DataRow() = eddRow.Table.DataSet.Tables("Live_Logger_Ref").Select(String.Format("value_parameter = '{0}' ", serieNameFlagSeries))
        Dim connectionElevationRows As DataRow() = eddRow.Table.DataSet.Tables("Live_Logger_Ref").Select(String.Format("value_parameter = '{0}'", noHeaderReason))

        ' value1 of the first FLAG_SERIES row overrides the default series name.
        ' GetLiveColumnField then maps that name to the column that holds the depth reading.
        If serieNameRows.Count > 0 Then
            depthToWaterField = serieNameRows(0)("value1")
        End If

        Dim serieName As String = GetLiveColumnField(eddRow, depthToWaterField)

        Dim pressureToTheWater As Double

        Dim sgw As Double = 2.31
        Dim BP_KFAC As Double
        Dim BPr As Double
        Dim reference_elevation As Double
        Dim ref_connection_elevation As Double
        Dim conversionFactor As Double?
        Dim pressureUnit As String
        Dim ref_connection_unit As String
        Dim baroSeriesId As Object

        ' The column value is converted implicitly to Double, so it must be numeric. This happens
        ' before the reference-row check, so a bad value fails even when the result would be 0.
        BP_KFAC = eddRow(serieName)

        ' All three reference sets must have at least one row, otherwise 0 is returned. Only the
        ' first row of each set is used.
        If loggerRows.Count > 0 And refElevationRows.Count > 0 And atmosphericPressureRows.Count > 0 Then

            ' value1 of the REFELEV row is the reference elevation. The logger row supplies the
            ' connection value and, in unit1, its unit.
            reference_elevation = refElevationRows(0)("value1")
            ref_connection_elevation = loggerRows(0)("value1")
            pressureUnit = loggerRows(0)("unit1")

            ' The unit of the barometric reading comes from the first WS_BAROP row's unit1, and is
            ' PSI when there is none.
            If connectionElevationRows.Count > 0 Then
                ref_connection_unit = connectionElevationRows(0)("unit1")
            Else
                ref_connection_unit = "PSI"
            End If


            ' GetSeriesId locates the barometric series from value3 and value2 of the location's
            ' LOCATION_BARO row. Without a series the result is 0. Otherwise the reading matched
            ' or interpolated at this row's date is used.
            baroSeriesId = GetSeriesId(atmosphericPressureRows(0)("value3"), atmosphericPressureRows(0)("value2"))
            If Not baroSeriesId = Nothing Then
                BPr = RetrieveMatchedValue(eddRow, baroSeriesId).Value
            Else
                Return 0
            End If

            ' Each value is multiplied by the factor to PSI when GetConversionFactor returns one;
            ' a Nothing factor leaves the value unchanged.
            conversionFactor = GetConversionFactor(pressureUnit, pressureUnitBaro)
            If (conversionFactor.HasValue) Then
                ref_connection_elevation = ref_connection_elevation * conversionFactor
            End If

            conversionFactor = GetConversionFactor(ref_connection_unit, pressureUnitBaro)
            If (conversionFactor.HasValue) Then
                BPr = BPr * conversionFactor
            End If

            ' Both pressures are scaled by sgw only after conversion to PSI, so the factor is
            ' applied to PSI values.
            ref_connection_elevation = ref_connection_elevation * sgw
            BPr = BPr * sgw
        Else
            Return 0

        End If

        ' Worked example: reference 100, BP_KFAC 10, connection 2 PSI becomes 4.62, barometric
        ' 14.7 PSI becomes 33.957. The result is 100 - (10 - 4.62 + 33.957) = 60.663.
        pressureToTheWater = reference_elevation - (BP_KFAC - ref_connection_elevation + BPr)

        Return pressureToTheWater

    End Function

    ' Customized functions for Electro Type Live Fields
    Public Function GetLiveFieldNumeric(ByVal eddRow As DataRow, ByVal columnName As String)

        ' lastDataRetrivalResult records whether the parse succeeded, for use by other members. On
        ' success the original cell value is returned, not the parsed Double.
        Dim val As Double
        If Double.TryParse(eddRow(columnName), val) Then
            lastDataRetrivalResult = True
            Return eddRow(columnName)
        Else
            lastDataRetrivalResult = False
            Return DBNull.Value
        End If
    End Function

    ' Customized functions for Electro Type Live Fields
    Public Function GetLiveFieldQualifier(ByVal eddRow As DataRow, ByVal columnName As String)

        ' Finds the header row whose header_id equals this data row's header_id. The requested
        ' column is returned from the first match, or DBNull when there is no match.
        Dim headerRows As DataRow() = eddRow.Table.DataSet.Tables(TABLE_LIVE_LOGGER_DATA_HEADER).Select(String.Format("header_id = '{0}'", eddRow("header_id")))

        If headerRows.Count > 0 Then
            Return headerRows(0)(columnName)
        Else
            Return DBNull.Value
        End If


    End Function

    ' Customized functions for Electro Type Live Fields
    Public Function IsLiveFieldGWData(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean

        ' Returns False when no FLAG_SERIES row exists. Otherwise the mapped depth column must be
        ' non-null and non-empty, and sys_loc_code must be present.
        Dim serieNameFlagSeries As String = "FLAG_SERIES"
        Dim depthToWaterField As String = "Level Depth To Water"

        Dim serieNameRows As DataRow() = eddRow.Table.DataSet.Tables("Live_Logger_Ref").Select(String.Format("value_parameter = '{0}' ", serieNameFlagSeries))

        If serieNameRows.Count > 0 Then
            depthToWaterField = serieNameRows(0)("value1")
        ElseIf serieNameRows.Count = 0 Then
            Return False
        End If

        Return Not eddRow.IsNull(GetLiveColumnField(eddRow, depthToWaterField)) AndAlso Not String.IsNullOrEmpty(eddRow(GetLiveColumnField(eddRow, depthToWaterField))) AndAlso Not eddRow.IsNull("sys_loc_code")

    End Function

    ' Customized functions for Electro Type Live Fields
    Public Function IsLiveFieldData(ByVal eddRow As DataRow, ByVal targetRow As DataRow, ByVal field As String) As Boolean

        ' The field must be non-null and non-empty, and GetLiveSeriesName must return a name for
        ' it.
        Return Not eddRow.IsNull(field) AndAlso Not String.IsNullOrEmpty(eddRow(field)) AndAlso Not String.IsNullOrEmpty(GetLiveSeriesName(eddRow, field))
    End Function

    ' Customized functions for Electro Type Live Fields
    Public Function IsLiveFieldDataNumeric(ByVal eddRow As DataRow, ByVal targetRow As DataRow, ByVal field As String) As Boolean

        ' A series unit of "remark", compared case-insensitively, separates remark fields from
        ' numeric ones. Both checks require IsLiveFieldData, so a field passes at most one of the
        ' two.
        Return IsLiveFieldData(eddRow, targetRow, field) AndAlso (String.Compare(GetLiveSeriesUnit(eddRow, field).ToString(), "remark", True) <> 0)
    End Function

    ' Customized functions for Electro Type Live Fields
    Public Function IsLiveFieldDataRemark(ByVal eddRow As DataRow, ByVal targetRow As DataRow, ByVal field As String) As Boolean

        Return IsLiveFieldData(eddRow, targetRow, field) AndAlso (String.Compare(GetLiveSeriesUnit(eddRow, field).ToString(), "remark", True) = 0)
    End Function

#End Region


#End Region

#Region " Private Functions "

    ''' <summary>
    ''' For each header row, any column holding exactly "WARN" (case-sensitive string equality)
    ''' blanks the matching field in the data rows that share its header_id, compared
    ''' case-insensitively. The data column name comes from replacing "datum_qualifier_" with
    ''' "field", so datum_qualifier_2 maps to field2.
    ''' </summary>
    Private Sub LiveDataLoggerHeaderLoaded(table As EddTable)

        For Each row As DataRow In table.Rows

            For Each column As DataColumn In row.Table.Columns
                Dim dataItem As String = column.ToString()
                If row(dataItem).Equals("WARN") Then
                    For colNumber As Integer = 1 To Efd.Tables(TABLE_LIVE_LOGGER_DATA).Rows.Count - 1
                        If Efd.Tables(TABLE_LIVE_LOGGER_DATA).Rows(colNumber)("header_id").ToString.ToLower() = row("header_id").ToString.ToLower() Then

                            Dim field As String = dataItem.Replace("datum_qualifier_", "field")
                            Efd.Tables(TABLE_LIVE_LOGGER_DATA).Rows(colNumber)(field) = String.Empty
                        End If
                    Next
                End If
            Next
        Next

        ' extra process for solinst gold logger
        For Each row As DataRow In table.Rows
            ' This pass runs only after every WARN field has been blanked, so
            ' SolinstGoldLevelDataLoaded sees the cleared data. Rows match on the exact logger
            ' string.
            If row("logger") = "Solinst_Levelogger_Gold" Then
                SolinstGoldLevelDataLoaded(row)
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the cache on the first call, and again after CheckLiveLoggerRemark has set
    ''' HeaderRowProcessed. The cache maps header_id to the earliest data date and the span in
    ''' minutes, only for non-comment headers with a non-empty datum_remark column. It always
    ''' returns True, so it can be used as a row condition.
    ''' </summary>
    Public Function CacheRemarkTiming(eddRow As DataRow)
        If RemarkTiming Is Nothing OrElse HeaderRowProcessed Then
            HeaderRowProcessed = False
            RemarkTiming = New Dictionary(Of String, Tuple(Of DateTime, Integer))
            Dim tableHeader As DataTable = eddRow.Table.DataSet.Tables(TABLE_LIVE_LOGGER_DATA_HEADER)
            For Each rowHeader As DataRow In tableHeader.Rows
                If Not Efd.IsCommentRow(rowHeader) Then
                    Dim cusColumn As Boolean = False
                    For Each col As DataColumn In tableHeader.Columns
                        If col.ColumnName.StartsWith("datum_remark", StringComparison.CurrentCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(rowHeader(col.ColumnName).ToString()) Then
                            Dim headerId As String = rowHeader("header_id").ToString()
                            ' cache only for table Live_Logger_Data_Header
                            If Not cusColumn Then
                                ' lookup all the remark records in Live_Logger_Data based on the current Header_ID
                                Dim remarkView As DataView = tableHeader.DataSet.Tables(TABLE_LIVE_LOGGER_DATA).AsDataView()
                                remarkView.RowFilter = "header_id = '" & headerId.Replace("'", """") & "'"
                                ' Sorting by date makes the first and last view rows the start and
                                ' the end of that header's data.
                                remarkView.Sort = "date"
                                If remarkView.Count > 0 Then
                                    Dim dtStart As Date, dtEnd As DateTime
                                    If DateTime.TryParse(remarkView(0)("date").ToString(), dtStart) AndAlso DateTime.TryParse(remarkView(remarkView.Count - 1)("date").ToString(), dtEnd) Then
                                        ' For example, first row 08:00 and last row 10:30 give
                                        ' (08:00, 150). Fractional minutes are rounded when
                                        ' converted to Integer.
                                        Dim timeTuple As Tuple(Of Date, Integer) = New Tuple(Of Date, Integer)(dtStart, (dtEnd - dtStart).TotalMinutes)
                                        ' A repeated header_id overwrites the earlier entry, so
                                        ' the last matching header row wins.
                                        If RemarkTiming.ContainsKey(headerId) Then
                                            RemarkTiming(headerId) = timeTuple
                                        Else
                                            RemarkTiming.Add(headerId, timeTuple)
                                        End If
                                    End If
                                End If
                                ' Stops after the first qualifying remark column, so each header
                                ' row is processed once.
                                Exit For
                            End If
                        End If
                    Next col
                End If
            Next rowHeader
        End If

        Return True
    End Function

    ''' <summary>
    ''' Requires RemarkTiming to have been built by CacheRemarkTiming. Nothing is returned when
    ''' header_id is null or not cached.
    ''' </summary>
    Public Function GetLiveLoggerDataStartTime(eddRow As DataRow)
        If Not eddRow.IsNull("header_id") AndAlso RemarkTiming.ContainsKey(eddRow("header_id").ToString()) Then
            Return RemarkTiming(eddRow("header_id").ToString()).Item1
        End If
    End Function
    Public Function GetLiveLoggerDataDuration(eddRow As DataRow)
        If Not eddRow.IsNull("header_id") AndAlso RemarkTiming.ContainsKey(eddRow("header_id").ToString()) Then
            Return RemarkTiming(eddRow("header_id").ToString()).Item2
        End If
    End Function
    Public Function CheckLiveLoggerRemark(eddRow As DataRow, coumn As String)
        ' Setting this flag makes the next CacheRemarkTiming call discard and rebuild the cache.
        HeaderRowProcessed = True
        Return Not eddRow.IsNull(coumn) AndAlso Not String.IsNullOrEmpty(eddRow(coumn).ToString())
    End Function

    ' display error for sample that doesn't match the selected facility
    Public Sub AfterFacilityDataLoad(table As EddTable)

        ' check facility
        If Not IsEdge AndAlso Not Efd.package.Connection Is Nothing AndAlso Not String.IsNullOrEmpty(Efd.package.Connection.SelectedFacility.Code) Then

            Dim row As DataRow
            For Each row In table.Rows

                ' Comment rows and rows without facility_code are skipped. The comparison with the
                ' selected facility code ignores case.
                If Not Efd.IsCommentRow(row) AndAlso Not row.IsNull("facility_code") AndAlso Not row("facility_code").ToString.ToLower.Equals(Efd.package.Connection.SelectedFacility.Code.ToLower) Then
                    MyBase.AddError(row, EddErrors.FACILITY_CODE_ERR03)
                End If
            Next row
        End If
    End Sub


#Region "Species Custom Fields"

    ''' <summary>
    ''' Reacts to a column change by dispatching on the lowercased column name. Each paired check
    ''' re-runs when either of its columns changes, and sample_date_ss takes part in two
    ''' comparisons.
    ''' </summary>
    Private Sub CheckSpeciesSample(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        Select Case e.Column.ColumnName.ToLower()
            Case "sample_matrix_code"
                EDGE_SPECIES_ERR02(e, "custom_field_1")
            Case "custom_field_3_ss"
                EDGE_SPECIES_ERR03(e)
            Case "sample_date_ss"
                EDGE_SPECIES_ERR03(e)
                EDGE_SPECIES_ERR04(e)
            Case "sent_to_lab_date_ss"
                EDGE_SPECIES_ERR04(e)
            Case "sex"
                EDGE_SPECIES_ERR06(e)
            Case "eggs"
                EDGE_SPECIES_ERR06(e)
            Case "total_weight"
                EDGE_SPECIES_ERR07(e)
            Case "filet_weight"
                EDGE_SPECIES_ERR07(e)
        End Select
    End Sub

    ''' <summary>
    ''' Copies matrix_desc from rt_matrix into nameField, or DBNull when the code is null or
    ''' unknown. The code's quotes are doubled so it fits the filter literal. Comment rows are left
    ''' untouched.
    ''' </summary>
    Private Sub EDGE_SPECIES_ERR02(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal nameField As String)
        Dim row As DataRow = e.Row
        If Not Efd.IsCommentRow(e.Row) Then
            If Not row.IsNull("sample_matrix_code") Then
                Dim qf As String = String.Format("matrix_code='{0}'", row("sample_matrix_code").ToString().Replace("'", "''"))
                Dim rows() As DataRow = Efd.package.Tables("rt_matrix").Select(qf)
                If rows.Length > 0 Then
                    row(nameField) = rows(0)("matrix_desc")
                Else
                    row(nameField) = DBNull.Value
                End If
            Else
                row(nameField) = DBNull.Value
            End If
        End If
        row = Nothing
    End Sub
    Private Sub EDGE_SPECIES_ERR03(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        Try
            ' Each species check adds its error when the rule is broken and removes it otherwise,
            ' so correcting a value clears the flag. A conversion exception is logged and leaves
            ' the error state as it was.
            If Not row("sample_date_ss") Is DBNull.Value AndAlso Not row("custom_field_3_ss") Is DBNull.Value AndAlso CDate(row("sample_date_ss")) < CDate(row("custom_field_3_ss")) Then
                MyBase.AddError(e.Row, row.Table.Columns("sample_date_ss"), EddErrors.EDGE_SPECIES_ERR03)
            Else
                MyBase.RemoveError(e.Row, row.Table.Columns("sample_date_ss"), EddErrors.EDGE_SPECIES_ERR03)
            End If
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try

        row = Nothing
    End Sub
    Private Sub EDGE_SPECIES_ERR04(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        Try
            ' Flags a sent-to-lab date earlier than the sample date. Equal dates pass.
            If Not row("sent_to_lab_date_ss") Is DBNull.Value AndAlso Not row("sample_date_ss") Is DBNull.Value AndAlso CDate(row("sent_to_lab_date_ss")) < CDate(row("sample_date_ss")) Then
                MyBase.AddError(e.Row, row.Table.Columns("sent_to_lab_date_ss"), EddErrors.EDGE_SPECIES_ERR04)
            Else
                MyBase.RemoveError(e.Row, row.Table.Columns("sent_to_lab_date_ss"), EddErrors.EDGE_SPECIES_ERR04)
            End If
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try

        row = Nothing
    End Sub
    Private Sub EDGE_SPECIES_ERR06(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        Try
            ' The match is exact and case-sensitive: only "M" together with "Y" is flagged.
            If Not row("sex") Is DBNull.Value AndAlso Not row("eggs") Is DBNull.Value AndAlso row("sex").ToString() = "M" AndAlso row("eggs").ToString() = "Y" Then
                MyBase.AddError(e.Row, row.Table.Columns("eggs"), EddErrors.EDGE_SPECIES_ERR06)
            Else
                MyBase.RemoveError(e.Row, row.Table.Columns("eggs"), EddErrors.EDGE_SPECIES_ERR06)
            End If
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try

        row = Nothing
    End Sub
    Private Sub EDGE_SPECIES_ERR07(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row

        Try
            ' Equal weights are also flagged; for example, total 2.0 and filet 2.0 fail because
            ' the total must exceed the filet weight.
            If Not row("total_weight") Is DBNull.Value AndAlso Not row("filet_weight") Is DBNull.Value AndAlso CDbl(row("total_weight")) <= CDbl(row("filet_weight")) Then
                MyBase.AddError(e.Row, row.Table.Columns("filet_weight"), EddErrors.EDGE_SPECIES_ERR07)
            Else
                MyBase.RemoveError(e.Row, row.Table.Columns("filet_weight"), EddErrors.EDGE_SPECIES_ERR07)
            End If
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try

        row = Nothing
    End Sub

#End Region


#Region " Population Restrictions "
    ''' <summary>
    ''' Each population check is True whenever its column is not DBNull, so an empty string still
    ''' counts as populated.
    ''' </summary>
    Public Function IsPopulatedCOLLECTED_BY(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("sampler") Is DBNull.Value
    End Function
    Public Function IsPopulatedCOLLECTED_DATE(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("custom_field_3_ss") Is DBNull.Value
    End Function
    Public Function IsPopulatedPROCESSED_BY(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("sampling_company_code") Is DBNull.Value
    End Function
    Public Function IsPopulatedPROCESS_DATE(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("sample_date_ss") Is DBNull.Value
    End Function

    Public Function IsPopulatedLENGTH(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("length") Is DBNull.Value
    End Function
    Public Function IsPopulatedNUMBER(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("number") Is DBNull.Value
    End Function
    Public Function IsPopulatedWEIGHT_TOTAL(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("total_weight") Is DBNull.Value
    End Function
    Public Function IsPopulatedWEIGHT_FILET(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("filet_weight") Is DBNull.Value
    End Function
    Public Function IsPopulatedWEIGHT_GROUND_FILET(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("ground_filet_weight") Is DBNull.Value
    End Function
    Public Function IsPopulatedWEIGHT_OFFAL(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("offal_weight") Is DBNull.Value
    End Function
    Public Function IsPopulatedABNORMALITIES(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("abnormalities") Is DBNull.Value
    End Function
    Public Function IsPopulatedPROCESS_METHOD(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("process_method") Is DBNull.Value
    End Function
    Public Function IsPopulatedWEIGHT_LAB(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("lab_weight") Is DBNull.Value
    End Function
    Public Function IsPopulatedWEIGHT_NA2SO4(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("na2so4_weight") Is DBNull.Value
    End Function
    Public Function IsPopulatedSEX(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("sex") Is DBNull.Value
    End Function
    Public Function IsPopulatedEGGS(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("eggs") Is DBNull.Value
    End Function
    Public Function IsPopulatedAGE(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow("age") Is DBNull.Value
    End Function


    ''' <summary>
    ''' Keeps the first lab_matrix_code seen for each sys_sample_code, and later rows for the same
    ''' sample are ignored. Nothing is stored when the store is Nothing. It always returns True.
    ''' </summary>
    Public Function StoreLabMatrixCode(eddRow As DataRow) As Boolean
        If eddRow IsNot Nothing AndAlso Not String.IsNullOrEmpty(eddRow("lab_matrix_code").ToString()) AndAlso _labMatrixCodeStore IsNot Nothing Then
            If Not _labMatrixCodeStore.ContainsKey(eddRow("sys_sample_code").ToString()) Then
                _labMatrixCodeStore.Add(eddRow("sys_sample_code").ToString(), eddRow("lab_matrix_code").ToString())
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the code stored for this sample by StoreLabMatrixCode, or DBNull when the sample
    ''' code is empty or was not stored.
    ''' </summary>
    Public Function GetSampleLabMatrixCode(eddRow As DataRow, targetRow As DataRow)
        Dim retVal As Object = DBNull.Value
        If eddRow IsNot Nothing AndAlso Not String.IsNullOrEmpty(eddRow("sys_sample_code").ToString()) AndAlso _labMatrixCodeStore IsNot Nothing AndAlso _labMatrixCodeStore.ContainsKey(eddRow("sys_sample_code").ToString()) Then
            retVal = _labMatrixCodeStore(eddRow("sys_sample_code").ToString())
        End If
        Return retVal
    End Function

#End Region

End Class
