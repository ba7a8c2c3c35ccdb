' Computes a row's tubing volume and purge volume whenever a column-change event reaches this
' handler. The calculation treats the main tubing and an optional drop tubing as cylinders,
' converts their lengths and diameters into one unit, and scales the sum into the row's volume
' unit. The result is rounded and written to tubing_vol and purge_vol_calc. The stored purge
' method decides whether flowcell volume is included, and missing required inputs clear both
' columns.
Imports System.Windows.Forms
Imports SyreRa.EDP
Imports SyreRa.EDP.EDGE
Imports SyreRa.EDGE.DataAccess.Model
Imports SyreRa.Common.Miscellaneous


Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler


#Region "auto calculations"

    ''' <summary>
    ''' Works only on e.Row and never reads which column changed, so every call recomputes from all
    ''' the input columns of that row.
    ''' </summary>
    Private Sub EDGE_CALC_TUBEVOL(ByVal e As System.Data.DataColumnChangeEventArgs)


        ' Skipping during loading keeps stored values from being overwritten while rows are
        ' populated.
        If IsLoading Then Exit Sub

        If Not IsEdge Then Exit Sub

        ' The returned value is compared below with the exact text "Pump+Flowcell+Tubing"; any
        ' other value leaves flowcell volume out of the purge total.
        Dim pv As String = Get_purgecalcmethod(e.Row).ToString


        '------------------------------------------------------------
        'EDGE tubing volume calculation changes 5/5/2011

        'The data manager calculates and loads tubing volume equal to
        'PI X (tubing length) X (the tubing diameter divided by 2) squared.
        '------------------------------------------------------------

        Dim tub_vol_ft As Decimal = 0
        ' td is tubing length, sc is tubing diameter, and dtd and dt_diam are drop tubing length
        ' and diameter; the zero defaults mean an unparsed pump or flowcell volume adds nothing.
        Dim td As Decimal = 0
        Dim pump As Decimal = 0
        Dim flowcell As Decimal = 0
        Dim sc As Decimal = 0
        Dim metric_div As Decimal = 0
        Dim dtd As Decimal = 0
        Dim dt_diam As Decimal = 0

        ' Both pump_vol and flowcell_vol must be checked here, but only one needs to be filled; if
        ' any required column is missing, control skips to the clearing lines at the end.
        If e.Row.Item("tubing_length").ToString.Length > 0 AndAlso _
           Not e.Row.IsNull("depth_unit") AndAlso _
           e.Row.Item("tubing_diam").ToString.Length > 0 AndAlso _
           e.Row.Item("tubing_diam_unit").ToString.Length > 0 AndAlso _
           (e.Row.Item("pump_vol").ToString.Length > 0 Or e.Row.Item("flowcell_vol").ToString.Length > 0) AndAlso _
           Not e.Row.IsNull("vol_unit") Then
            With e.Row
                ' Or, not OrElse, makes both pump and flowcell parse, so flowcell is still
                ' captured when pump succeeds; if length or diameter fails to parse, nothing is
                ' written and the existing values stay.
                If Decimal.TryParse(.Item("tubing_length").ToString, td) AndAlso _
                   Decimal.TryParse(.Item("tubing_diam").ToString, sc) AndAlso _
                   (Decimal.TryParse(.Item("pump_vol").ToString, pump) Or Decimal.TryParse(.Item("flowcell_vol").ToString, flowcell)) Then
                    ' Drop tubing is optional but all-or-nothing: unless both its length and
                    ' diameter parse, both are zeroed so a half-filled segment adds no volume.
                    If Not Decimal.TryParse(.Item("drop_tubing_length").ToString, dtd) OrElse _
                       Not Decimal.TryParse(.Item("drop_tubing_diam").ToString, dt_diam) Then
                        dt_diam = 0
                        dtd = 0
                    End If

                    Dim depth_unit As String = .Item("depth_unit").ToString.Trim
                    Dim tubing_diam_unit As String = .Item("tubing_diam_unit").ToString.Trim
                    ' Feet and inch depths compute volume directly in cubic feet or cubic inches;
                    ' metric depths only set metric_div for the block below; an unlisted depth
                    ' unit leaves the volume at zero.
                    Select Case depth_unit.ToLower
                        Case "ft", "feet", "ft."
                            Select Case tubing_diam_unit.ToLower
                                Case "in", "inch", "in.", "inches"
                                    ' Dividing an inch diameter by 24 yields the radius in feet;
                                    ' 100 ft of 0.5 in tubing gives 100 × π × 0.020833² ≈ 0.13635
                                    ' ft³, which becomes about 1.02 gal.
                                    tub_vol_ft = (td * Math.PI * ((sc / 24) ^ 2)) + (dtd * Math.PI * ((dt_diam / 24) ^ 2))
                                Case "ft", "feet", "ft."
                                    tub_vol_ft = td * Math.PI * ((sc / 2) ^ 2) + (dtd * Math.PI * ((dt_diam / 2) ^ 2))
                                Case "mm", "millimeter", "mm."
                                    tub_vol_ft = td * Math.PI * ((sc / 610) ^ 2) + (dtd * Math.PI * ((dt_diam / 610) ^ 2))
                                Case "cm", "centimeter", "cm."
                                    tub_vol_ft = td * Math.PI * ((sc / 61) ^ 2) + (dtd * Math.PI * ((dt_diam / 61) ^ 2))
                                Case "m", "meter", "m."
                                    tub_vol_ft = td * Math.PI * ((sc / 0.61) ^ 2) + (dtd * Math.PI * ((dt_diam / 0.61) ^ 2))
                            End Select

                            If Not .IsNull("vol_unit") Then
                                ' The factors convert cubic feet to gallons, liters or
                                ' milliliters; an unlisted unit leaves the value in cubic feet.
                                Select Case .Item("vol_unit").ToString.Trim.ToLower
                                    Case "gallon", "gal", "gal.", "g", "gallons"
                                        tub_vol_ft *= 7.48
                                    Case "liter", "lit", "lit.", "l"
                                        tub_vol_ft *= 28.32
                                    Case "milliliter", "ml", "ml."
                                        tub_vol_ft *= 28317
                                End Select
                            Else
                                tub_vol_ft *= 7.48
                                .Item("vol_unit") = "gal"
                            End If
                        Case "in", "inch", "in.", "inches"
                            Select Case tubing_diam_unit.ToLower
                                Case "in", "inch", "in.", "inches"
                                    ' Length is in inches here, so every diameter is converted to
                                    ' an inch radius and the volume is in cubic inches.
                                    tub_vol_ft = (td * Math.PI * ((sc / 2) ^ 2)) + (dtd * Math.PI * ((dt_diam / 2) ^ 2))
                                Case "ft", "feet", "ft."
                                    tub_vol_ft = (td * Math.PI * (((sc * 12) / 2) ^ 2)) + (dtd * Math.PI * (((dt_diam * 12) / 2) ^ 2))
                                Case "mm", "millimeter", "mm."
                                    tub_vol_ft = (td * Math.PI * ((sc * 0.0393701 / 2) ^ 2)) + (dtd * Math.PI * ((dt_diam * 0.0393701 / 2) ^ 2))
                                Case "cm", "centimeter", "cm."
                                    tub_vol_ft = (td * Math.PI * ((sc * 0.393701 / 2) ^ 2)) + (dtd * Math.PI * ((dt_diam * 0.393701 / 2) ^ 2))
                                Case "m", "meter", "m."
                                    tub_vol_ft = (td * Math.PI * ((sc * 39.3701 / 2) ^ 2)) + (dtd * Math.PI * ((dt_diam * 39.3701 / 2) ^ 2))
                            End Select

                            If Not .IsNull("vol_unit") Then
                                ' Cubic inches are scaled to gallons, liters or milliliters using
                                ' standard per-cubic-inch factors.
                                Select Case .Item("vol_unit").ToString.Trim.ToLower
                                    Case "gallon", "gal", "gal.", "g", "gallons"
                                        tub_vol_ft *= 0.004329
                                    Case "liter", "lit", "lit.", "l"
                                        tub_vol_ft *= 0.0163871
                                    Case "milliliter", "ml", "ml."
                                        tub_vol_ft *= 16.387064
                                End Select
                            Else
                                tub_vol_ft *= 0.004329
                                .Item("vol_unit") = "gal"
                            End If
                        Case "m", "meter", "m."
                            ' metric_div is the number of depth units per meter, and it also marks
                            ' that the metric block below must run.
                            metric_div = 1
                        Case "cm", "centimeter", "cm."
                            metric_div = 100
                        Case "mm", "millimeter", "mm."
                            metric_div = 1000
                    End Select

                    If metric_div <> 0 Then
                        Select Case tubing_diam_unit.ToLower
                            Case "in", "inch", "in.", "inches"
                                ' Each divisor turns a diameter into a radius in the depth unit;
                                ' with centimeter depth, 78.7 / 100 = 0.787, so 1 in becomes a
                                ' 1.27 cm radius.
                                tub_vol_ft = (td * Math.PI * ((sc / (78.7 / metric_div)) ^ 2)) + (dtd * Math.PI * ((dt_diam / (78.7 / metric_div)) ^ 2))
                            Case "ft", "feet", "ft."
                                tub_vol_ft = (td * Math.PI * ((sc / (6.56 / metric_div)) ^ 2)) + (dtd * Math.PI * ((dt_diam / (6.56 / metric_div)) ^ 2))
                            Case "mm", "millimeter", "mm."
                                tub_vol_ft = (td * Math.PI * ((sc / (2000 / metric_div)) ^ 2)) + (dtd * Math.PI * ((dt_diam / (2000 / metric_div)) ^ 2))
                            Case "cm", "centimeter", "cm."
                                tub_vol_ft = (td * Math.PI * ((sc / (200 / metric_div)) ^ 2)) + (dtd * Math.PI * ((dt_diam / (200 / metric_div)) ^ 2))
                            Case "m", "meter", "m."
                                tub_vol_ft = (td * Math.PI * ((sc / (2 / metric_div)) ^ 2)) + (dtd * Math.PI * ((dt_diam / (2 / metric_div)) ^ 2))
                        End Select

                        If Not .IsNull("vol_unit") Then
                            Select Case .Item("vol_unit").ToString.Trim.ToLower
                                Case "gallon", "gal", "gal.", "g", "gallons"
                                    ' The per-cubic-meter factors are divided by metric_div cubed,
                                    ' so cubic centimeters use 264 / 1,000,000 gallons each.
                                    tub_vol_ft *= 264 / metric_div ^ 3
                                Case "liter", "lit", "lit.", "l"
                                    tub_vol_ft *= 1000 / metric_div ^ 3
                                Case "milliliter", "ml", "ml."
                                    tub_vol_ft *= 1000000 / metric_div ^ 3
                            End Select
                        Else
                            tub_vol_ft *= 1000 / metric_div ^ 3
                            .Item("vol_unit") = "L"
                        End If
                    End If

                    ' Rounding happens before the purge sums are formed, so tubing_vol and the
                    ' tubing part of purge_vol_calc match.
                    tub_vol_ft = Math.Round(tub_vol_ft, 2)
                    ' At 9999999 or above, the purge method is ignored and the purge total is
                    ' always tubing plus pump.
                    If tub_vol_ft < 9999999 Then
                        ' Flowcell volume counts only under this method; both results are stored
                        ' as text in the row.
                        If pv = "Pump+Flowcell+Tubing" Then
                            Dim purge_total As String = (tub_vol_ft + flowcell + pump).ToString
                            .Item("purge_vol_calc") = purge_total
                            .Item("tubing_vol") = tub_vol_ft.ToString
                        Else
                            Dim purge_pump As String = (tub_vol_ft + pump).ToString
                            .Item("purge_vol_calc") = purge_pump
                            .Item("tubing_vol") = tub_vol_ft.ToString
                        End If
                    Else
                        .Item("purge_vol_calc") = (tub_vol_ft + pump).ToString
                        .Item("tubing_vol") = tub_vol_ft.ToString
                    End If

                End If
            End With
            ' Returning here keeps a completed calculation from being wiped by the clearing lines
            ' that follow.
            Exit Sub
        End If
        ' Reached only when a required input column is empty or null, so no stale volume remains.
        e.Row.Item("tubing_vol") = DBNull.Value
        e.Row.Item("purge_vol_calc") = DBNull.Value

    End Sub
#End Region

End Class
