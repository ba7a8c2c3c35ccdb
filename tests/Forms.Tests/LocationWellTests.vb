Imports SyreRa.EDGE
Imports SyreRa.EDP
Imports Xunit

' Location, well, equipment, drill activity and logger installation rows typed into the EDD
' as the host joins it (HandlerEdd), checked and filled by the format's handler.
Public Class LocationWellTests

    ' A logger's installed flag and date typed as location parameters of a well: the logger's
    ' equipment row moves to the well and is in use; flagged "N" it goes to storage.
    <Fact>
    Public Sub LoggerInstalledAtAWellUpdatesItsEquipment()
        Assert.Equal("IN_USE MW-2|IN_STORAGE MW-2", EdgeDomain.Run(AddressOf LoggerInstalled, "h8"))
    End Sub

    Private Shared Function LoggerInstalled(name As String) As String
        Dim edd As EddFormatDefinition = Opened(Format(name)).Edd
        Dim logger As DataRow = Typed(edd.Tables("Equipment_v1"), "equipment_code=LOGGER-1", "equipment_type=LOGGER")
        Dim activity As DataTable = edd.Tables("LocationParameter_v1")
        Typed(activity, "activity_type=LOGGER", "sys_loc_code=MW-2", "equipment_code=LOGGER-1", "parameter_code=INSTALL_DATE", "parameter_value=2024-03-15")
        Dim installed As DataRow = Typed(activity, "activity_type=LOGGER", "sys_loc_code=MW-2", "equipment_code=LOGGER-1", "parameter_code=INSTALLED", "parameter_value=Y")
        Dim inUse As String = logger("operation_status").ToString & " " & logger("sys_loc_code").ToString
        installed("parameter_value") = "N"
        Return inUse & "|" & logger("operation_status").ToString & " " & logger("sys_loc_code").ToString
    End Function

    ' The rules: location codes of type and start date numbered per day (EDGE_LocTypes only) with
    ' loc_desc wanted (18), datum start date wanted with any datum value (66) on locations and
    ' wells, the update flag set by a real change of a location or any change of equipment, the
    ' initial drill event, the logger in use at the well and the logger test name.
    <Theory>
    <InlineData("Location_v1:loc_type=MW,start_date=2024-03-15", "sys_loc_code", "MW20240315-1")>
    <InlineData("Location_v1:loc_type=MW,start_date=2024-03-15&Location_v1:loc_type=MW,start_date=2024-03-15", "sys_loc_code", "MW20240315-2")>
    <InlineData("Location_v1:loc_type=XX,start_date=2024-03-15", "sys_loc_code", "")>
    <InlineData("Location_v1:loc_type=MW,start_date=2024-03-15", "loc_desc", "!18")>
    <InlineData("Location_v1:loc_desc=Well 1,loc_type=MW,start_date=2024-03-15", "loc_desc", "Well 1")>
    <InlineData("Location_v1:sys_loc_code=MW-1,datum_value=245", "datum_start_date", "!66")>
    <InlineData("Well_v1:sys_loc_code=MW-1,datum_unit=ft", "datum_start_date", "!66")>
    <InlineData("Location_v1:sys_loc_code=MW-1,edge_update_yn=N&^:loc_desc=Well", "edge_update_yn", "Y")>
    <InlineData("Location_v1:sys_loc_code=MW-1,edge_update_yn=N&^:sys_loc_code=MW-1", "edge_update_yn", "N")>
    <InlineData("Equipment_v1:equipment_code=LOGGER-1,edge_update_yn=N&^:operation_status=IN_USE", "edge_update_yn", "Y")>
    <InlineData("DrillActivity_v1:sys_loc_code=MW-1", "drill_event", "INITIAL")>
    <InlineData("DrillActivity_v1:drill_event=REDRILL,sys_loc_code=MW-1", "drill_event", "REDRILL")>
    <InlineData("LocationParameter_v1:activity_type=LOGGER,sys_loc_code=MW-1", "equipment_code", "LOGGER-1")>
    <InlineData("LocationParameter_v1:activity_type=LOGGER,sys_loc_code=O'Brien,equipment_code=LOGGER-1,parameter_code=INSTALLED,parameter_value=Y", "parameter_value", "Y")>
    <InlineData("LocationParameter_v1:activity_type=LOGGER,parameter_code=TEST_NAME,measurement_date=2024-03-15,sys_loc_code=MW-1", "parameter_value", "MW-1-03152024")>
    <InlineData("Facility_ReadOnly:facility_code=FAC1&LocationParameter_v1:activity_type=LOGGER,parameter_code=TEST_NAME,measurement_date=2024-03-15,sys_loc_code=MW-1", "parameter_value", "FAC1-MW-1-03152024")>
    Public Sub LocationRowChecked(rows As String, column As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf TypedRows, "h8-rules|location_schema=EDGE_LOCTYPEDATE|" & rows & "|" & column))
    End Sub

End Class
