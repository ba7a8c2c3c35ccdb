' Fills a drill-event cell's drop-down with the drill events recorded for the same location as the
' row being edited. Before the cell activates, the handler filters the drill activity table of
' eddRow's own DataSet on the location key value and rebuilds the cell's value list from it.
' SetupUltraWinGridCell sets a validating drop-down style.
Imports SyreRa.Common.log4net
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Data.DataTableProxyMulti
Imports SyreRa.EDGE.Data.DataTableProxyMultiRel
Imports Infragistics.Win

Public Class ProxyColumnConfigurator_DrillEvent
    Implements IProxyColumnConfigurator

    Private Shared _Log As log4net.ILog = GetLogger(GetType(ProxyColumnConfigurator_DrillEvent))

    Public Sub Handler_Grid_BeforeCellActivate(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs, ByRef eddRow As System.Data.DataRow, ByRef spmRow As System.Data.DataRow, ByRef format As Format) Implements SyreRa.EDGE.Data.DataTableProxyMulti.IProxyColumnConfigurator.Handler_Grid_BeforeCellActivate
        ' When eddRow is Nothing or has no location, the handler returns without touching the
        ' cell's list, so a list built on an earlier activation keeps its items.
        If eddRow IsNot Nothing AndAlso Not eddRow.IsNull(FormatInfoEQEDD.FIELD_LocationColKey) Then
            ' Doubling single quotes keeps a location value that contains an apostrophe a valid
            ' string literal inside the filter expression.
            Dim drilRows As DataRow() = eddRow.Table.DataSet.Tables(FormatInfoEQEDD.TABLE_DrillActivity).Select(String.Format("{0} = '{1}'", FormatInfoEQEDD.FIELD_LocationColKey, eddRow(FormatInfoEQEDD.FIELD_LocationColKey).Replace("'", "''")))
            Dim vl As ValueList = DirectCast(e.Cell.ValueList, ValueList)
            If vl Is Nothing Then
                vl = New ValueList
                e.Cell.ValueList = vl
            End If
            vl.ValueListItems.Clear()
            For Each drow As DataRow In drilRows
                ' Rows with a null drill_event are skipped, so the list can hold fewer items than
                ' the rows matched.
                If Not drow.IsNull("drill_event") Then
                    Dim drilEvent As String = drow("drill_event")
                    vl.ValueListItems.Add(drilEvent)
                End If
            Next
        End If
    End Sub

    Public Sub SetupUltraWinGridCell(ByRef cell As Infragistics.Win.UltraWinGrid.UltraGridCell, ByRef eddRow As System.Data.DataRow, ByRef spmRow As System.Data.DataRow, ByRef format As Format) Implements SyreRa.EDGE.Data.DataTableProxyMulti.IProxyColumnConfigurator.SetupUltraWinGridCell
        ' DropDownValidate lets text be typed, but the entry is checked against the list items.
        cell.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
    End Sub

End Class
