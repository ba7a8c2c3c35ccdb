Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports Xunit

' The 003 tab forms in the host window, driven as a user does: a location chosen, the tab
' selected, the host's Edit commands, the tabs' own buttons, cells and boxes typed into.
Public Class TabFormsTests

    ''' <summary>
    ''' Opens the format, shows the window, adds a Location_v1 row for each code given, selects the
    ''' chooser's first entry and shows the named tab page. DoEvents lets the selection handlers run
    ''' before the caller looks at the tab.
    ''' </summary>
    Friend Shared Function Shown(folder As String, tab As String, ParamArray locations() As String) As Main
        Dim main As Main = Opened(folder)
        main.Show()
        For Each l As String In locations
            FormatInfoTabTests.Add(main, "Location_v1", "sys_loc_code", l)
        Next
        main.LocationChooser.SelectedIndex = 0
        main.Tabs.SelectedTab = main.Tabs.TabPages(tab)
        Application.DoEvents()
        Return main
    End Function

    ''' <summary>
    ''' Depth-first: each control comes before its own descendants. The parent passed in is not part
    ''' of the list.
    ''' </summary>
    Friend Shared Function All(parent As Control) As List(Of Control)
        Dim found As New List(Of Control)
        For Each c As Control In parent.Controls
            found.Add(c)
            found.AddRange(All(c))
        Next
        Return found
    End Function

    Friend Shared Sub Command(main As Main, text As String)
        ' Single throws unless exactly one Edit menu item has this text, including its "&"
        ' mnemonic, e.g. "&Add record".
        main.EditMenu.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = text).PerformClick()
        Application.DoEvents()
    End Sub

    ' Makes the grid's cell of the EDD column current (selecting its row), optionally typing a value.
    Friend Shared Sub Cell(grid As UltraGrid, row As Integer, column As String, Optional typed As Object = Nothing)
        ' The grid is used through a DataGridView variable to reach its Rows and Columns. The
        ' column is found by a name ending in "|" plus the EDD column (e.g. "…|sys_sample_code"),
        ' and Single requires exactly one match.
        Dim view As DataGridView = grid
        grid.CurrentCell = view.Rows(row).Cells(view.Columns.Cast(Of DataGridViewColumn)().Single(Function(c) c.Name.EndsWith("|" & column)).Index)
        ' With no value, only the current cell moves, which selects its row.
        If typed Is Nothing Then Return
        ' BeginEdit(False) opens the editor without selecting its text; the text is then set and
        ' EndEdit commits it, as typing and leaving the cell would.
        grid.BeginEdit(False)
        grid.EditingControl.Text = typed
        grid.EndEdit()
    End Sub

    <Fact>
    Public Sub FieldSampleRowsFollowTheirSample()
        ' Expected parts: the added sample's location; the purge row's location:sample; the purge
        ' sample after S-2 is typed; 2 rows shown; the samples left (S-3); the bottle samples left
        ' (none).
        Assert.Equal("MW-1|MW-1:S-1|S-2|2|S-3|", EdgeDomain.Run(AddressOf FieldSamples, FormatInfoTabTests.CopyFormat("samples")))
    End Sub

    Private Shared Function FieldSamples(folder As String) As String
        Dim main As Main = Shown(folder, "TabFieldSamples", "MW-1")
        Dim form As Control = main.Tabs.SelectedTab
        ' With MW-1 chosen, Add record makes a FieldSample_v1 row for MW-1, which Codes reads
        ' back.
        Command(main, "&Add record")
        Dim result As String = FormatInfoTabTests.Codes(main.Edd.Tables("FieldSample_v1"), "sys_loc_code")
        main.Edd.Tables("FieldSample_v1").Rows(0)("sys_sample_code") = "S-1"
        main.Edd.Tables("FieldSample_v1").Rows(0)("task_code") = "T-1"
        Dim grid As UltraGrid = All(form).OfType(Of UltraGrid)().Single(Function(g) g.Name = "gridSamples")
        Cell(grid, 0, "sys_sample_code")
        ' With the sample's row current, the sub-grid menu's add-row action adds the
        ' WaterLevel_Purge row read below.
        All(form).OfType(Of ToolStrip)().Single(Function(t) t.Name = "UcGridMenu2").Items("GridMenuAction_addRow").PerformClick()
        Dim purge As DataRow = main.Edd.Tables("WaterLevel_Purge").Rows(0)
        result &= "|" & purge("sys_loc_code") & ":" & purge("sys_sample_code")
        ' a code typed into the sample is carried to its water level/purge row
        Cell(grid, 0, "sys_sample_code", "S-2")
        result &= "|" & purge("sys_sample_code")
        ' the grid shows both samples; deleting one removes it and its bottle rows, the other is chosen then
        FormatInfoTabTests.Add(main, "ContractMagSPM_Bottles", "sys_sample_code", "S-2", "chain_of_custody", "C-1")
        Command(main, "&Add record")
        main.Edd.Tables("FieldSample_v1").Rows(1)("sys_sample_code") = "S-3"
        ' DisplayedRowCount(False) counts only rows shown in full.
        result &= "|" & DirectCast(grid, DataGridView).DisplayedRowCount(False)
        Cell(grid, 0, "sys_loc_code")
        ' Row 0 holds S-2 at this point; deleting it leaves S-3, whose row the next Cell call
        ' makes current.
        Command(main, "&Delete record")
        Cell(grid, 0, "sys_sample_code")
        Return result & "|" & FormatInfoTabTests.Codes(main.Edd.Tables("FieldSample_v1"), "sys_sample_code") & "|" & FormatInfoTabTests.Codes(main.Edd.Tables("ContractMagSPM_Bottles"), "sys_sample_code")
    End Function

    <Fact>
    Public Sub InspectionActivitiesOfTheChosenType()
        ' Expected parts: the added row (MW-1:GAUGING); 2 rows listed (MW-1 and MW-2; MW-3 is
        ' WELL_INSPECTION); MW-2 as the only gauging row left after the delete; and the lite
        ' export's one table holding MW-2.
        Assert.Equal("MW-1:GAUGING|2|MW-2|TabInspection.LocationParameter_v1:MW-2", EdgeDomain.Run(AddressOf Inspection, FormatInfoTabTests.CopyFormat("inspection")))
    End Sub

    Private Shared Function Inspection(folder As String) As String
        Dim main As Main = Shown(folder, "TabInspection", "MW-1")
        Dim form As Control = main.Tabs.SelectedTab
        ' Choosing GAUGING before Add record gives the new row that activity type.
        All(form).OfType(Of Infragistics.Win.UltraWinEditors.UltraComboEditor)().Single(Function(c) c.Name = "ddlActivityType").Value = "GAUGING"
        Command(main, "&Add record")
        Dim added As DataRow = main.Edd.Tables("LocationParameter_v1").Rows(0)
        Dim result As String = added("sys_loc_code") & ":" & added("activity_type")
        FormatInfoTabTests.Add(main, "LocationParameter_v1", "sys_loc_code", "MW-2", "activity_type", "GAUGING")
        FormatInfoTabTests.Add(main, "LocationParameter_v1", "sys_loc_code", "MW-3", "activity_type", "WELL_INSPECTION")
        ' Single requires the inspection tab to hold exactly one grid.
        Dim grid As UltraGrid = All(form).OfType(Of UltraGrid)().Single()
        ' the grid lists the gauging activities only; the first is deleted
        Dim listed As Integer = DirectCast(grid, DataGridView).Rows.Count
        Cell(grid, 0, "sys_loc_code")
        Command(main, "&Delete record")
        ' lite export takes the tab's activities
        Return result & "|" & listed & "|" & String.Join(",", main.Edd.Tables("LocationParameter_v1").Select("activity_type = 'GAUGING'").Select(Function(r) r("sys_loc_code"))) & "|" & LiteExport(main)
    End Function

    ' Tools > Lite export, then "Add to export" of the selected tab's lite toolbar: the tables of the
    ' export file, each "table:<sample or location codes of its rows>".
    Private Shared Function LiteExport(main As Main) As String
        ' The command is clicked again below, once the export file has been read.
        main.LiteCommand.PerformClick()
        ' Only visible tool strips are searched, and Single requires exactly one "Add to export"
        ' item among them.
        All(main.Tabs.SelectedTab).OfType(Of ToolStrip)().Where(Function(t) t.Visible).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Text = "Add to export").PerformClick()
        Dim export As New DataSet()
        export.ReadXml(main.Lite.File)
        main.LiteCommand.PerformClick()
        ' Each table becomes its name, a colon, and the codes of its rows: sys_sample_code when
        ' the table has that column, else sys_loc_code. Codes are joined by "," and tables by ";",
        ' e.g. "TabFieldSamples.FieldSample_v1:S-1".
        Return String.Join(";", export.Tables.Cast(Of DataTable)().Select(Function(t) t.TableName & ":" & String.Join(",", t.Select().Select(Function(r) r(If(t.Columns.Contains("sys_sample_code"), "sys_sample_code", "sys_loc_code"))))))
    End Function

    ' A layout toggle of the field samples tab is kept for the format's tab (a new window shows
    ' the tab as it was left); the lite export takes the samples and the field results of the shown
    ' samples, not the water level/purge rows of the hidden sub-tab.
    <Fact>
    Public Sub FieldSamplesLayoutIsKeptAndLiteExportTakesTheShownParts()
        ' Both windows list the same sub-tabs, so the toggle made in the first was kept for the
        ' second. The export holds only S-1 rows: the S-9 result and the WaterLevel_Purge row are
        ' not in it.
        Assert.Equal("Field Results,COC,Containers|Field Results,COC,Containers|TabFieldSamples.FieldSample_v1:S-1;TabFieldSamples.FieldResults_v1:S-1",
                     EdgeDomain.Run(AddressOf LayoutAndLite, FormatInfoTabTests.CopyFormat("layout")))
    End Sub

    Private Shared Function LayoutAndLite(folder As String) As String
        Dim result As String = ""
        ' In the first pass the toggle is clicked and the window closed; the second pass opens a
        ' new Main on the same format folder to see the kept layout.
        For Each again As Boolean In {False, True}
            Dim main As New Main()
            main.Show()
            main.OpenFormat(folder)
            main.NewEdd()
            main.Tabs.SelectedTab = main.Tabs.TabPages("TabFieldSamples")
            Application.RaiseIdle(EventArgs.Empty) ' the ribbon shows its tools when the window is idle
            Dim form As Control = main.Tabs.SelectedTab
            Dim showWL As ToolStripItem = All(form).OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Text = "Show water levels")
            If Not again Then showWL.PerformClick()
            ' The sub-tab captions are read after the toggle in the first window and without it in
            ' the second.
            result &= String.Join(",", All(form).OfType(Of Infragistics.Win.UltraWinTabControl.UltraTabControl)().Single().TabPages.Cast(Of TabPage)().Select(Function(p) p.Text)) & "|"
            If Not again Then main.Close() : Continue For
            FormatInfoTabTests.Add(main, "Location_v1", "sys_loc_code", "MW-1")
            main.LocationChooser.SelectedIndex = 0
            Command(main, "&Add record")
            main.Edd.Tables("FieldSample_v1").Rows(0)("sys_sample_code") = "S-1"
            FormatInfoTabTests.Add(main, "FieldResults_v1", "sys_sample_code", "S-1")
            ' S-9 has no FieldSample_v1 row, so its result is not a result of a shown sample.
            FormatInfoTabTests.Add(main, "FieldResults_v1", "sys_sample_code", "S-9")
            FormatInfoTabTests.Add(main, "WaterLevel_Purge", "sys_sample_code", "S-1", "sys_loc_code", "MW-1")
            ' Making the S-1 row current selects the sample whose results the export takes.
            Cell(All(form).OfType(Of UltraGrid)().Single(Function(g) g.Name = "gridSamples"), 0, "sys_sample_code")
            result &= LiteExport(main)
            showWL.PerformClick() ' left as it was
        Next
        Return result
    End Function

    <Fact>
    Public Sub WellDiagramWritesARowPerSegment()
        ' Expected parts: Well_v1 holds MW-1; its two segments; an empty top of screen for MW-2;
        ' 10 again for MW-1; the two messages asked; and the segments unchanged after Pastes.
        Assert.Equal("MW-1|PROTECTIVE_COVER:2-0/,SCREEN:10-20/0.02||10|The well data was copied.,Select a location.|PROTECTIVE_COVER:2-0/,SCREEN:10-20/0.02", EdgeDomain.Run(AddressOf Well, FormatInfoTabTests.CopyFormat("well")))
    End Sub

    Private Shared Function Well(folder As String) As String
        Dim main As Main = Shown(folder, "TabWellConstruction", "MW-1", "MW-2")
        Dim form As Control = main.Tabs.SelectedTab
        Application.DoEvents()
        ' First takes the first "Add" tool, as the tab's tool strips may hold more than one.
        All(form).OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)()).First(Function(i) i.Text = "Add").PerformClick()
        Dim diagram As Global.Forms.ucWellConstruction = All(form).OfType(Of Global.Forms.ucWellConstruction)().Single()
        ' The typed depths become segment rows: top of cover 2 gives PROTECTIVE_COVER 2-0 with no
        ' slot size, and screen 10 to 20 with slot 0.02 gives SCREEN 10-20/0.02.
        diagram.txtTopOfCover.Text = "2"
        diagram.txtTopOfScreen.Text = "10"
        diagram.txtBottomOfScreen.Text = "20"
        diagram.txtScreenSlotSize.Text = "0.02"
        ' A function, so each call reads the table again. Rows are sorted by segment_type and
        ' written as "type:start-end/slot".
        Dim segments As Func(Of String) = Function() String.Join(",", main.Edd.Tables("WellConstruction_v1").Select("", "segment_type").Select(Function(r) r("segment_type") & ":" & r("start_depth") & "-" & r("end_depth") & "/" & r("slot_size")))
        Dim result As String = FormatInfoTabTests.Codes(main.Edd.Tables("Well_v1"), "sys_loc_code") & "|" & segments()
        ' the diagram shows the chosen location's segments
        main.LocationChooser.SelectedIndices.Clear()
        main.LocationChooser.SelectedIndex = 1
        result &= "|" & diagram.txtTopOfScreen.Text
        main.LocationChooser.SelectedIndices.Clear()
        main.LocationChooser.SelectedIndex = 0
        result &= "|" & diagram.txtTopOfScreen.Text
        ' the well copied, then Paste with no location chosen: a location is asked for, nothing is pasted
        Dim asked As New List(Of String)
        ' Records and closes each message box in turn, so both the copy confirmation and the
        ' request for a location are caught, in the order shown.
        Dim answer As New Timer With {.Interval = 50}
        AddHandler answer.Tick, Sub()
                                    Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                    If box Is Nothing Then Return
                                    asked.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                                    box.Close()
                                End Sub
        answer.Start()
        Dim tools As List(Of ToolStripItem) = All(form).OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)()).ToList()
        tools.First(Function(i) i.Text = "Copy").PerformClick()
        ' With no location chosen, Pastes has no target, so it asks for one and the segments stay
        ' as they were.
        main.LocationChooser.SelectedIndices.Clear()
        tools.First(Function(i) i.Text = "Pastes").PerformClick()
        answer.Stop()
        Return result & "|" & String.Join(",", asked) & "|" & segments()
    End Function

    ' The default depth unit (of the format's length units) goes into the segment rows typed
    ' after it; the ribbon's Print previews the diagram with its signatures; Tools > Snapshot writes
    ' an image of them.
    <Fact>
    Public Sub WellDiagramDefaultUnitPrintAndSnapshot()
        ' Expected parts: the unit list; m written into the new segment's depth_unit; a preview of
        ' printPanel with one page; and a snapshot named after the tab and location, the same size
        ' as printPanel.
        Assert.Equal("ft,m,in,cm|m|printPanel 1|TabWellConstruction_MW-1.png True", EdgeDomain.Run(AddressOf WellUnitPrintSnapshot, FormatInfoTabTests.CopyFormat("wellprint")))
    End Sub

    Private Shared Function WellUnitPrintSnapshot(folder As String) As String
        Dim main As Main = Shown(folder, "TabWellConstruction", "MW-1")
        Dim form As Control = main.Tabs.SelectedTab
        Dim diagram As Global.Forms.ucWellConstruction = All(form).OfType(Of Global.Forms.ucWellConstruction)().Single()
        ' DataValue of each unit item, in list order.
        Dim result As String = String.Join(",", diagram.cbDefaultUnitDepth.Items.Select(Function(i) i.DataValue))
        diagram.cbDefaultUnitDepth.Value = "m"
        Dim tools As List(Of ToolStripItem) = All(form).OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)()).ToList()
        tools.First(Function(i) i.Text = "Add").PerformClick()
        diagram.txtTopOfCover.Text = "2"
        result &= "|" & main.Edd.Tables("WellConstruction_v1").Rows(0)("depth_unit").ToString()
        diagram.cbDefaultUnitDepth.Value = Nothing ' left as it was
        Dim preview As New Timer With {.Interval = 50}
        AddHandler preview.Tick, Sub()
                                     ' The timer stops itself on finding the preview, so the
                                     ' result is added to only once.
                                     Dim dialog As Infragistics.Win.Printing.UltraPrintPreviewDialog = Application.OpenForms.OfType(Of Infragistics.Win.Printing.UltraPrintPreviewDialog)().FirstOrDefault()
                                     If dialog Is Nothing Then Return
                                     preview.Stop()
                                     ' DirectCast requires the previewed document to be a
                                     ' ucEDGEPrintDocument; its Control is the printed control.
                                     result &= "|" & DirectCast(dialog.Document, ucEDGEPrintDocument).Control.Name & " " & dialog.Pages.Count
                                     dialog.Close()
                                 End Sub
        preview.Start()
        tools.First(Function(i) i.Text = "Prints").PerformClick()
        ' Single requires exactly one snapshot to be written into the temp folder.
        Dim snapshot As String = main.SaveSnapshots(IO.Path.GetTempPath()).Single()
        ' Disposing the image at the end of Using releases the file it was loaded from.
        Using image As Drawing.Image = Drawing.Image.FromFile(snapshot)
            Return result & "|" & IO.Path.GetFileName(snapshot) & " " & (image.Size = All(form).Single(Function(c) c.Name = "printPanel").Size).ToString()
        End Using
    End Function

    ' The well tab's Files tool attaches the file the user picks to the shown location (a Files_v1 row).
    <Fact>
    Public Sub WellTabAttachesAFileToTheLocation()
        Assert.Equal("photo.jpg:Location_v1:MW-1", EdgeDomain.Run(AddressOf Attach, FormatInfoTabTests.CopyFormat("attach")))
    End Sub

    Private Shared Function Attach(folder As String) As String
        Dim main As Main = Shown(folder, "TabWellConstruction", "MW-1")
        Dim answer As New Timer With {.Interval = 50}
        ' Once the open dialog appears, the full path of photo.jpg goes into its editable combo
        ' box and Open is clicked, as a user picks a file.
        AddHandler answer.Tick, Sub()
                                    Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "DialogForm")
                                    If dialog Is Nothing Then Return
                                    answer.Stop()
                                    All(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = IO.Path.Combine(folder, "photo.jpg")
                                    All(dialog).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                                End Sub
        ' An empty photo.jpg is made, so the file picked in the dialog exists.
        IO.File.WriteAllText(IO.Path.Combine(folder, "photo.jpg"), "")
        answer.Start()
        All(main.Tabs.SelectedTab).OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)()).First(Function(i) i.Text = "Files").PerformClick()
        ' Each Files_v1 row is written as "file_name:place_type:place_code".
        Return String.Join(",", main.Edd.Tables("Files_v1").Select().Select(Function(r) r("file_name") & ":" & r("place_type") & ":" & r("place_code")))
    End Function

    ' An EDD made elsewhere (rows without row ids, a comment row) opens with no tab error; its
    ' rows get row ids and the comment row is no location.
    <Fact>
    Public Sub AnEddWithoutRowIdsOpens()
        ' Expected parts: no intelligent-bar line containing EddOpen; only MW-1 in the chooser;
        ' and True for a row id filled in on the field sample.
        Assert.Equal("|MW-1|True", EdgeDomain.Run(AddressOf OpenedElsewhere, FormatInfoTabTests.CopyFormat("rowids")))
    End Sub

    Private Shared Function OpenedElsewhere(folder As String) As String
        Dim file As String = IO.Path.Combine(folder, "elsewhere.xml")
        ' The first location's code starts with "#", the comment row; none of the rows carries an
        ' EDGE_rowID.
        IO.File.WriteAllText(file, "<EDGE><Location_v1><sys_loc_code>#comment</sys_loc_code></Location_v1><Location_v1><sys_loc_code>MW-1</sys_loc_code></Location_v1>" &
                             "<FieldSample_v1><sys_sample_code>S1</sys_sample_code><sys_loc_code>MW-1</sys_loc_code></FieldSample_v1></EDGE>")
        Dim main As Main = Opened(folder)
        main.Show()
        main.OpenEdd(file)
        ' Not applies to IsNull alone, so the last part is True when the first field sample has an
        ' EDGE_rowID value.
        Return String.Join(",", main.GetIntelligentBar().Items.Cast(Of String)().Where(Function(l) l.Contains("EddOpen"))) & "|" &
            String.Join(",", main.LocationChooser.Items.Cast(Of Object)()) & "|" & Not main.Edd.Tables("FieldSample_v1").Rows(0).IsNull("EDGE_rowID")
    End Function

End Class
