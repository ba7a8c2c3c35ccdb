' Handles edits to the field data tables by deriving further results and flags. A new sampling row
' takes the last sampler from General_Info, titrator and volume readings give an alkalinity, purge
' volume readings give a flow rate, an elapsed time and an overall rate checked against an action
' level, and depth-to-water readings give a drawdown. The change handlers read the edited row and
' find related rows in FieldResults_v1 with DataTable.Select filters built from location, sample,
' fraction, cas_rn and result_date. They write derived values back through UpdateResultValue,
' which updates a matching row or adds one. Lookups and writes both format result_date with
' MyDateformat plus " HH:mm:ss", so a derived row is found again only when its timestamp matches
' to the second. The alkalinity and flow handlers run only while IsEdge is set and IsLoading is
' not, and all three calculation handlers catch and log exceptions so the user's edit still
' stands.
Imports System.Drawing
Imports SyreRa.EDGE.Extra
Imports SyreRa.EDP
Imports SyreRa.EDGE.Shared.Utils
Imports SyreRa.EDGE.DataAccessLayer
Imports SyreRa.EDGE.Extra.Helpers
Imports SyreRa.EDGE.BaseForms.LoadingTools
Imports SyreRa.EDGE.BulkLoad


Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ''' <summary>
    ''' behavior when a new row is added for locationparameter_v1.
    ''' this situation happens when increasing the sample collected counter in single or batch data entry
    ''' </summary>
    Private Sub NewGenericRecord(ByVal sender As Object, ByVal e As System.Data.DataTableNewRowEventArgs)

        Dim strFeature As String = String.Empty
        ' The sender is the DataTable that raised the event, so its text, normally the table name,
        ' decides which column receives the sampler.
        strFeature = sender.ToString

        Dim bInsertSampler As Boolean = False
        ' Holds 0 when there is no General_Info table; the conditions below index row_count - 1,
        ' the last General_Info row, only after confirming that the table exists and has rows.
        Dim row_count As Integer = If(Efd.Tables.Contains("General_Info"), Efd.Tables("General_Info").Rows.Count, 0)

        Dim sampler_field As String = String.Empty
        ' Table names are compared in lower case, so the match ignores case; any other table
        ' leaves sampler_field empty.
        If strFeature.ToLower = "locationparameter_v1" Then
            sampler_field = "measured_by"
        ElseIf strFeature.ToLower = "waterlevel_v1" Or strFeature.ToLower = "soilgas" Then
            sampler_field = "technician"
        ElseIf strFeature.ToLower = "equip_calibration" Then
            sampler_field = "Calibration_Person"
        End If

        ' With several General_Info rows, the last row's sampler_1 is copied only when it is not
        ' null and the new row has no sampler yet, so a value already set on the row is never
        ' overwritten.
        If Efd.Tables.Contains("General_Info") AndAlso ((Efd.Tables("General_Info").Rows.Count > 1) AndAlso Not (Efd.Tables("General_Info").Rows(row_count - 1).IsNull("sampler_1")) AndAlso e.Row.IsNull(sampler_field)) Then
            bInsertSampler = True
        ElseIf Efd.Tables.Contains("General_Info") AndAlso (Efd.Tables("General_Info").Rows.Count = 1) AndAlso Not Efd.Tables("General_Info").Rows(row_count - 1)!sampler_1.ToString.Equals(CommentIndicator(0).ToString + "sampler_1") AndAlso e.Row.IsNull(sampler_field) Then
            bInsertSampler = True
        End If
        If bInsertSampler Then
            e.Row(sampler_field) = Efd.Tables("General_Info").Rows(row_count - 1)!sampler_1
        End If
    End Sub

    Public Function GetALKCasrn(ByVal lookupcode As String) As String
        ' A Static local in an instance method lives for the handler instance, so each lookup code
        ' is queried once; empty results are cached too, and later changes to the reference table
        ' are not seen.
        Static casrn_Dict As New Dictionary(Of String, String)()

        If Not casrn_Dict.ContainsKey(lookupcode) Then
            Dim group_name As String = "Alkalinity"
            ' Finds members of the Alkalinity method group whose remark contains the lookup code,
            ' for example "{ALK}", and takes the cas_rn of the first match in table order.
            Dim casrn_rows As DataRow() = Efd.package.Tables("rt_mth_anl_group_member").Select(String.Format("method_analyte_group_code='{0}' and remark like '%{1}%'", group_name, lookupcode))
            If casrn_rows.Length > 0 Then
                casrn_Dict.Add(lookupcode, CStr(casrn_rows(0)!cas_rn))
            Else
                casrn_Dict.Add(lookupcode, String.Empty)
            End If
        End If

        Return casrn_Dict(lookupcode)
    End Function

    Public Function GetALKCasrnUnit(ByVal lookupcode As String) As String
        ' Kept apart from the cas_rn cache because it stores default_units for the same remark
        ' search; an unmatched code caches an empty unit.
        Static casrnunit_Dict As New Dictionary(Of String, String)()

        If Not casrnunit_Dict.ContainsKey(lookupcode) Then
            Dim group_name As String = "Alkalinity"
            Dim casrn_rows As DataRow() = Efd.package.Tables("rt_mth_anl_group_member").Select(String.Format("method_analyte_group_code='{0}' and remark like '%{1}%'", group_name, lookupcode))
            If casrn_rows.Length > 0 Then
                casrnunit_Dict.Add(lookupcode, CStr(casrn_rows(0)!default_units))
            Else
                casrnunit_Dict.Add(lookupcode, String.Empty)
            End If
        End If

        Return casrnunit_Dict(lookupcode)
    End Function

    ''' <summary>
    ''' update or add the field result for the given location, sample, date, fraction and cas_rn
    ''' </summary>
    Private Sub UpdateResultValue(ByVal casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal fraction As String, ByVal curr_date As Date, ByVal value As String _
                                  , unit As String, ByVal matrix As String, ByVal remark As String, ByVal task As String, ByVal analytic_method As String)

        ' Inserts and every lookup in this file use this same format, so a row written here is
        ' found again by GetResultValueAH with the same Date; fractions of a second are dropped.
        Dim datetimeFormat As String = MyDateformat & " HH:mm:ss"

        Dim toFindRowExpr As String
        toFindRowExpr = String.Format("sys_loc_code='{0}' and sys_sample_code='{1}' and result_date='{2}' and fraction='{3}' and cas_rn='{4}'", sys_loc_code, sys_sample_code, curr_date.ToString(datetimeFormat), fraction, casrn)
        Dim toFindRows() As DataRow = Efd.Tables("FieldResults_v1").Select(toFindRowExpr)
        ' Only the first matching row is updated, and only its value and unit; matrix, remark,
        ' task and method keep what the row already had.
        If toFindRows.Length > 0 Then
            toFindRows(0)("result_value") = value
            toFindRows(0)("result_unit") = unit
        Else
            ' No match means no derived result exists yet for this key, so a full row is built,
            ' copying the context fields from the reading that triggered the calculation.
            Dim drNew As DataRow
            drNew = Efd.Tables("FieldResults_v1").NewRow

            drNew("sys_loc_code") = sys_loc_code
            drNew("sys_sample_code") = sys_sample_code
            drNew("result_date") = curr_date.ToString(datetimeFormat)

            drNew("fraction") = fraction
            drNew("cas_rn") = casrn
            drNew("result_value") = value
            drNew("result_unit") = unit
            drNew("sample_matrix_code") = matrix
            drNew("remark") = remark
            drNew("task_code") = task
            drNew("analytic_method") = analytic_method

            Efd.Tables("FieldResults_v1").Rows.Add(drNew)
        End If
    End Sub


    ''' <summary>
    ''' update a field of the field sample with the value and its unit
    ''' </summary>
    Private Sub UpdateFieldSampleValue(ByVal field As String, ByVal sys_sample_code As String, ByVal value As String, unit As String)

        ' Looks the sample up only by sys_sample_code; when no FieldSample_v1 row exists the value
        ' is silently not stored.
        Dim toFindRowExpr As String
        toFindRowExpr = String.Format("sys_sample_code='{0}'", sys_sample_code)
        Dim toFindRows() As DataRow = Efd.Tables("FieldSample_v1").Select(toFindRowExpr)
        If toFindRows.Length > 0 Then
            ' The value and unit are joined into one text, for example "4.8 mg/L", so the column
            ' holds a display string rather than a number.
            toFindRows(0)(field) = value.ToString & " " & unit
        End If
    End Sub

    Public Sub RefreshPurgeValue(casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, start_date As String)
        Dim PreviousValue As String = String.Empty
        Dim toFindRowExpr As String
        ' Selects readings of this analyte for the location and sample dated before start_date, a
        ' string that the DataTable expression converts for the comparison.
        toFindRowExpr = String.Format("sys_loc_code='{0}' and sys_sample_code='{1}' and result_date<'{2}'  and cas_rn='{3}' ", sys_loc_code, sys_sample_code, start_date, casrn)
        Dim toFindRows() As DataRow = Efd.Tables("FieldResults_v1").Select(toFindRowExpr)
        If toFindRows.Length > 0 Then
            For Each dr As DataRow In toFindRows
                ' Writing each value back unchanged puts the row through the table's column-change
                ' path, so attached handlers such as the flow calculation can run again on
                ' readings before the start date.
                dr("result_value") = dr("result_value")
            Next
        End If
    End Sub

    Public Function GetResultValueAH(casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal fraction As String, ByVal curr_date As Date) As String
        Dim ResultValue As String

        Dim datetimeFormat As String = MyDateformat & " HH:mm:ss"

        Dim toFindRowExpr As String
        ' Needs an exact key match, including the formatted date to the second; an empty string
        ' means no stored result, which callers treat as missing input.
        toFindRowExpr = String.Format("sys_loc_code='{0}' and sys_sample_code='{1}' and result_date='{2}' and fraction='{3}' and cas_rn='{4}'", sys_loc_code, sys_sample_code, curr_date.ToString(datetimeFormat), fraction, casrn)
        Dim toFindRows() As DataRow = Efd.Tables("FieldResults_v1").Select(toFindRowExpr)
        If toFindRows.Length > 0 Then
            ResultValue = toFindRows(0)("result_value").ToString
        Else
            ResultValue = String.Empty
        End If

        Return ResultValue
    End Function
    ''' <summary>
    ''' only used by EDGE
    ''' </summary>
    Public Function GetprevResultDate(casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal fraction As String, ByVal curr_date As Date, currentDataRow As DataRow) As String
        ' Returns the date of the newest reading strictly before curr_date for the same key,
        ' skipping currentDataRow by reference; for readings at 10:00 and 10:05 and a current one
        ' at 10:10 it returns the 10:05 date, and it returns an empty string when nothing earlier
        ' exists.
        Dim ResultDate As String = String.Empty

        Dim datetimeFormat As String = MyDateformat & " HH:mm:ss"

        Dim toFindRowExpr As String
        toFindRowExpr = String.Format("sys_loc_code='{0}' and sys_sample_code='{1}' and result_date<'{2}' and fraction='{3}' and cas_rn='{4}' ", sys_loc_code, sys_sample_code, curr_date.ToString(datetimeFormat), fraction, casrn)
        Dim toFindRows() As DataRow = Efd.Tables("FieldResults_v1").Select(toFindRowExpr, "result_date DESC")
        If toFindRows.Length > 0 Then
            For Each row As DataRow In toFindRows
                If Not row.Equals(currentDataRow) Then
                    ResultDate = row("result_date").ToString
                    Exit For
                End If
            Next
        Else
            ResultDate = String.Empty
        End If

        Return ResultDate
    End Function
    ''' <summary>
    ''' Uses the same filter and descending order as GetprevResultDate, so for identical arguments
    ''' both return the same earlier reading's date and value as a pair.
    ''' </summary>
    Public Function GetprevResultValueAH(casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal fraction As String, ByVal curr_date As Date, currentDataRow As DataRow) As String
        Dim ResultValue As String = String.Empty

        Dim datetimeFormat As String = MyDateformat & " HH:mm:ss"

        Dim toFindRowExpr As String
        toFindRowExpr = String.Format("sys_loc_code='{0}' and sys_sample_code='{1}' and result_date<'{2}' and fraction='{3}' and cas_rn='{4}' ", sys_loc_code, sys_sample_code, curr_date.ToString(datetimeFormat), fraction, casrn)
        Dim toFindRows() As DataRow = Efd.Tables("FieldResults_v1").Select(toFindRowExpr, "result_date DESC")
        If toFindRows.Length > 0 Then
            For Each row As DataRow In toFindRows
                If Not row.Equals(currentDataRow) Then
                    ResultValue = row("result_value").ToString
                    Exit For
                End If
            Next
        Else
            ResultValue = String.Empty
        End If

        Return ResultValue
    End Function
    Private Sub EDGE_Alk_Calc(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' Only edits to the volume or titrator rows trigger the calculation; editing the
        ' alkalinity row itself does not.
        If ((IsEdge = True) And (IsLoading = False)) Then
            ' The default "mg/L" is replaced at once by the default unit of the {ALK} group
            ' member, which is empty when no member matches.
            Dim total_alk As String = "mg/L"
            Dim casrn_alk As String = GetALKCasrn("{ALK}")
            Dim casrn_vol As String = GetALKCasrn("{VOL}")
            Dim casrn_titrator As String = GetALKCasrn("{TITRATOR}")
            total_alk = GetALKCasrnUnit("{ALK}")
            If (e.Row("cas_rn").ToString = casrn_vol) Or (e.Row("cas_rn").ToString = casrn_titrator) Then

                With e.Row

                    Try
                        ' All three codes must be found, since an empty code could otherwise match
                        ' rows with an empty cas_rn, and the edited row must carry the full key
                        ' used by the lookups.
                        If casrn_vol.Length > 0 AndAlso casrn_titrator.Length > 0 AndAlso casrn_alk.Length > 0 AndAlso Not .IsNull("cas_rn") AndAlso Not .IsNull("result_value") _
                            AndAlso Not .IsNull("sys_sample_code") AndAlso Not .IsNull("sys_loc_code") AndAlso Not .IsNull("result_date") Then

                            Dim Resultvalue_alk As Double
                            ' -1 marks an input as missing or non-numeric; the >= 0 test below
                            ' also skips negative readings.
                            Dim resultvalue_Titrator As Double = -1
                            Dim resultvalue_vol As Double = -1

                            ' The implicit conversion requires result_date to hold a date, since
                            ' the value is later formatted for the key lookups.
                            Dim resultdate As Date = .Item("result_date")
                            Dim sample As String = .Item("sys_sample_code").ToString.Trim
                            Dim loc As String = .Item("sys_loc_code").ToString.Trim

                            Dim fraction As String = .Item("fraction").ToString.Trim
                            Dim sample_matrix_code As String = .Item("sample_matrix_code").ToString
                            Dim remark As String = .Item("remark").ToString
                            Dim task_code As String = .Item("task_code").ToString
                            Dim analytic_method As String = .Item("analytic_method").ToString

                            ' Both inputs are read from the table rather than from e.Row, so the
                            ' titrator and volume entries must share location, sample, fraction
                            ' and result_date to the second to be paired.
                            Dim tTitrator_string As String = GetResultValueAH(casrn_titrator, loc, sample, fraction, resultdate)
                            Dim tvalue_Titrator As Double
                            If tTitrator_string <> String.Empty AndAlso Double.TryParse(tTitrator_string, tvalue_Titrator) Then
                                resultvalue_Titrator = tvalue_Titrator
                            End If

                            Dim tvol_string As String = GetResultValueAH(casrn_vol, loc, sample, fraction, resultdate)
                            Dim tvol_Titrator As Double
                            If tvol_string <> String.Empty AndAlso Double.TryParse(tvol_string, tvol_Titrator) Then
                                resultvalue_vol = tvol_Titrator
                            End If

                            ' Both inputs must be present before anything is written; a volume of
                            ' 0 passes this check, and Double division then gives infinity instead
                            ' of throwing.
                            If (resultvalue_Titrator >= 0) And (resultvalue_vol >= 0) Then


                                ' Example: volume 50 and titrator 2.4 give 100 / 50 * 2.4 = 4.8,
                                ' rounded to three decimals.
                                Resultvalue_alk = Math.Round(((100 / resultvalue_vol) * resultvalue_Titrator), 3)
                                ' The result is stored as a FieldResults_v1 row under the {ALK}
                                ' cas_rn at the same timestamp and as a text on the field sample.
                                UpdateResultValue(casrn_alk, loc, sample, fraction, resultdate, CType(Resultvalue_alk, String), total_alk, sample_matrix_code, remark, task_code, analytic_method)
                                UpdateFieldSampleValue("alkalinity_calc_value", sample, CType(Resultvalue_alk, String), total_alk)
                            End If
                        End If
                    Catch ex As Exception
                        ' The exception is only logged, so a failed calculation leaves earlier
                        ' derived values in place.
                        _Log.Error(ex.Message, ex)
                    End Try
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates water_level_depth of a water level entry against the field qualifiers listed for warnings.
    ''' </summary>
    Private Sub EDGE_WL_Warning(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        ' Unlike the calculation handlers this check also runs while IsLoading is set, so errors
        ' are flagged during loading as well.
        If IsEdge = True Then
            Dim lstNotAllowedQual As New List(Of String)

            Dim fld_qualifier As String = row.Item("fld_qualifier").ToString
            ' The qualifier list is loaded only for a non-blank qualifier, so a blank qualifier
            ' always falls through to the branch that clears both errors.
            If Not String.IsNullOrEmpty(fld_qualifier) Then
                'Get the list of fld_qualifiers that should throw an error when empty
                Dim rows As DataRow() = Efd.package.Tables("rt_lookup").Select(String.Format("lookup_type='{0}' ", fldQualifierWarning))
                For Each row1 As DataRow In rows
                    lstNotAllowedQual.Add(row1.Item("lookup_code").ToString())

                Next row1
            End If

            ' Example: a listed qualifier with a depth of 12.3 marks the depth with
            ' InappropriateNullValue and removes DataValueInvalid.
            If Not String.IsNullOrEmpty(row.Item("water_level_depth").ToString) AndAlso lstNotAllowedQual.Contains(fld_qualifier) Then
                Dim col As DataColumn = e.Row.Table.Columns("water_level_depth")
                MyBase.RemoveError(e.Row, col, EddErrors.DataValueInvalid)
                MyBase.AddError(e.Row, col, SyreRa.EDP.EddErrors.InappropriateNullValue)
            ElseIf lstNotAllowedQual.Contains(fld_qualifier) Then
                Dim col As DataColumn = e.Row.Table.Columns("water_level_depth")
                MyBase.RemoveError(e.Row, col, EddErrors.InappropriateNullValue)
                MyBase.AddError(e.Row, col, EddErrors.DataValueInvalid)
            Else
                ' An unlisted or blank qualifier clears both errors on water_level_depth.
                Dim col As DataColumn = e.Row.Table.Columns("water_level_depth")
                MyBase.RemoveError(e.Row, col, EddErrors.DataValueInvalid)
                MyBase.RemoveError(e.Row, col, SyreRa.EDP.EddErrors.InappropriateNullValue)
            End If
        End If
    End Sub
    Private Sub EDGE_Flow_Calc(ByVal e As System.Data.DataColumnChangeEventArgs)
        If ((IsEdge = True) And (IsLoading = False)) Then
            Dim purgeActionLevel As String = String.Empty
            Dim startdate_purge As String = String.Empty
            Dim previoue_purge_date As DateTime
            Dim diff_purge_time As Long
            Dim duration As Long
            ' The purge, flow and elapsed-time codes and units come from the edge_alert_purge
            ' remap; a blank volume or flow code stops the calculation at the guard below.
            Dim vol_purgecasrn As String = GetCachedRemapInternal("cas_rn", "VOL_PURGE", "edge_alert_purge", Efd.package)
            Dim casrn_flow As String = GetCachedRemapInternal("cas_rn", "FLOW_RATE", "edge_alert_purge", Efd.package)
            Dim cas_elaspedtime As String = Elasped_Time.ToString
            Dim unit_elaspedtime As String = GetCachedRemapInternal("unit", "ELAPSED_TIME", "edge_alert_purge", Efd.package)
            Dim total_eltime_unit As String = "mL/min"
            ' Only edits to a purge volume reading start the calculation; the flow rate and
            ' elapsed time are written as separate result rows.
            If e.Row("cas_rn").ToString = vol_purgecasrn Then
                With e.Row
                    Try

                        Dim Resultvalue_Flow As Double = 0
                        Dim resultvalue_alertpurge As Double = 0

                        If casrn_flow.Length > 0 AndAlso vol_purgecasrn.Length > 0 AndAlso Not .IsNull("cas_rn") AndAlso Not .IsNull("result_value") AndAlso Not .IsNull("sys_sample_code") AndAlso Not .IsNull("sys_loc_code") AndAlso Not .IsNull("result_date") Then

                            Dim resultvalue_purge As Double
                            Dim resultvalue_pre_purge As Double
                            Dim resultvalue_pre_purge_string As String = String.Empty
                            Dim prev_purge_value_string As String = String.Empty
                            Dim resultvalue_currpuregRow As String '' for UI warning

                            Dim resultdate As DateTime = .Item("result_date")
                            ' The purge start defaults to this reading's own date and is replaced
                            ' by start_reading_date from WaterLevel_Purge when that is filled in.
                            Dim start_purge_date As DateTime = .Item("result_date")
                            Dim sample As String = .Item("sys_sample_code").ToString.Trim
                            Dim loc As String = .Item("sys_loc_code").ToString.Trim
                            Dim fraction As String = .Item("fraction").ToString.Trim
                            Dim sample_matrix_code As String = .Item("sample_matrix_code").ToString
                            Dim remark As String = .Item("remark").ToString
                            Dim task_code As String = .Item("task_code").ToString
                            Dim analytic_Method As String = .Item("analytic_method").ToString

                            Dim believed_purge_volume As String = String.Empty
                            Dim believed_purge_date As String = String.Empty
                            Dim flow_dist As Double = 0
                            Dim sdate As DateTime = .Item("result_date")
                            ' The helper's result is split on "|" into volume and date; without a
                            ' "|" reading element 1 throws, and the catch below logs it so nothing
                            ' is computed.
                            Dim _believed_purge As String() = GetMaxResultDateValue(vol_purgecasrn, loc, sample).ToString().Split("|"c)
                            believed_purge_volume = _believed_purge(0)
                            believed_purge_date = _believed_purge(1)
                            purgeActionLevel = getPurgeActionlevel(loc, primaryorsecondary).ToString().Trim()
                            Dim alert_purge_criteria As String = GetCachedActionLevel(purgeActionLevel, casrn_flow, Efd.package)
                            ' The purge header row for this location and sample supplies the
                            ' volume unit and start time; without it the unit stays "mL/min" with
                            ' factor 1.
                            Dim vol_unit_Rows As DataRow() = e.Row.Table.DataSet.Tables("WaterLevel_Purge").Select(String.Format("sys_loc_code='{0}' and sys_sample_code='{1}'", (loc), sample))
                            Dim parse_unit As String = "mL"
                            Dim volume_factor As Double = 1
                            If vol_unit_Rows.Length > 0 AndAlso Not vol_unit_Rows(0).IsNull("vol_unit") Then
                                parse_unit = vol_unit_Rows(0)("vol_unit").ToString.Trim()
                                Select Case parse_unit.ToLower()
                                    Case "gallon", "gal", "gal.", "g", "gallons"
                                        ' Liters are reported as mL/min, so the "ml" branch below
                                        ' multiplies liters by 1000. Gallons keep their own unit per
                                        ' minute. Without a purge row, or with an unlisted unit,
                                        ' the unit stays "mL/min".
                                        total_eltime_unit = parse_unit + "/min"
                                    Case "liter", "lit", "lit.", "l"
                                        total_eltime_unit = "m" + parse_unit + "/min"
                                        volume_factor = 1000
                                    Case "milliliter", "ml", "ml."
                                        total_eltime_unit = parse_unit + "/min"
                                End Select

                                startdate_purge = vol_unit_Rows(0)("start_reading_date").ToString()
                                If startdate_purge.Length > 0 Then
                                    start_purge_date = DateTime.Parse(startdate_purge)
                                End If
                            End If
                            ' The previous reading excludes e.Row itself, so on the first reading
                            ' of a purge the interval is measured from the purge start instead.
                            resultvalue_pre_purge_string = GetprevResultDate(vol_purgecasrn, loc, sample, fraction, resultdate, e.Row)

                            If resultvalue_pre_purge_string.Length > 0 Then
                                previoue_purge_date = DateTime.Parse(resultvalue_pre_purge_string)
                            End If

                            prev_purge_value_string = GetprevResultValueAH(vol_purgecasrn, loc, sample, fraction, resultdate, e.Row)
                            Dim tvalue_purge As Double
                            Dim tvaluepre_purge As Double
                            resultvalue_currpuregRow = e.Row("result_value").ToString()

                            ' diff_purge_time is the span from purge start to the date of the
                            ' greatest purge volume; if that date does not parse, it stays 0 and
                            ' no overall rate is computed.
                            If DateTime.TryParse(believed_purge_date, sdate) Then
                                diff_purge_time = DateDiff(DateInterval.Second, start_purge_date, sdate)
                            End If

                            If resultvalue_pre_purge_string.Length > 0 Then
                                ' Example: a previous reading at 10:00:00 and this one at 10:05:00
                                ' give a duration of 300 seconds.
                                duration = DateDiff(DateInterval.Second, previoue_purge_date, resultdate)
                            Else
                                duration = DateDiff(DateInterval.Second, start_purge_date, resultdate)
                            End If

                            ' A blank or non-numeric current value leaves resultvalue_purge at 0,
                            ' which still passes the >= 0 check below.
                            If resultvalue_currpuregRow <> String.Empty AndAlso Double.TryParse(resultvalue_currpuregRow, tvalue_purge) Then
                                resultvalue_purge = tvalue_purge
                            End If

                            ' With no earlier reading, or a non-numeric one, the previous volume
                            ' counts as 0, so the first reading's whole volume is spread over the
                            ' time since the purge start.
                            If prev_purge_value_string <> String.Empty Then
                                If Double.TryParse(prev_purge_value_string, tvaluepre_purge) Then
                                    resultvalue_pre_purge = tvaluepre_purge
                                Else
                                    resultvalue_pre_purge = 0
                                End If

                            End If

                            ' A duration of zero or less, such as two readings with the same
                            ' timestamp, writes nothing, which avoids a division by zero.
                            If ((resultvalue_purge >= 0) AndAlso (duration > 0)) Then

                                If total_eltime_unit.ToLower().Contains("ml") Or total_eltime_unit.ToLower().Contains("mil") Then
                                    ' Example: volume 3.0 L after 1.5 L over 300 s gives 1.5 * 1000
                                    ' / 300 * 60 = 300 in the mL/min unit, rounded to a whole
                                    ' number. Milliliters are not multiplied.
                                    Resultvalue_Flow = Math.Round((resultvalue_purge - resultvalue_pre_purge) * volume_factor / duration * 60, 0)
                                Else
                                    ' Units outside the mL family keep their own volume per minute
                                    ' with three decimals; example: 2.0 gal after 1.5 gal over 120
                                    ' s gives 0.5 / 120 * 60 = 0.25 gal/min.
                                    Resultvalue_Flow = Math.Round(((resultvalue_purge - resultvalue_pre_purge) / duration) * 60, 3)
                                End If

                                ' The overall rate divides the greatest purge volume by the time
                                ' since purge start; example: 4 L over 1200 s gives 4 * 1000 /
                                ' 1200 * 60 = 200 mL/min.
                                If (Double.TryParse(believed_purge_volume, flow_dist)) Then
                                    If diff_purge_time > 0 Then
                                        If total_eltime_unit.ToLower().Contains("ml") Or total_eltime_unit.ToLower().Contains("mil") Then
                                            resultvalue_alertpurge = Math.Round(flow_dist * volume_factor / diff_purge_time * 60, 0)
                                        Else
                                            resultvalue_alertpurge = Math.Round(flow_dist / diff_purge_time * 60, 3)
                                        End If
                                    End If

                                End If
                                Dim begrows As DataRow() = e.Row.Table.DataSet.Tables("WaterLevel_Purge").Select(String.Format("sys_loc_code='{0}' and sys_sample_code='{1}'", (loc), sample))

                                If begrows.Length > 0 Then
                                    ' overall_flow_rate is written even when no overall rate could
                                    ' be computed, in which case it holds "0".
                                    begrows(0)("overall_flow_rate") = resultvalue_alertpurge.ToString
                                    With begrows(0)
                                        Dim alertpurgvallimit As Decimal
                                        ' The range error is set or cleared only when the
                                        ' action-level criterion parses as a number; otherwise an
                                        ' earlier error state stays as it was.
                                        If Decimal.TryParse(alert_purge_criteria, alertpurgvallimit) Then
                                            If resultvalue_alertpurge > CType(alertpurgvallimit, Double) Then
                                                MyBase.AddError(begrows(0), begrows(0).Table.Columns("overall_flow_rate"), SyreRa.EDP.EddErrors.DataRangeOutOfRange)
                                            Else
                                                MyBase.RemoveError(begrows(0), begrows(0).Table.Columns("overall_flow_rate"), SyreRa.EDP.EddErrors.DataRangeOutOfRange)
                                            End If
                                        End If
                                    End With
                                End If
                                ' The flow rate is stored at the purge reading's own timestamp, so
                                ' every volume reading gets a paired flow-rate row.
                                UpdateResultValue(casrn_flow, loc, sample, fraction, resultdate, CType(Resultvalue_Flow, String), total_eltime_unit, sample_matrix_code, remark, task_code, analytic_Method)

                                If (cas_elaspedtime.Length > 0 And unit_elaspedtime.Length > 0) Then
                                    ' Elapsed time is the same interval in whole seconds as used
                                    ' for the flow, written with the unit from the remap.
                                    UpdateResultValue(cas_elaspedtime, loc, sample, fraction, resultdate, CType(duration, String), unit_elaspedtime, sample_matrix_code, remark, task_code, analytic_Method)
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        _Log.Error(ex.Message, ex)
                    End Try
                End With
            End If
        End If
    End Sub

    Private Sub EDGE_Drawdown_Calc(ByVal e As DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        ' This handler has no IsEdge or IsLoading check and acts on any change to a depth-to-water
        ' reading once both codes are mapped.
        Dim casrn_waterlevel As String = GetCachedRemapInternal("cas_rn", "DEPTH_TO_WATER", "DrawDownCalc", Efd.package)
        If String.IsNullOrEmpty(casrn_waterlevel) OrElse (row.IsNull("cas_rn")) Then
            Return
        End If

        Dim casrn_drawdown As String = GetCachedRemapInternal("cas_rn", "DRAWDOWN", "DrawDownCalc", Efd.package)
        Try
            ' The cas_rn comparison ignores case; readings without a value, key or date are
            ' skipped.
            If (String.IsNullOrEmpty(casrn_drawdown) OrElse row.IsNull("result_value") OrElse row.IsNull("sys_sample_code") OrElse row.IsNull("sys_loc_code") OrElse row.IsNull("result_date") OrElse Not (e.Row("cas_rn").ToString.ToLower = casrn_waterlevel.ToLower)) Then
                Return
            End If

            Dim sample As String = row.Item("sys_sample_code").ToString.Trim
            Dim loc As String = row.Item("sys_loc_code").ToString.Trim

            Dim fraction As String = row.Item("fraction").ToString.Trim
            Dim sample_matrix_code As String = row.Item("sample_matrix_code").ToString
            Dim remark As String = row.Item("remark").ToString
            Dim task_code As String = row.Item("task_code").ToString
            Dim analytic_method As String = row.Item("analytic_method").ToString
            Dim unit As String = row.Item("result_unit").ToString
            Dim datetimeFormat As String = MyDateformat & " HH:mm:ss"
            Dim toFindRowExpr As String = String.Format("sys_loc_code='{0}' and sys_sample_code='{1}' and fraction='{2}' and cas_rn='{3}' ", loc, sample, fraction, casrn_waterlevel)

            ' Candidates are all depth readings for the same location, sample and fraction,
            ' without a date limit; when the helper returns Nothing there is no reference reading
            ' and nothing is written.
            Dim pre_row As DataRow = EDPHelper.ReturnLatestRecord(Efd.Tables("FieldResults_v1").Select(toFindRowExpr), "result_date", 1)
            If pre_row Is Nothing Then
                Return
            End If

            Dim curr_level As String = e.Row("result_value").ToString
            Dim pre_level As String = pre_row("result_value").ToString

            Dim curr_value As Double
            Dim pre_value As Double
            If Double.TryParse(curr_level, curr_value) AndAlso Double.TryParse(pre_level, pre_value) Then
                ' Example: a current depth of 12.46 and a reference depth of 10.20 give 2.26,
                ' rounded to 2.3; a positive drawdown means the depth to water grew.
                Dim drawdown As Double = curr_value - pre_value
                drawdown = Math.Round(drawdown, 1)

                Dim curr_datetime As DateTime = row.Item("result_date")
                ' The drawdown is stored at the current reading's timestamp with the depth
                ' reading's unit.
                UpdateResultValue(casrn_drawdown, loc, sample, fraction, curr_datetime, CType(drawdown, String), unit, sample_matrix_code, remark, task_code, analytic_method)
            End If
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try
    End Sub


    Private Sub EDGE_Drawdown_Calc(ByVal row As DataRow)
        If ((IsEdge = True) And (IsLoading = False)) Then
            Dim casrn_waterlevel As String = GetCachedRemapInternal("cas_rn", "DEPTH_TO_WATER", "DrawDownCalc", Efd.package)
        End If
    End Sub
    Private Sub UpdateFlowData(ByVal pureRow As DataRow)
        ' Selects purge volume readings by sample only, in ascending result_date order, and
        ' recalculates just the earliest one.
        If pureRow IsNot Nothing AndAlso Not pureRow.IsNull("sys_sample_code") Then
            Dim purgeRowExpr As String = String.Format("cas_rn = '{0}' and sys_sample_code = '{1}'", VOL_PURGE,
                                                       pureRow("sys_sample_code").ToString)
            Dim updateRows As DataRow() = FieldResults_v1.Select(purgeRowExpr, "result_date")
            If updateRows.Length > 0 Then
                ' The event arguments carry no column or proposed value because EDGE_Flow_Calc
                ' reads only e.Row.
                EDGE_Flow_Calc(New DataColumnChangeEventArgs(updateRows(0), Nothing, Nothing))
            End If
        End If
    End Sub


    Private Function getAlertPurgevalue(ByVal sys_loc_code As String) As String
        ' Reads alert_purge_criteria from the first Location_v1 row for the location; an empty
        ' string means no location row or no criterion.
        Dim AlertPurgeVal As String = String.Empty


        Dim toFindRowExpr As String
        toFindRowExpr = String.Format("sys_loc_code='{0}'", sys_loc_code)
        Dim toFindRows() As DataRow = Efd.Tables("Location_v1").Select(toFindRowExpr)
        If toFindRows.Length > 0 Then
            AlertPurgeVal = toFindRows(0)("alert_purge_criteria").ToString

        End If

        Return AlertPurgeVal

    End Function

    ''check whether the location has setup alert_purge_value 
    Private Function IsActionLevel(ByVal sys_loc_code As String) As Boolean
        ' Reports True when the location is not found and False only when its row exists with an
        ' empty or null criterion.
        Dim AlertPurgeVal As String = String.Empty


        Dim ActionLevel As Boolean = True
        Dim toFindRowExpr As String
        toFindRowExpr = String.Format("sys_loc_code='{0}'", sys_loc_code)
        Dim toFindRows() As DataRow = Efd.Tables("Location_v1").Select(toFindRowExpr)

        If toFindRows.Length > 0 Then
            AlertPurgeVal = toFindRows(0)("alert_purge_criteria").ToString

            If AlertPurgeVal.Length <= 0 Then
                ActionLevel = False
            End If

        End If
        Return ActionLevel

    End Function

#Region "MinFR value/unit for Vol_Purge"

    ''' <summary>
    ''' Get the minimum Flow_Rate value between the start and end purge date.
    ''' </summary>
    Public Function GetMinFRvalue(casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal start_date As String, ByVal end_date As String) As Double
        ' Returns the lowest flow-rate value within the inclusive date range, or 0 when no reading
        ' falls in it, so 0 cannot tell an empty range from a real zero.
        Dim MinFRValue As Double = 0

        Dim iTemp As Integer = 0
        Dim toFindRowExpr As String
        toFindRowExpr = String.Format("sys_loc_code='{0}' and sys_sample_code='{1}' and result_date>='{2}' and result_date<='{3}'  and cas_rn='{4}' ", sys_loc_code, sys_sample_code, start_date, end_date, casrn)
        Dim toFindRows() As DataRow = Efd.Tables("FieldResults_v1").Select(toFindRowExpr)
        If toFindRows.Length > 0 Then
            For Each row As DataRow In toFindRows
                If iTemp = 0 Then
                    ' Double.Parse throws on a blank or non-numeric result_value, so every reading
                    ' in the range must hold a number.
                    MinFRValue = Double.Parse(row("result_value").ToString)
                ElseIf (Double.Parse(row("result_value").ToString) < MinFRValue) Then
                    MinFRValue = Double.Parse(row("result_value").ToString)
                End If
                iTemp = iTemp + 1
            Next
        End If

        Return MinFRValue
    End Function
    ''get result date
    Public Function GetMinFRvalueDate(casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal start_date As String, ByVal end_date As String) As String
        ' Uses the same filter and comparison as GetMinFRvalue but returns the date of the minimum
        ' reading, or an empty string when none is found.
        Dim MinFRValueDT As String = String.Empty
        Dim MinFRValue As Double = 0

        Dim iTemp As Integer = 0
        Dim toFindRowExpr As String
        toFindRowExpr = String.Format("sys_loc_code='{0}' and sys_sample_code='{1}' and result_date>='{2}' and result_date<='{3}'  and cas_rn='{4}' ", sys_loc_code, sys_sample_code, start_date, end_date, casrn)
        Dim toFindRows() As DataRow = Efd.Tables("FieldResults_v1").Select(toFindRowExpr)
        If toFindRows.Length > 0 Then
            For Each row As DataRow In toFindRows
                If iTemp = 0 Then
                    MinFRValue = Double.Parse(row("result_value").ToString)
                    MinFRValueDT = row("result_date").ToString
                ElseIf (Double.Parse(row("result_value").ToString) < MinFRValue) Then
                    MinFRValue = Double.Parse(row("result_value").ToString)
                    MinFRValueDT = row("result_date").ToString
                End If
                iTemp = iTemp + 1
            Next
        End If

        Return MinFRValueDT
    End Function

#End Region

End Class
