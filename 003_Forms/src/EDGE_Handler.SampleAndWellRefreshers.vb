' Re-runs edp.AfterCellUpdate on the dependent cells of the same grid row when a field sample,
' location or well construction cell is edited, so those cells refresh after the change. Each
' refresher matches the lowercased key of the edited column, so the match ignores case, and an
' unlisted column does nothing. The sender, e and edp parameters are typed Object, so their
' members are late-bound and resolved only at run time.
#Region "Imports"

Imports SyreRa.EDP
Imports EDDFW = SyreRa.EDGE.DataEntry.Framework
Imports EML = SyreRa.Common.ExceptionLogging
Imports System.Data
Imports System.Data.SqlClient
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.Common
Imports U = SyreRa.Common.UserTools
Imports VB = Microsoft.VisualBasic
Imports EQT = SyreRa.Common.EnvironmentQueryTools
Imports ET = Infragistics.Excel
Imports SyreRa.EDGE.BaseForms
Imports EES = SyreRa.EDGE.Extra.Smart
Imports SyreRa.EDGE.Smart.Probes
Imports SyreRa.EDGE.Utility
Imports SyreRa.EDGE.Extra.Spreadsheet
Imports Infragistics.Win.UltraWinToolbars
Imports EECOM = SyreRa.Common

#End Region

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region "Refreshers"

#Region "FieldSample Refreshers"
    ''' <summary>
    ''' A sample type change refreshes the location and parent sample cells. A change to date,
    ''' location, depth, depth unit or matrix refreshes sys_sample_code.
    ''' </summary>
    Private Sub FieldSample_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        Select Case (e.Cell.Column.Key.ToLower)
            Case "sample_type_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sys_loc_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("parent_sample_code"))
            Case "sample_date"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sys_sample_code"))
            Case "sys_loc_code"
                ' Takes the DataRow behind the grid row and raises the table's column-changed
                ' handling for sys_sample_code before the grid cell is refreshed. The CType throws
                ' InvalidCastException if the table is not an EddTable.
                Dim row As DataRow = CType(e.cell.row.listobject.row, DataRow)
                CType(row.Table, EddTable).OnColumnChanged(row, row.Table.Columns("sys_sample_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sys_sample_code"))
            ' Editing either depth, the unit or the matrix refreshes both depth cells, so each
            ' depth is re-evaluated against the new values.
            Case "start_depth", "end_depth", "depth_unit", "sample_matrix_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("sys_sample_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("start_depth"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("end_depth"))
        End Select
    End Sub
#End Region

#Region "Location Refreshers"
    Private Sub Location_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        Select Case (e.Cell.Column.Key.ToLower)
            ' A change to any of these datum fields refreshes datum_start_date.
            Case "datum_value", "datum_unit", "step_or_linear", "datum_collection_method_code", "datum_desc"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("datum_start_date"))
        End Select
    End Sub
#End Region

#Region "Well Construction Refreshers"
    Private Sub WellConstruction_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        ' Each listed column refreshes only the segment_type cell of the same row.
        Select Case (e.Cell.Column.Key.ToLower)
            Case "start_depth"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("segment_type"))
            Case "end_depth"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("segment_type"))
            Case "material_type_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("segment_type"))
            Case "inner_diameter"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("segment_type"))
            Case "outer_diameter"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("segment_type"))
            Case "diameter_unit"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells("segment_type"))
        End Select
    End Sub
#End Region

#End Region

End Class
