Imports System.IO
Imports System.Xml.Linq
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports Xunit

' Calibration checks as the host joins them: SmartCheck on Equipment_Parameter_v1 and
' EDGE_CalibrationCalc on Equip_Calibration.
Public Class CalibrationTests

    <Fact>
    Public Sub SmartCalibrationGradesReadingsAgainstExpectedValues()
        ' The expected string is SmartCalibration's fields in order. It holds the Cost of pH7
        ' (7.02) and pH4 (4), their notes PASS and FAIL, and the ORP AF Cost 295 with its note and
        ' error. Then come the serial row's Value CAT-100 and the lot row's Comment error
        ' DateNotWithinRange. The last field is pH7's Cost after the buffer temperature is cleared
        ' (7).
        Assert.Equal("7.02 4 PASS FAIL 295 FAIL!ExpectedValueMismatch CAT-100 Comment!DateNotWithinRange 7", EdgeDomain.Run(AddressOf SmartCalibration, Format("calibration")))
    End Sub

    Private Shared Function SmartCalibration(folder As String) As String
        Dim p As DataTable = Opened(folder).Edd.Tables("Equipment_Parameter_v1")
        For Each code As String In {"cal_pH7AD", "cal_pH4AF", "cal_pH10AD", "cal_pH7AF", "cal_pH4AD", "cal_pH10AF"}
            ' Each of the six pH codes gets a row under parent row 1 with "±0.1" in Comment.
            Typed(p, "EDGE_parent_rowID", "1", "param_code", code, "Comment", "±0.1")
        Next
        Typed(p, "EDGE_parent_rowID", "1", "param_code", "cal_pH_bufTemp", "Value", "20")
        Dim ph7 As DataRow = p.Select("param_code = 'cal_pH7AD'")(0)
        Dim ph4 As DataRow = p.Select("param_code = 'cal_pH4AF'")(0)
        ' The readings are changed on rows that already exist. Per the expected string, 7.1 grades
        ' PASS and 3.8 grades FAIL.
        ph7("Value") = "7.1"
        ph4("Value") = "3.8"
        Typed(p, "EDGE_parent_rowID", "2", "param_code", "cal_ORP_CalibAF", "Comment", "±5")
        Typed(p, "EDGE_parent_rowID", "2", "param_code", "cal_ORP_CalibAD", "Comment", "±5")
        ' The ORP temperature row is typed without a value. Its Value is set only after the method
        ' row exists.
        Dim orp As DataRow = Typed(p, "EDGE_parent_rowID", "2", "param_code", "cal_ORP_Temp")
        Typed(p, "EDGE_parent_rowID", "2", "param_code", "cal_ORP_method", "Value", "QuinHydrone")
        orp("Value") = "20"
        Dim orpAf As DataRow = p.Select("param_code = 'cal_ORP_CalibAF'")(0)
        orpAf("Value") = "480"
        Dim serial As DataRow = Typed(p, "param_code", "general_inserial", "Equipment_Code", "PUMP-1")
        Dim lot As DataRow = Typed(p, "param_code", "buffer_lotexp", "Comment", "2001-01-31")
        ' Everything is read before the buffer temperature is cleared. Cell's result appears as
        ' value!error in the expected string.
        Dim graded As String = String.Join(" ", ph7("Cost"), ph4("Cost"), ph7("fld_qualifier_note"), ph4("fld_qualifier_note"), orpAf("Cost"), Cell(orpAf, "fld_qualifier_note"), serial("Value"), "Comment!" & lot.GetColumnError("Comment"))
        ' The buffer temperature cleared: the expected pH falls back to 25 °C.
        p.Select("param_code = 'cal_pH_bufTemp'")(0)("Value") = DBNull.Value
        ' Reading Cost again after the clear gives the trailing "7" of the expected string.
        Return graded & " " & ph7("Cost").ToString
    End Function

    ' The calibration value against the equipment type's action level of the parameter: "+-" around
    ' the warning level, "+-%" of it, "<" below the level, no note between min and level; a type
    ' without a level passes.
    <Theory>
    <InlineData("PH=7.15 PH=7.3 COND=1480 COND=1490 TURB=9.9 TURB=10 DO=8 DO=10.5", "YSI", "7.15 7.3!ActionLevelsFieldError 1480 1490!ActionLevelsFieldError 9.9 10!ActionLevelsFieldError 8 10.5!ActionLevelsFieldError")>
    <InlineData("PH=9", "OTHER", "9")>
    Public Sub CalibrationValueAgainstTheActionLevel(readings As String, equipmentType As String, expected As String)
        ' The folder, equipment type and readings travel in one "|"-joined string because Run
        ' hands the callback a single argument.
        Assert.Equal(expected, EdgeDomain.Run(AddressOf Calibrate, Format("calibration") & "|" & equipmentType & "|" & readings))
    End Sub

    Private Shared Function Calibrate(arg As String) As String
        Dim a() As String = arg.Split("|"c)
        Dim t As DataTable = Opened(a(0)).Edd.Tables("Equip_Calibration")
        ' Each "CODE=value" reading becomes its own row. For example, "COND=1490" types Param_code
        ' COND and Calibration_Value 1490, which reads back as "1490!ActionLevelsFieldError" for
        ' YSI.
        Return String.Join(" ", a(2).Split(" "c).Select(Function(r) Cell(Typed(t, "Equipment_Type", a(1), "Param_code", r.Split("="c)(0), "Calibration_Value", r.Split("="c)(1)), "Calibration_Value")))
    End Function
End Class
