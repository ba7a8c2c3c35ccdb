' Validates and derives field-measurement values for an EddCustomHandler. Two column-change checks
' pass a per-column Boolean to ValueExistCheck on water level and soil gas rows. Four routines
' fill in flow values. CalculateFlowMeasure computes each measurement row's interval flow, and
' CalculateFlowRow then rolls all measurement rows of one location and sample into a single Flow
' row. CalculateFlow applies a per-location rating curve to a gauge reading, with coefficients
' cached in flowCoeff after their first lookup in Recent_Flow, and CalculateCulvertFlow uses the
' wetted area of a partly filled round culvert. Units are built by appending "3/s" or "/s" to
' length units, and problems are reported by writing resource messages into value or unit columns
' instead of numbers.
Imports System.Linq
Imports SyreRa.EDP
Imports SyreRa.Common
Imports SyreRa.Common.Utility
Imports SyreRa.Common.Formulas
Imports SyreRa.EDP.Utilities
Imports Microsoft.SqlServer.Types
Imports DRAREVAN.CoC
Imports DRAREVAN.EventWaterLevel

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region "Variables"


#Region "Tables"


#End Region

#Region "Privates"
    
    

#End Region

#End Region

#Region "WaterLevelDataCheck"
    
    ''' <summary>
    ''' Data check for water level data
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub WaterLevelDataCheck(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ' Everything below needs location, date and dip_or_elevation set, with that value equal to
        ' "dip" in any case. Any other row takes the reset branch at the end.
        If Not e.Row.IsNull("sys_loc_code") AndAlso Not e.Row.IsNull("measurement_date") AndAlso Not e.Row.IsNull("dip_or_elevation") AndAlso e.Row.Item("dip_or_elevation").ToString.ToLower.Equals("dip") Then
            ' This records that a dip row was checked, so the next change to a row that does not
            ' qualify replays the True calls for all five dependent columns once. The field is
            ' shared by every row of the handler; it is not kept per row.
            _waterLevelDataCheckReset = True

            If e.Column.ColumnName.ToLower.Equals("dip_or_elevation") OrElse e.Column.ColumnName.ToLower.Equals("fld_qualifier") OrElse e.Column.ColumnName.ToLower.Equals("measured_depth_of_well") Then
                ValueExistCheck(e.Row, "measured_depth_of_well", Not String.IsNullOrEmpty(e.Row.Item("fld_qualifier").ToString))
            End If

            ' Null and empty both read as missing here and in the checks below, because
            ' DBNull.ToString returns an empty string.
            Dim waterLevelDepthNull As Boolean = String.IsNullOrEmpty(e.Row.Item("water_level_depth").ToString)
            ' Only the letter "y", in any case, counts as dry; values such as "yes" or "1" do not.
            Dim isDry As Boolean = e.Row.Item("dry_indicator_yn").ToString.ToLower.Equals("y")

            ' measured_depth_of_well gets False for dry rows and True otherwise, whichever column
            ' changed.
            If isDry Then
                ValueExistCheck(e.Row, "measured_depth_of_well", False)
            Else
                ValueExistCheck(e.Row, "measured_depth_of_well", True)
            End If

            ' This branch handles a wet dip with no depth reading yet; the else branch covers a
            ' recorded depth or a dry well.
            If waterLevelDepthNull AndAlso Not isDry Then
                Select Case e.Column.ColumnName.ToLower
                    ' Changing depth, dry flag or dip type sets True for equipment_code and
                    ' water_level_depth. It sets False for both qualifier columns unless an LNAPL
                    ' or DNAPL depth is present.
                    Case "water_level_depth", "dry_indicator_yn", "dip_or_elevation"
                        ValueExistCheck(e.Row, "equipment_code", True)
                        ValueExistCheck(e.Row, "water_level_depth", True)
                        If String.IsNullOrEmpty(e.Row.Item("lnapl_depth").ToString) AndAlso String.IsNullOrEmpty(e.Row.Item("dnapl_depth").ToString) Then
                            ValueExistCheck(e.Row, "fld_qualifier", False)
                            ValueExistCheck(e.Row, "fld_qualifier_note", False)
                        End If
                    ' Entering either NAPL depth switches both qualifier columns to True. Clearing
                    ' both NAPL depths leaves them as they were until another listed column
                    ' changes.
                    Case "lnapl_depth", "dnapl_depth"
                        If Not String.IsNullOrEmpty(e.Row.Item("lnapl_depth").ToString) OrElse Not String.IsNullOrEmpty(e.Row.Item("dnapl_depth").ToString) Then
                            ValueExistCheck(e.Row, "fld_qualifier", True)
                            ValueExistCheck(e.Row, "fld_qualifier_note", True)
                        End If
                    Case "measurement_date"
                        If String.IsNullOrEmpty(e.Row.Item("lnapl_depth").ToString) AndAlso String.IsNullOrEmpty(e.Row.Item("dnapl_depth").ToString) Then
                            ValueExistCheck(e.Row, "fld_qualifier", False)
                            ValueExistCheck(e.Row, "fld_qualifier_note", False)
                        End If
                    ' Each qualifier column, when edited with no NAPL depth present, re-applies
                    ' False only to itself.
                    Case "fld_qualifier"
                        If String.IsNullOrEmpty(e.Row.Item("lnapl_depth").ToString) AndAlso String.IsNullOrEmpty(e.Row.Item("dnapl_depth").ToString) Then
                            ValueExistCheck(e.Row, "fld_qualifier", False)
                        End If
                    Case "fld_qualifier_note"
                        If String.IsNullOrEmpty(e.Row.Item("lnapl_depth").ToString) AndAlso String.IsNullOrEmpty(e.Row.Item("dnapl_depth").ToString) Then
                            ValueExistCheck(e.Row, "fld_qualifier_note", False)
                        End If
                End Select
            Else
                Select Case e.Column.ColumnName.ToLower
                    Case "water_level_depth", "dry_indicator_yn", "dip_or_elevation"
                        ' With a depth recorded or a dry well, both qualifier columns get True and
                        ' equipment_code gets False.
                        ValueExistCheck(e.Row, "fld_qualifier", True)
                        ValueExistCheck(e.Row, "fld_qualifier_note", True)
                        ValueExistCheck(e.Row, "equipment_code", False)
                        ' A dry well gets True for water_level_depth and a measured depth gets
                        ' False. For example, dry_indicator_yn "Y" with an empty depth gives True.
                        If isDry Then
                            ValueExistCheck(e.Row, "water_level_depth", True)
                        Else
                            ValueExistCheck(e.Row, "water_level_depth", False)
                        End If
                    Case "measurement_date"
                        ValueExistCheck(e.Row, "equipment_code", False)
                        If isDry Then
                            ValueExistCheck(e.Row, "water_level_depth", True)
                        Else
                            ValueExistCheck(e.Row, "water_level_depth", False)
                        End If
                    ' Editing equipment_code itself re-applies False only to that column.
                    Case "equipment_code"
                        ValueExistCheck(e.Row, "equipment_code", False)
                End Select
            End If
        Else
            ' This runs for a row that lacks a key value or is not a dip. It fires only once after
            ' a qualifying check, restoring True for all five columns, then clears the field so
            ' later non-qualifying edits skip it.
            If _waterLevelDataCheckReset Then
                _waterLevelDataCheckReset = False
                ValueExistCheck(e.Row, "measured_depth_of_well", True)
                ValueExistCheck(e.Row, "equipment_code", True)
                ValueExistCheck(e.Row, "water_level_depth", True)
                ValueExistCheck(e.Row, "fld_qualifier", True)
                ValueExistCheck(e.Row, "fld_qualifier_note", True)
            End If
        End If
    End Sub

#End Region

#Region "SoilGasDataCheck"
    
    ''' <summary>
    ''' Data check for soil gas data
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SoilGasDataCheck(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ' Soil gas checks need location and survey date, so changes made before both are set do
        ' nothing. IsNull tests DBNull only, so an empty string counts as present.
        If Not e.Row.IsNull("sys_loc_code") AndAlso Not e.Row.IsNull("survey_date") Then
            ' With a reading present, unit, equipment and technician get False and both qualifier
            ' columns get True. Without a reading, the qualifiers and technician get False and
            ' unit and equipment get True.
            If Not e.Row.IsNull("reading") Then
                Select Case e.Column.ColumnName.ToLower
                    Case "survey_date", "reading"
                        ValueExistCheck(e.Row, "reading_unit", False)
                        ValueExistCheck(e.Row, "equipment_code", False)
                        ValueExistCheck(e.Row, "technician", False)
                        ValueExistCheck(e.Row, "fld_qualifier", True)
                        ValueExistCheck(e.Row, "fld_qualifier_note", True)
                    ' Edits to a single column re-apply only that column's flag, matching the
                    ' value the full pass above gives it.
                    Case "reading_unit"
                        ValueExistCheck(e.Row, "reading_unit", False)
                    Case "equipment_code"
                        ValueExistCheck(e.Row, "equipment_code", False)
                    Case "technician"
                        ValueExistCheck(e.Row, "technician", False)
                End Select
            Else
                Select Case e.Column.ColumnName.ToLower
                    Case "survey_date", "reading"
                        ValueExistCheck(e.Row, "fld_qualifier", False)
                        ValueExistCheck(e.Row, "fld_qualifier_note", False)
                        ValueExistCheck(e.Row, "technician", False)
                        ValueExistCheck(e.Row, "reading_unit", True)
                        ValueExistCheck(e.Row, "equipment_code", True)
                    Case "fld_qualifier"
                        ValueExistCheck(e.Row, "fld_qualifier", False)
                    Case "fld_qualifier_note"
                        ValueExistCheck(e.Row, "fld_qualifier_note", False)
                    ' technician receives False in both branches, so its flag does not depend on
                    ' whether a reading exists.
                    Case "technician"
                        ValueExistCheck(e.Row, "technician", False)
                End Select
            End If
        End If
    End Sub

#End Region

#Region "AfterFlowLoad"
    
    ''' <summary>
    ''' Event that fires after flow table is load
    ''' </summary>
    ''' <param name="table"></param>
    Private Sub AfterFlowLoad(table As EddTable)
    End Sub
#End Region

#Region "CalculateCulvertFlow"
    ''' <summary>
    ''' Computes instant flow for a partly filled round culvert. Width is the pipe diameter and
    ''' depth the water height, and the wetted circular-segment area times velocity gives flow. Rows
    ''' whose method lacks "culvert" (in any case) are left untouched.
    ''' </summary>
    Private Sub CalculateCulvertFlow(ByVal row As DataRow)
        If (Not row.IsNull("flow_method") AndAlso row.Item("flow_method").ToLower.Contains("culvert")) Then
            Dim en = -1.0
            Dim ew = -1.0
            Dim ev = -1.0
            ' All three values must be present and numeric. Otherwise nothing is written, and
            ' earlier values or messages stay.
            If (Not row.IsNull("depth")) AndAlso (Not row.IsNull("width")) AndAlso (Not row.IsNull("velocity")) AndAlso (Double.TryParse(row.Item("depth"), en)) AndAlso (Double.TryParse(row.Item("width"), ew)) AndAlso (Double.TryParse(row.Item("velocity"), ev)) Then
                ' theta is the central angle of the wetted segment, found from the distance
                ' between pipe centre and water surface. Example: width 2 and depth 1 give (1 −
                ' 1)/1 = 0, Acos 0 = π/2, so theta = π.
                Dim theta = 2 * Math.Acos((ew / 2 - en) / (ew / 2))
                ' Segment area is r²(θ − sin θ)/2 with r = width/2. For width 2 and depth 1 this
                ' is (π − 0)/2 ≈ 1.571, half the pipe.
                Dim echiev = (Math.Pow(ew / 2, 2) * (theta - Math.Sin(theta))) / 2

                ' With that area and velocity 0.5, instant_flow is Round(0.785, 3) = 0.785.
                row.Item("instant_flow") = Math.Round((echiev * row.Item("velocity")), 3)
                ' The unit is the depth unit with "3/s" appended, so "ft" becomes "ft3/s";
                ' velocity's unit is not checked.
                row.Item("instant_flow_unit") = row.Item("depth_unit").ToString & "3/s"

                ' A depth above the width or below zero puts Acos's argument outside [-1, 1].
                ' Math.Acos then returns NaN, so the calculation is flagged in remark instead.
                If (Double.IsNaN(row.Item("instant_flow"))) Then

                    row.Item("remark") += My.Resources.InvalidCalculation
                Else

                    ' The populated note is appended only if remark lacks it, so recalculating a
                    ' row does not repeat it. A "; " separator is added only when remark already
                    ' has text.
                    If (row.IsNull("remark")) OrElse (Not row.Item("remark").ToString.Contains(My.Resources.EDPPopulatedInstantFlow)) Then
                        If (row.Item("remark").ToString.Length > 0) Then
                            row.Item("remark") += "; "
                        End If
                        row.Item("remark") += My.Resources.EDPPopulatedInstantFlow
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "CalculateFlow"
    
    ''' <summary>
    ''' For using cache to calculate instant flow
    ''' </summary>
    ''' <param name="row"></param>
    Private Sub CalculateFlow(ByVal row As DataRow)
        ' Rating-curve flow applies only when the location is set, flow_method contains "curve" in
        ' any case, and gauge is numeric and has a unit.
        Dim gauge As Double
        If (Not row.IsNull("sys_loc_code") AndAlso
                row.Item("flow_method").ToString.ToLower.Contains("curve") AndAlso
                Not row.IsNull("gauge") AndAlso Double.TryParse(row.Item("gauge"), gauge) AndAlso
                Not row.IsNull("gauge_unit")) Then
            Dim flowValue As Double
            Dim sysLOCCode = CStr(row.Item("sys_loc_code"))
            ' flowCoeff caches coefficients per sys_loc_code. A cached location skips the
            ' Recent_Flow lookup, and its values are still copied into the row's coefficient
            ' columns.
            If (flowCoeff.ContainsKey(sysLOCCode)) Then
                row.Item("power_coefficient_a") = flowCoeff.Item(sysLOCCode).A
                row.Item("power_coefficient_b") = flowCoeff.Item(sysLOCCode).B

                If (flowCoeff.Item(sysLOCCode).HasC) Then
                    row.Item("y_intercept_c") = flowCoeff.Item(sysLOCCode).Intercept_C

                    ' With intercept C the curve is Q = A·(gauge − C)^B. For example, A 2, B 1.5,
                    ' C 1 and gauge 5 give 2·4^1.5 = 16. A gauge below C with a fractional B
                    ' yields NaN from Math.Pow.
                    flowValue = flowCoeff.Item(sysLOCCode).A * Math.Pow((gauge - flowCoeff.Item(sysLOCCode).Intercept_C), flowCoeff.Item(sysLOCCode).B)
                    row.Item("instant_flow") = Math.Round(flowValue, 3)
                    row.Item("instant_flow_unit") = row.Item("gauge_unit").ToString & "3/s"
                Else
                    ' Without C the curve is inverted: Q = 10^((log gauge − log A)/B) =
                    ' (gauge/A)^(1/B). For example, A 2, B 0.5 and gauge 4 give (4/2)^2 = 4.
                    flowValue = Math.Pow(10, (Math.Log10(gauge) - Math.Log10(flowCoeff.Item(sysLOCCode).A)) / flowCoeff.Item(sysLOCCode).B)
                    row.Item("instant_flow") = Math.Round(flowValue, 3)
                    row.Item("instant_flow_unit") = row.Item("gauge_unit").ToString & "3/s"
                End If
            Else
                ' Single quotes in the code are doubled so the Select filter stays a valid string
                ' literal. Only the first matching Recent_Flow row is used.
                Dim rows = Efd.Tables("Recent_Flow").Select(String.Format("sys_loc_code = '{0}'", row.Item("sys_loc_code").ToString.Replace("'", "''")))
                If (rows.Length > 0) Then
                    Dim coeffA As Double
                    Dim coeffB As Double
                    ' A and B must both parse. C is optional and chooses between the two formulas,
                    ' the same choice made for cached entries.
                    If (Double.TryParse(rows(0).Item("power_coefficient_a").ToString, coeffA) AndAlso Double.TryParse(rows(0).Item("power_coefficient_b").ToString, coeffB)) Then
                        row.Item("power_coefficient_a") = coeffA
                        row.Item("power_coefficient_b") = coeffB

                        Dim coeffC As Double
                        If (Not rows(0).IsNull("y_intercept_c") AndAlso Double.TryParse(rows(0).Item("y_intercept_c").ToString, coeffC)) Then
                            row.Item("y_intercept_c") = coeffC

                            ' Entries are cached only after a successful parse, so locations with
                            ' bad or absent coefficients are looked up again on every call. Cached
                            ' entries are not refreshed here if Recent_Flow changes later.
                            flowCoeff.Add(sysLOCCode, New Coefficients(coeffA, coeffB, coeffC))

                            flowValue = coeffA * Math.Pow((gauge - coeffC), coeffB)
                            row.Item("instant_flow") = Math.Round(flowValue, 3)
                            row.Item("instant_flow_unit") = row.Item("gauge_unit").ToString & "3/s"
                        Else
                            flowCoeff.Add(sysLOCCode, New Coefficients(coeffA, coeffB))

                            flowValue = Math.Pow(10, (Math.Log10(gauge) - Math.Log10(coeffA)) / coeffB)
                            row.Item("instant_flow") = Math.Round(flowValue, 3)
                            row.Item("instant_flow_unit") = row.Item("gauge_unit").ToString & "3/s"
                        End If
                    Else
                        ' Failures write a resource message into instant_flow itself instead of a
                        ' number, and leave the unit untouched.
                        row.Item("instant_flow") = My.Resources.CoefficientError
                    End If
                Else
                    row.Item("instant_flow") = My.Resources.CoefficientNotFound
                End If
            End If
        End If
    End Sub
#End Region

#Region "CalculateFlowMeasure"
    ''' <summary>
    ''' Computes interval flow for one measurement row as interval width × velocity × depth.
    ''' Volumetric and culvert rows, and rows without a method, skip the calculation and only have
    ''' this routine's stale messages cleared.
    ''' </summary>
    Private Sub CalculateFlowMeasure(ByVal flowMeasureRow As DataRow)
        Dim depth As Double
        Dim interval As Double
        If (Not flowMeasureRow.IsNull("flow_method") AndAlso Not flowMeasureRow.Item("flow_method").ToString.ToLower.Contains("volumetric") AndAlso Not flowMeasureRow.Item("flow_method").ToString.ToLower.Contains("culvert")) Then
            Dim velocity As Double
            ' All three values must be present and numeric; if any one fails, interval_flow gets
            ' the missing-values message.
            If ((Not flowMeasureRow.IsNull("interval") AndAlso Double.TryParse(flowMeasureRow.Item("interval").ToString, interval) AndAlso Not flowMeasureRow.IsNull("velocity") And Double.TryParse(flowMeasureRow.Item("velocity").ToString, velocity) AndAlso Not flowMeasureRow.IsNull("depth") And Double.TryParse(flowMeasureRow.Item("depth").ToString, depth))) Then

                ' The units must agree: interval and depth must be equal ignoring case, and
                ' velocity must equal the interval unit plus "/s". For example, "ft", "ft" and
                ' "ft/s" pass, but "m/s" with "ft" does not.
                If ((Not flowMeasureRow.IsNull("interval_unit")) AndAlso (Not flowMeasureRow.IsNull("velocity_unit")) AndAlso (Not flowMeasureRow.IsNull("depth_unit"))) AndAlso (flowMeasureRow.Item("interval_unit").ToString.ToLower = flowMeasureRow.Item("depth_unit").ToString.ToLower) AndAlso (flowMeasureRow.Item("interval_unit").ToString.ToLower & "/s" = flowMeasureRow.Item("velocity_unit").ToString.ToLower) Then
                    ' For example, interval 2, velocity 0.5 and depth 1.5 give 1.5. The unit
                    ' "ft3/s" is built from the interval unit as typed.
                    flowMeasureRow.Item("interval_flow") = interval * velocity * depth
                    flowMeasureRow.Item("interval_flow_unit") = flowMeasureRow.Item("interval_unit").ToString + "3/s"
                Else
                    ' On a unit mismatch the message goes into the unit column, and a leftover
                    ' missing-values message in interval_flow is cleared. A numeric interval_flow
                    ' from before is kept.
                    flowMeasureRow.Item("interval_flow_unit") = My.Resources.UnitsDoNotMatch
                    If ((Not flowMeasureRow.IsNull("interval_flow"))) AndAlso (flowMeasureRow.Item("interval_flow").ToString.Equals(My.Resources.IntervalVelDepthMissing)) Then
                        flowMeasureRow.Item("interval_flow") = Nothing
                    End If
                End If
            Else
                flowMeasureRow.Item("interval_flow") = My.Resources.IntervalVelDepthMissing
            End If
        Else
            ' Methods this routine does not compute keep their own interval_flow. Only its
            ' messages are removed; otherwise CalculateFlowRow would report them as non-numeric
            ' flows.
            If ((Not flowMeasureRow.IsNull("interval_flow"))) AndAlso (flowMeasureRow.Item("interval_flow").ToString.Equals(My.Resources.IntervalVelDepthMissing)) Then
                flowMeasureRow.Item("interval_flow") = Nothing
            End If
            If ((Not flowMeasureRow.IsNull("interval_flow_unit"))) AndAlso (flowMeasureRow.Item("interval_flow_unit").ToString.Equals(My.Resources.UnitsDoNotMatch)) Then
                flowMeasureRow.Item("interval_flow_unit") = Nothing
            End If
        End If
    End Sub
#End Region

#Region "CalculateFlowRow"
    ''' <summary>
    ''' Rolls all measurement rows of a sample up into one Flow row, with averaged velocity and
    ''' summed or averaged flow. Messages replace the values when the rows disagree. A
    ''' measurement without a location or sample code is not rolled up.
    ''' </summary>
    Private Sub CalculateFlowRow(ByVal flowMeasureRow As DataRow)
        ' Both codes are needed because they select the group of measurement rows and the matching
        ' Flow row.
        If (Not flowMeasureRow.IsNull("sys_sample_code")) AndAlso (Not flowMeasureRow.IsNull("sys_loc_code")) Then
            Dim velocityForFlow As String = Nothing
            Dim instantVelocity As Double
            Dim instantVelocityTotal As Double?
            ' The changed row's velocity unit, its interval-flow unit, and whether it has each
            ' value form the reference every group member is compared with.
            Dim instantVelocityUnit As String = flowMeasureRow.Item("velocity_unit").ToString
            Dim instantVelocityNotNull As Boolean = Not flowMeasureRow.IsNull("velocity")

            Dim flowForFlow As String = Nothing
            Dim instantIntervalFlow As Double
            Dim instantIntervalFlowTotal As Double?
            Dim instantIntervalFlowUnit As String = flowMeasureRow.Item("interval_flow_unit").ToString
            Dim instantFlowNotNull As Boolean = Not flowMeasureRow.IsNull("interval_flow")

            Dim interval As Double

            ' The group includes the changed row itself when that row is in this table. Codes are
            ' quote-escaped for the Select filter.
            Dim instantSampleFlowMeasures = flowMeasureRow.Table.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", flowMeasureRow.Item("sys_loc_code").ToString.Replace("'", "''"), flowMeasureRow.Item("sys_sample_code").ToString.Replace("'", "''")))

            For Each instantSampleFlowMeasureRow In instantSampleFlowMeasures
                Dim instantFlowMethod As String = instantSampleFlowMeasureRow.Item("flow_method").ToString
                ' A member with no method, or with a method differing from the changed row's
                ' (case-sensitive), stops the loop. It puts the same kind of message into both
                ' velocity and flow.
                If (String.IsNullOrEmpty(instantFlowMethod)) Then
                    velocityForFlow = String.Format(My.Resources.FlowMethodsEmpty)
                    flowForFlow = String.Format(My.Resources.FlowMethodsEmpty)
                    Exit For
                ElseIf (instantFlowMethod <> flowMeasureRow.Item("flow_method").ToString) Then
                    velocityForFlow = String.Format(My.Resources.VelocityFlowMethodsDifferent, (instantSampleFlowMeasureRow.Item("flow_method").ToString), (flowMeasureRow.Item("flow_method").ToString))
                    flowForFlow = String.Format(My.Resources.FlowMethodsDifferent, (instantSampleFlowMeasureRow.Item("flow_method").ToString), (flowMeasureRow.Item("flow_method").ToString))
                    Exit For
                End If

                ' Once a velocity message is set, velocity stops accumulating but flows go on; the
                ' message takes priority over any total.
                If (velocityForFlow Is Nothing) Then
                    If Not instantSampleFlowMeasureRow.IsNull("velocity") AndAlso instantVelocityNotNull Then
                        If Double.TryParse(instantSampleFlowMeasureRow.Item("velocity").ToString, instantVelocity) Then
                            If (instantSampleFlowMeasureRow.Item("velocity_unit").ToString = instantVelocityUnit) Then
                                instantVelocityTotal = If(instantVelocityTotal, 0) + instantVelocity
                            Else
                                ' Other units are converted through rt_unit_conversion_factor,
                                ' found by its key (from unit, to unit). With no such pair, a
                                ' message replaces the average.
                                Dim unitRow = CType(Efd.package, DataSet).Tables("rt_unit_conversion_factor").Rows.Find(New Object() {instantSampleFlowMeasureRow.Item("velocity_unit").ToString, instantVelocityUnit})
                                If (unitRow IsNot Nothing) Then
                                    instantVelocityTotal = If(instantVelocityTotal, 0) + (instantVelocity * CDbl(unitRow.Item("conversion_factor")))
                                Else
                                    velocityForFlow = String.Format(My.Resources.VelocityAvgUnitDiff, (instantSampleFlowMeasureRow.Item("velocity_unit").ToString), (instantVelocityUnit))
                                End If
                            End If
                        Else
                            velocityForFlow = String.Format(My.Resources.VelocityAvgnotNumeric, (instantSampleFlowMeasureRow.Item("velocity").ToString))
                        End If
                    ElseIf (instantFlowMethod.ToLower.Contains("culvert") OrElse instantVelocityNotNull = instantSampleFlowMeasureRow.IsNull("velocity")) Then
                        velocityForFlow = My.Resources.VelocityAvgMissingVelocity
                    End If
                End If

                If (flowForFlow Is Nothing) Then
                    If (Not instantSampleFlowMeasureRow.IsNull("interval_flow") AndAlso instantFlowNotNull = True) Then
                        If Double.TryParse(instantSampleFlowMeasureRow.Item("interval_flow").ToString, instantIntervalFlow) Then
                            ' Interval flows in another unit are scaled into the changed row's
                            ' unit before summing; for example, a factor of 1000 turns 0.002 into
                            ' 2.
                            If (instantSampleFlowMeasureRow.Item("interval_flow_unit").ToString <> instantIntervalFlowUnit) Then
                                Dim unitRow = CType(Efd.package, DataSet).Tables("rt_unit_conversion_factor").Rows.Find(New Object() {instantSampleFlowMeasureRow.Item("interval_flow_unit").ToString, instantIntervalFlowUnit})
                                If (unitRow IsNot Nothing) Then
                                    instantIntervalFlow = instantIntervalFlow * CDbl(unitRow.Item("conversion_factor"))
                                Else
                                    flowForFlow = String.Format(My.Resources.FlowTotalUnitsDiff, (instantSampleFlowMeasureRow.Item("interval_flow_unit").ToString), (instantIntervalFlowUnit))
                                End If
                            End If

                            If (flowForFlow Is Nothing) Then
                                ' Volumetric rows hold a volume per interval, so each is divided
                                ' by its interval to give a rate; for example, 10 over 20 adds
                                ' 0.5.
                                If (instantFlowMethod.ToLower.Contains("volumetric")) Then
                                    If (Not instantSampleFlowMeasureRow.IsNull("interval") AndAlso Double.TryParse(instantSampleFlowMeasureRow.Item("interval").ToString, interval)) Then
                                        instantIntervalFlowTotal = If(instantIntervalFlowTotal, 0) + (instantIntervalFlow / interval)
                                    Else
                                        flowForFlow = String.Format(My.Resources.FlowIntervalValuesNull, (instantSampleFlowMeasureRow.Item("interval").ToString))
                                    End If
                                Else
                                    ' Other methods add section flows into one total.
                                    instantIntervalFlowTotal = If(instantIntervalFlowTotal, 0) + instantIntervalFlow
                                End If
                            End If
                        Else
                            flowForFlow = String.Format(My.Resources.FlowTotalNotNumeric, (instantSampleFlowMeasureRow.Item("interval_flow").ToString))
                        End If
                    ElseIf (Not instantFlowMethod.ToLower.Contains("culvert") OrElse instantFlowNotNull = instantSampleFlowMeasureRow.IsNull("interval_flow")) Then
                        flowForFlow = My.Resources.FlowTotalMissingInterval
                    End If
                End If
            Next

            ' The first non-comment Flow row with the same codes is reused, so repeated roll-ups
            ' update a single row.
            Dim flowRows = CType(Flow, DataTable).Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", flowMeasureRow.Item("sys_loc_code").ToString.Replace("'", "''"), flowMeasureRow.Item("sys_sample_code").ToString.Replace("'", "''")))
            Dim flowRow As DataRow = Nothing

            For Each row In flowRows
                If Not Efd.IsCommentRow(row) Then
                    flowRow = row
                    Exit For
                End If
            Next

            If (flowRow Is Nothing) Then
                ' If no such row exists, a new one is started from the changed row's date, codes
                ' and task, with measurement_date copied into measurement_start_date.
                flowRow = CType(Flow, DataTable).NewRow()
                flowRow.Item("measurement_start_date") = flowMeasureRow.Item("measurement_date")
                flowRow.Item("sys_loc_code") = flowMeasureRow.Item("sys_loc_code")
                flowRow.Item("sys_sample_code") = flowMeasureRow.Item("sys_sample_code")
                flowRow.Item("task_code") = flowMeasureRow.Item("task_code")
                CType(Flow, DataTable).Rows.Add(flowRow)
            End If

            flowRow.Item("flow_method") = flowMeasureRow.Item("flow_method")

            ' A flow message goes into instant_flow instead of a number. With neither a message
            ' nor a total, the value is cleared.
            If flowForFlow IsNot Nothing Then
                flowRow.Item("instant_flow") = flowForFlow
            ElseIf instantIntervalFlowTotal IsNot Nothing Then
                ' For volumetric rows the result is the average rate over all rows in the group.
                ' For example, rates 0.5 and 0.6 give Round(1.1/2, 3) = 0.55, with a unit joined
                ' as flow unit, "/", interval unit.
                If flowRow.Item("flow_method").ToLower.Contains("volumetric") Then
                    flowRow.Item("instant_flow") = Math.Round(instantIntervalFlowTotal.Value / instantSampleFlowMeasures.Length, 3)
                    flowRow.Item("instant_flow_unit") = instantIntervalFlowUnit & "/" & flowMeasureRow.Item("interval_unit").ToString
                Else
                    ' Section methods keep the summed interval flows as the channel flow, rounded
                    ' to three places, in the changed row's unit.
                    flowRow.Item("instant_flow") = Math.Round(instantIntervalFlowTotal.Value, 3)
                    flowRow.Item("instant_flow_unit") = instantIntervalFlowUnit
                End If
                ' The populated note is added once, with "; " before it when remark already has
                ' text.
                If (flowRow.IsNull("remark")) OrElse (Not flowRow.Item("remark").ToString.Contains(My.Resources.EDPPopulatedInstantFlow)) Then
                    If (flowRow.Item("remark").ToString.Length > 0) Then
                        flowRow.Item("remark") += "; "
                    End If
                    flowRow.Item("remark") += My.Resources.EDPPopulatedInstantFlow
                End If

            Else
                flowRow.Item("instant_flow") = DBNull.Value
            End If

            If velocityForFlow IsNot Nothing Then
                flowRow.Item("velocity") = velocityForFlow
            ElseIf instantVelocityTotal IsNot Nothing Then
                ' Velocity is averaged over every row in the group. A row is left out only by
                ' setting a message, so the count matches the rows summed; for example, 0.4 and
                ' 0.6 give 0.5.
                flowRow.Item("velocity") = Math.Round(instantVelocityTotal.Value / instantSampleFlowMeasures.Length, 3)
                flowRow.Item("velocity_unit") = instantVelocityUnit
                If (flowRow.IsNull("remark")) OrElse (Not flowRow.Item("remark").ToString.Contains(My.Resources.EDPVelocityPopulated)) Then
                    If (flowRow.Item("remark").ToString.Length > 0) Then
                        flowRow.Item("remark") += "; "
                    End If
                    flowRow.Item("remark") += My.Resources.EDPVelocityPopulated
                End If

                ' For culverts, flow is recomputed from the Flow row's own depth and width with
                ' the averaged velocity, using the segment area from CalculateCulvertFlow. This
                ' overwrites instant_flow set above; without depth and width, that earlier value
                ' stays.
                If (flowRow.Item("flow_method").ToLower.Contains("culvert")) Then
                    Dim h = -1.0
                    Dim w = -1.0
                    If (Not flowRow.IsNull("depth")) AndAlso (Not flowRow.IsNull("width")) AndAlso (Double.TryParse(flowRow.Item("depth"), h)) AndAlso (Double.TryParse(flowRow.Item("width"), w)) Then
                        Dim theta = 2 * Math.Acos((w / 2 - h) / (w / 2))
                        Dim area = (Math.Pow(w / 2, 2) * (theta - Math.Sin(theta))) / 2
                        flowRow.Item("instant_flow") = Math.Round(area * (instantVelocityTotal.Value / instantSampleFlowMeasures.Length), 3)
                        flowRow.Item("instant_flow_unit") = flowRow.Item("depth_unit").ToString & "3/s"

                        If (flowRow.IsNull("remark")) OrElse (Not flowRow.Item("remark").ToString.Contains(My.Resources.EDPPopulatedInstantFlow)) Then
                            If (flowRow.Item("remark").ToString.Length > 0) Then
                                flowRow.Item("remark") += "; "
                            End If
                            flowRow.Item("remark") += My.Resources.EDPPopulatedInstantFlow
                        End If
                    End If
                End If
            Else
                ' Velocity is cleared when there is no message and nothing was summed, for example
                ' when the changed row has no velocity.
                flowRow.Item("velocity") = DBNull.Value
            End If
        End If
    End Sub
#End Region

End Class
