' Looks up field readings and purge data in the EDD dataset and checks required fields on rows as
' their columns change. The lookup functions filter the "FieldResults_v1" and "WaterLevel_Purge"
' tables of Efd by location, sample, parameter and an inclusive result_date window. They return 0
' or an empty string when no row matches. The check routines take the column-change event of a row
' and set or clear flags with the paired AddError and RemoveError calls. Most checks run only when
' IsEdge is true and IsLoading is false. Each check clears flags that no longer apply, so the row
' always reflects its current values.
Imports SyreRa.EDP


Imports System.Windows.Forms

Imports System.Text.RegularExpressions

Imports Microsoft.SqlServer.Types
Imports System.Data.SqlTypes
Imports System.Data.SqlClient

Imports SyreRa.Common.Logging




Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region "<Get Values from Table>"

    ''' <summary>
    ''' Returns the largest result_value among FieldResults_v1 rows for one location, sample and
    ''' cas_rn whose result_date falls inside the inclusive start and end bounds. Returns 0 when no
    ''' row matches, so a true maximum of 0 looks the same as no data. Double.Parse throws on an
    ''' empty or non-numeric result_value. Example: values 3.2, 5.1 and 4.0 give 3.2 as the seed,
    ''' then 5.1 replaces it and 4.0 does not, so the result is 5.1.
    ''' </summary>
    Public Function GetMaxFRvalue(ByVal casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal start_date As String, ByVal end_date As String) As Double
        Dim maxval As Double = 0
        Dim count As Integer = 0
        Dim rows As DataRow() = Nothing
        rows = CType(Efd, DataSet).Tables("FieldResults_v1").Select("sys_loc_code='" & sys_loc_code & "' and sys_sample_code='" & sys_sample_code & "' and " & _
                                             "result_date>='" & start_date & "' and result_date<='" & end_date & "' " & _
                                             " and cas_rn='" & casrn & "' ")
        If rows.Length > 0 Then
            For Each row As DataRow In rows
                ' The first row seeds the maximum instead of the starting 0, so all-negative
                ' readings such as -2 and -5 give -2, not 0.
                If count = 0 Then

                    maxval = Double.Parse(row("result_value").ToString())
                ElseIf Double.Parse(row("result_value").ToString()) > maxval Then

                    maxval = Double.Parse(row("result_value").ToString())
                End If
                count = count + 1
            Next

        End If
        Return maxval
    End Function
    ''' <summary>
    ''' Uses the same filter as GetMaxFRvalue but sorts by result_date descending and returns the
    ''' result_value of the first row, that is the most recent reading, not the largest. Returns 0
    ''' when nothing matches, and Double.Parse throws on a non-numeric value.
    ''' </summary>
    Public Function GetLastFRvalue(ByVal casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal start_date As String, ByVal end_date As String) As Double
        Dim maxval As Double = 0
        Dim row1 As DataRow = Nothing
        Dim rows As DataRow() = Nothing
        rows = CType(Efd, DataSet).Tables("FieldResults_v1").Select("sys_loc_code='" & sys_loc_code & "' and sys_sample_code='" & sys_sample_code & "' and " &
                                             "result_date>='" & start_date & "' and result_date<='" & end_date & "' " &
                                             " and cas_rn='" & casrn & "' ", " result_date desc")
        If rows.Length > 0 Then
            row1 = rows(0)
            maxval = Double.Parse(row1("result_value").ToString())
        End If

        Return maxval
    End Function
    ''' <summary>
    ''' Returns the most recent reading as the text "value|date", with result_value and result_date
    ''' joined by a pipe, or an empty string when no row matches. A null or empty casrn drops the
    ''' cas_rn condition, so the newest reading of any parameter for that location and sample is
    ''' used. Example: a latest result_value of 7.1 gives "7.1|" followed by that row's result_date
    ''' text.
    ''' </summary>
    Public Function GetMaxResultDateValue(ByVal casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String) As String
        Dim maxval As String = String.Empty

        Dim rows As DataRow() = Nothing
        If String.IsNullOrEmpty(casrn) Then

            rows = CType(Efd, DataSet).Tables("FieldResults_v1").Select("sys_loc_code='" & sys_loc_code & "' and sys_sample_code='" & sys_sample_code & "'", " result_date desc")
        Else

            rows = CType(Efd, DataSet).Tables("FieldResults_v1").Select("sys_loc_code='" & sys_loc_code & "' and sys_sample_code='" & sys_sample_code & "' " & " and cas_rn='" & casrn & "' ", " result_date desc")
        End If
        If rows.Length > 0 Then

            maxval = rows(0)("result_value").ToString() & "|" & rows(0)("result_date").ToString()
        End If
        Return maxval
    End Function
    ''' <summary>
    ''' Scans the same rows as GetMaxFRvalue but returns the result_date text of the row holding the
    ''' largest result_value, or an empty string when no row matches. The comparison is strictly
    ''' greater, so on a tie the row that Select returned first keeps its date.
    ''' </summary>
    Public Function GetMaxFRvalueDate(ByVal casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal start_date As String, ByVal end_date As String) As String
        Dim resultdate As String = String.Empty
        Dim maxval As Double = 0
        Dim count As Integer = 0
        Dim rows As DataRow() = Nothing
        rows = CType(Efd, DataSet).Tables("FieldResults_v1").Select("sys_loc_code='" & sys_loc_code & "' and sys_sample_code='" & sys_sample_code & "' and " &
                                             "result_date>='" & start_date & "' and result_date<='" & end_date & "' " &
                                             " and cas_rn='" & casrn & "' ")
        If rows.Length > 0 Then
            For Each row As DataRow In rows
                If count = 0 Then

                    maxval = Double.Parse(row("result_value").ToString())

                    resultdate = row("result_date").ToString()
                ElseIf Double.Parse(row("result_value").ToString()) > maxval Then

                    maxval = Double.Parse(row("result_value").ToString())

                    resultdate = row("result_date").ToString()
                End If
                count = count + 1
            Next

        End If
        Return resultdate
    End Function
    ''' <summary>
    ''' Finds the code of a purge action level. The text from getAlertPurgevalue for the location is
    ''' trimmed. When UseFacilityCode is "Y" in any case, a hyphen and GetFacilityCode() are
    ''' appended, and the whole is wrapped in braces. Rows of dt_action_level in Efd.package are
    ''' then matched with LIKE on a type containing "purge" and a desc containing that text.
    ''' Example: purge value A with facility B searches desc like '%{A-B}%'. Returns the
    ''' action_level_code of the first match, or an empty string.
    ''' </summary>
    Private Function getPurgeActionlevel(ByVal sys_loc_code As String, ByVal primaryorsecondary As String) As String
        Dim actionleveltype As String
        actionleveltype = "purge"
        Dim actionlevelvalue As String = String.Empty
        Dim actionlevelcode As String = String.Empty
        actionlevelvalue = getAlertPurgevalue(sys_loc_code).ToString.Trim
        If UseFacilityCode.ToUpper = "Y" Then
            actionlevelvalue = actionlevelvalue + "-" & GetFacilityCode()
        End If
        actionlevelvalue = "{" & actionlevelvalue & "}"

        Dim rowsaction As DataRow() = Nothing
        ' Only the word "secondary", in any case, adds the action_level_code condition, which
        ' reuses the caller's text as given. Any other value, primary included, takes the first
        ' row that matches on type and desc alone.
        If primaryorsecondary.ToLower = "secondary" Then
            rowsaction = CType(Efd.package, DataSet).Tables("dt_action_level").Select(String.Format("action_level_type like '%{0}%' and action_level_desc like '%{1}%' and action_level_code like '%{2}%'", actionleveltype, actionlevelvalue, primaryorsecondary))

        Else
            rowsaction = CType(Efd.package, DataSet).Tables("dt_action_level").Select(String.Format("action_level_type like '%{0}%' and action_level_desc like '%{1}%'", actionleveltype, actionlevelvalue))

        End If
        If rowsaction.Length > 0 Then
            actionlevelcode = rowsaction(0).Item("action_level_code").ToString
        End If

        Return actionlevelcode
    End Function
#End Region
#Region "<water_Level purge>"
    ''' <summary>
    ''' Returns the named column of the first WaterLevel_Purge row for the location and sample, as
    ''' trimmed text. Returns an empty string when no row matches. The field argument must name an
    ''' existing column or the DataRow indexer throws.
    ''' </summary>
    Public Function ReturnValueFromWLpurge(ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal field As String) As String
        Dim returnvalue As String = String.Empty
        Dim rows As DataRow() = Nothing
        rows = CType(Efd, DataSet).Tables("WaterLevel_Purge").Select("sys_loc_code='" & sys_loc_code & "' and sys_sample_code='" & sys_sample_code & "'")
        If rows.Length > 0 Then
            returnvalue = rows(0)(field).ToString.Trim

        End If
        Return returnvalue
    End Function

    ''' <summary>
    ''' Returns start_reading_date of the first matching WaterLevel_Purge row as text, or an empty
    ''' string when no row matches or the value is DBNull.
    ''' </summary>
    Private Function PurgeStartDateTime(ByVal sys_loc_code As String, ByVal sys_sample_code As String) As String
        Dim date_time As String = String.Empty
        Dim rows As DataRow() = Nothing
        rows = CType(Efd, DataSet).Tables("WaterLevel_Purge").Select("sys_loc_code='" & sys_loc_code & "' and sys_sample_code='" & sys_sample_code & "'")

        If rows.Length > 0 Then

            date_time = rows(0)("start_reading_date").ToString()
        End If
        Return date_time
    End Function


    'Purge

    Friend Sub EDGE_PurgeRequiredFields(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' Each branch below decides per column whether a RequiredField flag applies. A column
        ' counts as missing when it is DBNull or its text is empty. Columns that the chosen method
        ' does not use are cleared explicitly, so changing the method leaves no stale flags from
        ' the previous choice.
        Dim row As DataRow = e.Row
        ' The checks run only in EDGE and not while loading, for any non-null
        ' calc_vol_purge_method. An empty but
        ' non-null method, with EDGE on and not loading, falls to Case Else.
        If Me.IsEdge = True AndAlso Me.IsLoading = False AndAlso (row.IsNull("calc_vol_purge_method") = False Or row("calc_vol_purge_method").ToString.Length > 0) Then
            ' The method is lowercased but not trimmed, so "Pump+Tubing" matches its case, while a
            ' value with stray spaces falls to Case Else.
            Dim calcvolpurgemethod As String = row("calc_vol_purge_method").ToString.ToLower
            ' purge_vol_calc is cleared up front because only the historical case requires it, and
            ' that case sets the flag again when the value is missing.
            Me.RemoveError(e.Row, e.Row.Table.Columns("purge_vol_calc"), SyreRa.EDP.EddErrors.RequiredField)
            Select Case calcvolpurgemethod
                ' Pump plus tubing requires water_level_depth, pump_vol and the three tubing
                ' columns, and clears the flags on the flow-cell and well-geometry columns.
                Case "pump+tubing"
                    Me.RemoveError(e.Row, e.Row.Table.Columns("flowcell_vol"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    ' Both sides of Or are evaluated, which is harmless here because DBNull
                    ' converts to an empty string instead of throwing.
                    If row.IsNull("water_level_depth") = True Or row("water_level_depth").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    End If
                    If row.IsNull("pump_vol") = True Or row("pump_vol").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("pump_vol"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("pump_vol"), SyreRa.EDP.EddErrors.RequiredField)
                    End If
                    If row.IsNull("tubing_length") = True Or row("tubing_length").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
                    End If
                    If row.IsNull("tubing_diam") = True Or row("tubing_diam").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
                    End If
                    If row.IsNull("tubing_diam_unit") = True Or row("tubing_diam_unit").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                ' Same as pump+tubing, except that flowcell_vol becomes required and pump_vol is
                ' cleared.
                Case "pump+flowcell+tubing"
                    Me.RemoveError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("pump_vol"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), SyreRa.EDP.EddErrors.RequiredField)

                    If row.IsNull("water_level_depth") = True Or row("water_level_depth").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("tubing_length") = True Or row("tubing_length").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("tubing_diam") = True Or row("tubing_diam").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("tubing_diam_unit") = True Or row("tubing_diam_unit").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    End If


                    If row.IsNull("flowcell_vol") = True Or row("flowcell_vol").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("flowcell_vol"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("flowcell_vol"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                ' A well method requires well_diameter, diameter_unit, water_level_depth and
                ' measured_depth_of_well, and clears the pump, tubing and flow-cell columns.
                Case "well"
                    Me.RemoveError(e.Row, e.Row.Table.Columns("flowcell_vol"), SyreRa.EDP.EddErrors.RequiredField)

                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("pump_vol"), SyreRa.EDP.EddErrors.RequiredField)

                    If row.IsNull("well_diameter") = True Or row("well_diameter").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    End If
                    If row.IsNull("diameter_unit") = True Or row("diameter_unit").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("diameter_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("water_level_depth") = True Or row("water_level_depth").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("measured_depth_of_well") = True Or row("measured_depth_of_well").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    End If
                ' Same as well, except diameter_unit is not required and its flag is cleared.
                Case "well_l/f"
                    Me.RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("flowcell_vol"), SyreRa.EDP.EddErrors.RequiredField)

                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("pump_vol"), SyreRa.EDP.EddErrors.RequiredField)

                    If row.IsNull("well_diameter") = True Or row("well_diameter").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("water_level_depth") = True Or row("water_level_depth").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("measured_depth_of_well") = True Or row("measured_depth_of_well").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    End If
                ' Historical needs only purge_vol_calc.
                Case "historical"
                    Me.RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("flowcell_vol"), SyreRa.EDP.EddErrors.RequiredField)

                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("pump_vol"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    If row.IsNull("purge_vol_calc") = True Or row("purge_vol_calc").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("purge_vol_calc"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("purge_vol_calc"), SyreRa.EDP.EddErrors.RequiredField)
                    End If


                ' Any other text, an empty string included, gets the same rules as well_l/f:
                ' well_diameter, water_level_depth and measured_depth_of_well are required, and
                ' diameter_unit is not.
                Case Else
                    Me.RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("flowcell_vol"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("pump_vol"), SyreRa.EDP.EddErrors.RequiredField)

                    If row.IsNull("well_diameter") = True Or row("well_diameter").ToString.Length <= 0 Then

                        Me.AddError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("water_level_depth") = True Or row("water_level_depth").ToString.Length <= 0 Then
                        Me.AddError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    If row.IsNull("measured_depth_of_well") = True Or row("measured_depth_of_well").ToString.Length <= 0 Then

                        Me.AddError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

            End Select
        Else
            ' With no method, outside EDGE or while loading, every purge RequiredField flag is cleared.
            Me.RemoveError(e.Row, e.Row.Table.Columns("flowcell_vol"), SyreRa.EDP.EddErrors.RequiredField)
            Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam"), SyreRa.EDP.EddErrors.RequiredField)
            Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_diam_unit"), SyreRa.EDP.EddErrors.RequiredField)
            Me.RemoveError(e.Row, e.Row.Table.Columns("tubing_length"), SyreRa.EDP.EddErrors.RequiredField)
            Me.RemoveError(e.Row, e.Row.Table.Columns("pump_vol"), SyreRa.EDP.EddErrors.RequiredField)
            Me.RemoveError(e.Row, e.Row.Table.Columns("measured_depth_of_well"), SyreRa.EDP.EddErrors.RequiredField)
            Me.RemoveError(e.Row, e.Row.Table.Columns("water_level_depth"), SyreRa.EDP.EddErrors.RequiredField)
            Me.RemoveError(e.Row, e.Row.Table.Columns("well_diameter"), SyreRa.EDP.EddErrors.RequiredField)

            Me.RemoveError(e.Row, e.Row.Table.Columns("purge_vol_calc"), SyreRa.EDP.EddErrors.RequiredField)
            Me.RemoveError(e.Row, e.Row.Table.Columns("diameter_unit"), SyreRa.EDP.EddErrors.RequiredField)


        End If
        ' Only the local reference is cleared, and the row in the table is unchanged.
        row = Nothing
    End Sub

    Friend Sub EDGE_updatecontainer(ByVal e As System.Data.DataColumnChangeEventArgs)
        If Me.IsEdge = False Or Me.IsLoading = True Then
            Exit Sub
        End If


    End Sub

    Friend Sub CompositeCheck(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' Unlike the other checks this one does not skip while loading. A null composite_yn
        ' only clears the RequiredField flags of the dates.
        If Me.IsEdge = True AndAlso Me.Comp_Check.ToLower = "y" Then
            ' Comp_Check is compared case-insensitively with "y", and a null Comp_Check would
            ' throw on ToLower.
            Dim r As DataRow = e.Row
            If r("composite_yn") Is DBNull.Value = False Then
                ' For a composite sample both dates are required, and any Date01 flags are removed
                ' from both.
                If r("composite_yn").ToString.ToLower = "y" Then
                    If r("sample_start_date") Is DBNull.Value Then
                        Me.AddError(e.Row, e.Row.Table.Columns("sample_start_date"), SyreRa.EDP.EddErrors.RequiredField)

                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("sample_start_date"), SyreRa.EDP.EddErrors.RequiredField)
                    End If
                    If r("sample_end_date") Is DBNull.Value Then
                        Me.AddError(e.Row, e.Row.Table.Columns("sample_end_date"), SyreRa.EDP.EddErrors.RequiredField)

                    Else
                        Me.RemoveError(e.Row, e.Row.Table.Columns("sample_end_date"), SyreRa.EDP.EddErrors.RequiredField)
                    End If

                    Me.RemoveError(e.Row, e.Row.Table.Columns("sample_start_date"), SyreRa.EDP.EddErrors.Date01)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("sample_end_date"), SyreRa.EDP.EddErrors.Date01)

                Else
                    ' Any non-null value other than "y" clears the RequiredField flags and then
                    ' sets Date01 on both dates whatever they hold. A null composite_yn leaves
                    ' Date01 flags as they were.
                    Me.RemoveError(e.Row, e.Row.Table.Columns("sample_start_date"), SyreRa.EDP.EddErrors.RequiredField)
                    Me.RemoveError(e.Row, e.Row.Table.Columns("sample_end_date"), SyreRa.EDP.EddErrors.RequiredField)


                    Me.AddError(e.Row, e.Row.Table.Columns("sample_start_date"), SyreRa.EDP.EddErrors.Date01)
                    Me.AddError(e.Row, e.Row.Table.Columns("sample_end_date"), SyreRa.EDP.EddErrors.Date01)
                End If
            Else
                Me.RemoveError(e.Row, e.Row.Table.Columns("sample_start_date"), SyreRa.EDP.EddErrors.RequiredField)
                Me.RemoveError(e.Row, e.Row.Table.Columns("sample_end_date"), SyreRa.EDP.EddErrors.RequiredField)
            End If

            r = Nothing
        End If

    End Sub

    Friend Sub FilteredCheck(ByVal e As System.Data.DataColumnChangeEventArgs)
        If Me.IsEdge = False Or Me.IsLoading = True Then
            Exit Sub
        End If

        Dim filteredstr As String = "filtered_screened"
        Dim filtertypestr As String = "filter_type"

        Dim filtertypeval As String = String.Empty
        Dim filtertypeval1 As String = String.Empty

        Dim row As DataRow = e.Row

        ' The flag is cleared first, so it stays only when a check below sets it again. When
        ' filtered_screened or filter_type is null, the flag ends up cleared.
        Me.RemoveError(e.Row, e.Row.Table.Columns(filteredstr), SyreRa.EDP.EddErrors.IncorrectValue)

        If row(filteredstr) IsNot DBNull.Value AndAlso row(filtertypestr) IsNot DBNull.Value Then

            ' Strips every character except digits, commas and dots. Example: "0.45 um" becomes
            ' "0.45" and "10 micron" becomes "10", while text with no digits becomes empty and
            ' reaches the final Else.
            filtertypeval1 = Regex.Replace(row(filtertypestr).ToString.ToLower, "[^,.0-9]", "")
            If row(filteredstr).ToString.ToLower = "filtered" AndAlso filtertypeval1.Length > 0 Then
                Dim filtertype As String = filtertypeval1.ToString.Trim
                ' Filtered samples accept a 0.45 or 0.5 size, written with a dot or a comma as the
                ' decimal mark. Example: "0.450" fails because the comparison is exact.
                If (filtertype = "0.45" OrElse filtertype = "0.5" OrElse filtertype = "0.50" OrElse filtertype = "0,45" OrElse filtertype = "0,5" OrElse filtertype = "0,50") Then

                    Me.RemoveError(e.Row, e.Row.Table.Columns(filteredstr), SyreRa.EDP.EddErrors.IncorrectValue)
                Else

                    Me.AddError(e.Row, e.Row.Table.Columns(filteredstr), SyreRa.EDP.EddErrors.IncorrectValue)
                End If
            ElseIf row(filteredstr).ToString.ToLower = "screened" AndAlso filtertypeval1.Length > 0 Then
                Dim filtertype As String = filtertypeval1.ToString.Trim
                ' Screened samples accept only 10, 10.0 or 10,0. Example: "10.00" is flagged as an
                ' incorrect value.
                If (filtertype = "10" OrElse filtertype = "10.0" OrElse filtertype = "10,0") Then

                    Me.RemoveError(e.Row, e.Row.Table.Columns(filteredstr), SyreRa.EDP.EddErrors.IncorrectValue)
                Else

                    Me.AddError(e.Row, e.Row.Table.Columns(filteredstr), SyreRa.EDP.EddErrors.IncorrectValue)
                End If
            Else
                ' Any other filtered_screened value, or a filter_type with no digits, leaves the
                ' field unflagged.
                Me.RemoveError(e.Row, e.Row.Table.Columns(filteredstr), SyreRa.EDP.EddErrors.IncorrectValue)
            End If
        End If

        row = Nothing

    End Sub
#End Region


#Region "<percent Variance>"
    ''' <summary>
    ''' Reads the readings newest first. For percent 0 or 1, each slot stores the absolute change
    ''' between two consecutive readings. For other values it stores the older reading itself, so
    ''' the newest reading is never compared. Returns True only when actionlevel bounds the first
    ''' three slots. Example: readings 7.00, 7.05, 7.02 and 7.10 with percent 0 give changes 0.05,
    ''' 0.03 and 0.08. An actionlevel of 0.1 returns True, while 0.06 returns False because of 0.08.
    ''' </summary>
    Public Function GetVariance(ByVal casrn As String, ByVal sys_loc_code As String, ByVal sys_sample_code As String, ByVal start_date As String, ByVal end_date As String, ByVal actionlevel As Double, percent As Double) As Boolean
        Dim resultfound As Boolean = False
        Dim sdvalue As Double() = Nothing
        Dim resultavg As Double()
        Dim count As Integer = 0

        Dim rows As DataRow() = Nothing
        rows = CType(Efd, DataSet).Tables("FieldResults_v1").Select("sys_loc_code='" & sys_loc_code & "' and sys_sample_code='" & sys_sample_code & "' and " & _
                                             "result_date>='" & start_date & "' and result_date<='" & end_date & "' " & _
                                             " and cas_rn='" & casrn & "' ", "result_date DESC")
        If rows.Length > 0 Then
            For Each row As DataRow In rows
                ' resultavg grows to one slot per row and sdvalue to one fewer. Rows are newest
                ' first, and sdvalue(i) is filled while reading row i+1.
                ReDim Preserve sdvalue(count - 1)
                ReDim Preserve resultavg(count)
                resultavg(count) = Double.Parse(row("result_value").ToString())
                If count > 0 Then
                    If percent = 0 Or percent = 1 Then
                        sdvalue(count - 1) = Math.Abs(resultavg(count) - resultavg(count - 1))

                    Else

                        sdvalue(count - 1) = resultavg(count)
                    End If
                End If
                count = count + 1

            Next


            ' At least four rows are needed, and only the three most recent slots are tested.
            ' Fewer rows, or a percent outside 0 to 3, return False.
            If sdvalue.Length > 2 Then
                ' Select Case on a Double matches exact values only, so a percent such as 2.5
                ' matches no case and leaves the result False.
                Select Case percent
                    Case 0

                        If actionlevel >= sdvalue(0) AndAlso actionlevel >= sdvalue(1) AndAlso actionlevel >= sdvalue(2) Then
                            resultfound = True
                        End If
                    Case 1

                        ' Changes are scaled by 100 before the comparison. Example: a change of
                        ' 0.05 counts as 5, so an actionlevel of 6 passes for that slot.
                        If actionlevel >= sdvalue(0) * 100 AndAlso actionlevel >= sdvalue(1) * 100 AndAlso actionlevel >= sdvalue(2) * 100 Then
                            resultfound = True
                        End If
                    Case 2

                        ' Case 2 is strict and case 3 is inclusive. Example: actionlevel 8 against
                        ' stored readings 8, 7 and 6 returns False here but True under case 3.
                        If actionlevel > sdvalue(0) AndAlso actionlevel > sdvalue(1) AndAlso actionlevel > sdvalue(2) Then
                            resultfound = True
                        End If

                    Case 3
                        If actionlevel >= sdvalue(0) AndAlso actionlevel >= sdvalue(1) AndAlso actionlevel >= sdvalue(2) Then
                            resultfound = True
                        End If



                End Select


            End If


        End If


        Return resultfound
    End Function

    ''' <summary>
    ''' Computes a standard deviation in one pass from the count n, the sum and the sum of squares:
    ''' u = n·Σv² − (Σv)², divided by n·(n−s), where s is 0 for a population and 1 for a sample.
    ''' Example: values 2, 4 and 6 give 3·56 − 144 = 24. The sample result is √(24/6) = 2, and the
    ''' population result is √(24/9) ≈ 1.633. Fewer than two values return 0.
    ''' </summary>
    Private Shared Function CalculateStDev(ByVal values As Double(), ByVal entirePopulation As Boolean) As Double
        Dim ret As Double
        Dim count As Integer = 0
        Dim u As Double = 0
        Dim sumTotal As Double = 0
        Dim temp As Double = 0
        Dim s As Integer = 1
        If entirePopulation Then
            s = 0
        End If
        For Each v As Double In values
            sumTotal += v
            temp += v * v
            count += 1
        Next

        If count > 1 Then
            u = count * temp - sumTotal * sumTotal
            ' Rounding can make u slightly negative or tiny compared with the squared sum, and
            ' such cases become 0. A zero sum, as in -1 and 1, makes the ratio infinite, so the
            ' normal path still yields √2 ≈ 1.414.
            If (u / (sumTotal * sumTotal)) < (10 ^ -15) OrElse u < 0 Then
                u = 0
            Else
                u = u / (count * (count - s))
            End If
            ret = CDbl(Math.Sqrt(u))
        Else
            ret = 0

        End If
        Return ret
    End Function

#End Region


End Class
