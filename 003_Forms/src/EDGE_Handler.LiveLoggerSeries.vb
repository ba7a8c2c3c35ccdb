' Resolves live data-logger values for an EDD import: logger ids, series ids and names, units,
' depths, offsets, measure datums and the level reading that matches a row's timestamp. Per-row
' lookups start from the row's header_id and read the matching row of the live logger header
' table, falling back to the row's own columns. Names then pass through the rt_remap_detail table,
' with the logger name as the remap code. Database lookups open the package connection, run one
' scalar query and close it; when that yields nothing they search the in-memory package tables
' instead. Logger ids, measure datums and column-for-series answers are kept in dictionaries, so
' the first answer for a key is reused on later calls even if later data would differ.
Imports SyreRa.Common.Data
Imports SyreRa.Common.IO
Imports SyreRa.Common.Utilities
Imports SyreRa.EDGE.BaseForms
Imports SyreRa.EDGE.GenericForms
Imports SyreRa.EDGE.Import
Imports SyreRa.EDP
Imports SyreRa.Registration
Imports log4net

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region " Live Logger Specific "


    ''' <summary>
    ''' Finds the level reading for the linked level series at the row's date, trying four sources
    ''' in turn and stopping at the first hit. The order is an exact-time database query, then an
    ''' exact-time search of the package's dt_logger_datum table, then a database fetch of readings
    ''' within three hours either side that is interpolated, then the same window searched in the
    ''' package table. Returns Nothing when there is no linked series, the date does not parse, or
    ''' no source has data.
    ''' </summary>
    Public Function RetrieveMatchedLevelValue(eddRow As DataRow, targetRow As DataRow) As Single?
        Dim returnValue As Single?
        Dim filter As String = Nothing

        Dim seriesId As String = GetLinkedLevelSeriesId(eddRow, targetRow)
        Dim mydate As Date
        If seriesId IsNot Nothing AndAlso Date.TryParse(eddRow("date").ToString(), mydate) Then
            'Lets first check the dt_logger_datum table
            Efd.package.Connection.Open()
            Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand()
            cmd.CommandText = "select datum_value from [dt_logger_datum] where logger_series_id = @loggerseriesid and datum_utc_dt = @date"

            Dim param As IDbDataParameter = cmd.CreateParameter()
            param.DbType = DbType.Int64
            param.ParameterName = "@loggerseriesid"
            param.Value = seriesId
            cmd.Parameters.Add(param)

            param = cmd.CreateParameter()
            param.DbType = DbType.String
            param.ParameterName = "@date"
            ' The date is sent in sortable ISO form (yyyy-MM-ddTHH:mm:ss), so it must match how
            ' datum_utc_dt compares as text in the database.
            param.Value = mydate.ToString("s")
            cmd.Parameters.Add(param)

            Dim result As Object = cmd.ExecuteScalar()
            Efd.package.Connection.Close()

            ' Only a Single counts as a hit here; a value of any other type falls through to the
            ' package-table search.
            If result IsNot Nothing AndAlso TypeOf result Is Single Then
                returnValue = DirectCast(result, Single)
            Else
                'Check the dataset
                filter = String.Format("logger_series_id = '{0}' and datum_utc_dt = #{1}#", seriesId, mydate.ToString("s"))
                If Efd.package.Tables.Contains("dt_logger_datum") Then
                    Dim rows As DataRow() = Efd.package.Tables("dt_logger_datum").Select(filter)
                    If rows.Length > 0 Then
                        ' In memory the column must hold a Decimal, which is converted to Single;
                        ' any other type leaves the value unset and moves on to the window search.
                        If TypeOf rows(0)("datum_value") Is Decimal Then
                            returnValue = Convert.ToSingle(DirectCast(rows(0)("datum_value"), Decimal))
                        End If
                    End If
                End If
            End If

            If Not returnValue.HasValue Then
                ' The window runs from three hours before to three hours after the row's time, so
                ' a noon reading searches 09:00 to 15:00. This SQL uses BETWEEN, which includes
                ' both ends, and doubles apostrophes in the id because the query is built as text.
                filter = String.Format("select datum_utc_dt, datum_value from [dt_logger_datum] where logger_series_id = '{0}' and datum_utc_dt BETWEEN  '{1}' and '{2}'", seriesId.Replace("'", "''"), mydate.Subtract(TimeSpan.FromHours(3)).ToString("s"), mydate.AddHours(3).ToString("s"))
                Dim dupDs As New DataSet()
                ' Fill loads the window into a new DataSet, so the package's own dt_logger_datum
                ' table is left as it was.
                Efd.package.Connection.Fill(dupDs, "dt_logger_datum", New SafeSqlString(filter))

                If dupDs.Tables.Contains("dt_logger_datum") AndAlso dupDs.Tables("dt_logger_datum").Rows.Count > 0 Then
                    ' Every row fetched in the window goes to InterpolatedValue together with the
                    ' target time, and its result becomes the level.
                    returnValue = InterpolatedValue(dupDs.Tables("dt_logger_datum").Select(), mydate).Value
                Else
                    ' This in-memory fallback covers the same window but excludes the upper end
                    ' (>= start, < end) and uses DataTable.Select date literals in # delimiters.
                    filter = String.Format("logger_series_id = '{0}' and datum_utc_dt >= #{1}# and datum_utc_dt < #{2}#", seriesId, mydate.Subtract(TimeSpan.FromHours(3)).ToString("s"), mydate.AddHours(3).ToString("s"))
                    If Efd.package.Tables.Contains("dt_logger_datum") Then
                        Dim rows As DataRow() = Efd.package.Tables("dt_logger_datum").Select(filter)
                        If rows.Length > 0 Then
                            returnValue = InterpolatedValue(rows, mydate).Value
                        End If
                    End If
                End If
            End If
        End If
        Return returnValue
    End Function


    ''' <summary>
    ''' Runs the same four-step search as RetrieveMatchedLevelValue but only reports whether some
    ''' source holds data, using the same filters and windows. The window steps return True as soon
    ''' as at least one reading lies within three hours, without interpolating.
    ''' </summary>
    Public Function CheckMatchedLevelValue(eddRow As DataRow, targetRow As DataRow) As Boolean
        Dim returnValue As Boolean
        Dim filter As String = Nothing

        IsLinkedLevelSeries(eddRow, targetRow)
        Dim seriesId As String = GetLinkedLevelSeriesId(eddRow, targetRow)
        Dim mydate As Date
        If seriesId IsNot Nothing AndAlso Date.TryParse(eddRow("date").ToString(), mydate) Then
            'Lets first check the dt_logger_datum table
            Efd.package.Connection.Open()
            Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand()
            cmd.CommandText = "select datum_value from [dt_logger_datum] where logger_series_id = @loggerseriesid and datum_utc_dt = @date"

            Dim param As IDbDataParameter = cmd.CreateParameter()
            param.DbType = DbType.Int64
            param.ParameterName = "@loggerseriesid"
            param.Value = seriesId
            cmd.Parameters.Add(param)

            param = cmd.CreateParameter()
            param.DbType = DbType.String
            param.ParameterName = "@date"
            param.Value = mydate.ToString("s")
            cmd.Parameters.Add(param)

            Dim result As Object = cmd.ExecuteScalar()
            Efd.package.Connection.Close()

            ' Unlike the window steps, the exact-time steps still require a Single from the
            ' database or a Decimal in the package table before returning True.
            If result IsNot Nothing AndAlso TypeOf result Is Single Then
                returnValue = True
            Else
                'Check the dataset
                filter = String.Format("logger_series_id = '{0}' and datum_utc_dt = #{1}#", seriesId, mydate.ToString("s"))
                If Efd.package.Tables.Contains("dt_logger_datum") Then
                    Dim rows As DataRow() = Efd.package.Tables("dt_logger_datum").Select(filter)
                    If rows.Length > 0 Then
                        If TypeOf rows(0)("datum_value") Is Decimal Then
                            returnValue = True
                        End If
                    End If
                End If
            End If

            If Not returnValue Then
                filter = String.Format("select datum_utc_dt, datum_value from [dt_logger_datum] where logger_series_id = '{0}' and datum_utc_dt BETWEEN  '{1}' and '{2}'", seriesId.Replace("'", "''"), mydate.Subtract(TimeSpan.FromHours(3)).ToString("s"), mydate.AddHours(3).ToString("s"))
                Dim dupDs As New DataSet()
                Efd.package.Connection.Fill(dupDs, "dt_logger_datum", New SafeSqlString(filter))

                If dupDs.Tables.Contains("dt_logger_datum") AndAlso dupDs.Tables("dt_logger_datum").Rows.Count > 0 Then
                    returnValue = True
                Else
                    filter = String.Format("logger_series_id = '{0}' and datum_utc_dt >= #{1}# and datum_utc_dt < #{2}#", seriesId, mydate.Subtract(TimeSpan.FromHours(3)).ToString("s"), mydate.AddHours(3).ToString("s"))
                    If Efd.package.Tables.Contains("dt_logger_datum") Then
                        Dim rows As DataRow() = Efd.package.Tables("dt_logger_datum").Select(filter)
                        If rows.Length > 0 Then
                            returnValue = True
                        End If
                    End If
                End If
            End If
        End If
        Return returnValue
    End Function

    'remap type = location_code
    Public Function RetrieveMesureDatum(sysLocCode As String) As Single?
        ' Returns the measure datum for a location. The outcome is cached per sys_loc_code in a
        ' Static dictionary, so each location is looked up once per handler instance. A location
        ' with no datum is cached as Nothing and is not retried.
        Dim filter As String

        Static saveValues As New Dictionary(Of String, Single?)
        If Not saveValues.ContainsKey(sysLocCode) Then
            Dim saveValue As Single? = Nothing

            'Lets first check the dt_measure_datum table
            Efd.package.Connection.Open()
            Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand()
            cmd.CommandText = "SELECT [datum_value] FROM [dt_measure_datum] where [dt_measure_datum].sys_loc_code = @sysloccode ORDER BY [dt_measure_datum].start_date DESC"

            Dim param As IDbDataParameter = cmd.CreateParameter()
            param.DbType = DbType.String
            param.ParameterName = "@sysloccode"
            param.Value = sysLocCode
            cmd.Parameters.Add(param)

            ' ExecuteScalar takes the first row only, so the ORDER BY start_date DESC makes the
            ' most recent datum win.
            Dim result As Object = cmd.ExecuteScalar()
            Efd.package.Connection.Close()

            ' A non-Single database value falls back to the package table. There the first
            ' matching row must also hold a Single, and that row is taken in table order, not by
            ' start_date.
            If result IsNot Nothing AndAlso TypeOf result Is Single Then
                saveValue = DirectCast(result, Single)
            Else
                'Check the dataset
                If Efd.package.Tables.Contains("dt_measure_datum") Then
                    filter = String.Format("sys_loc_code= '{0}'", sysLocCode)
                    Dim rows As DataRow() = Efd.package.Tables("dt_measure_datum").Select(filter)
                    If rows.Length > 0 Then
                        If TypeOf rows(0)("datum_value") Is Single Then
                            saveValue = DirectCast(rows(0)("datum_value"), Single)
                        End If
                    End If
                End If
                ' The last resort is the EDD's own dt_measure_datum table, whose value is parsed
                ' from text under the current culture, so a string value is accepted here even
                ' though it would not be above.
                If Not saveValue.HasValue AndAlso Efd.Tables.Contains("dt_measure_datum") Then
                    filter = String.Format("sys_loc_code= '{0}'", sysLocCode)
                    Dim rows As DataRow() = Efd.Tables("dt_measure_datum").Select(filter)
                    Dim measureDatum As Single
                    If rows.Length > 0 AndAlso Single.TryParse(rows(0)("datum_value").ToString, measureDatum) Then
                        saveValue = measureDatum
                    End If
                End If
            End If
            ' The value is stored even when it is Nothing, which is what stops repeat lookups for
            ' locations without a datum.
            saveValues.Add(sysLocCode, saveValue)
        End If

        Return saveValues(sysLocCode)

    End Function

    Public Function GetSolinstElevationValue(ByVal eddRow As DataRow) As Object
        Dim returnValue As Object
        ' The eddRow argument is not read; the result depends only on _elevationValue, and DBNull
        ' rather than Nothing is returned when it is empty.
        If _elevationValue.HasValue Then
            returnValue = _elevationValue.Value
        Else
            returnValue = DBNull.Value
        End If
        Return returnValue
    End Function

    Public Function GetOffset(eddRow As DataRow) As Single?
        Dim returnValue As Single? = Nothing
        Dim myFloat As Single
        ' A DBNull offset (ToString gives an empty string), a blank offset or a non-numeric offset
        ' all yield Nothing; parsing follows the current culture.
        If Single.TryParse(eddRow("offset").ToString(), myFloat) Then
            returnValue = myFloat
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' When level-series creation is enabled, checks every live data row that shares the header's
    ''' header_id. Each such row gets an error for a missing measure datum at the header's location,
    ''' for a missing offset on the header, or for no linked level series. Any exception is logged
    ''' and not rethrown, so the remaining rows of that header go unchecked.
    ''' </summary>
    Private Sub SolinstGoldLevelDataLoaded(row As DataRow)
        Try
            If Me.solinstGoldCreateLevelSeries AndAlso Efd.package.Tables.Contains("dt_logger_series") Then
                'lets check to make sure they have both offset and a elevation measure dataum
                Dim missingOffset As Boolean = Not GetOffset(row).HasValue
                Dim sysLocCode As Object = row("sys_loc_code")

                ' A row created from dt_logger_series but never added to the table; it only serves
                ' as the target row passed to IsLinkedLevelSeries for each data row.
                Dim tempRow As DataRow = Efd.package.Tables("dt_logger_series").NewRow()
                Dim fil As String = "header_id='" & row("header_id").ToString().ToLower & "'"
                For Each dRow As DataRow In Efd.Tables(TABLE_LIVE_LOGGER_DATA).Select(fil)
                    ' Each row uses the header's location; after the first call the answer comes
                    ' from RetrieveMesureDatum's cache.
                    If Not RetrieveMesureDatum(sysLocCode.ToString).HasValue Then
                        AddError(dRow, EddErrors.MissingMeasureDatum)
                    End If
                    If missingOffset Then
                        AddError(dRow, EddErrors.MissingOffset)
                    End If
                    If Not IsLinkedLevelSeries(dRow, tempRow) Then
                        AddError(dRow, EddErrors.NoLinkedLevelSeries)
                    End If
                Next
            End If
        Catch ex As Exception
            _Log.[Error](ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the series name for the parameters provided, this will remap if necessary
    ''' </summary>
    ''' <param name="edd"></param>
    ''' <param name="remapCode"></param>
    ''' <param name="seriesName"></param>
    ''' <returns></returns>
    Public Function GetLiveSeriesNameRemap(ByVal edd As EddFormatDefinition, remapCode As String, seriesName As String) As String
        ' Reads the remap table from the dataset of the definition's Package.
        Return GetLiveNameRemap(edd.Package, remapCode, seriesName, "series_name")
    End Function

    ''' <summary>
    ''' Gets the logger name from the header row that belongs to the EDD row
    ''' </summary>
    ''' <returns></returns>
    Public Function GetLoggerName(eddRow As DataRow) As String
        'check if table is loaded, we need to assume the EDD is self-contained 
        'we don't want to lookup search the db for the logger name
        'then all importing will do a name remap and validated based on dt_logger.logger_name
        Dim returnValue As String
        Dim headerId = eddRow("header_id").ToString()
        Dim filter As String = $"header_id='{headerId}'"
        Dim rows = Efd.Tables(TABLE_LIVE_LOGGER_DATA_HEADER).Select(filter)
        ' Only the first header row with that id is used. A missing header row gives an empty
        ' string rather than Nothing, so callers that Trim the remap code do not fail.
        If rows.Length > 0 Then
            returnValue = rows(0)("logger").ToString()
        Else
            returnValue = String.Empty
        End If
        Return returnValue

    End Function

    ''' <summary>
    ''' Gets the unit name for the parameters provided, this will remap if necessary
    ''' </summary>
    ''' <param name="edd"></param>
    ''' <param name="remapCode"></param>
    ''' <param name="seriesName"></param>
    ''' <returns></returns>
    Public Function GetLiveUnitNameRemap(ByVal edd As EddFormatDefinition, remapCode As String, seriesName As String) As String
        Return GetLiveNameRemap(edd.Package, remapCode, seriesName, "unit")
    End Function

    ''' <summary>
    ''' Gets the remapped value for the parameters provided, this will remap if necessary
    ''' </summary>
    ''' <param name="targetDataset"></param>
    ''' <param name="remapCode"></param>
    ''' <param name="valueName"></param>
    ''' <param name="valueField"></param>
    ''' <returns></returns>
    Public Function GetLiveNameRemap(ByVal targetDataset As DataSet, remapCode As String, valueName As String, valueField As String) As String
        ' Starting from the incoming name means any miss returns the input untouched and
        ' untrimmed.
        Dim returnValue As String = valueName
        If Not String.IsNullOrEmpty(valueName) Then
            If targetDataset.Tables.Contains("rt_remap_detail") Then
                ' Remap code and value are trimmed, but the field is not. For example, remapCode
                ' "LG1 ", field "unit" and value " ft" look for remap_code 'LG1', external_field
                ' 'unit' and external_value 'ft'.
                Dim filter As String = $"remap_code = '{remapCode.Trim()}' and external_field = '{valueField}' and external_value = '{valueName.Trim()}'"
                Dim rows As DataRow() = targetDataset.Tables("rt_remap_detail").Select(filter)
                ' Only the first matching row counts, and a null or empty internal_value leaves
                ' the original name in place.
                If rows.Length > 0 AndAlso Not rows(0).IsNull("internal_value") Then
                    Dim tempValue As String = rows(0)("internal_value").ToString()
                    If Not String.IsNullOrEmpty(tempValue) Then
                        returnValue = tempValue.Trim()
                    End If
                End If
            End If
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Finds the logger id for the row's logger code and location, with a fresh id from the
    ''' connection as the fallback when no logger exists. NewId is called on every call, even when a
    ''' cached value is returned.
    ''' </summary>
    Public Function GetNewLiveLoggerId(ByVal eddRow As DataRow) As Object
        Return GetGenericLiveLoggerId(GetDataLoggerCode(eddRow), GetLiveSysLocCode(eddRow), Me.Efd.Package.Connection.NewId(), True)
    End Function

    ''' <summary>
    ''' Same lookup with DBNull as the fallback. Both variants share the loggerIds cache under the
    ''' same key, so whichever runs first for a logger fixes the answer: a DBNull cached here is
    ''' later returned by GetNewLiveLoggerId as well, and the reverse also holds.
    ''' </summary>
    Public Function GetLiveLoggerId(ByVal eddRow As DataRow) As Object
        Return GetGenericLiveLoggerId(GetDataLoggerCode(eddRow), GetLiveSysLocCode(eddRow), DBNull.Value, True)
    End Function

    ''' <summary>
    ''' Used for rows of the header table itself, which carry logger_id and sys_loc_code directly
    ''' instead of reaching them through header_id.
    ''' </summary>
    Public Function GetLiveLoggerIdHeader(ByVal eddRow As DataRow) As Object
        Return GetGenericLiveLoggerId(eddRow("logger_id").ToString(), eddRow("sys_loc_code").ToString, DBNull.Value, True)
    End Function

    ''' <summary>
    ''' The cache key is loggerCode followed by sysLocCode with no separator, so "L7" and "W-01"
    ''' give "L7W-01". On a miss the value comes from GetGenericLiveLoggerValue and is cached when
    ''' cacheValue is True, even when it is the default. The shown callers pass strings from
    ''' GetHeaderInfo or ToString, which are never Nothing.
    ''' </summary>
    Private Function GetGenericLiveLoggerId(loggerCode As String, sysLocCode As String, defaultValue As Object, cacheValue As Boolean) As Object
        Dim returnValue As Object = cacheValue
        If loggerCode IsNot Nothing Then
            Dim tempKey As String = loggerCode
            If sysLocCode IsNot Nothing Then
                tempKey += sysLocCode
            End If
            If loggerIds.ContainsKey(tempKey) Then
                Return loggerIds(tempKey)
            Else
                returnValue = GetGenericLiveLoggerValue(loggerCode, sysLocCode, "logger_id", defaultValue)
                If cacheValue Then
                    loggerIds.Add(tempKey, returnValue)
                End If
            End If
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Reads one column of dt_logger for a logger code within the connection's facility, optionally
    ''' narrowed by location. The database is tried first, and a null or DBNull result falls back to
    ''' the first matching row of the package's dt_logger table. When both miss, defaultValue is
    ''' returned.
    ''' </summary>
    Private Function GetGenericLiveLoggerValue(loggerCode As String, sysLocCode As String, column As String, defaultValue As Object) As Object
        If loggerCode IsNot Nothing Then
            'Lets first check the db (Starting with dt_logger since the lookup will typically be by logger code and most times there are loggers
            'with the same serial number assigned at different locations and check for a unique entry.
            Dim sql As String = $"select {column.Replace("'", "''")} from dt_logger where logger_code= @loggercode and facility_id = @facility_id"
            If sysLocCode IsNot Nothing Then
                sql += $" and sys_loc_code = @sysloccode"
            End If

            Efd.package.Connection.Open()
            Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand()
            cmd.CommandText = sql

            Dim param As IDbDataParameter = cmd.CreateParameter()
            param.DbType = DbType.Int64
            param.ParameterName = "@facility_id"
            param.Value = Efd.package.Connection.FacilityId
            cmd.Parameters.Add(param)

            param = cmd.CreateParameter()
            param.DbType = DbType.String
            param.ParameterName = "@loggercode"
            param.Value = loggerCode
            cmd.Parameters.Add(param)

            If sysLocCode IsNot Nothing Then
                param = cmd.CreateParameter()
                param.DbType = DbType.String
                param.ParameterName = "@sysloccode"
                param.Value = sysLocCode
                cmd.Parameters.Add(param)
            End If

            Dim result As Object = cmd.ExecuteScalar()
            Efd.package.Connection.Close()
            If result IsNot Nothing AndAlso result IsNot System.DBNull.Value Then
                Return result
            Else
                'Check the dataset
                If Efd.package.Tables.Contains("dt_logger") Then
                    ' The in-memory search matches on code and location only, without the facility
                    ' condition used in the SQL.
                    Dim filter As String = $"logger_code= '{loggerCode}'"
                    If sysLocCode IsNot Nothing Then
                        filter += $" and sys_loc_code = '{sysLocCode}'"
                    End If
                    Dim rows As DataRow() = Efd.Package.Tables("dt_logger").Select(filter)
                    If rows.Length > 0 Then
                        Return rows(0)(column)
                    End If
                End If
            End If
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' This and the next three getters read one header column through GetHeaderInfo, so they return
    ''' strings, and an empty string when the value is missing.
    ''' </summary>
    Public Function GetDataLoggerCode(ByVal eddRow As DataRow) As Object
        Dim returnValue As Object
        returnValue = GetHeaderInfo(eddRow, "logger_id")
        Return returnValue
    End Function

    Public Function GetLiveSysLocCode(ByVal eddRow As DataRow) As Object
        Dim returnValue As Object
        returnValue = GetHeaderInfo(eddRow, "sys_loc_code")
        Return returnValue
    End Function

    Public Function GetLiveDepthValue(ByVal eddRow As DataRow) As Object
        Dim returnValue As Object
        returnValue = GetHeaderInfo(eddRow, "depth")
        Return returnValue
    End Function

    Public Function GetLiveDepthUnit(ByVal eddRow As DataRow) As Object
        Dim returnValue As Object
        returnValue = GetHeaderInfo(eddRow, "depth_unit")
        Return returnValue
    End Function

    ''' <summary>
    ''' When the header table has the column, the first header row with the same header_id supplies
    ''' it. That row being missing or null gives an empty value, with no fallback to the data row.
    ''' Only when the header table lacks the column is the data row's own column used. The result is
    ''' always a string, String.Empty when nothing is found.
    ''' </summary>
    Public Function GetHeaderInfo(ByVal eddRow As DataRow, columnName As String) As Object
        Dim returnValue As Object
        Dim headerId = eddRow("header_id").ToString()

        If Efd.Tables(TABLE_LIVE_LOGGER_DATA_HEADER).Columns.Contains(columnName) Then
            Dim filter = $"header_id='{headerId}'"
            Dim rows As DataRow() = Efd.Tables(TABLE_LIVE_LOGGER_DATA_HEADER).Select(filter)
            If rows.Length > 0 AndAlso Not rows(0).IsNull(columnName) Then
                returnValue = rows(0)(columnName).ToString()
            End If
        ElseIf eddRow.Table.Columns.Contains(columnName) Then
            returnValue = eddRow(columnName).ToString()
        End If

        If returnValue Is Nothing Then
            returnValue = String.Empty
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Finds the series id for this logger and series name. When none exists, it draws a new
    ''' Sampling id and records it in seriesIds under logger id, underscore and series name, so
    ''' logger 42 with series "Level" gives "42_Level". The logger id comes from GetLiveLoggerId, so
    ''' a logger without an id gives a key starting with "_".
    ''' </summary>
    Public Function GetNewLiveLoggerSeriesId(ByVal eddRow As DataRow, targetRow As DataRow, seriesName As String) As Object

        Dim returnValue As Object

        Dim logger_id As String = GetLiveLoggerId(eddRow).ToString()
        returnValue = GetSeriesId(seriesName, logger_id)

        If returnValue Is Nothing OrElse returnValue Is DBNull.Value Then
            returnValue = Efd.package.Connection.NewId(SyreRa.Common.Data.Connection.Ids.Sampling)
            seriesIds(logger_id + "_" + seriesName) = returnValue
        End If
        Return returnValue
    End Function

    Public Function GetNewLiveLoggerFieldSeriesId(ByVal eddRow As DataRow, targetRow As DataRow, field As String) As Object
        ' The series name for the field is resolved through the header and the remap table before
        ' the id is found or created.
        Return GetNewLiveLoggerSeriesId(eddRow, targetRow, GetLiveFieldSeriesName(eddRow, field))
    End Function

    Public Function GetLiveSeriesId(ByVal eddRow As DataRow, targetRow As DataRow, seriesName As String) As Object
        ' This is a lookup only: whatever GetSeriesId returns is passed back, and no new id is
        ' created.
        Return GetSeriesId(seriesName, GetLiveLoggerId(eddRow).ToString())
    End Function

    Public Function GetLiveFieldSeriesId(ByVal eddRow As DataRow, targetRow As DataRow, field As String) As Object
        Return GetLiveSeriesId(eddRow, targetRow, GetLiveSeriesName(eddRow, field))
    End Function

    Public Function GetLiveSeriesIdHeader(ByVal eddRow As DataRow, targetRow As DataRow, seriesName As String) As Object
        ' The header-table variants take the logger from the header row's own logger_id and
        ' sys_loc_code.
        Return GetSeriesId(seriesName, GetLiveLoggerIdHeader(eddRow).ToString())
    End Function

    Public Function GetLiveFieldSeriesIdHeader(ByVal eddRow As DataRow, targetRow As DataRow, field As String) As Object
        Return GetLiveSeriesIdHeader(eddRow, targetRow, GetLiveSeriesNameHeader(eddRow, field))
    End Function

    Public Function GetLiveSeriesName(ByVal eddRow As DataRow, column As String) As Object
        ' The header column for a field is the field name plus "_series", so field1 reads
        ' field1_series. The logger name is the remap code, and remapping uses the row's own
        ' DataSet.
        Return GetLiveSeriesNameRemap(eddRow.Table.DataSet, GetLoggerName(eddRow), GetHeaderInfo(eddRow, column + "_series"))
    End Function

    Public Function GetLiveSeriesNameHeader(ByVal eddRow As DataRow, column As String) As Object
        ' For header rows, the logger column is the remap code and the column is read as given,
        ' without the "_series" suffix.
        Return GetLiveSeriesNameRemap(eddRow.Table.DataSet, eddRow("logger").ToString, eddRow(column).ToString)
    End Function

    ''' <summary>
    ''' Reverse lookup from a series name to the data-row column whose header-declared series remaps
    ''' to it, for example "field2" when field2_series maps to "Level". Columns are checked from
    ''' index 3 onward and the first match wins. The Static cache is keyed by series name only, so
    ''' the answer found for the first row is reused for every later row and header, and a miss is
    ''' cached as Nothing.
    ''' </summary>
    Public Function GetLiveColumnField(eddRow As DataRow, seriesName As String) As Object

        Static seriesNames As New Dictionary(Of String, String)

        If Not seriesNames.ContainsKey(seriesName) Then
            For i As Integer = 3 To eddRow.Table.Columns.Count - 1
                If CStr(GetLiveSeriesName(eddRow, eddRow.Table.Columns(i).ColumnName)) = seriesName Then
                    seriesNames.Add(seriesName, eddRow.Table.Columns(i).ColumnName)
                    Exit For
                End If
            Next
            If Not seriesNames.ContainsKey(seriesName) Then
                seriesNames.Add(seriesName, Nothing)
            End If
        End If
        Return seriesNames(seriesName)

    End Function

    Public Function GetLiveFieldSeriesName(ByVal eddRow As DataRow, field As String) As Object
        Return GetLiveSeriesName(eddRow, field)
    End Function

    Public Function GetLiveSeriesUnit(ByVal eddRow As DataRow, column As String) As Object
        ' The unit comes from the header column named after the field plus "_unit" (field3 reads
        ' field3_unit), remapped through the "unit" external field for the logger.
        Return GetLiveUnitNameRemap(eddRow.Table.DataSet, GetLoggerName(eddRow), GetHeaderInfo(eddRow, column + "_unit"))
    End Function

    ''' <summary>
    ''' this "version" of the metadata rule returns null when it gets remark. It does this to work around dataloggers whose daily header
    ''' provides a measure_unit_id for remarks column
    ''' </summary>
    Public Function GetLiveSeriesUnitNoRemark(ByVal eddRow As DataRow, column As String) As Object
        Dim returnValue As String
        returnValue = GetLiveUnitNameRemap(eddRow.Table.DataSet, GetLoggerName(eddRow), GetHeaderInfo(eddRow, column + "_unit"))
        ' The comparison ignores case, so "Remark" and "REMARK" also yield Nothing; any other unit
        ' passes through unchanged.
        If Not String.IsNullOrEmpty(returnValue) AndAlso String.Compare(returnValue, "remark", True) = 0 Then
            returnValue = Nothing
        End If
        Return returnValue
    End Function

    Public Function GetLiveFieldUnit(ByVal eddRow As DataRow, field As String) As Object
        Return GetLiveSeriesUnitNoRemark(eddRow, field)
    End Function

    Public Function GetLiveSeriesDepth(ByVal eddRow As DataRow, column As String) As Object
        ' Unlike the series and unit lookups, the depth lookups append no suffix: the column name
        ' given is read as is from the header row or the data row.
        Return GetHeaderInfo(eddRow, column)
    End Function

    Public Function GetLiveSeriesDepthUnit(ByVal eddRow As DataRow, column As String) As Object
        Return GetHeaderInfo(eddRow, column)
    End Function

    Public Function GetLiveFieldDepthUnit(ByVal eddRow As DataRow, field As String) As Object
        Return GetLiveSeriesDepthUnit(eddRow, field)
    End Function

    Public Function GetLiveField1DepthUnit(ByVal eddRow As DataRow) As Object
        ' Each fixed wrapper from field1 to field30 reads the column named exactly after its field
        ' (here "field1") through GetHeaderInfo.
        Return GetLiveSeriesDepthUnit(eddRow, "field1")
    End Function

    Public Function GetLiveField2DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field2")
    End Function

    Public Function GetLiveField3DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field3")
    End Function

    Public Function GetLiveField4DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field4")
    End Function

    Public Function GetLiveField5DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field5")
    End Function

    Public Function GetLiveField6DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field6")
    End Function

    Public Function GetLiveField7DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field7")
    End Function

    Public Function GetLiveField8DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field8")
    End Function

    Public Function GetLiveField9DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field9")
    End Function

    Public Function GetLiveField10DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field10")
    End Function

    Public Function GetLiveField11DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field11")
    End Function

    Public Function GetLiveField12DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field12")
    End Function

    Public Function GetLiveField13DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field13")
    End Function

    Public Function GetLiveField14DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field14")
    End Function

    Public Function GetLiveField15DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field15")
    End Function

    Public Function GetLiveField16DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field16")
    End Function

    Public Function GetLiveField17DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field17")
    End Function

    Public Function GetLiveField18DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field18")
    End Function

    Public Function GetLiveField19DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field19")
    End Function

    Public Function GetLiveField20DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field20")
    End Function

    Public Function GetLiveField21DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field21")
    End Function

    Public Function GetLiveField22DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field22")
    End Function

    Public Function GetLiveField23DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field23")
    End Function

    Public Function GetLiveField24DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field24")
    End Function

    Public Function GetLiveField25DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field25")
    End Function

    Public Function GetLiveField26DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field26")
    End Function

    Public Function GetLiveField27DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field27")
    End Function

    Public Function GetLiveField28DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field28")
    End Function

    Public Function GetLiveField29DepthUnit(ByVal eddRow As DataRow) As Object
        Return GetLiveSeriesDepthUnit(eddRow, "field29")
    End Function

    Public Function GetLiveField30DepthUnit(ByVal eddRow As DataRow) As Object
        ' Fields past field30 have no fixed wrapper and are reached through GetLiveFieldDepthUnit
        ' with the field name.
        Return GetLiveSeriesDepthUnit(eddRow, "field30")
    End Function

#End Region
End Class
