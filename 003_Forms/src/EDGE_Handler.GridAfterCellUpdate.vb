' Handles grid edits. Grid_AfterCellUpdate finds the table behind the edited row and passes the
' event to that table's refresh routine. The FieldResults routine then passes related cells of the
' same row back to edp.AfterCellUpdate. EDGE_CALC03 separately derives purge_vol_calc from
' well_volume times well_volumes_to_purge.
Imports SyreRa.EDP
Imports log4net
Imports SyreRa.EDGE
Imports Infragistics.Win.UltraWinGrid

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler


#Region "Custom Members"
    'customize this section with project specific variables

#Region "Private Variables"

#End Region

#Region "Edit Mode Post-Processing"
    Private Sub EDGE_CALC03(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' Returns without changes while IsLoading is set, so only edits trigger the calculation.
        If IsLoading Then Exit Sub

        Dim well_volume As Decimal = 0
        Dim well_volumes_to_purge As Decimal = 0
        Dim purge_vol_calc As Decimal = 0

        If e.Row.IsNull("well_volume") Then Exit Sub
        With e.Row

            'Have to cast objects because DBNull won't convert to Decimal.
            If Decimal.TryParse(.Item("well_volume").ToString, well_volume) AndAlso _
                    (Decimal.TryParse(.Item("well_volumes_to_purge").ToString, well_volumes_to_purge) Or _
                       .IsNull("well_volumes_to_purge")) Then
                ' A null well_volumes_to_purge fails TryParse, leaves the multiplier at 0 and
                ' gives 0; a non-null unparsable value skips the update. Or, unlike OrElse,
                ' evaluates both sides.
                purge_vol_calc = well_volume * well_volumes_to_purge
                'round result to two places
                purge_vol_calc = System.Math.Round(purge_vol_calc, 2)

                ' Results below 9999999 are stored as text cut to seven characters, e.g. 12345.678
                ' times 1 rounds to 12345.68 and is stored as "12345.6".
                If purge_vol_calc < 9999999 Then
                    Dim pvc As String = Microsoft.VisualBasic.Left(purge_vol_calc.ToString, 7)
                    .Item("purge_vol_calc") = pvc
                Else
                    ' Larger results are stored as the rounded decimal without truncation.
                    .Item("purge_vol_calc") = purge_vol_calc
                End If
            End If
        End With
    End Sub
#End Region

#Region "Table AfterCellUpdate"

    Public Overrides Sub Grid_AfterCellUpdate(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        Try
            ' e is late-bound, so these members resolve at run time; unlisted tables get no
            ' action.
            Dim tableName As String = CType(e.cell.row.listObject, System.Data.DataRowView).DataView.Table.TableName
            Select Case tableName
                Case "FieldResults_v1"
                    FieldResults_Refresh(sender, e, edp)

                Case "FieldSample_v1"
                    FieldSample_Refresh(sender, e, edp)

                Case "Location_v1"
                    Location_Refresh(sender, e, edp)

                Case "WellConstruction_v1"
                    WellConstruction_Refresh(sender, e, edp)

                Case "Well_v1"
                    Well_Refresh(sender, e, edp)

                Case "Lithology_field_geo"
                    Lithology_field_geo_Refresh(sender, e, edp)

                Case "Lithology_v1"
                    Lithology_v1_Refresh(sender, e, edp)

            End Select
        Catch ex As Exception
            ' Any failure, such as a row not backed by a DataRowView, is logged and not rethrown.
            _Log.Error(ex.Message, ex)
        End Try
    End Sub

#Region "FieldResults_v1 table AfterCellUpdate"

    Private Sub FieldResults_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        ' Lowercasing the key makes the comparisons below case-insensitive.
        Dim column As Object = e.Cell.Column.Key.ToLower

        ' Columns not named in any branch trigger nothing.
        If column = "sys_loc_code" OrElse column = "cas_rn" OrElse column = "result_unit" OrElse column = "sample_matrix_code" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_depth"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("end_depth"))
        ElseIf column = "detect_flag" OrElse column = "qualifier" OrElse column = "quantitation_limit" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("result_value"))
        ElseIf column = "start_depth" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("depth_unit"))
        End If
    End Sub

#End Region

#End Region


#End Region
End Class
