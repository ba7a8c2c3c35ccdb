' Validates calibration and equipment entries in a partial EDGE_Handler and derives values from
' them as cells of a parameter row change. Two parallel column-change handlers, SmartCheck and
' ElrezoCheck, do nothing while loading or outside EDGE mode. Otherwise they route by the changed
' column and param_code: a lot-expiry Comment gets a date check, an instrument serial's
' Equipment_Code fills Value from dt_equipment, and an emptied qualifier note clears its errors.
' Calibration code lists pair a trigger code with dependent codes. A Value edit on a trigger
' recomputes expected standards (pH from an adjustment table, ORP from method formulas, and
' dissolved oxygen in the Elrezo path) into each dependent row's Cost, while edits on dependent
' rows grade Value against Cost using the tolerance in Comment and record PASS or FAIL with
' matching error flags.
Imports SyreRa.Common.ExtensionMethods
Imports SyreRa.EDP
Imports SyreRa.Common

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    Private d As Dictionary(Of String, String)

#Region "Checks"
    ''' <summary>
    ''' Entry point for the Smart code lists. The calibration check runs for every change, while the
    ''' three guarded branches each need a non-null param_code plus one specific changed column, so
    ''' at most one of them fires per change.
    ''' </summary>
    Private Sub SmartCheck(sender As Object, e As DataColumnChangeEventArgs)
        If IsLoading OrElse Not IsEdge Then
            Return
        End If

        Dim row As DataRow = e.Row
        Dim col As DataColumn = e.Column

        ' SmartCalibCheck does its own null and column filtering, so it is called without a guard.
        SmartCalibCheck(row, col)

        If row IsNot Nothing AndAlso Not row.IsNull("param_code") AndAlso col.ColumnName = "fld_qualifier_note" Then
            SmartRemoveErrors(row, col)
        End If

        ' Contains is a substring test on the param_code value here, so any code that includes
        ' "lotexp" is treated as holding an expiry date in Comment.
        If (row IsNot Nothing AndAlso Not row.IsNull("param_code") AndAlso col.ColumnName = "Comment" AndAlso row("param_code").contains("lotexp")) Then
            SmartDateCheck(row, col)
        End If

        If row IsNot Nothing AndAlso Not row.IsNull("param_code") AndAlso col.ColumnName = "Equipment_Code" AndAlso row("param_code") = "general_inserial" Then
            SmartInstrumentCheck(row, col)
        End If
    End Sub

    ''' <summary>
    ''' Clears both grading errors only when the note is set to an empty string; a null note or a
    ''' PASS or FAIL note leaves them. The PASS or FAIL that Smart_Calibration_Check writes
    ''' therefore never clears flags through this path.
    ''' </summary>
    Private Sub SmartRemoveErrors(row As DataRow, col As DataColumn)
        If Not row.IsNull("fld_qualifier_note") AndAlso row("fld_qualifier_note") = String.Empty Then
            RemoveError(row, row.Table.Columns("fld_qualifier_note"), EddErrors.ExpectedValueMismatch)
            RemoveError(row, row.Table.Columns("fld_qualifier_note"), EddErrors.EmptyRequiredField)
        End If
    End Sub

    ''' <summary>
    ''' Copies the catalog_number of the first dt_equipment row with the same equipment code into
    ''' Value; when nothing matches or the catalog number is null, Value is left unchanged.
    ''' </summary>
    Private Sub SmartInstrumentCheck(row As DataRow, col As DataColumn)
        If Not row.IsNull("Equipment_Code") Then
            Dim rows() As DataRow = Efd.package.Tables("dt_equipment").Select(String.Format("equipment_code = '{0}'", row("Equipment_Code")))
            If rows.Length > 0 AndAlso Not rows(0).IsNull("catalog_number") Then
                row("Value") = rows(0)("catalog_number")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flags DateNotWithinRange when the current time is later than the date in Comment, and clears
    ''' it otherwise, including when Comment is null. The comparison converts Comment to a date at
    ''' run time, so text that is not a date raises a cast error rather than a flag.
    ''' </summary>
    Private Sub SmartDateCheck(row As DataRow, col As DataColumn)
        If Not row.IsNull("Comment") Then
            If Date.Now > row("Comment") Then
                AddError(row, row.Table.Columns("Comment"), EddErrors.DateNotWithinRange)
            Else
                RemoveError(row, row.Table.Columns("Comment"), EddErrors.DateNotWithinRange)
            End If
        Else
            RemoveError(row, row.Table.Columns("Comment"), EddErrors.DateNotWithinRange)
        End If
    End Sub

    ''' <summary>
    ''' Each list in SmartCalibrationCodes holds a trigger code first and dependent codes after it.
    ''' The first test is a substring test against that first string; the second is an exact match
    ''' against list items, and the loop stops at the first list matching either way. A Value edit
    ''' on a trigger recomputes its dependents, a Comment or Cost edit on a trigger does nothing,
    ''' and any edit of the three columns on a dependent regrades that row.
    ''' </summary>
    Private Sub SmartCalibCheck(row As DataRow, col As DataColumn)
        If Not row Is Nothing AndAlso Not row.IsNull("param_code") Then
            If col.ColumnName = "Comment" OrElse col.ColumnName = "Value" OrElse col.ColumnName = "Cost" Then
                For Each lstParamCodes As List(Of String) In SmartCalibrationCodes
                    If lstParamCodes(0).Contains(row("Param_Code")) Then
                        If (col.ColumnName = "Value") Then
                            Smart_Calibration(row, row("EDGE_parent_rowID"), lstParamCodes)
                        End If
                        Exit For
                    ElseIf lstParamCodes.Contains(row("Param_Code")) Then
                        Smart_Calibration_Check(row)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes an expected value into the Cost of every dependent row (list items from index 1) that
    ''' shares the trigger's EDGE_parent_rowID. Each such row must exist, because taking (0) of an
    ''' empty Select result throws. The pH branch uses the trigger's own Value as the temperature.
    ''' </summary>
    Private Sub Smart_Calibration(ByVal row As DataRow, ByVal EDGE_parent_rowID As String, ByVal paramList As List(Of String))
        Dim strcal As String = row("Param_Code")
        If strcal = "cal_pH_bufTemp" OrElse strcal = "cal_pH_bufTemp" Then
            For i As Short = 1 To paramList.Count - 1
                Dim paramCalibration As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & paramList(i) & "' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
                ' A null temperature is passed as Nothing, which TryParse rejects, so the table is
                ' read at the default 25.
                paramCalibration.Item("Cost") = SmartCalculateExpectedPH(paramList(i), If(row.IsNull("Value"), Nothing, row("Value")))
            Next
        ElseIf strcal = "cal_ORP_Temp" OrElse strcal = "cal_ORP_method" Then
            ' The method row is fetched in both ORP cases. When the method row is the trigger, row
            ' is swapped for the temperature row, so row("Value") below is always the temperature.
            Dim paramORPMethCalRow As DataRow = EquipmentParameter_v1.Select("Param_Code = 'cal_ORP_method' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            If strcal = "cal_ORP_method" Then
                row = EquipmentParameter_v1.Select("Param_Code = 'cal_ORP_Temp' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            End If
            For i As Short = 1 To paramList.Count - 1
                Dim paramCalibration As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & paramList(i) & "' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
                ' While no method is set, dependent Cost values are left untouched.
                If Not IsDBNull(paramORPMethCalRow.Item("Value")) Then
                    paramCalibration.Item("Cost") = Smart_Calculate_Expected_ORP(paramList(i), paramORPMethCalRow.Item("Value"), row("Value"))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' sal is a quadratic in conductivity and tk converts the Celsius temperature to kelvin. The
    ''' expected value is the product of the pressure term theta, the temperature term g and the
    ''' salinity correction tcorr.
    ''' </summary>
    Private Sub Smart_Calculate_Expected_DO(ByVal parRow As DataRow, ByVal parCode As String, ByVal tempString As String, ByVal bpString As String, ByVal condString As String, ByVal calString As String, ByVal lcsString As String, ByVal lcsdString As String)

        Dim cond As Double = 0
        Dim tmp As Double = 25
        Dim bp As Double = 0

        ' Double.TryParse writes 0 to its output on failure, so an unparseable temperature becomes
        ' 0 rather than the initial 25; pressure and conductivity likewise become 0.
        Double.TryParse(condString, cond)
        Double.TryParse(bpString, bp)
        Double.TryParse(tempString, tmp)

        Dim sal As Double = ((0.0005572 * cond) + (0.00000000202 * cond ^ 2))
        Dim tk As Double = (tmp + 273.15)

        Dim tcorr As Double = Math.Exp(-sal * (0.017674 - (10.754 / tk) + (2140.7 / (tk ^ 2))))
        Dim BPmmHg As Double = (bp / 759.999951996)
        Dim aw As Double = 0.000975 - ((0.00001426) * tmp) + ((0.00000006436) * (tmp ^ 2))
        Dim pwv As Double = Math.Exp(11.8571 - (3840.7 / tk) - (216961 / (tk ^ 2)))
        Dim theta As Double = (BPmmHg - pwv) * (1 - (aw * BPmmHg)) / ((1 - pwv) * (1 - aw))
        Dim g As Double = Math.Exp(-139.34411 + (157570.1 / tk) - (66423080 / (tk ^ 2)) + (12438000000 / (tk ^ 3)) - (862194900000 / (tk ^ 4)))
        Dim expDO As Double = theta * g * tcorr
        Dim parValue As Double = 1

        ' A _DO_100 code gets the expected value rounded to two decimals, halves away from zero. A
        ' _DO_Cal_After code gets calString as a percentage of it, so 8.1 against 8.4 gives about
        ' 96.4, and a non-numeric calString gives 0. Other codes are left unchanged.
        If parCode.Contains("_DO_100") Then
            parRow("Cost") = Math.Round(expDO, 2, MidpointRounding.AwayFromZero)
        ElseIf parCode.Contains("_DO_Cal_After") And Not calString = "N/A" Then
            Double.TryParse(calString, parValue)
            parRow("Cost") = parValue / expDO * 100
        End If
    End Sub
    ''' <summary>
    ''' A code containing "2" is treated as the pH 4 standard and any other as pH 7. The temperature
    ''' is rounded to a whole number and stays 25 when it is null or unparseable. At 20 degrees,
    ''' QuinHydrone gives (25-20)*1.6+462 = 470 for pH 4 and (25-20)*2+285 = 295 otherwise, and
    ''' Zobell's gives 228-2.2*(20-25) = 239. Any other method returns 0.
    ''' </summary>
    Private Function Smart_Calculate_Expected_ORP(parCode As String, method As String, temperature As Object) As Object
        Try
            Dim PHMetVal As Short = 7
            If (parCode.Contains("2")) Then PHMetVal = 4

            Dim tempVal As Double = 25
            Dim tv As Short = 25
            If Not IsDBNull(temperature) Then If Double.TryParse(temperature, tempVal) Then tv = CShort(tempVal)

            If method = "QuinHydrone" Then
                If PHMetVal = 4 Then
                    Return (25 - tv) * 1.6 + 462
                Else
                    Return (25 - tv) * 2 + 285
                End If
            ElseIf method = "Zobell's" Then
                Return 228 - 2.2 * (tv - 25)
            End If
        Catch err As OverflowException
            _Log.[Error](err.Message, err)
        End Try

        Return 0
    End Function
    ''' <summary>
    ''' The buffer is chosen by checking for "4" first, then any "1" (as in 10) for 10, otherwise 7.
    ''' CShort rounds the temperature half to even, so 22.5 becomes 22 and 22.6 becomes 23. Clamping
    ''' to 0 through 40 keeps the result a valid index into the buffer's adjustment list. An
    ''' unparseable temperature, or one that overflows a Short (this is logged), keeps the default
    ''' 25.
    ''' </summary>
    Private Function SmartCalculateExpectedPH(parCode As String, temperature As String) As String
        Dim bufferVal As Short = 7
        Dim tv As Short = 25
        Try
            If parCode.Contains("4") Then
                bufferVal = 4
            ElseIf parCode.Contains("1") Then
                bufferVal = 10
            End If
            Dim tv1 As Double = 25
            If Double.TryParse(temperature, tv1) Then
                tv = CShort(tv1)
            End If

            If tv < 0 Then
                tv = 0
            ElseIf tv > 40 Then
                tv = 40
            End If
        Catch err As OverflowException
            _Log.[Error](err.Message, err)
        End Try
        Return SmartCalibrationAdjustments(bufferVal)(tv).ToString()
    End Function

    ''' <summary>
    ''' Grades one dependent row, with Value as the reading, Cost as the standard and Comment as the
    ''' tolerance. The row passes only if Value and Cost are present and non-empty, Cost is not N/A,
    ''' Comment is present and both numbers parse.
    ''' </summary>
    Private Sub Smart_Calibration_Check(ByVal paramRow As DataRow)
        Dim validCalib As Boolean = Nothing
        validCalib = Not paramRow.IsNull("Value") AndAlso Not paramRow.IsNull("Cost") AndAlso Not String.IsNullOrEmpty(paramRow("Value")) AndAlso Not String.IsNullOrEmpty(paramRow("Cost")) AndAlso Not paramRow("Cost") = "N/A"
        If validCalib Then
            Dim stdval, msrval As Double
            stdval = 0
            msrval = 0
            validCalib = validCalib AndAlso Not paramRow.IsNull("Comment") AndAlso Double.TryParse(paramRow("Value"), msrval) AndAlso Double.TryParse(paramRow("Cost"), stdval)
            If validCalib Then
                Dim comment As String = paramRow("Comment")
                ' The 97-104%Sat range is matched before digit extraction, which would merge its
                ' digits into 97104. For a standard of 8.0, a reading from 7.76 to 8.32 passes.
                If comment = "97-104%Sat" Then
                    Dim max As Double = CDbl((stdval * 1.04))
                    Dim min As Double = CDbl((stdval * 0.97))
                    validCalib = (min <= msrval AndAlso msrval <= max)
                Else
                    ' pull std deviation from comment then
                    Dim strnum As String = String.Empty
                    Dim stddev As Double = 0.2
                    Dim isPercent As Boolean = comment.Contains("%")
                    ' Every digit and dot in Comment is concatenated, so "±0.2" yields 0.2, but a
                    ' comment holding two numbers merges them into one. If nothing parses, the row
                    ' fails.
                    For Each c As Char In comment
                        If "0123456789.".Contains(c) Then
                            strnum = strnum & c
                        End If
                    Next
                    validCalib = validCalib AndAlso Double.TryParse(strnum, stddev)
                    ' A percent tolerance is taken of the standard: with Comment "5%" and Cost
                    ' 100, any Value from 95 to 105 passes. Without a percent sign the tolerance
                    ' is absolute.
                    validCalib = validCalib AndAlso CBool(IIf(isPercent, (Math.Abs(stdval - msrval) <= stddev * stdval / 100), (Math.Abs(stdval - msrval) <= stddev)))
                End If
            End If
        End If

        ' With no Comment, the note and flags stay as they were. Otherwise, FAIL sets
        ' ExpectedValueMismatch and removes EmptyRequiredField, while PASS removes
        ' ExpectedValueMismatch and adds EmptyRequiredField.
        If Not paramRow.IsNull("Comment") Then
            If validCalib Then
                paramRow("fld_qualifier_note") = "PASS"
                RemoveError(paramRow, paramRow.Table.Columns("fld_qualifier_note"), EddErrors.ExpectedValueMismatch)
                AddError(paramRow, paramRow.Table.Columns("fld_qualifier_note"), EddErrors.EmptyRequiredField)
            Else
                paramRow("fld_qualifier_note") = "FAIL"
                RemoveError(paramRow, paramRow.Table.Columns("fld_qualifier_note"), EddErrors.EmptyRequiredField)
                AddError(paramRow, paramRow.Table.Columns("fld_qualifier_note"), EddErrors.ExpectedValueMismatch)
            End If
        End If
    End Sub
#End Region

#Region "Checks"
    ''' <summary>
    ''' Same flow as SmartCheck, using the Elrezo code lists and adjustment table, with an added
    ''' DO branch.
    ''' </summary>
    Private Sub ElrezoCheck(sender As Object, e As DataColumnChangeEventArgs)
        If IsLoading OrElse Not IsEdge Then
            Return
        End If

        Dim row As DataRow = e.Row
        Dim col As DataColumn = e.Column

        ElrezoCalibrationCheck(row, col)

        If row IsNot Nothing AndAlso Not row.IsNull("param_code") AndAlso col.ColumnName = "fld_qualifier_note" Then
            ElrezoRemoveErrors(row, col)
        End If

        If (row IsNot Nothing AndAlso Not row.IsNull("param_code") AndAlso col.ColumnName = "Comment" AndAlso row("param_code").contains("lotexp")) Then
            ElrezoDateCheck(row, col)
        End If

        If row IsNot Nothing AndAlso Not row.IsNull("param_code") AndAlso col.ColumnName = "Equipment_Code" AndAlso row("param_code") = "general_inserial" Then
            ElrezoInstrumentCheck(row, col)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as SmartRemoveErrors: only an empty-string note clears the two grading errors.
    ''' </summary>
    Private Sub ElrezoRemoveErrors(row As DataRow, col As DataColumn)
        If Not row.IsNull("fld_qualifier_note") AndAlso row("fld_qualifier_note") = String.Empty Then
            RemoveError(row, row.Table.Columns("fld_qualifier_note"), EddErrors.ExpectedValueMismatch)
            RemoveError(row, row.Table.Columns("fld_qualifier_note"), EddErrors.EmptyRequiredField)
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as SmartInstrumentCheck: the first matching equipment's catalog_number is copied
    ''' into Value.
    ''' </summary>
    Private Sub ElrezoInstrumentCheck(row As DataRow, col As DataColumn)
        If Not row.IsNull("Equipment_Code") Then
            Dim rows() As DataRow = Efd.package.Tables("dt_equipment").Select(String.Format("equipment_code = '{0}'", row("Equipment_Code")))
            If rows.Length > 0 AndAlso Not rows(0).IsNull("catalog_number") Then
                row("Value") = rows(0)("catalog_number")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same expiry rule as SmartDateCheck, and the same cast error for a Comment that is not a
    ''' date.
    ''' </summary>
    Private Sub ElrezoDateCheck(row As DataRow, col As DataColumn)
        If Not row.IsNull("Comment") Then
            If Date.Now > row("Comment") Then
                AddError(row, row.Table.Columns("Comment"), EddErrors.DateNotWithinRange)
            Else
                RemoveError(row, row.Table.Columns("Comment"), EddErrors.DateNotWithinRange)
            End If
        Else
            RemoveError(row, row.Table.Columns("Comment"), EddErrors.DateNotWithinRange)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same trigger and dependent matching as SmartCalibCheck, but over
    ''' ElrezoCalibrationParamCodes. Dependent rows are still graded by the shared
    ''' Smart_Calibration_Check, so pass and fail rules match in both paths.
    ''' </summary>
    Private Sub ElrezoCalibrationCheck(row As DataRow, col As DataColumn)
        If Not row Is Nothing AndAlso Not row.IsNull("param_code") Then
            If col.ColumnName = "Comment" OrElse col.ColumnName = "Value" OrElse col.ColumnName = "Cost" Then
                For Each lstParamCodes As List(Of String) In ElrezoCalibrationParamCodes
                    If lstParamCodes(0).Contains(row("Param_Code")) Then
                        If (col.ColumnName = "Value") Then
                            Elrezo_Calibration(row, row("EDGE_parent_rowID"), lstParamCodes)
                        End If
                        Exit For
                    ElseIf lstParamCodes.Contains(row("Param_Code")) Then
                        Smart_Calibration_Check(row)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes pH and ORP as Smart_Calibration does but with the Elrezo formulas, and adds a
    ''' dissolved-oxygen branch.
    ''' </summary>
    Private Sub Elrezo_Calibration(ByVal row As DataRow, ByVal EDGE_parent_rowID As String, ByVal paramList As List(Of String))
        Dim strcal As String = row("Param_Code")
        If strcal = "cal_pH_bufTemp" OrElse strcal = "cal_pH_bufTemp" Then
            For i As Short = 1 To paramList.Count - 1
                Dim paramCalibration As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & paramList(i) & "' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
                paramCalibration.Item("Cost") = Elrezo_Calculate_Expected_PH(paramList(i), If(row.IsNull("Value"), Nothing, row("Value")))
            Next
        ElseIf strcal = "cal_ORP_Temp" OrElse strcal = "cal_ORP_method" Then
            Dim paramORPMethCalRow As DataRow = EquipmentParameter_v1.Select("Param_Code = 'cal_ORP_method' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            If strcal = "cal_ORP_method" Then
                row = EquipmentParameter_v1.Select("Param_Code = 'cal_ORP_Temp' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            End If
            For i As Short = 1 To paramList.Count - 1
                Dim paramCalibration As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & paramList(i) & "' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
                If Not IsDBNull(paramORPMethCalRow.Item("Value")) Then
                    paramCalibration.Item("Cost") = Elrezo_Calculate_Expected_ORP(paramList(i), paramORPMethCalRow.Item("Value"), row("Value"))
                End If
            Next
        ElseIf paramList(0).Contains("cal_DO_Temp") Then
            Dim pref As String
            pref = "cal"
            Dim paramCalDOTempRow As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & pref & "_DO_Temp' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            Dim paramCalDOBPRow As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & pref & "_DO_BP' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            Dim paramCalDOCONDRow As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & pref & "_DO_COND' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            Dim paramCalDOLcsRow As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & pref & "_DO_Lcs' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            Dim paramCalDOCalAfterRow As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & pref & "_DO_Cal_After' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            Dim paramCalDOLcsdrow As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & pref & "_DO_Lcsd' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
            For i As Short = 1 To paramList.Count - 1
                Dim paramCalibration As DataRow = EquipmentParameter_v1.Select("Param_Code = '" & paramList(i) & "' AND EDGE_parent_rowID = '" & EDGE_parent_rowID & "'")(0)
                ' Dependents are recomputed only once temperature, pressure and conductivity all
                ' have values. A missing Cal_After, Lcs or Lcsd value is passed as the text N/A,
                ' which makes a _DO_Cal_After dependent skip its write.
                If Not IsDBNull(paramCalDOTempRow.Item("Value")) And Not IsDBNull(paramCalDOBPRow.Item("Value")) And Not IsDBNull(paramCalDOCONDRow.Item("Value")) Then
                    Elrezo_Calculate_Expected_DO(paramCalibration, paramList(i), paramCalDOTempRow.Item("Value"), paramCalDOBPRow.Item("Value"), paramCalDOCONDRow.Item("Value"), If(IsDBNull(paramCalDOCalAfterRow.Item("Value")), "N/A", paramCalDOCalAfterRow.Item("Value")), If(IsDBNull(paramCalDOLcsRow.Item("Value")), "N/A", paramCalDOLcsRow.Item("Value")), If(IsDBNull(paramCalDOLcsdrow.Item("Value")), "N/A", paramCalDOLcsdrow.Item("Value")))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same dissolved-oxygen computation and Cost rules as Smart_Calculate_Expected_DO, and it is
    ''' called from the Elrezo DO branch.
    ''' </summary>
    Private Sub Elrezo_Calculate_Expected_DO(ByVal parRow As DataRow, ByVal parCode As String, ByVal tempString As String, ByVal bpString As String, ByVal condString As String, ByVal calString As String, ByVal lcsString As String, ByVal lcsdString As String)

        Dim cond As Double = 0
        Dim tmp As Double = 25
        Dim bp As Double = 0

        Double.TryParse(condString, cond)
        Double.TryParse(bpString, bp)
        Double.TryParse(tempString, tmp)

        Dim sal As Double = ((0.0005572 * cond) + (0.00000000202 * cond ^ 2))
        Dim tk As Double = (tmp + 273.15)

        Dim tcorr As Double = Math.Exp(-sal * (0.017674 - (10.754 / tk) + (2140.7 / (tk ^ 2))))
        Dim BPmmHg As Double = (bp / 759.999951996)
        Dim aw As Double = 0.000975 - ((0.00001426) * tmp) + ((0.00000006436) * (tmp ^ 2))
        Dim pwv As Double = Math.Exp(11.8571 - (3840.7 / tk) - (216961 / (tk ^ 2)))
        Dim theta As Double = (BPmmHg - pwv) * (1 - (aw * BPmmHg)) / ((1 - pwv) * (1 - aw))
        Dim g As Double = Math.Exp(-139.34411 + (157570.1 / tk) - (66423080 / (tk ^ 2)) + (12438000000 / (tk ^ 3)) - (862194900000 / (tk ^ 4)))
        Dim expDO As Double = theta * g * tcorr
        Dim parValue As Double = 1

        If parCode.Contains("_DO_100") Then
            parRow("Cost") = Math.Round(expDO, 2, MidpointRounding.AwayFromZero)
        ElseIf parCode.Contains("_DO_Cal_After") And Not calString = "N/A" Then
            Double.TryParse(calString, parValue)
            parRow("Cost") = parValue / expDO * 100
        End If
    End Sub
    ''' <summary>
    ''' Differs from Smart_Calculate_Expected_ORP only for Zobell's. A pH 4 code returns an empty
    ''' string, which blanks Cost. Any other code gets 429+2.4*(25-tv), which is 441 at 20 degrees.
    ''' </summary>
    Private Function Elrezo_Calculate_Expected_ORP(parCode As String, method As String, temperature As Object) As Object
        Try
            Dim PHMetVal As Short = 7
            If (parCode.Contains("2")) Then PHMetVal = 4

            Dim tempVal As Double = 25
            Dim tv As Short = 25
            If Not IsDBNull(temperature) AndAlso Double.TryParse(temperature, tempVal) Then
                tv = CShort(tempVal)
            End If

            If method = "QuinHydrone" Then
                If PHMetVal = 4 Then
                    Return (25 - tv) * 1.6 + 462
                Else
                    Return (25 - tv) * 2 + 285
                End If
            ElseIf method = "Zobell's" Then
                If PHMetVal = 4 Then Return "" Else Return 429 + 2.4 * (25 - tv)
            End If
        Catch err As OverflowException
            _Log.[Error](err.Message, err)
        End Try

        Return 0
    End Function
    ''' <summary>
    ''' Same buffer choice, rounding and clamping as SmartCalculateExpectedPH, but the result is
    ''' read from ElrezoCalibrationPHAdjustments.
    ''' </summary>
    Private Function Elrezo_Calculate_Expected_PH(parCode As String, temperature As String) As String
        Dim bufferVal As Short = 7
        Dim tv As Short = 25
        Try
            If parCode.Contains("4") Then
                bufferVal = 4
            ElseIf parCode.Contains("1") Then
                bufferVal = 10
            End If
            Dim tv1 As Double = 25
            If Double.TryParse(temperature, tv1) Then
                tv = CShort(tv1)
            End If

            If tv < 0 Then
                tv = 0
            ElseIf tv > 40 Then
                tv = 40
            End If
        Catch err As OverflowException
            _Log.[Error](err.Message, err)
        End Try
        Return ElrezoCalibrationPHAdjustments(bufferVal)(tv).ToString()
    End Function

#End Region

End Class
