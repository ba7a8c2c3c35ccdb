' Narrows the matrix drop-down so that only matrices of the row's species matrix class are
' visible. It does not rebuild a value list. Instead, the handler takes the UltraDropDown resolved
' for the cell and sets each drop-down row's Hidden flag. A row stays visible only if its bound
' DataRow is among the rt_matrix rows selected for that class. GetInstance returns one shared
' configurator.
Imports SyreRa.Common.log4net
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Data.DataTableProxyMulti
Imports SyreRa.EDGE.Data.DataTableProxyMultiRel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid


''' <summary>
''' This Proxy Column Configurator limits the matrix drop-down to the matrices
''' of the row's species matrix class.
''' </summary>
Public Class ProxyColumnConfigurator_MatrixClass
    Implements IProxyColumnConfigurator


    'static
    Private Shared INSTANCE As ProxyColumnConfigurator_MatrixClass

    'LOG4NET STUFF
    Private Shared _Log As log4net.ILog = GetLogger(GetType(ProxyColumnConfigurator_MatrixClass))

    Public Shared Function GetInstance() As ProxyColumnConfigurator_MatrixClass
        If INSTANCE Is Nothing Then
            INSTANCE = New ProxyColumnConfigurator_MatrixClass
        End If

        Return INSTANCE
    End Function
    Public Sub SetupUltraWinGridCell(ByRef cell As Infragistics.Win.UltraWinGrid.UltraGridCell, ByRef eddRow As System.Data.DataRow, ByRef spmRow As System.Data.DataRow, ByRef format As Format) Implements SyreRa.EDGE.Data.DataTableProxyMulti.IProxyColumnConfigurator.SetupUltraWinGridCell
        cell.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
    End Sub

    Public Sub Handler_Grid_BeforeCellActivate(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs, ByRef eddRow As System.Data.DataRow, ByRef spmRow As System.Data.DataRow, ByRef format As Format) Implements SyreRa.EDGE.Data.DataTableProxyMulti.IProxyColumnConfigurator.Handler_Grid_BeforeCellActivate

        Dim spco_matrix_class As String = Nothing

        If Not eddRow.IsNull(FormatInfo.FIELD_SPECIES_MATRIX_CLASS) Then
            spco_matrix_class = eddRow(FormatInfo.FIELD_SPECIES_MATRIX_CLASS).ToString
        End If

        ' Hidden flags are set on this drop-down object, not on the cell, so they carry over until
        ' the next activation sets them again.
        Dim ddmatrix As UltraDropDown = DirectCast(e.Cell.ValueListResolved, UltraDropDown)

        'If there is not SPECIES_MATRIX_CLASS, every matrix is shown
        If spco_matrix_class <> Nothing Then

            ' For a class value FISH the filter is matrix_class = 'FISH'; any quote inside the
            ' value is doubled.
            Dim extraCriteria As String = "matrix_class = '" & spco_matrix_class.Replace("'", "''") & "'"
            'Filter list for valid entries
            Dim rows As DataRow() = CType(format.Rvf, DataSet).Tables("rt_matrix").Select(extraCriteria)

            For Each ugrow As UltraGridRow In ddmatrix.Rows
                Dim dr As DataRowView = DirectCast(ugrow.ListObject, DataRowView)
                ' DataRow does not override equality, so Contains compares object references. This
                ' works only because the drop-down rows are bound to the very DataRow objects of
                ' rt_matrix in format.Rvf.
                Dim br As Boolean = Not rows.Contains(dr.Row)
                ugrow.Hidden = br
            Next

        Else
            ' With no class on the row, every matrix is unhidden, undoing a filter left by an
            ' earlier row.
            For Each ugrow As UltraGridRow In ddmatrix.Rows
                ugrow.Hidden = False
            Next
        End If

    End Sub

End Class
