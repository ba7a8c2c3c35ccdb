Imports SyreRa.EDGE
Imports SyreRa.EDP
Imports Xunit

' Water levels and purge: rows typed into the EDD as the host joins it (HandlerEdd), filled
' and checked by the format's handler from the locations, the historical values and the format's
' reference values.
Public Class WaterLevelPurgeTests

    Private Const Well As String = "Location_v1:sys_loc_code=MW-1,RefElev=250,surf_elev=248,depth_to_bottom_of_screen=40,depth_to_top_of_screen=30,total_depth=45&"

    ' A water level typed at a well: reference elevation, historical range and well details from
    ' the location and its history, the elevation from the dip.
    <Fact>
    Public Sub WaterLevelAtAWellGetsReferenceRangeAndElevation()
        Assert.Equal("250|10 - 20|30|45|12.5|237.5", EdgeDomain.Run(AddressOf WaterLevel, "h6"))
    End Sub

    Private Shared Function WaterLevel(name As String) As String
        Dim edd As EddFormatDefinition = Opened(Format(name)).Edd
        Typed(edd.Tables("Location_v1"), "sys_loc_code=MW-1", "RefElev=250", "depth_to_top_of_screen=30", "total_depth=45")
        Typed(edd.Tables("EDGE_Historical"), "sys_loc_code=MW-1", "value_group=WL_RANGE", "value=20", "value_min=10")
        Dim level As DataRow = Typed(edd.Tables("WaterLevel_v1"), "sys_loc_code=MW-1", "water_level_depth=12.5")
        Return String.Join("|", {"historical_reference_elev", "historical_range", "top_of_screen_readyonly", "total_depth_readonly", "water_level_depth", "water_level_elev"}.Select(Function(c) Cell(level, c)))
    End Function

    ' The water level rules: elevation added in elevation mode, the historical range, the screen
    ' bottom below the datum (else the reference) elevation, LNAPL thickness (105 when not above
    ' the water) and depth (104 when not positive), the qualifiers that want no depth or a depth,
    ' the LNAPL group of the well, and the hydraulic gradient to the group's bottom well (109 below
    ' the group's distance).
    <Theory>
    <InlineData(Well & "WaterLevel_v1:sys_loc_code=MW-1,dip_or_elevation=elevation,water_level_depth=12.5", "water_level_elev", "262.5")>
    <InlineData("WaterLevel_v1:historical_reference_elev=100,water_level_depth=5", "water_level_elev", "95")>
    <InlineData("EDGE_Historical:sys_loc_code=MW-1,value_group=WL_RANGE,value=20,value_min=10&WaterLevel_v1:sys_loc_code=MW-1,water_level_depth=25", "water_level_depth", "25!ValueOutsideOfRange_13")>
    <InlineData(Well & "WaterLevel_v1:sys_loc_code=MW-1,water_level_depth=43", "water_level_depth", "43!CalculatedWLWarning_63")>
    <InlineData(Well & "WaterLevel_v1:sys_loc_code=MW-1,water_level_depth=38", "water_level_depth", "38")>
    <InlineData(Well & "^:datum_value=245&WaterLevel_v1:sys_loc_code=MW-1,water_level_depth=38", "water_level_depth", "38!CalculatedWLWarning_63")>
    <InlineData("WaterLevel_v1:water_level_depth=12.5,lnapl_depth=12", "lnapl_thickness_readonly", "0.5")>
    <InlineData("WaterLevel_v1:water_level_depth=12.5,lnapl_depth=13", "lnapl_depth", "13!105")>
    <InlineData("WaterLevel_v1:water_level_depth=12.5,lnapl_depth=0", "lnapl_depth", "0!104")>
    <InlineData("WaterLevel_v1:water_level_depth=12.5,fld_qualifier=NM", "water_level_depth", "12.5!InappropriateNullValue")>
    <InlineData("WaterLevel_v1:fld_qualifier=NM", "water_level_depth", "!DataValueInvalid")>
    <InlineData("WaterLevel_v1:sys_loc_code=MW-3", "lnapl_cas_rn", "LNAPL-A")>
    <InlineData("WaterLevel_v1:sys_loc_code=MW-1,measurement_date=2024-03-15 10:00,historical_reference_elev=100,water_level_depth=5&WaterLevel_v1:sys_loc_code=MW-2,measurement_date=2024-03-15 11:00,historical_reference_elev=100,water_level_depth=4.8", "hydraulic_gradient", "0.200!HydraulicGradientError_109")>
    <InlineData("WaterLevel_v1:sys_loc_code=MW-1,measurement_date=2024-03-15 10:00,historical_reference_elev=100,water_level_depth=5&WaterLevel_v1:sys_loc_code=MW-2,measurement_date=2024-03-15 11:00,historical_reference_elev=100,water_level_depth=4", "hydraulic_gradient", "1")>
    <InlineData("WaterLevel_v1:sys_loc_code=MW-1,measurement_date=2024-03-15 10:00,dry_indicator_yn=Y&WaterLevel_v1:sys_loc_code=MW-2,measurement_date=2024-03-15 11:00,historical_reference_elev=100,water_level_depth=4.8", "hydraulic_gradient", "")>
    Public Sub WaterLevelChecked(rows As String, column As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf TypedRows, "h6-rules||" & rows & "|" & column))
    End Sub

    ' With water_level_elevation_clearing on, a depth cleared at a well of a containment group clears its elevation.
    <Fact>
    Public Sub ClearedDepthClearsTheElevation()
        Assert.Equal("", EdgeDomain.Run(AddressOf TypedRows, "h6-clear|water_level_elevation_clearing=Y|WaterLevel_v1:sys_loc_code=MW-2,historical_reference_elev=100,water_level_depth=4.8&^:water_level_depth=|water_level_elev"))
    End Sub

    ' A purge row at a well: measured depth and diameter from the well's history, the water column
    ' from the depth to water, the casing volume of the column in gallons and the purge volume.
    <Fact>
    Public Sub PurgeAtAWellGetsDepthDiameterAndVolumes()
        Assert.Equal("50|ft|2|in|40|6.53|gal|19.59", EdgeDomain.Run(AddressOf Purge, "h7"))
    End Sub

    Private Shared Function Purge(name As String) As String
        Dim edd As EddFormatDefinition = Opened(Format(name)).Edd
        Typed(edd.Tables("EDGE_Historical"), "sys_loc_code=MW-1", "value_parameter=MEASURED_DEPTH", "value=50", "unit=ft")
        Typed(edd.Tables("EDGE_Historical"), "sys_loc_code=MW-1", "value_parameter=inner_diameter", "value=2", "unit=in")
        Dim row As DataRow = Typed(edd.Tables("WaterLevel_Purge"), "sys_loc_code=MW-1", "calc_vol_purge_method=Casing Volume", "water_level_depth=10", "well_volumes_to_purge=3")
        Return String.Join("|", {"measured_depth_of_well", "depth_unit", "well_diameter", "diameter_unit", "length_of_water_column", "well_volume", "purge_vol_unit", "purge_vol_calc"}.Select(Function(c) Cell(row, c)))
    End Function

    ' The purge rules: water column below the LNAPL and NAPL thicknesses, a metric casing volume in
    ' litres, tubing volume with pump and flow cell (in vol_unit, also when purge_vol_unit differs),
    ' the micro-purge volume of the well's history in litres, and purge times from the purge rate.
    <Theory>
    <InlineData("measured_depth_of_well=50,water_level_depth=14.2,lnapl_depth=12.5,dnapl_depth=47", "length_of_water_column", "37.5")>
    <InlineData("measured_depth_of_well=50,water_level_depth=14.2,lnapl_depth=12.5,dnapl_depth=47", "lnapl_thickness", "1.7")>
    <InlineData("measured_depth_of_well=50,water_level_depth=14.2,lnapl_depth=12.5,dnapl_depth=47", "dnapl_thickness", "3")>
    <InlineData("calc_vol_purge_method=Casing Volume,depth_unit=m,well_diameter=5,diameter_unit=cm,measured_depth_of_well=20,water_level_depth=10", "well_volume", "19.63")>
    <InlineData("calc_vol_purge_method=Casing Volume,depth_unit=m,well_diameter=5,diameter_unit=cm,measured_depth_of_well=20,water_level_depth=10", "purge_vol_unit", "L")>
    <InlineData("calc_vol_purge_method=Equipment Volume,depth_unit=ft,tubing_length=100,tubing_diam=0.25,tubing_diam_unit=in,pump_vol=0.5,flowcell_vol=0.3,vol_unit=gal", "purge_vol_calc", "1.05")>
    <InlineData("calc_vol_purge_method=Equipment Volume,depth_unit=m,tubing_length=10,tubing_diam=1,tubing_diam_unit=cm,pump_vol=0.1,vol_unit=L,purge_vol_unit=mL,tubing_length=10", "tubing_vol", "0.79")>
    <InlineData("calc_vol_purge_method=historical,sys_loc_code=MW-1,measurement_time=10:30", "purge_vol_calc", "7.571")>
    <InlineData("vol_unit=L,equipment_vol=2,purge_rate_unit=L/min,purge_rate=0.5", "flowcell_purge_time_min", "4")>
    <InlineData("vol_unit=L,equipment_vol=2,purge_rate_unit=L/min,purge_rate=0.5", "calculated_time", "240")>
    Public Sub PurgeCalculated(cells As String, column As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf TypedRows, "h7-rules||EDGE_Historical:sys_loc_code=MW-1,value_group=MICROPURGE_VOLUME,value=2,unit=gal&WaterLevel_Purge:" & cells & "|" & column))
    End Sub

End Class
