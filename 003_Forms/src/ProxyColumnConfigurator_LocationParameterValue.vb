Imports SyreRa.EDGE
Imports SyreRa.EDGE.Data.DataTableProxyMulti
Imports Infragistics.Win

''' <summary>
''' Parameter value column: a drop-down of the values already entered for the row's parameter.
''' </summary>
Public Class ProxyColumnConfigurator_LocationParameterValue
    Implements IProxyColumnConfigurator

    Private ReadOnly _parameterColumn As String

    Public Sub New(parameterColumn As String)
        _parameterColumn = parameterColumn
    End Sub

    Public Sub Handler_Grid_BeforeCellActivate(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs, ByRef eddRow As DataRow, ByRef spmRow As DataRow, ByRef format As Format) Implements IProxyColumnConfigurator.Handler_Grid_BeforeCellActivate
        ' No list is built when there is no row or its parameter is null, and the cell keeps its
        ' previous list.
        If eddRow Is Nothing OrElse eddRow.IsNull(_parameterColumn) Then Return
        ' The value column is the grid column key after its last "|". For example, "X|value" gives
        ' "value". A key without "|" gives LastIndexOf -1, so Substring(0) returns the whole key.
        Dim valueColumn As String = e.Cell.Column.Key.Substring(e.Cell.Column.Key.LastIndexOf("|"c) + 1)
        Dim vl As New ValueList
        For Each row As DataRow In eddRow.Table.Select()
            ' Rows of the same table with an equal parameter and a non-null value contribute,
            ' including the current row. The Exists check keeps each value once, in first-seen
            ' order.
            If Object.Equals(row(_parameterColumn), eddRow(_parameterColumn)) AndAlso Not row.IsNull(valueColumn) AndAlso Not vl.ValueListItems.Exists(Function(i) Object.Equals(i.DataValue, row(valueColumn))) Then
                vl.ValueListItems.Add(row(valueColumn))
            End If
        Next
        e.Cell.ValueList = vl
    End Sub

    Public Sub SetupUltraWinGridCell(ByRef cell As Infragistics.Win.UltraWinGrid.UltraGridCell, ByRef eddRow As DataRow, ByRef spmRow As DataRow, ByRef format As Format) Implements IProxyColumnConfigurator.SetupUltraWinGridCell
        ' A plain DropDown lets a value not yet in the list be typed, so new values for the
        ' parameter can be entered.
        cell.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
    End Sub

End Class
