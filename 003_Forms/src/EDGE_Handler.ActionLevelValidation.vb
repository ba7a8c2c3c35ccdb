' Runs EDGE-specific checks on data rows as their columns change, flagging or clearing an
' UnexpectedValue error and filling the purge calculation method. EDGE_ActionLevel builds a braced
' key from the location's alert purge value and, optionally, the facility code. It selects the
' non-purge action levels whose description contains that key and tests the numeric result against
' each one's warning limits in dt_action_level_parameter, converting units through
' rt_unit_conversion_factor when they differ. GetPurgeCalcMethodRef copies a purge parameter's
' custom_field_5 into calc_vol_purge_method, and Get_purgecalcmethod later turns that stored text
' into a label. Both event methods return at once unless IsEdge is set.
Imports System
Imports System.Drawing
Imports System.Text
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports SyreRa.EDP
Imports log4net
Imports SyreRa.Common.ExceptionTools
Imports SyreRa.EDP.SQL

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

#Region "Fields"

    ' If this is true, the action level matrix will be checked

#End Region

#Region " EDGE 5 EDD Handler Functions " 

#Region " Field Validation Functions "

    ''' <summary>
    ''' Sets or clears UnexpectedValue on columnName by comparing resultValue against the warning
    ''' limits of every matching action level that is in season for dateValue. Each level either
    ''' clears the error and moves on, or sets or clears it from the warning note and qualifier. So
    ''' the error left on the row comes from the last in-season level that reaches a decision.
    ''' </summary>
    Private Sub EDGE_ActionLevel _
        (ByVal e As DataColumnChangeEventArgs, ByVal resultValue As String, ByVal dateValue As String, _
         ByVal cas_rn As String, ByVal unit As String, ByVal qualifier As String, _
         ByVal columnName As String, ByVal dateColumn As String, ByVal unitColumn As String)

        Dim cas_purge As String
        Dim Actionfound As String
        Dim dr As Double
        Dim drow As DataRow

        Dim sys_loc_code As String

        Dim season_start_month As String
        Dim season_start_day As String
        Dim season_end_month As String
        Dim season_end_day As String
        ' wl and wlm carry limits across loop passes; they are only updated when a result passes,
        ' and later levels are clamped by them.
        Dim wl As Nullable(Of Double)
        Dim wlm As Nullable(Of Double)
        Dim reported_unit As String
        Dim condition As String

        ' Added to fix the action level modification by its specific rows
        Dim RowCount As Integer = 0

#Region " initialize variables "

        If Not IsEdge Then Exit Sub

        cas_purge = String.Empty
        Actionfound = String.Empty

        wl = Nothing
        wlm = Nothing

        reported_unit = String.Empty
        Dim unit_factor As Double

#End Region

        drow = e.Row

        Try

            sys_loc_code = drow("sys_loc_code").ToString.Trim()
            ' The key is the purge value, plus "-" and the facility code when UseFacilityCode is
            ' "Y" in any case, wrapped in braces; for example value X with facility F gives
            ' "{X-F}".
            cas_purge = getAlertPurgevalue(sys_loc_code)
            If UseFacilityCode.ToUpper = "Y" Then
                cas_purge = cas_purge & "-" & GetFacilityCode()
            End If
            cas_purge = "{" & cas_purge & "}"


            Dim hasActionLevel As Boolean
            hasActionLevel = IsActionLevel(sys_loc_code)

            ' Any missing table, empty parameter table, blank cas_rn, null date or result, null
            ' unit (when that column exists), location without action levels, null matrix under
            ' the matrix check, or non-numeric result clears the error and stops; TryParse also
            ' loads the number into dr.
            If Not Efd.package.Tables.Contains("dt_action_level_parameter") OrElse Not Efd.package.Tables.Contains("rt_unit_conversion_factor") OrElse Efd.package.Tables("dt_action_level_parameter").Rows.Count = 0 OrElse String.IsNullOrEmpty(cas_rn) _
                OrElse drow.IsNull(dateColumn) OrElse drow.IsNull(columnName) _
                OrElse (drow.Table.Columns.Contains(unitColumn) AndAlso drow.IsNull(unitColumn)) OrElse Not hasActionLevel _
                OrElse (schemaActionLevelMatrixCheck AndAlso drow.IsNull("sample_matrix_code")) OrElse Not Double.TryParse(resultValue, dr) Then
                RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                Exit Sub
            End If

            ' The LIKE pattern matches descriptions containing the braced key anywhere, and drops
            ' levels whose type contains "purge".
            Dim drActionLevel() As DataRow = Efd.package.Tables("dt_action_level").Select(String.Format("action_level_desc like '%{0}%' and not action_level_type like '%{1}%'", cas_purge, "purge"))
            ' Keeps the unscaled result, because dr is multiplied by a unit factor per level and
            ' reset from this value at the start of each parameter check.
            Dim parsed_result As Double = dr
            Dim seasondt As DateTime
            ' A date that cannot be parsed throws here and lands in the Catch below.
            seasondt = DateTime.Parse(dateValue)

            If drActionLevel.Length > 0 Then

                For Each dr_al As DataRow In drActionLevel

                    'Added to fix the action level modification by its specific rows
                    RowCount = RowCount + 1

                    Actionfound = dr_al("action_level_code").ToString

#Region "Formatting Must Happen Before Key Search"
                    cas_rn = cas_rn.Trim
                    unit = unit.Trim
                    qualifier = qualifier.Trim
#End Region
                    ' The season window uses the sample's own year with the level's month and day.
                    ' Bounds that fail to parse stay equal to the sample date, which makes the
                    ' strict test below false. Example: a sample on 2023-07-15 with season 4/1 to
                    ' 10/31 is checked; a season of 11/1 to 2/28 gives a start after the end, so
                    ' no date falls inside it.
                    Dim tmp_start_date As DateTime = seasondt
                    Dim tmp_end_date As DateTime = seasondt
                    Dim tmp_year As String = seasondt.Year.ToString()
                    season_start_month = dr_al("season_start_month").ToString()
                    season_end_month = dr_al("season_end_month").ToString()
                    season_start_day = dr_al("season_start_day").ToString()
                    season_end_day = dr_al("season_end_day").ToString()

                    Dim dt_start As DateTime
                    If DateTime.TryParse(tmp_year & "-" & season_start_month & "-" & season_start_day, dt_start) = True Then
                        tmp_start_date = dt_start
                    End If
                    Dim dt_end As DateTime
                    If DateTime.TryParse(tmp_year & "-" & season_end_month & "-" & season_end_day, dt_end) = True Then
                        tmp_end_date = dt_end
                    End If


                    ' Comparisons are strict, so a sample exactly at a bound is skipped; a level
                    ' with no start month applies all year.
                    If (DateTime.Compare(tmp_start_date, seasondt) < 0 And DateTime.Compare(tmp_end_date, seasondt) > 0) Or Len(season_start_month) <= 0 Then
                        Dim analytic_method_formatted As String = ""

                        If analytic_method.Length > 0 Then
                            analytic_method_formatted = analytic_method.Replace("'", "''")
                        End If

                        Dim kb As New StringBuilder
                        ' Single quotes are doubled for the DataTable expression syntax; only
                        ' parameter rows with at least one warning limit and a non-empty unit
                        ' qualify.
                        kb.Append(String.Format("param_code='{0}' and action_level_code='{1}' and (warning_level is not null or warning_level_min is not null) and unit is not null and LEN(unit) > 0 ", cas_rn.Replace("'", "''"), Actionfound.Replace("'", "''")))
                        If schemaActionLevelMatrixCheck Then
                            kb.Append(String.Format("and matrix='{0}'", drow("sample_matrix_code")))
                        End If

                        Dim drParam() As DataRow = Efd.package.Tables("dt_action_level_parameter").Select(kb.ToString)

                        If drParam.Length > 0 Then
                            ' Only the first matching parameter row is used.
                            Dim drp As DataRow = drParam(0)

                            dr = parsed_result
                            ' Units are compared without regard to case. On a mismatch the result
                            ' is scaled by reported_unit to target_unit; for example 5 with a
                            ' factor of 1000 is compared as 5000. With no conversion row the error
                            ' is cleared and the whole method returns, so the remaining levels are
                            ' not checked.
                            If unit.ToLower <> drp("unit").ToString.ToLower Then
                                reported_unit = String.Format("reported_unit='{0}' and target_unit='{1}'", unit.Replace("'", "''"), drp("unit").ToString.Replace("'", "''"))
                                Dim drUnit() As DataRow = Efd.package.Tables("rt_unit_conversion_factor").Select(reported_unit)
                                If drUnit.Length > 0 Then
                                    unit_factor = Double.Parse(drUnit(0)("conversion_factor").ToString)
                                    dr = dr * unit_factor
                                Else
                                    RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                                    Exit Sub
                                End If
                            End If

                            ' With both limits, the result passes when param_wlm <= dr <=
                            ' param_wl, inclusive.
                            If Not drp.IsNull("warning_level") AndAlso Not drp.IsNull("warning_level_min") Then
                                Dim param_wl As Double = Double.Parse(drp("warning_level").ToString)
                                Dim param_wlm As Double = Double.Parse(drp("warning_level_min").ToString)

                                If Not wl.HasValue Then
                                    wl = Double.Parse(drp("warning_level").ToString)
                                End If

                                If Not wlm.HasValue Then
                                    wlm = Double.Parse(drp("warning_level_min").ToString)
                                End If

                                'select the highest level warning compared if it is already assigned
                                If param_wl > wl Then param_wl = wl
                                'select the lowest level warning min compared if it is already assigned
                                If param_wlm < wlm Then param_wlm = wlm

                                ' A passing result clears the error, stores the clamped limits for
                                ' later levels and skips the note check below.
                                If dr <= param_wl AndAlso dr >= param_wlm Then
                                    RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                                    wl = param_wl
                                    wlm = param_wlm
                                    Continue For
                                End If
                            ElseIf Not drp.IsNull("warning_level") Then
                                Dim param_wl As Double = Double.Parse(drp("warning_level").ToString)
                                If Not wl.HasValue Then
                                    wl = Double.Parse(drp("warning_level").ToString)
                                End If

                                'select the highest level warning compared if it is already assigned
                                If param_wl > wl Then param_wl = wl

                                If dr <= param_wl Then
                                    RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                                    wl = param_wl
                                    Continue For
                                End If
                            ElseIf Not drp.IsNull("warning_level_min") Then
                                Dim param_wlm As Double = Double.Parse(drp("warning_level_min").ToString)
                                If Not wlm.HasValue Then
                                    wlm = Double.Parse(drp("warning_level_min").ToString)
                                End If

                                'select the lowest level warning min compared if it is already assigned
                                If param_wlm < wlm Then param_wlm = wlm

                                If dr >= param_wlm Then
                                    RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                                    wlm = param_wlm
                                    Continue For
                                End If
                            Else
                                RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                                Continue For
                            End If

                            ' Reached only when the result is outside the limits. A ">" qualifier
                            ' with a note of ">ok" (any case) clears the error; the two tests are
                            ' exact opposites, so every other case adds it.
                            condition = drp("warning_level_note").ToString
                            If qualifier = ">" AndAlso condition.ToLower = ">ok" Then
                                RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                            End If

                            If qualifier <> ">" OrElse condition.ToLower <> ">ok" Then
                                AddError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                            End If
                        Else
                            ' An in-season level without a usable parameter row clears the error.
                            RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
                        End If
                    End If

                Next

            Else
                RemoveError(e.Row, e.Row.Table.Columns(columnName), EddErrors.UnexpectedValue)
            End If

        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            ' Clears the error on the fixed result_value column, not on columnName.
            RemoveError(e.Row, e.Row.Table.Columns("result_value"), EddErrors.UnexpectedValue)
        End Try

        drow = Nothing

    End Sub

    ''' <summary>
    ''' Fills calc_vol_purge_method from custom_field_5 of the purge parameter row that matches the
    ''' remapped VOL_PURGE code and the site's purge action level. If the prerequisites fail it
    ''' writes an empty string. If no row matches, or custom_field_5 is null, the column is left as
    ''' it was, and errors are only logged.
    ''' </summary>
    Private Sub GetPurgeCalcMethodRef(ByVal e As DataColumnChangeEventArgs)

        If Not IsEdge Then Exit Sub

        Dim actionlevel As String = String.Empty
        Dim actionlevelNote As String = String.Empty
        Dim hasActionLevel As Boolean
        Dim VOL_PURGE_cas As String

        ' This lookup runs before the Try, so an exception here is not caught by this method.
        VOL_PURGE_cas = GetCachedRemapInternal("cas_rn", "VOL_PURGE", "edge_alert_purge", Efd.package)
        Dim tmprow As DataRow = e.Row

        Try

            Dim siteid As String = tmprow("sys_loc_code").ToString.Trim()

            ' primaryorsecondary is passed as it stands to pick the site's purge action level
            ' code.
            actionlevelNote = getPurgeActionlevel(siteid, primaryorsecondary)
            actionlevelNote = actionlevelNote.ToString.Trim()

            hasActionLevel = IsActionLevel(siteid)
            Dim calcvolpurgemethod As String = String.Empty

            If Not Efd.package.Tables.Contains("dt_action_level_parameter") OrElse _
                Efd.package.Tables("dt_action_level_parameter").Rows.Count = 0 OrElse _
                VOL_PURGE_cas.Length <= 0 OrElse _
                Not hasActionLevel Then
                tmprow("calc_vol_purge_method") = calcvolpurgemethod
            Else

                Dim casrn As String = VOL_PURGE_cas
                Dim actionlevelcode As String = String.Empty

                ' A row qualifies when any of action_level, action_level_note or custom_field_5 is
                ' set, but only custom_field_5 is read, from the first match.
                Dim actionlevel_filter As String = String.Format( _
                                        "param_code='{0}' and action_level_code='{1}' " & _
                                        "and (action_level is not null or action_level_note is not null or custom_field_5 is not null)  ", _
                                        casrn.Replace("'", "''"), actionlevelNote.Replace("'", "''"))

                Dim drParam() As DataRow = Efd.package.Tables("dt_action_level_parameter").Select(actionlevel_filter)

                If drParam.Length > 0 Then
                    Dim drp As DataRow = drParam(0)
                    If Not drp.IsNull("custom_field_5") Then
                        tmprow("calc_vol_purge_method") = drp("custom_field_5")
                    End If
                End If

            End If

        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try

        tmprow = Nothing
    End Sub

    ''' <summary>
    ''' Maps the stored method to a label without regard to case: "casing volume" gives "Well" and
    ''' "equipment volume" gives "Pump+Flowcell+Tubing". Any other non-empty text is returned
    ''' unchanged, and empty or null (which ToString renders as "") gives "Well". The Object return
    ''' always holds a String.
    ''' </summary>
    Public Function Get_purgecalcmethod(ByVal eddRow As DataRow) As Object
        Dim calcmethod As String = String.Empty
        If eddRow("calc_vol_purge_method").ToString.Length > 0 Then
            calcmethod = eddRow("calc_vol_purge_method").ToString

            Select Case calcmethod.ToLower
                Case "casing volume"
                    calcmethod = "Well"
                    Return calcmethod
                Case "equipment volume"
                    calcmethod = "Pump+Flowcell+Tubing"
                    Return calcmethod
                Case Else
                    calcmethod = calcmethod
            End Select

        Else
            calcmethod = "Well"
        End If
        Return calcmethod
    End Function


#End Region
#End Region

End Class
