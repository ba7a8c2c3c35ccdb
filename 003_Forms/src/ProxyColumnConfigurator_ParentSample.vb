Imports SyreRa.EDGE
Imports SyreRa.EDGE.Data.DataTableProxyMulti
Imports Infragistics.Win

''' <summary>
''' Parent sample column: a drop-down of the other samples of the row's location.
''' </summary>
Public Class ProxyColumnConfigurator_ParentSample
    Implements IProxyColumnConfigurator

    Private ReadOnly _sampleColumn As String
    Private ReadOnly _parentColumn As String
    Private ReadOnly _locationColumn As String

    Public Sub New(sampleColumn As String, parentColumn As String, locationColumn As String)
        _sampleColumn = sampleColumn
        _parentColumn = parentColumn
        _locationColumn = locationColumn
    End Sub

    Public Sub Handler_Grid_BeforeCellActivate(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs, ByRef eddRow As DataRow, ByRef spmRow As DataRow, ByRef format As Format) Implements IProxyColumnConfigurator.Handler_Grid_BeforeCellActivate
        ' Only the row is required; format is not used here.
        If eddRow Is Nothing Then Return
        Dim vl As New ValueList
        For Each row As DataRow In eddRow.Table.Select()
            ' The current row is excluded by reference, so a sample is never offered as its own
            ' parent. Rows with a null sample are skipped. Object.Equals treats two DBNull
            ' locations as equal, so rows without a location match one another. Duplicate sample
            ' values are not removed.
            If row IsNot eddRow AndAlso Not row.IsNull(_sampleColumn) AndAlso Object.Equals(row(_locationColumn), eddRow(_locationColumn)) Then
                vl.ValueListItems.Add(row(_sampleColumn))
            End If
        Next
        e.Cell.ValueList = vl
    End Sub

    Public Sub SetupUltraWinGridCell(ByRef cell As Infragistics.Win.UltraWinGrid.UltraGridCell, ByRef eddRow As DataRow, ByRef spmRow As DataRow, ByRef format As Format) Implements IProxyColumnConfigurator.SetupUltraWinGridCell
        ' DropDownValidate checks a typed parent against the list of same-location samples.
        cell.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
    End Sub

End Class
