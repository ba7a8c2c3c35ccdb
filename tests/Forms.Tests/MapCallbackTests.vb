Imports SyreRa.Common.Data
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDP
Imports Xunit
Imports Edp = EdpModeTests

' The format's map (EDGE-map.xml) run by the host's map runner: RunEDP's commit of an EDD into the
' database's tables, and the conversion of a device EDD into the format's tables.
Public Class MapCallbackTests

    ' Every entry of the map runs on an EDD with a bare row (a location only) in each of the map's
    ' source tables (those the format has); each callback runs only where its check finds its data, so
    ' on such rows only the one that needs the facility's name fails, and the runner reports it.
    <Fact>
    Public Sub EveryEntryRuns()
        Assert.Equal("GetFacilityFolderName",
                     EdgeDomain.Run(AddressOf Everything, Edp.FormatWith()))
    End Sub

    Private Shared Function Everything(folder As String) As String
        Dim main As Main = Edp.Host(folder, 81)
        For Each t As DataTable In New EddMap(main.Edd).Entries.Select(Function(e) main.Edd.Tables(e.Source)).Where(Function(s) s IsNot Nothing).Distinct()
            If t.TableName = "Lithology_field_geo" Then
                Typed(t, "sys_loc_code", "MW-81", "Depth", 1, "End_Depth", 2)
            ElseIf t.TableName = "WellConstruction_v1" Then
                Typed(t, "sys_loc_code", "MW-81", "segment_type", "SCREEN", "start_depth", 1, "end_depth", 2, "inner_diameter", 2, "outer_diameter", 4)
            ElseIf t.Columns.Contains("sys_loc_code") Then
                Typed(t, "sys_loc_code", "MW-81")
            Else
                t.Rows.Add(t.NewRow())
            End If
        Next
        Dim conv As EddMap = main.ConvertDeviceEdd()
        main.RunEDP()
        Dim errors As DataTable = CType(CType(main.Tabs.TabPages(0).Controls(0), System.Windows.Forms.DataGridView).DataSource, DataTable)
        errors.Merge(conv.Errors)
        Return String.Join(",", errors.Rows.Cast(Of DataRow).Where(Function(r) r("column").ToString <> "").Select(Function(r) r("column").ToString).Distinct().OrderBy(Function(c) c))
    End Function

    ' One family of callbacks a case, then the rules they rest on: the source rows typed into the EDD
    ' (with a setting "name=value" and database rows), the target rows the map makes of them (of the
    ' database's table after RunEDP's commit, or of the format's table after the device conversion).
    ' Rules: a soil-gas reading counts only with a parameter code (H2S has none in the format's rt_soil_gas_param_type) and its unit comes
    ' from the "#Unit_Row" row; with "CHOSEN 1" set the reading is blanked but still reported; the
    ' inspection code is the column name and form id; the species COLLECTED_BY row needs a sampler; a
    ' bottle's COC is committed once, under the database's id or a new one from its sequence; a
    ' well row carries its location and needs it loaded (none for one not to update, edge_update_yn N);
    ' a field result's test takes the format's st_config method and column number; in-situ readings of two
    ' locations at one time go under the tests of their own samples.
    <Theory>
    <InlineData(82, "map_drill_parameters=dt_downhole_point_data", "", "DrillParameter", "sys_loc_code=MW-1;blowcount4=12", "dt_downhole_point_data", "param_code,param_value", "blowcount4,12")>
    <InlineData(83, "map_drill_parameters=dt_sample_parameter", "", "DrillParameter", "sys_loc_code=MW-1;downforce=5", "dt_sample_parameter", "param_value", "5")>
    <InlineData(84, "", "", "SoilGas", "sys_loc_code=#Unit_Row;CH4=%|sys_loc_code=SG-1;CH4=1.5;H2S=0.5", "FieldResults_v1", "sys_loc_code,cas_rn,result_value,result_unit", "SG-1,METHANE,1.5,%/SG-1,,,")>
    <InlineData(94, "", "", "SoilGas", "sys_loc_code=#Unit_Row;CH4=%|sys_loc_code=SG-1;CH4=1.5;CHOSEN 1=Y", "FieldResults_v1", "sys_loc_code,cas_rn,result_value,result_unit", "SG-1,METHANE,,%/SG-1,,,")>
    <InlineData(85, "", "", "FieldSample_v1", "sys_loc_code=MW-1;air_temp=20;sampler=JS", "dt_field_result", "facility_id", "85")>
    <InlineData(86, "", "", "LocationParameter_v1", "sys_loc_code=MW-1;Inspection_No=7;EDGE_Form_ID=F1", "dt_inspection", "param_code", "Inspection_NoF1")>
    <InlineData(3101, "", "delete from dt_location where facility_id = 3101; insert into dt_location (facility_id, sys_loc_code) values (3101, 'MW-1')",
        "LocationParameter_v1", "sys_loc_code=MW-1;Inspection_No=7;EDGE_Form_ID=F1", "dt_inspection", "param_code", "Inspection_NoF1")>
    <InlineData(3102, "", "delete from dt_location where facility_id = 3102; insert into dt_location (facility_id, sys_loc_code, parent_loc_code) values (3102, 'O''Brien', 'PROP-1'), (3102, 'PROP-1', null)",
        "LocationParameter_v1", "sys_loc_code=O'Brien;x_coord=1;y_coord=2", "dt_location_parameter", "parent_loc_code", "PROP-1")>
    <InlineData(3103, "map_location_parameters=dt_location_parameter", "insert into dt_location_parameter (facility_id) select 3103 from generate_series(1, 20)",
        "LocationParameter_v1", "sys_loc_code=MW-1;parcel_number=P-1", "dt_location_parameter", "max(subfacility_code)", "-20")>
    <InlineData(87, "", "", "FieldSample_v1", "sys_loc_code=MW-1;sampler=JS", "dt_sample_parameter", "param_value", "JS")>
    <InlineData(88, "", "", "ContractMagSPM_Bottles", "chain_of_custody=COC-88;sys_sample_code=S-88", "dt_chain_of_custody", "chain_of_custody", "COC-88")>
    <InlineData(89, "", "", "Well_Redevelopment", "sys_loc_code=MW-1;redevelopment_date=2024-03-15;StopTime=14:30", "dt_well_redevelopment", "development_date", "03/15/2024 14:30")>
    <InlineData(90, "", "", "FieldResults_v1", "sys_loc_code=MW-1;geo_data=latitude: 45.5; longitude: -93.25; altitude: 10; distance: 3", "dt_field_result", "geography", "POINT (-93.25 45.5 10 3)")>
    <InlineData(91, "", "", "FieldSample_v1", "sys_loc_code=MW-1;pH=7.2", "dt_field_result", "ph", "7.2")>
    <InlineData(92, "", "delete from dt_sample where facility_id = 92; insert into dt_sample (facility_id, sys_sample_code, sys_loc_code, sample_date) values (92, 'S-92', 'MW-92', '2024-03-15 10:00')",
        "field_logger_data", "sys_loc_code=MW-92;Date=2024-03-15;Time=08:00;EC=350", "dt_result", "cas_rn,result_value,result_unit", "EC,350,")>
    <InlineData(95, "", "delete from dt_sample where facility_id = 95; delete from dt_test where facility_id = 95; " &
        "insert into dt_sample (facility_id, sample_id, sys_sample_code, sys_loc_code, sample_date, start_depth) values (95, 9501, 'S-95', 'MW-95', '2024-03-15 08:00', 2); " &
        "insert into dt_test (facility_id, test_id, sample_id, analysis_date) values (95, 9502, 9501, '2024-03-15 08:00')",
        "field_logger_data", "sys_loc_code=MW-95;Date=2024-03-15 08:00;depth=2", "dt_result", "data_logger_test_id", "9502")>
    <InlineData(192, "", "delete from dt_sample where facility_id = 192; delete from dt_test where facility_id = 192; " &
        "insert into dt_sample (facility_id, sys_sample_code, sys_loc_code, sample_date) values (192, 'S-192A', 'MW-192A', '2024-03-15 08:00'), (192, 'S-192B', 'MW-192B', '2024-03-15 08:00')",
        "field_logger_data", "sys_loc_code=MW-192A;Date=2024-03-15;Time=08:00;ph=7.1|sys_loc_code=MW-192B;Date=2024-03-15;Time=08:00;ph=6.5", "dt_result",
        "sys_sample_code, result_value, test_id in (select t.test_id from dt_test t join dt_sample s on s.sample_id = t.sample_id where s.sys_sample_code = dt_result.sys_sample_code)", "S-192A,7.1,True/S-192B,6.5,True")>
    <InlineData(97, "", "", "FieldResults_v1", "sys_loc_code=MW-97;cas_rn=PH;result_value=6.9;Calibration_Date=2024-05-01;Calibration_Time=08:00", "dt_field_result",
        "result_value,result_numeric,calibration_date", "6.9,6.9,2024-05-01 08:00:00")>
    <InlineData(98, "", "delete from dt_location where facility_id = 98", "Location_v1", "sys_loc_code=MW-1;Is_Well_YN=Y;top_casing_elev=212.5|sys_loc_code=MW-2;Is_Well_YN=Y;top_casing_elev=205.75;edge_update_yn=N|sys_loc_code=MW-3;top_casing_elev=208.25",
        "dt_well", "sys_loc_code,top_casing_elev", "MW-1,212.5")>
    <InlineData(99, "", "delete from dt_sample where facility_id = 99; delete from st_config; insert into dt_sample (facility_id, sample_id, sys_sample_code) values (99, 9901, 'S-99'); " &
        "insert into st_config values ('SyreRa.EDP.Formats', 'EDGE', 'column', 'analytic_method', 'FLD-99'), ('SyreRa.EDP.Formats', 'EDGE', 'column', 'column_number', '3')",
        "FieldResults_v1", "sys_sample_code=S-99;cas_rn=PH;result_date=2024-05-01 08:00", "dt_test", "sample_id,analytic_method,analysis_date,column_number", "9901,FLD-99,2024-05-01 08:00:00,3")>
    <InlineData(96, "", "delete from dt_sample where facility_id = 96; insert into dt_chain_of_custody values (96, 9601, 'COC-96A'); insert into dt_sample (facility_id, sample_id, sys_sample_code) values (96, 9602, 'S-96')",
        "ContractMagSPM_Bottles", "chain_of_custody=COC-96A;sys_sample_code=S-96;method_analyte_group_code=MAG-A|chain_of_custody=COC-96C;sys_sample_code=S-96;method_analyte_group_code=MAG-C",
        "dt_chain_of_custody", "chain_of_custody, case chain_of_custody_id when 9601 then 'database' when (select last_value from coc_seq) then 'new' end", "COC-96A,database/COC-96C,new")>
    <InlineData(93, "", "delete from dt_logger where facility_id = 93; delete from dt_logger_series where logger_id = '9301'; delete from dt_measure_datum where facility_id = 93; " &
        "insert into dt_logger values (93, 9301, 'GK-93', 'MW-93'); insert into dt_measure_datum values (93, 'MW-93', '2024-01-01', 100); " &
        "insert into dt_logger_series (facility_id, logger_id, series_name, depth, sys_loc_code, custom_field_1, custom_field_2, custom_field_3, custom_field_4, custom_field_5) values (93, '9301', 'TRANSDUCER_A', 12, 'MW-93', '1', '2', '3', '4', '5')",
        "Geokon_4500", "datalogger_id=GK-93;date=2024-03-15 08:00;pressure_transducer_a=5.1;pressure_transducer_a_temp=20", "dt_logger_datum", "count(*)", "1")>
    <InlineData(69, "", "", "FieldResults_v1", "sys_loc_code=MW-69;cas_other1=TDS;result_other1=5", "dt_field_result", "method_other1,result_other1_numeric", ",5")>
    Public Sub FamilyMapsItsRows(facility As Integer, setting As String, fixture As String, table As String, rows As String, target As String, columns As String, expected As String)
        If target.StartsWith("dt_") Then Edp.Db("delete from " & target & Where(target, facility))
        If fixture <> "" Then Edp.Db(fixture)
        Dim settings() As String = If(setting = "", {}, {setting})
        Assert.Equal(expected, EdgeDomain.Run(AddressOf Family, String.Join("^", Edp.FormatWith(settings), facility, table, rows, target, columns)))
    End Sub

    ' The rows of a test's facility (logger data has none: the test's own rows).
    Private Shared Function Where(table As String, facility As Integer) As String
        Return If(table = "dt_logger_datum", "", " where facility_id = " & facility)
    End Function

    Private Shared Function Family(arg As String) As String
        Dim a() As String = arg.Split("^"c)
        Dim main As Main = Edp.Host(a(0), CInt(a(1)))
        For Each row As String In a(3).Split("|"c)
            Typed(main.Edd.Tables(a(2)), System.Text.RegularExpressions.Regex.Split(row, ";(?=[\w ]+=)").SelectMany(Function(v) v.Split("="c)).ToArray())
        Next
        Dim target As DataTable
        If main.Edd.Tables.Contains(a(4)) Then
            main.ConvertDeviceEdd()
            target = main.Edd.Tables(a(4))
        Else
            main.RunEDP()
            target = New DataSet().Tables.Add()
            main.Connection.Fill(target.DataSet, "t", "select " & a(5) & " from " & a(4) & Where(a(4), CInt(a(1))))
            target = target.DataSet.Tables("t")
        End If
        If Not main.Edd.Tables.Contains(a(4)) Then Return String.Join("/", target.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
        Return String.Join("/", target.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", a(5).Split(","c).Select(Function(c) r(c).ToString))))
    End Function

End Class
