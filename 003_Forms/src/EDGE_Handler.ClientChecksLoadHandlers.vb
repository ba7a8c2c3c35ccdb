' Partial class that holds the validation and load-time clean-up routines of an EddCustomHandler
' for field data tables. Column-change and row events call small checks that set or clear error
' flags through paired AddError and RemoveError calls, so running a check again undoes a flag it
' raised before. New rows can also create FieldBatchPartner rows that pair samples by location
' group. BeforeDataLoad sets IsLoading, which makes the event handlers skip their work during a
' bulk load. AfterDataLoad clears it and then reshapes each loaded table, and what it does depends
' on IsEdge, the interactive mode that DetermineIsEdge works out.
Imports SyreRa.EDP
Imports SyreRa.Common
Imports SyreRa.EDP.EDD.FileFormat.DelimitedDataTable
Imports SyreRa.EDD
Imports SyreRa.EDD.FileFormat
Imports SyreRa.EDP.Enums
Imports SyreRa.EDGE.Forms

Partial Public Class EDGE_Handler
  Inherits EddCustomHandler

  ' default segment types










#Region "CMS_Specific"

  ''' <summary>
  ''' Grades a calibration row as PASS or FAIL by checking whether the reading in Value falls inside
  ''' a tolerance around the standard in Cost. The Comment text sets the tolerance. Any missing,
  ''' empty or unparsable input gives FAIL.
  ''' </summary>
  Private Sub Duke_Calibration_Check(paramRow As DataRow)
    ' Cost of "N/A" means there is no standard to compare against, so the row fails.
    Dim couldPassVerification As Boolean = (Not paramRow.IsNull("Value") AndAlso Not paramRow.IsNull("Cost") AndAlso
                                             Not String.IsNullOrEmpty(paramRow("Value")) AndAlso
                                             Not String.IsNullOrEmpty(paramRow("Cost")) AndAlso
                                             Not (paramRow("Cost") = "N/A"))
    If couldPassVerification Then
      Dim valueAsDouble As Double = 0 '0%Sat or 0mg/L or 0NTU or 0uS/cm or 0mV
      Dim costAsDouble As Double = 0 '100%Sat or 8mg/L or 10NTU or 5000uS/cm or 180mV
      ' Comment must be present and both values must parse as Double, otherwise the result stays
      ' False and becomes FAIL.
      couldPassVerification = (couldPassVerification AndAlso Not paramRow.IsNull("Comment") AndAlso
                               Double.TryParse(paramRow("Value"), valueAsDouble) AndAlso
                               Double.TryParse(paramRow("Cost"), costAsDouble))

      If couldPassVerification Then
        Dim comment As String = paramRow("Comment")

        ' Percentage band. For example, Cost 100 gives a range of 97 to 104, so a Value of 98
        ' passes and 105 fails.
        If comment = "97-104%Sat" Then
          'cost should represent the Buffer (100) and NOT 100% Saturation
          Dim upperRange = costAsDouble * 1.04
          couldPassVerification = (costAsDouble * 0.97 <= valueAsDouble AndAlso valueAsDouble <= upperRange)
        Else
          Dim calFixAsString As String = String.Empty
          Dim calFix As Double = 0.2 '0.2mg/L or 6%Sat or 0.5NTU or 100uS/cm or 2.0mV
          'set calFix based on Comment (it is worded as %Accuracy) Ex: 97-104%Acc or +/- 0.5 NTU
          For Each fr In comment
            If "0123456789.".Contains(fr) Then
              calFixAsString &= fr
            End If
          Next
          ' If no number can be pulled from the comment, TryParse fails and the row is FAIL.
          couldPassVerification = (couldPassVerification AndAlso Double.TryParse(calFixAsString, calFix))
          ' The string tolerance is converted to a number implicitly in this arithmetic. For
          ' example, Cost 10 with "0.5" accepts a Value from 9.5 to 10.5, so 10.3 passes.
          couldPassVerification = (couldPassVerification AndAlso valueAsDouble >= costAsDouble - calFixAsString AndAlso valueAsDouble <= calFixAsString + costAsDouble)
        End If
      End If
    End If

    ' Removes one error type and adds the other, so a result that flips on a later check doesn't
    ' leave the old flag behind.
    If couldPassVerification Then
      paramRow("fld_qualifier_note") = "PASS"
      RemoveError(paramRow, paramRow.Table.Columns("fld_qualifier_note"), EddErrors.DataError)
      AddError(paramRow, paramRow.Table.Columns("fld_qualifier_note"), EddErrors.Warning)
    Else
      paramRow("fld_qualifier_note") = "FAIL"
      RemoveError(paramRow, paramRow.Table.Columns("fld_qualifier_note"), EddErrors.Warning)
      AddError(paramRow, paramRow.Table.Columns("fld_qualifier_note"), EddErrors.DataError)
    End If
  End Sub
  ''' <summary>
  ''' Links a new sample row to other samples whose sys_loc_code equals a group code of this row's
  ''' location. It copies each existing FieldBatchPartner row of those samples under the same
  ''' parent, with this sample as sys_sample_code. A matched sample that has no partner rows yet
  ''' contributes nothing.
  ''' </summary>
  Private Sub AddFieldBatchPartner(row As DataRow)
    Dim rows() As DataRow
    ' Single quotes in sample codes are doubled so the value stays valid inside the Select filter
    ' string.
    rows = Efd.Tables.Item("FieldBatchPartner").
            Select(String.Format("EDGE_parent_rowID = '{0}' and qc_sys_sample_code = '{1}'",
                                  row("EDGE_rowID").ToString,
                                  row("sys_sample_code").ToString.Replace("'", "''")))

    'do not want to create a row for NST samples
    If (row("sample_type_code").ToString.ToLower.Equals("nst") = False) Then
      ' Nothing is added when a partner row for this row's own ID and sample code already exists.
      If (0 >= rows.Length) Then
        Dim groupMembers() As DataRow
        ' Collects every group that lists this row's location as a member.
        groupMembers = Efd.package.Tables("rt_group_member").
                       Select(String.Format("member_code='{0}'",
                                             row("sys_loc_code").ToString.Replace("'", "''")))

        Dim group As New List(Of String)
        For Each group_member In groupMembers
          group.Add(group_member("group_code"))
        Next
        'this will have all the fieldsamples for the same facility
        'in our scenario
        Dim matchingSys_Loc As New List(Of DataRow)
        For Each r As DataRow In Efd.Tables("FieldSample_v1").Rows
          If group.Contains(r("sys_loc_code").ToString) Then
            matchingSys_Loc.Add(r)
          End If
        Next
        ' Without an EDGE_rowID the row can't be matched, so no partner rows are created.
        If False = String.IsNullOrEmpty(row("EDGE_rowID").ToString) Then

          For Each group_member In matchingSys_Loc
            Dim members() As DataRow =
            Efd.Tables("FieldBatchPartner").Select(
              String.Format("EDGE_parent_rowID = '{0}'",
                            group_member("EDGE_rowID").ToString))
            For Each member In members
              ' check to see if the row already exists
              Dim foundARow As DataRow()
              ' Matches on parent, QC sample and sample together, so the same pairing under one
              ' parent is never added twice.
              foundARow = Efd.Tables("FieldBatchPartner").
              Select(String.Format("EDGE_parent_rowID = '{0}' and qc_sys_sample_code = '{1}' and sys_sample_code = '{2}'", member("EDGE_parent_rowID").ToString, group_member("sys_sample_code").ToString.Replace("'", "''"), row("sys_sample_code").ToString.Replace("'", "''")))
              If (0 >= foundARow.Length) Then
                Dim r As DataRow = Efd.Tables("FieldBatchPartner").NewRow()
                r("EDGE_parent_rowID") = member("EDGE_parent_rowID").ToString
                r("sys_sample_code") = row("sys_sample_code")
                r("qc_sys_sample_code") = group_member("sys_sample_code")
                ' Each new partner row gets its own row ID before it joins the table.
                SetRowID(r)
                Efd.Tables("FieldBatchPartner").Rows.Add(r)
              End If
            Next
          Next
        End If
      End If
    End If

  End Sub
  ''' <summary>
  ''' NewRow event entry point. It does nothing outside interactive EDGE mode or while a load is
  ''' running, so bulk loading doesn't create partner rows.
  ''' </summary>
  Private Sub AddFieldBatchPartner(
            sender As Object,
            e As DataTableNewRowEventArgs)
    If IsEdge AndAlso Not IsLoading Then
      AddFieldBatchPartner(e.Row)
    End If
  End Sub

  ''' <summary>
  ''' Row-change counterpart that removes batch rows, guarded in the same way as the add handler.
  ''' </summary>
  Private Sub RemoveFieldBatchPartner(
            sender As Object,
            e As DataRowChangeEventArgs)
    If IsEdge AndAlso Not IsLoading Then
      RemoveBatchRows(e.Row)
    End If
  End Sub

  ''' <summary>
  ''' Flags the main form's EDD as modified for any column change except the table's line and error
  ''' bookkeeping columns, so internal updates to those don't count as user edits.
  ''' </summary>
  Private Sub DataColumChanged(sender As Object, e As DataColumnChangeEventArgs)
    Dim table = DirectCast(e.Row.Table, EddTable)
    If e.Column.Ordinal <> table._LineColumn AndAlso _
        e.Column.Ordinal <> table._ErrorColumn Then
      Main.GetInstance().EddModified = True
    End If
  End Sub

  ''' <summary>
  ''' When the row's code matches one of the names, the value column becomes required. The match is
  ''' case-insensitive because the code is upper-cased and the names are upper case. Rows with any
  ''' other code are left untouched, so existing flags on them remain.
  ''' </summary>
  Private Sub CheckParamEntered(paramRow As DataRow, paramCodeFieldName As String, paramValueName As String, paramCodeNames As List(Of String))
    If Not paramRow.IsNull(paramCodeFieldName) AndAlso paramCodeNames.Contains(paramRow(paramCodeFieldName).ToString.ToUpper) Then
      If paramRow.IsNull(paramValueName) OrElse String.IsNullOrEmpty(paramRow(paramValueName).ToString) Then
        AddError(paramRow, paramRow.Table.Columns(paramValueName), EddErrors.Required)
      Else
        RemoveError(paramRow, paramRow.Table.Columns(paramValueName), EddErrors.Required)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Makes the comment parameter (checkParamCode) required when any sibling parameter in the list
  ''' has the value Y. For example, if OF_INSP_COLOR=Y and OF_INSP_ADDCOMMENTS is blank, the
  ''' comments row gets a Required error. Filling it in, or changing the Y to N, clears the error.
  ''' </summary>
  Private Sub CheckRequiredIfPramaFlaggedAsYes(currentRow As DataRow, paramCodeNames As List(Of String), checkParamCode As String)
    checkParamCode = checkParamCode.ToUpper
    If currentRow.IsNull("param_code") Then
      Return
    End If
    ' Only edits to a listed parameter or to the comment parameter itself trigger the recheck.
    If String.IsNullOrEmpty(currentRow("param_code").ToString) OrElse _
        Not (paramCodeNames.Contains(currentRow("param_code").ToString.ToUpper) OrElse currentRow("param_code").ToString.ToUpper.Equals(checkParamCode)) Then
      Return
    End If


    Dim noError As Boolean = False
    Dim parentRowID As String = currentRow("EDGE_parent_rowID").ToString
    Dim rowFilter As String = String.Format("EDGE_parent_rowID = '{0}'", parentRowID)
    ' Siblings are the rows that share the same EDGE_parent_rowID.
    Dim allRowsWithSameParent = currentRow.Table.Select(rowFilter)
    For Each paramRow In allRowsWithSameParent
      If paramRow.IsNull("param_code") OrElse paramRow.IsNull("param_value") Then
        Continue For
      End If
      If paramCodeNames.Contains(paramRow("param_code").ToString.ToUpper) Then
        ' Here True means a Y was found. The first Y is enough, so the loop stops there.
        noError = Not String.IsNullOrEmpty(paramRow("param_value").ToString) AndAlso paramRow("param_value").ToString.ToUpper.Equals("Y")
        If noError Then
          Exit For
        End If
      End If
    Next

    rowFilter = String.Format("EDGE_parent_rowID = '{0}' AND param_code = '{1}'", parentRowID, checkParamCode)
    Dim checkRow() As DataRow = currentRow.Table.Select(rowFilter)
    If checkRow.Count > 0 Then
      ' A comment that is already filled in satisfies the rule.
      If Not checkRow(0).IsNull("param_value") AndAlso Not String.IsNullOrEmpty(checkRow(0)("param_value").ToString) Then
        noError = False
      End If
      ' Only the first matching comment row is flagged or cleared.
      If noError Then
        AddError(checkRow(0), checkRow(0).Table.Columns("param_value"), EddErrors.Required)
      Else
        RemoveError(checkRow(0), checkRow(0).Table.Columns("param_value"), EddErrors.Required)
      End If
    End If
  End Sub

  ''' <summary>
  ''' On column changes in field results at locations MP001A and MP002A, requires result_value when
  ''' cas_rn is PH, COND or DO.
  ''' </summary>
  Private Sub InspectionCheck_FieldResults_v1(sender As Object, e As DataColumnChangeEventArgs)
    Dim row As DataRow = e.Row
    If Not row Is Nothing AndAlso
        Not row.IsNull("sys_loc_code") Then
      If row("sys_loc_code").ToString.ToUpper.Equals("MP001A") OrElse row("sys_loc_code").ToString.ToUpper.Equals("MP002A") Then
        Dim requiredCodeNames As New List(Of String)
        requiredCodeNames.Add("PH")
        requiredCodeNames.Add("COND")
        requiredCodeNames.Add("DO")
        CheckParamEntered(e.Row, "cas_rn", "result_value", requiredCodeNames)
      End If
    End If
  End Sub
  ''' <summary>
  ''' Runs both inspection groups on every change. TDS_SAMPLETAKEN is checked on its own, with no
  ''' comment rule attached.
  ''' </summary>
  Private Sub InspectionCheck_SampleParameter_v1(sender As Object, e As DataColumnChangeEventArgs)
    Dim outfallOptions As New List(Of String)({"OF_INSP_COLOR",
                                                 "OF_INSP_OILFILM",
                                                 "OF_INSP_FLOATSOLIDS",
                                                 "OF_INSP_FOAM",
                                                 "OF_INSP_SETTSOLIDS",
                                                 "OF_INSP_SUSSOLIDS",
                                                 "OF_INSP_DEPOSITS"})
    CheckParamEntered(e.Row, "param_code", "param_value", outfallOptions)
    CheckRequiredIfPramaFlaggedAsYes(e.Row, outfallOptions, "OF_INSP_ADDCOMMENTS")

    Dim equipmentOptions As New List(Of String)({"EQ_INSP_LIFTSTATIONS",
                                                 "EQ_INSP_CLAR",
                                                 "EQ_INSP_SANDFILTER",
                                                 "EQ_INSP_BAGFILTER",
                                                 "EQ_INSP_MEDIA",
                                                 "EQ_INSP_DIVERSION",
                                                 "EQ_INSP_DISCHARGE"})
    CheckParamEntered(e.Row, "param_code", "param_value", New List(Of String)({"TDS_SAMPLETAKEN"}))
    CheckParamEntered(e.Row, "param_code", "param_value", equipmentOptions)
    CheckRequiredIfPramaFlaggedAsYes(e.Row, equipmentOptions, "EQ_INSP_ADDCOMMENTS")
  End Sub
  ''' <summary>
  ''' At locations MP001A and MP002A, compared case-insensitively, both sampler and sample_date are
  ''' required on field samples.
  ''' </summary>
  Private Sub InspectionCheck_FieldSample_v1(sender As Object, e As DataColumnChangeEventArgs)
    Dim row As DataRow = e.Row
    If Not row Is Nothing AndAlso
        Not row.IsNull("sys_loc_code") Then
      If row("sys_loc_code").ToString.Equals("MP002A", StringComparison.OrdinalIgnoreCase) OrElse row("sys_loc_code").ToString.Equals("MP001A", StringComparison.OrdinalIgnoreCase) Then
        If row.IsNull("sampler") OrElse String.IsNullOrEmpty(row("sampler").ToString) Then
          AddError(row, row.Table.Columns("sampler"), EddErrors.Required)
        Else
          RemoveError(row, row.Table.Columns("sampler"), EddErrors.Required)
        End If
        If row.IsNull("sample_date") OrElse String.IsNullOrEmpty(row("sample_date").ToString) Then
          AddError(row, row.Table.Columns("sample_date"), EddErrors.Required)
        Else
          RemoveError(row, row.Table.Columns("sample_date"), EddErrors.Required)
        End If

      End If
    End If
  End Sub

#End Region

#Region "BelleVo"

  ''' <summary>
  ''' Flags both columns NotMatch only when both hold non-blank values that differ. If either one is
  ''' blank, the flag is cleared.
  ''' </summary>
  Private Sub CheckFilterIDMatch(row As DataRow)
    If Not row.IsNull("custom_field_1") AndAlso Not String.IsNullOrWhiteSpace(row("custom_field_1")) AndAlso
       Not row.IsNull("custom_field_2") AndAlso Not String.IsNullOrWhiteSpace(row("custom_field_2")) AndAlso
       row("custom_field_1").ToString <> row("custom_field_2").ToString Then
      AddError(row, row.Table.Columns("custom_field_1"), EddErrors.NotMatch)
      AddError(row, row.Table.Columns("custom_field_2"), EddErrors.NotMatch)
    Else
      RemoveError(row, row.Table.Columns("custom_field_1"), EddErrors.NotMatch)
      RemoveError(row, row.Table.Columns("custom_field_2"), EddErrors.NotMatch)
    End If
  End Sub

  ''' <summary>
  ''' Skips the check while loading, when no custom handler is set, for comment rows and for
  ''' detached rows.
  ''' </summary>
  Private Sub CheckBelleVo(sender As Object, e As DataColumnChangeEventArgs)
    If Efd.CustomHandler Is Nothing OrElse IsLoading OrElse
          Efd.IsCommentRow(e.Row) OrElse
          e.Row.RowState = DataRowState.Detached Then
      Return
    End If

    CheckFilterIDMatch(e.Row)
  End Sub

#End Region

#Region "Completed Date"

  ''' <summary>
  ''' When note_category_1 equals "Closed" (a case-sensitive comparison), a missing or blank
  ''' completed_date raises error 107. Every other case removes that error.
  ''' </summary>
  Private Sub CheckCompletedDate(row As DataRow)
    If Not row.IsNull("note_category_1") AndAlso row("note_category_1").Equals("Closed") Then
      If row.IsNull("completed_date") OrElse String.IsNullOrWhiteSpace(row("completed_date")) Then
        AddError(row, row.Table.Columns("completed_date"), CType(107, EddErrors))
        ' The early return keeps the error that was just added from being removed by the line
        ' below.
        Return
      End If
    End If
    RemoveError(row, row.Table.Columns("completed_date"), CType(107, EddErrors))
  End Sub

  ''' <summary>
  ''' Uses the same guard conditions as the other column-change handler before it runs the
  ''' completed-date check.
  ''' </summary>
  Private Sub CheckChevron(sender As Object, e As DataColumnChangeEventArgs)
    If Efd.CustomHandler Is Nothing OrElse IsLoading OrElse
          Efd.IsCommentRow(e.Row) OrElse
          e.Row.RowState = DataRowState.Detached Then
      Return
    End If

    CheckCompletedDate(e.Row)
  End Sub

#End Region

#Region "Load Handlers"

  ''' <summary>
  ''' True when the app domain name starts with EDGE (ignoring case) and the current call stack
  ''' doesn't pass through Main.RunEDP. The result therefore depends on where the function is called
  ''' from.
  ''' </summary>
  Public Shared Function DetermineIsEdge() As Boolean
    Dim IsEdge As Boolean = AppDomain.CurrentDomain.FriendlyName.ToUpper.StartsWith("EDGE")
    ' Both sides are lower-cased so the text search ignores case.
    Dim nonInteractiveMode As Boolean = Environment.StackTrace.ToLower().Contains("SyreRa.EDGE.Forms.Main.RunEDP".ToLower)

    Return (IsEdge AndAlso (Not (nonInteractiveMode)))
  End Function

  ''' <summary>
  ''' Sets the flag that makes the event handlers skip their work. AfterDataLoad must be called
  ''' afterwards to clear it.
  ''' </summary>
  Public Sub BeforeDataLoad(table As EddTable)
    Me.IsLoading = True
  End Sub

  ''' <summary>
  ''' Clears the loading flag and then adjusts the table that was just loaded, based on its name and
  ''' on IsEdge. Loops that delete rows by index run backwards, so removing a row doesn't shift the
  ''' rows still to be visited.
  ''' </summary>
  Public Sub AfterDataLoad(table As EddTable)
    IsLoading = False

    ' In EDGE, a COC row with custom_field_4 set and lab_code empty gets lab_code copied from
    ' custom_field_4. This happens only if rt_company in the package has a matching company_code.
    If IsEdge AndAlso table.TableName.ToLower = "coc_v1" Then
      For i As Integer = table.Rows.Count - 1 To 0 Step -1
        If Not String.IsNullOrEmpty(table.Rows(i).Item("custom_field_4").ToString) AndAlso String.IsNullOrEmpty(table.Rows(i).Item("lab_code").ToString) Then
          Dim getTable As Boolean = Efd.Tables.Contains("rt_company")
          getTable = Efd.package.Tables.Contains("rt_company")

          If getTable Then
            Dim facility_var As String = table.Rows(i).Item("custom_field_4").ToString

            Dim rtrows() As DataRow = Efd.package.Tables("rt_company").Select(String.Format("company_code = '{0}'", facility_var))

            ' One match is enough, so the loop copies once and exits.
            For j As Integer = 0 To rtrows.Length - 1 Step 1
              Dim rtrow As DataRow = rtrows(j)
              table.Rows(i).Item("lab_code") = table.Rows(i).Item("custom_field_4")
              Exit For
            Next
          End If
        End If
      Next
    End If

    ' Drops four specific file entries and any row whose remark is edge_signature, all compared
    ' case-insensitively. File types of ".remove" are changed to ".xls".
    If table.TableName.ToLower = "files_v1" Then
      Dim file_name As String = String.Empty
      For i As Integer = table.Rows.Count - 1 To 0 Step -1
        file_name = table.Rows(i).Item("file_name").ToString


        If table.Rows(i).Item("file_name").ToString.ToLower = "samplecocspm_v1.txt" Then
          table.Rows.RemoveAt(i)
          ' The row at index i is gone, so the remaining tests for it are skipped.
          Continue For
        End If

        If table.Rows(i).Item("file_name").ToString.ToLower = "facility_readonly.txt" Then
          table.Rows.RemoveAt(i)
          Continue For
        End If

        If table.Rows(i).Item("file_name").ToString.ToLower = "edge_historical.txt" Then
          table.Rows.RemoveAt(i)
          Continue For
        End If

        If table.Rows(i).Item("file_name").ToString.ToLower = "contractmagspm_bottles.txt" Then
          table.Rows.RemoveAt(i)
          Continue For
        End If

        If table.Rows(i).Item("remark").ToString.ToLower = "edge_signature" Then
          table.Rows.RemoveAt(i)
          Continue For
        End If

        If table.Rows(i).Item("file_type").ToString.ToLower = ".remove" Then
          table.Rows(i).Item("file_type") = ".xls"
        End If
      Next
    End If

    ' Outside EDGE, the edge_historical table is emptied.
    If Not IsEdge AndAlso table.TableName.ToLower = "edge_historical" Then
      For i As Integer = table.Rows.Count - 1 To 0 Step -1
        table.Rows.RemoveAt(i)
      Next
    End If

    ' Outside EDGE, equipment rows marked N in edge_update_yn are removed. Rows with a null flag
    ' are kept.
    If IsEdge = False AndAlso table.TableName.ToLower = "equipment_v1" Then
      For i As Integer = table.Rows.Count - 1 To 0 Step -1
        If table.Rows(i).IsNull("edge_update_yn") = False Then
          If table.Rows(i).Item("edge_update_yn") = "N" Then
            table.Rows.RemoveAt(i)
          End If
        End If
      Next
    End If

    ' Outside EDGE, replaces the literal segment type codes with the handler's segment_* values.
    If table.TableName = "WellConstruction_v1" Then
      If Not IsEdge Then
        For i As Integer = table.Rows.Count - 1 To 0 Step -1
          If table.Rows(i).Item("segment_type") = "END_CAP" Then
            table.Rows(i).Item("segment_type") = Me.segment_END_CAP
          End If
          If table.Rows(i).Item("segment_type") = "SCREEN" Then
            table.Rows(i).Item("segment_type") = Me.segment_SCREEN
          End If
          If table.Rows(i).Item("segment_type") = "FILTER_PACK" Then
            table.Rows(i).Item("segment_type") = Me.segment_FILTER_PACK
          End If
          If table.Rows(i).Item("segment_type") = "GROUTED_ANNULUS" Then
            table.Rows(i).Item("segment_type") = Me.segment_GROUTED_ANNULUS
          End If
          If table.Rows(i).Item("segment_type") = "PROTECTIVE_COVER" Then
            table.Rows(i).Item("segment_type") = Me.segment_PROTECTIVE_COVER
          End If
          If table.Rows(i).Item("segment_type") = "SEAL" Then
            table.Rows(i).Item("segment_type") = Me.segment_SEAL
          End If
          If table.Rows(i).Item("segment_type") = "SUMP" Then
            table.Rows(i).Item("segment_type") = Me.segment_SUMP
          End If
          If table.Rows(i).Item("segment_type") = "SOLID_WELL_RISER" Then
            table.Rows(i).Item("segment_type") = Me.segment_SOLID_WELL_RISER
          End If
          If table.Rows(i).Item("segment_type") = "TOP_OF_CAP" Then
            table.Rows(i).Item("segment_type") = Me.segment_TOP_OF_CAP
          End If
          If table.Rows(i).Item("segment_type") = "BASE_BACKFILL" Then
            table.Rows(i).Item("segment_type") = Me.segment_BASE_BACKFILL
          End If
        Next
      End If
    End If

    ' Runs after the mapping above, so the helpers compare against the mapped segment values.
    If table.TableName = "WellConstruction_v1" Then
      If Not IsEdge Then
        For i As Integer = table.Rows.Count - 1 To 0 Step -1 'counts rows of the wellconstruction table
          EDGE_Depth(table.Rows(i), Me.segment_TOP_OF_CAP, Me.segment_SOLID_WELL_RISER, "start_depth") 'changes all start/end depths to a positive number for every segment_type = SOLID_WELL_RISER
          table.Rows(i).Item("inner_diameter") = GetInnerDiameter(table.Rows(i)) 'trims the inner_diameter value into just the inter_diameter value
          table.Rows(i).Item("outer_diameter") = GetOuterDiameter(table.Rows(i)) 'trims the outer_diameter value into just the outer_diameter value
          table.Rows(i).Item("diameter_unit") = GetUnitDiameter(table.Rows(i)) 'trims the unit_diameter value into either INCHES or FEET
          CommentEmptyRows(table.Rows(i)) 'Comments out any empty rows with no depth
          FillEmptyCAPDepth(table.Rows(i)) 'Fills empty depth of CAP rows
          PopulateWellDepth(table.Rows(i)) 'Adds depth to the beginning of the Segment if missing
        Next
      End If
    End If

    If table.TableName = "LocationParameter_v1" Then
      If Not IsEdge Then
        ' Removes the ACTIVITY_HEADER_ROW rows from the table and then deletes each row object.
        Dim omgRow() As DataRow = table.Select("parameter_code = 'ACTIVITY_HEADER_ROW'")
        For x As Integer = omgRow.Count - 1 To 0 Step -1
          table.Rows.Remove(omgRow(x))
          omgRow(x).Delete()
        Next
      End If
    End If

    If table.TableName = "Facility_Parameter" Then
      If Not IsEdge Then
        Dim omgRow() As DataRow = table.Select("param_code = 'ACTIVITY_HEADER_ROW'")
        For x As Integer = omgRow.Count - 1 To 0 Step -1
          table.Rows.Remove(omgRow(x))
          omgRow(x).Delete()
        Next
      End If
    End If

    If table.TableName = "WaterLevel_v1" Then
      If Not IsEdge Then
        For i As Integer = table.Rows.Count - 1 To 0 Step -1
          ' An empty or null dip_or_elevation defaults to DIP.
          If table.Rows(i).Item("dip_or_elevation").Equals(DBNull.Value) Or table.Rows(i).Item("dip_or_elevation").Equals(String.Empty) Then
            table.Rows(i).Item("dip_or_elevation") = "DIP"
          End If
        Next
      End If
    End If

    ' Fills in missing end depths. The two lithology layouts use different material and
    ' start-depth column names.
    If table.TableName = "Lithology_field_geo" Then
      For Each row As DataRow In table.Rows()
        If row.IsNull("End_Depth") Then
          row("End_Depth") = GetEndDepth(row, table.TableName.ToString, "material", "Depth")
        End If
      Next
    ElseIf table.TableName = "Lithology_v1" Then
      For Each row As DataRow In table.Rows
        If row.IsNull("end_depth") Then
          row("end_depth") = GetEndDepth(row, table.TableName.ToString, "material_type", "start_depth")
        End If
      Next
    End If

    ' Outside EDGE, field result rows for which PopulateCMSFieldResult returns False are dropped.
    If Not IsEdge Then
      If table.TableName.ToLower = "fieldresults_v1" Then
        For i As Integer = table.Rows.Count - 1 To 0 Step -1
          If Not PopulateCMSFieldResult(table.Rows(i)) Then
            table.Rows.RemoveAt(i)
          End If
        Next i
      End If
    End If

  End Sub

  Private Sub BlankTable(eddTable As EddTable)
    eddTable.Rows.Clear()
    ' Accepting changes after Clear leaves the table with no pending row changes.
    eddTable.AcceptChanges()
  End Sub

#End Region

#Region "Needed for COST Items."

  ''' <summary>
  ''' Outside EDGE, removes the rows whose sensor value is SENSOR_REMAP_ERROR but keeps comment
  ''' rows, then commits the table's changes.
  ''' </summary>
  Public Sub AfterResultsLoad(table As EddTable)
    Dim SENSOR_REMAP_KEY As String = "sensor"

    If Not IsEdge Then
      If table.Columns.Contains(SENSOR_REMAP_KEY) Then
        Dim foundRows() As DataRow

        foundRows = table.Select(String.Format("{0} = '{1}'", SENSOR_REMAP_KEY, "SENSOR_REMAP_ERROR"))
        For i As Integer = foundRows.Length - 1 To 0 Step -1
          Dim row As DataRow = foundRows(i)
          If Efd.IsCommentRow(row) Then
            Continue For
          End If
          table.Rows.Remove(row)
          row.Delete()
        Next
        table.AcceptChanges()
      End If

    End If
  End Sub

#End Region

  ''' <summary>
  ''' Reads and writes the pDisableSampleCodeGeneration field directly.
  ''' </summary>
  Public Property DisableSampleCodeGeneration As Boolean
    Get
      Return pDisableSampleCodeGeneration
    End Get
    Set(value As Boolean)
      pDisableSampleCodeGeneration = value
    End Set
  End Property

End Class
