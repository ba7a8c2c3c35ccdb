' Looks up facility names and codes, a PDF file id and remapped parameter codes from the loaded
' package, and reacts to column changes in well-construction, lithology, drill-parameter,
' geo-sample and field-sample rows. Each change handler lowercases the changed column's name and
' sends the event to the checks or updates for that column. Many of these steps run only when
' IsEdge is set and the handler is not loading. Renaming a field sample's code is carried into the
' matching lithology, purge, COC, field-result and bottle rows. The fields updatingLithology and
' currentUpdatingLithologyRow keep state between column changes.
Imports System.Xml
Imports System.Xml.Schema
Imports SyreRa.Common.UIs
Imports SyreRa.Common.Utils
Imports SyreRa.Common.Validations
Imports SyreRa.EDGE.Probes
Imports SyreRa.EDP
Imports SyreRa.EDP.Helpers

    Partial Public Class EDGE_Handler
        Inherits EddCustomHandler

        ''' <summary>
        ''' Returns " - " plus a facility name, or an empty string when nothing is found. It reads
        ''' Facility_ReadOnly, which GetFacilityCodes assigns, and the "%%" pattern matches any
        ''' facility code. The last matching row supplies its name, or its code when the name is
        ''' null. The package's dt_facility table is read only when the read-only lookup returns no
        ''' rows.
        ''' </summary>
        Public Function GetFacilityName() As String
            GetFacilityName = String.Empty
            Dim filteredrows As DataRow()
            'this is the lookup to facilities table
            filteredrows = Facility_ReadOnly.Select(String.Format("facility_code like '%%'"))
            ' When the lookup returns rows but the last one has both name and code null, the
            ' result stays empty and the package table is not consulted.
            If filteredrows.Length > 0 Then
                If Not filteredrows(filteredrows.Length - 1)("facility_name") Is DBNull.Value Then
                    GetFacilityName = " - " & filteredrows(filteredrows.Length - 1)("facility_name")
                ElseIf Not filteredrows(filteredrows.Length - 1)("facility_code") Is DBNull.Value Then
                    GetFacilityName = " - " & filteredrows(filteredrows.Length - 1)("facility_code")
                End If
            ElseIf Efd.package.Tables.Contains("dt_facility") Then
                'last option will use the data provided in the package itself
                filteredrows = Efd.package.Tables("dt_facility").Select(String.Format("facility_code like '%%'"))
                ' Each pass overwrites the result, so the last package row's name is returned.
                For Each row As DataRow In filteredrows
                    GetFacilityName = " - " & row("facility_name")
                Next
            End If
        End Function


        ''' <summary>
        ''' Returns a bare facility code, or an empty string. A package dt_facility table with
        ''' exactly one row takes priority. Only when that yields nothing does the last row of the
        ''' read-only facility table supply the code.
        ''' </summary>
        Private Function GetFacilityCodes() As String
            GetFacilityCodes = String.Empty
            Dim filteredrows As DataRow()
            Dim packageRows As DataRow()
            'this is the lookup to facilities table
            Facility_ReadOnly = Efd.Tables("Facility_ReadOnly")
            filteredrows = Facility_ReadOnly.Select(String.Format("facility_code like '%%'"))
            If (Efd.package.Tables.Contains("dt_facility") AndAlso
                            Efd.package.Tables("dt_facility").Rows.Count = 1) Then
                'last option will use the data provided in the package itself
                packageRows = Efd.package.Tables("dt_facility").Select(String.Format("facility_code like '%%'"))
                For Each row As DataRow In packageRows
                    ' With the one-row guard above, Rows(0) is the only row, so each pass stores
                    ' the same code.
                    GetFacilityCodes = Efd.package.Tables("dt_facility").Rows(0)("facility_code")
                Next
            End If
            ' Also reached when the package has zero rows or more than one row in dt_facility.
            If GetFacilityCodes = String.Empty Then
                If filteredrows.Length > 0 Then
                    If Not filteredrows(filteredrows.Length - 1)("facility_code") Is DBNull.Value Then
                        GetFacilityCodes = filteredrows(filteredrows.Length - 1)("facility_code")
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Starts from the row's custom_field_4 value and replaces it with the file_id of the first
        ''' package file whose type is ".pdf". Expects the package to contain a dt_file table.
        ''' </summary>
        Public Function GetLabSamplePDF(eddRow As DataRow, targetRow As DataRow)
            Dim samplePdf As Object
            samplePdf = eddRow.Item("custom_field_4")
            With Efd.package.Tables("dt_file")
                Dim filteredRows = .Select(String.Format("file_type='.pdf'"))
                If filteredRows.Length > 0 Then
                    samplePdf = filteredRows(0).Item("file_id")
                End If
            End With
            Return samplePdf
        End Function

        ''' <summary>
        ''' Reports whether enumValue is one of the enumeration values of the schema simple type
        ''' named enumKey, ignoring case and surrounding spaces.
        ''' </summary>
        Private Function EnumExist(enumKey As String, enumValue As String)
            ' A Static local, so the parsed values for each key are kept between calls on this
            ' handler and the schema is scanned only once per key.
            Static Dim schemaEnumList As New Dictionary(Of String, List(Of String))
            If Not schemaEnumList.ContainsKey(enumKey) Then
                Dim listOfEnums As New List(Of String)
                For Each schema As XmlSchemaInclude In Efd.Schema.Includes.OfType(Of XmlSchemaInclude)()
                    ' Only included schemas whose location contains "-enum" (case-insensitive) are
                    ' searched.
                    If schema.SchemaLocation.ToLower.Contains("-enum") Then
                        For Each element As System.Xml.Schema.XmlSchemaObject In schema.Schema.Items
                            If TypeOf element Is XmlSchemaSimpleType AndAlso CType(element, XmlSchemaSimpleType).Name = enumKey Then
                                For Each obj2 As System.Xml.Schema.XmlSchemaObject In CType(CType(element, XmlSchemaSimpleType).Content, XmlSchemaSimpleTypeRestriction).Facets
                                    ' Facets are matched by type name, so other facet kinds such
                                    ' as length or pattern are skipped.
                                    If obj2.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim tmpVal As String = CType(obj2, XmlSchemaEnumerationFacet).Value.Trim
                                        If Not String.IsNullOrEmpty(tmpVal) Then
                                            ' Values are stored trimmed and lowercased, and blank
                                            ' values are dropped.
                                            listOfEnums.Add(tmpVal.ToLower)
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
                ' The key is cached even when no values were found, so later calls for an unknown
                ' type return False without rescanning.
                schemaEnumList.Add(enumKey, listOfEnums)
            End If

            ' Example: with stored values "soil" and "water", EnumExist(key, "SOIL") lowercases
            ' the input to "soil" and returns True.
            Return schemaEnumList(enumKey).Contains(enumValue.ToLower)
        End Function

        ''' <summary>
        ''' Each of these getters calls GetRemapInternal with the edge_drilling_param table, the
        ''' drilling_parameter column and its own fixed default name, such as "downforce" or
        ''' "param_10".
        ''' </summary>
        Public Function Get_downforce_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "downforce", Efd.package)
        End Function
        Public Function Get_hammer_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "hammer", Efd.package)
        End Function
        Public Function Get_PID_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "PID", Efd.package)
        End Function
        Public Function Get_percent_recovery_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "percent_recovery", Efd.package)
        End Function
        Public Function Get_recovery_length_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "recovery_length", Efd.package)
        End Function
        Public Function Get_blowcount1_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "blowcount1", Efd.package)
        End Function
        Public Function Get_blowcount2_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "blowcount2", Efd.package)
        End Function
        Public Function Get_blowcount3_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "blowcount3", Efd.package)
        End Function
        Public Function Get_blowcount4_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "blowcount4", Efd.package)
        End Function
        Public Function Get_param_1_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_1", Efd.package)
        End Function
        Public Function Get_param_2_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_2", Efd.package)
        End Function
        Public Function Get_param_3_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_3", Efd.package)
        End Function
        Public Function Get_param_4_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_4", Efd.package)
        End Function
        Public Function Get_param_5_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_5", Efd.package)
        End Function
        Public Function Get_param_6_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_6", Efd.package)
        End Function
        Public Function Get_param_7_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_7", Efd.package)
        End Function
        Public Function Get_param_8_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_8", Efd.package)
        End Function
        Public Function Get_param_9_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_9", Efd.package)
        End Function
        Public Function Get_param_10_param(eddRow As DataRow, targetRow As DataRow)
            Return GetRemapInternal("edge_drilling_param", "drilling_parameter", "param_10", Efd.package)
        End Function
        ''' <summary>
        ''' A change to sys_loc_code or segment_type runs the full set of segment checks. EDGE_ERR07
        ''' is called with four pairs of segment constants, each with the depth column to compare. A
        ''' change to start_depth runs only EDGE_ERR08.
        ''' </summary>
        Private Sub CheckWellConstruction_v1(sender As Object, e As DataColumnChangeEventArgs)
            Select Case e.Column.ColumnName.ToLower
                Case "sys_loc_code", "segment_type"
                    EDGE_ERR010(e)
                    EDGE_ERR07(e, segment_TOP_OF_CAP, segment_SOLID_WELL_RISER, "start_depth")
                    EDGE_ERR07(e, segment_GROUTED_ANNULUS, segment_SEAL, "end_depth")
                    EDGE_ERR07(e, segment_SOLID_WELL_RISER, segment_SCREEN, "end_depth")
                    EDGE_ERR07(e, segment_SEAL, segment_FILTER_PACK, "end_depth")
                    EDGE_ERR010(e)
                    EDGE_ERR08(e)
                Case "start_depth"
                    EDGE_ERR08(e)
            End Select
        End Sub
        ''' <summary>
        ''' Sets the shared primaryorsecondary field from use_secondary_purge_criteria when IsEdge
        ''' is set. Only "y", in any case, selects "secondary". A null or any other value gives
        ''' "primary". When IsEdge is not set, the field keeps its previous value.
        ''' </summary>
        Private Sub getPrimaryorSecondaryPurge(e As DataColumnChangeEventArgs)
            If IsEdge Then
                If e.Row("use_secondary_purge_criteria").ToString.ToLower = "y" Then
                    primaryorsecondary = "secondary"
                Else
                    primaryorsecondary = "primary"
                End If
            End If

        End Sub
        ''' <summary>
        ''' EDGE_ERR12 runs only after loading and only for EDGE, while ERR28 runs for material and
        ''' end_depth changes in every case.
        ''' </summary>
        Private Sub Checklithology_field_geo(sender As Object, e As DataColumnChangeEventArgs)
            Select Case e.Column.ColumnName.ToLower
                Case "sys_loc_code", "depth"
                    If Not Me.IsLoading And IsEdge Then
                        EDGE_ERR12(e, "Depth", "End_Depth")
                    End If
                Case "material", "end_depth"
                    ERR28(e, "material", "End_Depth")
            End Select
        End Sub
        ''' <summary>
        ''' ERR28 is called with the same column pair whichever of material_type or end_depth
        ''' changed.
        ''' </summary>
        Private Sub CheckLithology_v1(sender As Object, e As DataColumnChangeEventArgs)
            Select Case e.Column.ColumnName.ToLower
                Case "material_type", "end_depth"
                    ERR28(e, "material_type", "end_depth")
            End Select
        End Sub

        ''' <summary>
        ''' A change to either sys_loc_code or start_depth runs the same start/end depth check, and
        ''' only after loading and only for EDGE.
        ''' </summary>
        Private Sub CheckDrillParameter_geo(sender As Object, e As DataColumnChangeEventArgs)
            If Not Me.IsLoading And IsEdge Then
                Select Case e.Column.ColumnName.ToLower
                    Case "sys_loc_code"
                        EDGE_ERR12(e, "start_depth", "End_Depth")
                    Case "start_depth"
                        EDGE_ERR12(e, "start_depth", "End_Depth")
                End Select
            End If

        End Sub


        ''' <summary>
        ''' The row's stored sys_sample_code is treated as the original code and e.ProposedValue as
        ''' the replacement. The lithology record is updated first, then dependent rows in other
        ''' tables are rewritten to the new code.
        ''' </summary>
        Private Sub CheckFieldSample_v1_before_value_change(sender As Object, e As DataColumnChangeEventArgs)
            Dim sampleCode As String
            Select Case e.Column.ColumnName.ToLower
                Case "sys_sample_code"
                    UpdateSampleLithologyRecord(e)
                    Dim nullSampleCode As Boolean = False
                    Dim OriginalSampleCode As String = String.Empty
                    If String.IsNullOrEmpty(e.Row("sys_sample_code").ToString) Then
                        nullSampleCode = True

                    Else
                        OriginalSampleCode = e.Row("sys_sample_code").ToString
                    End If
                    ' EDGE_rowID links child rows by their edgeParentRowId column. Purge rows also
                    ' receive this row's sample_date, and COC rows receive only the code.
                    sampleCode = e.Row("EDGE_rowID").ToString
                    Dim fullFilterString As String
                    If Not String.IsNullOrEmpty(sampleCode) Then
                        fullFilterString = $"{edgeParentRowId} = '{sampleCode}'"
                        ' A null sample_date becomes "", which listRowstoUpdates treats as no
                        ' date, so existing purge dates are kept.
                        listRowstoUpdates(WaterLevel_Purge, fullFilterString, e.ProposedValue.ToString, e.Row("sample_date").ToString)
                        listRowstoUpdates(sampleCOCspm, fullFilterString, e.ProposedValue.ToString, Nothing)
                    End If
                    ' Field results are matched by location and original code, with single quotes
                    ' doubled for the filter syntax. Example: location MW-1 and code O'B give
                    ' "sys_loc_code = 'MW-1' and sys_sample_code = 'O''B'".
                    fullFilterString = $"sys_loc_code = '{e.Row("sys_loc_code").ToString.Replace("'", "''")}' and sys_sample_code = '{OriginalSampleCode.Replace("'", "''")}'"
                    listRowstoUpdates(FieldResults_v1, fullFilterString, e.ProposedValue.ToString, Nothing)
                    ' Bottle rows are rewritten only when the sample already had a code.
                    If Not String.IsNullOrEmpty(OriginalSampleCode) Then
                        fullFilterString = $"EDGE_parent_rowID = '{e.Row("EDGE_rowID")}'"
                        ' When spm_sample_id is set, the filter is narrowed to that sample id as
                        ' well as the parent row.
                        If Not e.Row.IsNull("spm_sample_id") Then fullFilterString = $"{fullFilterString} And sample_id='{e.Row("spm_sample_id").ToString}'"
                        listRowstoUpdates(contractMagSPM_Bottles, fullFilterString, e.ProposedValue.ToString, Nothing)
                    End If
                Case "sample_matrix_code", "sampling_method", "start_depth", "end_depth"
                    UpdateSampleLithologyRecord(e)
            End Select
        End Sub

        ''' <summary>
        ''' Copies the field sample's code, matrix, sampling method and depths onto its matching row
        ''' in Lithology_field_geo. Nothing is copied while loading, outside EDGE, or when the
        ''' sample row lacks a location or a current code.
        ''' </summary>
        Private Sub UpdateSampleLithologyRecord(e As DataColumnChangeEventArgs)
            If Not Me.IsLoading And IsEdge Then
                ' Writing the lithology row can raise further column events. While this flag is
                ' True, any call that comes back here returns without doing anything.
                If Not updatingLithology Then
                    If Not e.Row.IsNull("sys_sample_code") AndAlso Not e.Row.IsNull("sys_loc_code") Then
                        updatingLithology = True
                        ' Takes a snapshot of all five current values, then replaces only the
                        ' changing column's value with the proposed one.
                        Dim newSampleCode As Object = e.Row("sys_sample_code")
                        Dim newSampleMatrixCode As Object = e.Row("sample_matrix_code")
                        Dim newSampleTopDepth As Object = e.Row("start_depth")
                        Dim newSampleBottomDepth As Object = e.Row("end_depth")
                        Dim newSamplingMethod As Object = e.Row("sampling_method")
                        ' Callers pass only these five columns, so the final Else stands for
                        ' start_depth.
                        If e.Column.ColumnName.ToLower.Equals("sys_sample_code") Then
                            newSampleCode = e.ProposedValue
                        ElseIf e.Column.ColumnName.ToLower.Equals("sample_matrix_code") Then
                            newSampleMatrixCode = e.ProposedValue
                        ElseIf e.Column.ColumnName.ToLower.Equals("sampling_method") Then
                            newSamplingMethod = e.ProposedValue
                        ElseIf e.Column.ColumnName.ToLower.Equals("end_depth") Then
                            newSampleBottomDepth = e.ProposedValue
                        Else
                            'start_depth
                            newSampleTopDepth = e.ProposedValue
                        End If

                        ' The cached lithology row is reused unless any of these hold: it is
                        ' missing or detached, it belongs to another table, its location differs
                        ' (case-insensitive), or its sample code differs (case-sensitive). After a
                        ' rename the cached row carries the new code, so it still matches on the
                        ' next change.
                        If currentUpdatingLithologyRow Is Nothing OrElse currentUpdatingLithologyRow.RowState = DataRowState.Detached OrElse Not currentUpdatingLithologyRow.Table.TableName.Equals(Lithology_field_geo.TableName) OrElse Not e.Row("sys_loc_code").ToString.Equals(currentUpdatingLithologyRow("sys_loc_code").ToString, StringComparison.OrdinalIgnoreCase) OrElse Not e.Row("sys_sample_code").ToString.Equals(currentUpdatingLithologyRow("sys_sample_code").ToString) Then
                            ' The lookup uses the row's current, not proposed, sample code, so the
                            ' lithology row is found under its old code before being renamed.
                            Dim filteredRows As DataRow() = Lithology_field_geo.Select("sys_loc_code = '" + e.Row("sys_loc_code").ToString.Replace("'", "''") + "' and sys_sample_code = '" + e.Row("sys_sample_code").ToString.Replace("'", "''") + "'")
                            If filteredRows.Length > 0 Then
                                ' With several matches, the last one is the row that is updated.
                                currentUpdatingLithologyRow = filteredRows(filteredRows.Length - 1)
                            Else
                                currentUpdatingLithologyRow = Nothing
                            End If
                        End If

                        If currentUpdatingLithologyRow IsNot Nothing Then
                            currentUpdatingLithologyRow("sys_sample_code") = newSampleCode
                            ' Column names differ between the tables: start_depth maps to
                            ' sample_depth and end_depth maps to sample_end_depth.
                            currentUpdatingLithologyRow("sample_depth") = newSampleTopDepth
                            currentUpdatingLithologyRow("sample_end_depth") = newSampleBottomDepth
                            currentUpdatingLithologyRow("sample_matrix_code") = newSampleMatrixCode
                            currentUpdatingLithologyRow("sampling_method") = newSamplingMethod
                        End If
                        updatingLithology = False
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets sys_sample_code on every row of the table that the filter selects, and sets
        ''' sample_date as well when a non-empty date string is given.
        ''' </summary>
        Private Sub listRowstoUpdates(tableName As DataTable, searchString As String, newSampleCode As String, Optional sampleDateString As String = Nothing)
            Dim rows = tableName.Select(searchString)
            For Each row As DataRow In rows
                row("sys_sample_code") = newSampleCode
                If Not String.IsNullOrEmpty(sampleDateString) Then row("sample_date") = sampleDateString
            Next
        End Sub

        ''' <summary>
        ''' Works only when a custom handler is attached and geoSchemaId is "EDGE_LocSampleName".
        ''' Name and location changes rebuild the sample code, and depth or recovery changes
        ''' recompute the percentage.
        ''' </summary>
        Private Sub CheckGeoSample(sender As Object, e As DataColumnChangeEventArgs)
            If Efd.CustomHandler IsNot Nothing Then
                Select Case e.Column.ColumnName.ToLower
                    Case "sample_name"
                        If geoSchemaId = "EDGE_LocSampleName" Then
                            GeoSampleCode_LocSampleName(e)
                        End If
                    Case "sys_loc_code"
                        If geoSchemaId = "EDGE_LocSampleName" Then
                            GeoSampleCode_LocSampleName(e)
                        End If
                    Case "sample_top", "sample_bottom", "recovery_length"
                        If geoSchemaId = "EDGE_LocSampleName" Then
                            CalculateRecoveryLenth(e.Row)
                        End If
                End Select
            End If

        End Sub

        Private Sub CalculateRecoveryLenth(row As DataRow)
            Dim startdepth As Decimal
            Dim enddepth As Decimal
            Dim recoveryLength As Decimal
            ' Runs only when top, bottom and recovery length are all present and parse as Decimal,
            ' and top and bottom differ; otherwise percent_recovery keeps its value.
            If Not row.IsNull("sample_top") AndAlso Decimal.TryParse(row("sample_top").ToString, startdepth) AndAlso Not row.IsNull("sample_bottom") AndAlso Decimal.TryParse(row("sample_bottom").ToString, enddepth) AndAlso Not row.IsNull("recovery_length") AndAlso Decimal.TryParse(row("recovery_length").ToString, recoveryLength) AndAlso enddepth <> startdepth Then
                ' Example: top 2, bottom 4 and recovery 1.5 give 1.5 / (4 - 2) * 100 = 75.
                row("percent_recovery") = (recoveryLength / (enddepth - startdepth)) * 100
            End If
        End Sub

        ''' <summary>
        ''' Maps defaultName through the edge_param_code remap on its param_code column.
        ''' </summary>
        Public Function GetEdgeParamCode(eddRow As DataRow, defaultName As String) As Object
            GetEdgeParamCode = GetRemapInternal("edge_param_code", "param_code", defaultName, Efd.package)
        End Function

        ''' <summary>
        ''' A change to spm_sample_id generates COC records for that sample row.
        ''' </summary>
        Private Sub COCAutoSelect(sender As Object, e As System.Data.DataColumnChangeEventArgs)
            If Efd.CustomHandler IsNot Nothing Then
                Select Case e.Column.ColumnName.ToLower
                    Case "spm_sample_id"
                        COC.COCHelpers.GenerateCOCRecordsForSample(Efd, e.Row, True)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Does nothing unless performSpmDateCheck is set. Otherwise it adds or removes the
        ''' InvalidDate error on sample_date according to CusomHandler.CustomHandler.SPMDateCheck.
        ''' </summary>
        Private Sub SPMDateCheck(dataRow As DataRow)
            If Me.performSpmDateCheck Then
                If CusomHandler.CustomHandler.SPMDateCheck(Efd, dataRow) Then
                    Me.RemoveError(dataRow, dataRow.Table.Columns("sample_date"), EddErrors.InvalidDate)
                Else
                    Me.AddError(dataRow, dataRow.Table.Columns("sample_date"), EddErrors.InvalidDate)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Sends each field-sample column change to its checks. Several columns share
        ''' FlagCommentField, UnitRequired or CheckForNST, so a rule that depends on more than one
        ''' column is checked again whenever any of those columns changes.
        ''' </summary>
        Private Sub CheckFieldSample_v1(sender As Object, e As DataColumnChangeEventArgs)

            If Efd.CustomHandler IsNot Nothing Then
                Select Case e.Column.ColumnName.ToLower
                    Case "parent_sample_code"
                        ERR21(e)
                    Case "sample_date"
                        CheckUnvalidDate(e, "sample_date")
                        CopySampler(e)
                        CopyWeatherConditions(e)
                        EDGE_FieldSampleDefault(e)
                        ' SPM date checking and reading the historical start date happen only for
                        ' EDGE.
                        If IsEdge Then
                            SPMDateCheck(e.Row)
                            GetHistroicalstartdate(e)
                        End If
                    Case "sample_type_code"
                        ERR19(e)
                        ERR21(e)
                        ' The batch rows are removed before a partner is added, so the batch rows
                        ' are rebuilt for the new type. This runs only for EDGE and only after
                        ' loading.
                        If (Me.IsEdge AndAlso Not Me.IsLoading) Then
                            RemoveBatchRows(e.Row)
                            AddFieldBatchPartner(e.Row)
                            UpdateSampleEquipment(e)
                        End If
                        FlagCommentField(e)
                    Case "sys_loc_code"
                        ERR19(e)
                        EDGE_PopulateProject(e)
                        FlagCommentField(e)
                    Case "sample_matrix_code"
                        FlagCommentField(e)
                        ' A matrix change checks both depth columns, end_depth first.
                        DepthSoilSubCheck(e, "end_depth")
                        DepthSoilSubCheck(e, "start_depth")
                    Case "start_depth", "end_depth"
                        DepthSoilSubCheck(e, e.Column.ColumnName.ToLower)
                        CheckDepthValues(e.Row)
                        UnitRequired(e.Row)
                    Case "depth_unit"
                        UnitRequired(e.Row)
                    Case "composite_yn"
                        CompositeCheck(e)
                    Case "task_code"
                        EDGE_PopulateProject(e)
                    Case "filtered_screened", "filter_type"
                        FilteredCheck(e)
                    Case "sample_start_date", "sample_end_date"
                        CompositeCheck(e)
                        CheckForNST(e, e.Column.ColumnName.ToLower)
                    Case "duration"
                        CheckForNST(e, e.Column.ColumnName.ToLower)
                    Case "comment"
                        FlagCommentField(e)
                    Case "fld_qualifier_note"
                        CheckForNST(e, e.Column.ColumnName.ToLower)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' A comment is required when any enabled option holds: sample type NST, a location code
        ''' containing NRS, or a matrix other than AIR. Each option is enabled only when its setting
        ''' is "y". Example: matrix WATER with the option "y" and an empty comment adds
        ''' CommentRequired, and entering any comment removes it.
        ''' </summary>
        Private Sub FlagCommentField(e As DataColumnChangeEventArgs)
            ' at least one is true and the boolean option exists and is true
            If ((Not e.Row.IsNull("sample_type_code") AndAlso e.Row("sample_type_code").ToString.ToUpper.Equals("NST") AndAlso sampleTypeCodeWarning.ToLower.Equals("y")) Or
                        (Not e.Row.IsNull("sys_loc_code") AndAlso e.Row("sys_loc_code").ToString.ToUpper.Contains("NRS") AndAlso sysLocCodeWarning.ToLower.Equals("y")) Or
                        (Not e.Row.IsNull("sample_matrix_code") AndAlso Not e.Row("sample_matrix_code").ToString.ToUpper.Equals("AIR") AndAlso sampleMatrixCodeWarning.ToLower.Equals("y"))) AndAlso
                    String.IsNullOrEmpty(e.Row("comment").ToString) Then
                AddError(e.Row, e.Row.Table.Columns("comment"), EddErrors.CommentRequired)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("comment"), EddErrors.CommentRequired)
            End If

            ' For an NST sample with its option on, the start and end dates, duration and
            ' qualifier note are cleared. The qualifier note's CommentRequired error is also
            ' removed.
            If Not e.Row.IsNull("sample_type_code") AndAlso e.Row("sample_type_code").ToString.ToUpper.Equals("NST") AndAlso sampleTypeCodeWarning.ToLower.Equals("y") Then
                e.Row("sample_start_date") = Nothing
                e.Row("sample_end_date") = Nothing
                e.Row("duration") = Nothing
                e.Row("fld_qualifier_note") = Nothing
                RemoveError(e.Row, e.Row.Table.Columns("fld_qualifier_note"), EddErrors.CommentRequired)
            End If
        End Sub
    End Class

