' Extends the EDGE handler with routines called per EDD row while data is loaded, checked and
' written to target tables. PopulatePreSamplingEdd prefills a format definition's tables from
' planned-sample records for one facility and task, choosing field or lab tables, and returns a
' file name for the result. Most other public functions take the current EDD row, and sometimes
' the target row, and either return a value to store or a Boolean deciding whether a target record
' is created. Several of them read or write class-level members (analytic_method, fraction,
' test_type, setreportableyn, cocCreateEnum and others), so their results depend on the rows
' processed before. The column-change handlers at the end recompute rest-period, well-development
' and related columns as a user edits a row.
Imports System.Data.SqlTypes
Imports System.Text
Imports SyreRa.Common
Imports SyreRa.Common.Data
Imports SyreRa.Common.IO
Imports SyreRa.Common.Util
Imports SyreRa.EDP
Imports SyreRa
Imports SyreRa.EDGE
Imports SyreRa.EDGE.DatabaseObjects

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region "Variables"

#End Region

#Region "Overidable Common Functions"

    ''' <summary>
    ''' Builds a planned-sample query, then fills tables chosen by FieldOrLab (compared
    ''' case-insensitively) and always fills Facility_v1 last. Values are put into the SQL text:
    ''' FacilityId goes in unquoted and TaskCode has each single quote doubled, so a task code of
    ''' O'Neil becomes 'O''Neil'.
    ''' </summary>
    Public Overrides Function PopulatePreSamplingEdd(ByVal Efd As EddFormatDefinition, ByVal Pkg As EddPackage, ByVal TaskCode As String, ByVal FieldOrLab As String) As String

        Dim sql As String = String.Format("select s.sys_sample_code, s.parent_sample_code, s.sample_name, s.matrix_code as sample_matrix_code, s.sample_type_code, s.sample_source, " _
                                          & "s.sample_date, s.sys_loc_code, s.sampler, s.sampling_company_code, s.task_code, null as ""comment"" " _
                                          & "from dt_planned_sample s " _
                                          & "where s.facility_id = {0} and s.task_code = '{1}' ",
                                         Pkg.Connection.FacilityId, TaskCode.Replace("'", "''")
                                         )

        'Get the dt_planned_sample records
        Dim et As EddTable
        ' "field" fills six tables and "lab" fills two; any other value skips both branches, and
        ' only Facility_v1 is filled.
        Select Case FieldOrLab.ToLower
            Case "field"
                et = CType(Efd.Tables("FieldSample_v1"), EddTable)
                ' Each table fill is bracketed by InitializeLoad and FinalizeLoad on the same
                ' EddTable, and every branch below repeats this pattern.
                et.InitializeLoad()
                ' Reuses the shared planned-sample query from the top of the method, loaded here
                ' into FieldSample_v1.
                Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(sql))
                et.FinalizeLoad()

                'get the results
                sql = "select s.facility_id, s.task_code, s.sys_loc_code, s.parent_sample_code, s.sys_sample_code, " _
                                          & "s.sample_date as result_date, s.matrix_code as sample_matrix_code, mag.cas_rn, a.chemical_name, s.sampling_company_code " _
                                          & "from dt_planned_sample s " _
                                          & "inner join dt_planned_test pt on s.facility_id = pt.facility_id and s.sample_id = pt.sample_id " _
                                          & "left outer join dt_sample_plan_contract_method spcm on pt.contract_method_id = spcm.contract_method_id " _
                                          & "inner join rt_mth_anl_group_member mag on pt.mth_anl_group_code = mag.method_analyte_group_code " _
                                          & "inner join rt_mth_anl_group gr on pt.mth_anl_group_code = gr.method_analyte_group_code " _
                                          & "inner join rt_analyte a on mag.cas_rn = a.cas_rn " _
                                          & "where s.facility_id = {0} and s.task_code = '{1}' and upper(gr.group_type) like '%FIELD%'order by s.sys_loc_code, s.sys_sample_code"

                ' The results query keeps only analytes whose method group's group_type contains
                ' FIELD in any case, one row per planned test and group member, sorted by location
                ' then sample.
                sql = String.Format(sql,
                                             Pkg.Connection.FacilityId, TaskCode.Replace("'", "''"))

                ' The FieldResults_v1 table is filled from the field results query built above.
                et = CType(Efd.Tables("FieldResults_v1"), EddTable)
                et.InitializeLoad()
                Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(sql))
                et.FinalizeLoad()

                ' Loads the dt_task row or rows for the same facility and task.
                et = CType(Efd.Tables("Task_v1"), EddTable)
                et.InitializeLoad()
                Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(String.Format("select * from dt_task where facility_id = {0} " _
                                                                     & "and task_code = '{1}'", Pkg.Connection.FacilityId, TaskCode.Replace("'", "''"))))
                et.FinalizeLoad()

                ' The inner join to dt_well means a planned location with no well record does not
                ' appear in Location_v1.
                et = CType(Efd.Tables("Location_v1"), EddTable)
                et.InitializeLoad()
                Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(String.Format("select distinct(l.sys_loc_code), l.*, f.coord_type_code, w.top_casing_elev from vw_location l " _
                                                                     & "inner join dt_well w on l.sys_loc_code = w.sys_loc_code " _
                                                                     & "inner join dt_facility f on l.facility_id = f.facility_id " _
                                                                     & "where l.sys_loc_code in " _
                                                                     & "(select ps.sys_loc_code from dt_planned_sample ps where ps.facility_id = {0} and ps.task_code = '{1}') " _
                                                                     & "order by l.sys_loc_code", Pkg.Connection.FacilityId, TaskCode.Replace("'", "''"))))
                et.FinalizeLoad()

                ' Well_v1 takes only the location code and top-of-casing elevation for the same
                ' planned locations.
                et = CType(Efd.Tables("Well_v1"), EddTable)
                et.InitializeLoad()
                Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(String.Format("select distinct(l.sys_loc_code), w.top_casing_elev from dt_location l " _
                            & "inner join dt_well w on w.sys_loc_code = l.sys_loc_code " _
                            & "where l.sys_loc_code in " _
                            & "(select ps.sys_loc_code from dt_planned_sample ps where ps.facility_id = {0} and ps.task_code = '{1}') " _
                            & "order by l.sys_loc_code", Pkg.Connection.FacilityId, TaskCode.Replace("'", "''"))))
                et.FinalizeLoad()

                ' Lithology is matched by location code alone, with no facility filter on
                ' dt_lithology itself.
                et = CType(Efd.Tables("Lithology_v1"), EddTable)
                et.InitializeLoad()
                Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(String.Format("select * from dt_lithology where sys_loc_code in (" _
                                  & "select sys_loc_code from dt_planned_sample where facility_id = {0} and task_code = '{1}'" _
                                  & ")", Pkg.Connection.FacilityId, TaskCode.Replace("'", "''"))))
                et.FinalizeLoad()
            Case "lab"
                ' The lab branch loads the same sample query into LabSample_v1.
                et = CType(Efd.Tables("LabSample_v1"), EddTable)
                et.InitializeLoad()
                Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(sql))
                et.FinalizeLoad()

                'get the results
                sql = "select s.sys_sample_code, spcm.analytic_method as lab_anl_method_name, s.sample_date as analysis_date, s.matrix_code as sample_matrix_code, " _
                      & "'LB' as analysis_location, spcm.preservative, mag.cas_rn, a.chemical_name, spcm.contractor_code as lab_name_code " _
                      & "from dt_planned_sample s " _
                      & "inner join dt_planned_test pt on s.facility_id = pt.facility_id and s.sample_id = pt.sample_id " _
                      & "left outer join dt_sample_plan_contract_method spcm on pt.contract_method_id = spcm.contract_method_id " _
                      & "inner join rt_mth_anl_group_member mag on pt.mth_anl_group_code = mag.method_analyte_group_code " _
                      & "inner join rt_analyte a on mag.cas_rn = a.cas_rn " _
                      & "where s.facility_id = {0} and s.task_code = '{1}' order by s.sys_sample_code"

                ' The left outer join keeps planned tests without a contract method, giving them
                ' null method, preservative and lab columns. analysis_location is the constant
                ' 'LB' on every row.
                sql = String.Format(sql,
                                             Pkg.Connection.FacilityId, TaskCode.Replace("'", "''"))

                et = CType(Efd.Tables("TestResults_v1"), EddTable)
                et.InitializeLoad()
                Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(sql))
                et.FinalizeLoad()
        End Select

        ' Runs for every FieldOrLab value, after any branch, and loads the facility's descriptive
        ' columns.
        et = CType(Efd.Tables("Facility_v1"), EddTable)
        et.InitializeLoad()
        Pkg.Connection.Fill(Efd, et.TableName, New SafeSqlString(String.Format("select " _
                            & "facility_code, prp_agency, data_provider, facility_type, program_code, facility_name, address_1, address_2, " _
                            & "city, county, state, country, postal_code, coord_type_code, phone_number, alt_phone_number, fax_number, email_address, " _
                            & "remark, client, identifier, sys_region_code, project_manager, coord_unit, elev_unit " _
                            & "from dt_facility where facility_id = {0}", Pkg.Connection.FacilityId)))
        et.FinalizeLoad()

        ' FieldOrLab is used as passed, not lowercased. Task "T1", "Field", facility code "F01"
        ' and definition "Defn" give "T1_Field.F01.Defn".
        Return String.Format("{0}_{1}.{2}.{3}", TaskCode, FieldOrLab, Pkg.Connection.SelectedFacility.Code, Efd.Name)

    End Function

#End Region

#Region "Preload Custom Public Functions"

    ''' <summary>
    ''' The EDD SIZE value is written to the target's SIZE column if it exists, otherwise to
    ''' EQUIP_SIZE, otherwise nowhere. The returned value is the row's remark, or an empty string
    ''' when it is null.
    ''' </summary>
    Public Function dt_equipment_size(eddRow As DataRow, targetRow As DataRow) As String
        If targetRow.Table.Columns.Contains("SIZE") Then
            targetRow("SIZE") = eddRow("SIZE")
        ElseIf targetRow.Table.Columns.Contains("EQUIP_SIZE") Then
            targetRow("EQUIP_SIZE") = eddRow("SIZE")
        End If
        If (eddRow.IsNull("remark")) Then
            Return System.String.Empty
        Else
            Return CType(eddRow("remark"), String)
        End If
    End Function

    ''' <summary>
    ''' Returns the raw text of resultField and, when that text parses as a Double under the current
    ''' culture, also sets result_numeric on the target row. "0.5" stores 0.5 and returns "0.5",
    ''' while "&lt;0.5" returns "&lt;0.5" and leaves result_numeric as it was.
    ''' </summary>
    Public Function GetResultValueField(eddRow As DataRow, targetRow As DataRow, resultField As String) As String
        If eddRow.IsNull(resultField) Then
            Return String.Empty
        Else
            Dim result_value As String = eddRow(resultField).ToString
            If Not (result_value = String.Empty) Then
                Dim result As Double
                If Double.TryParse(result_value, result) Then
                    targetRow("result_numeric") = result
                End If
            End If
            Return result_value
        End If
    End Function

    ''' <summary>
    ''' Shortcut for the standard result_value column.
    ''' </summary>
    Public Function GetResultValue(eddRow As DataRow, targetRow As DataRow) As String
        Return GetResultValueField(eddRow, targetRow, "result_value")
    End Function

    ''' <summary>
    ''' Keeps only the date part of Calibration_Date and appends the Calibration_Time text before
    ''' parsing. A null time leaves a trailing space and the result is midnight of that date.
    ''' </summary>
    Public Function GetCalibrationDate(eddRow As DataRow) As DateTime
        Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow("Calibration_Date")).ToString("yyyy-MM-dd"), eddRow("Calibration_Time")))
    End Function

    ''' <summary>
    ''' Same date-plus-time composition as GetCalibrationDate, using sample_date and
    ''' measurement_time.
    ''' </summary>
    Public Function GetWaterLevelDate(eddRow As DataRow, targetRow As DataRow) As DateTime
        Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow("sample_date")).ToString("yyyy-MM-dd"), eddRow("measurement_time")))
    End Function

    ''' <summary>
    ''' Null gives an empty string. Text that parses as a date is reformatted with "g" (short date
    ''' and short time in the current culture, seconds dropped), and text that does not parse is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetSmallDateTime(eddrow As DataRow, dateTimeField As String) As String
        Dim retval As String = String.Empty

        If Not IsDBNull(eddrow(dateTimeField)) Then
            retval = eddrow(dateTimeField)
            Dim dt As Date
            If Date.TryParse(retval, dt) Then
                retval = dt.ToString("g")
            End If
        End If

        Return retval

    End Function

    ''' <summary>
    ''' DBNull.ToString() is empty, so a null and an empty string both count as not filled. The
    ''' result is True as soon as any one of the five columns has text.
    ''' </summary>
    Public Function MetCriteria(eddrow As DataRow) As Boolean

        Return (Not String.IsNullOrEmpty(eddrow("dry_indicator_yn").ToString()) OrElse Not String.IsNullOrEmpty(eddrow("water_level_depth").ToString()) OrElse Not String.IsNullOrEmpty(eddrow("water_level_elev").ToString()) OrElse
                Not String.IsNullOrEmpty(eddrow("fld_qualifier").ToString()) OrElse Not String.IsNullOrEmpty(eddrow("remark").ToString()))

    End Function

    ''' <summary>
    ''' Both date and table_time present: the date part is combined with table_time, parsed, and the
    ''' DateTime is converted to String in its default format. Only the date present: it is handled
    ''' as in GetSmallDateTime. Null date: an empty string.
    ''' </summary>
    Public Function GetWaterLevelTableDate(eddRow As DataRow, targetRow As DataRow, dateTimeField As String) As String
        Dim retval As String = String.Empty
        If Not IsDBNull(eddRow(dateTimeField)) AndAlso Not IsDBNull(eddRow("table_time")) Then
            retval = DateTime.Parse(String.Format("{0} {1}", CDate(eddRow(dateTimeField)).ToString("yyyy-MM-dd"), eddRow("table_time")))
        ElseIf Not IsDBNull(eddRow(dateTimeField)) Then
            retval = eddRow(dateTimeField)
            Dim dt As Date
            If Date.TryParse(retval, dt) Then
                retval = dt.ToString("g")
            End If
        End If


        Return retval
    End Function

    ''' <summary>
    ''' Prefers start_reading_date when it is non-null and parses. Otherwise it falls back to
    ''' sample_date's date part plus measurement_time, so a row lacking both throws on CDate.
    ''' </summary>
    Public Function GetWaterLevelpurgeDate(eddRow As DataRow) As Object
        Dim dt As Date
        If Not eddRow.IsNull("start_reading_date") AndAlso Date.TryParse(eddRow("start_reading_date").ToString(), dt) Then
            Return dt
        Else
            Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow("sample_date")).ToString("yyyy-MM-dd"), eddRow("measurement_time")))
        End If
    End Function

    ''' <summary>
    ''' Date and Time text are joined and parsed, then formatted with "g" and parsed back, which
    ''' drops seconds: a time of 10:15:42 comes back as 10:15.
    ''' </summary>
    Public Function GetSolinstDate(eddRow As DataRow, targetRow As DataRow) As DateTime
        Return CDate(DateTime.Parse(String.Format("{0} {1}", eddRow("Date").ToString(), eddRow("Time").ToString)).ToString("g"))
    End Function

    ''' <summary>
    ''' The parent's location applies only when the class flag qcUpdateSysLocCode is set and
    ''' parent_sample_code is non-empty. The target table is searched before the EDD table, and the
    ''' first match in either wins.
    ''' </summary>
    Public Function GetSampleSysLocCode(eddRow As DataRow, targetRow As DataRow) As String
        'Check if this sample has a parent, if it does then we need to use the parent's sys loc code
        Dim locCodeRow As DataRow = eddRow
        If qcUpdateSysLocCode AndAlso Not eddRow.IsNull("parent_sample_code") AndAlso Not String.IsNullOrEmpty(eddRow("parent_sample_code").ToString()) Then
            'Check the targetRow's table first
            Dim parentsampleRow As DataRow = targetRow.Table.Select(String.Format("sys_sample_code = '{0}'", eddRow("parent_sample_code").ToString().Replace("'", "''"))).FirstOrDefault()
            If parentsampleRow IsNot Nothing Then
                locCodeRow = parentsampleRow
            Else
                'Check the eddrow's table
                parentsampleRow = eddRow.Table.Select(String.Format("sys_sample_code = '{0}'", eddRow("parent_sample_code").ToString().Replace("'", "''"))).FirstOrDefault()
                'default the locCodeRow to the EddRow anyway
                If parentsampleRow IsNot Nothing Then
                    locCodeRow = parentsampleRow
                End If
            End If
        End If
        ' If no parent row is found, this falls back to the sample's own sys_loc_code.
        Return locCodeRow("sys_loc_code")
    End Function

    ''' <summary>
    ''' Joins the non-empty weather columns with ", ", each prefixed by its label with no space
    ''' after the colon. weather_condition_1 "Sunny" and air_temp "20" give "Sunny, Air Temp:20".
    ''' The two condition columns have empty labels, so their values appear bare.
    ''' </summary>
    Public Function GetWeather(eddRow As DataRow) As String
        Dim weatherBuilder As New StringBuilder
        Dim weather As DataRow = eddRow
        Dim FieldWeather As New Dictionary(Of String, String) From {
            {"weather_condition_1", ""},
            {"weather_condition_2", ""},
            {"air_temp", "Air Temp:"},
            {"wind_direction", "Wind Direction:"},
            {"wind_speed", "Wind Speed:"},
            {"precipitation", "Precipitation:"},
            {"cloud_cover", "Cloud Cover:"},
            {"humidity", "Humidity:"},
            {"pressure", "Pressure:"}
        }

        For Each key As String In FieldWeather.Keys
            ' Every dictionary key is read as a column, so the EDD table must contain all nine
            ' columns; a null value is skipped like an empty one.
            If Not String.IsNullOrEmpty(weather(key).ToString()) Then
                If weatherBuilder.Length > 0 Then
                    weatherBuilder.Append(", ")
                End If
                Dim displayName As String = FieldWeather.Item(key)
                weatherBuilder.Append(displayName & weather(key).ToString())
            End If
        Next
        weather = Nothing

        Return weatherBuilder.ToString()
    End Function

#End Region

#Region "FileUpdate Custom Functions"

    ''' <summary>
    ''' Returns True unless edge_update_yn is exactly "N". For "N" it queries dt_file for the same
    ''' file name, file type and facility, and returns True only when no file_id comes back.
    ''' </summary>
    Public Function CheckFileCreate(eddRow As DataRow) As Boolean
        Dim ReturnVal As Boolean = True
        If Not eddRow.IsNull("edge_update_yn") AndAlso Not String.IsNullOrEmpty(eddRow("edge_update_yn")) Then
            ReturnVal = Not (eddRow("edge_update_yn") = "N")
        End If
        If Not ReturnVal Then
            ' The connection is opened just for this scalar query and closed right after it.
            Efd.package.Connection.Open()
            Dim com As IDbCommand = Efd.package.Connection.CreateCommand()
            com.CommandText = "select file_id from dt_file where file_name= @file_name and file_type = @file_type and facility_id = @facility_id"
            Dim pm As IDbDataParameter = com.CreateParameter()
            pm.DbType = DbType.String
            pm.ParameterName = "@file_name"
            pm.Value = GetFileName(eddRow)
            com.Parameters.Add(pm)
            pm = com.CreateParameter()
            pm.DbType = DbType.String
            pm.ParameterName = "@file_type"
            pm.Value = eddRow("file_type").ToString()
            com.Parameters.Add(pm)
            pm = com.CreateParameter()
            pm.DbType = DbType.Int64
            pm.ParameterName = "@facility_id"
            pm.Value = Efd.package.Connection.FacilityId
            com.Parameters.Add(pm)
            Dim result As Object = com.ExecuteScalar()
            Efd.package.Connection.Close()
            ' ExecuteScalar gives Nothing when no row matches and DBNull when the matched file_id
            ' is null; either case means the file may be created.
            ReturnVal = result Is Nothing OrElse result Is DBNull.Value
        End If
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Ignores the row and returns the class member lastFileID as it currently stands.
    ''' </summary>
    Public Function GetLastFileID(eddRow As DataRow) As String
        Return lastFileID
    End Function

#End Region

#Region "EDD Custom Functions"
    ''' <summary>
    ''' Rows.Add fills columns by position: cas_rn first, three nulls, then "R" last, so the values
    ''' must match the column order of rt_analyte_detail. The CAS number is also returned as this
    ''' column's value.
    ''' </summary>
    Public Function Populate_lnapl_analyte_detail(ByVal eddRow As DataRow, targetRow As DataRow) As String
        targetRow.Table.DataSet.Tables("rt_analyte_detail").Rows.Add(eddRow("lnapl_cas_rn"), DBNull.Value, DBNull.Value, DBNull.Value, "R")
        Return eddRow("lnapl_cas_rn")
    End Function

    ''' <summary>
    ''' Same as the LNAPL version, using dnapl_cas_rn.
    ''' </summary>
    Public Function Populate_dnapl_analyte_detail(ByVal eddRow As DataRow, targetRow As DataRow) As String
        targetRow.Table.DataSet.Tables("rt_analyte_detail").Rows.Add(eddRow("dnapl_cas_rn"), DBNull.Value, DBNull.Value, DBNull.Value, "R")
        Return eddRow("dnapl_cas_rn")
    End Function

    'geologic_unit_code logic check
    Public Function PopulateStaticProp(eddRow As DataRow) As Boolean
        ' True only when the row has a geologic_unit_code.
        Return Not eddRow.IsNull("geologic_unit_code")
    End Function

    'arrival_start_time logic check
    Public Function PopulateArrivalStartTime(eddRow As DataRow) As Boolean
        ' True only when arrival_start_time is non-null.
        Return Not eddRow.IsNull("arrival_start_time")
    End Function

    'Waterlevel populate field in Watelevel table
    Public Function PopulateWLpurgeWaterLevel(ByVal eddRow As DataRow) As Boolean
        'If user puts n into the eddrow then don't populate the field, populate y falls back to default edgian criteria, if nothing is entered then check the user-specified fields (criteria met) to see if the fields are not empty
        If eddRow("create_water_level").ToString.ToLower.Equals("n") Then
            ' "n" in any case always suppresses the water-level record.
            Return False
        ElseIf eddRow("create_water_level").ToString.ToLower.Equals("y") Then
            ' "y" in any case always creates the water-level record.
            Return True
        ElseIf String.IsNullOrEmpty(eddRow("create_water_level").ToString) Then
            ' Blank or null falls back to checking dry_indicator_yn and water_level_depth. Any
            ' other text reaches End Function and returns False, the Boolean default.
            Return (Not String.IsNullOrEmpty(eddRow("dry_indicator_yn").ToString()) OrElse Not String.IsNullOrEmpty(eddRow("water_level_depth").ToString()))
        End If
    End Function

    'Waterlevel populate field in wlpurge table
    Public Function PopulateWLpurgePurge(eddRow As DataRow) As Boolean
        ' A purge record needs either a measurement time or a start reading date.
        Return (Not eddRow.IsNull("measurement_time") OrElse Not eddRow.IsNull("start_reading_date"))
    End Function

    'arrival_end_time logic check
    Public Function PopulateArrivalEndTime(eddRow As DataRow) As Boolean
        ' True only when arrival_end_time is non-null.
        Return Not eddRow.IsNull("arrival_end_time")
    End Function

    'ice_in_cooler logic check
    Public Function PopulateIceInCooler(eddRow As DataRow) As Boolean
        ' True only when ice_in_cooler is non-null.
        Return Not eddRow.IsNull("ice_in_cooler")
    End Function

    'filtered_screened logic check
    Public Function PopulateFilteredScreened(ByVal eddRow As DataRow) As Boolean
        ' True only when filtered_screened is non-null.
        Return Not eddRow.IsNull("filtered_screened")
    End Function

    'field_quality_comment logic check
    Public Function PopulateFieldQualityComment(ByVal eddRow As DataRow) As Boolean
        ' True only when field_quality_comment is non-null.
        Return Not eddRow.IsNull("field_quality_comment")
    End Function

    'geography logic check
    Public Function PopulateGeography(eddRow As DataRow) As Boolean
        ' True only when geo_data is non-null.
        Return Not eddRow.IsNull("geo_data")
    End Function

    'Sampling Equipment
    Public Function PopulateSamplingEquipment(eddRow As DataRow) As Boolean
        ' True only when sampling_equipment_multi is non-null.
        Return Not eddRow.IsNull("sampling_equipment_multi")
    End Function

    ''' <summary>
    ''' Generic form of the single-column checks above; only DBNull counts as missing, so an empty
    ''' string passes.
    ''' </summary>
    Public Function ColumnCheck(eddRow As DataRow, columnName As String) As Boolean
        Return Not eddRow.IsNull(columnName)
    End Function

    ''' <summary>
    ''' True only when task_code is non-null.
    ''' </summary>
    Public Function HasTaskCode(ByVal eddrow As DataRow) As Boolean
        Return Not eddrow.IsNull("task_code")
    End Function

    Public Function HasTaskFacIdParValueParCode(ByVal eddrow As DataRow) As Boolean
        ' All four columns must be non-null; the checks stop at the first null.
        Return Not eddrow.IsNull("task_code") AndAlso Not eddrow.IsNull("facility_code") AndAlso Not eddrow.IsNull("param_code") AndAlso Not eddrow.IsNull("param_value")
    End Function

    Public Function HasLocCodeParCodeParValue(ByVal eddrow As DataRow) As Boolean
        ' All three columns must be non-null; the checks stop at the first null.
        Return Not eddrow.IsNull("sys_loc_code") AndAlso Not eddrow.IsNull("parameter_code") AndAlso Not eddrow.IsNull("parameter_value")
    End Function

    Public Function HasChainOfCustody(ByVal eddRow As DataRow) As Boolean
        ' True only when chain_of_custody is non-null.
        Return (Not eddRow.IsNull("chain_of_custody"))
    End Function

    Public Function HasSampleDeliveryGroup(ByVal eddRow As DataRow) As Boolean
        ' True only when sample_delivery_group is non-null.
        Return (Not eddRow.IsNull("sample_delivery_group"))
    End Function

#End Region

#Region "Test Result Custom Functions"

#Region "GetAnalyticMethod"
    ''' <summary>
    ''' A non-null analytic_method overwrites the class member. A null one returns whatever the last
    ''' row that had a value stored, so the result depends on row order.
    ''' </summary>
    Public Function GetAnalyticMethod(ByVal eddrow As DataRow) As String
        If Not (eddrow.IsNull("analytic_method")) Then
            analytic_method = eddrow("analytic_method").ToString
        End If
        Return analytic_method
    End Function

#End Region

#Region "check reportable_yn"

    ''' <summary>
    ''' A null reportable_yn defaults to "Y". The value is also kept in setreportableyn, replacing
    ''' the previous row's value.
    ''' </summary>
    Public Function ReportableYN(ByVal eddRow As DataRow, targetRow As DataRow) As String
        If eddRow.IsNull("reportable_yn") Then
            setreportableyn = "Y"
        Else
            setreportableyn = eddRow("reportable_yn").ToString
        End If
        Return setreportableyn
    End Function

#End Region

#Region "GetFraction"

    ''' <summary>
    ''' Carries the last non-null fraction forward across rows, as GetAnalyticMethod does.
    ''' </summary>
    Public Function GetFraction(ByVal eddrow As DataRow) As String
        If Not (eddrow.IsNull("fraction")) Then
            fraction = eddrow("fraction").ToString
        End If
        Return fraction
    End Function

#End Region

#Region "GetTestTpye"
    ''' <summary>
    ''' Carries the last non-null test_type forward across rows, as GetAnalyticMethod does.
    ''' </summary>
    Public Function GetTestType(ByVal eddrow As DataRow) As String
        If Not (eddrow.IsNull("test_type")) Then
            test_type = eddrow("test_type").ToString
        End If
        Return test_type
    End Function

#End Region

#Region "GetColumnNumber"

    ''' <summary>
    ''' The row is unused; returns the current column_number member.
    ''' </summary>
    Public Function GetColumnNumber(ByVal eddrow As DataRow) As String
        Return column_number
    End Function

#End Region

#Region "GetFileDate"

    ''' <summary>
    ''' Truncates file_date to the minute, keeping kind-free year through minute: 10:15:42.5 becomes
    ''' 10:15:00. A null file_date returns DBNull.
    ''' </summary>
    Public Function GetFileDate(ByVal eddRow As DataRow) As Object
        If eddRow.IsNull("file_date") Then
            Return DBNull.Value
        Else
            Dim fd As Date = CDate(eddRow("file_date"))
            Return New Date(fd.Year, fd.Month, fd.Day, fd.Hour, fd.Minute, 0)
        End If
    End Function

#End Region

#Region "CheckCreateEquipment"

    ''' <summary>
    ''' Equipment is created only when the row names an equipment_code and the generateEquipment
    ''' flag is set.
    ''' </summary>
    Public Function CheckCreateEquipment(eddRow As DataRow) As Boolean
        Return (Not eddRow.IsNull("equipment_code") AndAlso generateEquipment)
    End Function

#End Region

#Region "GetNoteId"

    ''' <summary>
    ''' A new id is drawn from the connection only when the row has none. An existing note_id is
    ''' converted with CInt.
    ''' </summary>
    Public Function GetNoteId(ByVal eddrow As DataRow) As Integer
        If eddrow.IsNull("note_id") Then
            Return Efd.package.Connection.NewId
        Else
            Return CInt(eddrow("note_id"))
        End If
    End Function

#End Region

#Region "COC Functions"

    ''' <summary>
    ''' True for cocCreateEnum values "coc_analysis" or "coc_only" in any case; empty or any other
    ''' value gives False.
    ''' </summary>
    Public Function COCCreate(ByVal eddrow As DataRow) As Boolean
        If Not String.IsNullOrEmpty(cocCreateEnum) Then
            Return cocCreateEnum.ToLower.Equals("coc_analysis") OrElse cocCreateEnum.ToLower.Equals("coc_only")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Narrower than COCCreate: true only for "coc_analysis".
    ''' </summary>
    Public Function COCAnalysisCreate(ByVal eddrow As DataRow) As Boolean
        If Not String.IsNullOrEmpty(cocCreateEnum) Then
            Return cocCreateEnum.ToLower.Equals("coc_analysis")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Also requires cas_rn, total_or_dissolved and analytic_method to be non-null. And evaluates
    ''' all three checks rather than stopping at the first null.
    ''' </summary>
    Public Function COCAnalysisCreateMagMember(ByVal eddrow As DataRow) As Boolean
        If Not String.IsNullOrEmpty(cocCreateEnum) Then
            If Not eddrow.IsNull("cas_rn") And Not eddrow.IsNull("total_or_dissolved") And Not eddrow.IsNull("analytic_method") Then
                Return cocCreateEnum.ToLower.Equals("coc_analysis")
            End If
        End If
        Return False
    End Function

#End Region

#End Region

#Region "COC Custom Functions"

#Region "COCIdSettings Handler"

    ''' <summary>
    ''' Starts from the schema template schemaCOCId and applies each indicator found in it in turn,
    ''' each step working on the previous step's output.
    ''' </summary>
    Public Function CreateCOCId(ByVal sysLocCode As String, ByVal lab As String, ByVal sampler As String) As String
        Dim newCOCId As String = schemaCOCId
        For Each Indicator In COCIdSettingsIndicators
            If schemaCOCId.ToUpper.Contains(Indicator) Then
                newCOCId = CreateCOCIDByIndicator(newCOCId, Indicator, sysLocCode, lab, sampler)
            End If
        Next
        Return newCOCId
    End Function

#Region "Create COCID By Indicators"
    'Called by CreateCOCId. Loops through Indicators from COCIdSettingsHandler, cummulatively changing COCId
    Private Function CreateCOCIDByIndicator(ByVal COCId As String, ByVal Indicator As String, ByVal sysLocCode As String, ByVal lab As String, ByVal sampler As String) As String
        ' Every Replace first uppercases the whole id, so text inserted earlier is uppercased by
        ' later steps. With template "{LOC}-{LAB}", the LOC step gives "mw-1-{LAB}" and the LAB
        ' step then gives "MW-1-abc".
        Dim replaceString As String
        Select Case Indicator.ToUpper
            Case "DATETIME"
                replaceString = "yyyyMMdd-HHmm"
                ' The date is inserted only when cocDate holds a format string. Otherwise the
                ' placeholder is removed, and this line then finds nothing left to replace.
                If Not cocDate.Equals(String.Empty) Then
                    replaceString = cocDate
                    COCId = COCId.ToUpper.Replace("{DATETIME}", DateTime.Now.ToString(replaceString))
                End If
                COCId = COCId.ToUpper.Replace("{DATETIME}", "")
            Case "SAMPLER"
                ' samplerResource selects where the sampler comes from: the first non-comment
                ' General_Info row with sampler_1, or the sampler argument.
                If samplerResource.Equals("General_Info") Then
                    If Efd.Tables.Contains("General_Info") Then
                        Dim genTable As EddTable = TryCast(Efd.Tables("General_Info"), EddTable)
                        For Each Row As DataRow In genTable.Rows
                            If Not Efd.IsCommentRow(Row) AndAlso Not Row.IsNull("sampler_1") Then
                                COCId = COCId.ToUpper.Replace("{SAMPLER}", Row("sampler_1").ToString)
                                Exit For
                            End If
                        Next
                    End If
                End If

                If samplerResource.Equals("FieldSample_v1") Then
                    If Efd.Tables.Contains("FieldSample_v1") Then
                        ' The rows are not read; the sampler argument is used once if the table
                        ' has at least one row and the argument is non-empty.
                        For Each Row As DataRow In FieldSample_v1.Rows
                            If Not String.IsNullOrEmpty(sampler) Then
                                COCId = COCId.ToUpper.Replace("{SAMPLER}", sampler.ToString)
                                Exit For
                            End If
                        Next
                    End If
                End If
            Case "LOC"
                COCId = COCId.ToUpper.Replace("{LOC}", sysLocCode)
            Case "LAB"
                ' An empty lab leaves {LAB} in the id.
                If Not String.IsNullOrEmpty(lab) Then
                    COCId = COCId.ToUpper.Replace("{LAB}", lab)
                End If
        End Select
        Return COCId
    End Function

#End Region

#End Region

#End Region

#Region "CheckWaterLevel_Custom_v1"
    ''' <summary>
    ''' Of the column changes, only redeveloped_date is handled here, and only while the format
    ''' definition has a custom handler.
    ''' </summary>
    Private Sub CheckWaterLevel_Custom_v1_Updating(sender As Object, e As DataColumnChangeEventArgs)
        If Efd.CustomHandler IsNot Nothing Then
            Select Case e.Column.ColumnName.ToLower
                Case "redeveloped_date"
                    UpdateLastDateWellDeveloped(e)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' measured_depth_of_well triggers two recalculations, product thickness first and then
    ''' accumulated sediment. A change to dnapl_depth triggers only the product thickness update.
    ''' </summary>
    Private Sub CheckWaterLevel_Custom_v1_Updated(sender As Object, e As DataColumnChangeEventArgs)
        If Efd.CustomHandler IsNot Nothing Then
            Select Case e.Column.ColumnName.ToLower
                Case "rest_period_start_date"
                    UpdateRestPeriod(e)
                Case "rest_period_required"
                    UpdateRestPeriodStartDate(e)
                Case "dnapl_depth"
                    UpdateProductThickness(e)
                Case "measured_depth_of_well"
                    UpdateProductThickness(e)
                    UpdateAccumulatedSedimentMeasurement(e)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Skipped while loading or when not in EDGE mode. rest_period becomes the whole days from the
    ''' start date to today's midnight: a start three days ago at 18:00 gives 2 days 6 hours, stored
    ''' as 2.
    ''' </summary>
    Private Sub UpdateRestPeriod(ByVal e As DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso Not IsDBNull(e.Row("rest_period_start_date")) Then
            Dim dtstarted As DateTime
            If DateTime.TryParse(CType(e.Row("rest_period_start_date"), String), dtstarted) Then
                Dim restperiodspan As New TimeSpan(DateTime.Today.Ticks - dtstarted.Ticks)
                e.Row("rest_period") = restperiodspan.Days
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setting rest_period_required to "y" in any case stamps today's date, without a time, as the
    ''' start date.
    ''' </summary>
    Private Sub UpdateRestPeriodStartDate(ByVal e As DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso e.Row("rest_period_required").ToString.ToLower.Equals("y") Then
            e.Row("rest_period_start_date") = DateTime.Today
        End If
    End Sub

    ''' <summary>
    ''' An empty last_well_developed takes the incoming value. Otherwise it takes redeveloped_date
    ''' as the row reads at that moment, which can differ from e.ProposedValue.
    ''' </summary>
    Private Sub UpdateLastDateWellDeveloped(ByVal e As DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso e.Row.Table.Columns.Contains("last_well_developed") Then
            If e.Row("last_well_developed") Is Nothing Or IsDBNull(e.Row("last_well_developed")) Then
                e.Row("last_well_developed") = e.ProposedValue
            Else
                e.Row("last_well_developed") = e.Row("redeveloped_date")
            End If
        End If
    End Sub

#End Region

End Class
