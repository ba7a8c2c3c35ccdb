Imports SyreRa.EDGE
Imports Xunit

' The facility typed into Facility_ReadOnly is filled from the package's dt_facility; a
' Facility_Parameter row takes the facility's name and its parameter's standard unit.
Public Class FacilityTests

    <Fact>
    Public Sub FacilityAndParameterFilledFromReferenceValues()
        Assert.Equal("Facility One|Facility One ft|Own name L/min|Facility One ", EdgeDomain.Run(AddressOf Facility, Format("facility")))
    End Sub

    Private Shared Function Facility(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Dim fac As DataRow = Typed(edd.Tables("Facility_ReadOnly"), "facility_code", "FAC1")
        Dim p As DataTable = edd.Tables("Facility_Parameter")
        Dim depth As DataRow = Typed(p, "param_code", "DEPTH_TO_WATER")
        Dim rate As DataRow = Typed(p, "facility_name", "Own name", "param_code", "PURGE_RATE")
        Dim other As DataRow = Typed(p, "param_code", "PH")
        Return fac("facility_name") & "|" & String.Join("|", {depth, rate, other}.Select(Function(r) r("facility_name") & " " & r("param_unit").ToString()))
    End Function
End Class
