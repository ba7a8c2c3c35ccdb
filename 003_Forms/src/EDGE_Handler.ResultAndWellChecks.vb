' Handles column-change events on EDD rows in two ways: checks that add or clear numbered errors
' on a column through AddError and RemoveError, and fill-ins that derive values such as the LNAPL
' group, thickness, sample codes, well depths, diameters and segment depths. Most work only when
' IsEdge is set, and some also skip while IsLoading. Lookups use DataTable.Select filter strings,
' with single quotes in row values doubled so a code such as O'Neil keeps the filter valid. Each
' check clears its own error code on the paths that pass, so a re-run after an edit removes a
' stale flag. Several fill-ins write into the same row or into sibling rows of the table, and
' those writes raise further column-change events.
Imports SyreRa.EDP

Partial Public Class EDGE_Handler
	Inherits EddCustomHandler


#Region "Local Value Calculations"
	''' <summary>
	''' Fills lnapl_cas_rn only while it is null. It stores the group_code of the first rt_group row
	''' whose group_type equals lnaplGroupCode and whose rt_group_member rows list this row's
	''' sys_loc_code as member_code. If no group matches, the column stays null.
	''' </summary>
	Private Sub RetrieveLNAPLCasRn(ByVal e As DataColumnChangeEventArgs)
		If e.Row.IsNull("lnapl_cas_rn") Then
			If (Efd.package.Tables.Contains("rt_group")) Then
				'Find all groups that are LNAPL
				Dim lnaplGroups As DataRow() = Efd.package.Tables("rt_group").Select(String.Format("group_type = '{0}'", lnaplGroupCode))
				Dim sysLocCode As String = Nothing
				Dim potentialGroupCode As String

				'Get sys_loc_code
				If Not e.Row("sys_loc_code").Equals(DBNull.Value) Then
					sysLocCode = CStr(e.Row("sys_loc_code"))
				End If

				' A DBNull sys_loc_code leaves sysLocCode as Nothing, so no group can match.
				If sysLocCode IsNot Nothing Then

					'Loop through each lnapl group and see if it contains the locations code
					For Each lnaplGroup As DataRow In lnaplGroups
						potentialGroupCode = CStr(lnaplGroup("group_code"))

						' Exit For makes the first matching group in rt_group order win when a
						' location belongs to several LNAPL groups.
						If Efd.package.Tables("rt_group_member").Select(String.Format("group_code = '{0}' and member_code = '{1}'", potentialGroupCode.Replace("'", "''"), sysLocCode.Replace("'", "''"))).Count > 0 Then
							e.Row("lnapl_cas_rn") = potentialGroupCode
							Exit For

						End If
					Next
				End If

			End If

		End If
	End Sub

	''' <summary>
	''' Writes thickness as text when CalculateDifferences succeeds with a positive value, and then
	''' clears error 105 on both source columns. A zero or negative result blanks the thickness and
	''' flags 105 on both columns. It returns early so those flags stay. A failed calculation blanks
	''' the thickness and clears 105.
	''' </summary>
	Public Overloads Sub GetLnaplThickness(ByVal dr As DataRow, ByVal waterLevelColumn As String, ByVal lnaplColumn As String, ByVal thicknessColumn As String)
		If IsLoading = False AndAlso IsEdge Then
			Dim thickness As Decimal
			' Assigning Nothing to a Decimal sets it to 0.
			thickness = Nothing

			If CalculateDifferences(dr(lnaplColumn).ToString(), dr(waterLevelColumn).ToString(), thickness) Then
				If thickness <= 0 Then
					dr(thicknessColumn) = String.Empty
					AddError(dr, dr.Table.Columns(lnaplColumn), 105)
					AddError(dr, dr.Table.Columns(waterLevelColumn), 105)
					Exit Sub
				Else
					dr(thicknessColumn) = thickness.ToString()
				End If
			Else
				dr(thicknessColumn) = String.Empty
			End If

			RemoveError(dr, dr.Table.Columns(lnaplColumn), 105)
			RemoveError(dr, dr.Table.Columns(waterLevelColumn), 105)
		End If
	End Sub
#End Region

#Region "LNAPL Error Checking"
	''' <summary>
	''' Reads ProposedValue, so it checks the value being written to the column rather than the
	''' value already stored. Error 104 is flagged on that column when the value parses to a decimal
	''' of 0 or below, for example "0" or "-1.5". Empty, non-numeric or positive values clear 104.
	''' </summary>
	Private Sub LnaplERR(ByVal e As DataColumnChangeEventArgs)
		If IsLoading = False AndAlso IsEdge Then

			Dim num As Decimal

			If Not String.IsNullOrEmpty(e.ProposedValue.ToString) Then
				If Decimal.TryParse(CStr(e.ProposedValue), num) Then
					If num <= 0 Then
						AddError(e.Row, e.Column, 104)
						Exit Sub
					End If

				End If
			End If

			RemoveError(e.Row, e.Column, 104)

		End If

	End Sub
#End Region

#Region " Qualifier Check at Error 17 "
	''' <summary>
	''' Uses the row's remark as method_analyte_group_code and its cas_rn to find
	''' rt_mth_anl_group_member rows. Each matching row is applied in turn, so a later row can
	''' change the outcome of an earlier one. If nothing matches, error 17 is left as it was.
	''' </summary>
	Private Sub EDGE_ERR00(ByVal e As System.Data.DataColumnChangeEventArgs)
		Dim row As DataRow = e.Row
		Try
			If row.IsNull("cas_rn") = False AndAlso row.IsNull("remark") = False Then
				Dim MatrixAnalyte As String = row("remark").ToString()
				Dim param_cas_rn As String = row("cas_rn").ToString()
				Dim ExpressionKey As String = String.Format("method_analyte_group_code='{0}' and cas_rn='{1}'", MatrixAnalyte.Replace("'", "''"), param_cas_rn.Replace("'", "''"))
				Dim Remark As DataRow() = Efd.package.Tables("rt_mth_anl_group_member").Select(ExpressionKey)
				For Each r As DataRow In Remark
					If Not String.IsNullOrEmpty(r("remark").ToString()) Then
						' A member remark containing EDGE_TEXT allows text results, so 17 is
						' cleared. Any other non-empty remark requires a numeric result_value, and
						' an empty result fails Double.TryParse here too.
						If r("remark").ToString().Trim().Contains("EDGE_TEXT") Then
							RemoveError(e.Row, e.Row.Table.Columns("result_value"), 17)
						Else
							Dim testDouble As Double
							If Not Double.TryParse(row("result_value").ToString(), testDouble) Then
								AddError(e.Row, e.Row.Table.Columns("result_value"), 17)
							End If
						End If


					Else
						Dim testDouble As Double
						' With no member remark, only a non-empty, non-numeric result is flagged.
						' For example, "ND" is flagged, while "" and "3.2" clear 17.
						If Not String.IsNullOrEmpty(row("result_value").ToString()) AndAlso Not Double.TryParse(row("result_value").ToString(), testDouble) Then
							AddError(e.Row, e.Row.Table.Columns("result_value"), 17)
						Else
							RemoveError(e.Row, e.Row.Table.Columns("result_value"), 17)
						End If
					End If
				Next

			End If

		Catch ex As Exception
			' Any exception, such as a missing table or column, is logged and error 17 is cleared
			' rather than left set.
			_Log.Error(ex.Message, ex)
			RemoveError(e.Row, e.Row.Table.Columns("result_value"), 17)
		End Try
		row = Nothing
	End Sub
#End Region

#Region " Action Levels WARNING on Level 13"
	''' <summary>
	''' Warning check for error 13 on result_value against action levels. Layers in actionLevelsList
	''' are tried in order. A layer applies when its Location is empty or equals sys_loc_code,
	''' ignoring case. A passing result returns at once with 13 cleared. A failing result sets 13
	''' but the loop continues, so a later applicable layer can still clear it.
	''' </summary>
	Private Sub EDGE_ERR01(ByVal e As System.Data.DataColumnChangeEventArgs)
		If Not IsEdge Then
			Exit Sub
		End If
		Dim row As DataRow = e.Row
		Try

			' Perform validation only if the required tables and row values are present
			If (Not efd.package.Tables.Contains("dt_action_level_parameter") OrElse Not efd.package.Tables.Contains("rt_unit_conversion_factor") OrElse efd.package.Tables("dt_action_level_parameter").Rows.Count = 0 OrElse (Me.actionLevelsList.Count = 0)) OrElse (row.IsNull("cas_rn") OrElse (row.IsNull("result_value") OrElse row.IsNull("result_unit")) OrElse (Me.schemaActionLevelMatrixCheck AndAlso row.IsNull("sample_matrix_code"))) Then
				RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
				Return
			End If

			Dim parsedResultValue As Double
			' Text results such as "ND" cannot be compared against numeric levels, so 13 is
			' cleared.
			If Not Double.TryParse(row("result_value").ToString(), parsedResultValue) Then
				RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
				Return
			End If

			Dim locationCode As String = row("sys_loc_code").ToString().Trim()

			For Each al As ActionLevel In Me.actionLevelsList
				' Each layer starts again from the parsed value, so a unit conversion applied for
				' one layer does not carry into the next.
				Dim resultValue As Double = parsedResultValue
				If String.IsNullOrEmpty(al.Location) OrElse String.Compare(al.Location, locationCode, True) = 0 Then
					' This layer applies

					' Check if this is a place holder layer for no action level
					If (al.Code = String.Empty) Then
						RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
						Return
					End If

					Dim param_cas_rn As String = row("cas_rn").ToString().Trim()
					Dim unit As String = row("result_unit").ToString().Trim()
					Dim method_analyte_id As String = CStr(If(Me.analytic_method.Length > 0, Me.analytic_method.Replace("'", "''"), Nothing))
					Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
					' Do not check rows where warning level is null
					sb.Append(String.Format("param_code='{0}' and action_level_code='{1}' and (warning_level is not null or warning_level_min is not null) and unit is not null and LEN(unit) > 0 ", param_cas_rn.Replace("'", "''"), al.Code.Replace("'", "''")))

					If (Me.schemaActionLevelMatrixCheck) Then
						sb.Append(String.Format("and matrix='{0}'", row("sample_matrix_code")))

					End If

					' Only the first matching parameter row is used. The filter already drops rows
					' that have neither warning bound or that have a blank unit.
					Dim r As DataRow() = Efd.package.Tables("dt_action_level_parameter").Select(sb.ToString())

					If r.Length > 0 Then
						Dim ActionLevel As DataRow = r(0)
						' Units are compared ignoring case, so "MG/L" and "mg/l" need no
						' conversion.
						If unit.ToLower() <> ActionLevel("unit").ToString().ToLower() Then
							' Need to convert unit
							Dim ucfFilterExpression As String = String.Format("reported_unit='{0}' and target_unit='{1}'", unit.Replace("'", "''"), ActionLevel("unit").ToString().Replace("'", "''"))

							Dim ucfRows As DataRow() = Efd.package.Tables("rt_unit_conversion_factor").Select(ucfFilterExpression)

							If ucfRows.Length <= 0 Then
								' Can't make thes comparisons without a conversion factor
								RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
								Return

							End If

							' Converts the result into the action level's unit by multiplication.
							' For example, 5 mg/L with a conversion_factor of 1000 becomes 5000
							' ug/L. A non-numeric factor or level makes Double.Parse throw, and
							' the Catch then clears 13.
							Dim conversionFactor As Double = Double.Parse(ucfRows(0)("conversion_factor").ToString())
							resultValue = (resultValue * conversionFactor)

						End If

						' Both bounds present means an inclusive range. With min 10 and max 100, a
						' result of 100 passes and a result of 101 is flagged.
						If Not (ActionLevel.IsNull("warning_level") OrElse ActionLevel.IsNull("warning_level_min")) Then
							Dim warning_level As Double = Double.Parse(ActionLevel("warning_level").ToString())
							Dim warning_level_min As Double = Double.Parse(ActionLevel("warning_level_min").ToString())

							' Check if this result meets the warning level criteria
							If resultValue <= warning_level AndAlso resultValue >= warning_level_min Then
								RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
								Return
							End If

						ElseIf Not ActionLevel.IsNull("warning_level") Then
							Dim warning_level As Double = Double.Parse(ActionLevel("warning_level").ToString())
							If resultValue <= warning_level Then
								RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
								Return
							End If

						ElseIf Not ActionLevel.IsNull("warning_level_min") Then
							Dim warning_level_min As Double = Double.Parse(ActionLevel("warning_level_min").ToString())
							If resultValue >= warning_level_min Then
								RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
								Return
							End If
						Else
							RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
							Return
						End If

						' This result point did not meet either warning criteria
						AddError(e.Row, e.Row.Table.Columns("result_value"), 13)

					Else
						RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)

					End If

				End If

			Next

		Catch ex As Exception
			_Log.Error(ex.Message, ex)
			RemoveError(e.Row, e.Row.Table.Columns("result_value"), 13)
		End Try
		row = Nothing
	End Sub
#End Region

#Region " Check Duplicate Sample_Code at Level 2, Assign new SampleCode"
	Private Sub EDGE_ERR02(ByVal e As System.Data.DataColumnChangeEventArgs)

		' Runs unless both IsLoading and IsEdge are set, and the inner IsEdge test then limits the
		' work to EDGE mode. It assigns sys_sample_code as loc-eN, or as loc-eN(start-end unit)
		' for SO matrix rows. SO rows without start_depth, end_depth or depth_unit are skipped.
		If Not IsLoading OrElse Not IsEdge Then

			Dim row As DataRow = e.Row
			Dim task_code As String

			'Check DataRows are not comments 
			If Not Efd.IsCommentRow(e.Row) Then
				If IsEdge AndAlso row.IsNull("sys_loc_code") = False AndAlso row.IsNull("sample_matrix_code") = False Then

					If Not (row("sample_matrix_code").ToString().ToUpper() = "SO" AndAlso (row.IsNull("start_depth") OrElse row.IsNull("end_depth") OrElse row.IsNull("depth_unit"))) Then

						task_code = row("task_code").ToString()
						Dim sGW As String
						Dim dGW As Double

						' A number in braces inside task_code, such as "T{5}", gives 5. A brace at
						' index 0 is not found by the "> 0" test, so "{5}" falls back to "1".
						If task_code.IndexOf("{") > 0 AndAlso task_code.IndexOf("}") > 0 Then

							sGW = task_code.Substring(task_code.IndexOf("{") + 1, task_code.IndexOf("}") - task_code.IndexOf("{") - 1)
						Else
							sGW = "1"
						End If

						' Count sys_sample_code like '{sys_loc_code}-e%' AND sys_loc_code = '{sys_loc_code}'

						Dim loc_code As String = row("sys_loc_code").ToString()
						' Other rows of the same location whose codes start with loc-e give the
						' highest sequence in use. SO rows and other matrices are numbered
						' separately.
						Dim filt As DataRow() = row.Table.Select(String.Format("sys_sample_code like '{0}-e%' and sys_loc_code='{0}'", loc_code.Replace("'", "''")))
						If filt.Length > 0 Then
							' The LIKE pattern ensures every matched code is at least uStart
							' characters long. For location MW-1, uStart is 4 + 2 = 6, so
							' "MW-1-e3" yields "3" and "MW-1-e2(0-2ft)" yields "2" before the
							' parenthesis.
							Dim uStart As Integer = loc_code.Length + ("-e").Length
							Dim newValue As Integer = 0
							Dim newValueDepth As Integer = 0
							For Each dr1 As DataRow In filt
								If Not dr1.Equals(e.Row) Then
									If dr1("sample_matrix_code").ToString().ToUpper() = "SO" Then

										Dim newSampleCode As String = dr1("sys_sample_code").ToString()
										Dim parsedInt As Integer

										Dim parenIndex As Integer = newSampleCode.IndexOf("(", uStart)
										If parenIndex >= 0 AndAlso Integer.TryParse(newSampleCode.Substring(uStart, parenIndex - uStart), parsedInt) Then
											If parsedInt > newValueDepth Then
												newValueDepth = parsedInt
											End If
										End If

									Else
										Dim newSampleCode As String = dr1("sys_sample_code").ToString()
										Dim parsedInt As Integer

										If Integer.TryParse(newSampleCode.Substring(uStart), parsedInt) Then
											If parsedInt > newValue Then
												newValue = parsedInt
											End If
										End If

									End If

								End If

							Next

							If row("sample_matrix_code").ToString().ToUpper() = "SO" Then
								' Continues the SO sequence. If the highest existing SO number is
								' 2, and the row has start 4, end 6 and unit ft, the code becomes
								' MW-1-e3(4-6ft).
								row("sys_sample_code") = String.Format("{0}-e{1}({2}-{3}{4})", loc_code, newValueDepth + 1, row("start_depth").ToString(), row("end_depth").ToString(), row("depth_unit").ToString())
							Else
								' The task-code number is used ahead of max+1 only while iGW is 0
								' and only when it is above the highest existing number. iGW is
								' then incremented, so later rows fall back to max+1. For example,
								' with e2 present and task "T{5}" the code becomes e5, and the
								' next row gets e6.
								If Int32.TryParse(sGW.ToString(), dGW) AndAlso iGW = 0 And dGW > newValue Then
									row("sys_sample_code") = String.Format("{0}-e{1}", loc_code, dGW)
									iGW = iGW + 1

								Else

									row("sys_sample_code") = String.Format("{0}-e{1}", loc_code, newValue + 1)
								End If

							End If
						Else
							' With no earlier codes at this location, SO rows start at e1, and
							' other rows take the task-code number or 1.
							If row("sample_matrix_code").ToString().ToUpper() = "SO" Then
								row("sys_sample_code") = String.Format("{0}-e1({1}-{2}{3})", loc_code, row("start_depth").ToString(), row("end_depth").ToString(), row("depth_unit").ToString())
							Else
								If Int32.TryParse(sGW.ToString(), dGW) Then
									row("sys_sample_code") = String.Format("{0}-e{1}", loc_code, dGW)
								Else
									row("sys_sample_code") = String.Format("{0}-e1", loc_code)
								End If
							End If

						End If

					End If
				End If
			End If

			row = Nothing
		End If

	End Sub
#End Region ' Field Sample Code

#Region " Check RESULT_VALUE is populated if CAS_RN is populated "
	Private Sub EDGE_ERR05(ByVal e As DataColumnChangeEventArgs)

		Dim row As DataRow = e.Row
		If IsEdge Then
			' Error 66 is always cleared first, whatever the outcome below.
			RemoveError(e.Row, e.Row.Table.Columns("result_value"), 66)

			' Error 15 is cleared when there is no cas_rn, when a result is present, or when the
			' result is blank but the row has a quantitation_limit, a "<" or ">" qualifier and
			' detect_flag N, which together describe a non-detect. Any other row that has a cas_rn
			' but no result is flagged.
			If row.IsNull("cas_rn") OrElse row.IsNull("result_value") = False OrElse (row.IsNull("result_value") AndAlso row.IsNull("quantitation_limit") = False AndAlso (row("qualifier").ToString().ToUpper() = "<" AndAlso row("detect_flag").ToString().ToUpper() = "N")) Then
				RemoveError(e.Row, e.Row.Table.Columns("result_value"), 15)

			ElseIf row.IsNull("cas_rn") OrElse row.IsNull("result_value") = False OrElse (row.IsNull("result_value") AndAlso row.IsNull("quantitation_limit") = False AndAlso (row("qualifier").ToString().ToUpper() = ">" AndAlso row("detect_flag").ToString().ToUpper() = "N")) Then
				RemoveError(e.Row, e.Row.Table.Columns("result_value"), 15)

			Else
				AddError(e.Row, e.Row.Table.Columns("result_value"), 15)
			End If
		End If

		row = Nothing
	End Sub
#End Region

#Region " Check IF total_depth is populated in Locations table for this sys_loc_code "
	Private Sub EDGE_GetWellDepth(ByVal e As System.Data.DataColumnChangeEventArgs)
		Try
			Dim dr As DataRow = e.Row

			' Only fills an empty measured_depth_of_well, and only when
			' populate_measured_depth_of_well is set. The value comes from the first
			' MEASURED_DEPTH row in EDGE_Historical for the location.
			If IsEdge AndAlso Me.populate_measured_depth_of_well AndAlso dr.IsNull("measured_depth_of_well") Then

				Dim wdrow As DataRow() = EDGE_Historical.Select(String.Format("value_parameter='MEASURED_DEPTH' and sys_loc_code='{0}'", dr("sys_loc_code").ToString.Replace("'", "''")))

				If wdrow.Length > 0 Then
					dr("measured_depth_of_well") = wdrow(0)("value")

					' The historical unit is copied only when depth_unit is blank, so a unit the
					' user entered is kept.
					If dr("depth_unit").ToString().Length = 0 Then
						dr("depth_unit") = wdrow(0)("unit")
					End If
				End If
			End If
			dr = Nothing

		Catch ex As Exception

			' Failures are only logged here. No error code is set, and the row keeps whatever
			' values were written before the exception.
			_Log.Error(ex.Message, ex)
		End Try
	End Sub
#End Region

#Region " Check IF total_depth is populated in Locations table for this sys_loc_code "
	Private Sub EDGE_GetWell_Info(ByVal e As System.Data.DataColumnChangeEventArgs)
		Try
			Dim dr As DataRow = e.Row

			If IsEdge Then

				' On every call in EDGE mode, copies the location's total_depth (only when
				' populate_measured_depth_of_well is set) and depth_to_top_of_screen from the
				' first matching Location_v1 row into the read-only columns. A blank source value
				' leaves the target as it was.
				Dim wdrow As DataRow() = Location_v1.Select(String.Format("sys_loc_code='{0}'", dr("sys_loc_code").ToString.Replace("'", "''")))

				If wdrow.Length > 0 Then
					If Not (wdrow(0)("total_depth").ToString() = "") AndAlso Me.populate_measured_depth_of_well Then
						dr("total_depth_readonly") = wdrow(0)("total_depth")
					End If

					If Not (wdrow(0)("depth_to_top_of_screen").ToString() = "") Then
						dr("top_of_screen_readyonly") = wdrow(0)("depth_to_top_of_screen")
					End If

				End If

			End If
			dr = Nothing

		Catch ex As Exception

			_Log.Error(ex.Message, ex)
		End Try
	End Sub
#End Region

#Region "Populate Well_Diameter and diameter_unit from Historical "

	Private Sub EDGE_ERR13(ByVal e As System.Data.DataColumnChangeEventArgs)
		Try

			Dim dr As DataRow = e.Row
			Dim basisWell As String = dr("sys_loc_code").ToString()

			' Fills only an empty well_diameter from the first inner_diameter row in
			' EDGE_Historical. diameter_unit is overwritten with that row's unit at the same time,
			' so the value and its unit stay paired.
			If IsEdge AndAlso dr.IsNull("well_diameter") Then
				Dim wdrow As DataRow() = EDGE_Historical.Select(String.Format("value_parameter='inner_diameter' and sys_loc_code='{0}'", basisWell.Replace("'", "''")))

				If wdrow.Length > 0 Then
					dr("well_diameter") = wdrow(0)("value")
					dr("diameter_unit") = wdrow(0)("unit")
				End If
			End If
			dr = Nothing

		Catch ex As Exception

			_Log.Error(ex.Message, ex)
		End Try
	End Sub
#End Region

#Region " Compat version 7.0 Well_Construction Tab - except validation rule "
	Private Sub EDGE_ERR010(ByVal e As System.Data.DataColumnChangeEventArgs)

		Dim row As DataRow = e.Row
		'Check DataRows are not comments

		If Not Efd.IsCommentRow(e.Row) Then
			If IsEdge AndAlso row.IsNull("sys_loc_code") = False AndAlso row.IsNull("segment_type") = False Then

				' A protective cover segment always gets an end_depth of "0", overwriting any
				' entered value.
				If row("segment_type").ToString() = Me.segment_PROTECTIVE_COVER Then
					row("end_depth") = "0"

				End If
			End If
		End If
		row = Nothing

	End Sub
#End Region

#Region " Populate OUTER_DIAMETER = INNER_DIAMETER + 0.05  "
	Private Sub EDGE_ERR11(ByVal e As System.Data.DataColumnChangeEventArgs)
		Dim Value As Double

		Dim row As DataRow = e.Row
		'Check DataRows are not comments 
		If Not Efd.IsCommentRow(e.Row) Then
			If IsEdge AndAlso row.IsNull("sys_loc_code") = False AndAlso row.IsNull("segment_type") = False Then

				Dim loc_code As String = row("sys_loc_code").ToString()

				' In DataTable expressions '*' is the wildcard and '_' is literal, so '*_CAP'
				' matches any segment type ending in _CAP. The other three patterns match exact
				' names.
				Dim filt As DataRow() = row.Table.Select(String.Format("(segment_type like '*_CAP' or segment_type like 'SOLID_WELL_RISER' or segment_type like 'PROTECTIVE_COVER' or segment_type like 'SCREEN')  and sys_loc_code='{0}'", loc_code.Replace("'", "''")))
				For Each dr1 As DataRow In filt

					' Only sibling rows at the location are updated, not the row being edited.
					' Each gets an outer_diameter of inner + 0.05, so an inner diameter of 2 gives
					' 2.05. Rows whose inner_diameter is not numeric keep their old
					' outer_diameter.
					If Not dr1.Equals(e.Row) Then
						If dr1("inner_diameter") IsNot DBNull.Value AndAlso Double.TryParse(CStr(dr1("inner_diameter")), Value) Then
							dr1("outer_diameter") = Value + 0.05
						End If
					End If
				Next
			End If
		End If

		row = Nothing

	End Sub
#End Region

#Region " Wells - Ojective 2090 "

	Private Sub EDGE_ERR12(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal startDepthColumn As String, ByVal endDepthColumn As String)

		Dim row As DataRow = e.Row

		' Acts only when both the start and end depth columns are empty. It sets the start to the
		' deepest numeric end depth among non-comment rows of the same location, compared ignoring
		' case. For example, with ends of 5 and 12.5 the start becomes 12.5.
		If IsEdge AndAlso row.IsNull(startDepthColumn) AndAlso Not row.IsNull("sys_loc_code") AndAlso row.IsNull(endDepthColumn) Then
			'select all 	
			Dim endDepthMax As Double = -1
			Dim endDepth As Double
			Dim dr1 As DataRow() = e.Row.Table.Select()

			For Each dr2 As DataRow In dr1
				If Not Efd.IsCommentRow(dr2) Then
					If dr2("sys_loc_code").ToString().ToUpper() = row("sys_loc_code").ToString().ToUpper() Then
						If dr2.IsNull(endDepthColumn) = False AndAlso Double.TryParse(dr2(endDepthColumn).ToString(), endDepth) AndAlso endDepth > endDepthMax Then
							endDepthMax = endDepth

						End If
					End If
				End If
			Next

			If endDepthMax >= 0 Then
				row(startDepthColumn) = endDepthMax
			End If

		End If
		row = Nothing
	End Sub
#End Region

#Region " Wells - Ojective 2081 "
	Private Sub EDGE_ERR07(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal Field1 As String, ByVal Field2 As String, ByVal isend As String)
		Dim Start_Depth As String
		Dim newstart_depth As String = String.Empty
		Dim newdepthunit As String = String.Empty

		Dim row As DataRow = e.Row
		' Assigning Nothing to a Double sets it to 0.
		Dim value As Double = Nothing

		If Not Efd.IsCommentRow(e.Row) Then

			If IsEdge AndAlso row.IsNull("sys_loc_code") = False AndAlso row.IsNull("segment_type") = False Then

				Dim sys_loc_code As String = row("sys_loc_code").ToString()
				Dim filt As DataRow() = row.Table.Select(String.Format("sys_loc_code='{0}'", (sys_loc_code.Replace("'", "''"))))
				' Takes start_depth and depth_unit from the Field2 segment among the other rows at
				' this location. If several match, the last one wins. If none match, both stay
				' empty and the Field1 rows below receive "".
				For Each dr As DataRow In filt
					If Not dr.Equals(e.Row) Then

						If dr("segment_type").ToString() = Field2 Then
							newstart_depth = dr("start_depth").ToString()
							newdepthunit = dr("depth_unit").ToString()
						End If
					End If
				Next

				' Start_Depth holds the location code here, not a depth.
				Start_Depth = row("sys_loc_code").ToString()

				Dim filt2 As DataRow() = row.Table.Select(String.Format("segment_type = '{1}' and sys_loc_code='{0}'", (Start_Depth.Replace("'", "''")), Field1))
				For Each dr As DataRow In filt2
					' Each Field1 segment row gets the Field2 start either as its end_depth or as
					' its start_depth. Top-of-cap and end-cap rows also get an end 0.05 deeper.
					' For example, a start of 3 gives an end of 3.05, and top-of-cap rows also
					' copy the unit.
					If (isend = "end_depth") Then
						dr("end_depth") = newstart_depth

					Else
						dr("start_depth") = newstart_depth

						If Field1 = Me.segment_TOP_OF_CAP Then
							dr("depth_unit") = newdepthunit

							If Double.TryParse(newstart_depth, value) Then
								dr("end_depth") = value + 0.05
							End If

						ElseIf Field1 = Me.segment_END_CAP Then

							If Double.TryParse(newstart_depth, value) Then
								dr("end_depth") = value + 0.05
							End If

						End If

					End If

				Next

			End If
		End If

		row = Nothing
	End Sub
#End Region

#Region "Well_CONSTRUCTION Objective 2052 "
	' Objective 2052 "From and To Depth" field
	Private Sub EDGE_ERR08(ByVal e As System.Data.DataColumnChangeEventArgs)
		' Gives each other top-of-cap or end-cap row at the location an end_depth 0.05 below its
		' numeric start_depth, so 0.5 becomes 0.55. It also gives them the diameter_unit of the
		' first solid-riser row in WellConstruction_v1.
		Dim newstart_depth As Double
		Dim depthunit As String = String.Empty
		Dim row As DataRow = e.Row

		If Not Efd.IsCommentRow(e.Row) Then

			If IsEdge AndAlso row.IsNull("sys_loc_code") = False AndAlso row.IsNull("segment_type") = False AndAlso row.IsNull("start_depth") = False Then

				Dim WellConstruction_v1 As DataRow() = Me.WellConstruction_v1.Select(String.Format("segment_type like '" & Me.segment_SOLID_WELL_RISER & "' and sys_loc_code='{0}'", row("sys_loc_code").ToString().Replace("'", "''")))

				' When there is no riser row or its unit is null, depthunit stays empty and the
				' cap rows receive an empty diameter_unit.
				If WellConstruction_v1.Length > 0 AndAlso WellConstruction_v1(0)("diameter_unit") IsNot DBNull.Value Then
					depthunit = WellConstruction_v1(0)("diameter_unit").ToString()
				End If

				Dim loc_code As String = row("sys_loc_code").ToString()
				Dim filt As DataRow() = row.Table.Select(String.Format("(segment_type like '" + Me.segment_TOP_OF_CAP + "' Or segment_type like '" + Me.segment_END_CAP + "' ) and sys_loc_code='{0}'", loc_code.Replace("'", "''")))
				For Each dr As DataRow In filt

					If Not dr.Equals(e.Row) Then
						If dr("start_depth") IsNot DBNull.Value AndAlso (Double.TryParse(CStr(dr("start_depth")), newstart_depth) AndAlso Not (dr("start_depth") = "-")) Then
							dr("end_depth") = newstart_depth + 0.05
							dr("diameter_unit") = depthunit
						End If
					End If
				Next

			End If

		End If
		row = Nothing

	End Sub
#End Region

End Class
