Imports System.Windows.Forms
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports Xunit

' The host window's grids call the handler's Grid_AfterCellUpdate after a cell edit; its
' refreshers run the checks of the dependent cells again.
Public Class GridHookTests

    ' The cap, typed as a row of its own, is not yet placed (its segment's checks do not see the row
    ' being changed); its diameter unit typed in the grid makes the well construction refresher
    ' re-check the cap's segment, which puts the cap on the riser's start depth.
    <Fact>
    Public Sub CellEditInTheGridRefreshesDependentCells()
        Assert.Equal("- 2-2.05in", EdgeDomain.Run(AddressOf EditCap, Format("gridhook")))
    End Sub

    Private Shared Function EditCap(folder As String) As String
        Dim main As Main = Opened(folder)
        Dim w As DataTable = main.Edd.Tables("WellConstruction_v1")
        Typed(w, "sys_loc_code", "MW-1", "start_depth", "2", "segment_type", "SOLID_WELL_RISER")
        Dim cap As DataRow = Typed(w, "sys_loc_code", "MW-1", "segment_type", "TOP_OF_CAP")
        Dim before As String = cap("start_depth") & "-" & cap("end_depth")
        main.Show()
        main.Tabs.SelectedTab = main.Tabs.TabPages("WellConstruction_v1")
        Dim grid As DataGridView = main.Tabs.SelectedTab.Controls.OfType(Of DataGridView).Single()
        Application.DoEvents()
        grid.CurrentCell = grid.Rows(1).Cells("diameter_unit")
        grid.BeginEdit(True)
        grid.EditingControl.Text = "in"
        grid.EndEdit()
        Dim result As String = before & " " & cap("start_depth") & "-" & cap("end_depth") & cap("diameter_unit")
        main.Close()
        Return result
    End Function
End Class
