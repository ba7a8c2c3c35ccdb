' Reads instrument export files (In-Situ Troll 9500, Hydrolab MS5, Rugged SmarTroll, QED MP20,
' generic field-result workbooks and Partisol CSVs) and turns them either into rows of a named
' EddTable in the format definition or into SensorData objects. The Troll9500, MS5 and QED MP20
' loaders share one pattern: InitializeLoad, a StreamReader pass that skips a header block and
' then maps each line's fields to table columns, and FinalizeLoad, which runs even after a caught
' error. LoadRST fills its table from File.ReadAllLines without that initialize/finalize pair. The
' generic and Partisol loaders instead build SensorDataEntry objects against a probe model from
' the "Field Results" group and hand them to an IReceiverSensorData tab: the selected tab if it
' implements the interface, otherwise the first tab that does. Each loader reports success as a
' Boolean.
Imports System.Drawing
Imports System.Text
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports log4net
Imports Infragistics.Win
Imports System.Text.RegularExpressions
Imports SyreRa.Common
Imports SyreRa.Common.Validation
Imports SyreRa.Common.IO
Imports SyreRa.EDGE.DataAccess
Imports SyreRa.EDGE.Extra.Win
Imports SyreRa.EDGE.Probes
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDP.IO

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

#Region "Implementation of user-defined functions specific to the loading data on the specific ReceiverXXX profiles"
#Region "Troll9500 Receiver load"
    ''' <summary>
    ''' Scans header lines for serial number, test name, well ID and depth to water until it reaches
    ''' the line whose whitespace-free text contains "DateTimeET(min)". The line before that
    ''' supplies the column names and the matched line supplies one value per column for a unit row.
    ''' After skipping one more line, each remaining line becomes a data row.
    ''' </summary>
    Private Function LoadTroll9500(ByVal filename As String, ByVal efd As SyreRa.EDP.EddFormatDefinition) As Boolean
        Dim bResult As Boolean = True

        Dim currTable As SyreRa.EDP.EddTable = efd.Tables("In-Situ_Troll9500")

        Dim SerialNumber_Left As String = String.Empty
        Dim SerialNumber_Right As String = String.Empty
        Dim currLine As String = String.Empty
        Dim NextLine As String = String.Empty
        Dim currPipeSerial As String = String.Empty
        Dim currWellID As String = String.Empty
        Dim currTestName As String = String.Empty
        Dim TempUnit As String = String.Empty
        Dim pHUnit As String = String.Empty
        Dim TurbUnit As String = String.Empty
        Dim DepthToWater As String = String.Empty
        Dim DepthToWaterUnit As String = String.Empty

        Dim newRow As DataRow

        ' A value of -1 means the matching header was not found; the data loop writes a
        ' measurement only when its index is 0 or more.
        Dim intpHCol As Integer = -1
        Dim intORPCol As Integer = -1
        Dim intTempCol As Integer = -1
        Dim intPressCol As Integer = -1
        Dim intDOSatCol As Integer = -1
        Dim intDOCol As Integer = -1
        Dim intCondCol As Integer = -1
        Dim intTurbCol As Integer = -1

        ' Removing every whitespace character lets the label prefixes be stripped with a single
        ' Replace, e.g. "Serial number: 12 34" becomes "Serialnumber:1234" and then "1234"; spaces
        ' inside the values are lost too.
        Dim pattern As String = "\s"
        Dim rgx As Regex = New Regex(pattern)

        ' Start empty so that if no marker line is found, UBound is -1 and the header-matching
        ' loop runs zero times.
        Dim DataNames() As String = New String() {}
        Dim DataValuesArr() As String = New String() {}


        Try
            currTable.InitializeLoad()

            ' An empty file skips all reading, so the table is initialized and finalized with no
            ' rows and the method still returns True.
            If (File.OpenRead(filename).Length > 0) Then
                Dim sr As StreamReader = New StreamReader(File.OpenRead(filename), System.Text.Encoding.Default)
                currTable.Filename = filename
                currTable.FileExtension = Path.GetExtension(filename)

                Dim delimiter As Char() = New Char() {CChar(","), CChar(" ")}
                Dim DataLine As String = String.Empty


                sr.BaseStream.Seek(0, SeekOrigin.Begin)

                Dim preline As String = String.Empty
                ' preline always trails currLine by one line, which makes the column-name line
                ' available at the moment the marker line is recognised.
                Do While sr.Peek >= 0
                    currLine = sr.ReadLine

                    ' Matching on the whitespace-stripped text tolerates different spacing around
                    ' "Date Time ET (min)"; Exit Do leaves the reader positioned just after the
                    ' marker line.
                    If rgx.Replace(currLine, String.Empty).Contains("DateTimeET(min)") Then
                        DataNames = preline.Split(ControlChars.Tab)
                        DataValuesArr = currLine.Split(ControlChars.Tab)
                        Exit Do
                    ElseIf currLine.Contains("Serial number") Then
                        currPipeSerial = rgx.Replace(currLine, String.Empty)
                        currPipeSerial = currPipeSerial.Replace("Serialnumber:", "")
                    ElseIf currLine.Contains("Test name") Then
                        currTestName = rgx.Replace(currLine, String.Empty)
                        currTestName = currTestName.Replace("Testname:", "")

                    ElseIf currLine.Contains("Well ID") Then
                        currWellID = rgx.Replace(currLine, String.Empty)
                        currWellID = currWellID.Replace("WellID:", "")

                    ElseIf currLine.Contains("Depth to Water") Then
                        DepthToWater = rgx.Replace(currLine, String.Empty)
                        DepthToWater = DepthToWater.Replace("DepthtoWater:", "")
                        ' Example: "Depth to Water: 12.5 [ft]" becomes "12.5[ft]", splits into
                        ' "12.5" and "ft]", and the unit loses its last character to give "ft".
                        ' Without exactly one "[" the value keeps the whole stripped text and the
                        ' unit stays empty.
                        Dim tempDepth() As String = DepthToWater.Split("[")
                        If tempDepth.Length = 2 Then
                            DepthToWater = tempDepth(0)
                            DepthToWaterUnit = tempDepth(1).Substring(0, tempDepth(1).Length - 1)
                        End If

                    End If
                    preline = currLine

                Loop
                ' The test name stands in for the well ID when the header has no "Well ID" line.
                If currWellID.Length = 0 Then
                    currWellID = currTestName
                End If

                ' The first row added is a unit row whose sys_loc_code is the first comment
                ' indicator plus "Unit_Row", keeping it apart from data rows, which carry the well
                ' ID.
                newRow = currTable.NewRow
                newRow("sys_loc_code") = CommentIndicator(0).ToString + "Unit_Row"


                newRow("Depth_To_Water") = DepthToWaterUnit

                ' Date, time and elapsed time are read from fields 0, 1 and 2 of every data line,
                ' whatever the header names say.
                Dim intDateCol As Integer = 0
                Dim intTimeCol As Integer = 1
                Dim intEtCol As Integer = 2

                Dim i As Integer

                ' Branch order matters: the "DO Sat" tests come before the plain "DO" tests
                ' because "Clark DO Sat" also contains "Clark DO". If two headers contain the same
                ' term, the later one wins the index.
                For i = 0 To UBound(DataNames)
                    If DataNames(i).Trim.Contains("pH") Then
                        intpHCol = i
                        newRow("ph") = DataValuesArr(intpHCol)
                    ElseIf DataNames(i).Trim.Contains("ORP") Then
                        intORPCol = i
                        newRow("ORP") = DataValuesArr(intORPCol)

                    ElseIf DataNames(i).Trim.Contains("Temperature") Then
                        intTempCol = i
                        newRow("Temperature") = DataValuesArr(intTempCol)

                    ElseIf DataNames(i).Trim.Contains("Pressure") OrElse DataNames(i).Trim.Contains("Barometric") Then
                        intPressCol = i
                        newRow("pressure") = DataValuesArr(intPressCol)

                    ElseIf DataNames(i).Trim.Contains("Clark DO Sat") OrElse DataNames(i).Trim.Contains("Rugged DO Sat") Then
                        ' Dissolved-oxygen saturation is stored in the "EC" column, both in the
                        ' unit row and in the data rows.
                        intDOSatCol = i
                        newRow("EC") = DataValuesArr(intDOSatCol)

                    ElseIf DataNames(i).Trim.Contains("Clark DO") OrElse DataNames(i).Trim.Contains("Rugged DO") Then
                        intDOCol = i
                        newRow("DO") = DataValuesArr(intDOCol)

                    ElseIf DataNames(i).Trim.Contains("Conductivity") Then
                        intCondCol = i
                        newRow("conductivity") = DataValuesArr(intCondCol)

                    ElseIf DataNames(i).Trim.Contains("Turbidity") Then
                        intTurbCol = i
                        newRow("turbidity") = DataValuesArr(intTurbCol)

                    End If
                Next

                ' The unit row is added before any data row, so it is always the table's first row
                ' from this load.
                currTable.Rows.Add(newRow)

                ' The line directly after the marker is read and discarded before data rows start.
                NextLine = sr.ReadLine()

                Do While sr.Peek >= 0
                    DataLine = sr.ReadLine

                    Dim newDataRow As DataRow = currTable.NewRow
                    Dim DataValue() As String = DataLine.Split(ControlChars.Tab)
                    Dim j As Integer = UBound(DataValue)
                    Dim C As Integer = 0


                    ' Lines of zero or one character are skipped entirely, so blank lines between
                    ' readings create no rows.
                    If DataLine.Length > 1 Then
                        ' The loop runs once per field, but each pass writes the same named
                        ' columns; the net result is one row per line. Columns(C) is indexed by
                        ' field position, so the table needs at least as many columns as a line
                        ' has fields.
                        While C <= j
                            If currTable.Columns(C).ColumnName.ToString.ToUpper = "ERRORS" OrElse currTable.Columns(C).ColumnName.ToString.ToUpper = "LINE" Then
                            Else

                                newDataRow("Date") = DataValue(intDateCol).Trim()
                                newDataRow("Time") = DataValue(intTimeCol).Trim()
                                newDataRow("time_elapsed") = DataValue(intEtCol).Trim()
                                newDataRow("Serial_Nb") = currPipeSerial
                                newDataRow("sys_loc_code") = currWellID
                                ' Example: serial "A1" with date field "D" and time field "T"
                                ' gives ID "A1_D_T".
                                newDataRow("ID") = CStr(CStr(currPipeSerial + "_" + DataValue(intDateCol).Trim() + "_" + DataValue(intTimeCol).Trim()))
                                newDataRow("Depth_To_Water") = DepthToWater
                                ' Turbidity is first set from TurbUnit and then replaced below
                                ' whenever a turbidity column was found.
                                newDataRow("turbidity") = TurbUnit


                                If intpHCol >= 0 Then
                                    newDataRow("ph") = DataValue(intpHCol).Trim()
                                End If


                                If intTempCol >= 0 Then
                                    newDataRow("Temperature") = DataValue(intTempCol).Trim()
                                End If

                                If intDOCol >= 0 Then
                                    newDataRow("DO") = DataValue(intDOCol).Trim()
                                End If

                                If intPressCol >= 0 Then
                                    newDataRow("pressure") = DataValue(intPressCol).Trim()
                                End If

                                If intORPCol >= 0 Then
                                    newDataRow("ORP") = DataValue(intORPCol).Trim()
                                End If

                                If intDOSatCol >= 0 Then
                                    newDataRow("EC") = DataValue(intDOSatCol).Trim()
                                End If

                                If intCondCol >= 0 Then
                                    newDataRow("conductivity") = DataValue(intCondCol).Trim()
                                End If

                                If intTurbCol >= 0 Then
                                    newDataRow("turbidity") = DataValue(intTurbCol).Trim()
                                End If

                            End If

                            C = C + 1

                        End While

                        currTable.Rows.Add(newDataRow)
                    End If


                Loop


                sr.Close()
            End If

        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            SyreRa.Common.Message.Show(ex)
            bResult = False
        End Try

        currTable.FinalizeLoad()

        Return bResult
    End Function

#End Region
#Region "In-Situ_MS5"
    ''' <summary>
    ''' Skips everything up to and including the first line containing "mmHg" plus one more line.
    ''' The rest is processed line by line: annotation lines set the location and date used by the
    ''' rows that follow, and every other line becomes a row.
    ''' </summary>
    Private Function LoadMS5(ByVal filename As String, ByVal efd As SyreRa.EDP.EddFormatDefinition) As Boolean
        Dim bResult As Boolean = True

        Dim currTable As SyreRa.EDP.EddTable = efd.Tables("Hydrolab_MS5")
        Dim currLine As String = String.Empty
        Dim PreLine As String = String.Empty
        Dim CurrLocation As String = String.Empty
        Dim pipeserialNumber As String = String.Empty
        Dim Datevalue As String = String.Empty

        Try
            currTable.InitializeLoad()

            If (File.OpenRead(filename).Length > 0) Then
                Dim sr As StreamReader = New StreamReader(File.OpenRead(filename), System.Text.Encoding.Default)
                currTable.Filename = filename
                currTable.FileExtension = Path.GetExtension(filename)

                Dim delimiter As Char() = New Char() {CChar(","), CChar(" ")}
                Dim DataLine As String = String.Empty


                sr.BaseStream.Seek(0, SeekOrigin.Begin)

                Do While sr.Peek >= 0
                    currLine = sr.ReadLine

                    ' If no line contains "mmHg", this loop consumes the whole file and the data
                    ' loop never runs.
                    If currLine.Contains("mmHg") Then
                        Exit Do
                    End If
                Loop
                currLine = sr.ReadLine

                Do While sr.Peek >= 0
                    DataLine = sr.ReadLine

                    ' Collapses doubled commas once, so an empty field between two commas is
                    ' dropped and later fields shift left. Example: "a,,b" becomes "a,b", while
                    ' ",,,," becomes ",,".
                    DataLine = DataLine.Replace(",,", ",")
                    ' "nnotation at" matches with either capitalisation of the first letter. The
                    ' text after the first colon, with trailing commas and spaces trimmed, becomes
                    ' the location for later rows; with no colon, IndexOf gives -1 and the whole
                    ' line is used.
                    If DataLine.Contains("nnotation at") Then

                        Dim index As Integer = DataLine.IndexOf(":"c)
                        pipeserialNumber = DataLine.Substring(index + 1).ToString().TrimEnd(delimiter)
                        ' The reading date is the first six characters left after removing
                        ' "Annotation at ".
                        Datevalue = Left(DataLine.Replace("Annotation at ", "").ToString(), 6)

                    Else
                        Dim newRow As DataRow

                        newRow = currTable.NewRow

                        Dim DataValue() As String = DataLine.Split(CChar(","))
                        Dim j As Integer = UBound(DataValue)
                        Dim C As Integer = 0
                        ' Rows read before any annotation line get an empty sys_loc_code.
                        newRow("sys_loc_code") = pipeserialNumber
                        While C <= j
                            If currTable.Columns(C).ColumnName.ToString.ToUpper = "ERRORS" OrElse currTable.Columns(C).ColumnName.ToString.ToUpper = "LINE" Then
                            Else

                                ' Field C goes to column C+1, so field 0 lands in column 1;
                                ' Reading_Date is rewritten on each pass with the same value.
                                newRow(C + 1) = DataValue(C).Trim
                                newRow("Reading_Date") = Datevalue
                            End If
                            C = C + 1

                        End While
                        ' A row is created for every non-annotation line, but one containing
                        ' "finished" is never added to the table.
                        If Not DataLine.Contains("finished") Then
                            currTable.Rows.Add(newRow)
                        End If
                    End If
                Loop

                sr.Close()
            End If

        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            SyreRa.Common.Message.Show(ex)
            bResult = False
        End Try

        currTable.FinalizeLoad()

        Return bResult
    End Function
#End Region

#Region "In-Situ Rugged SmarTroll"
    ''' <summary>
    ''' Reads the whole file at once and takes the datalogger ID from the second field of the second
    ''' line, so the file needs at least two lines. Data starts two lines after the first line whose
    ''' first field is empty. No InitializeLoad or FinalizeLoad is called, exceptions are not caught
    ''' here, and the result is always True.
    ''' </summary>
    Private Function LoadRST(ByVal filename As String, ByVal efd As SyreRa.EDP.EddFormatDefinition) As Boolean
        Dim results As SyreRa.EDP.EddTable = efd.Tables("RST_DT2011B")
        Dim allTextLines() As String = File.ReadAllLines(filename)
        Dim factoryNum() As String = allTextLines(1).Split(",")

        Dim datalogID As String = factoryNum.Select(Function(field) field).ElementAtOrDefault(1)

        Dim index As Integer = 0
        ' Example: if the first empty-first-field line is at index 5, data starts at index 7. If
        ' no such line exists, index stops at the last line, which is then read as the only data
        ' line.
        While index < allTextLines.Count - 1
            Dim newLine() As String = allTextLines(index).Split(",")
            ' Split always returns at least one element, so an empty line gives an empty first
            ' field and ends the header.
            If newLine.Select(Function(field) field).ElementAtOrDefault(0).Equals(String.Empty) Then
                index += 2
                Exit While
            End If
            index += 1
        End While

        For i As Integer = index To allTextLines.Count - 1
            Dim dataLine() As String = allTextLines(i).Split(",")
            ' Rows.Add() appends a row for every line before the field check, so lines with fewer
            ' than three fields leave blank rows.
            Dim objRow As DataRow = results.Rows.Add()
            Dim data = dataLine.Select(Function(field) field)
            If (data.Count > 2) Then
                objRow("datalogger_id") = datalogID
                ' The first field is converted by GetRSTDate; the second and third fields go to
                ' the pressure and temperature columns unchanged.
                objRow("date") = GetRSTDate(data.ElementAtOrDefault(0))
                objRow("pressure_transducer_a") = data.ElementAtOrDefault(1)
                objRow("pressure_transducer_a_temp") = data.ElementAtOrDefault(2)
            End If
        Next

        Return True
    End Function

#End Region
#Region "QED_MP20"
    ''' <summary>
    ''' Skips the first line as a header, then maps field C of each later line directly to column C,
    ''' skipping columns named ERRORS or LINE. Every line, including blank ones, adds a row.
    ''' </summary>
    Private Function LoadQEDMP20(ByVal filename As String, ByVal efd As SyreRa.EDP.EddFormatDefinition) As Boolean
        Dim bResult As Boolean = True

        Dim currTable As SyreRa.EDP.EddTable = efd.Tables("QED_MP20")
        Dim currLine As String = String.Empty
        Dim StationID As String = String.Empty
        Dim CurrLocation As String = String.Empty
        Dim currDate As String = String.Empty
        Dim pipeserialNumber As String = String.Empty

        Try
            currTable.InitializeLoad()

            If (File.OpenRead(filename).Length > 0) Then
                Dim sr As StreamReader = New StreamReader(File.OpenRead(filename), System.Text.Encoding.Default)
                currTable.Filename = filename
                currTable.FileExtension = Path.GetExtension(filename)

                Dim delimiter As Char() = New Char() {CChar(","), CChar(" ")}
                Dim DataLine As String = String.Empty


                sr.BaseStream.Seek(0, SeekOrigin.Begin)
                ' The header line is discarded without any check of its content.
                sr.ReadLine()


                Do While sr.Peek >= 0

                    Dim lineData As String = sr.ReadLine
                    Dim newRow As DataRow

                    newRow = currTable.NewRow

                    Dim DataValue() As String = lineData.Split(CChar(","))
                    Dim j As Integer = UBound(DataValue)
                    Dim C As Integer = 0

                    While C <= j
                        ' The column lookup is by field position, so a line with more fields than
                        ' the table has columns throws and the load returns False.
                        If currTable.Columns(C).ColumnName.ToString.ToUpper = "ERRORS" OrElse currTable.Columns(C).ColumnName.ToString.ToUpper = "LINE" Then
                        Else

                            newRow(C) = DataValue(C).Trim
                        End If

                        C = C + 1

                    End While
                    currTable.Rows.Add(newRow)

                Loop


                sr.Close()
            End If

        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            SyreRa.Common.Message.Show(ex)
            bResult = False
        End Try

        currTable.FinalizeLoad()

        Return bResult
    End Function
#End Region
#Region "Generic Field Results Load"
    ''' <summary>
    ''' Loads the "GENERICFIELDRESULTS" sheet through ExcelFile.LoadWorkbook, converts its rows to
    ''' SensorData for a receiver tab, and then clears the table. The return value is the workbook
    ''' load result, whether or not any data reached a receiver.
    ''' </summary>
    Private Function LoadGenericFieldResults(ByVal filename As String, ByVal efd As SyreRa.EDP.EddFormatDefinition) As Boolean
        Dim bResult As Boolean = False

        bResult = SyreRa.EDP.IO.ExcelFile.LoadWorkbook(filename, efd, "GENERICFIELDRESULTS")

        If bResult AndAlso efd.Tables.Contains("GENERICFIELDRESULTS") Then
            ' The receiver is the selected tab when it implements IReceiverSensorData; otherwise
            ' the first such tab is used.
            Dim rcvSensorDataReceiver As IReceiverSensorData = TryCast(SyreRa.EDGE.Forms.Main.GetInstance().GetSelectedITabForm(), IReceiverSensorData)
            If (rcvSensorDataReceiver Is Nothing) Then
                rcvSensorDataReceiver = SyreRa.EDGE.Forms.Main.GetInstance().GetTabs().OfType(Of IReceiverSensorData)().FirstOrDefault()
            End If

            If (rcvSensorDataReceiver IsNot Nothing) Then
                Dim etbl As SyreRa.EDP.EddTable = efd.Tables("GENERICFIELDRESULTS")
                ' Probe Manager null during bulkload
                Dim pm As ProbeManager = SyreRa.EDGE.Forms.Main.GetInstance().GetProbeManager()
                Dim prbModel As ProbeModel = Nothing
                If pm IsNot Nothing Then
                    ' GetProbeGroups is called on the ProbeManager type, and only after an
                    ' instance exists; without the "Field Results_Generic" model nothing is
                    ' delivered, but the table is still cleared below.
                    Dim prbGrp As ProbeVendor = ProbeManager.GetProbeGroups().Where(Function(x As ProbeVendor) x.groupName = "Field Results").FirstOrDefault()
                    If prbGrp IsNot Nothing Then
                        Dim prbModels = prbGrp.GetModels(prbGrp.groupPath)
                        prbModel = prbModels.Where(Function(x As ProbeModel) x.modelName = "Field Results_Generic").FirstOrDefault()
                    End If
                End If

                If prbModel IsNot Nothing Then
                    Dim cellsWithDateColumnTimeSeries = New Dictionary(Of Integer, String)
                    Dim cellsWithDateColumnUnits = New Dictionary(Of Integer, String)
                    ' Comment rows with a value in column 1 are gathered here by name.
                    Dim dailySamplingData = New Dictionary(Of String, String)

                    Dim sensorDataRoot = New SensorData()

                    Dim rowCommentTarget As Dictionary(Of Integer, String)
                    ' Rows are handled in table order, so a date or unit comment row applies to
                    ' the data rows after it until another such row replaces the mapping.
                    For Each row As DataRow In etbl.Select()
                        If efd.IsCommentRow(row) Then
                            rowCommentTarget = Nothing
                            ' A comment row whose first cell is the first comment indicator
                            ' followed by "date" (any case) names the parameter of each column;
                            ' one followed by "unit" gives each column's unit.
                            If row.Item(0).ToString().StartsWith(CommentIndicator(0) + "date", StringComparison.CurrentCultureIgnoreCase) Then
                                rowCommentTarget = cellsWithDateColumnTimeSeries
                            ElseIf row.Item(0).ToString().StartsWith(CommentIndicator(0) + "unit", StringComparison.CurrentCultureIgnoreCase) Then
                                rowCommentTarget = cellsWithDateColumnUnits
                            ElseIf Not row.IsNull(1) AndAlso Not String.IsNullOrEmpty(row.Item(1).ToString()) Then
                                ' The key is the first cell without the indicator prefix; for
                                ' duplicate keys the first value is kept.
                                Dim key As String = row.Item(0).ToString().Substring(CommentIndicator(0).Length)
                                If Not dailySamplingData.ContainsKey(key) Then
                                    dailySamplingData.Add(key, row.Item(1).ToString())
                                End If
                            End If
                            If rowCommentTarget IsNot Nothing Then
                                rowCommentTarget.Clear()
                                ' Columns 1 through Count-3 are read, so the last two table
                                ' columns are never used. Example: with 10 columns, indices 1 to
                                ' 7.
                                For indCol As Integer = 1 To etbl.Columns.Count - 3 Step 1
                                    If Not row.IsNull(indCol) AndAlso Not String.IsNullOrEmpty(row.Item(indCol)) Then
                                        rowCommentTarget.Add(indCol, row.Item(indCol).ToString())
                                    End If
                                Next
                            End If
                        ElseIf (cellsWithDateColumnTimeSeries.Count > 0) Then
                            ' DateTime.Now is only a starting value; a row whose first cell does
                            ' not parse in the current culture is skipped.
                            Dim dateValue As DateTime = [DateTime].Now()
                            If [DateTime].TryParse(row.Item(0).ToString(), dateValue) Then
                                Dim sampleDataEntry As New SensorDataEntry(prbModel, dateValue)
                                For Each index As Integer In cellsWithDateColumnTimeSeries.Keys
                                    ' Null cells add no entry, but empty-string cells do; a column
                                    ' without a unit entry is passed with a unit of Nothing.
                                    If Not row.IsNull(index) Then
                                        Dim colUnit As String = Nothing
                                        If cellsWithDateColumnUnits.ContainsKey(index) Then
                                            colUnit = cellsWithDateColumnUnits(index)
                                        End If
                                        sampleDataEntry.AddEntry(cellsWithDateColumnTimeSeries(index), row.Item(index).ToString(), colUnit)
                                    End If
                                Next
                                sensorDataRoot.AddSensorDataEntry(sampleDataEntry)
                            End If
                        End If
                    Next
                    ' All entries built from the sheet are delivered to the receiver in a single
                    ' call.
                    rcvSensorDataReceiver.ReceiveSensorData(sensorDataRoot)
                End If
                ' Rows are cleared and committed so the sheet data is not left in the table after
                ' it has been converted.
                etbl.Rows.Clear()
                etbl.AcceptChanges()
            End If
        End If

        Return bResult
    End Function
#End Region
#Region "Partisol"
    ''' <summary>
    ''' Reads a Partisol CSV directly without loading the EDD table. It finds the header line
    ''' containing "Filter_ID", classifies each header by exact name, and turns every later line
    ''' into a SensorDataEntry dated from the "Start_Date_actual" column and the column after it.
    ''' </summary>
    Private Function LoadPartisol(ByVal filename As String, ByVal efd As SyreRa.EDP.EddFormatDefinition) As Boolean

        Dim bResult As Boolean = False
        Dim sr As StreamReader = Nothing

        Try
            ' Columns with these exact header names become measurement entries, added without a
            ' unit.
            Dim HeaderNamesInTimeSeries = New List(Of String) From {"Average_Flow", "Flow_COV", "Sampled_Volume",
                                                                    "Ambient_Temp_avg", "Ambient_Temp_min", "Ambient_Temp_max",
                                                                    "Filter_Temp_avg", "Filter_Temp_min", "Maximum Barometer",
                                                                    "Filter_Temp_max", "Ambient_Press_avg", "Ambient_Press_min",
                                                                    "Ambient_Press_max", "Delta_Temp", "Date_Max_Temp", "Time_Max_Temp",
                                                                    "Flow_min", "Flow_max", "Valid_Samp_Time", "Ambient_%RH_avg",
                                                                    "Ambient_%RH_min", "Ambient_%RH_max"}

            ' Columns with these exact header names are attached as sample-parameter metadata
            ' rather than measurements.
            Dim SampleParam = New List(Of String) From {"Start_Date", "Start_Time", "Stop_Date_actual", "Stop_Time_act",
                                                        "Total_Sample_time", "Power_fail_time(s)", "Status_Codes"}

            Dim FilterParam As String = "Filter_ID"

            sr = New StreamReader(filename)

            bResult = True

            Dim sampleParametersLine As String = Nothing
            Dim sampleParameters() As String = Nothing
            Dim singleSampleParameters() As String = Nothing
            ' Values are trimmed of surrounding double quotes and spaces before use.
            Dim delimiterChar() As Char = New Char() {CChar(""""), CChar(" ")}

            ' The GENERICFIELDRESULTS table only gates the load here; its rows are not read or
            ' changed.
            If bResult AndAlso efd.Tables.Contains("GENERICFIELDRESULTS") Then
                Dim rcvSensorDataReceiver As IReceiverSensorData = TryCast(SyreRa.EDGE.Forms.Main.GetInstance().GetSelectedITabForm(), IReceiverSensorData)
                If (rcvSensorDataReceiver Is Nothing) Then
                    rcvSensorDataReceiver = CType(SyreRa.EDGE.Forms.Main.GetInstance().GetTabs().OfType(Of IReceiverSensorData)().FirstOrDefault(), IReceiverSensorData)
                End If

                If (rcvSensorDataReceiver IsNot Nothing) Then
                    Dim pm As ProbeManager = SyreRa.EDGE.Forms.Main.GetInstance().GetProbeManager()
                    Dim prbModel As ProbeModel = Nothing
                    If (pm IsNot Nothing) Then
                        Dim prbGrp = ProbeManager.GetProbeGroups().Where(Function(x As ProbeVendor) x.groupName = "Field Results").FirstOrDefault()
                        If (prbGrp IsNot Nothing) Then
                            Dim prbModels = prbGrp.GetModels(prbGrp.groupPath)
                            prbModel = prbModels.Where(Function(x As ProbeModel) x.modelName = "Field Results_Partisol").FirstOrDefault()
                        End If
                    End If
                    If (prbModel IsNot Nothing) Then

                        ' Lines before the header are skipped. Trailing commas are trimmed so no
                        ' empty names trail the header. With no "Filter_ID" line, sampleParameters
                        ' stays Nothing and the loop below throws, which returns False.
                        sampleParametersLine = sr.ReadLine()
                        While (sampleParametersLine IsNot Nothing)
                            If sampleParametersLine.Contains("Filter_ID") Then
                                sampleParametersLine = sampleParametersLine.TrimEnd(CType(",", Char))
                                sampleParameters = sampleParametersLine.Split(CType(",", Char))
                                Exit While
                            End If
                            sampleParametersLine = sr.ReadLine()
                        End While

                        Dim sampleDateIndex As Integer = 0

                        Dim columnsInTimeSeries = New List(Of KeyValuePair(Of String, Integer))
                        Dim columnsInSampleParameters = New List(Of KeyValuePair(Of String, Integer))

                        Dim i = 0
                        ' Determining the indexes of the fist 'remarked' column and the columns for the sampleParameters section
                        Dim filterIdIndex As Integer = 0

                        ' The date index and the filter ID index default to 0 when their headers
                        ' are missing, so field 0 is then used.
                        While (i <= sampleParameters.Length - 1)
                            If sampleParameters(i) = "Start_Date_actual" Then
                                sampleDateIndex = i
                            ElseIf HeaderNamesInTimeSeries.Contains(sampleParameters(i)) Then
                                columnsInTimeSeries.Add(New KeyValuePair(Of String, Integer)(sampleParameters(i), i))
                            ElseIf SampleParam.Contains(sampleParameters(i)) Then
                                columnsInSampleParameters.Add(New KeyValuePair(Of String, Integer)(sampleParameters(i), i))
                            ElseIf sampleParameters(i) = FilterParam Then
                                filterIdIndex = i
                            End If
                            i = i + 1
                        End While

                        Dim sensorDataRoot = New SensorData()

                        sampleParametersLine = sr.ReadLine()
                        While (sampleParametersLine IsNot Nothing)
                            singleSampleParameters = sampleParametersLine.Split(CType(",", Char))
                            If sampleParameters.Count() > 0 Then
                                Dim dateValue As DateTime = DateTime.Now()
                                ' The date and time fields are joined with a space before parsing;
                                ' lines that do not parse are skipped without error.
                                If DateTime.TryParse(singleSampleParameters(sampleDateIndex) & " " & singleSampleParameters(sampleDateIndex + 1), dateValue) Then
                                    Dim sampleDataEntry = New SensorDataEntry(prbModel, dateValue)

                                    ' The filter ID becomes the "custom_field_1" metadata item,
                                    ' with SampleParam False to mark it as not a sample parameter.
                                    singleSampleParameters(filterIdIndex) = singleSampleParameters(filterIdIndex).Trim(delimiterChar)
                                    Dim sampleDataEntryMetaData As SensorDataEntry.SampleMetaData
                                    sampleDataEntryMetaData.Name = "custom_field_1"
                                    sampleDataEntryMetaData.Value = singleSampleParameters(filterIdIndex)
                                    sampleDataEntryMetaData.SampleParam = False
                                    sampleDataEntry.MetaData().Add(sampleDataEntryMetaData)

                                    For Each TimeSeriesName As KeyValuePair(Of String, Integer) In columnsInTimeSeries
                                        ' Each value is trimmed in place in the split array before
                                        ' it is added.
                                        singleSampleParameters(TimeSeriesName.Value) = singleSampleParameters(TimeSeriesName.Value).Trim(delimiterChar)
                                        sampleDataEntry.AddEntry(TimeSeriesName.Key, singleSampleParameters(TimeSeriesName.Value), Nothing)
                                    Next

                                    For Each SampleParamName As KeyValuePair(Of String, Integer) In columnsInSampleParameters
                                        singleSampleParameters(SampleParamName.Value) = singleSampleParameters(SampleParamName.Value).Trim(delimiterChar)
                                        Dim custSampleParamVal As String = singleSampleParameters(SampleParamName.Value)
                                        Dim custsampleDataEntryMetaData As SensorDataEntry.SampleMetaData
                                        custsampleDataEntryMetaData.Name = SampleParamName.Key
                                        custsampleDataEntryMetaData.Value = custSampleParamVal
                                        custsampleDataEntryMetaData.SampleParam = True
                                        sampleDataEntry.MetaData().Add(custsampleDataEntryMetaData)
                                    Next

                                    sensorDataRoot.AddSensorDataEntry(sampleDataEntry)
                                End If
                            End If
                            sampleParametersLine = sr.ReadLine()
                        End While
                        ' All entries are delivered in one call, after the last line has been
                        ' read.
                        rcvSensorDataReceiver.ReceiveSensorData(sensorDataRoot)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception, including an index out of range on a short line, ends the load and
            ' returns False without logging.
            bResult = False
        Finally
            ' The reader is closed on every path, including after an exception.
            If sr IsNot Nothing Then sr.Close()
        End Try

        Return bResult

    End Function
#End Region
#End Region
End Class
