' Handles data column change events on EDGE tables. One handler sets ERR16 by comparing a result
' with the average of the three newest matching field results against an action level. One derives
' the water column length and the LNAPL and DNAPL thicknesses from depth readings, and one
' computes the screen length from location screen depths. Each handler reads the changed row and
' lookup tables in Efd (dt_action_level_parameter, FieldResults_v1, Location_v1) and writes back
' into that same row, either as a computed column or as an added or removed error. The two depth
' calculations do nothing while IsLoading is set, and the ERR09 and screen length handlers run
' only when IsEdge is set.
Imports SyreRa.EDP
Imports SyreRa.Common
Imports SyreRa.Common.ExtensionMethods
Imports SyreRa.EDGE.Extra
Imports log4net


Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ''' <summary>
    ''' Sets or clears ERR16 on result_value. Any exception, such as an unparsable result_date or
    ''' action_level, is logged and ERR16 is cleared rather than raised.
    ''' </summary>
    Private Sub EDGE_ERR09(e As System.Data.DataColumnChangeEventArgs)    '  New-5.4-472 Added 'ERR09'
        If IsEdge Then

            Dim row As System.Data.DataRow = e.Row
            Try
                Dim result_value As Double
                ' The check is skipped, and ERR16 cleared from result_value, when the action-level
                ' table is missing or empty, cas_rn or result_value is null, or result_value does
                ' not parse as a number.
                If Not Efd.package.Tables.Contains("dt_action_level_parameter") OrElse Efd.package.Tables("dt_action_level_parameter").Rows.Count = 0 OrElse row.IsNull("cas_rn") OrElse
                    row.IsNull("result_value") OrElse
                    Not Double.TryParse(row("result_value").ToString(), result_value) Then
                    RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ERR16)
                Else
                    Dim cas_rn As String = row("cas_rn").ToString().Trim()
                    Dim result_unit As String = row("result_unit").ToString.Trim
                    Dim remark As String = row("remark").ToString.Trim
                    Dim sys_loc_code As String = row("sys_loc_code").ToString.Trim

                    Dim index As Integer = 0
                    Dim action_level_code As String = String.Empty

                    ' Only the first entry of actionLevelsList is used, and an empty code clears
                    ' ERR16.
                    action_level_code = actionLevelsList(0).Code
                    If action_level_code = String.Empty Then
                        RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ERR16)
                        Exit Sub
                    End If

                    ' Quotes are doubled so that cas_rn or code values holding apostrophes do not
                    ' break the DataTable.Select filter.
                    Dim statementCrit As String = String.Format("param_code='{0}' and action_level_code='{1}' and (action_level is not null or action_level_note is not null)  ",
                                                                cas_rn.Replace("'", "''"), action_level_code.Replace("'", "''"))

                    Dim rows As DataRow() = Efd.package.Tables("dt_action_level_parameter").Select(statementCrit)
                    If rows.Length > 0 Then

                        ' Only the first matching parameter row is used. The test needs both the
                        ' numeric level and the note, otherwise the else branch clears ERR16.
                        Dim rowL As DataRow = rows(0)

                        If Not rowL.IsNull("action_level") AndAlso Not rowL.IsNull("action_level_note") Then
                            Dim ActionValue As Double = Double.Parse(rowL("action_level").ToString())
                            Dim ActionNote As String = rowL("action_level_note").ToString()
                            Dim sampleDate As DateTime
                            Dim sampleValue As Double
                            Dim counter As Integer = 0
                            Dim IsAfter As Boolean = False
                            Dim actualvalue As Double = 0D

                            actualvalue = Double.Parse(e.Row("result_value").ToString())
                            sampleDate = Date.Parse(e.Row("result_date").ToString())

                            ' Newest field results come first for the same analyte, location and
                            ' remark. With two or fewer rows nothing below runs, and any ERR16
                            ' already on the row is left as it is.
                            Dim fieldRows As DataRow() = FieldResults_v1.Select(String.Format("cas_rn ='{0}' and sys_loc_code='{1}' and remark='{2}' ", cas_rn.Replace("'", "''"), sys_loc_code.Replace("'", "''"), remark.Replace("'", "''")), "result_date DESC")
                            If fieldRows.Count > 2 Then

                                Dim value As Double = 0D
                                For Each rowF As DataRow In fieldRows
                                    ' index starts at 0, so the inner loop sums the three newest
                                    ' values and divides by 3 once index passes 2; for example,
                                    ' 40, 50 and 60 give a value of 50. IsAfter becomes true if
                                    ' any of those three dates is earlier than this row's
                                    ' result_date.
                                    For Each row1 As DataRow In fieldRows
                                        value += Double.Parse(row1("result_value").ToString())
                                        If Date.Parse(row1("result_date").ToString()) < sampleDate Then
                                            IsAfter = True
                                        End If
                                        index += 1
                                        If index > 2 Then
                                            value = value / 3
                                            Exit For
                                        End If
                                    Next
                                    ' The note picks the test. With "%" and no "<", the result
                                    ' must lie within ActionValue percent of the average, so
                                    ' ActionValue 10 and an average of 50 allow 45 to 55.
                                    If ActionNote.ToLower.Contains("%") And Not ActionNote.ToLower.Contains("<") Then
                                        If (Math.Abs(value - actualvalue) <= (value * (Double.Parse(ActionValue) / 100))) Then
                                            counter += 1
                                        End If
                                    ElseIf ActionNote.ToLower.Contains("%") And ActionNote.ToLower.Contains("<") Then
                                        ' With both "%" and "<", a result whose absolute value is
                                        ' below ActionValue also counts, even when it falls
                                        ' outside the percent band.
                                        If Math.Abs(value - actualvalue) <= (value * (Double.Parse(ActionValue) / 100)) Or Math.Abs(actualvalue) < Double.Parse(ActionValue) Then
                                            counter += 1
                                        End If
                                    ElseIf ActionNote.ToLower.Contains("d") Then
                                        ' Any other note containing "d" checks only the rise of
                                        ' the result over the average, so a result below the
                                        ' average always passes this test.
                                        If (actualvalue - value) < Double.Parse(ActionValue) Then
                                            counter += 1
                                        End If
                                    ElseIf Math.Abs(value - actualvalue) <= Double.Parse(ActionValue) Then
                                        counter += 1
                                    End If
                                    ' ERR16 is raised only when the test matched and at least one
                                    ' averaged result predates this one.
                                    If counter >= 1 And IsAfter Then
                                        AddError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ERR16)
                                        Exit Sub
                                    Else
                                        RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ERR16)
                                    End If

                                    ' index is already 3 after the inner loop, so this makes it 4
                                    ' and the method exits after the first outer pass.
                                    index += 1
                                    If index > 2 Then
                                        Exit Sub
                                    End If
                                Next

                            End If
                        Else
                            RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ERR16)
                            Exit Sub
                        End If
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ERR16)
                    End If

                End If
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
                RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ERR16)
            End Try

            row = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Derives the water column length and the NAPL thicknesses on the changed row. A target column
    ''' is written only when its inputs parse, so an earlier value stays otherwise.
    ''' </summary>
    Private Sub EDGE_CALC01(e As DataColumnChangeEventArgs) 'New - 5.3-432 
        If Not IsLoading Then
            Dim lengthOfWater As Decimal = 0D
            Dim lnaplThickness As Decimal = 0D
            Dim depthOfWell As Decimal = 0D
            Dim lnaplDepth As Decimal = 0D
            Dim waterDepth As Decimal = 0D
            Dim dnaplDepth As Decimal = 0D
            Dim mdOfWell As String = String.Empty
            Dim row As DataRow = e.Row
            ' purgeLengthOfWater chooses where the well depth comes from. Any other setting leaves
            ' mdOfWell empty, so the water column and DNAPL thickness are not computed.
            If purgeLengthOfWater.ToLower.Equals("locationv1_total_depth") Then
                Dim rows As DataRow() = Efd.Tables("Location_v1").Select(String.Format("sys_loc_code='{0}'", row("sys_loc_code").ToString.Replace("'", "''")))
                If rows.Length > 0 Then
                    mdOfWell = rows(0)("total_depth").ToString()
                End If
            ElseIf purgeLengthOfWater.ToLower.Equals("waterlevel_purge_measured_depth_of_well") Then
                mdOfWell = row("measured_depth_of_well").ToString()
            End If

            ' LNAPL depth takes priority as the top of the column. Because this is If/ElseIf, an
            ' unparsable lnapl_depth does not fall back to water_level_depth. For example, a well
            ' depth of 30 and an LNAPL depth of 12 give 18.
            If Not row.IsNull("lnapl_depth") AndAlso Not String.IsNullOrEmpty(mdOfWell) Then
                If Decimal.TryParse(row("lnapl_depth").ToString(), lnaplDepth) AndAlso Decimal.TryParse(mdOfWell, depthOfWell) Then
                    lengthOfWater = depthOfWell - lnaplDepth
                    row("length_of_water_column") = lengthOfWater
                End If
            ElseIf Not row.IsNull("water_level_depth") AndAlso Not String.IsNullOrEmpty(mdOfWell) AndAlso Decimal.TryParse(row("water_level_depth").ToString(), waterDepth) AndAlso Decimal.TryParse(mdOfWell, depthOfWell) Then
                lengthOfWater = depthOfWell - waterDepth
                row("length_of_water_column") = lengthOfWater
            End If

            ' LNAPL thickness is the water level depth minus the LNAPL depth, for example 12.5 −
            ' 12.0 = 0.5. It needs both depths but not the well depth.
            If Not row.IsNull("lnapl_depth") AndAlso Not row.IsNull("water_level_depth") _
                AndAlso Decimal.TryParse(row("water_level_depth").ToString(), waterDepth) AndAlso Decimal.TryParse(row("lnapl_depth").ToString(), lnaplDepth) Then
                lnaplThickness = waterDepth - lnaplDepth
                row("lnapl_thickness") = lnaplThickness
            End If
            ' DNAPL thickness runs from the DNAPL surface down to the well depth, for example 30 −
            ' 27.5 = 2.5. The lnaplThickness variable is reused to hold it.
            If Not row.IsNull("dnapl_depth") AndAlso Not String.IsNullOrEmpty(mdOfWell) AndAlso Decimal.TryParse(row("dnapl_depth").ToString(), dnaplDepth) AndAlso Decimal.TryParse(mdOfWell, depthOfWell) Then
                lnaplThickness = depthOfWell - dnaplDepth
                row("dnapl_thickness") = lnaplThickness
            End If
            row = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Screen length is taken from the Location_v1 row for the changed row's sys_loc_code, not from
    ''' the changed row itself.
    ''' </summary>
    Private Sub CalculateScreenLength(e As DataColumnChangeEventArgs) 'New - 5.3- 488
        If Not IsLoading AndAlso IsEdge Then
            Dim calculateddepth As Decimal = 0D
            Dim topOfScreen As String = "depth_to_top_of_screen"
            Dim bottomOfScreen As String = "depth_to_bottom_of_screen"
            Dim topOfScreenValue As String = String.Empty
            Dim bottomOfScreenValue As String = String.Empty
            Dim topDepthVal As Decimal = 0D
            Dim bottomDepthVal As Decimal = 0D
            Dim syslocCode As String = String.Empty
            Dim row As System.Data.DataRow = e.Row
            syslocCode = row("sys_loc_code").ToString
            Dim expr As String = String.Format("sys_loc_code='{0}'", syslocCode.Replace("'", "''"))
            Dim foundRows As DataRow() = Efd.Tables("Location_v1").Select(expr)
            If foundRows.Length > 0 Then
                topOfScreenValue = foundRows(0)(topOfScreen).ToString()
                bottomOfScreenValue = foundRows(0)(bottomOfScreen).ToString()
            Else
                topOfScreenValue = String.Empty
                bottomOfScreenValue = String.Empty
            End If

            ' A missing location, blank depths or unparsable depths all set screen_length to an
            ' empty string.
            If Len(topOfScreenValue) > 0 AndAlso
                Len(bottomOfScreenValue) > 0 Then
                If Decimal.TryParse(topOfScreenValue, topDepthVal) AndAlso
                    Decimal.TryParse(bottomOfScreenValue, bottomDepthVal) Then
                    ' Abs makes the result the same whichever depth is larger. For example, a top
                    ' of 5 and a bottom of 15.5 give 10.5, which is rounded to three decimals and
                    ' stored as text.
                    calculateddepth = Math.Round(Math.Abs(bottomDepthVal - topDepthVal), 3)
                    row("screen_length") = calculateddepth.ToString()
                Else
                    row("screen_length") = String.Empty
                End If
            Else
                row("screen_length") = String.Empty
            End If
            row = Nothing
        End If
    End Sub

End Class
