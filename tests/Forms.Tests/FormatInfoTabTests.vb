Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports Xunit

' The format's FormatInfo as the host window joins it (a copy of the format folder opened
' in the host's "EDGE" AppDomain, a new EDD with rows typed in).
Public Class FormatInfoTabTests

    ''' <summary>
    ''' The copy goes to the temp folder hjobs-v10-&lt;name&gt;, and its files are overwritten on
    ''' each run. With no setting, an empty array leaves EDGE-enum.xml as copied; otherwise the
    ''' simpleType of that name is replaced by one enumeration of the value.
    ''' </summary>
    Friend Shared Function CopyFormat(name As String, Optional setting As String = Nothing, Optional value As String = Nothing) As String
        Return HandlerEdd.Format("v10-" & name, If(setting Is Nothing, {}, {setting & "=" & value}))
    End Function

    ' Adds a row to the table (column, value, column, value ...).
    Friend Shared Function Add(main As Main, table As String, ParamArray values() As Object) As DataRow
        ' Passed straight to Typed, so pairs read column, value unless the first value holds "=".
        ' String key columns start as empty text before the row is added.
        Return Typed(main.Edd.Tables(table), values)
    End Function

    ''' <summary>
    ''' Select() with no filter returns every row of the table, and DBNull cells become empty
    ''' entries between the commas.
    ''' </summary>
    Friend Shared Function Codes(table As DataTable, column As String) As String
        Return String.Join(",", table.Select().Select(Function(r) r(column).ToString()))
    End Function

    <Fact>
    Public Sub TabsOfTheFormatMadeByName()
        Assert.Equal("Home,Location|Forms.TabFieldSamples|Forms.TabInspection|Forms.TabWellConstruction|Sample matrix code|param_value|Injection depth|master|Location_v1|sys_loc_code|<none>",
                     EdgeDomain.Run(AddressOf Tabs, CopyFormat("tabs")))
    End Sub

    Private Shared Function Tabs(folder As String) As String
        Dim main As Main = Opened(folder)
        Dim fi As FormatInfo = DirectCast(main.Format.FormatInfo, FormatInfo)
        ' Single throws unless exactly one tab form has the name, so a missing or doubled tab
        ' fails here.
        Dim tab As Func(Of String, ITabForm) = Function(n) main.TabForms.Single(Function(t) t.Name = n)
        ' Generic grid columns are named "master|Table|column", which the caption lookups below
        ' rely on.
        Dim proxy As Func(Of String, SyreRa.EDGE.Data.DataTableProxyMulti) = Function(n) DirectCast(tab(n), GenericForms.Forms.TabGenericProxyMulti).GetProxy
        ' the generic tab of the "field" table Location_v1 shows the table's columns
        Dim location As DataTable = proxy("Location")
        Return String.Join("|", {main.Tabs.TabPages(0).Name & "," & main.Tabs.TabPages(1).Name, tab("TabFieldSamples").GetType().FullName, tab("TabInspection").GetType().FullName, tab("TabWellConstruction").GetType().FullName,
                                  proxy("Species Sample").Columns("master|SpeciesSample|sample_matrix_code").Caption, proxy("Drill Parameter").Columns("master|DrillParameter|param_value").Caption,
                                  proxy("Injection Process Data").Columns("master|Injection_Pumping|injection_depth").Caption, location.Columns(1).ColumnName,
                                  If(fi.CanCreateITabForm("Unknown"), "made", If(fi.CreateITabForm("Unknown"), "<none>"))})
    End Function

    <Fact>
    Public Sub TasksOfTheEddSortedOnceEach()
        Assert.Equal("T-1,T-2|T-1,T-2,T-3", EdgeDomain.Run(AddressOf TaskCodes, CopyFormat("tasks")))
    End Sub

    Private Shared Function TaskCodes(folder As String) As String
        Dim main As Main = Opened(folder)
        ' The "#comment" code, the repeated T-2 and the row without a code are all absent from the
        ' expected lists, which are sorted with each code once.
        Add(main, "Task_v1", "task_code", "#comment")
        Add(main, "Task_v1", "task_code", "T-2")
        Add(main, "Task_v1", "task_code", "T-1")
        Add(main, "Task_v1", "task_code", "T-2")
        Add(main, "Task_v1", "contact", "no code")
        ' Scheduled codes are expected only from GetTasks(True), merged into the same sorted list.
        ' The DBNull one adds nothing.
        Add(main, "TaskSPM_v1", "scheduled_task_code", "T-3")
        Add(main, "TaskSPM_v1", "scheduled_task_code", "T-1")
        Add(main, "TaskSPM_v1", "scheduled_task_code", DBNull.Value)
        Dim fi As FormatInfoEQEDD = main.Format.FormatInfo
        Return String.Join(",", fi.GetTasks(False)) & "|" & String.Join(",", fi.GetTasks(True))
    End Function

    <Fact>
    Public Sub FilesAttachedToARowAndSpecimensOfASample()
        ' Only the MW-1 file comes back, and only S-1a: it shares both Parent_Smpl_No and depth
        ' 2.5 with sample S-1, while S-1b at depth 4.0 does not.
        Assert.Equal("Location_v1:MW-1:photo.jpg|S-1a", EdgeDomain.Run(AddressOf FilesAndSpecimens, CopyFormat("files")))
    End Sub

    Private Shared Function FilesAndSpecimens(folder As String) As String
        Dim main As Main = Opened(folder)
        Dim fi As FormatInfo = DirectCast(main.Format.FormatInfo, FormatInfo)
        Dim loc As DataRow = Add(main, "Location_v1", "sys_loc_code", "MW-1")
        Dim other As DataRow = Add(main, "Location_v1", "sys_loc_code", "MW-2")
        ' AddFileRow returns the new file row, whose file name column is named by
        ' GetColumnFileName.
        fi.AddFileRow(loc, Nothing)(fi.GetColumnFileName()) = "photo.jpg"
        fi.AddFileRow(other, Nothing)(fi.GetColumnFileName()) = "other.jpg"
        Dim files As String = String.Join(",", fi.GetFileRows(loc, Nothing).Select(Function(r) r("place_type") & ":" & r("place_code") & ":" & r("file_name")))
        ' the geo sample tab shows the specimens of the sample chosen in its sample grid
        main.Show()
        Add(main, fi.GetTableGeoSample(), "Smpl_No", "S-0", "Parent_Smpl_No", "S-0", "depth", 1.0)
        Add(main, fi.GetTableGeoSample(), "Smpl_No", "S-1", "Parent_Smpl_No", "S-1", "depth", 2.5)
        Add(main, fi.GetTableGeoSampleSpecimen(), "Smpl_No", "S-0a", "Parent_Smpl_No", "S-0", "depth", 1.0)
        Add(main, fi.GetTableGeoSampleSpecimen(), "Smpl_No", "S-1a", "Parent_Smpl_No", "S-1", "depth", 2.5)
        Add(main, fi.GetTableGeoSampleSpecimen(), "Smpl_No", "S-1b", "Parent_Smpl_No", "S-1", "depth", 4.0)
        main.Tabs.SelectedTab = main.Tabs.TabPages("Geo Sample-Specimen")
        ' DoEvents lets the tab switch and the grids' binding run before their rows are read.
        Application.DoEvents()
        Dim grids As List(Of DataGridView) = Controls(main.Tabs.SelectedTab).OfType(Of DataGridView)().ToList()
        ' Setting CurrentCell to a hidden cell throws, so the first visible cell of the second
        ' sample row, S-1, is chosen. The second grid then follows that sample.
        grids(0).CurrentCell = grids(0).Rows(1).Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
        Return files & "|" & String.Join(",", grids(1).Rows.Cast(Of DataGridViewRow)().Select(Function(r) DirectCast(r.DataBoundItem, DataRowView)("master|Specimen_Field_geo|Smpl_No")))
    End Function

    ' In the lithology tab's grid a depth typed over carries to the location's rows of that depth
    ' (lithology and components); the classification cell of a row without a depth asks for one.
    <Fact>
    Public Sub LithologyGridCarriesDepthEditsAndAsksForADepth()
        ' Typing 6 over the first row's depth 5 carries to the other lithology row at 5 and to the
        ' component at 5; the component at 7 keeps its depth. The row without a depth stays out of
        ' the list, and its classification stays empty.
        Assert.Equal("6,6,6,7|Enter the starting depth first.|", EdgeDomain.Run(AddressOf Lithology, CopyFormat("litho")))
    End Sub

    Private Shared Function Lithology(folder As String) As String
        Dim main As Main = Opened(folder)
        main.Show()
        Add(main, "Lithology_field_geo", "sys_loc_code", "B-1", "Depth", 5)
        Add(main, "Lithology_field_geo", "sys_loc_code", "B-1", "Depth", 5)
        Dim noDepth As DataRow = Add(main, "Lithology_field_geo", "sys_loc_code", "B-1")
        Add(main, "Lithology_component_geo", "sys_loc_code", "B-1", "depth", 5)
        Add(main, "Lithology_component_geo", "sys_loc_code", "B-1", "depth", 7)
        main.Tabs.SelectedTab = main.Tabs.TabPages("Lithology Field")
        Application.DoEvents()
        Dim grid As DataGridView = Controls(main.Tabs.SelectedTab).OfType(Of DataGridView)().Single()
        ' Grid column names carry a table prefix, so a column is found by its name ending in "|"
        ' plus the column.
        Dim column As Func(Of String, Integer) = Function(c) grid.Columns.Cast(Of DataGridViewColumn)().Single(Function(g) g.Name.EndsWith("|" & c)).Index
        grid.CurrentCell = grid.Rows(0).Cells(column("Depth"))
        grid.BeginEdit(False)
        grid.EditingControl.Text = "6"
        grid.EndEdit()
        ' DataTable column names match case-insensitively, so "depth" finds the Depth column of
        ' Lithology_field_geo. Field rows are listed before component rows.
        Dim depths As String = String.Join(",", {"Lithology_field_geo", "Lithology_component_geo"}.SelectMany(Function(t) main.Edd.Tables(t).Select("depth IS NOT NULL")).Select(Function(r) r("depth")))
        Dim asked As String = ""
        ' The question box is modal and blocks the BeginEdit call. A Windows Forms timer keeps
        ' ticking inside the box's message loop, so it polls every 50 ms, reads the box's private
        ' msgbox_text by reflection and closes the box.
        Dim answer As New Timer With {.Interval = 50}
        AddHandler answer.Tick, Sub()
                                    Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                    If box Is Nothing Then Return
                                    ' Stopping at the first box found keeps a later tick from
                                    ' handling another box.
                                    answer.Stop()
                                    asked = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                    box.Close()
                                End Sub
        answer.Start()
        ' Starting an edit on the Classifications cell of the depthless row is what raises the
        ' question.
        grid.CurrentCell = grid.Rows(2).Cells(column("Classifications"))
        grid.BeginEdit(False)
        Return depths & "|" & asked & "|" & noDepth("Classifications").ToString()
    End Function

    <Fact>
    Public Sub CocIdFromTheFormatsTemplate()
        ' The location is given in lower case and is expected upper-cased in the filled template.
        Assert.Equal("MW-1-LABX", EdgeDomain.Run(AddressOf CocId, CopyFormat("cocid", "cocid_generation", "{LOC}-{LAB}")))
    End Sub

    Private Shared Function CocId(folder As String) As String
        Dim main As Main = Opened(folder)
        Return DirectCast(main.Format.FormatInfo, IFormatInfoCOCGeneration).GenerateCOCId("mw-1", "LABX", "")
    End Function

    ' The sign-and-submit dialog answered as a user would (choice, ticked entry, OK); the kept
    ' samples, locations, COCs, tasks, SPM tasks and species samples: a task keeps its samples and all
    ' COCs; a COC keeps its samples with their locations and tasks and drops the other tables; a
    ' location keeps its rows, empties tables without a location and drops the SPM/COC tables.
    <Theory>
    <InlineData("Tasks", "T-1", "S1|MW-1,MW-2|C-1,C-2|T-1|-|")>
    <InlineData("COCs", "C-2", "S2|MW-2|C-2|T-2|-|-")>
    <InlineData("Locations", "MW-1", "S1|MW-1|-||-|")>
    <InlineData("COCs", "C-2|typed", "S2|mw-2|C-2|t-2|-|-")>
    Public Sub SignAndSubmitKeepsTheChosenData(choice As String, ticked As String, expected As String)
        ' The argument is "folder|choice|ticked". In the last case, ticked "C-2|typed" splits into
        ' a fourth part, which switches Prepare to the typed EDD.
        Assert.Equal(expected, EdgeDomain.Run(AddressOf Prepare, CopyFormat("sign") & "|" & choice & "|" & ticked))
    End Sub

    Private Shared Function Prepare(arg As String) As String
        Dim a() As String = arg.Split("|"c)
        Dim main As Main = Opened(a(0))
        ' "typed": an EDD typed in the program, without comment lines, MW-2 and T-2 typed in lower case
        Dim typed As Boolean = a.Length > 3
        Dim loc2 As String = If(typed, "mw-2", "MW-2"), task2 As String = If(typed, "t-2", "T-2")
        ' the first row of each table is the EDD's comment line
        For Each t As String In If(typed, New String() {}, {"FieldSample_v1", "Location_v1", "COC_v1", "SampleCOCSPM_v1", "Task_v1", "FieldResults_v1", "Files_v1", "ContractMagSPM_Bottles"})
            ' These rows go in through NewRow and Rows.Add rather than Typed, so no key is preset
            ' to empty text; only the first cell gets "#".
            Dim c As DataRow = main.Edd.Tables(t).NewRow()
            c(0) = "#"
            main.Edd.Tables(t).Rows.Add(c)
        Next
        Add(main, "Task_v1", "task_code", "T-1")
        Add(main, "Task_v1", "task_code", task2)
        Add(main, "Location_v1", "sys_loc_code", "MW-1")
        Add(main, "Location_v1", "sys_loc_code", loc2)
        Add(main, "FieldSample_v1", "sys_sample_code", "S1", "sys_loc_code", "MW-1", "task_code", "T-1")
        Add(main, "FieldSample_v1", "sys_sample_code", "S2", "sys_loc_code", loc2, "task_code", task2)
        Add(main, "COC_v1", "chain_of_custody", "C-1")
        Add(main, "COC_v1", "chain_of_custody", "C-2")
        Add(main, "SampleCOCSPM_v1", "chain_of_custody", "C-1", "sys_sample_code", "S1")
        Add(main, "SampleCOCSPM_v1", "chain_of_custody", "C-2", "sys_sample_code", "S2")
        Dim answer As New Timer With {.Interval = 50}
        AddHandler answer.Tick, Sub()
                                    Dim dialog As Form = Application.OpenForms.OfType(Of SignSubmitPrepare)().FirstOrDefault()
                                    If dialog Is Nothing Then Return
                                    answer.Stop()
                                    Dim all As List(Of Control) = Controls(dialog)
                                    ' The radio button whose text equals the choice is picked;
                                    ' Single throws if the dialog lacks one.
                                    all.OfType(Of RadioButton)().Single(Function(r) r.Text = a(1)).Checked = True
                                    Dim list As CheckedListBox = all.OfType(Of CheckedListBox)().Single()
                                    ' FindIndex gives -1 when no entry reads the ticked value, and
                                    ' SetItemChecked then throws.
                                    list.SetItemChecked(list.Items.Cast(Of Object)().ToList().FindIndex(Function(i) i.ToString() = a(2)), True)
                                    ' Setting DialogResult on the modal dialog closes it, which
                                    ' lets PrepareForSignAndSubmit go on.
                                    dialog.DialogResult = DialogResult.OK
                                End Sub
        answer.Start()
        Dim edd As SyreRa.EDP.EddFormatDefinition = main.Edd
        Dim loadEdp As Boolean
        ' The dialog's answer decides which tables and rows remain in edd. A False result is
        ' reported as "cancelled" in place of the table contents.
        If Not main.Format.FormatInfo.PrepareForSignAndSubmit(edd, loadEdp) Then Return "cancelled"
        ' Each expected part is the kept codes of one table in this order. It is "-" where the
        ' table was removed and empty where the table was kept but emptied.
        Return String.Join("|", {"FieldSample_v1", "Location_v1", "COC_v1", "Task_v1", "TaskSPM_v1", "SpeciesSample"}.Select(Function(t) If(edd.Tables.Contains(t), Live(edd, t), "-")))
    End Function

    ' The kept codes (first column that holds them) of a table, without its comment line ("-": table removed).
    Private Shared Function Live(edd As SyreRa.EDP.EddFormatDefinition, table As String) As String
        ' Candidates are tried in order, so FieldSample_v1 reports sys_sample_code even though it
        ' also has sys_loc_code and task_code. First throws for a kept table that holds none of
        ' them.
        Dim col As String = {"sys_sample_code", "chain_of_custody", "sys_loc_code", "task_code"}.First(Function(c) edd.Tables(table).Columns.Contains(c))
        Return String.Join(",", edd.Tables(table).Select().Where(Function(r) Not edd.IsCommentRow(r)).Select(Function(r) r(col).ToString()))
    End Function

    Friend Shared Function Controls(parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        ' Depth-first: each control is listed before its own children, and the parent itself is
        ' never in the list.
        For Each c As Control In parent.Controls
            all.Add(c)
            all.AddRange(Controls(c))
        Next
        Return all
    End Function

    ' A configurator column lists the choices for its row: the drill events of the row's
    ' location (Drill Parameter), the matrices of the row's species class (Species Sample).
    <Theory>
    <InlineData("Drill Parameter|DrillParameter|sys_loc_code|B-1|drill_event", "E1,E2")>
    <InlineData("Species Sample|SpeciesSample|sample_class|FISH|sample_matrix_code", "WF,FF")>
    <InlineData("Species Sample|SpeciesSample|sample_class|FISH|sample_matrix_code|", "WF,FF|TI,WF,FF,WB")>
    Public Sub ConfiguratorCellListsTheChoicesOfItsRow(cell As String, expected As String)
        ' The argument is "folder|tab page|table|column|value|cell column", plus an optional new
        ' value. The trailing "|" of the last case makes that value empty, which clears the class
        ' and is expected to bring back the full matrix list.
        Assert.Equal(expected, EdgeDomain.Run(AddressOf Choices, CopyFormat("choices") & "|" & cell))
    End Sub

    Private Shared Function Choices(arg As String) As String
        Dim a() As String = arg.Split("|"c)
        Dim main As Main = Opened(a(0))
        main.Show()
        ' B-2's event X is typed between B-1's two events, so the expected E1,E2 shows that it is
        ' left out by location and that typed order is kept.
        Add(main, "DrillActivity_v1", "sys_loc_code", "B-1", "drill_event", "E1")
        Add(main, "DrillActivity_v1", "sys_loc_code", "B-2", "drill_event", "X")
        Add(main, "DrillActivity_v1", "sys_loc_code", "B-1", "drill_event", "E2")
        Add(main, a(2), a(3), a(4))
        Dim page As TabPage = main.Tabs.TabPages(a(1))
        main.Tabs.SelectedTab = page
        Application.DoEvents()
        Dim grid As DataGridView = Controls(page).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid)().Single()
        ' The cell's column is the one whose data property ends in "|" plus the column name,
        ' following the master|Table|column naming.
        Dim cell As DataGridViewCell = grid.Rows(0).Cells(grid.Columns.Cast(Of DataGridViewColumn)().Single(Function(c) c.DataPropertyName.EndsWith("|" & a(5))).Index)
        Dim listed As Func(Of String) = Function() String.Join(",", grid.Controls.OfType(Of ComboBox)().Single().Items.Cast(Of Infragistics.Win.ValueListItem)().Select(Function(i) i.DataValue))
        grid.CurrentCell = cell
        grid.BeginEdit(False)
        ' Six parts mean no new value was given, so only the first list is returned.
        If a.Length = 6 Then Return listed()
        ' the row's value then changed (a(6), "" = cleared): the cell lists the choices for the new value
        Dim first As String = listed()
        grid.EndEdit()
        ' The new value is written straight to the EDD row, and empty text is stored as DBNull.
        main.Edd.Tables(a(2)).Rows(0)(a(3)) = If(a(6) = "", CObj(DBNull.Value), a(6))
        ' Moving to another visible cell and back ends the old edit, so the next BeginEdit lists
        ' the choices for the changed row.
        grid.CurrentCell = grid.Rows(0).Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible AndAlso c IsNot cell)
        grid.CurrentCell = cell
        grid.BeginEdit(False)
        Return first & "|" & listed()
    End Function

End Class
