Imports System.IO
Imports System.Xml.Linq
Imports SyreRa.Common.Data
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDP
Imports Xunit

' EDP mode: the host window runs the open EDD through Main.RunEDP (the handler outside EDGE mode) with
' the stand-in database (PostgreSQL started by .ci/test from stubs/db); each test inserts its rows
' for its own facility id. Runs in the host's "EDGE" AppDomain, as the host does.
Public Class EdpModeTests

    ' Runs SQL on the stand-in database, values as parameters @p0, @p1 ...
    Friend Shared Sub Db(sql As String, ParamArray values() As Object)
        Dim c As New Connection()
        c.Open()
        Dim cmd As IDbCommand = c.CreateCommand()
        cmd.CommandText = sql
        For i As Integer = 0 To values.Length - 1
            Dim p As IDbDataParameter = cmd.CreateParameter()
            p.ParameterName = "p" & i
            p.Value = values(i)
            cmd.Parameters.Add(p)
        Next
        cmd.ExecuteNonQuery()
        c.Close()
    End Sub

    ' A copy of the format folder with the settings given ("name=value" pairs) in its -enum include.
    Friend Shared Function FormatWith(ParamArray settings() As String) As String
        Return HandlerEdd.Format("h7-" & Guid.NewGuid().ToString("N"), settings)
    End Function

    ' The host window on the format, a new EDD, and the connection to the facility in the security mode.
    Friend Shared Function Host(folder As String, facility As Integer, Optional mode As Connection.SecurityModes = Connection.SecurityModes.FacilitySecurity) As Main
        Dim main As Main = Opened(folder)
        main.Connection = New Connection() With {.FacilityId = facility, .SecurityMode = mode}
        main.Connection.SelectedFacility = New Connection.Facility With {.Id = facility, .Code = "F" & facility}
        Return main
    End Function

    Friend Shared Function Column(table As DataTable, name As String) As String
        Return String.Join(",", table.Rows.Cast(Of DataRow).Select(Function(r) r(name).ToString))
    End Function

    ' Outside EDGE the handler takes the format's st_config settings and the facility, equipment,
    ' action-level and method-group lookups from the database.
    <Fact>
    Public Sub EdpStartUpReadsSettingsAndLookupsFromTheDatabase()
        Db("delete from st_config; delete from dt_facility where facility_id in (71, 72); delete from dt_equipment where facility_id = 71")
        Db("insert into st_config values ('SyreRa.EDP.Formats', 'EDGE', 'column', 'column_number', '3')")
        Db("insert into dt_facility (facility_id, facility_code) values (71, 'F71'), (72, 'F72')")
        Db("insert into dt_equipment (facility_id, equipment_code) values (71, 'PUMP-71')")
        Assert.Equal("F71|PUMP-71|True|3", EdgeDomain.Run(AddressOf StartUp, FormatWith()))
    End Sub

    Private Shared Function StartUp(folder As String) As String
        Dim main As Main = Host(folder, 71)
        Dim efd As EddFormatDefinition = main.RunEDP()
        Dim handler As Object = efd.CustomHandler
        Return Column(efd.package.Tables("facility"), "facility_code") & "|" & Column(efd.package.Tables("dt_equipment"), "equipment_code") & "|" &
            efd.package.Tables("dt_equipment").ExtendedProperties("Lookup").ToString & "|" & handler.GetColumnNumber(Nothing)
    End Function

    ' The host's pre-sampling command fills a new EDD for a task from the database: for the field
    ' its planned samples, field tests, task, locations with wells; for the lab its samples and tests;
    ' the facility for both.
    <Theory>
    <InlineData("Field", "T73_Field.F73.EDGE|S-73|PH73|T73|MW-73|101.5|||Seventy-three|shown MW-73 S-73")>
    <InlineData("lab", "T73_lab.F73.EDGE||||||S-73|PH73|Seventy-three|shown  ")>
    Public Sub PreSamplingEddFilledForTheTaskFromTheDatabase(kind As String, expected As String)
        Db("delete from dt_planned_sample where facility_id = 73; delete from dt_planned_test where facility_id = 73; delete from dt_task where facility_id = 73")
        Db("delete from dt_facility where facility_id = 73; delete from dt_location where facility_id = 73; delete from dt_well where facility_id = 73")
        Db("insert into dt_facility (facility_id, facility_code, facility_name) values (73, 'F73', 'Seventy-three')")
        Db("insert into dt_planned_sample (facility_id, sample_id, sys_sample_code, sys_loc_code, task_code, matrix_code) values (73, 7301, 'S-73', 'MW-73', 'T73', 'WG'), (73, 7302, 'S-OTHER', 'MW-74', 'T74', 'WG')")
        Db("insert into dt_planned_test values (73, 7301, null, 'FLD73')")
        Db("delete from rt_mth_anl_group where method_analyte_group_code = 'FLD73'; insert into rt_mth_anl_group values ('FLD73', 'field', null)")
        Db("delete from rt_mth_anl_group_member where method_analyte_group_code = 'FLD73'; insert into rt_mth_anl_group_member values ('FLD73', 'PH73', null)")
        Db("delete from rt_analyte where cas_rn = 'PH73'; insert into rt_analyte values ('PH73', 'pH')")
        Db("insert into dt_task (facility_id, task_code) values (73, 'T73'), (73, 'T74')")
        Db("insert into dt_location (facility_id, sys_loc_code) values (73, 'MW-73'), (73, 'MW-74'); insert into dt_well values (73, 'MW-73', 101.5)")
        Assert.Equal(expected, EdgeDomain.Run(AddressOf PreSampling, FormatWith() & "|" & kind))
    End Sub

    Private Shared Function PreSampling(arg As String) As String
        Dim main As Main = Host(arg.Split("|"c)(0), 73)
        Dim name As String = main.PreSamplingEdd("T73", arg.Split("|"c)(1))
        Return name & "|" & String.Join("|", {"FieldSample_v1.sys_sample_code", "FieldResults_v1.cas_rn", "Task_v1.task_code", "Location_v1.sys_loc_code",
            "Well_v1.top_casing_elev", "LabSample_v1.sys_sample_code", "TestResults_v1.cas_rn", "Facility_v1.facility_name"}.Select(
            Function(c) Column(main.Edd.Tables(c.Split("."c)(0)), c.Split("."c)(1)))) & "|shown " & Shown(main)
    End Function

    ' What the window shows of the EDD: the location list, the field samples tab's samples and the tabs' errors on opening it.
    Private Shared Function Shown(main As Main) As String
        Dim samples As System.Windows.Forms.DataGridView = main.Tabs.TabPages("TabFieldSamples").Controls.Find("gridSamples", True).Single()
        Dim code As Integer = samples.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn).Single(Function(c) c.Name.EndsWith("|sys_sample_code")).Index
        Return String.Join(",", main.LocationChooser.Items.Cast(Of Object)) & " " &
            String.Join(",", samples.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(code).Value)) &
            String.Concat(main.GetIntelligentBar().Items.Cast(Of String)().Where(Function(l) l.Contains("EddOpen")))
    End Function

    ' COC and sample ids of EDD rows: from the package's tables, from the database, -1 when
    ' missing, and a new id from the database's sequence when asked to create.
    <Fact>
    Public Sub CocAndSampleIdsFoundInPackageOrDatabaseOrCreated()
        Db("delete from dt_chain_of_custody where facility_id = 74; delete from dt_sample where facility_id = 74; delete from dt_chain_of_custody_mag where facility_id = 74")
        Db("insert into dt_chain_of_custody values (74, 7401, 'COC-A'); insert into dt_sample (facility_id, sample_id, sys_sample_code) values (74, 7402, 'S-74')")
        Assert.Equal("7401|7403|-1|7402|True|7404|True|-1", EdgeDomain.Run(AddressOf CocIds, FormatWith()))
    End Sub

    Private Shared Function CocIds(folder As String) As String
        Dim main As Main = Host(folder, 74)
        Dim analysis As DataTable = main.Edd.Tables("COC_Analysis_v1")
        Typed(analysis, "chain_of_custody", "COC-A")
        Typed(analysis, "chain_of_custody", "COC-B")
        Typed(analysis, "chain_of_custody", "COC-NONE")
        Typed(main.Edd.Tables("FieldSample_v1"), "sys_sample_code", "S-74")
        Dim efd As EddFormatDefinition = main.RunEDP()
        Db("insert into dt_chain_of_custody values (74, 7403, 'COC-B')") ' only in the database, not in the package
        Dim h As Object = efd.CustomHandler
        Dim rows As DataRowCollection = efd.Tables("COC_Analysis_v1").Rows
        Dim created As Integer = h.GetCreateCOCId(Typed(efd.Tables("COC_Analysis_v1"), "chain_of_custody", "COC-NEW"))
        ' a bottle's COC-MAG id: a new one from the sequence, then one the database holds, none for
        ' the same sample and group under another COC
        Dim bottles As DataTable = efd.Tables("ContractMagSPM_Bottles")
        Dim createdMag As Integer = h.GetCreateCOCMagId(Typed(bottles, "chain_of_custody", "COC-B", "sys_sample_code", "S-74", "method_analyte_group_code", "MAG2", "spm_contract_mag_id", "6"))
        Db("insert into dt_chain_of_custody_mag values (74, 7404, 7401, 7402, 'MAG1', 5)")
        Return h.GetCOCId(rows(0)) & "|" & h.GetCOCId(rows(1)) & "|" & h.GetCOCId(rows(2)) & "|" & h.FindSampleId(efd.Tables("FieldSample_v1").Rows(0)) & "|" &
            (created = main.Connection.CurrentId(Connection.Ids.CHAIN_OF_CUSTODY) AndAlso created > 0) & "|" &
            h.GetCOCMagId(Typed(bottles, "chain_of_custody", "COC-A", "sys_sample_code", "S-74", "method_analyte_group_code", "MAG1", "spm_contract_mag_id", "5")) & "|" &
            (createdMag = main.Connection.CurrentId(Connection.Ids.CHAIN_OF_CUSTODY_MAG)) & "|" &
            h.GetCOCMagId(Typed(bottles, "chain_of_custody", "COC-B", "sys_sample_code", "S-74", "method_analyte_group_code", "MAG1", "spm_contract_mag_id", "5"))
    End Function

    ' The format's remap code and the remaps of the database's rt_remap_detail: a value mapped
    ' for a target row, the segment types the well-construction load maps to, a map's remap lookup.
    <Fact>
    Public Sub RemapsComeFromTheDatabase()
        Db("delete from rt_remap_detail")
        Db("insert into rt_remap_detail values ('WQX_MN', 'cas_rn', 'PH-X', 'PH'), ('edge_segment_type', 'segment_type', 'SCREEN', 'SCR')")
        Assert.Equal("WQX_MN|PH|PH-Y|SCR,SEAL|PH", EdgeDomain.Run(AddressOf Remaps, FormatWith()))
    End Sub

    Private Shared Function Remaps(folder As String) As String
        Dim main As Main = Host(folder, 77)
        Typed(main.Edd.Tables("WellConstruction_v1"), "sys_loc_code", "MW-1", "segment_type", "SCREEN", "start_depth", 10, "end_depth", 20, "inner_diameter", 2, "outer_diameter", 4)
        Typed(main.Edd.Tables("WellConstruction_v1"), "sys_loc_code", "MW-1", "segment_type", "SEAL", "start_depth", 5, "end_depth", 10, "inner_diameter", 2, "outer_diameter", 4)
        Dim efd As EddFormatDefinition = main.RunEDP()
        Dim h As Object = efd.CustomHandler
        Dim result As DataRow = Typed(efd.Tables("FieldResults_v1"), "cas_rn", "PH-X")
        Dim target As DataRow = efd.package.Tables("dt_sample").NewRow()
        Return h.RemapCode("cas_rn", result, "cas_rn", target) & "|" & h.Remap("PH-X", "cas_rn", result, "cas_rn", target).ToString & "|" &
            h.Remap("PH-Y", "cas_rn", result, "cas_rn", target).ToString & "|" & Column(efd.Tables("WellConstruction_v1"), "segment_type") & "|" &
            h.GetMethodRemapInternal(result, target, " WQX_MN", "cas_rn ", "PH-X ")
    End Function

    ' The load clean-ups outside EDGE: package files and signatures dropped, ".remove" files
    ' back to ".xls", equipment not to update dropped, history emptied, dip the default, activity
    ' header rows dropped, results without value or unit and those of sensor remap errors dropped, a
    ' lithology layer's end depth the next layer's start (none for the deepest without a total depth).
    <Fact>
    Public Sub LoadCleansTheTables()
        Assert.Equal("a.xls,b.xls|PUMP-2||DIP|PH|PH|1.5,", EdgeDomain.Run(AddressOf CleanUps, FormatWith("ClearEmptyResultRows=Y")))
    End Sub

    Private Shared Function CleanUps(folder As String) As String
        Dim main As Main = Host(folder, 78)
        ' results from an EDD file
        Dim edd As String = Path.Combine(folder, "results.xml")
        File.WriteAllText(edd, "<EDGE><FieldResults_v1><cas_rn>PH</cas_rn><result_value>7</result_value><result_unit>SU</result_unit></FieldResults_v1>" &
            "<FieldResults_v1><cas_rn>EC</cas_rn><result_unit>uS/cm</result_unit></FieldResults_v1>" &
            "<FieldResults_v1><cas_rn>DO</cas_rn><result_value>5</result_value><result_unit>mg/L</result_unit><sensor>SENSOR_REMAP_ERROR</sensor></FieldResults_v1></EDGE>")
        main.OpenEdd(edd)
        Dim files As DataTable = main.Edd.Tables("Files_v1")
        Typed(files, "file_name", "SampleCOCSPM_v1.txt")
        Typed(files, "file_name", "a.xls", "file_type", ".remove")
        Typed(files, "file_name", "sig.xml", "remark", "EDGE_signature")
        Typed(files, "file_name", "b.xls", "file_type", ".xls")
        Typed(main.Edd.Tables("Equipment_v1"), "equipment_code", "PUMP-1", "edge_update_yn", "N")
        Typed(main.Edd.Tables("Equipment_v1"), "equipment_code", "PUMP-2", "edge_update_yn", "Y")
        Typed(main.Edd.Tables("EDGE_Historical"), "sys_loc_code", "MW-1", "value_group", "WL_RANGE")
        Typed(main.Edd.Tables("WaterLevel_v1"), "sys_loc_code", "MW-1")
        Typed(main.Edd.Tables("LocationParameter_v1"), "sys_loc_code", "MW-1", "parameter_code", "ACTIVITY_HEADER_ROW")
        Typed(main.Edd.Tables("LocationParameter_v1"), "sys_loc_code", "MW-1", "parameter_code", "PH")
        Typed(main.Edd.Tables("Lithology_v1"), "sys_loc_code", "MW-1", "start_depth", 0, "material_type", "CLAY")
        Typed(main.Edd.Tables("Lithology_v1"), "sys_loc_code", "MW-1", "start_depth", 1.5, "material_type", "SAND")
        Dim efd As EddFormatDefinition = main.RunEDP()
        Return Column(efd.Tables("Files_v1"), "file_name") & "|" & Column(efd.Tables("Equipment_v1"), "equipment_code") & "|" &
            Column(efd.Tables("EDGE_Historical"), "sys_loc_code") & "|" & Column(efd.Tables("WaterLevel_v1"), "dip_or_elevation") & "|" &
            Column(efd.Tables("LocationParameter_v1"), "parameter_code") & "|" & Column(efd.Tables("FieldResults_v1"), "cas_rn") & "|" &
            Column(efd.Tables("Lithology_v1"), "end_depth")
    End Function

    ' The logger load checks: a Geokon reading whose logger has no constants in the database (a null
    ' conversion ratio is none missing), a field-logger row with no field sample of its location and
    ' day, and a live-logger value whose header qualifier says WARN.
    <Fact>
    Public Sub LoggerLoadsAreChecked()
        Db("delete from dt_logger where facility_id = 79; delete from dt_logger_series where logger_id = '7901'; delete from dt_measure_datum where sys_loc_code = 'MW-79'")
        Db("insert into dt_logger values (79, 7901, 'GK-1', 'MW-79')")
        Db("insert into dt_logger_series (logger_id, series_name, depth, sys_loc_code, custom_field_1, custom_field_2, custom_field_3, custom_field_4, custom_field_5) values ('7901', 'TRANSDUCER_A', 12, 'MW-79', '1', '2', '3', '4', ''), ('7901', 'TRANSDUCER_B', 12, 'MW-79', '1', '2', '3', '4', null)")
        Db("insert into dt_measure_datum values (79, 'MW-79', '2024-01-01', 100)")
        Assert.Equal("|DataLoggerMissingWaterConstantValues||DateSampleDateDumbFail|1,|", EdgeDomain.Run(AddressOf LoggerChecks, FormatWith()))
    End Sub

    Private Shared Function LoggerChecks(folder As String) As String
        Dim main As Main = Host(folder, 79)
        Typed(main.Edd.Tables("Geokon_4500"), "datalogger_id", "GK-1", "pressure_transducer_a", 5.1, "pressure_transducer_b", 6.1)
        Typed(main.Edd.Tables("Geokon_4500"), "datalogger_id", "GK-2", "pressure_transducer_a", 5.2)
        Typed(main.Edd.Tables("FieldSample_v1"), "sys_loc_code", "MW-1", "sample_date", #3/15/2024 10:00#)
        Typed(main.Edd.Tables("field_logger_data"), "sys_loc_code", "MW-1", "Date", "2024-03-15 12:00")
        Typed(main.Edd.Tables("field_logger_data"), "sys_loc_code", "MW-1", "Date", "2024-03-16 12:00")
        Typed(main.Edd.Tables("Live_Logger_Data_Header"), "header_id", "H1", "logger", "Diver", "datum_qualifier_1", "WARN")
        Typed(main.Edd.Tables("Live_Logger_Data"), "header_id", "H0", "field1", "1")
        Typed(main.Edd.Tables("Live_Logger_Data"), "header_id", "H1", "field1", "2")
        Dim efd As EddFormatDefinition = main.RunEDP()
        Dim geokon As DataTable = efd.Tables("Geokon_4500")
        Dim logger As DataTable = efd.Tables("field_logger_data")
        Return geokon.Rows(0).GetColumnError("pressure_transducer_a") & "|" & geokon.Rows(1).GetColumnError("pressure_transducer_a") & "|" &
            logger.Rows(0).RowError & "|" & logger.Rows(1).RowError & "|" & Column(efd.Tables("Live_Logger_Data"), "field1") & "|" &
            geokon.Rows(0).GetColumnError("pressure_transducer_b")
    End Function

    ' The facility list and lookups by security mode: facility security and the admin with no facility
    ' load the lookups; an admin of one facility gets that facility without lookups; under database
    ' security a user who is no administrator gets the facility only with rights on it (the database's
    ' authorisation function over st_user_facility).
    <Theory>
    <InlineData(Connection.SecurityModes.FacilitySecurity, False, 75, "F75|True")>
    <InlineData(Connection.SecurityModes.DatabaseSecurity, True, -1, "F75,F76|True")>
    <InlineData(Connection.SecurityModes.DatabaseSecurity, True, 76, "F76|False")>
    <InlineData(Connection.SecurityModes.DatabaseSecurity, False, 75, "F75|False")>
    <InlineData(Connection.SecurityModes.DatabaseSecurity, False, 76, "|False")>
    Public Sub FacilityListFollowsTheSecurityMode(mode As Connection.SecurityModes, admin As Boolean, facility As Integer, expected As String)
        Db("delete from dt_facility where facility_id in (75, 76); delete from dt_equipment where facility_id = 75")
        Db("delete from st_user_facility where user_id = 75; insert into st_user_facility values (75, 75, 4), (75, 76, 2)")
        Db("insert into dt_facility (facility_id, facility_code) values (75, 'F75'), (76, 'F76')")
        Db("insert into dt_equipment (facility_id, equipment_code) values (75, 'PUMP-75')")
        Assert.Equal(expected, EdgeDomain.Run(AddressOf Facilities, FormatWith() & "|" & mode & "|" & admin & "|" & facility))
    End Sub

    Private Shared Function Facilities(arg As String) As String
        Dim a() As String = arg.Split("|"c)
        Dim main As Main = Host(a(0), CInt(a(3)), CType(CInt(a(1)), Connection.SecurityModes))
        main.Connection.User = New Connection.UserInfo With {.Id = 75, .IsAdmin = CBool(a(2))}
        main.Connection.Fill(main.Edd.package, "dt_equipment", "select * from dt_equipment where false")
        Dim efd As EddFormatDefinition = main.RunEDP()
        Return String.Join(",", efd.package.Tables("facility").Rows.Cast(Of DataRow).Select(Function(r) r("facility_code").ToString).Where(Function(c) c = "F75" OrElse c = "F76")) & "|" &
            efd.package.Tables("dt_equipment").ExtendedProperties.Contains("Lookup")
    End Function

    ' The handler's logged failures land in the program's log (EDGE.log in the local working folder,
    ' as example's settings and this project's name it): a field result's position out of range
    ' fails its geography on the load's commit.
    <Fact>
    Public Sub HandlerFailuresLandInTheLogFile()
        Dim log As String = Path.Combine(SyreRa.Common.Settings.GetLocalWorkingFolder(), "EDGE.log")
        Dim before As Long = If(File.Exists(log), New FileInfo(log).Length, 0)
        Assert.Equal("", EdgeDomain.Run(AddressOf OutOfRange, FormatWith()))
        Dim text As String = File.ReadAllText(log).Substring(CInt(before))
        Assert.Matches("ERROR EDGE_Handler - .*[Ll]atitude", text)
    End Sub

    Private Shared Function OutOfRange(folder As String) As String
        Dim main As Main = Host(folder, 81)
        Typed(main.Edd.Tables("FieldResults_v1"), "sys_loc_code", "MW-81", "geo_data", "latitude: 95.5; longitude: -93.25; altitude: 10; distance: 3")
        Return Column(main.RunEDP().package.Tables("dt_field_result"), "geography").Replace(",", "") ' no geography committed
    End Function

    ' An ordinary EDD checked and loaded: a riser without a diameter, a field result without a
    ' calibration date, a purge row, a lab result and a survey sample with its date and time commit
    ' with no error; the result lands under the test the commit made, and no committed row holds only
    ' the callbacks' "none" answers.
    <Fact>
    Public Sub OrdinaryEddLoadsWithoutErrors()
        Db("delete from dt_sample where facility_id = 70; delete from dt_test where facility_id = 70; delete from dt_result where facility_id = 70")
        Assert.Equal("EDP errors (0)|6.7|2024-06-03 09:30:00|7439-92-1 True, True|", EdgeDomain.Run(AddressOf Ordinary, FormatWith()))
    End Sub

    Private Shared Function Ordinary(folder As String) As String
        Dim main As Main = Host(folder, 70)
        Dim edd As String = Path.Combine(folder, "ordinary.xml")
        File.WriteAllText(edd, "<EDGE><FieldSample_v1><sys_sample_code>MW-1-0603</sys_sample_code><sys_loc_code>MW-1</sys_loc_code><sample_date>2024-06-03T09:30:00</sample_date></FieldSample_v1>" &
            "<FieldResults_v1><sys_sample_code>MW-1-0603</sys_sample_code><sys_loc_code>MW-1</sys_loc_code><cas_rn>PH</cas_rn><result_value>6.7</result_value><result_unit>SU</result_unit></FieldResults_v1>" &
            "<WaterLevel_Purge><sys_loc_code>MW-1</sys_loc_code><sys_sample_code>MW-1-0603</sys_sample_code><water_level_depth>7.25</water_level_depth></WaterLevel_Purge>" &
            "<TestResults_v1><sys_sample_code>MW-1-0603</sys_sample_code><cas_rn>7439-92-1</cas_rn><lab_anl_method_name>6010B</lab_anl_method_name><analysis_date>2024-06-10T00:00:00</analysis_date></TestResults_v1>" &
            "<WellConstruction_v1><sys_loc_code>MW-1</sys_loc_code><segment_type>SOLID_WELL_RISER</segment_type><start_depth>0</start_depth><end_depth>10</end_depth></WellConstruction_v1>" &
            "<Survey_Info_v2><operator_id>OP7</operator_id><sample_date>2024-06-03</sample_date><sample_time>09:30</sample_time><sys_sample_code>OP7-97</sys_sample_code></Survey_Info_v2></EDGE>")
        main.OpenEdd(edd)
        Dim efd As EddFormatDefinition = main.RunEDP()
        Dim db As New DataSet()
        main.Connection.Fill(db, "survey", "select sample_date from dt_sample where facility_id = 70 and sys_sample_code = 'OP7-97'")
        main.Connection.Fill(db, "lab", "select cas_rn, test_id in (select test_id from dt_test where facility_id = 70) from dt_result where facility_id = 70")
        Dim none As IEnumerable(Of DataRow) = efd.package.Tables.Cast(Of DataTable).SelectMany(Function(t) t.Rows.Cast(Of DataRow)).Where(
            Function(r) r.RowState = DataRowState.Added AndAlso r.ItemArray.Where(Function(v) v.ToString <> "" AndAlso Not v.Equals(70)).All(Function(v) {"-1", "0", "-0"}.Contains(v.ToString)))
        Return main.Tabs.TabPages(0).Text & "|" & String.Join(",", efd.package.Tables("dt_field_result").Rows.Cast(Of DataRow).Where(Function(r) r.RowState = DataRowState.Added AndAlso Not r.IsNull("result_value")).Select(Function(r) r("result_value"))) & "|" &
            CDate(db.Tables("survey").Rows(0)(0)).ToString("yyyy-MM-dd HH:mm:ss") & "|" & String.Join(",", db.Tables("lab").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1))) & "|" &
            String.Join(",", none.Select(Function(r) r.Table.TableName))
    End Function

    ' A lake result goes under a test of its method and sample with its CAS number and chemical name; a
    ' stream's tube and colour readings and a lake observation under tests of their own keys.
    <Fact>
    Public Sub LakeAndStreamEddLoadsUnderTheirTests()
        Db("delete from dt_sample where facility_id = 82; delete from dt_test where facility_id = 82; delete from dt_result where facility_id = 82; delete from dt_field_result where facility_id = 82")
        Db("delete from rt_analyte where cas_rn = 'PB82'; insert into rt_analyte values ('PB82', 'Lead')")
        Assert.Equal("EDP errors (0)|PB82:6010B:S-1|Lead|8025:20,FLD TTUBE60:40|6010B ,8025 2024-06-03 11:00:00,FLD 2024-06-03 11:00:00,FLD TTUBE60 2024-06-03 11:00:00",
                     EdgeDomain.Run(AddressOf LakeAndStream, FormatWith()))
    End Sub

    Private Shared Function LakeAndStream(folder As String) As String
        Dim main As Main = Host(folder, 82)
        Dim edd As String = Path.Combine(folder, "lake.xml")
        Dim taken As String = "<sys_sample_code_field>S-1-F</sys_sample_code_field><DateTaken>2024-06-03</DateTaken><TimeTaken>11:00</TimeTaken>"
        File.WriteAllText(edd, "<EDGE><FieldSample_v1><sys_sample_code>S-1</sys_sample_code><ActivityIdentifier>S-1</ActivityIdentifier><CAS_rn>PB82</CAS_rn><ResultMeasureValue>5</ResultMeasureValue><ResultAnalyticalMethodIdentifier>6010B</ResultAnalyticalMethodIdentifier></FieldSample_v1>" &
            "<FieldSample_v1><sys_sample_code>S-1-F</sys_sample_code></FieldSample_v1><LakeFieldObsrv><sys_sample_code>S-1</sys_sample_code>" & taken & "</LakeFieldObsrv>" &
            "<StreamFieldObsrv>" & taken & "<Transparency60>40</Transparency60><Color_PCU>20</Color_PCU></StreamFieldObsrv></EDGE>")
        main.OpenEdd(edd)
        main.RunEDP()
        Dim db As New DataSet()
        main.Connection.Fill(db, "result", "select r.cas_rn || ':' || t.analytic_method || ':' || s.sys_sample_code from dt_result r join dt_test t on t.test_id = r.test_id join dt_sample s on s.sample_id = t.sample_id where r.facility_id = 82")
        main.Connection.Fill(db, "name", "select chemical_name from dt_field_result where facility_id = 82 and chemical_name is not null")
        main.Connection.Fill(db, "reading", "select t.analytic_method || ':' || x.result_value from dt_field_result x join dt_test t on t.test_id::text in (x.test_idtt60, x.test_idcolor) where x.facility_id = 82 order by 1")
        main.Connection.Fill(db, "test", "select analytic_method || ' ' || coalesce(analysis_date, '') from dt_test where facility_id = 82 order by 1")
        Return main.Tabs.TabPages(0).Text & "|" & String.Join("|", {"result", "name", "reading", "test"}.Select(Function(n) String.Join(",", db.Tables(n).Rows.Cast(Of DataRow).Select(Function(r) r(0)))))
    End Function

    ' coc_export: "coc_analysis" keeps the COC tables as loaded, "coc_only" keeps only COC_v1, any
    ' other value blanks all three (rows left in COC_v1, COC_Analysis_v1, ContractMagSPM_Bottles).
    <Theory>
    <InlineData("coc_analysis", "1,1,1")>
    <InlineData("coc_only", "1,0,0")>
    <InlineData("none", "0,0,0")>
    Public Sub CocTablesBlankedByCocExport(setting As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf CocExport, FormatWith("coc_export=" & setting)))
    End Sub

    Private Shared Function CocExport(folder As String) As String
        Dim main As Main = Host(folder, 80)
        Dim names() As String = {"COC_v1", "COC_Analysis_v1", "ContractMagSPM_Bottles"}
        For Each n As String In names
            Typed(main.Edd.Tables(n), "chain_of_custody", "COC-1")
        Next
        Dim efd As EddFormatDefinition = main.RunEDP()
        Return String.Join(",", names.Select(Function(n) efd.Tables(n).Rows.Count))
    End Function

End Class
