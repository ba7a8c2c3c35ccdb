Imports SyreRa.EDGE
Imports SyreRa.EDP
Imports Xunit

' Field results typed into the EDD as the host joins it (HandlerEdd), checked and calculated
' by the format's handler against the format's reference values.
Public Class FieldResultsTests

    ' Purge volume readings of a sample at a well with a purge row: each gives the flow rate since
    ' the reading before and the elapsed seconds as new results, the overall rate since the purge
    ' start on the purge row (checked against the well's purge action level), the latest result
    ' time on the sample; the location's purge total is summed when a reading's location is typed.
    ' Liters give mL/min by 1000, milliliters as they are.
    <Theory>
    <InlineData("L|1.0|2.5", "3.5")>
    <InlineData("mL|1000|2500", "3500")>
    Public Sub PurgeReadingsGiveFlowRateElapsedTimeTotalAndResultTime(readings As String, total As String)
        Assert.Equal("FLOW_RATE 200 mL/min|ELAPSED_TIME 300 sec|FLOW_RATE 300 mL/min|ELAPSED_TIME 300 sec|250|" & total & "|10:10",
                     EdgeDomain.Run(AddressOf PurgeReadings, "h5-purge|" & readings))
    End Sub

    Private Shared Function PurgeReadings(args As String) As String
        Dim arg As String() = args.Split("|"c)
        Dim edd As EddFormatDefinition = Opened(Format(arg(0), "CopyResultTime=Y")).Edd
        Typed(edd.Tables("Location_v1"), "sys_loc_code=MW-1", "alert_purge_criteria=P1")
        Dim sample As DataRow = Typed(edd.Tables("FieldSample_v1"), "sys_loc_code=MW-1", "sys_sample_code=S1")
        Dim purge As DataRow = Typed(edd.Tables("WaterLevel_Purge"), "sys_loc_code=MW-1", "sys_sample_code=S1", "vol_unit=" & arg(1), "start_reading_date=2024-03-15 10:00")
        Dim results As DataTable = edd.Tables("FieldResults_v1")
        Typed(results, "sys_sample_code=S1", "sys_loc_code=MW-1", "cas_rn=PURGE_VOL", "fraction=T", "result_date=2024-03-15 10:05", "result_value=" & arg(2))
        Typed(results, "sys_sample_code=S1", "sys_loc_code=MW-1", "cas_rn=PURGE_VOL", "fraction=T", "result_date=2024-03-15 10:10", "result_value=" & arg(3))("sys_loc_code") = "MW-1"
        Dim calculated = results.Rows.Cast(Of DataRow).Where(Function(r) r("cas_rn").ToString <> "PURGE_VOL").Select(Function(r) r("cas_rn").ToString & " " & r("result_value").ToString & " " & r("result_unit").ToString)
        Return String.Join("|", calculated) & "|" & Cell(purge, "overall_flow_rate") & "|" & Cell(purge, "purge_vol") & "|" & Cell(sample, "field_result_time")
    End Function

    ' The purge total of a well as readings move to another well or parameter: both readings, one
    ' left, none left (0); then the other well's total.
    <Theory>
    <InlineData("sys_loc_code=MW-2", "3.5|1|0|3.5")>
    <InlineData("cas_rn=PH", "3.5|1|0|")>
    Public Sub MovedPurgeReadingsLeaveTheirWellsTotal(change As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf MovedPurgeReadings, change))
    End Sub

    Private Shared Function MovedPurgeReadings(change As String) As String
        Dim edd As EddFormatDefinition = Opened(Format("h3-move")).Edd
        Dim purge As DataRow = Typed(edd.Tables("WaterLevel_Purge"), "sys_loc_code=MW-1")
        Dim other As DataRow = Typed(edd.Tables("WaterLevel_Purge"), "sys_loc_code=MW-2")
        Dim readings() As DataRow = {Typed(edd.Tables("FieldResults_v1"), "result_value=2.5", "sys_loc_code=MW-1", "cas_rn=PURGE_VOL"),
                                     Typed(edd.Tables("FieldResults_v1"), "result_value=1.0", "sys_loc_code=MW-1", "cas_rn=PURGE_VOL")}
        Dim totals As New List(Of String) From {purge("purge_vol").ToString}
        For Each reading As DataRow In readings
            reading(change.Split("="c)(0)) = change.Split("="c)(1)
            totals.Add(purge("purge_vol").ToString)
        Next
        Return String.Join("|", totals) & "|" & other("purge_vol").ToString
    End Function

    ' The checks of a typed result value: text results only for parameters of a group member marked
    ' EDGE_TEXT (17), a value or a "<" limit with non-detect required (15), warning levels of the
    ' format's first action level after unit conversion (ERR13), the trend of the last three
    ' readings (ERR16, cleared with the value), seasonal advanced action levels of the well's purge
    ' criteria with the ">ok" exemption, and the well's historical range.
    <Theory>
    <InlineData("h5-text", "", "FieldResults_v1:cas_rn=PH,remark=FIELD,result_value=abc", "abc!17")>
    <InlineData("h5-text", "", "FieldResults_v1:cas_rn=COLOR,remark=FIELD,result_value=brown", "brown")>
    <InlineData("h5-req", "", "FieldResults_v1:cas_rn=PH,quantitation_limit=1,qualifier=<,detect_flag=N,result_value=", "")>
    <InlineData("h5-req", "", "FieldResults_v1:cas_rn=PH,qualifier=<,detect_flag=N,result_value=", "!15")>
    <InlineData("h5-warn", "", "FieldResults_v1:cas_rn=COND,result_unit=uS/cm,result_value=500", "500")>
    <InlineData("h5-warn", "", "FieldResults_v1:cas_rn=COND,result_unit=uS/cm,result_value=50", "50!ERR13")>
    <InlineData("h5-warn", "", "FieldResults_v1:cas_rn=COND,result_unit=mS/cm,result_value=1.5", "1.5!ERR13")>
    <InlineData("h5-warn", "", "FieldResults_v1:cas_rn=COND,result_unit=mS/cm,result_value=0.5", "0.5")>
    <InlineData("h5-warn", "", "FieldResults_v1:cas_rn=COND,result_unit=S/m,result_value=5000", "5000")>
    <InlineData("h5-trend", "", "FieldResults_v1:sys_loc_code=MW-1,remark=FIELD,cas_rn=TEMP,result_date=2024-03-15 10:00,result_value=20.0&FieldResults_v1:sys_loc_code=MW-1,remark=FIELD,cas_rn=TEMP,result_date=2024-03-15 10:05,result_value=20.5&FieldResults_v1:sys_loc_code=MW-1,remark=FIELD,cas_rn=TEMP,result_date=2024-03-15 10:10,result_value=21.0", "21.0!ERR16")>
    <InlineData("h5-trend", "", "FieldResults_v1:sys_loc_code=MW-1,remark=FIELD,cas_rn=TEMP,result_date=2024-03-15 10:00,result_value=20.0&FieldResults_v1:sys_loc_code=MW-1,remark=FIELD,cas_rn=TEMP,result_date=2024-03-15 10:05,result_value=20.5&FieldResults_v1:sys_loc_code=MW-1,remark=FIELD,cas_rn=TEMP,result_date=2024-03-15 10:10,result_value=21.0&^:result_value=n/a", "n/a")>
    <InlineData("h5-adv", "UseAdvancedActionLevels=Y", "Location_v1:sys_loc_code=MW-1,alert_purge_criteria=P1&FieldResults_v1:sys_loc_code=MW-1,cas_rn=PH,result_date=2024-06-15 10:00,result_unit=pH,result_value=9", "9!UnexpectedValue")>
    <InlineData("h5-adv", "UseAdvancedActionLevels=Y", "Location_v1:sys_loc_code=MW-1,alert_purge_criteria=P1&FieldResults_v1:sys_loc_code=MW-1,cas_rn=PH,result_date=2024-06-15 10:00,result_unit=pH,result_value=7", "7")>
    <InlineData("h5-adv", "UseAdvancedActionLevels=Y", "Location_v1:sys_loc_code=MW-1,alert_purge_criteria=P1&FieldResults_v1:sys_loc_code=MW-1,cas_rn=PH,result_date=2024-12-15 10:00,result_unit=pH,result_value=9", "9")>
    <InlineData("h5-adv", "UseAdvancedActionLevels=Y", "Location_v1:sys_loc_code=MW-1,alert_purge_criteria=P1&FieldResults_v1:sys_loc_code=MW-1,cas_rn=TURB,result_date=2024-06-15 10:00,result_unit=NTU,qualifier=>,result_value=12", "12")>
    <InlineData("h5-adv", "UseAdvancedActionLevels=Y", "Location_v1:sys_loc_code=MW-1,alert_purge_criteria=P1&FieldResults_v1:sys_loc_code=MW-1,cas_rn=TURB,result_date=2024-06-15 10:00,result_unit=NTU,result_value=12", "12!UnexpectedValue")>
    <InlineData("h5-hist", "", "EDGE_Historical:sys_loc_code=MW-1,value_parameter=PH,value=6.8&EDGE_Historical:sys_loc_code=MW-1,value_parameter=PH,value=7.2&FieldResults_v1:sys_loc_code=MW-1,cas_rn=PH,result_value=7.5", "7.5!ValueOutsideOfRange_13")>
    <InlineData("h5-hist", "", "EDGE_Historical:sys_loc_code=MW-1,value_parameter=PH,value=6.8&EDGE_Historical:sys_loc_code=MW-1,value_parameter=PH,value=7.2&FieldResults_v1:sys_loc_code=MW-1,cas_rn=PH,result_value=7.0", "7.0")>
    <InlineData("h5-hist", "", "EDGE_Historical:sys_loc_code=MW-1,value_parameter=ORP,value=-120&EDGE_Historical:sys_loc_code=MW-1,value_parameter=ORP,value=-80&FieldResults_v1:sys_loc_code=MW-1,cas_rn=ORP,result_value=-50", "-50!ValueOutsideOfRange_13")>
    Public Sub ResultValueChecked(name As String, settings As String, rows As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf TypedRows, name & "|" & settings & "|" & rows & "|result_value"))
    End Sub

    ' Alkalinity from the titration volume and titrator readings of a sample (a new {ALK} result
    ' and the sample's alkalinity text), and drawdown of a depth to water from the reading before.
    <Fact>
    Public Sub AlkalinityAndDrawdownAddResults()
        Assert.Equal("ALK 5 mg/L|5 mg/L|DRAWDOWN 2.3 ft", EdgeDomain.Run(AddressOf Calculated, "h5-calc"))
    End Sub

    Private Shared Function Calculated(name As String) As String
        Dim edd As EddFormatDefinition = Opened(Format(name)).Edd
        Dim sample As DataRow = Typed(edd.Tables("FieldSample_v1"), "sys_loc_code=MW-1", "sys_sample_code=S1")
        Dim results As DataTable = edd.Tables("FieldResults_v1")
        For Each reading As String In {"ALK_VOL 50", "ALK_TITR 2.5"}
            Typed(results, "sys_sample_code=S1", "sys_loc_code=MW-1", "fraction=T", "result_date=2024-03-15 10:00", "cas_rn=" & reading.Split(" "c)(0), "result_value=" & reading.Split(" "c)(1))
        Next
        Typed(results, "sys_sample_code=S1", "sys_loc_code=MW-1", "fraction=T", "result_date=2024-03-15 11:00", "cas_rn=DEPTH_TO_WATER", "result_unit=ft", "result_value=10.2")
        Typed(results, "sys_sample_code=S1", "sys_loc_code=MW-1", "fraction=T", "result_date=2024-03-15 11:30", "cas_rn=DEPTH_TO_WATER", "result_unit=ft", "result_value=12.46")
        Dim added = results.Rows.Cast(Of DataRow).Where(Function(r) {"ALK", "DRAWDOWN"}.Contains(r("cas_rn").ToString)).Select(Function(r) r("cas_rn").ToString & " " & r("result_value").ToString & " " & r("result_unit").ToString).ToList()
        Return added(0) & "|" & Cell(sample, "alkalinity_calc_value") & "|" & added(1)
    End Function

End Class
