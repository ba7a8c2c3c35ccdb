' Supplies the per-row callbacks that an EDD import mapping uses for field meter and data logger
' data, plus the loaders that run each instrument's file import. The Insitu callbacks pair a
' presence check with a CAS number from the internal remap and a unit from the shared units map.
' StoreUnit or StoreUnits must fill that map first, from the marker unit row of the EDD table.
' Each LoadX method runs only under EDGE and wraps its DataLoggers.Import call with the matching
' tab's before-open and after-open handlers. Data logger rows are matched to dt_sample rows by
' location, date and depth, and the match for the last EDD row is cached.
Imports SyreRa.EDP
Imports SyreRa.EDGE
Imports SyreRa.EDGE.DataUtility
Imports SyreRa.EDP.EddLookupCode
Imports System.Data.SqlClient
Imports System.Globalization
Imports SyreRa.EDGE.Extra

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    ''' <summary>
    ''' True only when an in-situ sample already exists for this row and the EC cell is not DBNull;
    ''' AndAlso skips the null check when no sample exists. The conductivity, turbidity and
    ''' depth-to-water checks below follow the same pattern for their own columns.
    ''' </summary>
    Public Function IsPopulatedInsituEC(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean

        Return InSituSampleExists(eddRow, targetRow) AndAlso Not eddRow.IsNull("EC")
    End Function

    Public Function GetInsituECCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' The CAS number comes from the internal remap, keyed by the EDD table name and the source
        ' column within the current format's package. The same lookup serves conductivity,
        ' turbidity and depth to water below.
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "EC", Efd.Package)

    End Function

    Public Function GetInsituECUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' Returns whatever StoreUnit or StoreUnits cached for the column, or an empty string if
        ' nothing was stored for it.
        Return GetUnit("EC")
    End Function

    Public Function IsPopulatedInsituCon(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean

        Return InSituSampleExists(eddRow, targetRow) AndAlso Not eddRow.IsNull("conductivity")
    End Function

    Public Function GetInsituConCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "conductivity", Efd.Package)
    End Function

    Public Function GetInsituConUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("conductivity")
    End Function

    Public Function IsPopulatedInsituTurb(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean

        Return InSituSampleExists(eddRow, targetRow) AndAlso Not eddRow.IsNull("Turbidity")
    End Function

    Public Function GetInsituTurbidityUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("Turbidity")
    End Function

    Public Function GetInsituTurbidityCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "Turbidity", Efd.Package)
    End Function

    Public Function IsPopulatedInsituDTW(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean

        Return InSituSampleExists(eddRow, targetRow) AndAlso Not eddRow.IsNull("Depth_To_Water")
    End Function

    Public Function GetInsituDTWUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("Depth_To_Water")
    End Function

    Public Function GetInsituDTWCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "Depth_To_Water", Efd.Package)
    End Function

    Public Function IsEquipment(ByVal eddRow As DataRow) As Boolean
        ' DBNull is checked first because CStr on a DBNull cell throws. An empty activity type
        ' then fails before the comparison, which is an exact, case-sensitive match against
        ' equipmentActivityType.
        Return Not eddRow.IsNull("activity_type") AndAlso Not String.IsNullOrEmpty(CStr(eddRow("activity_type"))) AndAlso eddRow("activity_type").ToString().Equals(equipmentActivityType)
    End Function

    Public Function GetEquipmentStatus(ByVal eddRow As DataRow) As String
        ' The status is the row's parameter_value only for an equipment row whose parameter_code
        ' is the status code. Any other row, or a null type or code, yields an empty string.
        Dim status As String = String.Empty
        If (Not eddRow.IsNull("activity_type")) AndAlso (Not eddRow.IsNull("parameter_code")) Then
            If (eddRow("activity_type").ToString().Equals(equipmentActivityType) AndAlso eddRow("parameter_code").ToString().Equals(equipmentActivityStatus)) Then
                status = eddRow("parameter_value").ToString()
            End If
        End If
        Return status
    End Function

    Public Function GetEquipmentInstallDate(ByVal eddRow As DataRow) As String
        Dim installDate As String = String.Empty

        ' There are no DBNull checks here because a null cell's ToString gives an empty string, so
        ' the comparisons simply fail. The parameter_value must be at least two characters long;
        ' the text returned is the row's measurement_date, not the parameter value.
        If eddRow("activity_type").ToString().Equals(equipmentActivityType) AndAlso eddRow("parameter_code").ToString().Equals(equipmentActivityInstalled) Then
            If eddRow("parameter_value").ToString().Length > 1 Then
                installDate = eddRow("measurement_date").ToString()
            End If
        End If
        Return installDate
    End Function

    Public Function GetUnit(ByVal colName As String) As String

        If units.ContainsKey(colName) Then
            Return units(colName)
        End If
        Return String.Empty
    End Function

    Public Sub StoreUnit(ByVal eddRow As DataRow, ByVal colName As String)

        ' Scans every row of the EDD row's own table, not just eddRow. It looks for the first row
        ' whose sys_loc_code starts with the first character of CommentIndicator followed by
        ' Unit_Row, and that marker row holds the unit text for each column.
        For Each etRow As DataRow In eddRow.Table.Rows
            If etRow("sys_loc_code").ToString().StartsWith(CommentIndicator(0).ToString() + "Unit_Row") Then
                ' A DBNull cell becomes an empty string here, so an empty unit is still stored for
                ' the column.
                Dim unit As String = etRow(colName).ToString()
                ' Units are cut to 15 characters, e.g. microsiemens/centimeter (23 characters)
                ' becomes microsiemens/ce.
                If unit.Length > 15 Then
                    unit = unit.Substring(0, 15)
                End If
                units.Add(colName, unit)
                Exit For
            End If
        Next

    End Sub

    Public Sub StoreUnits(ByVal targetDataset As DataSet, ByVal eddRow As DataRow, ByVal colNames As List(Of String))

        ' Reads the same Unit_Row marker row as StoreUnit but fills all requested columns in one
        ' pass. DBNull cells are skipped, so those columns get no entry and GetUnit returns an
        ' empty string for them.
        For Each etRow As DataRow In eddRow.Table.Rows
            If etRow("sys_loc_code").ToString().StartsWith(CommentIndicator(0).ToString() + "Unit_Row") Then
                For Each colName In colNames
                    If (Not etRow.IsNull(colName)) Then
                        Dim unit As String = etRow(colName).ToString()
                        ' The raw unit is remapped through rt_remap_detail before truncation, so
                        ' the 15-character limit applies to the remapped name.
                        unit = GetRemapTestUnit(targetDataset, unit, eddRow.Table.TableName)
                        If unit.Length > 15 Then
                            unit = unit.Substring(0, 15)
                        End If
                        units.Add(colName, unit)
                    End If

                Next
                ' Stops after the first marker row, so later marker rows are ignored.
                Exit For
            End If
        Next

    End Sub

    Public Function GetRemapTestUnit(ByVal targetDataset As DataSet, ByVal unit As String, ByVal sectionName As String) As String
        Dim remappedUnit As String = unit

        ' With no rt_remap_detail table in the target dataset, the unit passes through unchanged.
        If targetDataset.Tables.Contains("rt_remap_detail") Then
            ' The remap code is the EDD section (table) name. Single quotes in the unit are
            ' doubled so DataTable.Select reads it as one string literal.
            Dim filter As String = String.Format("remap_code = '{0}' and external_field = 'unit' and external_value = '{1}'", sectionName, unit.Replace("'", "''"))
            Dim rows As DataRow() = targetDataset.Tables("rt_remap_detail").Select(filter)

            ' Only the first matching row counts. A null or empty internal_value leaves the
            ' original unit in place.
            If rows.Length > 0 Then
                If (Not rows(0).IsNull("internal_value")) Then
                    Dim unitToReturn As String = rows(0)("internal_value").ToString()
                    If Not String.IsNullOrEmpty(unitToReturn) Then
                        remappedUnit = unitToReturn
                    End If
                End If
            End If

        End If
        Return remappedUnit
    End Function

    Public Function IsSubcontractor_Name_CodePopulated(ByVal eddRow As DataRow) As Boolean

        ' Only DBNull counts as unpopulated; an empty string is treated as populated.
        If eddRow.IsNull("subcontractor_name_code") Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Each loader below follows the same sequence. Outside EDGE it returns False without
    ''' importing. Inside EDGE it finds the open tab named for the field logger table, raises that
    ''' tab's before-open handler with args carrying the format and its package, and runs the
    ''' instrument import. It then raises the after-open handler with the same args. If no such tab
    ''' is open, the import still runs without the handler calls.
    ''' </summary>
    Private Function LoadHoribaU(filename As String, eddFormat As EddFormatDefinition) As Boolean
        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            ' Success reflects only the import result; the handler calls around it do not change
            ' it.
            Success = DataLoggers.Import.ImportHoribaU(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If
        Return Success
    End Function

    Private Function LoadHydrolabMS5(filename As String, eddFormat As EddFormatDefinition) As Boolean

        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportHydrolabMS5(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function

    Private Function LoadYSIProPlus(filename As String, eddFormat As EddFormatDefinition) As Boolean

        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportYSIProPlus(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function

    Private Function LoadYSI556(filename As String, eddFormat As EddFormatDefinition) As Boolean

        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportYSI556(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function


    Private Function LoadYSI6600v2(filename As String, eddFormat As EddFormatDefinition) As Boolean

        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportYSI6600v2(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Declared as Boolean? but returns only the non-null True or False produced by the same
    ''' sequence as LoadHoribaU.
    ''' </summary>
    Private Function LoadYSI6920(filename As String, eddFormat As EddFormatDefinition) As Boolean?

        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportYSI6920(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success

    End Function

    Private Function LoadYSI6820(filename As String, eddFormat As EddFormatDefinition) As Boolean
        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportYSI6820(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Same sequence as LoadHoribaU; the import called is ImportYSIEXO1.
    ''' </summary>
    Private Function LoadEXO1(filename As String, eddFormat As EddFormatDefinition) As Boolean
        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportYSIEXO1(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Same sequence as LoadHoribaU; the import called is ImportSmarTrollMP.
    ''' </summary>
    Private Function LoadInsituSmarTroll(filename As String, eddFormat As EddFormatDefinition) As Boolean
        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_FIELD_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportSmarTrollMP(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Unlike the loaders above, this one notifies the tab named by TABLE_LIVE_LOGGER_DATA rather
    ''' than the field logger tab.
    ''' </summary>
    Private Function LoadLevelTroll500(filename As String, eddFormat As EddFormatDefinition) As Boolean
        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_LIVE_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportLevelTroll500(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Also uses the live logger tab; the import called is ImportLevelTroll200.
    ''' </summary>
    Private Function LoadTroll200(filename As String, eddFormat As EddFormatDefinition) As Boolean
        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_LIVE_LOGGER_DATA)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportLevelTroll200(filename, eddFormat)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' TABLE_INSITU_TROLL is used both to find the tab and as the name passed on to
    ''' ImportLevelTroll.
    ''' </summary>
    Private Function LoadInsituTroll(filename As String, eddFormat As EddFormatDefinition) As Boolean
        Dim Success As Boolean = False

        If IsEdge Then
            Dim openArgs As EventArgsEdd = Nothing
            Dim tabsList As List(Of SyreRa.EDGE.Forms.ITabForm) = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs()
            Dim tab As SyreRa.EDGE.Forms.ITabForm = tabsList.FirstOrDefault(Function(x) x.Name = TABLE_INSITU_TROLL)

            If Not tab Is Nothing Then
                openArgs = New EventArgsEdd()
                openArgs.Edd = eddFormat
                openArgs.Rvf = eddFormat.Package
                tab.Handler_BeforeEddOpen(Me, openArgs)
            End If

            Success = DataLoggers.Import.ImportLevelTroll(filename, eddFormat, TABLE_INSITU_TROLL)

            If Not tab Is Nothing Then
                tab.Handler_AfterEddOpen(Me, openArgs)
            End If
        End If

        Return Success
    End Function

    ''' <summary>
    ''' Removes all double quotes and dashes found in Series Id.
    ''' </summary>
    ''' <remarks>The Series Id has to be alphanumeric (a-z, A-Z and 0-9).
    ''' So any input other than this must be removed.
    ''' </remarks>
    Public Function StripQuotesAndDashes(ByVal s As String) As String

        ' Only double quotes and dashes are removed and other characters pass through, e.g. "A-1
        ' B" becomes "A1 B". A Nothing argument throws on Replace.
        s = s.Replace("""", String.Empty)
        s = s.Replace("-", String.Empty)

        Return s

    End Function


#Region "Data Loggers"

    Public Function IsDataLoggerSampleFound(eddRow As DataRow, targetRow As DataRow) As Boolean
        ' A sample counts as found when GetDataLoggerSampleID returns any id other than Nothing.
        Return GetDataLoggerSampleID(eddRow, targetRow) IsNot Nothing
    End Function

    Public Function IsFieldLoggerData(eddRow As DataRow, targetRow As DataRow, columnName As String) As Boolean
        ' The column is checked first so the sample lookup runs only for populated cells. Because
        ' the lookup caches per EDD row, several columns of one row need only one search.
        Return (Not eddRow.IsNull(columnName)) AndAlso IsDataLoggerSampleFound(eddRow, targetRow)
    End Function


    Public Function GetDataLoggerSampleID(eddRow As DataRow, targetRow As DataRow) As String
        ' Samples come from the dt_sample table of the target row's dataset. Without that table,
        ' or with no match, the result is Nothing.
        If targetRow.Table.DataSet.Tables.Contains("dt_sample") Then
            Dim sampleTable As DataTable = targetRow.Table.DataSet.Tables("dt_sample")
            Dim sampleRow As DataRow = FindDataLoggerSampleRow(eddRow, sampleTable)
            If sampleRow IsNot Nothing Then
                Return CStr(sampleRow("sample_id"))
            End If
        End If
        Return Nothing
    End Function

#Region "helper methods"

    Private Function FindDataLoggerSampleRow(eddRow As DataRow, sampleTable As DataTable) As DataRow
        ' A Static local in an instance method keeps one value per handler instance between calls.
        ' Together with _lastDataLoggerSampleDataRow it caches the match for the most recent EDD
        ' row.
        Static LastSampleRowFound As DataRow = Nothing

        ' Only a different EDD row starts a new search. Repeated calls with the same row return
        ' the cached result, even when a different sample table is passed.
        If _lastDataLoggerSampleDataRow IsNot eddRow Then
            _lastDataLoggerSampleDataRow = eddRow
            ' Cleared first so that any early exit below leaves Nothing cached for this row.
            LastSampleRowFound = Nothing

            ' A null Date ends the search. The row is still remembered, so later calls for it
            ' return Nothing from the cache.
            If Not eddRow.IsNull("Date") Then
            Else
                Return Nothing
            End If

            Dim sampleDate As DateTime = DateTime.MinValue
            Dim depthADCP As Double
            Dim depth As Double

            ' Date and depth must both parse, and the same depth text fills both depthADCP and
            ' depth. If either fails, Nothing stays cached for this row.
            If DateTime.TryParse(eddRow("Date").ToString(), sampleDate) AndAlso Double.TryParse(eddRow("depth").ToString(), depthADCP) AndAlso Not eddRow.IsNull("depth") AndAlso Double.TryParse(eddRow("depth").ToString(), depth) Then
                Dim filter As String
                ' An empty or zero depthTolerance demands an exact start_depth match. Otherwise
                ' the depth window is open at both ends, e.g. depth 5 with tolerance 0.5 matches
                ' start_depth strictly between 4.5 and 5.5. In both filters the date window runs
                ' inclusively from midnight of the reading's day to midnight of the next day,
                ' because the short date format drops the time.
                If (String.IsNullOrEmpty(depthTolerance)) OrElse Double.Parse(depthTolerance) = 0 Then
                    ' Invariant culture gives decimal points and month/day/year dates, the form
                    ' DataTable.Select reads inside its # delimiters. Single quotes in
                    ' sys_loc_code are doubled to keep the literal intact.
                    filter = String.Format("sys_loc_code = '{0}' and start_depth ={1} and sample_date >= #{2}# and sample_date <= #{3}#", eddRow("sys_loc_code").ToString.Replace("'", "''"), depth.ToString(CultureInfo.InvariantCulture), sampleDate.ToString("d", CultureInfo.InvariantCulture), sampleDate.AddDays(1).ToString("d", CultureInfo.InvariantCulture))
                Else
                    filter = String.Format("sys_loc_code = '{0}' and start_depth > {1} and start_depth < {2} and sample_date >= #{3}# and sample_date <= #{4}#", eddRow("sys_loc_code").ToString.Replace("'", "''"), (depth - Double.Parse(depthTolerance)).ToString(CultureInfo.InvariantCulture), (depth + Double.Parse(depthTolerance)).ToString(CultureInfo.InvariantCulture), sampleDate.ToString("d", CultureInfo.InvariantCulture), sampleDate.AddDays(1).ToString("d", CultureInfo.InvariantCulture))
                End If

                ' Matches are sorted by sample_date, earliest first.
                Dim sampleRows As DataRow() = sampleTable.Select(filter, "sample_date")

                ' A single match is used directly. Several matches go to DateAndDepthSearch with
                ' the same filter, which picks one.
                If sampleRows.Length = 1 Then
                    LastSampleRowFound = sampleRows(0)
                ElseIf sampleRows.Length > 1 Then
                    LastSampleRowFound = DateAndDepthSearch(sampleTable, filter, depth, sampleDate, depthADCP)
                Else 'adding option for when the import files don't have a depth 
                    ' When nothing matches the date and depth window, the search widens to every
                    ' sample at the same location and leaves the choice to DateAndDepthSearch.
                    filter = String.Format("sys_loc_code = '{0}'", eddRow("sys_loc_code").ToString.Replace("'", "''"))
                    LastSampleRowFound = DateAndDepthSearch(sampleTable, filter, depth, sampleDate, depthADCP)
                End If

            End If
        End If

        ' Returns the cached match, which is Nothing when parsing failed or no sample was chosen.
        Return LastSampleRowFound
    End Function

#End Region


#End Region

#Region "Data Loggers - Live Logger Data"

#End Region

#Region "Data Loggers - In-Situ Troll"


#End Region

End Class
