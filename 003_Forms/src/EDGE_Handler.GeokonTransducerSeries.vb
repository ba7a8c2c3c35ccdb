Imports System.IO
Imports System.Globalization
Imports SyreRa.Common.Data
Imports log4net
Imports Infragistics
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.EDGE
Imports SyreRa.EDGE.BaseForms
Imports SyreRa.EDGE.Extra
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDGE.Probes

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ' Fields

    Private Function LoadRass(ByVal filename As String, ByVal efd As SyreRa.EDP.EddFormatDefinition) As Boolean
        ' Ends as False only when an exception reaches the Catch below; it is set to True as soon
        ' as the file opens, so the function also returns True when no receiver, probe model or
        ' data rows were found.
        Dim wasSuccessful As Boolean = False
        Dim readFile As StreamReader = Nothing

        Try
            'The headers we will be looking for
            Dim dailyHeaders As New List(Of String) From {
                "Volume",
                "Set Flow Rate",
                "Average Flow Rate",
                "Flow CV",
                "Average Ambient",
                "Minimum Ambient",
                "Average Filter",
                "Maximum Filter",
                "Minimum Filter",
                "Average Barometer",
                "Maximum Barometer",
                "Minimum Barometer",
                "Max Difference",
                "Max Difference Time"
            }
            ' Columns whose header matches one of these names are attached to each entry as sample
            ' metadata (SampleParam True), while dailyHeaders columns become entry values; the two
            ' lists share no name, so each column lands in at most one of them.
            Dim sampleHeaders As New List(Of String) From {
                "Set Start",
                "Set Stop",
                "Set Duration",
                "Actual Stop",
                "Actual Duration",
                "Insert Time",
                "Remove Time",
                "Flag: Power Fail",
                "Flag: Field Blank",
                "Flag: Event Executing",
                "Flag: Event Paused",
                "Flag: Event Expired",
                "Flag: Event Aborted",
                "Flag: Duration Error",
                "Flag: Filter Temp Error",
                "Flag: Inactive Temp Error",
                "Flag: Flow Variation Error",
                "Flag: Flow Out of Range Error",
                "Flag: Filter Load Error"
            }
            ' The value in this column is copied into every entry as the custom_field_1 metadata
            ' item.
            Dim samplerSerialName As String = "Filter ID"
            ' The reader is created inside the Try so the Finally block closes it whether parsing
            ' succeeds or throws.
            readFile = New StreamReader(filename)
            wasSuccessful = True
            Dim currentLine As String = Nothing, headerArray() As String = Nothing, currentLineArray() As String = Nothing
            ' Trim with this array strips double quotes only at the ends of a value, so a value
            ' such as "12.5" becomes 12.5 while inner characters are kept.
            Dim qualify As Char() = {""""c}   'qualifier to trim from values
            If wasSuccessful Then
                ' When the format definition has no GENERICFIELDRESULTS table, the file is opened
                ' and closed without being read and the function still returns True.
                If efd.Tables.Contains("GENERICFIELDRESULTS") Then
                    'add SensorData stuff here
                    ' get proper receiver type, SensorData will try to attach the data to the last selected tab if it implements the IReceivesSensorData interface.
                    Dim receiver As IReceiverSensorData = TryCast(SyreRa.EDGE.Forms.Main.GetInstance().GetSelectedITabForm(), IReceiverSensorData)
                    ' The selected tab is preferred; when it cannot take sensor data, the first
                    ' open tab that implements IReceiverSensorData is used, and without one
                    ' nothing is read.
                    If receiver Is Nothing Then
                        receiver = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs().OfType(Of IReceiverSensorData)().FirstOrDefault()
                    End If
                    If receiver IsNot Nothing Then
                        'Find the probe model
                        Dim probeModel As ProbeModel = Nothing
                        If SyreRa.EDGE.Forms.Main.GetInstance().GetProbeManager() IsNot Nothing Then
                            ' Both the group name and the model name must match exactly; if either
                            ' is missing, probeModel stays Nothing and the file is not parsed.
                            Dim group As ProbeVendor = ProbeManager.GetProbeGroups().Where(Function(x) x.groupName = "Field Results").FirstOrDefault()
                            If group IsNot Nothing Then
                                probeModel = group.GetModels(group.groupPath).Where(Function(x) x.modelName = "Field Results_Partisol").FirstOrDefault()
                            End If
                        End If
                        If probeModel IsNot Nothing Then
                            ' Lines are skipped until the first one that starts with the header
                            ' marker; later marker lines are not looked at.
                            currentLine = readFile.ReadLine
                            'Find the header and return the headers
                            While Not (currentLine Is Nothing)
                                ' Substring(6) removes the six characters "!,1,2," so only the
                                ' column names remain; for example !,1,2,"Filter ID","Actual
                                ' Start","Volume" becomes Filter ID,Actual Start,Volume after
                                ' quotes are removed, giving indexes 0, 1 and 2.
                                If currentLine.StartsWith("!,1,2") Then
                                    currentLine = currentLine.Substring(6)
                                    currentLine = currentLine.Replace("""", String.Empty)
                                    headerArray = currentLine.Split(","c)
                                    Exit While
                                End If
                                currentLine = readFile.ReadLine
                            End While

                            ' Both indexes default to 0, so when the file has no Filter ID or no
                            ' Actual Start column, the first column is read for that purpose
                            ' instead.
                            Dim samplerSerialColumn As Integer
                            Dim startTimeColumn As Integer = 0
                            'The list will store the dataColumnName, dataColumnIndex
                            Dim dailyValueList As New List(Of KeyValuePair(Of String, Integer))
                            Dim sampleValueList As New List(Of KeyValuePair(Of String, Integer))
                            'Get the column index of start time and all the columns that have some
                            'data that we can plot.  We will also store the column headers since
                            'they will become our series names.
                            For x As Integer = 0 To headerArray.Length - 1
                                ' The checks run in this order, so a column named Actual Start is
                                ' only ever used as the start time and never becomes a value or
                                ' metadata item.
                                If headerArray(x) = "Actual Start" Then
                                    startTimeColumn = x
                                ElseIf dailyHeaders.Contains(headerArray(x)) Then
                                    dailyValueList.Add(New KeyValuePair(Of String, Integer)(headerArray(x), x))
                                ElseIf sampleHeaders.Contains(headerArray(x)) Then
                                    sampleValueList.Add(New KeyValuePair(Of String, Integer)(headerArray(x), x))
                                ElseIf samplerSerialName = headerArray(x) Then
                                    samplerSerialColumn = x
                                End If
                            Next

                            ' One SensorData object collects every entry from the file and is
                            ' handed to the receiver once, after the whole block has been read.
                            Dim SensorData As New SyreRa.EDGE.Probes.SensorData

                            ' Data lines must follow the header directly: reading stops at the
                            ' first line that does not start with "!,1,3", so rows after a gap or
                            ' another record type are ignored.
                            currentLine = readFile.ReadLine
                            'Get the data that comes after the header
                            While currentLine IsNot Nothing AndAlso currentLine.StartsWith("!,1,3")
                                ' The same six-character prefix is dropped; unlike the header,
                                ' quotes are kept here and trimmed per column just before each
                                ' value is used.
                                currentLine = currentLine.Substring(6)
                                currentLineArray = currentLine.Split(","c)

                                ' If no header line was found, headerArray is Nothing and the
                                ' column loop above has already thrown, so the Catch returns False
                                ' before this point.
                                If headerArray.Count > 0 Then
                                    Dim start As DateTime = DateTime.Now

                                    ' The start time is parsed with the current culture; a row
                                    ' whose start value cannot be parsed is skipped with no entry
                                    ' and no error.
                                    If DateTime.TryParse(currentLineArray(startTimeColumn).Trim(qualify), start) Then
                                        Dim dataEntry As New SyreRa.EDGE.Probes.SensorDataEntry(probeModel, start)
                                        'add serial number to samples
                                        currentLineArray(samplerSerialColumn) = currentLineArray(samplerSerialColumn).Trim(qualify)
                                        ' The filter ID is stored as metadata with SampleParam
                                        ' False, which separates it from the per-sample flag and
                                        ' time fields added below.
                                        Dim parameter As New SyreRa.EDGE.Probes.SensorDataEntry.SampleMetaData
                                        parameter.Name = "custom_field_1"
                                        parameter.Value = currentLineArray(samplerSerialColumn)
                                        parameter.SampleParam = False
                                        dataEntry.MetaData.Add(parameter)

                                        'Add the daily parameter on the entry and the value
                                        For Each x As KeyValuePair(Of String, Integer) In dailyValueList
                                            ' The trimmed value is written back into the array
                                            ' before use, so the entry receives the value without
                                            ' its surrounding quotes.
                                            currentLineArray(x.Value) = currentLineArray(x.Value).Trim(qualify)
                                            ' Each daily column becomes a named value on the
                                            ' entry, keyed by its header text; for the example
                                            ' header, Volume at index 2 is added under the name
                                            ' Volume.
                                            dataEntry.AddEntry(x.Key, currentLineArray(x.Value), Nothing)
                                        Next

                                        'Add the sample parameter on the entry and the value
                                        For Each x As KeyValuePair(Of String, Integer) In sampleValueList
                                            ' Each sample column is trimmed the same way and then
                                            ' stored as metadata named after its header, rather
                                            ' than as an entry value.
                                            currentLineArray(x.Value) = currentLineArray(x.Value).Trim(qualify)
                                            Dim parameter2 As New SyreRa.EDGE.Probes.SensorDataEntry.SampleMetaData
                                            parameter2.Name = x.Key
                                            parameter2.Value = currentLineArray(x.Value)
                                            parameter2.SampleParam = True
                                            dataEntry.MetaData.Add(parameter2)
                                        Next

                                        ' Only rows with a parsed start time reach this point, so
                                        ' the collection may be empty when no row could be parsed.
                                        SensorData.AddSensorDataEntry(dataEntry)
                                    End If
                                End If
                                currentLine = readFile.ReadLine
                            End While
                            ' The receiver gets the collection even when it holds no entries.
                            receiver.ReceiveSensorData(SensorData)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure while opening, finding the header or indexing a short data line ends the
            ' parse here, and entries gathered so far are not delivered.
            wasSuccessful = False
        Finally
            If readFile IsNot Nothing Then
                readFile.Close()
            End If
        End Try

        Return wasSuccessful
    End Function
    ''' <summary>
    ''' Reads a comma-separated logger file into geokonTable; each line is first treated as a
    ''' possible header until one is accepted, then every later line becomes one new row.
    ''' </summary>
    Private Function LoadGeokon(ByVal filename As String, ByVal geokonTable As DataTable) As Boolean
        Dim wasSuccessful As Boolean = False
        Dim streamReader As StreamReader = Nothing
        Try
            streamReader = New StreamReader(filename)
            Dim foundHeader As Boolean = False
            ' An index of -1 means the column was not seen in the header, and the matching field
            ' is then left unset on every row.
            Dim dataloggerIdIndex As Integer = -1,
                dateIndex As Integer = -1,
                batteryVoltageIndex As Integer = -1,
                internalTemperatureIndex As Integer = -1,
                transducerAIndex As Integer = -1,
                transducerBIndex As Integer = -1,
                transducerCIndex As Integer = -1,
                transducerDIndex As Integer = -1,
                transducerATempIndex As Integer = -1,
                transducerBTempIndex As Integer = -1,
                transducerCTempIndex As Integer = -1,
                transducerDTempIndex As Integer = -1
            ' Lines are read until end of file; lines before the header are only scanned for
            ' column names and are not added to the table.
            Dim currentLine As String = streamReader.ReadLine
            Do Until currentLine Is Nothing
                Dim values As String() = currentLine.Split(","c)
                If values.Count > 0 Then
                    ' Once foundHeader is True it never resets, so any later line, including a
                    ' repeated header, is turned into a row; RemoveGeokonHeaders removes such rows
                    ' afterwards.
                    If foundHeader Then
                        Dim row As DataRow = geokonTable.NewRow
                        ' The logger ID is stored as raw text; the date is converted by
                        ' GetGeokonDate, which returns an empty string when the cell is not a
                        ' number.
                        row("datalogger_id") = values(dataloggerIdIndex)
                        row("date") = GetGeokonDate(values(dateIndex))
                        ' One scratch variable is shared by every TryParse below; it only checks
                        ' that a cell is numeric before the value is written.
                        Dim doubleValue As Double = -1
                        ' Battery voltage is stored as the parsed Double, while the other numeric
                        ' columns are stored as their original text once they pass the numeric
                        ' check.
                        If batteryVoltageIndex >= 0 AndAlso Double.TryParse(values(batteryVoltageIndex), doubleValue) Then
                            row("battery_voltage") = doubleValue
                        End If
                        If internalTemperatureIndex >= 0 AndAlso Double.TryParse(values(internalTemperatureIndex), doubleValue) Then
                            ' A cell that is blank or not numeric leaves the column unset in the
                            ' new row instead of putting text into it.
                            row("internal_temperature") = values(internalTemperatureIndex)
                        End If
                        If transducerAIndex >= 0 AndAlso Double.TryParse(values(transducerAIndex), doubleValue) Then
                            row("pressure_transducer_a") = values(transducerAIndex)
                        End If
                        If transducerBIndex >= 0 AndAlso Double.TryParse(values(transducerBIndex), doubleValue) Then
                            row("pressure_transducer_b") = values(transducerBIndex)
                        End If
                        If transducerCIndex >= 0 AndAlso Double.TryParse(values(transducerCIndex), doubleValue) Then
                            row("pressure_transducer_c") = values(transducerCIndex)
                        End If
                        If transducerDIndex >= 0 AndAlso Double.TryParse(values(transducerDIndex), doubleValue) Then
                            row("pressure_transducer_d") = values(transducerDIndex)
                        End If
                        If transducerATempIndex >= 0 AndAlso Double.TryParse(values(transducerATempIndex), doubleValue) Then
                            row("pressure_transducer_a_temp") = values(transducerATempIndex)
                        End If
                        If transducerBTempIndex >= 0 AndAlso Double.TryParse(values(transducerBTempIndex), doubleValue) Then
                            row("pressure_transducer_b_temp") = values(transducerBTempIndex)
                        End If
                        If transducerCTempIndex >= 0 AndAlso Double.TryParse(values(transducerCTempIndex), doubleValue) Then
                            row("pressure_transducer_c_temp") = values(transducerCTempIndex)
                        End If
                        If transducerDTempIndex >= 0 AndAlso Double.TryParse(values(transducerDTempIndex), doubleValue) Then
                            row("pressure_transducer_d_temp") = values(transducerDTempIndex)
                        End If
                        ' The row is added even when only the ID and date were filled in.
                        geokonTable.Rows.Add(row)
                    Else
                        'Look for the header row and get indexes for all the columns containing data
                        For x As Integer = 0 To values.Length - 1 'Already have some strings within some columns. . . , so only compare upto the length 
                            ' Names are matched by case-insensitive prefix, so a header such as
                            ' Battery Voltage (V) is still found; the first branch that matches
                            ' decides which index a column gets.
                            If values(x).StartsWith("Data logger ID", StringComparison.OrdinalIgnoreCase) Then
                                dataloggerIdIndex = x
                            ElseIf values(x).StartsWith("Date and Time", StringComparison.OrdinalIgnoreCase) Then
                                dateIndex = x
                            ElseIf values(x).StartsWith("Battery Voltage", StringComparison.OrdinalIgnoreCase) Then
                                batteryVoltageIndex = x
                            ElseIf values(x).StartsWith("Internal Temperature", StringComparison.OrdinalIgnoreCase) Then
                                internalTemperatureIndex = x
                            ElseIf values(x).StartsWith("Pressure Transducer A Digit Reading", StringComparison.OrdinalIgnoreCase) Then
                                transducerAIndex = x
                            ElseIf values(x).StartsWith("Pressure Transducer B Digit Reading", StringComparison.OrdinalIgnoreCase) Then
                                transducerBIndex = x
                            ElseIf values(x).StartsWith("Pressure Transducer C Digit Reading", StringComparison.OrdinalIgnoreCase) Then
                                transducerCIndex = x
                            ElseIf values(x).StartsWith("Pressure Transducer D Digit Reading", StringComparison.OrdinalIgnoreCase) Then
                                transducerDIndex = x
                            ElseIf values(x).StartsWith("Pressure Transducer A Temperature", StringComparison.OrdinalIgnoreCase) Then
                                transducerATempIndex = x
                            ElseIf values(x).StartsWith("Pressure Transducer B Temperature", StringComparison.OrdinalIgnoreCase) Then
                                transducerBTempIndex = x
                            ElseIf values(x).StartsWith("Pressure Transducer C Temperature", StringComparison.OrdinalIgnoreCase) Then
                                transducerCTempIndex = x
                            ElseIf values(x).StartsWith("Pressure Transducer D Temperature", StringComparison.OrdinalIgnoreCase) Then
                                transducerDTempIndex = x
                            End If
                        Next
                        ' A line counts as the header as soon as it has an ID or a date column;
                        ' indexes found on earlier lines that were not accepted remain set.
                        If dataloggerIdIndex >= 0 OrElse dateIndex >= 0 Then
                            foundHeader = True
                        End If
                    End If
                End If
                currentLine = streamReader.ReadLine
            Loop
            ' A missing header only shows a message; the function still returns True with no rows
            ' added.
            If Not foundHeader Then
                MessageBox.Show(My.Resources.UnableToFindDateIDColumn)
            End If
            wasSuccessful = True
        Catch ex As Exception
            ' Errors are logged and the function returns False; rows added before the failure stay
            ' in the table.
            _Log.Error(ex.Message, ex)
        Finally
            If streamReader IsNot Nothing Then
                streamReader.Close()
            End If
        End Try
        Return wasSuccessful
    End Function
    ''' <summary>
    ''' Removes rows whose first column is null or holds the header text datalogger id, in any
    ''' letter case, then commits the table.
    ''' </summary>
    Private Sub RemoveGeokonHeaders(ByVal geokonTable As DataTable)
        ' Walking from the last index down to 0 means RemoveAt never shifts a row that has not yet
        ' been checked.
        For x As Integer = geokonTable.Rows.Count - 1 To 0 Step -1
            ' The first column is compared after ToLower, so Datalogger ID and DATALOGGER ID are
            ' both removed.
            If geokonTable.Rows(x).IsNull(0) OrElse geokonTable.Rows(x)(0).ToString.ToLower.Equals("datalogger id") Then
                geokonTable.Rows.RemoveAt(x)
            End If
        Next
        ' AcceptChanges commits the removals and marks the remaining rows as unchanged.
        geokonTable.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Each getter below passes a fixed series name to GetSeriesId, which combines it with the
    ''' row's logger ID; the name is used exactly as written, and the cache key depends on its
    ''' letter case.
    ''' </summary>
    Public Function GetBatteryVoltageSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "BATTERY_VOLTAGE")
    End Function
    Public Function GetInternalTemperatureSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "INTERNAL_TEMPERATURE")
    End Function
    Public Function GetTransducerASeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_A")
    End Function
    Public Function GetTransducerATempSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_A_TEMP")
    End Function
    Public Function GetTransducerAPressureSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_A_Pressure")
    End Function
    Public Function GetTransducerAWaterDepthSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_A_WATER_DEPTH")
    End Function
    Public Function GetTransducerAWaterElevSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_A_WATER_ELEV")
    End Function
    Public Function GetTransducerBSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_B")
    End Function
    Public Function GetTransducerBTempSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_B_TEMP")
    End Function
    Public Function GetTransducerBPressureSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_B_Pressure")
    End Function
    Public Function GetTransducerBWaterDepthSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_B_WATER_DEPTH")
    End Function
    Public Function GetTransducerBWaterElevSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_B_WATER_ELEV")
    End Function
    Public Function GetTransducerCSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_C")
    End Function
    Public Function GetTransducerCTempSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_C_TEMP")
    End Function
    Public Function GetTransducerCPressureSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_C_PRESSURE")
    End Function
    Public Function GetTransducerCWaterDepthSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_C_WATER_DEPTH")
    End Function
    Public Function GetTransducerCWaterElevSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_C_WATER_ELEV")
    End Function
    Public Function GetTransducerDSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_D")
    End Function
    Public Function GetTransducerDTempSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_D_TEMP")
    End Function
    Public Function GetTransducerDPressureSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_D_PRESSURE")
    End Function
    Public Function GetTransducerDWaterDepthSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_D_WATER_DEPTH")
    End Function
    Public Function GetTransducerDWaterElevSeriesId(ByVal eddRow As DataRow) As Object
        Return GetSeriesId(eddRow, "TRANSDUCER_D_WATER_ELEV")
    End Function
    ''' <summary>
    ''' Returns the cached or stored series ID for the target row's series_name, or takes a new ID
    ''' and caches it when none exists.
    ''' </summary>
    Public Function GetNewLoggerSeriesId(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Dim dataloggerId As String = GetLoggerId(eddRow).ToString
        Dim seriesName As String = targetRow("series_name").ToString
        Dim seriesId As Object = GetSeriesId(seriesName, dataloggerId)
        ' GetSeriesId caches DBNull for unknown series, so the indexer assignment below replaces
        ' that cached entry, and later getters for the same logger and series return the new ID.
        If seriesId Is Nothing OrElse seriesId Is DBNull.Value Then
            seriesId = Efd.package.Connection.NewId(Connection.Ids.dt_logger_series)
            Me.seriesIds(dataloggerId & "_" & seriesName) = seriesId
        End If
        Return seriesId
    End Function
    ''' <summary>
    ''' Resolves the logger ID from the row's datalogger_id column first, then looks up the series
    ''' for that logger.
    ''' </summary>
    Private Function GetSeriesId(ByVal eddRow As DataRow, ByVal seriesName As String) As Object
        Return GetSeriesId(seriesName, GetLoggerId(eddRow))
    End Function
    ''' <summary>
    ''' The lookup order is cache, then database, then the in-memory dt_logger_series table; the key
    ''' is loggerId_seriesName, for example 42_TRANSDUCER_A.
    ''' </summary>
    Private Function GetSeriesId(ByVal seriesName As String, ByVal loggerId As String) As Object
        Dim seriesKey As String = loggerId.ToString & "_" & seriesName
        If seriesIds.ContainsKey(seriesKey) Then
            Return seriesIds(seriesKey)
        End If
        ' The connection is opened and closed around each query, so a database lookup happens only
        ' on a cache miss.
        Me.Efd.package.Connection.Open()
        Dim command As System.Data.IDbCommand = Me.Efd.package.Connection.CreateCommand()
        ' The facility_id filter limits matches to the connection's current facility.
        command.CommandText = "Select logger_series_id from dt_logger_series where series_name=@series_name and logger_id= @logger_id and facility_id = @facility_id"
        Dim param As IDbDataParameter = command.CreateParameter()

        param.DbType = DbType.Int64
        param.ParameterName = "@facility_id"
        param.Value = Me.Efd.package.Connection.FacilityId
        command.Parameters.Add(param)

        param = command.CreateParameter()
        param.DbType = DbType.Int64
        param.ParameterName = "@logger_id"
        param.Value = loggerId.ToString
        command.Parameters.Add(param)

        param = command.CreateParameter()
        param.DbType = DbType.String
        param.ParameterName = "@series_name"
        param.Value = seriesName.ToString
        command.Parameters.Add(param)

        ' ExecuteScalar returns the first column of the first row, so a query with several matches
        ' yields only one ID.
        Dim id As Object = command.ExecuteScalar()
        Me.Efd.package.Connection.Close()
        If id IsNot Nothing AndAlso Not TypeOf id Is DBNull Then
            seriesIds.Add(seriesKey, id)
            Return id
        End If

        ' Series added earlier in this package but not yet saved are found here by name and logger
        ' ID, without the facility filter.
        If Efd.package.Tables.Contains("dt_logger_series") Then
            ' Single quotes are doubled for the DataTable filter syntax, so a name such as A'1 is
            ' searched as 'A''1'.
            Dim rows As DataRow() = Efd.package.Tables("dt_logger_series").Select(String.Format("series_name= '{0}' and logger_id= '{1}'", seriesName.Replace("'", "''"), loggerId.Replace("'", "''")))
            If rows.Length > 0 Then
                seriesIds.Add(seriesKey, rows(0)("logger_series_id"))
                Return rows(0)("logger_series_id")
            End If
        End If
        ' A miss is cached as DBNull, so later calls for the same key return DBNull without
        ' querying again until a caller replaces the entry.
        seriesIds.Add(seriesKey, DBNull.Value)
        Return DBNull.Value
    End Function
    ''' <summary>
    ''' Looks up the logger by the datalogger_id column; GetSeriesLoggerId below does the same with
    ''' logger_code.
    ''' </summary>
    Public Function GetLoggerId(ByVal eddRow As DataRow) As Object
        Return GetGenericLoggerId(eddRow, "datalogger_id", DBNull.Value, True)
    End Function
    Public Function GetSeriesLoggerId(ByVal eddRow As DataRow) As Object
        Return GetGenericLoggerId(eddRow, "logger_code", DBNull.Value, True)
    End Function
    ''' <summary>
    ''' Resolves a logger code to its ID through the cache, then the database, then the package's
    ''' dt_logger table, and falls back to defaultValue.
    ''' </summary>
    Private Function GetGenericLoggerId(ByVal eddRow As DataRow, ByVal columnName As String, ByVal defaultValue As Object, ByVal cacheValue As Boolean) As Object
        ' The cache is keyed by the column's text only, so the same code read from different
        ' columns shares one entry.
        If loggerIds.ContainsKey(eddRow(columnName).ToString) Then Return loggerIds(eddRow(columnName).ToString)
        Me.Efd.package.Connection.Open()
        Dim command As System.Data.IDbCommand = Me.Efd.package.Connection.CreateCommand()
        command.CommandText = "select logger_id from dt_logger where logger_code= @loggercode and facility_id = @facility_id"
        Dim param As IDbDataParameter = command.CreateParameter()
        param.DbType = DbType.Int64
        param.ParameterName = "@facility_id"
        param.Value = Me.Efd.package.Connection.FacilityId
        command.Parameters.Add(param)
        param = command.CreateParameter()
        param.DbType = DbType.String
        param.ParameterName = "@loggercode"
        param.Value = eddRow(columnName).ToString
        command.Parameters.Add(param)
        Dim id As Object = command.ExecuteScalar()
        Me.Efd.package.Connection.Close()
        ' Results are cached only when cacheValue is True.
        If id IsNot Nothing AndAlso Not TypeOf id Is DBNull Then
            If cacheValue Then
                loggerIds.Add(eddRow(columnName).ToString, id)
            End If
            Return id
        End If
        ' Loggers added to this package but not yet saved are found here by code.
        If Efd.package.Tables.Contains("dt_logger") Then
            Dim rows As DataRow() = Efd.package.Tables("dt_logger").Select(String.Format("logger_code= '{0}'", eddRow(columnName).ToString.Replace("'", "''")))
            If rows.Length > 0 Then
                If cacheValue Then
                    loggerIds.Add(eddRow(columnName).ToString, rows(0)("logger_id"))
                End If
                Return rows(0)("logger_id")
            End If
        End If
        ' The default value is cached too, so after a miss every later call for that code returns
        ' the same default.
        If cacheValue Then
            loggerIds.Add(eddRow(columnName).ToString, defaultValue)
        End If
        Return defaultValue
    End Function
    ''' <summary>
    ''' Uses a new ID as the default, so a code unknown to both the database and the package gets a
    ''' new logger ID, and that ID is reused for the code afterwards.
    ''' </summary>
    Public Function GetNewLoggerId(ByVal eddRow As DataRow) As Object
        Return GetGenericLoggerId(eddRow, "logger_code", Efd.package.Connection.NewId, True)
    End Function
    ''' <summary>
    ''' Takes the logger from logger_code and the series name from the row itself; when no series
    ''' exists, a new ID is taken and stored for that key, replacing any cached DBNull.
    ''' </summary>
    Public Function GetGenerateSeriesId(ByVal eddRow As DataRow) As Object
        Dim loggerId As String = GetSeriesLoggerId(eddRow).ToString
        Dim seriesName As String = eddRow.Item("series_name")
        Dim seriesId As Object = GetSeriesId(seriesName, loggerId)
        If seriesId Is Nothing OrElse seriesId Is DBNull.Value Then
            seriesId = Efd.package.Connection.NewId(Connection.Ids.dt_logger_series)
            Dim key As String = loggerId & "_" & seriesName
            If Me.seriesIds.ContainsKey(key) Then
                Me.seriesIds(key) = seriesId
            Else
                Me.seriesIds.Add(key, seriesId)
            End If
        End If
        Return seriesId
    End Function
    ''' <summary>
    ''' Converts the row's numeric date into general date-time text, or returns an empty string when
    ''' the date is null or not numeric.
    ''' </summary>
    Public Function GetGeokonDate(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim value As Double
        If Not eddRow.IsNull("date") AndAlso Double.TryParse(eddRow("date"), value) Then
            ' Adding and then subtracting the same constant cancels out, so the parsed number is
            ' read as an OLE Automation date in days; for example 1.5 gives noon on the day after
            ' that date's origin.
            value = value + 2415019.0#
            Return DateTime.FromOADate(value - 2415019.0#).ToString("G")
        End If
        ' The "G" format uses the current culture, so the text returned depends on the machine's
        ' regional settings.
        Return String.Empty
    End Function
    ''' <summary>
    ''' Same conversion as the row overload, for a raw cell string; LoadGeokon uses it while it
    ''' fills the date column.
    ''' </summary>
    Public Function GetGeokonDate(ByVal timeValue As String) As String
        If timeValue IsNot Nothing AndAlso Not timeValue.Equals(String.Empty) Then
            Dim value As Double
            ' A non-numeric string gives an empty result instead of an error.
            If Not Double.TryParse(timeValue, value) Then Return String.Empty
            value = value + 2415019.0#
            Return DateTime.FromOADate(value - 2415019.0#).ToString("G")
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Parses a date string with US culture rules and returns it in general format in the current
    ''' culture, or an empty string when parsing fails.
    ''' </summary>
    Public Function GetRSTDate(ByVal timeValue As String) As String
        ' Slashes are turned into dashes before parsing, so 3/4 and 3-4 are read the same way
        ' under en-US month-first order.
        timeValue = timeValue.Replace("/", "-")
        Dim usDateTime As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
        Dim dateObject As Date = Date.MinValue
        If timeValue IsNot Nothing AndAlso Not timeValue.Equals(String.Empty) Then
            Try
                ' Only a FormatException is caught here; it is logged, and an empty string is
                ' returned.
                dateObject = Date.Parse(timeValue, usDateTime)
            Catch ex As FormatException
                _Log.Error(ex.Message, ex)
                Console.WriteLine("Unable to convert {0} to a date and time.", timeValue)
                Return String.Empty
            End Try
            Return dateObject.ToString("G")
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Passes the logger's transducer A constants, the raw digit reading and the transducer
    ''' temperature to GeneratePSI; the B, C and D versions differ only in transducer name and
    ''' columns.
    ''' </summary>
    Public Function GenerateTransducerAPressure(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GeneratePSI(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_A"), eddRow.Item("pressure_transducer_a"), eddRow.Item("pressure_transducer_a_temp"))
    End Function
    ''' <summary>
    ''' Depth and elevation use only the logger's constants for the transducer; no column from the
    ''' row is passed.
    ''' </summary>
    Public Function GenerateTransducerAWaterDepth(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GenerateWaterDepth(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_A"))
    End Function
    Public Function GenerateTransducerAWaterElev(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GenerateWaterElev(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_A"))
    End Function
    Public Function GenerateTransducerBPressure(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GeneratePSI(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_B"), eddRow.Item("pressure_transducer_b"), eddRow.Item("pressure_transducer_b_temp"))
    End Function
    Public Function GenerateTransducerBWaterDepth(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GenerateWaterDepth(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_B"))
    End Function
    Public Function GenerateTransducerBWaterElev(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GenerateWaterElev(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_B"))
    End Function
    Public Function GenerateTransducerCPressure(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GeneratePSI(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_C"), eddRow.Item("pressure_transducer_c"), eddRow.Item("pressure_transducer_c_temp"))
    End Function
    Public Function GenerateTransducerCWaterDepth(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GenerateWaterDepth(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_C"))
    End Function
    Public Function GenerateTransducerCWaterElev(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GenerateWaterElev(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_C"))
    End Function
    Public Function GenerateTransducerDPressure(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GeneratePSI(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_D"), eddRow.Item("pressure_transducer_d"), eddRow.Item("pressure_transducer_d_temp"))
    End Function
    Public Function GenerateTransducerDWaterDepth(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GenerateWaterDepth(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_D"))
    End Function
    Public Function GenerateTransducerDWaterElev(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return GenerateWaterElev(GetConstants(CStr(GetLoggerId(eddRow)), "TRANSDUCER_D"))
    End Function

    ''' <summary>
    ''' Calls the three-argument overload with an empty string as the third argument.
    ''' </summary>
    Private Function GetConstants(ByVal dataloggerId As String, ByVal transducer As String) As ConstanValues
        Return GetConstants(dataloggerId, transducer, String.Empty)
    End Function
End Class
