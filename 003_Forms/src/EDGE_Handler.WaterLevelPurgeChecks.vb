' Handles column-change events on field data tables by switching on the lower-cased column name
' and running validation, purge-volume and purge-time calculations, and copy helpers for the
' edited row. The purge-time helpers convert a purge rate to the row's volume unit per second or
' per minute, then divide the equipment volume by that rate. Other helpers fill empty sampler,
' weather and geo sample code values from related values, check a data provider against a local
' table, then a reference table, then the database, and replace sys_sample_code through a custom
' object. Several helpers exit early while IsLoading is set, when IsEdge is false or on comment
' rows.
Imports System.Data
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.Common.Data
Imports SyreRa.EDP
Imports System.Windows.Forms
Imports log4net
Imports SyreRa.EDGE.GEDF
Imports SyreRa.EDGE.BaseForms


Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Column names are lower-cased before matching, so every case label must be lower-case; a
    ''' change to multiparameter_id matches a case with no body and does nothing.
    ''' </summary>
    Private Sub CheckMeasurement_equipment(sender As Object, e As DataColumnChangeEventArgs)
        Dim cname As String = e.Column.ColumnName.ToLower
        Select Case cname
            Case "multiparameter_id"
            Case "sys_loc_code"
                DataLoggerPresent(e)
        End Select
    End Sub

    Private Sub CheckOp_Check_Turb(sender As Object, e As DataColumnChangeEventArgs)
        Dim cname As String = e.Column.ColumnName.ToLower
        Select Case cname
            Case "reading"
                ' A null cell gives an empty string from ToString, so the range check runs only
                ' once both reading and standard hold a value, whichever of the two was edited
                ' last.
                If (e.Row("reading").ToString.Length > 0 AndAlso e.Row("standard").ToString.Length > 0) Then GetOpRangePercentPass(e, "turb", "Reading", "Standard")
            Case "standard"
                If (e.Row("reading").ToString.Length > 0 AndAlso e.Row("standard").ToString.Length > 0) Then GetOpRangePercentPass(e, "turb", "Reading", "Standard")
        End Select
    End Sub

    Private Sub CheckWell_Redevelopment(sender As Object, e As DataColumnChangeEventArgs)
        Dim cname As String = e.Column.ColumnName.ToLower
        Select Case cname
            Case "sys_loc_code"
                EDGE_ERR13(e)
        End Select
    End Sub

    ''' <summary>
    ''' Many cases repeat one test: EDGE_CALC03 runs when the purge calculation method is empty or
    ''' contains "Well". Contains is case-sensitive, so "Well volume" passes and "well volume" does
    ''' not. Because Or evaluates both sides, Get_purgecalcmethod is called twice each time.
    ''' </summary>
    Private Sub CheckWaterLevel_Purge(sender As Object, e As DataColumnChangeEventArgs)
        Dim cname As String = e.Column.ColumnName.ToLower
        Select Case cname
            ' These calls run in this sequence, so each later check sees the row as the earlier
            ' calculations left it.
            Case "water_level_depth"
                ERR03(e)
                EDGE_CALC01(e)
                EDGE_CALC02(e)
                If Len(Get_purgecalcmethod(e.Row).ToString()) = 0 Or (Get_purgecalcmethod(e.Row).ToString().Contains("Well")) Then EDGE_CALC03(e)
                HistoricalWaterLevelCheck(e)
                WaterLevelScreenDepthCheck(e)
                EDGE_WL_Warning(e)
            Case "lnapl_depth"
                EDGE_CALC01(e)
                EDGE_CALC02(e)
                If Len(Get_purgecalcmethod(e.Row).ToString()) = 0 Or (Get_purgecalcmethod(e.Row).ToString().Contains("Well")) Then EDGE_CALC03(e)
                HistoricalLNAPLCheck(e)

            Case "measured_depth_of_well", "dnapl_depth"
                EDGE_CALC01(e)
                EDGE_CALC02(e)
                If Len(Get_purgecalcmethod(e.Row).ToString()) = 0 Or Get_purgecalcmethod(e.Row).ToString.Contains("Well") Then EDGE_CALC03(e)

            Case "length_of_water_column", "depth_unit", "well_diameter", "diameter_unit", "calc_vol_purge_method"
                EDGE_CALC02(e)

                If Len(Get_purgecalcmethod(e.Row).ToString()) = 0 Or Get_purgecalcmethod(e.Row).ToString.Contains("Well") Then EDGE_CALC03(e)

            Case "vol_unit"
                UpdateWaterLevelPurgeUnit(e)

                ' An empty string never contains "Well", so this test passes exactly when a method
                ' is set; the inner test then skips the historical method, compared
                ' case-insensitively.
                If Len(Get_purgecalcmethod(e.Row).ToString()) <> 0 Or (Get_purgecalcmethod(e.Row).ToString().Contains("Well")) Then
                    If Get_purgecalcmethod(e.Row).ToString().ToLower <> "historical" Then EDGE_CALC_TUBEVOL(e)
                End If

                FlowCellPurgeTimeCalc(e)

            Case "tubing_length", "tubing_diam", "tubing_diam_unit", "pump_vol", "flowcell_vol", "drop_tubing_diam", "drop_tubing_length"

                Dim purgeMtd As String = Get_purgecalcmethod(e.Row).ToString()
                ' Exit Sub leaves the whole handler, so no tubing-volume calculation runs without
                ' a method or with the historical one.
                If String.IsNullOrEmpty(purgeMtd) OrElse purgeMtd.ToLower = "historical" Then Exit Sub
                EDGE_CALC_TUBEVOL(e)

            Case "well_volume", "well_volumes_to_purge"

                If Len(Get_purgecalcmethod(e.Row).ToString()) = 0 Or (Get_purgecalcmethod(e.Row).ToString().Contains("Well")) Then EDGE_CALC03(e)

            Case "measurement_time"

                ' Values of four characters or fewer are skipped, so "12:5" does nothing while
                ' "12:50" runs the checks and lookups below.
                If e.Row.IsNull("measurement_time") OrElse (e.Row("measurement_time").ToString.Length <= 4) Then Exit Sub
                EDGE_ERR06(e)
                getPrimaryorSecondaryPurge(e)
                GetHistoricalWaterLevelCheck(e)
                GetHistoricalLNAPLCheck(e)
                ' Runs after the historical lookups above, so the database volume calculation uses
                ' the values they just fetched.
                If Get_purgecalcmethod(e.Row).ToString().ToLower = "historical" Then EDGE_CALC_DBVOL(e)

            Case "use_secondary_purge_criteria"

                getPrimaryorSecondaryPurge(e)

            Case "historical_reference_elev"

                ERR03(e)
            Case "fld_qualifier"

                EDGE_WL_Warning(e)

            Case "start_reading_date"
                ' With a measurement time set, the measurement_time case has already refreshed
                ' purge criteria and historical volume, so only the flow data is updated here.
                If Not e.Row.IsNull("measurement_time") Then
                    UpdateFlowData(e.Row)
                Else
                    getPrimaryorSecondaryPurge(e)
                    If Get_purgecalcmethod(e.Row).ToString().ToLower = "historical" Then EDGE_CALC_DBVOL(e)
                    UpdateFlowData(e.Row)
                End If
            Case "purge_rate", "purge_rate_unit"

                FlowCellPurgeTimeCalc(e)

                ' CalculatePurgeTime writes calculated_time, so it runs only in EDGE mode and only
                ' when the table has that column.
                If IsEdge AndAlso e.Row.Table.Columns.Contains("calculated_time") Then
                    CalculatePurgeTime(e)
                End If

            Case "equipment_vol"
                FlowCellPurgeTimeCalc(e)

                If IsEdge AndAlso e.Row.Table.Columns.Contains("calculated_time") Then
                    CalculatePurgeTime(e)
                End If

            Case "purge_vol_unit"

                If IsEdge AndAlso e.Row.Table.Columns.Contains("calculated_time") Then
                    CalculatePurgeTime(e)
                End If
                EDGE_CALC02(e)

                If Len(Get_purgecalcmethod(e.Row).ToString()) = 0 Or (Get_purgecalcmethod(e.Row).ToString().Contains("Well")) Then EDGE_CALC03(e)

            Case "purge_vol_calc"

            Case "sys_loc_code"

                EDGE_ERR13(e)
                EDGE_GetWellDepth(e)
                EDGE_ERR06(e)
                RetrieveLNAPLCasRn(e)
                GetHistoricalWaterLevelCheck(e)
                HistoricalWaterLevelCheck(e)
                GetHistoricalLNAPLCheck(e)
                HistoricalLNAPLCheck(e)
                WaterLevelScreenDepthCheck(e)

        End Select
    End Sub

    ''' <summary>
    ''' Sets calculated_time to equipment_vol divided by purge_rate, with the rate first brought to
    ''' purge_vol_unit per second, rounded to 3 decimals. It returns without writing when a value or
    ''' unit is missing or a number does not parse. Example: equipment_vol 500 with purge_vol_unit
    ''' "mL" and a rate of 100 "mL/sec" needs no conversion and gives 5.
    ''' </summary>
    Private Sub CalculatePurgeTime(e As DataColumnChangeEventArgs)

        If String.IsNullOrWhiteSpace(e.Row("purge_rate").ToString) Then Return
        If e.Row.IsNull("purge_rate_unit") Then Return
        If String.IsNullOrWhiteSpace(e.Row("equipment_vol").ToString) Then Return
        If e.Row.IsNull("purge_vol_unit") Then Return

        Dim equipmentVol As Double
        Dim purgeRate As Double
        ' purgeRateUnit is inferred as Object from the row indexer, so its ToUpper call below is
        ' resolved at run time.
        Dim purgeRateUnit = e.Row("purge_rate_unit")
        Dim volUnit = e.Row("purge_vol_unit").ToString()
        Dim targetRateUnit = volUnit + "/sec"

        If Not Double.TryParse(e.Row("purge_rate").ToString, purgeRate) Then Return
        If Not Double.TryParse(e.Row("equipment_vol").ToString, equipmentVol) Then Return

        ' The comparison ignores case, so "ML/SEC" and "mL/sec" are treated as the same unit and
        ' no conversion is attempted.
        If Not purgeRateUnit.ToUpper = targetRateUnit.ToUpper Then
            'convert the purge rate so that it is in purge_vol_unit/sec
            Dim conversionFactor As Double? = GetConversionFactor(purgeRateUnit, targetRateUnit)
            ' When no factor is returned, the rate is used as entered; with a factor of 0.5, a
            ' rate of 100 becomes 50 and the time doubles.
            If conversionFactor.HasValue Then
                purgeRate = purgeRate * conversionFactor.Value         ' purgeRate is now in volUnit/sec

            End If
        End If
        ' A purge rate of zero is a Double division by zero, which yields Infinity, or NaN when
        ' the volume is also zero, rather than throwing.
        e.Row("calculated_time") = Math.Round((equipmentVol / purgeRate), 3)

    End Sub


    ''' <summary>
    ''' Works like CalculatePurgeTime but uses vol_unit per minute and 2 decimals, writing
    ''' flowcell_purge_time_min; for example, 250 mL at 100 mL/min gives 2.5.
    ''' </summary>
    Private Sub FlowCellPurgeTimeCalc(e As DataColumnChangeEventArgs)

        If String.IsNullOrWhiteSpace(e.Row("purge_rate").ToString) Then Return
        If e.Row.IsNull("purge_rate_unit") Then Return
        If String.IsNullOrWhiteSpace(e.Row("equipment_vol").ToString) Then Return
        If e.Row.IsNull("vol_unit") Then Return

        Dim equipmentVol As Double
        Dim purgeRate As Double
        Dim purgeRateUnit = e.Row("purge_rate_unit")
        Dim volUnit = e.Row("vol_unit").ToString()
        Dim targetRateUnit = volUnit + "/min"

        If Not Double.TryParse(e.Row("purge_rate").ToString, purgeRate) Then Return
        If Not Double.TryParse(e.Row("equipment_vol").ToString, equipmentVol) Then Return

        ' Matching ignores case here too; otherwise the rate is multiplied by a conversion factor
        ' when one is found.
        If Not purgeRateUnit.ToUpper = targetRateUnit.ToUpper Then
            'convert the purge rate so that it is in vol_unit/min
            Dim conversionFactor As Double? = GetConversionFactor(purgeRateUnit, targetRateUnit)
            If conversionFactor.HasValue Then
                purgeRate = purgeRate * conversionFactor.Value         ' purgeRate is now in volUnit/min

            End If
        End If
        e.Row("flowcell_purge_time_min") = Math.Round((equipmentVol / purgeRate), 2)

    End Sub


    Private Sub CheckDrillActivity(sender As Object, e As DataColumnChangeEventArgs)
        Dim cname As String = e.Column.ColumnName.ToLower
        Select Case cname
            Case "sys_loc_code"

                EDGE_PopulateDrillEvent(e)
        End Select
    End Sub


    ''' <summary>
    ''' Keeps the N_01 error in step with the changed cell: it is added while the cell is null and
    ''' removed once it holds a value.
    ''' </summary>
    Private Sub ERR01(e As DataColumnChangeEventArgs)
        If e.Row.IsNull(e.Column.ColumnName) = True Then
            AddError(e.Row, e.Column, EddErrors.N_01)
        Else
            RemoveError(e.Row, e.Column, EddErrors.N_01)
        End If
    End Sub

    ''' <summary>
    ''' Checks data_provider in widening steps and stops at the first match: the local DataProvider
    ''' table, then the rt_company table in the package, then a database query. An empty provider
    ''' clears the error. Without a connection, a provider missing from DataProvider is flagged
    ''' before rt_company is consulted.
    ''' </summary>
    Private Sub ERR07(e As DataColumnChangeEventArgs)

        If e.Row.IsNull("data_provider") Then
            RemoveError(e.Row, e.Column, EddErrors.N_07)
            Exit Sub
        End If

        Dim providerCode As String = e.Row("data_provider").ToString
        Dim result() As DataRow

        'First look for Data provider in table.
        result = DataProvider.Select(String.Format("data_provider='{0}'", providerCode.Replace("'", "''")))
        If result.Length > 0 Then
            RemoveError(e.Row, e.Column, EddErrors.N_07)
            Exit Sub
        End If

        'If there's no database connection then flag the error
        If Efd.package.Connection Is Nothing Then
            AddError(e.Row, e.Column, EddErrors.N_07)
            Exit Sub
        End If

        'Look for Data provider in reference table
        result = Efd.package.Tables("rt_company").Select(String.Format("company_code='{0}'", providerCode.Replace("'", "''")))
        If result.Length > 0 Then
            RemoveError(e.Row, e.Column, EddErrors.N_07)
            Exit Sub
        End If

        'If there's a database connection then query the database for the Data provider
        Efd.package.Connection.Open()
        Dim val As Object
        Try
            Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand
            cmd.CommandText = "select company_code from rt_company where company_code=@company_code"

            Dim pparam As IDbDataParameter = cmd.CreateParameter
            pparam.DbType = DbType.String
            pparam.ParameterName = "@company_code"
            pparam.Value = providerCode
            cmd.Parameters.Add(pparam)

            ' ExecuteScalar returns Nothing when the query finds no row, and that case is what
            ' flags the error below.
            val = cmd.ExecuteScalar()
        Finally
            Efd.package.Connection.Close()
        End Try

        If val Is Nothing Then
            AddError(e.Row, e.Column, EddErrors.N_07)
            Exit Sub
        End If

        RemoveError(e.Row, e.Column, EddErrors.N_07)

    End Sub



    ''' <summary>
    ''' Copies vol_unit into purge_vol_unit for interactive EDGE edits of non-comment rows. If
    ''' CheckWaterLevel_Purge handles this table's column events, the write re-enters it through the
    ''' purge_vol_unit case and recalculates purge time and volume.
    ''' </summary>
    Private Sub UpdateWaterLevelPurgeUnit(e As DataColumnChangeEventArgs)
        If IsLoading Then
            Exit Sub
        End If

        If IsEdge = False Then
            Exit Sub
        End If

        If Efd.IsCommentRow(e.Row) Then
            Exit Sub
        End If

        ' This name comparison is case-sensitive, unlike the lower-cased matching in the
        ' dispatchers.
        If (e.Column.ToString.Equals("vol_unit")) Then
            If Not e.Row.IsNull("vol_unit") Then
                e.Row("purge_vol_unit") = e.Row("vol_unit")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets edge_update_yn to "Y" when any other column changes, but only on rows whose flag
    ''' already has a value. Skipping edge_update_yn itself keeps its own write from recursing, and
    ''' writes to Errors or Line do not flag the row.
    ''' </summary>
    Private Sub UpdateEdgeUpdateYN(e As DataColumnChangeEventArgs)
        If IsLoading Then
            Exit Sub
        End If

        If IsEdge = False Then
            Exit Sub
        End If

        If Efd.IsCommentRow(e.Row) Then
            Exit Sub
        End If

        If (Not e.Column.ToString.Equals("edge_update_yn")) Then
            If (Not e.Row.IsNull("edge_update_yn")) Then
                If (Not e.Column.ToString.Equals("Errors")) AndAlso (Not e.Column.ToString.Equals("Line")) Then
                    e.Row("edge_update_yn") = "Y"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills an empty sampler from the row with the latest parsable sample_date, but only when the
    ''' edited row has a parsable sample_date. Detached rows are skipped because they are not yet in
    ''' the table that is searched.
    ''' </summary>
    Private Sub CopySampler(e As DataColumnChangeEventArgs)
        Dim aDate As DateTime
        If (IsLoading = True) Then Exit Sub

        If (IsEdge = False) Then Exit Sub

        If (Efd.IsCommentRow(e.Row) = True) Then Exit Sub

        If (e.Row.RowState = DataRowState.Detached) Then Exit Sub

        If e.Row.IsNull("sample_date") = False Then
            If (e.Row.IsNull("sampler") = True) Then
                If Date.TryParse(e.Row("sample_date").ToString(), aDate) = True Then
                    Dim arFALL() As System.Data.DataRow
                    ' The Len conditions pick rows where both sampler and sample_date have
                    ' content, so rows missing either are never candidates.
                    arFALL = e.Row.Table.Select(String.Format("Len([sampler]) > 0 AND Len([sample_date])>0"))
                    Dim newestDate As Date = Date.MinValue
                    Dim newestSampler As String = String.Empty
                    For Each arRow In arFALL
                        If (Efd.IsCommentRow(arRow) = True) Then Continue For
                        Dim testDate As Date
                        If Date.TryParse(arRow("sample_date"), testDate) Then
                            ' The strict greater-than means that among rows sharing the latest
                            ' date, the first one found supplies the sampler.
                            If testDate > newestDate Then
                                newestDate = testDate
                                newestSampler = arRow("sampler")
                            End If
                        End If
                    Next

                    If Not String.IsNullOrEmpty(newestSampler) Then
                        e.Row("sampler") = newestSampler
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Copies all seven weather fields from another row dated the same calendar day. It runs only
    ''' when PersistentWeatherData is set and every weather field on the edited row is empty.
    ''' </summary>
    Private Sub CopyWeatherConditions(e As DataColumnChangeEventArgs)
        Dim aDate As DateTime
        If (IsLoading = True) Then Exit Sub

        If (IsEdge = False) Then Exit Sub

        If (Efd.IsCommentRow(e.Row) = True) Then Exit Sub

        If (e.Row.RowState = DataRowState.Detached) Then Exit Sub
        If Not e.Row.IsNull("sample_date") Then
            If (e.Row.IsNull("air_temp") = True) AndAlso
                (e.Row.IsNull("wind_direction") = True) AndAlso
                (e.Row.IsNull("wind_speed") = True) AndAlso
                (e.Row.IsNull("precipitation") = True) AndAlso
                (e.Row.IsNull("cloud_cover") = True) AndAlso
                (e.Row.IsNull("humidity") = True) AndAlso
                (e.Row.IsNull("pressure") = True) AndAlso
                (PersistentWeatherData = True) Then

                If Date.TryParse(e.Row("sample_date").ToString(), aDate) = True Then
                    Dim arFALL() As System.Data.DataRow
                    arFALL = e.Row.Table.Select("Len([air_temp]) > 0 or Len([wind_direction]) > 0 or Len([wind_speed]) > 0 or Len([precipitation]) > 0 or Len([cloud_cover]) > 0 or Len([humidity]) > 0 or Len([pressure]) > 0")
                    ' The loop runs backwards and overwrites on every match, so the matching row
                    ' with the lowest index is the one whose values remain.
                    For i = arFALL.Count - 1 To 0 Step -1
                        If Not (e.Row Is arFALL(i)) Then
                            Dim testDate As Date
                            If Date.TryParse(arFALL(i)("sample_date").ToString(), testDate) = True Then
                                ' Only the date parts are compared, so rows on the same day match
                                ' whatever their times.
                                If (DateTime.Compare(aDate.Date, testDate.Date) = 0) Then
                                    e.Row("air_temp") = arFALL(i)("air_temp")
                                    e.Row("wind_direction") = arFALL(i)("wind_direction")
                                    e.Row("wind_speed") = arFALL(i)("wind_speed")
                                    e.Row("precipitation") = arFALL(i)("precipitation")
                                    e.Row("cloud_cover") = arFALL(i)("cloud_cover")
                                    e.Row("humidity") = arFALL(i)("humidity")
                                    e.Row("pressure") = arFALL(i)("pressure")
                                    ' AcceptChanges commits the row, so the copied values no
                                    ' longer count as pending changes and an added row becomes
                                    ' Unchanged.
                                    e.Row.AcceptChanges()
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds geo_sample_code as sys_loc_code, a hyphen, then sample_name; for example, "MW1" and
    ''' "S2" give "MW1-S2". A sys_loc_code starting with the first comment indicator character marks
    ''' a comment row and is left alone. If either part is empty, geo_sample_code is not touched.
    ''' </summary>
    Private Sub GeoSampleCode_LocSampleName(e As DataColumnChangeEventArgs)
        Dim sys_loc_code As String = Nothing
        Dim sample_name As String = Nothing
        Dim geo_sample_code As String = Nothing
        Dim isComment As Boolean = False

        If Not String.IsNullOrEmpty(e.Row("sys_loc_code").ToString) Then
            sys_loc_code = CType(e.Row("sys_loc_code"), String)
            If sys_loc_code.IndexOf(Efd.CommentIndicator(0)) = 0 Then
                'this is a comment - dont force a value in the geo_sample_code field
                isComment = True
            End If
        End If

        If isComment = False Then
            If Not String.IsNullOrEmpty(e.Row("sample_name").ToString) Then
                sample_name = CType(e.Row("sample_name"), String)
            End If
            If (Not String.IsNullOrEmpty(sys_loc_code)) AndAlso (Not String.IsNullOrEmpty(sample_name)) Then
                geo_sample_code = sys_loc_code + "-" + sample_name
                e.Row("geo_sample_code") = geo_sample_code
            End If
        End If

    End Sub

    Private Sub EDGE_CustomSampleId(e As DataColumnChangeEventArgs, adder As Integer)

        Dim oldVal As String = String.Empty
        Dim newVal As String
        Dim binStr As String
        Dim xComp As Double

        If (IsLoading = True) Then
            Exit Sub
        End If
        If (IsEdge = False) Then
            Exit Sub
        End If
        'cust_sample_code API does not exist
        If _customSampleCodeObject Is Nothing Then
            Exit Sub
        End If

        'Handling exception in this method
        Try

            Dim row As DataRow = e.Row
            Dim newIsNull As Boolean = String.IsNullOrEmpty(row("sys_sample_code").ToString())

            If newIsNull = True Then
                oldVal = String.Empty
            Else
                oldVal = row("sys_sample_code").ToString()
            End If

            newVal = e.Row("sys_sample_code").ToString()

            ' oldVal and newVal start out equal, so this block runs only if GetCustomSysSampleCode
            ' changes newVal, which VB allows when that parameter is passed by reference. AndAlso
            ' makes the call first, so the comparisons see the returned value.
            If CType(_customSampleCodeObject.GetCustomSysSampleCode(e.Row, e.Column.ColumnName, newVal), Boolean) AndAlso
                (Not String.IsNullOrEmpty(newVal)) AndAlso
                (oldVal <> newVal) Then

                ' Rows with an empty EDGE_rowID go through the duplicate check; rows that have one
                ' take the new code directly in the Else branch.
                If String.IsNullOrEmpty(row("EDGE_rowID").ToString) Then

                    binStr = String.Format("sys_sample_code='{0}'", newVal.Replace("'", "''"))

                    ' With copyCounter at 0, fewer than two rows with the code are accepted; at 1,
                    ' only zero matches are accepted.
                    xComp = Efd.Tables(e.Row.Table.TableName).Select(binStr).Count

                    If (xComp < (2 - copyCounter)) Then
                        'If the column has changed BUT as long as the sys_sample_code is NOT a dupe,
                        'populate the value in the cell being edited with the new value.
                        row("sys_sample_code") = newVal
                        'Check if Child-recs exist

                        Dim row_loc_code As String = row("sys_loc_code").ToString
                        ' Each other row of the normal sample type at this location that has a
                        ' code sets or clears parent_sample_code, so with several such rows the
                        ' last one processed wins.
                        Dim childRows() As DataRow = row.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, row_loc_code.Replace("'", "''")))
                        For Each AChild In childRows
                            If (AChild.Equals(e.Row) = False) Then
                                If Not (AChild("sys_sample_code") Is DBNull.Value) Then
                                    If Not e.Row.IsNull("sample_type_code") AndAlso
                                        ParentSampleCodeRequired(CType(e.Row("sample_type_code"), String)) = True Then
                                        row("parent_sample_code") = AChild("sys_sample_code")
                                    Else
                                        row("parent_sample_code") = DBNull.Value
                                    End If
                                End If
                            End If
                        Next

                        'updating sys_sample_code in Water/LevelPurge table with revised sys_sample_code
                        Dim arWL() As System.Data.DataRow
                        ' Rows in WaterLevel_Purge that still carry the old code at this location
                        ' are renamed, keeping them linked to the sample.
                        arWL = WaterLevel_Purge.Select(String.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", row("sys_loc_code").ToString().Replace("'", "''"), oldVal.Replace("'", "''")))
                        For Each arRow In arWL
                            arRow("sys_sample_code") = newVal
                        Next

                    Else

                        ' copyCounter is shared between calls, so toggling it here changes the
                        ' duplicate threshold on the next call.
                        If copyCounter = 0 Then
                            copyCounter = 1
                        Else
                            copyCounter = 0
                        End If
                        ' A duplicate gets a hyphen and FieldSample_v1's row count plus one
                        ' appended; "S1" with 7 rows there becomes "S1-8".
                        row("sys_sample_code") = newVal & "-" & (FieldSample_v1.Rows.Count + 1).ToString
                    End If
                Else
                    ' Unlike the branch above, this path does no duplicate check and leaves
                    ' WaterLevel_Purge rows unchanged.
                    row("sys_sample_code") = newVal
                    Dim loc_code As String = row("sys_loc_code").ToString
                    Dim arChildren() As System.Data.DataRow = row.Table.Select(String.Format("sample_type_code = '{0}' and sys_loc_code='{1}'", normalType, loc_code.Replace("'", "''")))

                    For Each aChild As DataRow In arChildren
                        If (aChild.Equals(e.Row) = False) Then
                            If Not (aChild("sys_sample_code") Is DBNull.Value) Then
                                If Not e.Row.IsNull("sample_type_code") AndAlso
                                    ParentSampleCodeRequired(CType(e.Row("sample_type_code"), String)) = True Then
                                    row("parent_sample_code") = aChild("sys_sample_code")
                                Else
                                    row("parent_sample_code") = DBNull.Value
                                End If
                            End If
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            ' Exceptions are logged and swallowed, so the row may keep any writes made before the
            ' failure.
            _Log.Error(ex.Message, ex)
        End Try
    End Sub

End Class
