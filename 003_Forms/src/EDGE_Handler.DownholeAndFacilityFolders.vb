' Supplies row-level callbacks for an EDD mapping handler, each taking the source row and
' returning a condition, a derived value or a side effect. The numbered conditional functions
' decide whether an optional column yields a target row for the table named by map_param, and they
' raise a shared flag along the way. The folder functions share state across calls:
' CreateFacilityFolder fills facilityGroupCode and createFacilityRecord, which
' GetFacilityGroupCode and LinkFacilityFolder then read. CreateDocTypeFolders fills groupCodes
' once, and GetDocTypeGroupCode reads it. IsNewTask keeps its own per-code cache in taskCodes.
Imports SyreRa.Common.Security
Imports SyreRa.Common.Data
Imports SyreRa.EDGE
Imports SyreRa.EDP
Imports SyreRa.EDGE.Forms
Imports Microsoft.SqlServer.Types
Imports log4net

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler


    ''' <summary>
    ''' True only when the row's table has the column, map_param is "dt_downhole_point_data", and
    ''' the row's value is not null. The flag is set as soon as the column exists and the target
    ''' matches, even when the value is null. For example, a row with blowcount4 present but empty
    ''' returns False and still sets isPopulateddownholeBool. VB's And evaluates both operands, so
    ''' the map_param test runs even when the column is absent.
    ''' </summary>
    Public Function conditional_dt_downhole_point_data_6(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount4") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("blowcount4")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same rule as the other downhole conditionals, keyed on percent_recovery. Every member of
    ''' this family only sets the flag to True and never clears it.
    ''' </summary>
    Public Function conditional_dt_downhole_point_data_7(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("percent_recovery") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("percent_recovery")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_8(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("recovery_length") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("recovery_length")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Suffixes 9 through 18 test param_1 through param_10 in order, so the column number is the
    ''' suffix minus 8. For example, conditional_dt_downhole_point_data_13 tests param_5.
    ''' </summary>
    Public Function conditional_dt_downhole_point_data_9(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_1") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_1")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_10(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_2") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_2")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_11(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_3") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_3")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_12(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_4") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_4")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_13(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_5") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_5")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_14(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_6") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_6")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_15(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_7") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_7")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_16(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_8") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_8")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_17(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_9") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_9")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_18(eddRow As DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_10") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("param_10")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_downhole_point_data_19(eddRow As DataRow) As Boolean
        ' PID variant; it is the last column this downhole family checks.
        If eddRow.Table.Columns.Contains("PID") And map_param = "dt_downhole_point_data" Then
            isPopulateddownholeBool = True
            Return Not eddRow.IsNull("PID")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses sys_sample_code when present. Otherwise it joins location, start depth and end depth
    ''' with hyphens, and appends drill_event unless that is "INITIAL" in any letter case. For
    ''' example, MW-1, 0, 2 with "Initial" gives "MW-1-0-2", and with "R1" gives "MW-1-0-2-R1". A
    ''' null drill_event converts to an empty string, which is not INITIAL, so the result ends in a
    ''' hyphen: "MW-1-0-2-".
    ''' </summary>
    Public Function Get_sys_sample_code_geo(ByVal eddRow As DataRow)
        Dim sampCode As String = String.Empty
        If eddRow.Item("sys_sample_code") IsNot DBNull.Value Then
            sampCode = eddRow.Item("sys_sample_code").ToString
        Else
            If eddRow.Item("drill_event").ToString.ToUpper = "INITIAL" Then
                sampCode = String.Format("{0}-{1}-{2}", eddRow.Item("sys_loc_code").ToString, eddRow.Item("start_depth").ToString, eddRow.Item("End_Depth").ToString)
            Else
                sampCode = String.Format("{0}-{1}-{2}-{3}", eddRow.Item("sys_loc_code").ToString, eddRow.Item("start_depth").ToString, eddRow.Item("End_Depth").ToString, eddRow.Item("drill_event").ToString)
            End If
        End If
        Return sampCode.ToString
    End Function

    ''' <summary>
    ''' A null start_depth converts to an empty string, so the result is "" rather than DBNull.
    ''' </summary>
    Public Function Get_drill_depth(ByVal eddRow As DataRow)
        Return eddRow.Item("start_depth").ToString.ToUpper
    End Function

    ''' <summary>
    ''' Precedence is filtered_date first. If that is null, sample_date is used only when
    ''' filtered_yn is "Y" in either case. If neither applies, the result is an empty string, not
    ''' DBNull.
    ''' </summary>
    Public Function Get_filtered_date(ByVal eddRow As DataRow)
        Dim val As String = String.Empty
        If eddRow.Item("filtered_date") IsNot DBNull.Value Then
            val = eddRow.Item("filtered_date").ToString
        Else
            If eddRow.Item("filtered_yn").ToString.ToUpper = "Y" Then
                If eddRow.Item("sample_date") IsNot DBNull.Value Then
                    val = eddRow.Item("sample_date")
                End If
            End If
        End If
        Return val
    End Function

    ''' <summary>
    ''' Takes the first dt_drill_activity row in the package with the same location and returns its
    ''' start_date as text. It returns DBNull when no row matches or that first row has no
    ''' start_date; later rows are not consulted.
    ''' </summary>
    Public Function FindSampleDate_geo(ByVal eddRow As DataRow)
        ' Doubling single quotes keeps a location code such as O'Neil from breaking the DataTable
        ' filter expression.
        Dim drillRows As DataRow() = Efd.package.Tables("dt_drill_activity").Select(String.Format("sys_loc_code='{0}'", eddRow.Item("sys_loc_code").ToString.Replace("'", "''")))
        If drillRows.Length > 0 Then
            If drillRows(0).IsNull("start_date") = False Then
                Return drillRows(0).Item("start_date").ToString
            End If
        End If
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Sample-parameter counterpart of the downhole family. It fires only while map_param is
    ''' "dt_sample_parameter" and raises isPopulatedSampleParamBool, which isPopulatedSampleParam
    ''' reports. Suffix 1 tests downforce and suffix 2 tests hammer.
    ''' </summary>
    Public Function conditional_dt_sample_parameter_1(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("downforce") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("downforce")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_2(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("hammer") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("hammer")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Suffixes 3 to 6 test blowcount1 to blowcount4, so the column number is the suffix minus 2.
    ''' For example, _5 tests blowcount3. Suffix 7 tests percent_recovery and suffix 8 tests
    ''' recovery_length.
    ''' </summary>
    Public Function conditional_dt_sample_parameter_3(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount1") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("blowcount1")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_4(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount2") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("blowcount2")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_5(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount3") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("blowcount3")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_6(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("blowcount4") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("blowcount4")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_7(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("percent_recovery") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("percent_recovery")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_8(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("recovery_length") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("recovery_length")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' As in the downhole family, suffixes 9 to 18 test param_1 to param_10, so _17 tests param_9.
    ''' </summary>
    Public Function conditional_dt_sample_parameter_9(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_1") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_1")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_10(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_2") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_2")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_11(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_3") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_3")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_12(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_4") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_4")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_13(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_5") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_5")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_14(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_6") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_6")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_15(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_7") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_7")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_16(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_8") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_8")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_17(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_9") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_9")
        Else
            Return False
        End If
    End Function

    Public Function conditional_dt_sample_parameter_18(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("param_10") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("param_10")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' PID variant, last of the sample-parameter family.
    ''' </summary>
    Public Function conditional_dt_sample_parameter_19(ByVal eddRow As System.Data.DataRow) As Boolean
        If eddRow.Table.Columns.Contains("PID") And map_param = "dt_sample_parameter" Then
            isPopulatedSampleParamBool = True
            Return Not eddRow.IsNull("PID")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Ignores the row and returns the shared flag. The result therefore becomes True once any
    ''' sample-parameter conditional has seen its column while mapping dt_sample_parameter, whether
    ''' or not this row has values.
    ''' </summary>
    Public Function isPopulatedSampleParam(ByVal eddRow As DataRow) As Boolean
        Return isPopulatedSampleParamBool
    End Function

    ''' <summary>
    ''' Reports whether a task code is absent from dt_task for the current facility; a null
    ''' task_code counts as not new. Results are cached per code in taskCodes, where True means the
    ''' code exists in the database. Only the first sighting of a code queries the database. A code
    ''' missing from the database stays cached as False, so every later row with that code also
    ''' returns True.
    ''' </summary>
    Public Function IsNewTask(ByVal eddRow As DataRow) As Boolean
        If eddRow.IsNull("task_code") Then
            Return False
        End If

        Dim taskCode As String = eddRow.Item("task_code").ToString()
        If taskCodes.ContainsKey(taskCode) Then
            Return taskCodes(taskCode) = False
        Else

            Dim taskData As New DataSet()

            ' Quotes in the task code are doubled before being placed in the SQL text, and the
            ' query is limited to the connection's facility.
            Efd.package.Connection.Fill(taskData, "dt_task", New SafeSqlString(String.Format("select task_code from dt_task where task_code='{0}' and facility_id={1}", taskCode.Replace("'", "''"), Efd.package.Connection.FacilityId)))

            If (taskData.Tables!dt_task.Rows.Count > 0) Then
                taskCodes.Add(taskCode, True)
                Return False
            Else
                taskCodes.Add(taskCode, False)
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' groupTypeExist is a Static local, so it persists across calls on the same instance. Once it
    ''' turns False, neither lookup runs again. It stays True only while the '*' group type is
    ''' absent from both the in-memory st_group_type table and the database. In that case each call
    ''' repeats the database query. The place-type check is applied on every call.
    ''' </summary>
    Public Function CreateAsteriskGroupType(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Static groupTypeExist As Boolean = True

        If groupTypeExist Then
            ' The in-memory table is checked first, so a '*' row already staged in the package
            ' counts as existing without a database query.
            If targetRow.Table.DataSet.Tables("st_group_type").Select("group_type = '*'").Length = 0 Then
                If Efd.package.Connection.ExecuteScalar("select group_type from st_group_type where group_type = '*'") Is Nothing Then
                    groupTypeExist = True
                Else
                    groupTypeExist = False
                End If
            Else
                groupTypeExist = False
            End If
        End If

        Return groupTypeExist AndAlso FilePlaceTypeEnumExist(eddRow)
    End Function

    ''' <summary>
    ''' While createFacilityRecord is True, looks for an existing facility folder group whose
    ''' group_code ends in "." plus the facility code and whose type is '*'. It checks staged
    ''' rt_group rows first, then the database. A hit stores that code in facilityGroupCode and
    ''' clears the flag, so later calls skip the lookups and return False. A miss leaves the flag
    ''' True, and the lookup repeats on the next call.
    ''' </summary>
    Public Function CreateFacilityFolder(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If createFacilityRecord Then
            Dim facilityName = Efd.package.Connection.SelectedFacility.Code
            Dim groups = CType(Efd.package, DataSet).Tables("rt_group").Select(String.Format("group_code like '%.{0}' and group_type = '*'", facilityName.Replace("'", "''")))
            If groups.Length = 0 Then
                Efd.package.Connection.Open()
                Dim c As IDbCommand = Efd.package.Connection.CreateCommand()
                ' The LIKE pattern matches codes in the form GetFacilityGroupCode builds, for
                ' example "0000001A.FAC1" for facility code FAC1.
                c.CommandText = "select group_code from rt_group where group_code like '%.' + @group_code and group_type='*' and facility_id = @facility_id"
                Dim p As IDbDataParameter = c.CreateParameter()
                p.DbType = DbType.String
                p.ParameterName = "group_code"
                p.Value = facilityName
                c.Parameters.Add(p)
                p = c.CreateParameter()
                p.DbType = DbType.Int64
                p.ParameterName = "@facility_id"
                p.Value = Efd.package.Connection.FacilityId
                c.Parameters.Add(p)
                ' ExecuteScalar returns the first column of the first row, or Nothing when no row
                ' matches, which is what the Nothing test below depends on.
                Dim groupCode As Object = c.ExecuteScalar()
                Efd.package.Connection.Close()
                If groupCode Is Nothing Then
                    createFacilityRecord = True
                Else
                    facilityGroupCode = groupCode.ToString
                    createFacilityRecord = False
                End If
            Else
                facilityGroupCode = groups(0).Item("group_code").ToString
                createFacilityRecord = False
            End If
        End If
        Return createFacilityRecord AndAlso FilePlaceTypeEnumExist(eddRow)
    End Function

    ''' <summary>
    ''' Links the new facility folder under a parent only while a folder is still to be created and
    ''' the facility is already a member of some group. GetParentGroupCode queries the database on
    ''' every call.
    ''' </summary>
    Public Function LinkFacilityFolder(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return createFacilityRecord AndAlso Not String.IsNullOrEmpty(GetParentGroupCode(eddRow)) AndAlso FilePlaceTypeEnumExist(eddRow)
    End Function

    ''' <summary>
    ''' Returns the first group_code that lists this facility as a member, with member_type compared
    ''' in lower case against 'facility' or 'facility_id'. When none matches, the scalar is Nothing,
    ''' which LinkFacilityFolder treats as empty.
    ''' </summary>
    Public Function GetParentGroupCode(ByVal eddRow As DataRow) As String
        Dim sqls = String.Format("select group_code from rt_group_member where facility_id = {0} and lower(member_type) in ('facility', 'facility_id')", Efd.package.Connection.FacilityId)
        Return Efd.package.Connection.ExecuteScalar(sqls)
    End Function

    ''' <summary>
    ''' Row-taking overload so the mapping can call it like the other callbacks; it ignores the row.
    ''' </summary>
    Public Function GetFacilityGroupCode(ByVal eddRow As DataRow) As String
        Return GetFacilityGroupCode()
    End Function

    ''' <summary>
    ''' Builds the facility folder code lazily and keeps it, so the folder row and every membership
    ''' row that points at it use the same code. It reserves one id and writes it as 8 uppercase hex
    ''' digits, then a dot, then at most the first 30 characters of the facility code. For example,
    ''' id 26 and FAC1 give "0000001A.FAC1". A code already found by CreateFacilityFolder is
    ''' returned unchanged.
    ''' </summary>
    Private Function GetFacilityGroupCode()
        If String.IsNullOrEmpty(facilityGroupCode) Then
            Dim facilityName = Efd.package.Connection.SelectedFacility.Code
            Dim id = Efd.package.Connection.ReserveIds(String.Empty, -1, 1)

            facilityGroupCode = id.ToString("X8") & "." & facilityName.Substring(0, Math.Min(facilityName.Length, 30))
        End If
        Return facilityGroupCode
    End Function

    ''' <summary>
    ''' Falls back to the facility code when the name is blank or only whitespace.
    ''' </summary>
    Public Function GetFacilityFolderName(ByVal eddRow As DataRow) As String
        Dim facilityName = Efd.package.Connection.SelectedFacility.Name
        If facilityName.Trim.Length = 0 Then
            facilityName = Efd.package.Connection.SelectedFacility.Code
        End If
        Return facilityName
    End Function

    ''' <summary>
    ''' Translates place_type into a document-type description through docTypes. An unknown
    ''' place_type yields Nothing.
    ''' </summary>
    Public Function GetGroupDesc(ByVal eddRow As DataRow) As String
        If docTypes.ContainsKey(eddRow!place_type.ToString()) = False Then
            Return Nothing
        Else
            Return docTypes(eddRow!place_type.ToString())
        End If
    End Function

    ''' <summary>
    ''' Runs its body once per handler instance, on the first row whose place type passes
    ''' FilePlaceTypeEnumExist. For each distinct description in docTypes, it reuses the group with
    ''' that description in the database or stages a new rt_group row. It also stages an
    ''' rt_group_member row placing the new group under the facility folder. Every description is
    ''' then recorded in groupCodes. It always returns False, so it contributes only side effects,
    ''' never a mapped row.
    ''' </summary>
    Public Function CreateDocTypeFolders(ByVal eddRow As DataRow) As Boolean
        Static complete As Boolean = False
        If complete = False AndAlso FilePlaceTypeEnumExist(eddRow) Then
            ' Distinct matters because groupCodes.Add raises on a duplicate key, and several place
            ' types can share one description.
            For Each docType As String In docTypes.Values.Distinct().ToList()
                Efd.package.Connection.Open()
                Dim c As IDbCommand = Efd.package.Connection.CreateCommand()
                c.CommandText = "select group_code from rt_group where group_desc=@group_desc and group_type='*' and facility_id = @facility_id"

                Dim p As IDbDataParameter = c.CreateParameter()
                p.DbType = DbType.String
                p.ParameterName = "@group_desc"
                p.Value = docType
                c.Parameters.Add(p)

                p = c.CreateParameter()
                p.DbType = DbType.Int64
                p.ParameterName = "@facility_id"
                p.Value = Efd.package.Connection.FacilityId
                c.Parameters.Add(p)

                Dim groupCode As Object = c.ExecuteScalar()
                Efd.package.Connection.Close()
                If groupCode Is Nothing Then
                    Dim id = Efd.package.Connection.ReserveIds(String.Empty, -1, 1)
                    ' Same code format as the facility folder; for example, id 255 and "Lab
                    ' Reports" give "000000FF.Lab Reports".
                    Dim groupCodeTEST = id.ToString("X8") & "." & docType.Substring(0, Math.Min(docType.Length, 30))

                    Dim row As DataRow = Efd.package.Tables("rt_group").NewRow()
                    row("group_code") = groupCodeTEST
                    row("group_desc") = docType
                    row("group_type") = "*"
                    row("remark") = "Created by EDP"
                    row("ebatch") = Efd.package.eBatch
                    row("facility_id") = Efd.package.Connection.FacilityId
                    Efd.package.Tables("rt_group").Rows.Add(row)

                    row = Efd.package.Tables("rt_group_member").NewRow()
                    ' GetFacilityGroupCode may reserve and fix the facility code here, if no
                    ' earlier call has set it.
                    row("group_code") = GetFacilityGroupCode()
                    row("member_code") = groupCodeTEST
                    row("member_type") = "group_code"
                    row("ebatch") = Efd.package.eBatch
                    row("facility_id") = Efd.package.Connection.FacilityId
                    Efd.package.Tables("rt_group_member").Rows.Add(row)

                    groupCodes.Add(docType, groupCodeTEST)
                Else
                    groupCodes.Add(docType, groupCode.ToString)
                End If
            Next

            ' Set only after the whole loop finishes; an exception part-way through leaves
            ' complete False.
            complete = True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the code recorded by CreateDocTypeFolders for the row's description. An unseen
    ''' description gets a freshly reserved code in the same hex-plus-name format, cached so later
    ''' rows with that description share it.
    ''' </summary>
    Public Function GetDocTypeGroupCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim groupDesc As String = GetGroupDesc(eddRow)
        If groupCodes.ContainsKey(groupDesc) Then
            Return groupCodes(groupDesc)
        Else

            Dim id = Efd.package.Connection.ReserveIds(String.Empty, -1, 1)
            Dim grpCode = id.ToString("X8") & "." & groupDesc.Substring(0, Math.Min(groupDesc.Length, 30))

            groupCodes.Add(groupDesc, grpCode)

            Return grpCode
        End If
    End Function

    ''' <summary>
    ''' Combines CheckFileCreate with the place-type check, which must also pass.
    ''' </summary>
    Public Function CreateTaskFolders(ByVal eddRow As DataRow)
        Return CheckFileCreate(eddRow) AndAlso FilePlaceTypeEnumExist(eddRow)
    End Function

    ''' <summary>
    ''' Accepts rows whose place_type is null or empty, and otherwise requires it to be a known
    ''' value of the doc_type enumeration. OrElse keeps EnumExist from being called in the first two
    ''' cases.
    ''' </summary>
    Private Function FilePlaceTypeEnumExist(ByVal eddRow As DataRow)
        Return eddRow.IsNull("place_type") OrElse String.IsNullOrEmpty(eddRow!place_type.ToString()) OrElse EnumExist("doc_type", eddRow!place_Type.ToString())
    End Function

    ''' <summary>
    ''' Builds a single-point SqlGeography in SRID 4326, passing latitude and longitude with
    ''' altitude as z and distance as the m value. Any builder failure is logged and DBNull is
    ''' returned, so the target column gets null rather than stopping the load. The GEOPoint is
    ''' built outside the Try, so errors in it are not caught here.
    ''' </summary>
    Public Function GetGeography(ByVal eddRow As DataRow)
        Dim pt As New GEOPoint(eddRow)
        Try
            Dim sb As New SqlGeographyBuilder
            Dim srid As Integer = 4326
            sb.SetSrid(srid)
            sb.BeginGeography(OpenGisGeographyType.Point)
            sb.BeginFigure(pt.lat, pt.lon, pt.alt, pt.dist)
            sb.EndFigure()
            sb.EndGeography()
            Return sb.ConstructedGeography
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Return System.DBNull.Value
        End Try
    End Function

    ''' <summary>
    ''' Reuses the euid of a staged dt_sample row with the same sys_sample_code when that euid is
    ''' non-empty. Otherwise it reserves a new id on every call, so two rows sharing an unstaged
    ''' sample code receive different ids.
    ''' </summary>
    Public Function GetSampleEuid(ByVal eddRow As DataRow)
        Dim sysSampleCode() As DataRow = CType(Efd.package, DataSet).Tables("dt_sample").Select(String.Format("sys_sample_code = '{0}'", eddRow.Item("sys_sample_code").ToString.Replace("'", "''")))
        If sysSampleCode.Length > 0 AndAlso Len(sysSampleCode(0).Item("euid").ToString) > 0 Then
            Return CInt(sysSampleCode(0).Item("euid"))
        End If
        Return Efd.package.Connection.ReserveIds(String.Empty, -1, 1)
    End Function

    ''' <summary>
    ''' Copies a depth between segment rows of the same location in the same table. From the other
    ''' rows whose segment_type equals Field2, it takes start_depth and depth_unit; if several
    ''' match, the last in Select order wins, and if none match, both stay empty. Each row of
    ''' segment Field1 at that location, eddRow included, then gets that depth. When isend is the
    ''' literal "end_depth", the depth goes into end_depth; any other value writes start_depth.
    ''' </summary>
    Public Sub EDGE_Depth(ByVal eddRow As DataRow, ByVal Field1 As String, ByVal Field2 As String, ByVal isend As String)
        Dim row As DataRow
        row = eddRow
        Dim Parent_Depth As String = String.Empty
        Dim depth_unit As String = String.Empty
        Dim convertVal As Double
        Dim sLoc_code As String
        sLoc_code = row.Item("sys_loc_code").ToString
        For Each dr As DataRow In row.Table.Select(String.Format("sys_loc_code='{0}'", sLoc_code.Replace("'", "''")))
            ' Skipping the current row keeps it from supplying its own depth when Field1 and
            ' Field2 name the same segment.
            If dr.Equals(eddRow) = False Then
                If dr.Item("segment_type").ToString = Field2 Then
                    Parent_Depth = dr.Item("start_depth").ToString
                    depth_unit = dr.Item("depth_unit").ToString
                End If
            End If
        Next
        Dim c_sys_loc_code As String
        c_sys_loc_code = row.Item("sys_loc_code").ToString
        For Each dr As DataRow In row.Table.Select(String.Format("segment_type = '{1}' and sys_loc_code='{0}'", c_sys_loc_code.Replace("'", "''"), Field1))
            If isend = "end_depth" Then
                dr.Item("end_depth") = Parent_Depth
            Else
                dr.Item("start_depth") = Parent_Depth
                ' For a top-of-cap segment, the unit is copied as well. For both cap types,
                ' end_depth becomes start plus 0.05, so a parent start of "12.5" gives 12.5 to
                ' 12.55. TryParse leaves end_depth untouched when the copied depth is not numeric.
                If Field1 = segment_TOP_OF_CAP Then
                    dr.Item("depth_unit") = depth_unit
                    If Double.TryParse(Parent_Depth, convertVal) Then
                        dr.Item("end_depth") = convertVal + 0.05
                    End If
                ElseIf Field1 = segment_END_CAP Then
                    If Double.TryParse(Parent_Depth, convertVal) Then
                        dr.Item("end_depth") = convertVal + 0.05
                    End If
                End If
            End If
        Next
        row = Nothing
    End Sub


End Class
