Imports SyreRa.EDGE
Imports SyreRa.EDGE.Data.DataTableProxyMulti
Imports Infragistics.Win

''' <summary>
''' Location column: a drop-down of the location codes of the EDD's location table.
''' </summary>
Public Class ProxyColumnConfigurator_Location
    Implements IProxyColumnConfigurator

    Private ReadOnly _locationTable As String

    Public Sub New(locationTableKey As String)
        _locationTable = locationTableKey
    End Sub

    Public Sub Handler_Grid_BeforeCellActivate(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs, ByRef eddRow As DataRow, ByRef spmRow As DataRow, ByRef format As Format) Implements IProxyColumnConfigurator.Handler_Grid_BeforeCellActivate
        ' Without a format, or when the EDD has no table under the stored key, the method returns
        ' before touching the cell, so the cell keeps whatever value list it already had.
        If format Is Nothing OrElse Not format.Edd.Tables.Contains(_locationTable) Then Return
        Dim vl As New ValueList
        For Each row As DataRow In format.Edd.Tables(_locationTable).Select()
            ' Comment rows and rows with a null location code are skipped. Duplicates are not
            ' filtered, so a code stored on two rows appears twice in the list.
            If Not format.Edd.IsCommentRow(row) AndAlso Not row.IsNull(FormatInfoEQEDD.FIELD_LocationColKey) Then
                vl.ValueListItems.Add(row(FormatInfoEQEDD.FIELD_LocationColKey))
            End If
        Next
        ' The list is rebuilt on every activation, so edits to the location table show in the next
        ' cell entered.
        e.Cell.ValueList = vl
    End Sub

    Public Sub SetupUltraWinGridCell(ByRef cell As Infragistics.Win.UltraWinGrid.UltraGridCell, ByRef eddRow As DataRow, ByRef spmRow As DataRow, ByRef format As Format) Implements IProxyColumnConfigurator.SetupUltraWinGridCell
        ' DropDownValidate checks typed text against the list built in the activation handler.
        cell.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
    End Sub

End Class
