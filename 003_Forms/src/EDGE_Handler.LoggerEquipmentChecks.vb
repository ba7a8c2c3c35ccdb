' Handles field and logger data entry: it converts a recorded micropurge volume to liters, fills
' equipment codes from equipment marked in use at a location, flags whether a data logger is
' present, and keeps equipment install status in step with paired installed-flag and install-date
' parameters. It also picks an equipment code by matching a method group's equipment type against
' the equipment listed for a location. It also routes file opening by extension and table name to
' device-specific loaders, falling back to the library's generic loaders. The first three
' column-change handlers act only when IsEdge is true and IsLoading is false. They share the
' equipment table "dt_equipment" from Efd.package, and LoggerInstalledChecks needs equipment_code
' to be filled already, which PopulateDataLoggerInSession can do.
Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports System.Math
Imports System.Text.RegularExpressions
Imports System.Web
Imports SyreRa.Common
Imports SyreRa.EDP
Imports SyreRa.EDP.IO
Imports System.Linq
Imports log4net

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ''' <summary>
    ''' Reads the MICROPURGE_VOLUME entry for the row's location from EDGE_Historical, converts it
    ''' to liters and stores it in purge_vol_calc. It also requires EDGE_Historical to be loaded.
    ''' </summary>
    Private Sub EDGE_CALC_DBVOL(e As DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso EDGE_Historical IsNot Nothing Then
            Dim original_vol_purg_unit As String = Get_purgecalcmethod(e.Row).ToString
            Dim microPurgeVolume As Double = 0.0
            Dim vol_purg As Decimal = 0
            Dim vol_purg_unit As String = String.Empty
            Dim valueColumnName As String = "value"
            Dim unitColumnName As String = "unit"

            ' Apostrophes in the location code are doubled so the filter expression stays valid;
            ' only the first matching history row is used.
            Dim microPurgeRows As DataRow() = EDGE_Historical.Select(String.Format("sys_loc_code='{0}' and value_group = '{1}'", e.Row("sys_loc_code").Replace("'", "''"), "MICROPURGE_VOLUME"))

            ' The volume is used only if it parses as a Double and a unit is present; otherwise
            ' vol_purg stays 0 and the next check skips the write.
            If microPurgeRows.Length > 0 AndAlso Not microPurgeRows(0).IsNull(valueColumnName) _
                  AndAlso Double.TryParse(microPurgeRows(0)(valueColumnName), microPurgeVolume) _
                  AndAlso Not microPurgeRows(0).IsNull(unitColumnName) Then

                vol_purg_unit = microPurgeRows(0)(unitColumnName).ToString
                vol_purg = CDec(microPurgeVolume)
            End If

            ' With no unit or a volume of zero or less, purge_vol_calc is left as it was rather
            ' than cleared.
            If vol_purg_unit.Length > 0 AndAlso vol_purg > 0 Then
                With e.Row
                    Select Case vol_purg_unit.ToLower()
                        'case statement for the original unit input, purg_vol value is calculated by multiplying the original volumn with multiplier from different unit to liter
                        Case "gallon", "gal", "gal.", "g", "gallons"
                            vol_purg = vol_purg * 3.78541
                        Case "liter", "lit", "lit.", "l" 'l =liter 
                            vol_purg = vol_purg
                        Case "milliliter", "ml", "ml." 'ml is shortcut of milliliter
                            vol_purg = vol_purg * 0.001
                        ' An unrecognised unit leaves the number unchanged, so it is written as if
                        ' it were already in liters.
                        Case Else
                    End Select
                    ' Rounded to three decimals, e.g. 2 gallons gives 2 × 3.78541 = 7.57082,
                    ' stored as 7.571; 500 ml gives 0.5.
                    .Item("purge_vol_calc") = Math.Round(vol_purg, 3).ToString
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts a colon into four-character times, e.g. "0930" becomes "09:30"; every other input,
    ''' with or without a colon, is returned unchanged, and Nothing throws on IndexOf.
    ''' </summary>
    Private Function ConvertToTime(ByVal sampleTime As String) As String
        Dim result As String = String.Empty
        If sampleTime.IndexOf(":"c) > 0 And sampleTime.Length < 4 Then
            result = sampleTime
        ElseIf sampleTime.Length = 4 Then
            sampleTime = Left(sampleTime, 2) & ":" & Right(sampleTime, 2)
            result = sampleTime
        Else
            result = sampleTime
        End If
        Return result
    End Function
    ''' <summary>
    ''' Copies the equipment_code of the in-use equipment at the row's location onto equipment
    ''' activity rows and activity header rows; rows without a location are skipped.
    ''' </summary>
    Private Sub PopulateDataLoggerInSession(e As DataColumnChangeEventArgs)
        If IsEdge AndAlso Not IsLoading Then
            If e.Row("sys_loc_code").ToString.Length > 0 Then
                Try
                    Dim sysLocCode As String = ""
                    Dim eddEquipmentTable As DataTable = Nothing
                    Dim operationStatus As String = String.Empty


                    '   Get sys_loc_code in current eddrow.
                    sysLocCode = e.Row("sys_loc_code")

                    '   Equipment_Activity_InUse string
                    operationStatus = equipmentActivityInuse

                    '   Get equipment data table
                    If Efd.package.Tables.Contains("dt_equipment") Then
                        eddEquipmentTable = Efd.package.Tables("dt_equipment")
                    End If

                    If Not eddEquipmentTable Is Nothing Then
                        ' AndAlso binds tighter than OrElse, so this is true when activity_type
                        ' matches the equipment activity type or parameter_code is the header
                        ' marker.
                        If Not e.Row.IsNull("activity_type") AndAlso e.Row("activity_type") = equipmentActivityType OrElse _
                            Not e.Row.IsNull("parameter_code") AndAlso e.Row("parameter_code") = "ACTIVITY_HEADER_ROW" Then
                            Dim eddRows As DataRow() = eddEquipmentTable.Select(String.Format("sys_loc_code = '{0}' and operation_status = '{1}'", sysLocCode.Replace("'", "''"), operationStatus))
                            ' Only the first in-use equipment row is taken; when none exists the
                            ' row's equipment_code is left unchanged.
                            If eddRows.Count > 0 Then
                                e.Row("equipment_code") = eddRows(0).Item("equipment_code").ToString
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Errors are logged and swallowed, so the column change itself still goes
                    ' through.
                    _Log.Error(ex.Message, ex)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets datalogger_present to "Yes" and datalogger_specific to the first in-use equipment code
    ''' at the row's location, or datalogger_present to "No" when there is none. A null sys_loc_code
    ''' fails the string conversion, and that error is logged with no change to the row.
    ''' </summary>
    Private Sub DataLoggerPresent(e As DataColumnChangeEventArgs)
        If IsEdge AndAlso Not IsLoading Then
            Try
                Dim DataLoggerStat As String = "No"
                Dim sysLocCode As String = ""
                Dim eddEquipmentTable As DataTable = Nothing
                Dim OPERATION_STATUS As String = String.Empty


                '   Get sys_loc_code in current eddrow.
                sysLocCode = e.Row("sys_loc_code")

                '   Equipment_Activity_InUse string
                OPERATION_STATUS = equipmentActivityInuse

                '   Get equipment data table
                If Efd.package.Tables.Contains("dt_equipment") Then
                    eddEquipmentTable = Efd.package.Tables("dt_equipment")
                End If

                ' Without a dt_equipment table the lookup is skipped and the row is still marked
                ' "No".
                If Not eddEquipmentTable Is Nothing Then
                    Dim eddRows As DataRow() = eddEquipmentTable.Select(String.Format("sys_loc_code = '{0}' and operation_status = '{1}'", sysLocCode.Replace("'", "''"), OPERATION_STATUS))
                    If eddRows.Count > 0 Then
                        DataLoggerStat = "Yes"
                        ' On "No", datalogger_specific keeps whatever value it already had.
                        e.Row("datalogger_specific") = eddRows(0).Item("equipment_code").ToString
                    End If
                End If
                e.Row("datalogger_present") = DataLoggerStat
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Keeps Equipment_v1 in step with a pair of location parameters: the installed flag (Y/N) and
    ''' the install date. When one of the pair is edited, the other is looked up in
    ''' LocationParameter_v1 for the same location and equipment, and the two together decide the
    ''' equipment's status.
    ''' </summary>
    Private Sub LoggerInstalledChecks(e As DataColumnChangeEventArgs)
        Dim eddRow As DataRow = e.Row
        Dim sysLocCode As String = ""
        Dim equipmentCode As String = ""
        Dim lpInstalledParamCode As String = ""
        ' Acts only on equipment activity rows whose proposed value and equipment_code are both
        ' non-empty.
        If eddRow("activity_type").ToString.Equals(equipmentActivityType) AndAlso Not (e.ProposedValue.ToString.Equals(String.Empty) OrElse eddRow("equipment_code").ToString.Equals(String.Empty)) Then
            ' Chooses the counterpart parameter to look up; any other parameter code exits with no
            ' change.
            If eddRow("parameter_code").ToString.Equals(equipmentActivityInstalled) Then
                lpInstalledParamCode = equipmentActivityInstalledDate
            ElseIf eddRow("parameter_code").ToString.Equals(equipmentActivityInstalledDate) Then
                lpInstalledParamCode = equipmentActivityInstalled
            Else
                Exit Sub
            End If
            sysLocCode = eddRow("sys_loc_code").ToString
            equipmentCode = eddRow("equipment_code").ToString
            ' The counterpart is matched on location, parameter and equipment code; if it has not
            ' been entered yet, nothing is updated.
            Dim results As DataRow() = LocationParameter_v1.Select(String.Format("sys_loc_code = '{0}' AND parameter_code = '{1}' AND equipment_code = '{2}'", _
                                                                                  sysLocCode.Replace("'", "''"), lpInstalledParamCode, equipmentCode.Replace("'", "''")))
            If results.Count > 0 Then
                If lpInstalledParamCode = equipmentActivityInstalledDate Then
                    ' The edited row is the installed flag. "Y" takes install_date from the stored
                    ' date, sets status to in use and moves the equipment to this location, and
                    ' "N" only sets in storage. Any other value changes nothing.
                    If eddRow("parameter_value").ToString.Equals("Y") Then
                        ' Every equipment row with the same code, compared case-insensitively, is
                        ' updated, not just the first.
                        For Each retired As DataRow In Equipment_v1.Rows
                            If retired("equipment_code").ToString.ToUpper = equipmentCode.ToString.ToUpper Then
                                retired.Item("install_date") = results(0).Item("parameter_value").ToString
                                retired.Item("operation_status") = equipmentActivityInuse
                                retired.Item("sys_loc_code") = sysLocCode
                            End If
                        Next
                    ElseIf eddRow("parameter_value").ToString.Equals("N") Then
                        For Each dr As DataRow In Equipment_v1.Rows
                            If dr("equipment_code").ToString.ToUpper = equipmentCode.ToString.ToUpper Then
                                dr.Item("operation_status") = equipmentActivityInstorage
                            End If
                        Next
                    End If
                ElseIf lpInstalledParamCode = equipmentActivityInstalled Then
                    ' The edited row is the install date, and the stored flag decides. With "Y"
                    ' the newly entered date becomes install_date.
                    If results(0).Item("parameter_value").ToString.Equals("Y") Then
                        For Each dr As DataRow In Equipment_v1.Rows
                            If dr("equipment_code").ToString.ToUpper = equipmentCode.ToString.ToUpper Then
                                dr.Item("install_date") = eddRow("parameter_value").ToString
                                dr.Item("operation_status") = equipmentActivityInuse
                                dr.Item("sys_loc_code") = sysLocCode
                            End If
                        Next
                    ElseIf results(0).Item("parameter_value").ToString.Equals("N") Then
                        For Each dr As DataRow In Equipment_v1.Rows
                            If dr("equipment_code").ToString.ToUpper = equipmentCode.ToString.ToUpper Then
                                dr.Item("operation_status") = equipmentActivityInstorage
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Update empty EC code field with equipment code derived from Methods config SOP code and match telemetric equipment type.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckEquipmentCode(eddRow As DataRow) As String
        Dim equipmentCode As String = ""
        Dim sopCode As String = ""
        Dim DtEquipment As DataTable = Nothing
        Dim DtMeasEquipmentData As DataTable = Nothing
        Dim equipmentType As String = ""
        Dim equipmentTypeCodes As New List(Of String)
        Dim equipmentTypeCode As New Dictionary(Of String, String)
        Dim casrn As String = ""
        Dim sysLocCode As String = ""
        Dim resultCode As String = ""
        ' A row that already has an equipment code gets it back unchanged; the row itself is never
        ' modified here.
        equipmentCode = eddRow.Item("equipment_code").ToString
        sopCode = eddRow.Item("remark").ToString
        casrn = eddRow.Item("cas_rn").ToString
        sysLocCode = eddRow.Item("sys_loc_code").ToString
        If equipmentCode.Equals(String.Empty) Then
            If Not String.IsNullOrEmpty(sopCode) AndAlso Efd.package.Tables.Contains("rt_mth_anl_group_member") Then
                ' The remark column is used as the method analyte group code and matched together
                ' with the CAS number; only the first matching member row supplies the equipment
                ' type.
                Dim valueTemplateRows As DataRow() = Efd.package.Tables("rt_mth_anl_group_member").Select(String.Format("method_analyte_group_code = '{0}' AND cas_rn = '{1}'", sopCode, casrn))
                If valueTemplateRows.Count > 0 Then
                    equipmentType = valueTemplateRows(0).Item("equipment_type").ToString()

                    If Efd.Tables.Contains("measurement_equipment") Then
                        DtMeasEquipmentData = Efd.Tables("measurement_equipment")
                    End If
                    If Efd.package.Tables.Contains("dt_equipment") Then
                        DtEquipment = Efd.package.Tables("dt_equipment")
                    End If

                    ' Both the location's measurement equipment table and the equipment table must
                    ' exist, or the result stays empty.
                    If Not DtEquipment Is Nothing AndAlso Not DtMeasEquipmentData Is Nothing Then
                        Dim locRows As DataRow() = DtMeasEquipmentData.Select(String.Format("sys_loc_code = '{0}'", sysLocCode.Replace("'", "''")))
                        If locRows.Count > 0 Then

                            ' Every column value of the first measurement_equipment row for the
                            ' location is tried as a candidate code, including sys_loc_code itself
                            ' and nulls, which become empty strings.
                            For Each value As Object In locRows(0).ItemArray
                                Dim eqRows As DataRow() = DtEquipment.Select(String.Format("equipment_code = '{0}'", value.ToString.Replace("'", "''")))
                                ' A candidate wins only if exactly one equipment row has that code
                                ' and its type equals the method's type; the scan stops at the
                                ' first winner.
                                If eqRows.Count = 1 AndAlso eqRows(0).Item("equipment_type").ToString.Equals(equipmentType) Then
                                    resultCode = value
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            ' Empty when the SOP code is missing, no group member matches, a table is absent or no
            ' candidate has the right type.
            Return resultCode
        Else
            Return equipmentCode
        End If
    End Function
    ''' <summary>
    ''' Open a file
    ''' </summary>
    ''' <param name="filename">file to open</param>
    ''' <param name="Efd">definition to open to</param>
    ''' <param name="tablename">table name to open</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Open(filename As String, ByRef Efd As EddFormatDefinition, Optional tablename As String = "") As Boolean
        ' Nullable so that Nothing can mean no device loader ran, which triggers the generic
        ' fallback below.
        Dim success As Boolean?
        ' Device-specific routing only happens when IsEdge is set. The extension is lower-cased
        ' and the table name upper-cased, so constants such as "Horiba_U".ToUpper match regardless
        ' of case.
        If IsEdge Then
            Dim ext As String = Path.GetExtension(filename).ToLower
            Select Case ext
                Case ".xls", ".xlsx" 'excel workbook
                    Select Case tablename.ToUpper
                        Case "FIELD RESULTS_GENERIC"
                            success = LoadGenericFieldResults(filename, Efd)
                        Case "QED_MP20"
                            ' In an Excel file QED_MP20 loads as a workbook limited to that table,
                            ' while in a .csv file it goes to LoadQEDMP20.
                            success = SyreRa.EDP.IO.ExcelFile.LoadWorkbook(filename, Efd, "QED_MP20")
                    End Select
                Case ".csv", ".cdf"
                    Select Case tablename.ToUpper
                        Case "LIVE_LOGGER_DATA"
                            success = LoadGenericLiveData(filename, Efd)
                        Case "YSI_6820"
                            success = LoadYSI6820(filename, Efd)
                        Case "HYDROLAB_MS5"
                            success = LoadHydrolabMS5(filename, Efd)
                        Case "HYDROLAB_HL"
                            success = LoadHydrolabHL(filename, Efd)
                        Case "YSI_556"
                            success = LoadYSI556(filename, Efd)
                        Case "YSI_PROPLUS"
                            success = LoadYSIProPlus(filename, Efd)
                        Case "YSI_6600V2"
                            success = LoadYSI6600v2(filename, Efd)
                        Case "YSI_6920"
                            success = LoadYSI6920(filename, Efd)
                        Case "YSI_EXO1"
                            success = LoadEXO1(filename, Efd)
                        Case "SOLINST_LEVELOGGER_GOLD"
                            success = LoadSolinst_GoldLevel(filename, Efd)
                        Case "SOLINST_BAROLOGGER"
                            success = LoadSolinst_Barologger(filename, Efd)
                        Case "QED_MP20"
                            success = LoadQEDMP20(filename, Efd)
                        Case TABLE_LANDTEC_GA2000.ToUpper
                            success = LoadGA2000(filename, Efd)
                        Case "Horiba_U".ToUpper
                            success = LoadHoribaU(filename, Efd)
                        Case "RST".ToUpper
                            success = LoadRST(filename, Efd)
                        Case "GEOKON_4500"
                            ' Geokon gets only its own table; if Efd lacks "Geokon_4500", success
                            ' stays Nothing and the generic CSV loader runs instead.
                            If Efd.Tables.Contains("Geokon_4500") Then
                                success = LoadGeokon(filename, Efd.Tables("Geokon_4500"))
                            End If
                        Case "In-Situ_SmarTroll".ToUpper
                            success = LoadInsituSmarTroll(filename, Efd)
                        Case TABLE_INSITU_LEVEL500.ToUpper
                            success = LoadLevelTroll500(filename, Efd)
                        Case "In-Situ_Troll200".ToUpper
                            success = LoadTroll200(filename, Efd)
                        Case "Field Results_Partisol".ToUpper
                            success = LoadPartisol(filename, Efd)
                        Case "Van-Essen_Mini_Diver".ToUpper
                            success = LoadDiver(filename, Efd)
                    End Select
                Case ".dat"
                    Select Case tablename.ToUpper
                        Case "CSI_TOA5"
                            success = LoadTOA5(filename, Efd)
                    End Select
                Case ".txt"
                    Select Case tablename.ToUpper
                        Case "CSI_TOA5"
                            success = LoadTOA5(filename, Efd)
                        Case "IN-SITU_TROLL9500".ToUpper
                            success = LoadTroll9500(filename, Efd)
                        Case TABLE_INSITU_TROLL.ToUpper
                            success = LoadInsituTroll(filename, Efd)
                        Case "Field Results_Rass".ToUpper
                            success = LoadRass(filename, Efd)
                    End Select
            End Select
        End If
        ' Also reached for an unmatched table name or extension, or when IsEdge is false; every
        ' branch assigns a result.
        If success Is Nothing Then
            Select Case System.IO.Path.GetExtension(filename).ToLower() 'new edp
                Case ".xls", ".xlsx"
                    success = SyreRa.EDP.IO.ExcelFile.LoadWorkbook(filename, Efd)
                Case ".xml"
                    success = SyreRa.EDP.IO.XmlFile.LoadFile(filename, Efd)
                Case ".csv"
                    ' CSV files are split on commas with double quotes as the text qualifier;
                    ' ".cdf" has no case here and goes to Case Else, which uses the text loader's
                    ' default settings.
                    success = SyreRa.EDP.IO.TextFile.LoadFile(filename, Efd.GetTable(tablename), ","c, Chr(34))
                Case ".zip", ".edd"
                    success = SyreRa.EDP.IO.ZipFile.LoadFile(filename, Efd)
                Case ".mdb", ".gpj", ".accdb"
                    success = SyreRa.EDP.IO.MdbFile.LoadDatabase(filename, Efd)
                Case Else
                    success = SyreRa.EDP.IO.TextFile.LoadFile(filename, Efd.GetTable(tablename))
            End Select
        End If
        Return success
    End Function


    ''' <summary>
    ''' Returning True tells Open that loading succeeded, so the generic fallback is skipped and no
    ''' rows are loaded for this device.
    ''' </summary>
    Private Function LoadHydrolabHL(filename As String, efd As EddFormatDefinition) As Boolean?
        SyreRa.Common.Message.Show("File Importing Not Implemented for selected Device")
        Return True

    End Function

End Class
