' Column-change handlers for the handler's field result, location, well, equipment, calibration
' and check tables, plus two table-level routines, each dispatching on the lowercased column name
' to checks and calculations elsewhere in the partial class. A field result edit can set off
' alkalinity, flow, drawdown, action level, stabilization and historical checks, and purge volumes
' are summed per location into the WaterLevel_Purge rows. The shared flags IsEdge and IsLoading
' keep recalculations out of bulk loads and non-EDGE sessions. ignoreFieldResultChecks is set
' while the field result handler re-assigns values itself, so those re-raised changes skip its
' checks. The calibration handlers mostly pass fixed string bounds to CheckRangeField or start a
' derived calculation when an input column changes.
Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

#Region " Global Variable "

#End Region

#Region "Field Results"
    ''' <summary>
    ''' The whole handler is skipped while ignoreFieldResultChecks is True. Column names are
    ''' lowercased before matching, so a column's case in the schema does not matter.
    ''' </summary>
    Private Sub CheckFieldResults_v1(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not ignoreFieldResultChecks Then
            Select Case e.Column.ColumnName.ToLower
                ' These three columns get only the ERR05 check, with no recalculation.
                Case "detect_flag", "qualifier", "quantitation_limit"
                    EDGE_ERR05(e)
                Case "remark"
                    EDGE_ERR00(e)
                ' A result_value change runs the ERR00 and ERR05 checks first, then the
                ' calculations that depend on the parameter in cas_rn.
                Case "result_value"

                    EDGE_ERR00(e)
                    EDGE_ERR05(e)

                    ' The IsNull guard keeps the late-bound = comparisons below from seeing
                    ' DBNull; a row with no cas_rn skips the alkalinity and flow calculations.
                    If Not e.Row.IsNull("cas_rn") Then
                        If e.Row.Item("cas_rn") = GetALKCasrn("{VOL}") _
                        OrElse e.Row.Item("cas_rn") = GetALKCasrn("{TITRATOR}") _
                        Then
                            EDGE_Alk_Calc(e)
                        End If
                    End If

                    If Not e.Row.IsNull("cas_rn") Then
                        If e.Row.Item("cas_rn") = VOL_PURGE Then
                            EDGE_Flow_Calc(e)
                        End If
                    End If
                    ' Drawdown is recalculated only in an EDGE session and never during loading.
                    ' The same gate appears under each column that feeds the calculation.
                    If IsEdge And IsLoading = False Then
                        EDGE_Drawdown_Calc(e)
                    End If

                    ' The "y" setting, in any case, chooses the advanced action level path.
                    ' Otherwise the plain ERR01 and ERR09 checks run. Null row values reach
                    ' EDGE_ActionLevel as empty strings through ToString.
                    If useAdvanceActionLevels.ToLower.Equals("y") Then
                        EDGE_ActionLevel(e, e.Row.Item("result_value").ToString, e.Row.Item("result_date").ToString, e.Row.Item("cas_rn").ToString, e.Row.Item("result_unit").ToString, e.Row.Item("qualifier").ToString, e.Column.ColumnName.ToLower, "result_date", "result_unit")

                        If IsEdge AndAlso IsLoading = False Then

                            Dim t1 As Integer = Environment.TickCount
                            Dim facilityCode As String = Nothing
                            ' A facility code is passed only when UseFacilityCode is "Y" in any
                            ' case; otherwise ApplyStabilization receives Nothing.
                            If UseFacilityCode.ToUpper = "Y" Then
                                facilityCode = Me.GetFacilityCode
                            End If
                            Dim changedRows As List(Of DataRow) = Me.ApplyStabilization(Me, e.Row, Efd, Me.primaryorsecondary, facilityCode)
                            Dim t2 As Integer = Environment.TickCount
                            ' Each row in the returned list has result_value assigned to itself,
                            ' which raises that row's column change events again. The flag keeps
                            ' this handler from re-running its own checks and stabilization for
                            ' those rows.
                            ignoreFieldResultChecks = True
                            For Each cr In changedRows
                                cr("result_value") = cr("result_value")
                            Next
                            ignoreFieldResultChecks = False
                        End If
                    Else
                        EDGE_ERR01(e)
                        EDGE_ERR09(e)
                    End If
                    ' The historical check runs on every result_value change, whichever action
                    ' level path was taken above.
                    HistoricalFieldResultCheck(e, e.Row.Item("cas_rn").ToString)

                ' Unit and matrix edits re-run action levels (or ERR01) as a value edit does, but
                ' not the ERR00/ERR05 checks or stabilization.
                Case "result_unit", "sample_matrix_code"

                    If useAdvanceActionLevels.ToLower.Equals("y") Then
                        EDGE_ActionLevel(e, e.Row.Item("result_value").ToString, e.Row.Item("result_date").ToString, e.Row.Item("cas_rn").ToString, e.Row.Item("result_unit").ToString, e.Row.Item("qualifier").ToString, e.Column.ColumnName.ToLower, "result_date", "result_unit")
                    Else
                        EDGE_ERR01(e)
                    End If


                    ' Flow is recalculated for purge rows when the unit changes, but not when the
                    ' matrix changes.
                    If e.Column.ColumnName.ToLower.Equals("result_unit") Then
                        If Not e.Row.IsNull("cas_rn") Then
                            If e.Row.Item("cas_rn") = VOL_PURGE Then
                                EDGE_Flow_Calc(e)
                            End If
                        End If
                    End If

                    If IsEdge And IsLoading = False Then
                        EDGE_Drawdown_Calc(e)
                    End If

                    ' A matrix change re-checks both depth columns, since DepthSoilSubCheck is
                    ' given each depth column in turn.
                    If e.Column.ColumnName.ToLower.Equals("sample_matrix_code") Then
                        DepthSoilSubCheck(e, "start_depth")
                        DepthSoilSubCheck(e, "end_depth")
                    End If

                Case "result_date"

                    If Not e.Row.IsNull("cas_rn") Then
                        If e.Row.Item("cas_rn") = VOL_PURGE Then
                            EDGE_Flow_Calc(e)
                        End If
                    End If

                    ' With CopyResultCheck on, the field sample's time is refreshed from the
                    ' latest result for that sample.
                    If Me.CopyResultCheck Then
                        CopyResultTime(e)
                    End If

                    If IsEdge And IsLoading = False Then
                        EDGE_Drawdown_Calc(e)
                    End If

                    CheckUnvalidDate(e, "result_date")

                ' Moving a reading to another location or parameter changes the purge totals at
                ' both the old and the new location.
                Case "sys_loc_code", "cas_rn"
                    UpdateVolumnPurgeTotal(e)

                ' A depth edit checks only the edited depth column, then re-checks that a unit is
                ' present.
                Case "start_depth", "end_depth"
                    DepthSoilSubCheck(e, e.Column.ColumnName.ToLower)
                    UnitRequired(e.Row)

                Case "depth_unit"
                    UnitRequired(e.Row)
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Asks GetMaxResultDateValue for the latest result date of this row's location and sample and
    ''' copies its first hh:mm into field_result_time of the matching FieldSample_v1 row. For a
    ''' value holding 14:35:10 the pattern yields 14:35. Quotes are doubled for the Select filter.
    ''' When no sample row matches, indexing (0) throws, and the catch only logs it.
    ''' </summary>
    Private Sub CopyResultTime(ByVal e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            Try
                Dim sys_sample_code As String = .Item("sys_sample_code").ToString.Trim
                Dim sys_loc_code As String = .Item("sys_loc_code").ToString.Trim
                Dim max_date As String = Me.GetMaxResultDateValue(String.Empty, sys_loc_code, sys_sample_code)
                If Not String.IsNullOrEmpty(max_date) Then
                    Dim pattern As String = "\d{2}:\d{2}"
                    Dim maxTime As String = System.Text.RegularExpressions.Regex.Match(max_date, pattern).Value
                    e.Row.Table.DataSet.Tables("FieldSample_v1").Select( _
                    String.Format("sys_loc_code='{0}' and sys_sample_code='{1}'", sys_loc_code.Replace("'", "''"), sys_sample_code.Replace("'", "''")))(0)("field_result_time") = maxTime
                End If
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns the row's date joined with field_result_time when both are set. When only the date
    ''' is set, it is formatted with "g" (short date and time of the current culture). When the date
    ''' is null, the empty string is returned.
    ''' </summary>
    Public Function GetFieldSampleDate(eddRow As DataRow, dateTimeField As String) As String
        Dim dateAndtime As String = String.Empty
        If Not IsDBNull(eddRow.Item(dateTimeField)) AndAlso Not IsDBNull(eddRow.Item("field_result_time")) Then
            ' Only the yyyy-MM-dd part of the date field is kept before the stored time is
            ' appended. Date.Parse throws on a time it cannot read, and the caller gets that
            ' exception.
            Dim newResultDate As Date = Date.Parse(String.Format("{0} {1}", CDate(eddRow.Item(dateTimeField)).ToString("yyyy-MM-dd"), eddRow.Item("field_result_time")))

            ' The Date is converted implicitly to a string, in the current culture's format.
            dateAndtime = newResultDate
        ElseIf Not IsDBNull(eddRow.Item(dateTimeField)) Then
            dateAndtime = eddRow.Item(dateTimeField)
            Dim dateTimeFieldValue As DateTime
            If DateTime.TryParse(dateAndtime, dateTimeFieldValue) Then
                dateAndtime = dateTimeFieldValue.ToString("g")
            End If
        End If
        Return dateAndtime
    End Function

#Region "Stabilization"
    ''' <summary>
    ''' Re-runs stabilization for one location through the library's RereshStabilization, with the
    ''' facility code chosen under the same "Y" rule as the other calls.
    ''' </summary>
    Private Sub RefreshStabilizationChecks(sys_loc_code As String)
        Dim facilityCode As String = Nothing
        If UseFacilityCode.ToUpper = "Y" Then
            facilityCode = Me.GetFacilityCode
        End If
        SyreRa.EDGE.Extra.CusomHandler.CustomHandler.RereshStabilization(Me, Me.Efd, facilityCode, sys_loc_code, Me.primaryorsecondary, False)
    End Sub
    ''' <summary>
    ''' Forwards to the library's ApplyStabilization and returns its list of rows to
    ''' CheckFieldResults_v1.
    ''' </summary>
    Private Function ApplyStabilization(handler As SyreRa.EDP.EddCustomHandler, _
                                        changeRow As DataRow, _
                                        eddFormatDefinition As SyreRa.EDP.EddFormatDefinition, _
                                        primaryOrSecondary As String, _
                                        facilityCode As String) As List(Of DataRow)
        Return SyreRa.EDGE.Extra.CusomHandler.CustomHandler.ApplyStabilization(handler, changeRow, eddFormatDefinition, primaryOrSecondary, _
        facilityCode)
    End Function

    ''' <summary>
    ''' Runs only in an EDGE session that has field results and has advanced action levels on.
    ''' </summary>
    Private Sub RefreshChecks(eddTable As SyreRa.EDP.EddTable)
        If Not Me.IsEdge Then Exit Sub
        If Me.FieldResults_v1.Rows.Count <= 0 Then Exit Sub
        If Me.useAdvanceActionLevels.ToLower.Equals("y") Then
            Dim facilityCode As String = Nothing
            If UseFacilityCode.ToUpper = "Y" Then
                facilityCode = Me.GetFacilityCode
            End If
            Dim checkedCas As New List(Of String)
            Dim frView As DataView = Me.FieldResults_v1.AsDataView
            ' Sorting by result_date descending, together with checkedCas, means stabilization is
            ' applied once per cas_rn, starting from that parameter's latest row. With three rows
            ' for one cas_rn, only the newest is passed.
            frView.Sort = "result_date DESC"
            For Each rowView As DataRowView In frView
                Dim row As DataRow = rowView.Row
                If Not row.IsNull("cas_rn") Then
                    If Not checkedCas.Contains(rowView.Item("cas_rn").ToString) Then
                        checkedCas.Add(rowView.Item("cas_rn").ToString)
                        Dim changedRows As List(Of DataRow) = SyreRa.EDGE.Extra.CusomHandler.CustomHandler.ApplyStabilization(Me, row, Me.Efd, Me.primaryorsecondary, facilityCode)
                    End If
                End If
            Next

        End If
    End Sub

#End Region
#End Region

#Region "Water Level Purge"

    ''' <summary>
    ''' Keeps purge_vol on every WaterLevel_Purge row of a location equal to the sum of numeric
    ''' result_value across that location's purge rows in this table.
    ''' </summary>
    Private Sub UpdateVolumnPurgeTotal(ByVal e As System.Data.DataColumnChangeEventArgs)
        GetCachedRemapInternal("cas_rn", "VOL_PURGE", "edge_alert_purge", Me.Efd.package)
        With e.Row
            Try
                ' While the change is made, the table's Select still sees this row as it was. So the
                ' row counts by its new values, and the location it had before the change is summed
                ' again as well: a reading moved to another location or parameter leaves that total
                ' (0 when no reading remains there).
                For Each version As DataRowVersion In {DataRowVersion.Default, DataRowVersion.Current}
                    ' A version is skipped when the row lacks it or has no location or parameter
                    ' in it.
                    If .HasVersion(version) AndAlso Not IsDBNull(.Item("sys_loc_code", version)) AndAlso Not IsDBNull(.Item("cas_rn", version)) Then
                        ' Only rows whose parameter matches purgeSchemaField, ignoring case,
                        ' affect the total.
                        If .Item("cas_rn", version).ToString.ToUpper.Equals(Me.purgeSchemaField.ToUpper) Then
                            Dim select_string As String = "sys_loc_code = '" & .Item("sys_loc_code", version).ToString.Replace("'", "''") & "' and cas_rn = '" & Me.purgeSchemaField & "'"
                            ' The changing row is left out of the Select results and added back
                            ' only when its location equals this version's location and its cas_rn
                            ' is still the purge field.
                            Dim rows As List(Of DataRow) = .Table.Select(select_string).Where(Function(r) r IsNot e.Row).ToList
                            If .Item("sys_loc_code").ToString.ToUpper.Equals(.Item("sys_loc_code", version).ToString.ToUpper) AndAlso .Item("cas_rn").ToString.ToUpper.Equals(Me.purgeSchemaField.ToUpper) Then rows.Add(e.Row)
                            Dim volume As Double = 0
                            Dim value As Double = 0
                            For Each dr As DataRow In rows
                                ' Null or non-numeric values are skipped, so readings of 1.5,
                                ' "abc" and 2 give a total of 3.5.
                                If Not dr.IsNull("result_value") AndAlso Double.TryParse(dr.Item("result_value"), value) Then
                                    volume += value
                                End If
                            Next
                            ' The total is written to every WaterLevel_Purge row at that location,
                            ' with no further filter.
                            Dim rowsToUpate As DataRow() = e.Row.Table.DataSet.Tables("WaterLevel_Purge").Select("sys_loc_code = '" & .Item("sys_loc_code", version).ToString.Replace("'", "''") & "'")
                            For Each dr As DataRow In rowsToUpate
                                dr("purge_vol") = volume

                            Next
                        End If
                    End If
                Next
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
            End Try
        End With
    End Sub


#End Region


#Region "Location_v1"
    ''' <summary>
    ''' Datum column edits get ERR27. Location type, start date and description are checked only
    ''' under the EDGE_LOCTYPEDATE location schema, in any case.
    ''' </summary>
    Private Sub CheckLocation_v1(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "datum_start_date", "datum_value", "datum_unit", "step_or_linear", "datum_collection_method_code", "datum_desc"
                ERR27(e)
            Case "loc_type", "start_date", "loc_desc"
                If Me.locationSchemaID.ToUpper = "EDGE_LOCTYPEDATE" Then
                    EDGE_LocTypeDate(e)
                End If
            Case "total_depth"
                UpdateAccumulatedSedimentMeasurementFromLocation(e)
            ' Changing a location's purge criteria re-evaluates stabilization for all of that
            ' location's readings, outside loading and only in EDGE.
            Case "alert_purge_criteria"
                If Me.IsEdge AndAlso Not Me.IsLoading Then
                    If Not e.Row.IsNull("sys_loc_code") Then
                        'Well criteria
                        RefreshStabilizationChecks(e.Row.Item("sys_loc_code").ToString)
                    End If
                End If
            Case "data_provider"

        End Select
    End Sub

    ''' <summary>
    ''' UpdateEdgeUpdateYN runs only when the proposed value differs from the current one as text.
    ''' Re-assigning the same value does not count, and DBNull and the empty string compare equal
    ''' here.
    ''' </summary>
    Private Sub CheckLocation_v1a(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not e.ProposedValue.ToString.Equals(e.Row.Item(e.Column).ToString) Then
            UpdateEdgeUpdateYN(e)
        End If
    End Sub

#End Region


#Region "LocationParameter_v1"

    ''' <summary>
    ''' A new location starts the data logger and test name setup only when equipmentActivityType is
    ''' not empty.
    ''' </summary>
    Private Sub CheckLocationParameter_v1(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "parameter_value"
                LoggerInstalledChecks(e)
            Case "sys_loc_code"
                If Me.equipmentActivityType.Length > 0 Then
                    PopulateDataLoggerInSession(e)
                    GenerateTestNameSchema(e)
                End If
        End Select
    End Sub

#End Region

#Region "Well_v1"

    ''' <summary>
    ''' Well datum columns get the same ERR27 check as location datum columns.
    ''' </summary>
    Private Sub CheckWell_v1(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        Select Case e.Column.ColumnName.ToLower
            Case "datum_start_date", "datum_value", "datum_unit", "step_or_linear", "datum_collection_method_code", "datum_desc"
                ERR27(e)

        End Select

    End Sub

#End Region

#Region "Equipment_v1"

    ''' <summary>
    ''' Every column change calls UpdateEdgeUpdateYN, with none of the value comparison used in
    ''' CheckLocation_v1a.
    ''' </summary>
    Private Sub CheckEquipment_v1(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        UpdateEdgeUpdateYN(e)

    End Sub

    Private Sub CheckEquip_Calibration(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "calibration_value"
                EDGE_CalibrationCalc(e)
        End Select
    End Sub

#End Region

#Region "AfterTASKSPMLoad"
    ''' <summary>
    ''' Each task whose task_code appears as a scheduled_task_code in TaskSPM_v1 gets ERR137 on its
    ''' task_code cell. Quotes are doubled for the Select filter.
    ''' </summary>
    Private Sub AfterTASKSPMLoad(ByVal eddTable As SyreRa.EDP.EddTable)
        For i As Integer = Me.Task_v1.Rows.Count - 1 To 0 Step -1
            If Me.TaskSPM_v1.Select(String.Format("scheduled_task_code='{0}'", Me.Task_v1.Rows(i)("task_code").ToString.Replace("'", "''"))).Length > 0 Then
                Me.AddError(Me.Task_v1.Rows(i), Me.Task_v1.Columns("task_code"), SyreRa.EDP.EddErrors.ERR137)
            End If
        Next

    End Sub
#End Region

#Region "AutoPopulateParamUnitAndParamCode"
    ''' <summary>
    ''' When param_code changes and the package has rt_facility_param_type, param_unit takes the
    ''' standard_unit of the first matching row. Equals needs the same type and value, so a case or
    ''' type difference finds no match and leaves param_unit unchanged.
    ''' </summary>
    Private Sub AutoPopulateParamUnitAndParamCode(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        With e.Row
            If e.Column.ColumnName.ToLower.Equals("param_code") AndAlso Me.Efd.package.Tables.Contains("rt_facility_param_type") Then
                For Each r In Me.Efd.package.Tables("rt_facility_param_type").Rows
                    If .Item("param_code").Equals(r("param_code")) Then
                        .Item("param_unit") = r("standard_unit")
                        Exit For
                    End If
                Next
            End If
        End With
    End Sub

#End Region

#Region "Op_CheckCal_PH"

    ''' <summary>
    ''' The cell constant must lie between 4.5 and 5.5. Bounds are passed as strings.
    ''' </summary>
    Private Sub CheckYSIPreTripCalib_SpCond(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "cell_constant"
                CheckRangeField(e, "cell_constant", "4.5", "5.5")
        End Select
    End Sub

    ''' <summary>
    ''' A temperature edit recalculates the ORP calibration outside loading. The offset must lie
    ''' between -100 and 100.
    ''' </summary>
    Private Sub CheckYSIPreTripCalib_ORP(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "temp"
                If Not Me.IsLoading Then
                    GetCalibrationORP(e)
                End If
            Case "orp_offset"
                CheckRangeField(e, "orp_offset", "-100", "100")
        End Select
    End Sub

    ''' <summary>
    ''' The span must lie between 165 and 180. A temperature edit recalculates the pH calibration
    ''' outside loading.
    ''' </summary>
    Private Sub CheckYSIPreTripCalib_PH(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower

            Case "temp"
                If Not Me.IsLoading Then
                    GetCalibrationPH(e)
                End If

            Case "span"
                CheckRangeField(e, "span", "165", "180")

            ' An mV edit recalculates the span outside loading, then checks mV against the window
            ' for buffer_ph: 4 gives 127 to 227, 7 gives -50 to 50 and 10 gives -227 to -127. Any
            ' other buffer, or none, gets no range check.
            Case "mv"
                If Not Me.IsLoading Then
                    GetCalibrationSpanPH(e)
                End If

                Dim buffer As Object
                buffer = e.Row.Item("buffer_ph")
                ' A null buffer becomes String.Empty so the comparisons below never see DBNull.
                If IsDBNull(buffer) Then buffer = String.Empty

                If buffer = "4" Then
                    CheckRangeField(e, "mv", "127", "227")
                ElseIf buffer = "7" Then
                    CheckRangeField(e, "mv", "-50", "50")
                ElseIf buffer = "10" Then
                    CheckRangeField(e, "mv", "-227", "-127")
                End If

        End Select

    End Sub

    Private Sub CheckYSIPreTripCalib_DO(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "docharge"
                CheckRangeField(e, "docharge", "25", "75")
            Case "dogain"
                CheckRangeField(e, "dogain", "0.7", "1.5")
        End Select
    End Sub

    ''' <summary>
    ''' ysi_temp must lie within 1.5 of nist_temp, so a NIST reading of 20.0 allows 18.5 to 21.5.
    ''' Either column's edit checks ysi_temp. Nothing is checked when nist_temp is null or not a
    ''' number.
    ''' </summary>
    Private Sub CheckYSIPreTripCalib_Temp(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        Dim nistTempDblValue As Double = 0.0
        Dim minYSI As Double = 0.0
        Dim maxYSI As Double = 0.0

        If e.Row.Item("nist_temp") IsNot DBNull.Value Then
            Dim nistTemp As String = e.Row.Item("nist_temp")
            Dim decVal As Decimal = nistTempDblValue
            If Decimal.TryParse(nistTemp, decVal) Then
                nistTempDblValue = Convert.ToDouble(decVal)
                minYSI = nistTempDblValue - 1.5
                maxYSI = nistTempDblValue + 1.5

                Select Case e.Column.ColumnName.ToLower

                    Case "ysi_temp", "nist_temp"
                        CheckRangeField(e, "ysi_temp", minYSI.ToString, maxYSI.ToString)

                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' The row's Field value picks the calculation. pH and ORP recalculate on temperature, and only
    ''' pH on buffer. The pass check runs for pH, ORP and sp cond on reading or standard edits,
    ''' outside loading, and only once a reading is present.
    ''' </summary>
    Private Sub CheckOp_Check_PH_ORP_COND(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "temp"
                If e.Row.Item("Field").ToString.ToLower = "ph" Then
                    If Not Me.IsLoading Then
                        ' The pass check follows GetOpPH so it sees whatever values that call has
                        ' just written.
                        GetOpPH(e)
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "ph", "reading", "standard")
                        End If
                    End If
                End If
                If e.Row.Item("Field").ToString.ToLower = "orp" Then
                    If Not Me.IsLoading Then
                        GetOpORP(e)
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "orp", "reading", "standard")
                        End If
                    End If
                End If

            Case "buffer"
                If e.Row.Item("Field").ToString.ToLower = "ph" Then
                    If Not Me.IsLoading Then
                        GetOpPH(e)
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "ph", "reading", "standard")
                        End If
                    End If
                End If
            Case "reading"
                If e.Row.Item("Field").ToString.ToLower = "ph" Then
                    If Not Me.IsLoading Then
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "ph", "reading", "standard")
                        End If
                    End If
                End If
                If e.Row.Item("Field").ToString.ToLower = "orp" Then
                    If Not Me.IsLoading Then
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "orp", "reading", "standard")
                        End If
                    End If
                End If
                If e.Row.Item("Field").ToString.ToLower = "sp cond" Then
                    If Not Me.IsLoading Then
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "sp cond", "reading", "standard")
                        End If
                    End If
                End If
            Case "standard"
                If e.Row.Item("Field").ToString.ToLower = "ph" Then
                    If Not Me.IsLoading Then
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "ph", "reading", "standard")
                        End If
                    End If
                End If
                If e.Row.Item("Field").ToString.ToLower = "orp" Then
                    If Not Me.IsLoading Then
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "orp", "reading", "standard")
                        End If
                    End If
                End If
                If e.Row.Item("Field").ToString.ToLower = "sp cond" Then
                    If Not Me.IsLoading Then
                        If (Not e.Row.Item("reading").ToString.Length = 0) Then
                            GetOpRangePercentPass(e, "sp cond", "reading", "standard")
                        End If
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' The DO calculation runs only outside loading. The saturation pass check here runs even
    ''' during loading, once a saturation value is present.
    ''' </summary>
    Private Sub CheckOp_Check_DO(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            Case "temp"

                If Not Me.IsLoading Then
                    GetOpDO(e)
                End If

                If (Not e.Row.Item("saturation_value").ToString.Length = 0) Then
                    GetOpRangePercentPass(e, "do", "Saturation_Value", "Known_Saturation")
                End If

            Case "atmos_pressure"

                If Not Me.IsLoading Then
                    GetOpDO(e)
                End If

                If (Not e.Row.Item("saturation_value").ToString.Length = 0) Then
                    GetOpRangePercentPass(e, "do", "Saturation_Value", "Known_Saturation")
                End If

            Case "saturation_value"

                If (Not e.Row.Item("saturation_value").ToString.Length = 0) Then
                    GetOpRangePercentPass(e, "do", "Saturation_Value", "Known_Saturation")
                End If

        End Select

    End Sub

#End Region


End Class
