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

    ' A format that leaves out one of the two facility tables still opens, and the other one is
    ' still filled as it is typed.
    <Theory>
    <InlineData("Facility_Parameter|Facility_ReadOnly|facility_code|FAC1|facility_name", "Facility One")>
    <InlineData("Facility_ReadOnly|Facility_Parameter|param_code|DEPTH_TO_WATER|param_unit", "ft")>
    Public Sub FormatWithoutAFacilityTableOpens(arg As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf WithoutTable, arg))
    End Sub

    Private Shared Function WithoutTable(arg As String) As String
        Dim a() As String = arg.Split("|"c)
        Dim xsd As String = System.IO.Path.Combine(Format("facility-no-" & a(0)), "EDGE.xsd")
        Dim doc = System.Xml.Linq.XDocument.Load(xsd)
        doc.Descendants(System.Xml.Linq.XName.Get("element", "http://www.w3.org/2001/XMLSchema")).Where(Function(t) t.Attribute("name").Value = a(0)).Remove()
        doc.Save(xsd)
        Return Typed(Opened(System.IO.Path.GetDirectoryName(xsd)).Edd.Tables(a(1)), a(2), a(3))(a(4)).ToString()
    End Function
End Class
