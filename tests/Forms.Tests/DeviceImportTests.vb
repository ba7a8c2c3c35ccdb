Imports System.IO
Imports System.Xml.Linq
Imports System.Windows.Forms
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDGE.Probes
Imports Xunit

' Device files imported through the host window's Import (the handler's Open) into a new EDD of
' a copy of the format, in the host's "EDGE" AppDomain. Logger tabs record the handler's calls.
Public Class DeviceImportTests

    ' A copy of the format folder (named after the test), its sampleid_schema set when one is given.
    Friend Shared Function FormatCopy(name As String, Optional schema As String = Nothing) As String
        Dim d As New DirectoryInfo(Directory.GetCurrentDirectory())
        While Not Directory.Exists(Path.Combine(d.FullName, "003_Forms", "format"))
            d = d.Parent
        End While
        Dim folder As String = Path.Combine(Path.GetTempPath(), "h9-" & name)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
        For Each f As String In Directory.GetFiles(Path.Combine(d.FullName, "003_Forms", "format"))
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        If schema IsNot Nothing Then
            Dim enumFile As String = Path.Combine(folder, "EDGE-enum.xml")
            Dim doc As XDocument = XDocument.Load(enumFile)
            doc.Root.Elements().Single(Function(t) t.Attribute("name").Value = "sampleid_schema").Descendants().Single(Function(x) x.Name.LocalName = "enumeration").SetAttributeValue("value", schema)
            doc.Save(enumFile)
        End If
        Return folder
    End Function

    ' A tab of the host window: told of the import before and after, takes sensor data.
    Private Class LoggerTab
        Inherits SyreRa.EDGE.GenericForms.Forms.TabGenericProxyMulti
        Implements ITabForm, IReceiverSensorData
        Public Shared Calls As New List(Of String)
        Public Received As SensorData

        Public Sub New(main As Main, tabName As String)
            MyBase.New(tabName, SyreRa.EDGE.Data.DataTableProxyMulti.SpmTables.None, tabName)
            main.TabForms.Insert(0, Me)
        End Sub

        Public Sub Before(sender As Object, e As EventArgsEdd) Implements ITabForm.Handler_BeforeEddOpen
            Calls.Add(Name & ":before")
        End Sub

        Public Sub After(sender As Object, e As EventArgsEdd) Implements ITabForm.Handler_AfterEddOpen
            Calls.Add(Name & ":after")
        End Sub

        Public Sub ReceiveSensorData(ByRef data As SensorData) Implements IReceiverSensorData.ReceiveSensorData
            Received = data
        End Sub

        Public Function IsValid(ByRef message As String) As Boolean Implements IReceiverSensorData.IsValidToReceiveSensorData
            Return True
        End Function

        Public Sub Display(ByRef grid As Infragistics.Win.UltraWinGrid.UltraGrid, shown As Boolean) Implements IReceiverSensorData.DisplayData
        End Sub

        Public Sub Merge(ByRef row As DataRow, column As String, value As Object) Implements IReceiverSensorData.MergeData
        End Sub

        Public Sub ReceiveEntries(ByRef entries As List(Of SensorDataEntry)) Implements IReceiverSensorData.ReceiveSensorDataEntry
        End Sub
    End Class

    Private Shared Function NewMain(folder As String) As Main
        Dim main As New Main()
        main.OpenFormat(folder)
        main.NewEdd()
        LoggerTab.Calls.Clear()
        main.GetIntelligentBar().Items.Clear()
        Return main
    End Function

    Private Shared Function DeviceFile(folder As String, name As String, ParamArray lines() As String) As String
        Dim f As String = Path.Combine(folder, name)
        File.WriteAllLines(f, lines)
        Return f
    End Function

    Private Shared Function Cells(table As DataTable, ParamArray columns() As String) As String
        Return String.Join(" ", table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", columns.Select(Function(c) r(c).ToString()))))
    End Function

    ' The wrappers around the host's logger loaders: the logger tab is told before and after, the
    ' rows go to the logger table under a header naming the device (YSI_6920 its own loader).
    <Theory>
    <InlineData("YSI_6920", ".csv", "field_logger_data", "field_logger_data:before field_logger_data:after|10:00,YSI_6920 10:05,YSI_6920")>
    <InlineData("CSI_TOA5", ".dat", "Live_Logger_Data", "Live_Logger_Data:before Live_Logger_Data:after|10:00,CSI_TOA5 10:05,CSI_TOA5")>
    <InlineData("In-Situ_LevelTroll", ".txt", "In-Situ_LevelTroll", "In-Situ_LevelTroll:before In-Situ_LevelTroll:after|10:00, 10:05,")>
    <InlineData("Solinst_Barologger", ".csv", "field_logger_data", "Live_Logger_Data:before Live_Logger_Data:after|10:00,Solinst_Barologger 10:05,Solinst_Barologger")>
    Public Sub LoggerFilesGoToTheLoggerTable(device As String, ext As String, table As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf ImportLogger, String.Join("|", FormatCopy("logger"), device, ext, table)))
    End Sub

    Private Shared Function ImportLogger(arg As String) As String
        Dim a() As String = arg.Split("|"c)
        Dim main As Main = NewMain(a(0))
        For Each tabName In {"field_logger_data", "Live_Logger_Data", "In-Situ_LevelTroll"}
            Dim tab As New LoggerTab(main, tabName)
        Next
        Assert.True(main.Import(DeviceFile(a(0), "logger" & a(2), "sys_loc_code,Date,field1", "MW-1,2024-03-15 10:00,5", "MW-2,2024-03-15 10:05,6"), a(1)))
        Dim header As DataTable = main.Edd.Tables(a(3) & "_Header")
        Return String.Join(" ", LoggerTab.Calls) & "|" & String.Join(" ", main.Edd.Tables(a(3)).Rows.Cast(Of DataRow).Select(Function(r) CDate(r("Date")).ToString("HH:mm") & "," &
            If(header Is Nothing, "", header.Select("header_id = '" & r("header_id").ToString() & "'")(0)("logger").ToString())))
    End Function

    ' Geokon 4500: lines before the header are skipped, columns are found by their caption, the date is
    ' the file's day number (none when it is no number); a file without the logger id column is refused.
    <Fact>
    Public Sub GeokonReadingsFillGeokon4500()
        Assert.Equal("4500-7," & New DateTime(2024, 3, 15, 12, 0, 0).ToString("G") & ",12.6,8123.4,20.1, 4500-7," & New DateTime(2024, 3, 16).ToString("G") & ",12.5,,20, 4500-7,,12.4,,,|False",
                     EdgeDomain.Run(AddressOf ImportGeokon, FormatCopy("geokon")))
    End Sub

    Private Shared Function ImportGeokon(folder As String) As String
        Dim main As Main = NewMain(folder)
        Dim f As String = DeviceFile(folder, "geokon.csv", "Geokon 4500 export", "Data Logger ID,Date and Time,Battery Voltage (V),Pressure Transducer A Digit Reading,Pressure Transducer A Temperature,Pressure Transducer B Digit Reading",
                                     "4500-7,45366.5,12.6,8123.4,20.1,", "4500-7,45367,12.5,n/a,20,", "4500-7,n/a,12.4,,,")
        Assert.True(main.Import(f, "Geokon_4500"))
        Dim noId As String = DeviceFile(folder, "noid.csv", "Date and Time,Battery Voltage", "45366.5,12.6")
        Return Cells(main.Edd.Tables("Geokon_4500"), "datalogger_id", "date", "battery_voltage", "pressure_transducer_a", "pressure_transducer_a_temp", "pressure_transducer_b") &
            "|" & main.Import(noId, "Geokon_4500").ToString()
    End Function

    ' RASS: the "!,1,2" header and the "!,1,3" lines after it become sensor data of the Partisol probe
    ' handed to the tab that takes sensor data: daily values as readings, the filter id and sample
    ' values as metadata.
    <Fact>
    Public Sub RassLinesGoToTheSensorDataTab()
        Assert.Equal("Field Results_Partisol 2024-03-15 10:00 Volume=24.0 Average Flow Rate=16.7 custom_field_1=F123:False Set Start=2024-03-15 09:00:True; " &
                     "Field Results_Partisol 2024-03-16 10:00 Volume=23.5 Average Flow Rate=16.6 custom_field_1=F124:False Set Start=2024-03-16 09:00:True",
                     EdgeDomain.Run(AddressOf ImportRass, FormatCopy("rass")))
    End Sub

    Private Shared Function ImportRass(folder As String) As String
        Dim main As Main = NewMain(folder)
        Dim tab As New LoggerTab(main, "FieldSample_v1")
        Assert.True(main.Import(RassFile(folder), "Field Results_Rass"))
        Return String.Join("; ", tab.Received.Entries.Select(Function(x) x.Model.modelName & " " & x.Time.ToString("yyyy-MM-dd HH:mm") & " " &
            String.Join(" ", x.Readings.Select(Function(r) r.Name & "=" & r.Value).Concat(x.MetaData.Select(Function(m) m.Name & "=" & m.Value & ":" & m.SampleParam)))))
    End Function

    ' A RASS file of two days (the second start time in quotes), the Partisol probe model beside it.
    Private Shared Function RassFile(folder As String) As String
        ProbeManager.ProbesFolder = Path.Combine(folder, "Probes")
        Directory.CreateDirectory(Path.Combine(ProbeManager.ProbesFolder, "Field Results"))
        File.WriteAllText(Path.Combine(ProbeManager.ProbesFolder, "Field Results", "Field Results_Partisol"), "")
        Return DeviceFile(folder, "rass.txt", "!,1,1,""Partisol""", "!,1,2,""Filter ID"",""Actual Start"",""Volume"",""Set Start"",""Average Flow Rate""",
                          "!,1,3,""F123"",2024-03-15 10:00,""24.0"",2024-03-15 09:00,16.7", "!,1,3,""F124"",""2024-03-16 10:00"",""23.5"",2024-03-16 09:00,16.6", "!,1,4,end")
    End Function

    ' RASS imported on the Field Samples tab: its field chemistry adds the readings as field results of
    ' the sample selected in the samples grid.
    <Fact>
    Public Sub RassReadingsBecomeFieldResultsOfTheSelectedSample()
        Assert.Equal("S-2,Volume,24.0,2024-03-15 10:00 S-2,Average Flow Rate,16.7,2024-03-15 10:00 S-2,Volume,23.5,2024-03-16 10:00 S-2,Average Flow Rate,16.6,2024-03-16 10:00",
                     EdgeDomain.Run(AddressOf RassOnTheSelectedSample, FormatCopy("rass-sample")))
    End Sub

    Private Shared Function RassOnTheSelectedSample(folder As String) As String
        Dim main As Main = TabFormsTests.Shown(folder, "TabFieldSamples", "MW-1")
        For Each code In {"S-1", "S-2"}
            TabFormsTests.Command(main, "&Add record")
            main.Edd.Tables("FieldSample_v1").Rows(main.Edd.Tables("FieldSample_v1").Rows.Count - 1)("sys_sample_code") = code
        Next
        TabFormsTests.Cell(TabFormsTests.All(main.Tabs.SelectedTab).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid)().Single(Function(g) g.Name = "gridSamples"), 1, "sys_sample_code")
        Assert.True(main.Import(RassFile(folder), "Field Results_Rass"))
        Return String.Join(" ", main.Edd.Tables("FieldResults_v1").Rows.Cast(Of DataRow).Select(Function(r) r("sys_sample_code") & "," & r("cas_rn") & "," & r("result_value") & "," & CDate(r("result_date")).ToString("yyyy-MM-dd HH:mm")))
    End Function

    ' GA2000: the task is chosen from the EDD's tasks and given to the data rows; a second file's unit
    ' row is merged into the first: new units set, old ones kept where the file has none, both told.
    <Fact>
    Public Sub GA2000RowsTakeTheChosenTaskAndMergeUnits()
        Assert.Equal("#Unit_Row,,ppm,%,% GP-1,T-2,1.2,3.4, GP-2,T-2,0.5,2.2,20.9|New units have been set from new file overriding previously unset units|Some old units have been retained due to new file not having a unit in that position",
                     EdgeDomain.Run(AddressOf ImportGA2000, FormatCopy("ga2000")))
    End Sub

    Private Shared Function ImportGA2000(folder As String) As String
        Dim main As Main = NewMain(folder)
        For Each code In {"T-1", "T-2"}
            Dim task As DataRow = main.Edd.Tables("Task_v1").NewRow()
            task("task_code") = code
            main.Edd.Tables("Task_v1").Rows.Add(task)
        Next
        ' the task dialog: task T-2 is picked
        Dim pick As New Timer With {.Interval = 100}
        AddHandler pick.Tick, Sub()
                                  For Each dlg In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                                      dlg.Controls.OfType(Of ComboBox).Single().Text = "T-2"
                                      dlg.DialogResult = DialogResult.OK
                                  Next
                              End Sub
        pick.Start()
        Assert.True(main.Import(DeviceFile(folder, "ga1.csv", "sys_loc_code,ID,DATE,CH4,CO2,O2", "#Unit_Row,,,%,%,", "GP-1,GP-1,2024-03-15 10:00,1.2,3.4,"), "Landtec_GEM2000_GA2000"))
        Assert.True(main.Import(DeviceFile(folder, "ga2.csv", "sys_loc_code,ID,DATE,CH4,CO2,O2", "#Unit_Row,,,ppm,,%", "GP-2,GP-2,2024-03-15 11:00,0.5,2.2,20.9"), "Landtec_GEM2000_GA2000"))
        pick.Stop()
        Return Cells(main.Edd.Tables("Landtec_GEM2000_GA2000"), "sys_loc_code", "task_code", "CH4", "CO2", "O2") & "|" &
            String.Join("|", main.GetIntelligentBar().Items.Cast(Of String))
    End Function

End Class
