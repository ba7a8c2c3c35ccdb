' Restricts an analysis-group grid cell to a pick-only list of method analyte group codes that
' belong to the row's ProgCode. SetupUltraWinGridCell fixes the cell style, and
' Handler_Grid_BeforeCellActivate rebuilds the cell's value list each time the cell is about to
' activate. The codes come from the rt_mth_anl_group table in format.Rvf, read as a DataSet.
' GetInstance hands out one shared configurator.
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Data.DataTableProxyMulti
Imports SyreRa.EDGE.Data.DataTableProxyMultiRel
Imports Infragistics.Win

Public Class ProxyColumnConfigurator_AnalysisGroup
    Implements IProxyColumnConfigurator

    Private Shared INSTANCE As ProxyColumnConfigurator_AnalysisGroup

    ''' <summary>
    ''' Creates the shared instance on the first call and returns that same object on every later
    ''' call.
    ''' </summary>
    Public Shared Function GetInstance() As ProxyColumnConfigurator_AnalysisGroup
        If INSTANCE Is Nothing Then
            INSTANCE = New ProxyColumnConfigurator_AnalysisGroup
        End If

        Return INSTANCE
    End Function

    Public Sub SetupUltraWinGridCell(ByRef cell As Infragistics.Win.UltraWinGrid.UltraGridCell, ByRef eddRow As System.Data.DataRow, ByRef spmRow As System.Data.DataRow, ByRef format As Format) Implements SyreRa.EDGE.Data.DataTableProxyMulti.IProxyColumnConfigurator.SetupUltraWinGridCell
        ' DropDownList lets the user choose only from the value list, not type free text.
        cell.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
    End Sub

    Public Sub Handler_Grid_BeforeCellActivate(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs, ByRef eddRow As System.Data.DataRow, ByRef spmRow As System.Data.DataRow, ByRef format As Format) Implements SyreRa.EDGE.Data.DataTableProxyMulti.IProxyColumnConfigurator.Handler_Grid_BeforeCellActivate
        Dim progCode As String = Nothing

        If Not eddRow.IsNull("ProgCode") Then
            progCode = eddRow("ProgCode").ToString
        End If

        'If there is not ProgCode OR it is invalid, return
        Dim vl As ValueList = DirectCast(e.Cell.ValueList, ValueList)
        If vl Is Nothing Then
            vl = New ValueList
            e.Cell.ValueList = vl
        End If
        ' Cleared on every activation so codes from another row's ProgCode do not linger; with no
        ' ProgCode or no lookup table the list stays empty.
        vl.ValueListItems.Clear()

        ' In VB a String compared with Nothing treats Nothing as an empty string, so an empty
        ' ProgCode is handled the same as a null one.
        If progCode <> Nothing AndAlso (CType(format.Rvf, DataSet)).Tables.Contains("rt_mth_anl_group") Then
            ' In a DataTable filter only % and * are wildcards, so the underscores match
            ' literally. ProgCode AB matches BRATATO_AB_METALS but not BRATATO_ABC_METALS.
            Dim extraCriteria As String = "METHOD_ANALYTE_GROUP_CODE like 'BRATATO_" & progCode.Replace("'", "''") & "_%'"

            'Filter list for valid entries
            Dim rows As DataRow() = (CType(format.Rvf, DataSet)).Tables("rt_mth_anl_group").Select(extraCriteria)
            ' Each matching code becomes one item, in the order Select returns the rows.
            For Each drow As DataRow In rows
                Dim tmp As String = drow("METHOD_ANALYTE_GROUP_CODE")
                vl.ValueListItems.Add(tmp)
            Next
        End If

    End Sub

End Class
