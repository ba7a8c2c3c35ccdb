' Validates and fills in fields of EDGE field-data rows. Each routine works on one row, mostly one
' passed through DataColumnChangeEventArgs, and reads lookup tables held by the handler: Efd's
' tables, Location_v1 and EDGE_Historical. Checks report through AddError and RemoveError with a
' column and an EddErrors code; once past its guards, a check either adds or removes its code, so
' re-running it after an edit leaves the flag matching the current values. Fill-in routines write
' units, drill event, project details, water-level elevations and historical ranges, some only
' where the target is null. Most routines exit early unless IsEdge is set, and the hydraulic
' gradient may recurse over the other members of a well's group.
Imports System.Data.SqlClient
Imports SyreRa.Common
Imports SyreRa.EDP

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Computes TOC water-level elevation minus BOC elevation for a hydraulic_containment member
    ''' and flags error 109 when the result is below the distance stored in the member's remark. The
    ''' BOC is the group's report_order 1 member, matched by the nearest measurement date in the
    ''' same table as row.
    ''' </summary>
    Private Sub CalculateHydraulicGradient(ByVal row As DataRow)
        ' A Decimal initialised to Nothing is 0. If the package has no rt_group_member table, both
        ' elevations and this distance stay 0, so the row ends with gradient 0 and no 109 error.
        Dim MWDistance As Decimal = Nothing

        Dim TOCWLElevation As Double = 0.0
        Dim BOCWLElevation As Double = 0.0
        Dim TOC_DRY As Boolean = False
        Dim BOC_DRY As Boolean = False
        Dim Is_Lowest As Boolean = False
        Dim TOC_LOC As String = ""
        Dim NotCalcWD As Boolean = False
        If Efd.package.Tables.Contains("rt_group_member") Then
            'check whether TOC is the lowest in the group
            If Not row.IsNull("sys_loc_code") Then TOC_LOC = row("sys_loc_code")
            ' Only the first matching member row is used, even if the location belongs to several
            ' groups.
            Dim toc_rows() As DataRow = Efd.package.Tables("rt_group_member").Select(String.Format("member_code='{0}' AND member_type='hydraulic_containment'", TOC_LOC.Replace("'", "''")))
            If toc_rows.Length = 0 Then
                'bad config, no value is saved
                row("hydraulic_gradient") = DBNull.Value
                ' Marks the pair as unresolved, so the final step only clears error 109.
                NotCalcWD = True
            Else
                ' report_order is compared with the string "1"; a null order counts as not lowest.
                Is_Lowest = IIf(toc_rows(0).IsNull("report_order"), False, toc_rows(0)("report_order") = "1")
            End If

            'if TOC is the lowest, run the calc again for other wells
            If Is_Lowest Then
                ' The report_order 1 well is the BOC of every other member, so a change to it is
                ' pushed to each member's row nearest this date instead of computing a gradient
                ' for itself.
                Dim mDate As Date = GetDate(row, "measurement_date")
                Dim sGroup As String = IIf(toc_rows(0).IsNull("group_code"), "", toc_rows(0)("group_code"))
                Dim allWellRows() As DataRow = Efd.package.Tables("rt_group_member").Select(String.Format("group_code='{0}' AND NOT (report_order = 1)", sGroup.Replace("'", "''")))
                For Each wellRow As DataRow In allWellRows
                    Dim Filter As String = "sys_loc_code = '" & IIf(wellRow.IsNull("member_code"), "", wellRow("member_code")).ToString.Replace("'", "''") & "'"
                    Dim dateRows() As DataRow = row.Table.Select(Filter, "measurement_date DESC")
                    ' A negative index means no row of that location was found for the date with
                    ' the one-day span passed in, and that member is skipped.
                    Dim searchIndex As Integer = GetNearestDateRowIndex(dateRows, "measurement_date", mDate, New TimeSpan(1, 0, 0, 0), True)
                    If searchIndex >= 0 Then
                        Call Me.CalculateHydraulicGradient(dateRows(searchIndex))
                    End If
                Next
                ' Leaves this row's own gradient and 109 error untouched.
                Exit Sub
            End If

            If toc_rows.Length > 0 Then
                ' Dry is only "Y" in any case; a dry TOC skips the whole BOC lookup.
                TOC_DRY = Not row.IsNull("dry_indicator_yn") AndAlso row("dry_indicator_yn").ToString.ToUpper.Equals("Y")
                If Not TOC_DRY Then
                    TOCWLElevation = IIf(row.IsNull("water_level_elev"), 0, row("water_level_elev"))
                    ' remark must hold a value convertible to Decimal; null gives a minimum
                    ' distance of 0.
                    MWDistance = IIf(toc_rows(0).IsNull("remark"), 0, toc_rows(0)("remark"))
                    Dim BOC_LOC As String = IIf(toc_rows(0).IsNull("group_code"), "", toc_rows(0)("group_code"))
                    ' The BOC is found through the TOC member's group_code, not its own location.
                    Dim boc_rows() As DataRow = Efd.package.Tables("rt_group_member").Select(String.Format("group_code='{0}' AND report_order=1", BOC_LOC.Replace("'", "''")))
                    If boc_rows.Length > 0 Then
                        Dim mDate As Date = GetDate(row, "measurement_date")
                        Dim BOC_WL_LOC As String = IIf(boc_rows(0).IsNull("member_code"), "", boc_rows(0)("member_code"))
                        Dim wl_rows() As DataRow = row.Table.Select("sys_loc_code='" & BOC_WL_LOC.Replace("'", "''") & "'", "measurement_date DESC")
                        If wl_rows.Length > 0 Then
                            Dim searchIndex As Integer = GetNearestDateRowIndex(wl_rows, "measurement_date", mDate, New TimeSpan(1, 0, 0, 0), True)
                            If searchIndex >= 0 Then
                                'check the depth, if no depth or depth is too big, find elevation of botton of screen interval.
                                Dim boc_row As DataRow = wl_rows(searchIndex)
                                BOC_DRY = Not boc_row.IsNull("dry_indicator_yn") AndAlso boc_row("dry_indicator_yn").ToString.ToUpper.Equals("Y")
                                ' A wet BOC uses its water_level_elev, with null read as 0; a dry
                                ' one is estimated from its location's reference elevation.
                                If BOC_DRY Then
                                    Dim well_MW As Double = IIf(boc_row.IsNull("measured_depth_of_well"), 0, boc_row("measured_depth_of_well"))
                                    Dim location_rows() As DataRow = Me.Location_v1.Select(String.Format("sys_loc_code = '{0}'", BOC_WL_LOC.Replace("'", "''")))
                                    If location_rows.Length = 0 Then
                                        NotCalcWD = True
                                    Else
                                        Dim location_row As DataRow = location_rows(0)
                                        Dim well_BOS As Double = IIf(location_row.IsNull("depth_to_bottom_of_screen"), 0, location_row("depth_to_bottom_of_screen"))
                                        Dim well_elev As Double = IIf(location_row.IsNull("RefElev"), 0, location_row("RefElev"))
                                        ' With RefElev 100, measured depth 20 and bottom of screen
                                        ' 25 the BOC is 80; with measured depth 30 the screen
                                        ' bottom wins and gives 75; with only a measured depth of
                                        ' 20 it is 80.
                                        If well_MW > 0 AndAlso well_MW < well_BOS Then
                                            BOCWLElevation = well_elev - well_MW
                                        ElseIf well_BOS > 0 Then
                                            BOCWLElevation = well_elev - well_BOS
                                        ElseIf well_MW > 0 Then
                                            BOCWLElevation = well_elev - well_MW
                                        Else
                                            ' Neither depth is positive, so no BOC elevation can
                                            ' be formed.
                                            NotCalcWD = True
                                        End If
                                    End If
                                Else
                                    'if the well is not dry take that WL value
                                    BOCWLElevation = IIf(boc_row.IsNull("water_level_elev"), 0, boc_row("water_level_elev"))
                                End If
                            Else
                                NotCalcWD = True
                            End If
                        Else
                            NotCalcWD = True
                        End If
                    Else
                        NotCalcWD = True
                    End If
                End If
            End If

        End If

        ' A gradient is skipped when the pair could not be resolved or the top well is dry. In that
        ' case only the 109 error is cleared, and any gradient stored earlier stays on the row.
        If NotCalcWD OrElse TOC_DRY Then
            RemoveError(row, row.Table.Columns("hydraulic_gradient"), EddErrors.HydraulicGradientError_109)
        Else
            ' For example TOC 102.5 and BOC 100.0 give 2.5; with a remark of 3 that is below the
            ' distance and error 109 is added.
            Dim grad As Decimal = TOCWLElevation - BOCWLElevation
            If grad < MWDistance Then
                AddError(row, row.Table.Columns("hydraulic_gradient"), EddErrors.HydraulicGradientError_109)
            Else
                RemoveError(row, row.Table.Columns("hydraulic_gradient"), EddErrors.HydraulicGradientError_109)
            End If
            ' Math.Round on a Decimal with 3 places rounds halves to even, so 2.0005 is stored as
            ' 2.000.
            row("hydraulic_gradient") = Math.Round(grad, 3)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes water_level_elev from the header reference elevation and the water-level depth
    ''' unless loading, not EDGE, or calculateWLElev is "N".
    ''' </summary>
    Private Sub ERR03(ByVal e As System.Data.DataColumnChangeEventArgs)
        If (Me.IsLoading OrElse (Not Me.IsEdge)) OrElse calculateWLElev.ToUpper = "N" Then
            Exit Sub
        End If
        Dim row As DataRow = e.Row
        Dim headerRefElev As Decimal
        Dim wDepth As Decimal
        ' Both values must be non-empty and parse as Decimal in the current culture; otherwise the
        ' elevation is either cleared or left alone.
        If row.Item("water_level_depth").ToString.Length > 0 AndAlso row.Item("historical_reference_elev").ToString.Length > 0 AndAlso Decimal.TryParse(row.Item("historical_reference_elev").ToString, headerRefElev) AndAlso Decimal.TryParse(row.Item("water_level_depth").ToString, wDepth) Then
            ' In elevation mode the depth is added: reference 100 and depth 12.5 give 112.5; any
            ' other mode subtracts and gives 87.5.
            If row.Item("dip_or_elevation").ToString.ToLower = "elevation" Then
                row.Item("water_level_elev") = headerRefElev + wDepth
            Else
                row.Item("water_level_elev") = headerRefElev - wDepth
            End If
        ElseIf waterLevelElevationClear Then
            row.Item("water_level_elev") = DBNull.Value
        End If
        row = Nothing
    End Sub

    ''' <summary>
    ''' Fills a missing historical_reference_elev from the location's RefElev so the elevation
    ''' calculation has a reference; errors are logged, not thrown.
    ''' </summary>
    Private Sub EDGE_ERR06(ByVal e As DataColumnChangeEventArgs)
        Try
            Dim row As DataRow = e.Row
            If (Me.IsEdge AndAlso row.IsNull("historical_reference_elev") AndAlso calculateWLElev.ToUpper <> "N") Then
                Dim lRow() As DataRow = Me.Location_v1.Select(String.Format("sys_loc_code='{0}'", row.Item("sys_loc_code").ToString.Replace("'", "''")))
                If lRow.Length > 0 Then
                    ' A null RefElev is copied as well, leaving the column null.
                    row.Item("historical_reference_elev") = lRow(0).Item("RefElev")
                End If
            End If
            row = Nothing
        Catch err As Exception
            _Log.Error(err.Message, err)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites measurement_time through ConvertToTime while editing EDGE data; errors are logged.
    ''' </summary>
    Private Sub EDGE_GetTime(ByVal e As DataColumnChangeEventArgs)
        If (Not Me.IsEdge) Or (Me.IsLoading) Then
            Exit Sub
        End If
        'handle time to remove seconds
        Try
            Dim row As DataRow = e.Row
            Dim time As String = String.Empty
            If (Me.IsEdge AndAlso Not row.IsNull("measurement_time")) Then
                ' Values of three characters or fewer are left as typed.
                If (row.Item("measurement_time").ToString.Length > 3) Then
                    time = row.Item("measurement_time").ToString
                    row.Item("measurement_time") = Me.ConvertToTime(time).ToString
                End If
            End If
            row = Nothing
        Catch err As Exception
            _Log.Error(err.Message, err)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults a null depth_unit to the facility's default_length_unit.
    ''' </summary>
    Private Sub EDGE_FieldSampleDefault(ByVal e As DataColumnChangeEventArgs)
        Dim Record As DataRow = e.Row
        If Me.IsEdge Then
            Dim UseFieldSampleCode As String = String.Empty
            Dim UseFieldSampleName As String = String.Empty
            Dim sampleLocCode As String = String.Empty
            Dim DepthDefaultLengthUnit As String = String.Empty
            Dim DiamDefaultLengthUnit As String = String.Empty

            If Efd.Tables.Contains("facility_readonly") Then
                Dim dtRow As DataRow
                Dim facility() As DataRow = Efd.Tables("facility_readonly").Select()
                For Each dtRow In facility
                    ' Rows whose first column starts with the first element of
                    ' Efd.CommentIndicator are skipped, and the last remaining row wins.
                    If Mid(dtRow(0).ToString, 1, 1) <> Efd.CommentIndicator(0) Then
                        DepthDefaultLengthUnit = dtRow.Item("default_length_unit").ToString
                    End If
                Next
                ' With no usable facility row the unit written is an empty string, not null.
                If Record.IsNull("depth_unit") Then Record.Item("depth_unit") = DepthDefaultLengthUnit
            End If

        End If
        Record = Nothing
    End Sub

    ''' <summary>
    ''' Sets drill_event to INITIAL only when it is null, so an entered value is kept.
    ''' </summary>
    Private Sub EDGE_PopulateDrillEvent(ByVal e As DataColumnChangeEventArgs)
        Dim DrillEventCode As String = "INITIAL"
        Dim Record As DataRow = e.Row
        If Record.IsNull("drill_event") Then Record.Item("drill_event") = DrillEventCode
        Record = Nothing
    End Sub

    ''' <summary>
    ''' Copies the task's parent task code, contact and description onto the row's location in Efd's
    ''' Location_v1 table.
    ''' </summary>
    Private Sub EDGE_PopulateProject(ByVal e As DataColumnChangeEventArgs)
        Dim taskcode As String = String.Empty
        Dim locationCode As String = String.Empty
        Dim ParentTaskcode As String = String.Empty
        Dim ProjectDesc As String = String.Empty
        Dim ProjectContact As String = String.Empty
        Dim Record As DataRow = e.Row

        If Not Record.IsNull("task_code") Then taskcode = Record.Item("task_code").ToString
        If Not Record.IsNull("sys_loc_code") Then locationCode = Record.Item("sys_loc_code").ToString

        If Efd.Tables.Contains("Task_v1") Then
            Dim taskArray() As DataRow
            ' A null task_code searches for an empty code; only the first match is used.
            taskArray = Efd.Tables("Task_v1").Select(String.Format("task_code ='{0}' ", taskcode.Replace("'", "''")))
            If taskArray.Length > 0 Then
                If Not taskArray(0).IsNull("parent_task_code") Then ParentTaskcode = taskArray(0).Item("parent_task_code")
                If Not taskArray(0).IsNull("contact") Then ProjectContact = taskArray(0).Item("contact")
                If Not taskArray(0).IsNull("project_desc") Then ProjectDesc = taskArray(0).Item("project_desc")
            End If
        End If

        Dim locations() As DataRow
        locations = Efd.Tables("Location_v1").Select(String.Format("sys_loc_code ='{0}' ", locationCode.Replace("'", "''")))
        If locations.Length > 0 Then
            ' When no task is found or Task_v1 is absent, these three location fields are set to
            ' empty strings, replacing earlier values.
            locations(0).Item("project") = ParentTaskcode
            locations(0).Item("project_contact") = ProjectContact
            locations(0).Item("project_desc") = ProjectDesc
        End If

        Record = Nothing
    End Sub

    ''' <summary>
    ''' Reads the facility defaults and fills unit columns of the row that are null, also storing
    ''' use_facility_code on the handler.
    ''' </summary>
    Private Sub EDGE_Updatevolpurgecalc(ByVal e As DataColumnChangeEventArgs)
        Dim Record As DataRow = e.Row
        If Me.IsEdge Then
            Dim sampleLocCode As String = String.Empty
            Dim UseFieldSampleCode As String = String.Empty
            Dim DiamDefaultLengthUnit As String = String.Empty
            Dim DepthDefaultLengthUnit As String = String.Empty
            Dim VolDefaultVolUnit As String = String.Empty

            If Efd.Tables.Contains("facility_readonly") Then
                Dim dtRow As DataRow
                Dim facility() As DataRow = Efd.Tables("facility_readonly").Select()
                For Each dtRow In facility
                    ' Each default keeps the last non-null value among non-comment rows, so
                    ' different rows may supply different columns.
                    If Mid(dtRow(0), 1, 1) <> Efd.CommentIndicator(0) Then
                        If Not dtRow.IsNull("use_facility_code") Then UseFieldSampleCode = dtRow.Item("use_facility_code").ToString
                        If Not dtRow.IsNull("default_diam_unit") Then DiamDefaultLengthUnit = dtRow.Item("default_diam_unit").ToString
                        If Not dtRow.IsNull("default_length_unit") Then DepthDefaultLengthUnit = dtRow.Item("default_length_unit").ToString
                        If Not dtRow.IsNull("default_vol_unit") Then VolDefaultVolUnit = dtRow.Item("default_vol_unit").ToString
                    End If
                Next
                If (UseFieldSampleCode.Length > 0) Then
                    ' UseFacilityCode is only replaced when a non-empty code was read.
                    UseFacilityCode = UseFieldSampleCode
                End If
                ' A unit is filled only when the row's value is null and the default is non-empty;
                ' purge and sample volume share default_vol_unit, and diameter and tubing diameter
                ' share default_diam_unit.
                If Record.IsNull("depth_unit") AndAlso Not String.IsNullOrEmpty(DepthDefaultLengthUnit) Then Record.Item("depth_unit") = DepthDefaultLengthUnit
                If Record.IsNull("diameter_unit") AndAlso Not String.IsNullOrEmpty(DiamDefaultLengthUnit) Then Record.Item("diameter_unit") = DiamDefaultLengthUnit
                If Record.IsNull("purge_vol_unit") AndAlso Not String.IsNullOrEmpty(VolDefaultVolUnit) Then Record.Item("purge_vol_unit") = VolDefaultVolUnit
                If Record.IsNull("vol_unit") AndAlso Not String.IsNullOrEmpty(VolDefaultVolUnit) Then Record.Item("vol_unit") = VolDefaultVolUnit
                If Record.IsNull("tubing_diam_unit") AndAlso Not String.IsNullOrEmpty(DiamDefaultLengthUnit) Then Record.Item("tubing_diam_unit") = DiamDefaultLengthUnit
            End If
        End If
        Record = Nothing
    End Sub

    ''' <summary>
    ''' Warns with code 63 when the water-level depth is deeper than the well's screen bottom
    ''' adjusted from the surface to the datum, or to the reference elevation when no datum exists.
    ''' </summary>
    Private Sub WaterLevelScreenDepthCheck(ByVal e As DataColumnChangeEventArgs)
        If (Not Me.IsEdge) OrElse (Me.EDGE_Historical Is Nothing) Then
            Exit Sub
        End If

        ' Column names are kept in Static locals, so they are initialised once for the handler
        ' instance and shared by later calls.
        Static wellSurfElev As String = "surf_elev"
        Static locDatumElev As String = "datum_value"
        Static locRefElev As String = "RefElev"
        Static locScreenBottom As String = "depth_to_bottom_of_screen"
        Static groundWL As String = "water_level_depth"
        Static locCodeCol As String = "sys_loc_code"

        Dim thisWaterLevelToBig As Boolean = False
        Dim groundWaterLevel As Double
        Dim locScreenBottomElev As Double
        Dim siteDatumElev As Double
        Dim wellSurfaceElev As Double
        Dim locRefElevTemp As Double

        If Not Location_v1 Is Nothing Then
            If Not e.Row.IsNull(locCodeCol) AndAlso Not e.Row.IsNull(groundWL) Then
                If Double.TryParse(e.Row(groundWL), groundWaterLevel) Then
                    Dim thisLoc As DataRow() = Location_v1.Select(String.Format("{0}='{1}'", locCodeCol, e.Row(locCodeCol).ToString.Replace("'", "''")))
                    ' The screen bottom and surface elevation of the first location match must
                    ' both be present and numeric, or no warning is raised.
                    If thisLoc.Length > 0 AndAlso Not thisLoc(0).IsNull(locScreenBottom) AndAlso Double.TryParse(thisLoc(0).Item(locScreenBottom), locScreenBottomElev) AndAlso Not thisLoc(0).IsNull(wellSurfElev) AndAlso Double.TryParse(thisLoc(0).Item(wellSurfElev), wellSurfaceElev) Then
                        If Not thisLoc(0).IsNull(locDatumElev) AndAlso Double.TryParse(thisLoc(0).Item(locDatumElev), siteDatumElev) Then
                            ' Screen bottom 25, datum 102 and surface 100 give a limit of 27, so a
                            ' depth of 30 is flagged and 27 is not.
                            thisWaterLevelToBig = groundWaterLevel > (Math.Abs(locScreenBottomElev) + (siteDatumElev - wellSurfaceElev))
                        ElseIf Not thisLoc(0).IsNull(locRefElev) AndAlso Double.TryParse(thisLoc(0).Item(locRefElev), locRefElevTemp) Then
                            thisWaterLevelToBig = groundWaterLevel > (Math.Abs(locScreenBottomElev) + (locRefElevTemp - wellSurfaceElev))
                        End If
                    End If
                End If
            End If
        End If

        ' Any failed lookup or parse leaves the flag false, which removes an earlier warning.
        If thisWaterLevelToBig Then
            Me.AddError(e.Row, e.Row.Table.Columns(groundWL), EddErrors.CalculatedWLWarning_63)
        Else
            Me.RemoveError(e.Row, e.Row.Table.Columns(groundWL), EddErrors.CalculatedWLWarning_63)
        End If
    End Sub

    ''' <summary>
    ''' Flags error 13 when water_level_depth falls outside the location's WL_RANGE, where value is
    ''' the maximum and value_min the minimum.
    ''' </summary>
    Private Sub HistoricalWaterLevelCheck(ByVal e As DataColumnChangeEventArgs)
        If (Not Me.IsEdge) OrElse Me.EDGE_Historical Is Nothing Then
            Exit Sub
        End If
        Try

            Dim valueColumn As String = "value"
            Dim valueMinColumn As String = "value_min"
            Dim wlColumn As String = "water_level_depth"
            Dim errorCondition As Boolean = False
            Dim historicalValue, historicalMin, formValue As Double
            If Not e.Row.IsNull(wlColumn) AndAlso Double.TryParse(e.Row.Item(wlColumn), formValue) Then
                ' Only the first WL_RANGE row for the location is used; with none, or non-numeric
                ' bounds, the error is removed.
                Dim locWaterRange() As DataRow = Me.EDGE_Historical.Select(String.Format("sys_loc_code='{0}' and value_group = '{1}'", e.Row.Item("sys_loc_code").ToString.Replace("'", "''"), "WL_RANGE"))
                If locWaterRange.Length > 0 AndAlso Not locWaterRange(0).IsNull(valueColumn) AndAlso Double.TryParse(locWaterRange(0).Item(valueColumn), historicalValue) AndAlso Not locWaterRange(0).IsNull(valueMinColumn) AndAlso Double.TryParse(locWaterRange(0).Item(valueMinColumn), historicalMin) Then
                    ' Comparisons are strict: with range 10 to 15, both 10 and 15 pass and 16 is
                    ' flagged.
                    errorCondition = ((formValue > historicalValue) OrElse (formValue < historicalMin))
                End If
            End If
            If errorCondition Then
                Me.AddError(e.Row, e.Row.Table.Columns(wlColumn), EddErrors.ValueOutsideOfRange_13)
            Else
                Me.RemoveError(e.Row, e.Row.Table.Columns(wlColumn), EddErrors.ValueOutsideOfRange_13)
            End If
        Catch err As Exception
            _Log.Error(err.Message, err)
        End Try
    End Sub

    ''' <summary>
    ''' valueColumn is matched against value_parameter in the historical table; every matching row
    ''' contributes to the range, unlike the single-row range checks.
    ''' </summary>
    Private Sub HistoricalFieldResultCheck(ByVal e As DataColumnChangeEventArgs, ByVal valueColumn As String)
        If (Not Me.IsEdge) OrElse Me.EDGE_Historical Is Nothing OrElse String.IsNullOrEmpty(valueColumn) Then
            Exit Sub
        End If
        Try
            Dim errorCondition As Boolean = False
            Dim formValue As Double
            If Not String.IsNullOrEmpty(e.Row.Item("result_value").ToString) AndAlso Double.TryParse(e.Row.Item("result_value"), formValue) Then
                Dim locFieldResultRange() As DataRow = Me.EDGE_Historical.Select(String.Format("sys_loc_code='{0}' and value_parameter = '{1}'", e.Row.Item("sys_loc_code").ToString.Replace("'", "''"), valueColumn))
                ' With no history for the parameter, errorCondition stays false and the error is
                ' removed.
                If locFieldResultRange.Count > 0 Then
                    ' For example, history 6.8 and 7.2 give the range 6.8–7.2, so 7.5 is flagged.
                    Dim historicalMin As Double = Double.MaxValue
                    Dim historicalMax As Double = Double.MinValue
                    ' Cycles thru the all the values and returns the max and min if the max and min are the same we will still
                    ' use the show the error because there is probably a rounding difference.
                    GetMinMaxFieldResult(locFieldResultRange, historicalMin, historicalMax)
                    errorCondition = ((formValue > historicalMax) OrElse (formValue < historicalMin))
                End If
            End If
            If errorCondition Then
                Me.AddError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ValueOutsideOfRange_13)
            Else
                Me.RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.ValueOutsideOfRange_13)
            End If
        Catch err As Exception
            _Log.Error(err.Message, err)
        End Try
    End Sub

    ''' <summary>
    ''' Widens the bounds passed in by reference with the fourth column of each row; callers start
    ''' them at Double.MaxValue and Double.MinValue so the first row sets both.
    ''' </summary>
    Private Sub GetMinMaxFieldResult(ByVal rows() As DataRow, ByRef lowerRange As Double, ByRef upperRange As Double)
        Dim value As Double = 0.0
        For Each row As DataRow In rows
            value = 0
            ' A null or non-numeric value counts as 0: values 6.8, empty and 7.2 give the range 0
            ' to 7.2.
            Double.TryParse(row.Item(3).ToString, value)
            If (value < lowerRange) Then
                lowerRange = value
            End If
            If (value > upperRange) Then
                upperRange = value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies the same strict range check as the water-level check to lnapl_depth, using the
    ''' location's LNAPL_RANGE row.
    ''' </summary>
    Private Sub HistoricalLNAPLCheck(ByVal e As DataColumnChangeEventArgs)
        If (Not Me.IsEdge) OrElse Me.EDGE_Historical Is Nothing Then
            Exit Sub
        End If
        Try

            Dim valueColumn As String = "value"
            Dim valueMinColumn As String = "value_min"
            Dim wlColumn As String = "lnapl_depth"
            Dim errorCondition As Boolean = False
            Dim historicalValue, historicalMin, formValue As Double
            If Not e.Row.IsNull(wlColumn) AndAlso Double.TryParse(e.Row.Item(wlColumn), formValue) Then
                ' Only the first LNAPL_RANGE row counts; a missing or non-numeric bound removes
                ' the error.
                Dim locWaterRange() As DataRow = Me.EDGE_Historical.Select(String.Format("sys_loc_code='{0}' and value_group = '{1}'", e.Row.Item("sys_loc_code").ToString.Replace("'", "''"), "LNAPL_RANGE"))
                If locWaterRange.Length > 0 AndAlso Not locWaterRange(0).IsNull(valueColumn) AndAlso Double.TryParse(locWaterRange(0).Item(valueColumn), historicalValue) AndAlso Not locWaterRange(0).IsNull(valueMinColumn) AndAlso Double.TryParse(locWaterRange(0).Item(valueMinColumn), historicalMin) Then
                    errorCondition = ((formValue > historicalValue) OrElse (formValue < historicalMin))
                End If
            End If
            If errorCondition Then
                Me.AddError(e.Row, e.Row.Table.Columns(wlColumn), EddErrors.ValueOutsideOfRange_13)
            Else
                Me.RemoveError(e.Row, e.Row.Table.Columns(wlColumn), EddErrors.ValueOutsideOfRange_13)
            End If
        Catch err As Exception
            _Log.Error(err.Message, err)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the WL_RANGE bounds as display text "min - max" into historical_range; with no
    ''' complete range the column keeps its previous value.
    ''' </summary>
    Private Sub GetHistoricalWaterLevelCheck(ByVal e As DataColumnChangeEventArgs)
        If (Not Me.IsEdge) OrElse Me.EDGE_Historical Is Nothing Then
            Exit Sub
        End If
        Try
            Dim valueColumn As String = "value"
            Dim valueMinColumn As String = "value_min"
            Dim historicalrange As String = "historical_range"
            Dim historicalMax As String = String.Empty
            Dim historicalMin As String = String.Empty
            Dim locWaterRange() As DataRow = Me.EDGE_Historical.Select(String.Format("sys_loc_code='{0}' and value_group = '{1}'", e.Row.Item("sys_loc_code").ToString.Replace("'", "''"), "WL_RANGE"))
            If locWaterRange.Length > 0 AndAlso Not locWaterRange(0).IsNull(valueColumn) AndAlso Not locWaterRange(0).IsNull(valueMinColumn) Then
                historicalMax = locWaterRange(0).Item(valueColumn).ToString
                historicalMin = locWaterRange(0).Item(valueMinColumn).ToString
                ' Values are copied as text without parsing, so value_min 10 and value 15 give "10
                ' - 15".
                e.Row.Item(historicalrange) = historicalMin + " - " + historicalMax
            End If
        Catch err As Exception
            _Log.Error(err.Message, err)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the sample_date of the location's END_DATE historical row into sample_start_date; the
    ''' column is left unchanged when no such row or date exists.
    ''' </summary>
    Private Sub GetHistroicalstartdate(ByVal e As DataColumnChangeEventArgs)
        If (Not Me.IsEdge) OrElse Me.EDGE_Historical Is Nothing Then
            Exit Sub
        End If
        Try
            Dim valueColumn As String = "sample_date"
            Dim VALUECOLUMNDATE As String = "sample_start_date"
            Dim historicaldate As String = String.Empty
            Dim locWaterrange() As DataRow = Me.EDGE_Historical.Select(String.Format("sys_loc_code='{0}' and value_group = '{1}'", e.Row.Item("sys_loc_code").ToString.Replace("'", "''"), "END_DATE"))
            If locWaterrange.Length > 0 AndAlso Not locWaterrange(0).IsNull(valueColumn) Then
                historicaldate = locWaterrange(0).Item(valueColumn).ToString
                ' The date is converted with ToString, so its text follows the current culture's
                ' format.
                e.Row.Item(VALUECOLUMNDATE) = historicaldate
            End If
        Catch err As Exception
            _Log.Error(err.Message, err)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the LNAPL_RANGE bounds as "min - max" into historical_range_lnapl, leaving the column
    ''' as it was when either bound is null.
    ''' </summary>
    Private Sub GetHistoricalLNAPLCheck(ByVal e As DataColumnChangeEventArgs)
        If (Not Me.IsEdge) OrElse Me.EDGE_Historical Is Nothing Then
            Exit Sub
        End If
        Try
            Dim valueColumn As String = "value"
            Dim valueMinColumn As String = "value_min"
            Dim historicalrange As String = "historical_range_lnapl"
            Dim historicalMax As String = String.Empty
            Dim historicalMin As String = String.Empty
            Dim locWaterRange() As DataRow = Me.EDGE_Historical.Select(String.Format("sys_loc_code='{0}' and value_group = '{1}'", e.Row.Item("sys_loc_code").ToString.Replace("'", "''"), "LNAPL_RANGE"))
            If locWaterRange.Length > 0 AndAlso Not locWaterRange(0).IsNull(valueColumn) AndAlso Not locWaterRange(0).IsNull(valueMinColumn) Then
                historicalMax = locWaterRange(0).Item(valueColumn).ToString
                historicalMin = locWaterRange(0).Item(valueMinColumn).ToString
                ' For example value_min 2.1 and value 3.4 give "2.1 - 3.4".
                e.Row.Item(historicalrange) = historicalMin + " - " + historicalMax
            End If
        Catch err As Exception
            _Log.Error(err.Message, err)
        End Try
    End Sub


End Class
