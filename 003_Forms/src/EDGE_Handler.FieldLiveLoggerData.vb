' Validates and supports data-logger imports: field logger rows are checked against field samples
' by location, day and depth, and live logger rows are filled with header-derived CAS numbers,
' units, series IDs and elevations. Row-level getters take the EDD row and the target row, look up
' the matching header row by header_id in the same DataSet, and pass raw header values through
' GetRemapInternal. The Load* functions wrap a DataLoggers.Import call between the live logger
' tab's before-open and after-open handlers. Elevation computation shares instance state: a level
' series ID looked up once, a transducer height fixed by the first computed row, and
' _elevationValue left for the caller to read.
Imports System.Data.SqlClient
Imports SyreRa.EDGE.Extra
Imports System.Text.RegularExpressions
Imports System.Globalization


Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

#Region "Datalogger Data"
    ''' <summary>
    ''' Finds the sample row for a test time in three stages: exact sample_date match, then the
    ''' forward window up to midnight of the next day, then the backward window to midnight of the
    ''' same day. Dates are written with the current culture's "g" and "d" formats, so they must
    ''' parse back the same way in the Select filter. When more than one row matches, the result is
    ''' whatever DepthSearch returns, which is Nothing if no row lies within tolerance.
    ''' </summary>
    Private Function DateAndDepthSearch(ByVal sampleTable As DataTable, ByVal defaultSearchString As String, ByVal sampleDepth As Double, ByVal testDateTime As DateTime, ByVal currentDepth As Double) As DataRow
        Dim sampleRow As DataRow = Nothing
        'First, find sample_date by sample_date
        Dim searchString As String = String.Format("{0} and sample_date = '{1}' ", defaultSearchString, testDateTime.ToString("g"))
        Dim rows = sampleTable.Select(searchString, "sample_date")

        If rows.Length > 0 Then
            sampleRow = rows(0)
            'Search for the best depth match
            If rows.Length > 1 Then
                sampleRow = DepthSearch(rows, sampleDepth, currentDepth)
            End If
        Else
            'Next, look for sample dates from testDateTime up to the next day
            searchString = String.Format("{0} and sample_date >= '{1}' and sample_date < '{2}'", defaultSearchString, testDateTime.ToString("g"), testDateTime.AddDays(1).ToString("d"))
            rows = sampleTable.Select(searchString, "sample_date")
            If rows.Length > 0 Then
                sampleRow = rows(0)
                If rows.Length > 1 Then
                    sampleRow = DepthSearch(rows, sampleDepth, currentDepth)
                End If
            End If

            'Then look for intervals with dates BEFORE testDateTime on the same day
            searchString = String.Format("{0} and sample_date <= '{1}' and sample_date >= '{2}'", defaultSearchString, testDateTime.ToString("g"), testDateTime.ToString("d"))
            rows = sampleTable.Select(searchString, "sample_date")

            If rows.Length > 0 Then
                ' A row found by the forward window is kept. Otherwise, of several earlier rows the
                ' one closest in depth is taken, else the latest earlier row, last in ascending
                ' sample_date order.
                If sampleRow Is Nothing AndAlso rows.Length > 1 Then
                    sampleRow = DepthSearch(rows, sampleDepth, currentDepth)
                End If

                'Just grab the first row if the rows still haven't been discriminated
                If sampleRow Is Nothing Then
                    sampleRow = rows(rows.Length - 1)
                End If
            End If
        End If

        Return sampleRow
    End Function

    ''' <summary>
    ''' Returns the row whose start_depth is nearest currentDepth and strictly inside
    ''' depthTolerance, or Nothing. The limit narrows to each accepted distance, so ties keep the
    ''' earlier row. With tolerance 0.5, current 10 and depths 10.4, 9.8, 10.2, the limit becomes
    ''' 0.4 and then 0.2, and 9.8 is returned.
    ''' </summary>
    Private Function DepthSearch(ByVal sampleRows As DataRow(), ByVal sampleDepth As Double, ByVal currentDepth As Double) As DataRow
        Dim sampleRow As DataRow = Nothing
        Dim offset As Double = CDbl(depthTolerance)
        For Each row As DataRow In sampleRows
            Dim rowStartDepth As Double = Double.Parse(row.Item("start_depth"))

            If Math.Abs(rowStartDepth - currentDepth) < offset Then
                Double.TryParse(Math.Abs(row.Item("start_depth") - currentDepth), offset)
                sampleRow = row
            End If
        Next

        Return sampleRow
    End Function

    ''' <summary>
    ''' Resolves the sample through GetDataLoggerSampleID, then returns the test_id of the first
    ''' dt_test row with that sample_id and an analysis_date equal to the row's date text; Nothing
    ''' if either lookup fails.
    ''' </summary>
    Public Function GetDataLoggerTestId(eddRow As DataRow, targetRow As DataRow) As String
        Dim forward As String = Nothing

        Dim sampleid = GetDataLoggerSampleID(eddRow, targetRow)
        If Not String.IsNullOrEmpty(sampleid) Then
            Dim rows = targetRow.Table.DataSet.Tables("dt_test").Select(String.Format("sample_id = '{0}' and analysis_date = '{1}'",
                                                                                      sampleid,
                                                                                      eddRow("date").ToString))

            If rows.Length > 0 Then
                forward = rows(0)("test_id")
            End If
        End If

        Return forward
    End Function

    ''' <summary>
    ''' Reads the header column named after the data column plus "_casrn" and maps it to a cas_rn
    ''' value for the target table; a missing header value stays Nothing and is not remapped.
    ''' </summary>
    Public Function GetFieldLoggerDataCasrn(eddRow As DataRow, targetRow As DataRow, columnName As String) As String


        Dim forward As String = Nothing
        forward = GetFieldLoggerDataHeaderValue(eddRow, $"{columnName}_casrn")

        If Not String.IsNullOrEmpty(forward) Then
            forward = GetRemapInternal(targetRow.Table.TableName, "cas_rn", forward, Efd.package)
        End If

        Return forward
    End Function

    ''' <summary>
    ''' Same lookup as the CAS number, using the "_unit" header column and the unit remap.
    ''' </summary>
    Public Function GetFieldLoggerDataUnit(eddRow As DataRow, targetRow As DataRow, columnName As String) As String


        Dim forward As String = Nothing
        forward = GetFieldLoggerDataHeaderValue(eddRow, $"{columnName}_unit")

        If Not String.IsNullOrEmpty(forward) Then
            forward = GetRemapInternal(targetRow.Table.TableName, "unit", forward, Efd.package)
        End If

        Return forward
    End Function

    ''' <summary>
    ''' Uses the "_casrn" header column of the live logger header and returns its cas_rn remap as
    ''' the series value.
    ''' </summary>
    Public Function GetLiveLoggerDataSeries(eddRow As DataRow, targetRow As DataRow, columnName As String) As String


        Dim forward As String = Nothing
        forward = GetLiveLoggerDataHeaderValue(eddRow, $"{columnName}_casrn")

        If Not String.IsNullOrEmpty(forward) Then
            forward = GetRemapInternal(targetRow.Table.TableName, "cas_rn", forward, Efd.package)
        End If

        Return forward
    End Function

    Public Function GetLiveLoggerDataUnit(eddRow As DataRow, targetRow As DataRow, columnName As String) As String


        Dim forward As String = Nothing
        forward = GetLiveLoggerDataHeaderValue(eddRow, $"{columnName}_unit")

        If Not String.IsNullOrEmpty(forward) Then
            forward = GetRemapInternal(targetRow.Table.TableName, "unit", forward, Efd.package)
        End If

        Return forward
    End Function

    ''' <summary>
    ''' Returns the text of columnName in the Field_Logger_Data_Header row sharing this row's
    ''' header_id. Returns Nothing when header_id is null, no header matches, or the column is null.
    ''' DataRow.IsNull throws when the header table has no such column.
    ''' </summary>
    Public Function GetFieldLoggerDataHeaderValue(eddRow As DataRow, columnName As String) As String
        Dim forward As String = Nothing

        If eddRow.IsNull("header_id") = False Then
            Dim headerRow = eddRow.Table.DataSet.Tables("Field_Logger_Data_Header").Select(String.Format("header_id = '{0}'", eddRow("header_id").ToString)).FirstOrDefault

            If headerRow IsNot Nothing AndAlso headerRow.IsNull(columnName) = False Then
                forward = headerRow(columnName).ToString
            End If
        End If

        Return forward
    End Function

    ''' <summary>
    ''' Same as the field header lookup, but against the live logger header table.
    ''' </summary>
    Public Function GetLiveLoggerDataHeaderValue(eddRow As DataRow, columnName As String) As String
        Dim forward As String = Nothing

        If eddRow.IsNull("header_id") = False Then
            Dim headerRow = eddRow.Table.DataSet.Tables(TABLE_LIVE_LOGGER_DATA_HEADER).Select(String.Format("header_id = '{0}'", eddRow("header_id").ToString)).FirstOrDefault

            If headerRow IsNot Nothing AndAlso headerRow.IsNull(columnName) = False Then
                forward = headerRow(columnName).ToString
            End If
        End If

        Return forward
    End Function

#Region "field_logger_data"
    ''' <summary>
    ''' Returns the cell only when it parses as a Double, else Nothing; the parsed number goes to
    ''' the shared scratch field and is discarded, and the original text is returned.
    ''' </summary>
    Public Function GetFieldLoggerDataNumeric(eddRow As DataRow, targetRow As DataRow, columnName As String) As String
        If Not eddRow.IsNull(columnName) AndAlso Double.TryParse(eddRow(columnName).ToString, _tempParseDouble) Then
            Return eddRow(columnName)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetLiveLoggerDataNumeric(eddRow As DataRow, targetRow As DataRow, columnName As String) As String
        If Not eddRow.IsNull(columnName) AndAlso Double.TryParse(eddRow(columnName).ToString, _tempParseDouble) Then
            Return eddRow(columnName)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Adds DateSampleDateDumbFail to every non-comment row without a FieldSample_v1 row at the
    ''' same sys_loc_code on the same calendar day and within depth tolerance. Rows with a null or
    ''' unparsable Date also get the error.
    ''' </summary>
    Private Sub FieldLoggerDataLoaded(eddTable As SyreRa.EDP.EddTable)
        'EQUATES-140
        Dim completedRows As New List(Of String)
        ' Key of location, short date and optional depth, e.g. "MW-1_3/4/2021_5"; only keys that
        ' found a match are cached, so failed lookups are repeated for every row.
        Dim locationDate As String
        Dim parseDateTime As DateTime = Nothing
        Dim sampleParseDateTime As DateTime = Nothing
        Dim found As Boolean = False
        Dim depthValue As Double
        Dim hasDepthValue As Boolean

        Dim fieldSampleTable As DataTable = Efd.Tables("FieldSample_v1")

        For Each row As DataRow In eddTable.Rows

            If Efd.IsCommentRow(row) = False Then
                found = False
                If row.IsNull("Date") = False AndAlso DateTime.TryParse(row("Date").ToString, parseDateTime) Then
                    hasDepthValue = row.IsNull("depth") = False AndAlso Double.TryParse(row("depth").ToString, depthValue)
                    locationDate = row("sys_loc_code") + "_" + parseDateTime.ToShortDateString

                    If hasDepthValue Then
                        locationDate = locationDate & "_" & depthValue.ToString
                    End If

                    If completedRows.Contains(locationDate) Then
                        found = True
                    Else
                        'search fieldSample_V1
                        Dim searchString As String = String.Format("sys_loc_code = '{0}'", row("sys_loc_code").ToString.Replace("'", "''"))
                        ' An empty or zero tolerance means an exact start_depth match. A numeric
                        ' tolerance gives an open interval: depth 5 with tolerance 0.5 matches
                        ' start_depth above 4.5 and below 5.5. A non-numeric tolerance, or no
                        ' depth, filters on location only. Invariant culture keeps the decimal
                        ' point valid in the filter.
                        If String.IsNullOrEmpty(depthTolerance) OrElse (IsNumeric(depthTolerance) AndAlso Double.Parse(depthTolerance) = 0) Then
                            If hasDepthValue Then
                                searchString = String.Format("{0} and start_depth = {1}", searchString, depthValue.ToString(CultureInfo.InvariantCulture))
                            End If
                        ElseIf hasDepthValue AndAlso IsNumeric(depthTolerance) Then
                            searchString = String.Format(CultureInfo.InvariantCulture, "{0} and Convert(start_depth, 'System.Decimal') > {1} and Convert(start_depth, 'System.Decimal') < {2}", searchString, depthValue - Decimal.Parse(depthTolerance), depthValue + Decimal.Parse(depthTolerance))
                        End If

                        Dim fsRows As DataRow() = fieldSampleTable.Select(searchString)

                        For Each fsRow As DataRow In fsRows
                            If fsRow.IsNull("sample_date") = False AndAlso DateTime.TryParse(fsRow("sample_date").ToString, sampleParseDateTime) Then
                                ' Only the calendar day is compared, so any sample time on the
                                ' row's date is a match.
                                If sampleParseDateTime.Date.Equals(parseDateTime.Date) Then
                                    completedRows.Add(locationDate)
                                    found = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                If found = False Then
                    MyBase.AddError(row, SyreRa.EDP.EddErrors.DateSampleDateDumbFail)
                End If
            End If
        Next
    End Sub

#End Region
#End Region
    ''' <summary>
    ''' Comment-row keywords: the first element of CommentIndicator followed by a fixed name, so the
    ''' keywords follow whatever indicator is configured.
    ''' </summary>
    Private ReadOnly Property COMMENT_SYS_LOC_CODE() As String
        Get
            Return Me.CommentIndicator(0) + "sys_loc_code"
        End Get
    End Property

    Private ReadOnly Property COMMENT_LOGGER_ID() As String
        Get
            Return Me.CommentIndicator(0) + "loggerid"
        End Get
    End Property

    Private ReadOnly Property COMMENT_SERIES() As String
        Get
            Return Me.CommentIndicator(0) + "series"
        End Get
    End Property

    Private ReadOnly Property COMMENT_UNITS() As String
        Get
            Return Me.CommentIndicator(0) + "units"
        End Get
    End Property


    Private ReadOnly Property COMMENT_DEPTH() As String
        Get
            Return Me.CommentIndicator(0) + "depth"
        End Get
    End Property

    Private ReadOnly Property COMMENT_DEPTH_UNIT() As String
        Get
            Return Me.CommentIndicator(0) + "depth_unit"
        End Get
    End Property

    Private ReadOnly Property COMMENT_OFFSET() As String
        Get
            Return Me.CommentIndicator(0) + "Offset"
        End Get
    End Property

    ''' <summary>
    ''' Returns the importer's result, or False without importing when IsEdge is false. The live
    ''' logger tab, when open, gets before-open and after-open calls with the same event args around
    ''' the import. LoadTOA5, LoadDiver and the Solinst loaders follow the same pattern with their
    ''' own importer.
    ''' </summary>
    Private Function LoadGenericLiveData(filename As String, eddDefinition As SyreRa.EDP.EddFormatDefinition) As Boolean

        Dim forward = False

        If IsEdge Then

            Dim tab As SyreRa.EDGE.Forms.ITabForm = SyreRa.EDGE.Forms.Main.GetInstance.GetTabs.FirstOrDefault(Function(x) x.Name = TABLE_LIVE_LOGGER_DATA)
            Dim eventArgs As SyreRa.EDGE.EventArgsEdd = Nothing

            If tab IsNot Nothing Then
                eventArgs = New SyreRa.EDGE.EventArgsEdd() With {.Edd = eddDefinition, .Rvf = eddDefinition.package}
                tab.Handler_BeforeEddOpen(Me, eventArgs)
            End If

            forward = SyreRa.EDGE.Extra.DataLoggers.Import.ImportGeneric(filename, eddDefinition, TABLE_LIVE_LOGGER_DATA)

            If tab IsNot Nothing Then
                tab.Handler_AfterEddOpen(Me, eventArgs)
            End If
        End If

        Return forward
    End Function

#Region "Live_Logger_Data"

    Private Function LoadTOA5(filename As String, eddDefinition As SyreRa.EDP.EddFormatDefinition) As Boolean

        Dim forward = False

        If IsEdge Then

            Dim tab As SyreRa.EDGE.Forms.ITabForm = SyreRa.EDGE.Forms.Main.GetInstance.GetTabs.FirstOrDefault(Function(x) x.Name = TABLE_LIVE_LOGGER_DATA)
            Dim eventArgs As SyreRa.EDGE.EventArgsEdd = Nothing

            If tab IsNot Nothing Then
                eventArgs = New SyreRa.EDGE.EventArgsEdd() With {.Edd = eddDefinition, .Rvf = eddDefinition.package}
                tab.Handler_BeforeEddOpen(Me, eventArgs)
            End If

            forward = SyreRa.EDGE.Extra.DataLoggers.Import.ImportTOA5(filename, eddDefinition, TABLE_LIVE_LOGGER_DATA)

            If tab IsNot Nothing Then
                tab.Handler_AfterEddOpen(Me, eventArgs)
            End If
        End If

        Return forward
    End Function

    Private Function LoadDiver(filename As String, eddDefinition As SyreRa.EDP.EddFormatDefinition) As Boolean

        Dim forward = False

        If IsEdge Then

            Dim tab As SyreRa.EDGE.Forms.ITabForm = SyreRa.EDGE.Forms.Main.GetInstance.GetTabs.FirstOrDefault(Function(x) x.Name = TABLE_LIVE_LOGGER_DATA)
            Dim eventArgs As SyreRa.EDGE.EventArgsEdd = Nothing

            If tab IsNot Nothing Then
                eventArgs = New SyreRa.EDGE.EventArgsEdd() With {.Edd = eddDefinition, .Rvf = eddDefinition.package}
                tab.Handler_BeforeEddOpen(Me, eventArgs)
            End If

            forward = SyreRa.EDGE.Extra.DataLoggers.Import.ImportDiver(filename, eddDefinition, TABLE_LIVE_LOGGER_DATA)

            If tab IsNot Nothing Then
                tab.Handler_AfterEddOpen(Me, eventArgs)
            End If
        End If

        Return forward

    End Function

    Private Function LoadSolinst_GoldLevel(filename As String, eddDefinition As SyreRa.EDP.EddFormatDefinition) As Boolean

        Dim forward = False

        If IsEdge Then

            Dim tab As SyreRa.EDGE.Forms.ITabForm = SyreRa.EDGE.Forms.Main.GetInstance.GetTabs.FirstOrDefault(Function(x) x.Name = TABLE_LIVE_LOGGER_DATA)
            Dim eventArgs As SyreRa.EDGE.EventArgsEdd = Nothing

            If tab IsNot Nothing Then
                eventArgs = New SyreRa.EDGE.EventArgsEdd() With {.Edd = eddDefinition, .Rvf = eddDefinition.package}
                tab.Handler_BeforeEddOpen(Me, eventArgs)
            End If

            forward = SyreRa.EDGE.Extra.DataLoggers.Import.ImportSolinstlogger(filename, eddDefinition, TABLE_LIVE_LOGGER_DATA)

            If tab IsNot Nothing Then
                tab.Handler_AfterEddOpen(Me, eventArgs)
            End If
        End If

        Return forward

    End Function

    Private Function LoadSolinst_Barologger(filename As String, eddDefinition As SyreRa.EDP.EddFormatDefinition) As Boolean

        Dim forward = False

        If IsEdge Then

            Dim tab As SyreRa.EDGE.Forms.ITabForm = SyreRa.EDGE.Forms.Main.GetInstance.GetTabs.FirstOrDefault(Function(x) x.Name = TABLE_LIVE_LOGGER_DATA)
            Dim eventArgs As SyreRa.EDGE.EventArgsEdd = Nothing

            If tab IsNot Nothing Then
                eventArgs = New SyreRa.EDGE.EventArgsEdd() With {.Edd = eddDefinition, .Rvf = eddDefinition.package}
                tab.Handler_BeforeEddOpen(Me, eventArgs)
            End If

            ' The barologger import writes into TABLE_FIELD_LOGGER_DATA, while the tab notified is
            ' still the live logger tab.
            forward = SyreRa.EDGE.Extra.DataLoggers.Import.ImportSolinstBarologger(filename, eddDefinition, TABLE_FIELD_LOGGER_DATA)

            If tab IsNot Nothing Then
                tab.Handler_AfterEddOpen(Me, eventArgs)
            End If
        End If

        Return forward

    End Function


    ''' <summary>
    ''' True only when level-series creation is enabled and a linked level series ID was found.
    ''' </summary>
    Public Function IsLinkedLevelSeries(eddRow As DataRow, targetRow As DataRow) As Boolean
        Return solinstGoldCreateLevelSeries AndAlso GetLinkedLevelSeriesId(eddRow, targetRow) IsNot Nothing
    End Function

    ''' <summary>
    ''' The Static locals keep their values for this handler instance. The lookup runs on the first
    ''' call only, using that call's row, and its result, Nothing included, is returned for every
    ''' later row.
    ''' </summary>
    Public Function GetLinkedLevelSeriesId(eddRow As DataRow, targetRow As DataRow) As String
        Static levelSeriesId As String = Nothing
        Static hasLookedUpLevelSeries As Boolean = False

        If hasLookedUpLevelSeries = False Then
            hasLookedUpLevelSeries = True
            levelSeriesId = Nothing

            'retrieve custom_field1 from Live_Logger_Data_Header
            Dim levelGenericId As String = String.Empty
            ' The level logger's generic ID is taken from custom_field_1 of the live logger entry
            ' for this row's logger code and location.
            levelGenericId = GetGenericLiveLoggerValue(GetDataLoggerCode(eddRow), GetLiveSysLocCode(eddRow), "custom_field_1", Nothing)

            If Not String.IsNullOrEmpty(levelGenericId) Then
                'retrieve level series_id
                Dim logger_id As Integer? = GetGenericLiveLoggerId(levelGenericId, Nothing, Nothing, True)
                If logger_id.HasValue Then
                    Dim seriesId As Object = GetSeriesId(GetLiveSeriesNameRemap(eddRow.Table.DataSet, targetRow.Table.TableName, SERIES_LEVEL), logger_id.Value)
                    ' A DBNull series ID leaves the result Nothing, so the row is not treated as
                    ' linked.
                    If seriesId IsNot DBNull.Value Then
                        levelSeriesId = seriesId.ToString
                    End If
                End If
            End If
        End If

        Return levelSeriesId
    End Function


    ''' <summary>
    ''' Returns the elevation series name for the target table, after remapping.
    ''' </summary>
    Public Function GetSolinstElevationSeriesName(eddRow As DataRow, targetRow As DataRow)
        Return GetLiveSeriesNameRemap(eddRow.Table.DataSet, targetRow.Table.TableName, SERIES_ELEVATION)
    End Function

    ''' <summary>
    ''' Looks up a new live logger series ID for this row under the remapped elevation series name.
    ''' </summary>
    Public Function GetSolinstElevationSeriesId(eddRow As DataRow, targetRow As DataRow)
        Return GetNewLiveLoggerSeriesId(eddRow, targetRow, GetLiveSeriesNameRemap(eddRow.Table.DataSet, targetRow.Table.TableName, SERIES_ELEVATION))
    End Function

    ''' <summary>
    ''' Computes _elevationValue for rows of a Solinst Levelogger Gold header and returns whether it
    ''' was set. The header_id match ignores case, and when several headers match, the last one
    ''' supplies the offset.
    ''' </summary>
    Public Function IsSolinstElevationData(eddRow As DataRow, targetRow As DataRow) As Boolean
        Dim offset As Nullable(Of Single)

        Dim isSolinst As Boolean = False
        For Each headerRow As DataRow In Efd.Tables(TABLE_LIVE_LOGGER_DATA_HEADER).Rows
            If headerRow("header_id").ToLower = eddRow("header_id").ToLower AndAlso headerRow("logger") = "Solinst_Levelogger_Gold" Then
                isSolinst = True
                offset = GetOffset(headerRow)
            End If
        Next

        ' Reset on every call so a row that fails a condition never returns the previous row's
        ' elevation.
        _elevationValue = Nothing
        Dim fieldWaterLevel As Single

        If isSolinst AndAlso GetLinkedLevelSeriesId(eddRow, targetRow) IsNot Nothing _
            AndAlso Not eddRow.IsNull("field1") AndAlso Not eddRow.IsNull("date") _
            AndAlso Single.TryParse(eddRow("field1"), fieldWaterLevel) Then

            Dim location As Object = GetLiveSysLocCode(eddRow)
            If location IsNot Nothing Then
                Dim measureDatum As Nullable(Of Single) = RetrieveMesureDatum(location.ToString)
                If measureDatum.HasValue AndAlso offset.HasValue Then
                    Dim matchingLevelValue As Nullable(Of Single) = RetrieveMatchedLevelValue(eddRow, targetRow)
                    If matchingLevelValue IsNot Nothing Then
                        Dim depth As Single
                        ' The water column is field1 minus the matched level value. The transducer
                        ' height is fixed once from the first computed row as datum minus offset
                        ' minus depth. With datum 100, offset 2, field1 15 and matched 10: depth
                        ' 5, height 93, elevation 98. A later row with depth 6 then gives 99.
                        depth = (fieldWaterLevel - matchingLevelValue.Value)

                        If _heightOfTransducer Is Nothing Then _heightOfTransducer = (measureDatum.Value - offset - depth)
                        _elevationValue = _heightOfTransducer.Value + depth
                    End If
                End If
            End If
        End If

        Return _elevationValue IsNot Nothing
    End Function

    ''' <summary>
    ''' One datum reading with its distance from the requested time in minutes, rounded to a whole
    ''' number on assignment to the Integer field.
    ''' </summary>
    Public Structure ValueData
        Public time As DateTime
        Public value As Single
        Public timeSpan As Integer
    End Structure

    ''' <summary>
    ''' Linear interpolation through the two readings nearest in time, ignoring null datum_value
    ''' rows. At least two such rows are needed, or First throws. With 2.0 at 10:00, 3.0 at 10:30
    ''' and time 10:10, it returns 2 + (1/30)·10 ≈ 2.33. If both readings lie on one side of the
    ''' time, the line is extended instead.
    ''' </summary>
    Public Shared Function InterpolatedValue(ByVal rows As DataRow(), ByVal time As DateTime) As Nullable(Of Single)

        Dim datumList As New List(Of ValueData)

        For Each row As DataRow In rows
            If Not row.IsNull("datum_value") Then

                Dim valueDatum As New ValueData

                valueDatum.time = DirectCast(row("datum_utc_dt"), DateTime)

                Dim span As TimeSpan = time - valueDatum.time
                If span.TotalMinutes < 0 Then
                    valueDatum.timeSpan = span.TotalMinutes * -1
                Else
                    valueDatum.timeSpan = span.TotalMinutes
                End If

                valueDatum.value = row("datum_value")

                datumList.Add(valueDatum)
            End If
        Next

        ' OrderBy is stable, so readings at equal distance keep their order in rows.
        Dim value1 As ValueData = datumList.OrderBy(Function(x) x.timeSpan).First()
        Dim value2 As ValueData = datumList.OrderBy(Function(x) x.timeSpan).Skip(1).First

        Return value1.value + ((value2.value - value1.value) / (value2.time - value1.time).TotalMinutes * (time - value1.time).TotalMinutes)
    End Function

#End Region
End Class
