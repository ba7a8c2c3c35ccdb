Imports SyreRa.EDP
Imports System.Xml.Serialization
Imports System.Math
Imports log4net
Imports SyreRa.EDGE.Probes
Imports Infragistics.Win.UltraWinGrid


Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region "Private and Public Variables"

    'Private field validation error checking

    'Private tables

    ''' <summary>
    ''' Check the calibration value against the action level of the equipment type
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EDGE_CalibrationCalc(ByVal e As DataColumnChangeEventArgs)
        If IsEdge Then


            Dim actionlevel As String = String.Empty
            Dim dataRow = e.Row
            Try
                actionlevel = dataRow("Equipment_Type").ToString().Trim()
                Dim param_cd As String = dataRow("Param_code").ToString().Trim()

                Dim calibrationValue As Double = 0
                Dim per As String = String.Empty
                ' If the action-level table is missing or empty, param_code is null, or the
                ' calibration value is not numeric, the error is cleared rather than raised.
                If ((Efd.package).Tables.Contains("dt_action_level_parameter") = False) OrElse ((Efd.package).Tables("dt_action_level_parameter").Rows.Count = 0) OrElse (dataRow.IsNull("param_code")) OrElse
                    (Double.TryParse(dataRow("Calibration_Value").ToString(), calibrationValue) = False) Then
                    RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                Else
                    If (actionlevel = String.Empty) Then
                        RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                        Exit Sub
                    End If
                    ' Single quotes are doubled so the values cannot break the DataTable.Select
                    ' expression. Only rows with an action_level are matched, and the first match
                    ' is used.
                    Dim sel As String = String.Format("param_code='{0}' and action_level_code='{1}' and (action_level is not null )  ", param_cd.Replace("'", "''"), actionlevel.Replace("'", "''"))
                    Dim selParams As DataSet = Efd.package
                    Dim row() = selParams.Tables("dt_action_level_parameter").Select(sel)
                    If (row.Length > 0) Then
                        Dim drActionLevel As DataRow = row(0)
                        If (drActionLevel.IsNull("action_level") = False) Then
                            Dim actionLevelValue As Double = Double.Parse(drActionLevel("action_level").ToString())
                            Dim actionWarningValue As Double = 0
                            If drActionLevel.IsNull("warning_level") = False Then
                                actionWarningValue = Double.Parse(drActionLevel("warning_level").ToString())
                            End If
                            Dim actionMinValue As Double = 0
                            If drActionLevel.IsNull("action_level_min") = False Then
                                actionMinValue = Double.Parse(drActionLevel("action_level_min").ToString())
                            End If
                            Dim plusMinus As String = String.Empty

                            If drActionLevel.IsNull("action_level_note") = False Then
                                plusMinus = drActionLevel("action_level_note").ToString()
                            End If
                            ' The error is cleared before the note is evaluated. A note other than
                            ' empty, "+-", "+-%", "<" or "<=" therefore leaves the row without an
                            ' error.
                            RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                            If Len(plusMinus) = 0 Then

                                ' With no note, action_level_min (0 when null) and action_level
                                ' bound the value, both ends inclusive. For min 0 and level 10, a
                                ' calibration of 10 passes.
                                If checkRange(actionMinValue.ToString(), actionLevelValue.ToString(), calibrationValue.ToString()) Then
                                    RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                Else
                                    AddError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                End If

                            Else
                                If plusMinus.ToLower() = "+-" Then
                                    ' For "+-", warning_level is the expected value and
                                    ' action_level the allowed absolute deviation. With warning
                                    ' 7.00, level 0.2 and calibration 7.15, the difference 0.15
                                    ' passes.
                                    If CheckDiffValue(actionWarningValue.ToString(), calibrationValue.ToString(), actionLevelValue.ToString()) Then
                                        RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                    Else
                                        AddError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                    End If
                                ElseIf plusMinus.ToLower() = "+-%" Then
                                    ' For "+-%", the deviation is a percentage of warning_level,
                                    ' so calibration 105 against warning 100 gives 5, which passes
                                    ' when action_level is 5 or more. A warning_level of 0 or null
                                    ' gives a value Decimal cannot parse, so the check fails.
                                    per = CalculatePercentageDiff(calibrationValue.ToString(), actionWarningValue.ToString)
                                    If checkPercentageDiff(actionLevelValue.ToString(), per) Then
                                        RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                    Else
                                        AddError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                    End If
                                ElseIf plusMinus.ToLower() = "<" Then
                                    ' "<" requires the calibration value to be strictly below
                                    ' action_level, while "<=" also accepts equality.
                                    If checkLess(actionLevelValue.ToString(), calibrationValue.ToString(), False) Then
                                        RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                    Else
                                        AddError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                    End If
                                ElseIf plusMinus.ToLower() = "<=" Then
                                    If checkLess(actionLevelValue.ToString(), calibrationValue.ToString(), True) Then
                                        RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                    Else
                                        AddError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                                    End If
                                End If
                            End If
                        Else
                            RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
                        End If
                    End If
                End If
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
                RemoveError(e.Row, e.Row.Table.Columns("Calibration_Value"), EddErrors.ActionLevelsFieldError)
            End Try

            dataRow = Nothing
        End If
    End Sub
    ''' <summary>
    '''  update the value for equipment_cal_date for the edgeid in sample
    ''' </summary>
    ''' <param name="edgeid"></param>
    ''' <param name="equipmentdate"></param>
    ''' <remarks></remarks>
    Private Sub UpdateSampleEquipmentCalDate(ByVal edgeid As String, ByVal equipmentdate As String)
        Dim sel As String = String.Format("EDGE_rowID ='{0}'   ", edgeid)
        Dim row = FieldSample_v1.Select(sel)

        If row.Length > 0 Then
            Dim drSample As DataRow = row(0)
            ' Comment rows are left untouched.
            If Efd.IsCommentRow(drSample) Then
                Return
            End If
            ' A value that is not a date clears the field instead of storing the text.
            If IsDate(equipmentdate) Then
                drSample("equipment_cal_date") = equipmentdate
            Else
                drSample("equipment_cal_date") = String.Empty
            End If
        End If
    End Sub
    ''' <summary>
    ''' calculate the percentage diff between original and new value
    ''' </summary>
    ''' <param name="original"></param>
    ''' <param name="newval"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculatePercentageDiff(ByVal original As String, ByVal newval As String) As String
        ' -1 marks "not calculated". A parsed result is an absolute value and never below 0, so an
        ' empty return means an input did not parse.
        Dim dOrig As Double = -1.0, dNew As Double = -1.0, dper As Double = -1.0
        Dim sreturn As String = String.Empty

        If Decimal.TryParse(original, dOrig) Then
            If Decimal.TryParse(newval, dNew) Then
                ' This is relative to newval, so original 10.5 with newval 10 gives 5.
                dper = Abs(((dOrig - dNew) / Abs(dNew)) * 100.0#)
            End If
        End If

        If dper > -1.0 Then
            sreturn = dper.ToString
        Else
            sreturn = String.Empty
        End If

        Return sreturn
    End Function
    ''' <summary>
    ''' Check if the rounded difference between original and new value is within val
    ''' </summary>
    ''' <param name="original"></param>
    ''' <param name="newval"></param>
    ''' <param name="val"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckDiffValue(ByVal original As String, ByVal newval As String, ByVal val As String) As Boolean
        Dim dOrig As Double = -1.0, dNew As Double = -1.0, dVal As Double = -1.0
        ' If any of the three inputs fails to parse, the result is False.
        Dim breturn As Boolean = False

        If Decimal.TryParse(original, dOrig) Then
            If Decimal.TryParse(newval, dNew) Then
                If Decimal.TryParse(val, dVal) Then
                    ' The difference is rounded to 2 decimals before comparing, so 0.204 counts as
                    ' 0.20 and passes a 0.2 tolerance. The sign of the tolerance is ignored.
                    If Abs(Math.Round(dNew - dOrig, 2)) <= Abs(dVal) Then
                        breturn = True
                    Else
                        breturn = False
                    End If
                End If
            End If
        End If

        Return breturn
    End Function
    ''' <summary>
    ''' Check if the percentage value is not above the standard
    ''' </summary>
    ''' <param name="standard"></param>
    ''' <param name="percentval"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function checkPercentageDiff(ByVal standard As String, ByVal percentval As String) As Boolean
        Dim dStandard As Double = 0.0, dPercent As Double = 0.0
        Dim breturn As Boolean = False

        If Decimal.TryParse(standard, dStandard) Then
            If Decimal.TryParse(percentval, dPercent) Then
                ' The limit is inclusive. An empty or unparseable percentage gives False.
                If dStandard >= dPercent Then
                    breturn = True
                Else
                    breturn = False
                End If
            End If
        End If

        Return breturn
    End Function
    ''' <summary>
    ''' Check if the value is less than (or equal to) the standard
    ''' </summary>
    ''' <param name="standard"></param>
    ''' <param name="val"></param>
    ''' <param name="equal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function checkLess(ByVal standard As String, ByVal val As String, ByVal equal As Boolean) As Boolean
        Dim dVal As Double = 0.0, dStandard As Double = 0.0
        Dim breturn As Boolean = False

        If Decimal.TryParse(standard, dStandard) Then
            If Decimal.TryParse(val, dVal) Then
                If Not equal Then
                    If dVal < dStandard Then
                        breturn = True
                    Else
                        breturn = False
                    End If
                ElseIf dVal <= dStandard Then
                    breturn = True
                Else
                    breturn = False
                End If
            End If
        End If

        Return breturn
    End Function
    ''' <summary>
    ''' Check if the value is between min and max
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="val"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function checkRange(ByVal min As String, ByVal max As String, ByVal val As String) As Boolean
        Dim dMin As Double = 0.0, dMax As Double = 0.0, dVal As Double = 0.0
        Dim breturn As Boolean = False

        If Decimal.TryParse(min, dMin) Then
            If Decimal.TryParse(max, dMax) Then
                If Decimal.TryParse(val, dVal) Then
                    ' Both bounds are inclusive. Any unparseable input gives False.
                    If dMin <= dVal AndAlso dMax >= dVal Then
                        breturn = True
                    Else
                        breturn = False
                    End If
                End If
            End If
        End If

        Return breturn
    End Function

    ''' <summary>
    ''' GetOpPH for EFD #10 CLP SOW SOM02 for Organics
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub GetOpPH(ByVal e As DataColumnChangeEventArgs)


        Dim val As String = String.Empty
        Dim buff As String = String.Empty
        Dim temp As String = String.Empty


        buff = e.Row("Buffer").ToString()
        temp = e.Row("Temp").ToString()

        val = CalculateCalibrationpH(buff, temp)

        ' Standard is written only when a value was calculated. An unsupported buffer or
        ' unparseable temperature leaves the previous Standard in place.
        If val.Length > 0 Then
            e.Row("Standard") = val

        End If
    End Sub
    ''' <summary>
    ''' Set pass or fail from the difference between the reading and the standard
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub GetOpRangePercentPass(ByVal e As DataColumnChangeEventArgs, val As String, freading As String, fstandard As String)


        Dim per As String = String.Empty
        Dim buff As String = String.Empty
        Dim temp As String = String.Empty
        Dim target As String = String.Empty
        Dim boolval As Boolean = False
        Dim passfield As String = "Pass_Fail_YN"
        ' The pass field is blanked first so that no earlier result survives if this method
        ' throws.
        e.Row(passfield) = String.Empty
        buff = e.Row(freading).ToString()
        temp = e.Row(fstandard).ToString()

        ' The percentage is taken relative to the standard. A reading of 110 against a standard of
        ' 100 gives 10, which still passes the 10 percent limit.
        per = CalculatePercentageDiff(buff, temp)

        ' pH and DO use absolute tolerances of 0.2 and 0.3. ORP, specific conductance and
        ' turbidity allow 10 percent of the standard. Matching is case-insensitive, and any other
        ' parameter leaves boolval False, so the row is set to "Fail".
        Select Case val.ToLower()
            Case "ph"
                boolval = CheckDiffValue(temp, buff, "0.2")
            Case "orp", "sp cond"
                target = "10"
                boolval = checkPercentageDiff(target, per)
            Case "do"
                boolval = CheckDiffValue(temp, buff, "0.3")
            Case "turb"
                target = "10"
                boolval = checkPercentageDiff(target, per)

        End Select
        If boolval = True Then
            e.Row(passfield) = "Pass"
        Else
            e.Row(passfield) = "Fail"
        End If

    End Sub
    Public Sub CheckRangeField(ByVal e As DataColumnChangeEventArgs, field As String, min As String, max As String)


        ' The error is cleared first, so an empty value or "----" ends up with no error.
        RemoveError(e.Row, e.Row.Table.Columns(field), EddErrors.ActionLevelsFieldError)
        Dim value As String = String.Empty

        value = e.Row(field).ToString()
        If Not (value.Length <= 0 Or value = "----") Then
            If Not checkRange(min, max, value) Then
                AddError(e.Row, e.Row.Table.Columns(field), EddErrors.ActionLevelsFieldError)

            Else
                RemoveError(e.Row, e.Row.Table.Columns(field), EddErrors.ActionLevelsFieldError)
            End If

        End If

    End Sub

#End Region
#Region "DO, ORP, PH value calculate, Member of OpcalcSpan for calibration"
    Public Sub GetOpDO(ByVal e As DataColumnChangeEventArgs)


        Dim val As String = String.Empty
        Dim temp As String = String.Empty
        Dim pressure As String = String.Empty


        temp = e.Row("Temp").ToString()
        pressure = e.Row("atmos_pressure").ToString()
        ' The DO standard is only calculated when both temperature and pressure are present, so
        ' otherwise Known_Saturation keeps its value.
        If temp.Length > 0 AndAlso pressure.Length > 0 Then
            val = CalculateCalibrationDO(temp, pressure)
        End If

        If val.Length > 0 Then
            e.Row("Known_Saturation") = val

        End If
    End Sub
    Public Sub GetOpORP(ByVal e As DataColumnChangeEventArgs)


        Dim val As String = String.Empty
        Dim temp As String = String.Empty


        temp = e.Row("Temp").ToString()

        val = CalculateCalibrationORP(temp)

        If val.Length > 0 Then
            e.Row("Standard") = val

        End If
    End Sub
    ''' <summary>
    ''' update value to YSIPreTripCalib_PH for span field 
    ''' </summary>
    ''' <param name="EDGEID"></param>
    ''' <param name="phbuff"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub UpdateSpanPhValue(ByVal EDGEID As String, ByVal phbuff As String, ByVal value As String)


        Dim sel As String = String.Format("EDGE_parent_rowID='{0}' and buffer_pH='{1}' ", EDGEID, phbuff)
        Dim rows = Efd.Tables("YSIPreTripCalib_PH").Select(sel)

        If rows.Length > 0 Then
            Dim drData As DataRow = rows(0)
            drData("span") = value

        End If

    End Sub
    ''' <summary>
    ''' GetmVvaluepH
    ''' </summary>
    ''' <param name="EDGEID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetmVvaluepH(ByVal EDGEID As String, ByVal phBuff As String) As String
        Dim sel As String = String.Format("EDGE_parent_rowID='{0}' and buffer_pH='{1}' ", EDGEID, phBuff)
        Dim rows = Efd.Tables("YSIPreTripCalib_PH").Select(sel)

        If rows.Length > 0 Then
            Return rows(0)("mv").ToString()
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' GetCalibrationSpanPH
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub GetCalibrationSpanPH(ByVal e As DataColumnChangeEventArgs)

        Dim val As String = String.Empty
        Dim phbuffer As String = String.Empty
        Dim EDGEid As String = String.Empty
        Dim mv As String = String.Empty

        Dim valobj As Double = -1.0
        Dim mv4 As String = String.Empty
        Dim mvnewval As Double = -1.0
        Dim mv10 As String = String.Empty
        Dim mv7val As Double = -1.0

        phbuffer = e.Row("buffer_ph").ToString()
        EDGEid = e.Row("EDGE_parent_rowID").ToString()

        ' The span for buffer 4 is mV(4) minus mV(7), and the span for buffer 7 is mV(7) minus
        ' mV(10). For example, mV 177 at buffer 4 and 0 at buffer 7 give a span of 177.
        If phbuffer = "4" Then

            'get mv value for 7 buff
            mv4 = GetmVvaluepH(EDGEid, "7")


            ' If either mV value is missing or non-numeric, that span is left unchanged.
            If (Decimal.TryParse(e.Row("mv").ToString(), valobj) And Decimal.TryParse(mv4, mvnewval)) Then
                val = Math.Round(valobj - mvnewval, 2)
                UpdateSpanPhValue(EDGEid, "4", val)
            End If
        ElseIf phbuffer = "7" Then

            ' The buffer 7 reading takes part in both spans, so editing it recalculates both the 4
            ' and the 7 rows.
            mv4 = e.Row("mv").ToString()
            Dim mvBuffer4 As String = GetmVvaluepH(EDGEid, "4")
            mv10 = GetmVvaluepH(EDGEid, "10")


            If (Decimal.TryParse(mvBuffer4, valobj) And Decimal.TryParse(mv4, mvnewval)) Then
                val = Math.Round(valobj - mvnewval, 2)
                UpdateSpanPhValue(EDGEid, "4", val)
            End If

            If (Decimal.TryParse(mv4, mvnewval) And Decimal.TryParse(mv10, mv7val)) Then
                val = Math.Round(mvnewval - mv7val, 2)
                UpdateSpanPhValue(EDGEid, "7", val)
            End If

        ElseIf phbuffer = "10" Then
            mv10 = e.Row("mv").ToString()
            mv4 = GetmVvaluepH(EDGEid, "7")

            If (Decimal.TryParse(mv4, mvnewval) And Decimal.TryParse(mv10, mv7val)) Then
                val = Math.Round(mvnewval - mv7val, 2)
                UpdateSpanPhValue(EDGEid, "7", val)
            End If
        End If

    End Sub
    ''' <summary>
    ''' GetCalibrationPH
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub GetCalibrationPH(ByVal e As DataColumnChangeEventArgs)


        Dim val As String = String.Empty
        Dim buff As String = String.Empty
        Dim temp As String = String.Empty


        buff = e.Row("buffer_ph").ToString()
        temp = e.Row("temp").ToString()

        val = CalculateCalibrationpH(buff, temp)

        If val.Length > 0 Then
            e.Row("calibration_value") = val

        End If
    End Sub
    ''' <summary>
    ''' CalculateCalibrationpH
    ''' </summary>
    ''' <param name="phvalue"></param>
    ''' <param name="temp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculateCalibrationpH(ByVal phvalue As String, ByVal temp As String) As String

        Dim dTemp As Double = -1.0
        Dim dResult As Double = -1.0
        Dim sreturn As String = String.Empty

        If Decimal.TryParse(temp, dTemp) Then


            ' Buffer 4 is fixed at 4.00 whatever the temperature. Buffers 7 and 10 follow
            ' quadratics in temperature: at 25 they give 7.01 and 10.00. Any other buffer gives an
            ' empty result.
            Select Case phvalue

                Case "4"
                    dResult = 4.0#

                Case "7"
                    dResult = 0.000070 * (dTemp ^ 2) - 0.0068 * dTemp + 7.1321

                Case "10"
                    dResult = 0.000090 * (dTemp ^ 2) - 0.0158 * dTemp + 10.339

            End Select


        End If

        If dResult > -1.0 Then
            sreturn = Math.Round(dResult, 2).ToString
        Else
            sreturn = String.Empty
        End If

        Return sreturn
    End Function
    ''' <summary>
    ''' GetCalibrationORP
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub GetCalibrationORP(ByVal e As DataColumnChangeEventArgs)


        Dim val As String = String.Empty
        Dim temp As String = String.Empty


        temp = e.Row("temp").ToString()

        val = CalculateCalibrationORP(temp)

        If val.Length > 0 Then
            e.Row("calibration_value") = val

        End If
    End Sub
    ''' <summary>
    ''' CalculateCalibrationORP
    ''' </summary>
    ''' <param name="temp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculateCalibrationORP(ByVal temp As String) As String

        Dim dTemp As Double = -1.0
        Dim dResult As Double = -1.0
        Dim sreturn As String = String.Empty

        If Decimal.TryParse(temp, dTemp) Then

            ' At 25 degrees this gives 231.0. A result of -1 or lower, meaning a temperature above
            ' about 203.5, is returned empty, just like an unparseable temperature.
            dResult = -1.3 * dTemp + 263.5

        End If

        If dResult > -1.0 Then
            sreturn = Math.Round(dResult, 1).ToString
        Else
            sreturn = String.Empty
        End If

        Return sreturn
    End Function
    ''' <summary>
    ''' CalculateCalibrationDO
    ''' </summary>
    ''' <param name="temp"></param>
    ''' <param name="pressure"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculateCalibrationDO(ByVal temp As String, ByVal pressure As String) As String

        Dim dPressure As Double = -1.0
        Dim dTemp As Double = -1.0
        Dim dTempK As Double = -1.0
        Dim dTempKr As Double = -1.0
        Dim dbA As Double = -1.0
        Dim dbC As Double = -1.0
        Dim dBp As Double = -1.0
        Dim dBpnrm As Double = 0.0
        Dim sreturn As String = String.Empty
        Dim dCsnrm As Double = 0.0
        If Decimal.TryParse(pressure, dPressure) Then
            If Decimal.TryParse(temp, dTemp) Then
                dTempK = dTemp + 273.15
                dTempKr = 1.0 / dTempK
                ' Pressure is expressed as a percentage of 760, so 760 gives 100 and 380 gives 50.
                dBpnrm = (dPressure / 760) * 100.0
                ' dbA is a polynomial in the reciprocal Kelvin temperature. Its exponent, scaled
                ' by 0.01, is multiplied by the pressure percentage.
                dbA = (-862194900000.0# * (dTempKr ^ 4.0#)) +
                (12438000000.0# * (dTempKr ^ 3.0#)) -
                (66423080.0# * (dTempKr ^ 2.0#)) + (157570.1 * dTempKr) - 139.344
                dbC = (2140.7 * (dTempKr ^ 2.0#)) - (10.754 * dTempKr) + 0.017674
                ' dCsnrm is still 0 at this step, so the dbC term adds nothing. At 25 degrees and
                ' 760 the result comes out at about 8.26.
                dBp = 0.01 * Math.Exp(dbA - (dCsnrm * dbC))
                dCsnrm = Math.Round(dBpnrm * dBp, 3)
                sreturn = CStr(dCsnrm)

            End If

        End If

        Return sreturn
    End Function
#End Region
#Region "Calculation periodic"

    ''' <summary>
    ''' Check the difference between value1 and value2
    ''' </summary>
    ''' <param name="value1"></param>
    ''' <param name="value2"></param>
    ''' <param name="diffValue">Return the result of difference between value1 and value2</param>
    ''' <returns>Return if the calculation of both value1 and value2 including their difference are possible</returns>
    ''' <remarks></remarks>
    Public Function CalculateDifferences(ByVal value1 As String, ByVal value2 As String, ByRef diffValue As Decimal) As Boolean
        Dim original As Decimal = Decimal.MinusOne
        Dim nonew As Decimal = Decimal.MinusOne
        If Decimal.TryParse(value1, original) AndAlso Decimal.TryParse(value2, nonew) Then
            ' The result is value2 minus value1, rounded to 3 decimals. On failure, diffValue is
            ' left as passed in.
            diffValue = Math.Round(Decimal.Subtract(nonew, original), 3)

            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region "GetRemap"

    ''' <summary>
    ''' Looks up in the remap_defail table on package the internal value for the external value of the specified field
    ''' </summary>
    ''' <param name="eddRow">DataRow from the remap_detail table</param>
    ''' <param name="targetRow">DataRow of the staging table you are currently processing</param>
    ''' <param name="remap_code">Remap Code used in the metod</param>
    ''' <param name="external_field">External field used to look up in the remap</param>
    ''' <param name="external_value">Value of the other choosen field used as external value in the remap</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMethodRemapInternal(eddRow As DataRow, targetRow As DataRow, remap_code As String, external_field As String, external_value As String) As Object

        Return GetRemapInternal(remap_code.Trim, external_field.Trim, external_value.Trim, Efd.package)

    End Function

    ''' <summary>
    ''' Looks up the internal value for the external value of the specified field
    ''' </summary>
    ''' <param name="remap_code">Remap Code used in the metod</param>
    ''' <param name="external_field">External field used to look up in the remap</param>
    ''' <param name="external_value">Value of the other choosen field used as external value in the remap</param>
    ''' <param name="rvf">Package where the remap is to be looked up in</param>
    ''' <returns>The internal value if it exists and is unique. Otherwise the external_value will be returned</returns>
    ''' <remarks></remarks>
    Private Function GetRemapInternal(remap_code As String, external_field As String, external_value As String, ByRef rvf As EddPackage) As String
        If Not (rvf).Tables.Contains("rt_remap_detail") Then
            Return external_value
        End If
        Dim rows() As DataRow = (rvf).Tables("rt_remap_detail").Select(String.Format("[remap_code] = '{0}' AND [external_field] = '{1}' AND [external_value] = '{2}' ", remap_code.Replace("'", "''"), external_field.Replace("'", "''"), external_value.Replace("'", "''")))
        ' Only a single unique match is used. No match, several matches or an empty internal_value
        ' return the external value unchanged.
        If rows.Count = 1 AndAlso Not rows(0).IsNull("internal_value") Then
            Dim val As String = rows(0)("internal_value")
            If String.IsNullOrEmpty(val) Then
                Return external_value
            Else
                val = val.Trim()
                Return val
            End If
        Else
            Return external_value
        End If
    End Function
    ''' <summary>
    ''' get action level for action level code
    ''' </summary>
    ''' <param name="actionlevelcode"></param>
    ''' <param name="paramcode"></param>
    ''' <param name="rvf"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetactionLevel(ByVal actionlevelcode As String, ByVal paramcode As String, ByRef rvf As EddPackage) As String
        Dim actionlevel As String = String.Empty
        If Not (rvf).Tables.Contains("dt_action_level_parameter") Then
            Return actionlevel
        End If
        ' Rows with only a note are matched too. An empty string comes back unless exactly one row
        ' matches and it has an action_level.
        Dim rows() As DataRow = (rvf).Tables("dt_action_level_parameter").Select(String.Format("param_code='{0}' and action_level_code='{1}' and (action_level is not null or action_level_note is not null)  ", paramcode.Replace("'", "''"), actionlevelcode.Replace("'", "''")))
        If rows.Count = 1 AndAlso Not rows(0).IsNull("action_level") Then
            actionlevel = CStr(rows(0)("action_level")).Trim()
            Return actionlevel
        Else
            Return actionlevel
        End If
    End Function
    ''' <summary>
    ''' Looks up the external value for the internal value of the specified field
    ''' </summary>
    ''' <param name="remap_code">Remap Code used in the metod</param>
    ''' <param name="external_field">External field used to look up in the remap</param>
    ''' <param name="internal_value">Value of the other choosen field used as internal value in the remap</param>
    ''' <param name="rvf">Package where the remap is to be looked up in</param>
    ''' <returns>The external value if it exists and is unique. Otherwise an empty string will be returned</returns>
    ''' <remarks></remarks>
    Private Function GetRemapExternal(remap_code As String, external_field As String, internal_value As String, ByRef rvf As EddPackage) As String
        ' A missing table returns the internal value, but a missing or ambiguous match returns an
        ' empty string.
        If Not (rvf).Tables.Contains("rt_remap_detail") Then
            Return internal_value
        End If
        Dim rows() As DataRow = (rvf).Tables("rt_remap_detail").Select(String.Format("[remap_code] = '{0}' AND [external_field] = '{1}' AND [internal_value] = '{2}' ", remap_code.Replace("'", "''"), external_field.Replace("'", "''"), internal_value.Replace("'", "''")))
        If rows.Count = 1 AndAlso Not rows(0).IsNull("external_value") Then
            Dim val As String = rows(0)("external_value")
            If String.IsNullOrEmpty(val) Then
                Return String.Empty
            Else
                val = val.Trim()
                Return val
            End If
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Looks up in the lookup dictionary and if not existing, looks up on the package the internal value for the external value of the specified field.
    ''' </summary>
    ''' <param name="remap_code">Remap Code used in the metod</param>
    ''' <param name="external_field">External field used to look up in the remap</param>
    ''' <param name="external_value">Value of the other choosen field used as external value in the remap</param>
    ''' <param name="rvf">Package where the remap is to be looked up in</param>
    ''' <returns>The internal value if it exists and is unique. Otherwise the external value</returns>
    ''' <remarks></remarks>
    Public Function GetCachedRemapInternal(external_field As String, external_value As String, remap_code As String, ByRef rvf As EddPackage) As String

        ' The cache lives for the handler instance and is never cleared, and the package is not
        ' part of the key. Later changes to rt_remap_detail or another package are not seen for
        ' keys already looked up.
        Static lookup As New Dictionary(Of String, String)
        Static key As String
        key = remap_code & external_field & external_value
        If Not lookup.ContainsKey(key) Then
            lookup.Add(key, GetRemapInternal(remap_code, external_field, external_value, rvf))
        End If
        Return lookup(key)

    End Function
    ''' <summary>
    ''' get action level for action level
    ''' </summary>
    ''' <param name="actionlevelcode"></param>
    ''' <param name="paramcode"></param>
    ''' <param name="rvf"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCachedActionLevel(ByVal actionlevelcode As String, ByVal paramcode As String, ByRef rvf As EddPackage) As String


        ' The cache lives for the handler instance and is never cleared, so it assumes
        ' dt_action_level_parameter does not change after the first lookup of a key.
        Static lookup As New Dictionary(Of String, String)
        Static key As String
        key = actionlevelcode & paramcode
        If Not lookup.ContainsKey(key) Then
            lookup.Add(key, GetactionLevel(actionlevelcode, paramcode, rvf))
        End If
        Return lookup(key)

    End Function


#End Region

#Region "Unit Conversion"

    ''' <summary>
    ''' Look up conversion factor on package rt_unit_conversion_factor
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetConversionFactor(reportedUnit As String, targetUnit As String) As Double?
        ' Units are compared and looked up in upper case, so the table must store them in upper
        ' case. Equal units return Nothing just like a missing factor, but only the missing factor
        ' is logged.
        If reportedUnit.ToUpper() <> targetUnit.ToUpper() Then
            Dim row() As DataRow = Efd.package.Tables("rt_unit_conversion_factor").Select(String.Format("reported_unit = '{0}' AND target_unit = '{1}'", reportedUnit.ToUpper().Replace("'", "''"), targetUnit.ToUpper().Replace("'", "''")))
            Dim val As Double
            If row.Length > 0 AndAlso Double.TryParse(row(0)("conversion_factor"), val) Then
                Return val
            Else
                _Log.Error("Cannot find Conversion Factor for the specified units: " & reportedUnit.ToUpper() & " and " & targetUnit.ToUpper())
                Return Nothing
            End If

        Else
            Return Nothing
        End If


    End Function

#End Region

#Region "Facility"


    Private Sub FillFacility(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        If Not IsEdge Then
            Exit Sub
        End If
        Dim sColumnNameTolower As String = e.Column.ColumnName.ToLower
        Select Case sColumnNameTolower
            Case "facility_code"
                If Efd.package.Tables.Contains("dt_facility") Then
                    ' The first facility with this code supplies the values.
                    Dim rows() As DataRow = Efd.package.Tables("dt_facility").Select(String.Format("facility_code = '{0}'", e.ProposedValue.ToString.Replace("'", "''")))
                    If rows.Length > 0 Then

                        For Each column As DataColumn In rows(0).Table.Columns
                            ' Only columns that exist on the target row and are still null are
                            ' filled, so values already entered are never overwritten.
                            If e.Row.Table.Columns.Contains(column.ColumnName) AndAlso e.Row.IsNull(column.ColumnName) Then
                                e.Row.Item(column.ColumnName) = rows(0)(column.ColumnName)
                            End If
                        Next
                    End If
                End If
        End Select
    End Sub

    Private Function GetFacilityCode() As String
        Dim facilityCode As String = String.Empty
        'first check read-only facilities
        Dim readOnlyRows() As DataRow = Facility_ReadOnly.Select(String.Format("facility_code like '%%'"))
        If readOnlyRows.Length > 0 Then
            If readOnlyRows(readOnlyRows.Length - 1)("facility_code") IsNot DBNull.Value Then
                facilityCode = readOnlyRows(readOnlyRows.Length - 1)("facility_code")
            End If
        Else 'next check all facilities
            ' dt_facility is consulted only when there are no read-only facility rows.
            If Efd.package.Tables.Contains("dt_facility") Then
                Dim rows() As DataRow = Efd.package.Tables("dt_facility").Select(String.Format("facility_code like '%%'"))
                For Each row As DataRow In rows
                    facilityCode = row("facility_code")
                Next
            End If
        End If

        Return facilityCode
    End Function

#End Region


#Region "Logging"
#End Region

End Class
