' Computes a well's purge volume as a cylinder, from the row's water-column length and well
' diameter, each in its own unit, and stores it in the row's well_volume column. One handler
' reacts to a column change and picks one of three unit paths by depth unit: feet, inches, or
' metric through a scale factor. It then converts the result to the row's purge volume unit,
' filling that unit in when it is blank. It does nothing while the shared IsLoading flag is set.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinGrid
Imports EDGE_Probes
Imports EDGE_Extra

Partial Public Class EDGE_Handler

    ''' <summary>
    ''' Recalculates well_volume from fields of the changed row, whichever column triggered the
    ''' event, and writes back into that same row.
    ''' </summary>
    Private Sub EDGE_CALC02(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' Skipping during loading keeps bulk fills from recalculating and overwriting stored
        ' volumes.
        If IsLoading = False Then
            Dim well_vol_raw, well_l, well_dia, purge_factor As Decimal
            well_vol_raw = 0
            well_l = 0
            well_dia = 0
            purge_factor = 0
            ' All four measurement fields and the unit fields must be present, and the purge
            ' method must be non-empty; otherwise the else branch blanks well_volume.
            If e.Row.IsNull("length_of_water_column") = False AndAlso e.Row.IsNull("depth_unit") = False AndAlso e.Row.IsNull("well_diameter") = False AndAlso e.Row.IsNull("diameter_unit") = False AndAlso String.IsNullOrEmpty(e.Row("calc_vol_purge_method").ToString()) = False Then
                With e.Row
                    ' If either value fails to parse as a decimal, nothing is written and the
                    ' previous well_volume stays.
                    If Decimal.TryParse(.Item("length_of_water_column").ToString(), well_l) AndAlso Decimal.TryParse(.Item("well_diameter").ToString(), well_dia) Then
                        Dim depthunit As String = .Item("depth_unit").ToString.Trim
                        Dim diameterunit As String = .Item("diameter_unit").ToString.Trim
                        ' A depth unit matching no case leaves the volume at 0 and purge_factor at
                        ' 0, so 0 is written as the volume.
                        Select Case depthunit.ToLower
                            Case "ft", "feet", "ft."
                                Select Case diameterunit.ToLower
                                    Case "in", "inch", "in."
                                        ' Feet path: area is worked out in square feet, then
                                        ' multiplied by length to give cubic feet; e.g. 10 ft with
                                        ' a 2 in diameter gives pi*1/144*10 ≈ 0.218 ft³, about
                                        ' 1.63 gal.
                                        well_vol_raw = well_l * ((Math.PI * ((well_dia / 2) ^ 2)) / 144)
                                    Case "ft", "feet", "ft."
                                        well_vol_raw = well_l * ((Math.PI * ((well_dia / 2) ^ 2)))
                                    Case "mm", "millimeter", "mm."
                                        ' The divisors 92903.04, 929.0304 and 0.09290304 are the
                                        ' square millimetres, square centimetres and square metres
                                        ' in one square foot.
                                        well_vol_raw = well_l * ((Math.PI * ((well_dia / 2) ^ 2)) / 92903.04)
                                    Case "cm", "centimeter", "cm."
                                        well_vol_raw = well_l * ((Math.PI * ((well_dia / 2) ^ 2)) / 929.0304)
                                    Case "m", "meter", "m."
                                        well_vol_raw = well_l * ((Math.PI * ((well_dia / 2) ^ 2)) / 0.09290304)
                                End Select
                                ' A purge unit matching no case leaves the value in cubic feet.
                                If e.Row.IsNull("purge_vol_unit") = False Then
                                    Select Case .Item("purge_vol_unit").ToString.Trim.ToLower
                                        Case "gallon", "gal", "gal.", "g", "gallons"
                                            well_vol_raw = well_vol_raw * 7.480523006
                                        Case "liter", "lit", "lit.", "l"
                                            well_vol_raw = well_vol_raw * 28.31684659
                                        Case "milliliter", "ml", "ml."
                                            well_vol_raw = well_vol_raw * 28316.84659
                                    End Select
                                Else
                                    ' A blank purge unit defaults to gallons, and the row is
                                    ' updated to say so.
                                    well_vol_raw = well_vol_raw * 7.480523006
                                    .Item("purge_vol_unit") = "gal"
                                End If
                            Case "in", "inch", "in."
                                Select Case diameterunit.ToLower
                                    Case "in", "inch", "in."
                                        ' Inch path: the diameter is converted to inches first, so
                                        ' the result is in cubic inches.
                                        well_vol_raw = well_l * Math.PI * ((well_dia / 2) ^ 2)
                                    Case "ft", "feet", "ft."
                                        well_vol_raw = well_l * Math.PI * (((well_dia * 12) / 2) ^ 2)
                                    Case "mm", "millimeter", "mm."
                                        well_vol_raw = well_l * Math.PI * ((well_dia * 0.0393701 / 2) ^ 2)
                                    Case "cm", "centimeter", "cm."
                                        well_vol_raw = well_l * Math.PI * ((well_dia * 0.393701 / 2) ^ 2)
                                    Case "m", "meter", "m."
                                        well_vol_raw = well_l * Math.PI * ((well_dia * 39.3701 / 2) ^ 2)
                                End Select
                                If e.Row.IsNull("purge_vol_unit") = False Then
                                    Select Case .Item("purge_vol_unit").ToString.Trim.ToLower
                                        Case "gallon", "gal", "gal.", "g", "gallons"
                                            ' The factors convert cubic inches to gallons, litres
                                            ' and millilitres.
                                            well_vol_raw = well_vol_raw * 0.004329006
                                        Case "liter", "lit", "lit.", "l"
                                            well_vol_raw = well_vol_raw * 0.016387064
                                        Case "milliliter", "ml", "ml."
                                            well_vol_raw = well_vol_raw * 16.387064
                                    End Select
                                Else
                                    well_vol_raw = well_vol_raw * 0.004329006
                                    .Item("purge_vol_unit") = "gal"
                                End If
                            ' purge_factor is the number of depth units per metre; the block below
                            ' uses it to work in the depth unit.
                            Case "m", "meter", "m."
                                purge_factor = 1.0
                            Case "cm", "centimeter", "cm."
                                purge_factor = 100.0
                            Case "mm", "millimeter", "mm."
                                purge_factor = 1000.0
                        End Select
                        If purge_factor <> 0 Then
                            Select Case diameterunit.ToLower
                                Case "in", "inch", "in."
                                    ' Each divisor turns a diameter into a radius in metres, and
                                    ' purge_factor rescales that radius to the depth unit; e.g. 10
                                    ' m deep with 50 mm gives radius 0.025 m, volume ≈ 0.0196 m³,
                                    ' about 19.63 L.
                                    well_vol_raw = well_l * Math.PI * ((well_dia / (78.7402 / purge_factor)) ^ 2)
                                Case "ft", "feet", "ft."
                                    well_vol_raw = well_l * Math.PI * ((well_dia / (6.56168 / purge_factor)) ^ 2)
                                Case "mm", "millimeter", "mm."
                                    well_vol_raw = well_l * Math.PI * ((well_dia / (2000 / purge_factor)) ^ 2)
                                Case "cm", "centimeter", "cm."
                                    well_vol_raw = well_l * Math.PI * ((well_dia / (200 / purge_factor)) ^ 2)
                                Case "m", "meter", "m."
                                    well_vol_raw = well_l * Math.PI * ((well_dia / (2 / purge_factor)) ^ 2)
                            End Select
                            If e.Row.IsNull("purge_vol_unit") = False Then
                                Select Case .Item("purge_vol_unit").ToString.Trim.ToLower
                                    Case "gallon", "gal", "gal.", "g", "gallons"
                                        ' Dividing by purge_factor cubed turns cubic depth units
                                        ' back into cubic metres before applying the per-m³
                                        ' factor.
                                        well_vol_raw = well_vol_raw * (264 / (purge_factor ^ 3))
                                    Case "liter", "lit", "lit.", "l"
                                        well_vol_raw = well_vol_raw * (1000 / (purge_factor ^ 3))
                                    Case "milliliter", "ml", "ml."
                                        well_vol_raw = well_vol_raw * (1000000 / (purge_factor ^ 3))
                                End Select
                            Else
                                ' In the metric path a blank purge unit defaults to litres, not
                                ' gallons.
                                well_vol_raw = well_vol_raw * (1000 / (purge_factor ^ 3))
                                .Item("purge_vol_unit") = "L"
                            End If
                        End If
                        ' Values under 9999999 are stored as text cut to 7 characters, so 12345.67
                        ' becomes "12345.6".
                        well_vol_raw = Math.Round(well_vol_raw, 2)
                        If well_vol_raw < 9999999 Then
                            Dim well_vol_raw_out As String = Strings.Left(well_vol_raw.ToString, 7)
                            .Item("well_volume") = well_vol_raw_out
                            ' For the well_l/f method the computed volume is replaced by 3% of the
                            ' water-column length, again cut to 7 characters.
                            If Get_purgecalcmethod(e.Row).ToString.ToLower = "well_l/f" Then ' in case purge method is well_l/f then we have to take 3% of the length_of_water_column (referred in excel sheet)
                                .Item("well_volume") = Strings.Left((well_l * 0.03).ToString, 7)
                            End If
                        Else
                            ' Values of 9999999 or more are stored as the full decimal, without
                            ' truncation or the well_l/f override.
                            .Item("well_volume") = well_vol_raw
                        End If
                    End If
                End With
            Else
                ' A missing input clears the stored volume, so it never shows a result from old
                ' inputs.
                e.Row("well_volume") = ""
            End If
        End If
    End Sub

End Class
