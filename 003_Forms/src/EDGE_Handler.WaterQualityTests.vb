' Partial class piece that keeps derived fields of data-entry rows in step and supplies per-row
' lookup functions for water-quality, DNAPL sampling and facility data. The private column-change
' routines act only when IsLoading is false and IsEdge is true. They recompute product thickness
' and accumulated sediment from depth columns, copy the pH meter type into empty meter-type
' columns, and move calibration dates along with a changed sample date. The public functions take
' a source row, often with a target row, and return a value, DBNull or a test_id. The Has
' predicates test whether a source row carries a given measurement. Analytic methods for the
' free-form "other" slots come from a dictionary built lazily from the schema's enumeration
' facets.
#Region " Imports "

Imports SyreRa.EDP
Imports log4net
Imports System.Text
Imports SyreRa.EDP.SyreRa.EDD.Common

#End Region

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler
    Private g As String

    ''' <summary>
    ''' Sets product_thickness to well depth minus DNAPL depth, for example 25.0 - 18.5 = 6.5. It
    ''' runs only if both columns exist and hold non-null values that parse as Double under the
    ''' current culture. If either parse fails, product_thickness keeps its old value.
    ''' </summary>
    Private Sub UpdateProductThickness(ByVal e As System.Data.DataColumnChangeEventArgs)
        If (Not IsLoading AndAlso IsEdge AndAlso e.Row.Table.Columns.Contains("dnapl_depth") AndAlso e.Row.Table.Columns.Contains("measured_depth_of_well") _
        AndAlso e.Row("dnapl_depth") IsNot Nothing AndAlso Not IsDBNull(e.Row("dnapl_depth")) _
        AndAlso e.Row("measured_depth_of_well") IsNot Nothing AndAlso Not IsDBNull(e.Row("measured_depth_of_well"))) Then
            Dim DNAPLDepth As Double
            Dim WellDepth As Double
            If Double.TryParse(e.Row("dnapl_depth").ToString(), DNAPLDepth) _
            AndAlso Double.TryParse(e.Row("measured_depth_of_well").ToString(), WellDepth) Then
                e.Row("product_thickness") = WellDepth - DNAPLDepth
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the row's sys_loc_code in Location_v1 and sets acc_sediment_measure to that
    ''' location's total_depth minus this row's measured depth, for example 30 - 27.5 = 2.5.
    ''' </summary>
    Private Sub UpdateAccumulatedSedimentMeasurement(ByVal e As System.Data.DataColumnChangeEventArgs)
        If (Not IsLoading AndAlso IsEdge AndAlso Not IsDBNull(e.Row.Item("sys_loc_code")) AndAlso e.Row.Table.Columns.Contains("measured_depth_of_well") AndAlso _
        e.Row("measured_depth_of_well") IsNot Nothing AndAlso Not IsDBNull(e.Row("measured_depth_of_well"))) Then
            Dim foundRows As System.Data.DataRow() = CType(Location_v1, EddTable).Select(String.Format("sys_loc_code='{0}'", e.Row.Item("sys_loc_code").ToString()))
            ' Zero matches or more than one match leave acc_sediment_measure unchanged; only a
            ' unique location row is trusted as the source of total_depth.
            If foundRows.Count = 1 Then
                Dim totalDepth As Double
                Dim WellDepth As Double
                If (Double.TryParse(e.Row("measured_depth_of_well").ToString(), WellDepth) AndAlso _
                    Double.TryParse(foundRows(0)("total_depth").ToString(), totalDepth)) Then
                    e.Row("acc_sediment_measure") = totalDepth - WellDepth
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works in the reverse direction to UpdateAccumulatedSedimentMeasurement. The event row
    ''' carries total_depth, and every DNAPL sampling row with the same sys_loc_code is
    ''' recalculated. Nothing changes if that table is absent, no rows match, or total_depth does
    ''' not parse.
    ''' </summary>
    Private Sub UpdateAccumulatedSedimentMeasurementFromLocation(ByVal e As System.Data.DataColumnChangeEventArgs)
        If (Not IsLoading AndAlso IsEdge AndAlso Not IsDBNull(e.Row.Item("sys_loc_code"))) Then
            If DirectCast(Efd, EddBase).Tables.Contains(DNAPL_SAMPLING_NAME) Then
                Dim foundRows As System.Data.DataRow() = DirectCast(Efd, EddBase).Tables(DNAPL_SAMPLING_NAME).Select(String.Format("sys_loc_code='{0}'", e.Row.Item("sys_loc_code").ToString()))
                If foundRows.Length > 0 Then
                    Dim totalDepth As Double
                    Dim WellDepth As Double
                    If (Double.TryParse(e.Row("total_depth").ToString(), totalDepth)) Then
                        For Each row In foundRows
                            ' A sampling row whose measured_depth_of_well is null or not numeric
                            ' is skipped and keeps its previous acc_sediment_measure; the other
                            ' matching rows are still updated.
                            If (Double.TryParse(row("measured_depth_of_well").ToString(), WellDepth)) Then
                                row("acc_sediment_measure") = totalDepth - WellDepth
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

#Region " Dnapl Sampling Custom Handler "
    ''' <summary>
    ''' True only when both measurement_date and sys_loc_code are non-null; either one missing marks
    ''' the row as having no DNAPL data.
    ''' </summary>
    Public Function HasDNAPLData(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("measurement_date") AndAlso Not eddRow.IsNull("sys_loc_code")
    End Function
#End Region

    ' the following dictionary defines a mapping between chemical names
    ' and their analytic methods

    Private Sub SetupTypeMapping()
        ' Each call replaces the dictionary with a fresh one, so a rebuild reflects the schema as
        ' it is at that time.
        mappingChemNameToMethod = New Dictionary(Of String, String)
        For Each _include As System.Xml.Schema.XmlSchemaObject In Efd.Schema.Includes.OfType(Of System.Xml.Schema.XmlSchemaInclude)()
            ' Imports, redefines and items that are not simple types are skipped.
            If CType(_include, System.Xml.Schema.XmlSchemaInclude).SchemaLocation.ToLower().Contains("-enum") Then
                For Each obj In CType(_include, System.Xml.Schema.XmlSchemaInclude).Schema.Items
                    If TypeOf obj Is System.Xml.Schema.XmlSchemaSimpleType AndAlso (CType(obj, System.Xml.Schema.XmlSchemaSimpleType).Name = "other_analytic_method") Then
                        ' The simple type's content is cast to a restriction to reach its facets;
                        ' each enumeration facet carries one "name|method" pair.
                        For Each facet As System.Xml.Schema.XmlSchemaObject In CType(CType(obj, System.Xml.Schema.XmlSchemaSimpleType).Content, System.Xml.Schema.XmlSchemaSimpleTypeRestriction).Facets
                            If facet.GetType().Name = "XmlSchemaEnumerationFacet" Then
                                ' Trim applies to the whole facet value, not to each part, so
                                ' spaces around the pipe stay in the key and the method;
                                ' "chemA|methodA" maps chemA to methodA.
                                Dim values As String() = CType(facet, System.Xml.Schema.XmlSchemaEnumerationFacet).Value.Trim().Split("|"c)
                                ' A value with no pipe or with more than one pipe yields a length
                                ' other than 2 and is ignored.
                                If values.Length = 2 Then
                                    ' Keys are compared case-sensitively. When a name appears
                                    ' twice, the first facet's method wins.
                                    If (Not mappingChemNameToMethod.ContainsKey(values(0))) Then
                                        mappingChemNameToMethod.Add(values(0), values(1))
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the mapping on first use. An empty mapping is still non-null, so it is not rebuilt
    ''' later. An unknown or empty chemical name returns String.Empty.
    ''' </summary>
    Private Function GetMethod(ByVal chemicalName As String) As String
        If mappingChemNameToMethod Is Nothing Then
            SetupTypeMapping()
        End If
        If mappingChemNameToMethod.ContainsKey(chemicalName) Then
            Return mappingChemNameToMethod(chemicalName)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns method_other1 when it already has text. Otherwise it derives the method from
    ''' name_other1 and writes it back into the source row, so later readers of method_other1, such
    ''' as GetWaterQualityMethodOther1TestID, see the derived value, which may be empty.
    ''' </summary>
    Public Function GetMethodOther1(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        If Not eddRow.IsNull("method_other1") AndAlso Not String.IsNullOrEmpty(eddRow("method_other1").ToString()) Then
            Return eddRow("method_other1").ToString()
        Else
            eddRow("method_other1") = GetMethod(eddRow("name_other1").ToString())
            Return eddRow("method_other1").ToString()
        End If
    End Function

    ''' <summary>
    ''' Same as GetMethodOther1 for slot 5: an existing method_other5 is kept, otherwise it is
    ''' filled from name_other5 and stored in the source row.
    ''' </summary>
    Public Function GetMethodOther5(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        If Not eddRow.IsNull("method_other5") AndAlso Not String.IsNullOrEmpty(eddRow("method_other5").ToString()) Then
            Return eddRow("method_other5").ToString()
        Else
            eddRow("method_other5") = GetMethod(eddRow("name_other5").ToString())
            Return eddRow("method_other5").ToString()
        End If
    End Function

    ''' <summary>
    ''' Passes the original value through only when IsNumeric accepts its text, so "12.3" is
    ''' returned as is while "&lt;0.5" or "ND" become DBNull.
    ''' </summary>
    Public Function GetResultOther1Numeric(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If Not eddRow.IsNull("result_other1") AndAlso IsNumeric(eddRow("result_other1").ToString()) Then
            Return eddRow("result_other1")
        End If
        Return DBNull.Value
    End Function

    Public Function GetResultOther5Numeric(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If Not eddRow.IsNull("result_other5") AndAlso IsNumeric(eddRow("result_other5").ToString()) Then
            Return eddRow("result_other5")
        End If
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Dispatches on the lower-cased column name, so the match ignores the column's casing; only
    ''' ph_meter_type currently triggers work here.
    ''' </summary>
    Private Sub WaterQuality_v1_Updated(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso Efd.CustomHandler IsNot Nothing Then
            Dim columnName = e.Column.ColumnName.ToLower()
            Select Case columnName
                Case "ph_meter_type"
                    UpdateMeterTypes(e)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reacts to sample_date changes by moving calibration dates. It uses e.ProposedValue as the
    ''' incoming date rather than a re-read of the column.
    ''' </summary>
    Private Sub WaterQuality_v1_Updating(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not IsLoading AndAlso IsEdge AndAlso Efd.CustomHandler IsNot Nothing Then
            Dim columnName = e.Column.ColumnName.ToLower()
            Select Case columnName
                Case "sample_date"
                    UpdateCalibrationDates(e)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Copies ph_meter_type only into temp, d_o and conduct meter-type columns that are DBNull;
    ''' existing values are never overwritten, and a null ph_meter_type changes nothing.
    ''' </summary>
    Private Sub UpdateMeterTypes(ByVal e As System.Data.DataColumnChangeEventArgs)
        If Not IsDBNull(e.Row.Item("ph_meter_type")) Then
            If (IsDBNull(e.Row.Item("temp_meter_type"))) Then
                e.Row.Item("temp_meter_type") = e.Row.Item("ph_meter_type")
            End If
            If (IsDBNull(e.Row.Item("d_o_meter_type"))) Then
                e.Row.Item("d_o_meter_type") = e.Row.Item("ph_meter_type")
            End If
            If (IsDBNull(e.Row.Item("conduct_meter_type"))) Then
                e.Row.Item("conduct_meter_type") = e.Row.Item("ph_meter_type")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each calibration column that is empty, or that falls on the same calendar day as the row's
    ''' stored sample_date, is set to the proposed sample date. Calibrations that tracked the sample
    ''' date keep tracking it, while ones deliberately set to another day are kept.
    ''' </summary>
    Private Sub UpdateCalibrationDates(ByVal e As System.Data.DataColumnChangeEventArgs)
        ' A null or DBNull proposed value leaves every calibration column as it is, so clearing
        ' sample_date never clears calibrations.
        If (e.ProposedValue IsNot Nothing AndAlso e.ProposedValue IsNot DBNull.Value) Then
            Dim sampleDate As DateTime
            ' If sample_date is null or does not parse, sampleDate stays at DateTime.MinValue, so
            ' a non-empty calibration matches only if it parses to that same day.
            If Not IsDBNull(e.Row.Item("sample_date")) Then
                DateTime.TryParse(CStr(e.Row.Item("sample_date")), sampleDate)
            End If
            Dim meterDate As DateTime
            ' The DBNull test must come first because OrElse short-circuits before CStr, which
            ' cannot convert DBNull. meterDate is reused and overwritten by each TryParse, and
            ' only its date part is compared.
            If IsDBNull(e.Row.Item("flow_meter_calib")) OrElse (DateTime.TryParse(CStr(e.Row.Item("flow_meter_calib")), meterDate) AndAlso meterDate.Date.Equals(sampleDate.Date)) Then
                e.Row.Item("flow_meter_calib") = e.ProposedValue
            End If
            If IsDBNull(e.Row.Item("ph_meter_calib")) OrElse (DateTime.TryParse(CStr(e.Row.Item("ph_meter_calib")), meterDate) AndAlso meterDate.Date.Equals(sampleDate.Date)) Then
                e.Row.Item("ph_meter_calib") = e.ProposedValue
            End If
            If IsDBNull(e.Row.Item("temp_meter_calib")) OrElse (DateTime.TryParse(CStr(e.Row.Item("temp_meter_calib")), meterDate) AndAlso meterDate.Date.Equals(sampleDate.Date)) Then
                e.Row.Item("temp_meter_calib") = e.ProposedValue
            End If
            If IsDBNull(e.Row.Item("d_o_meter_calib")) OrElse (DateTime.TryParse(CStr(e.Row.Item("d_o_meter_calib")), meterDate) AndAlso meterDate.Date.Equals(sampleDate.Date)) Then
                e.Row.Item("d_o_meter_calib") = e.ProposedValue
            End If
            If IsDBNull(e.Row.Item("conduct_meter_calib")) OrElse (DateTime.TryParse(CStr(e.Row.Item("conduct_meter_calib")), meterDate) AndAlso meterDate.Date.Equals(sampleDate.Date)) Then
                e.Row.Item("conduct_meter_calib") = e.ProposedValue
            End If
            If IsDBNull(e.Row.Item("chlorine_meter_calib")) OrElse (DateTime.TryParse(CStr(e.Row.Item("chlorine_meter_calib")), meterDate) AndAlso meterDate.Date.Equals(sampleDate.Date)) Then
                e.Row.Item("chlorine_meter_calib") = e.ProposedValue
            End If
            If IsDBNull(e.Row.Item("turbidity_meter_calib")) OrElse (DateTime.TryParse(CStr(e.Row.Item("turbidity_meter_calib")), meterDate) AndAlso meterDate.Date.Equals(sampleDate.Date)) Then
                e.Row.Item("turbidity_meter_calib") = e.ProposedValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the flow meter calibration only when the target table has an instrument_id column
    ''' and the target row's instrument_id has text. The target's instrument_id must therefore be
    ''' filled before this is evaluated; otherwise the result is DBNull.
    ''' </summary>
    Public Function GetFlowMeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("flow_meter_calib")
        Else
            Return DBNull.Value
        End If
    End Function

    ''' <summary>
    ''' The same instrument_id gate applies to every meter-calibration getter below; each differs
    ''' only in the source column it returns.
    ''' </summary>
    Public Function GetPhMeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("ph_meter_calib")
        Else
            Return DBNull.Value
        End If
    End Function

    Public Function GetTempMeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("temp_meter_calib")
        Else
            Return DBNull.Value
        End If
    End Function

    Public Function GetDOMeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("d_o_meter_calib")
        Else
            Return DBNull.Value
        End If
    End Function

    Public Function GetConductMeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("conduct_meter_calib")
        Else
            Return DBNull.Value
        End If
    End Function

    Public Function GetTurbidityMeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("turbidity_meter_calib")
        Else
            Return DBNull.Value
        End If
    End Function

    Public Function GetChlorineMeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("chlorine_meter_calib")
        Else
            Return DBNull.Value
        End If
    End Function

    ''' <summary>
    ''' The "other" slots read meter_calib_otherN, whose naming order differs from the fixed meter
    ''' columns.
    ''' </summary>
    Public Function GetOther1MeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("meter_calib_other1")
        Else
            Return DBNull.Value
        End If
    End Function

    Public Function GetOther5MeterCalib(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If targetRow.Table.Columns.Contains("instrument_id") AndAlso targetRow("instrument_id").ToString.Length > 0 Then
            Return eddRow.Item("meter_calib_other5")
        Else
            Return DBNull.Value
        End If
    End Function

    ''' <summary>
    ''' Each fixed-method wrapper below passes one analytic_method code and no fraction, so the code
    ''' must match dt_test's analytic_method text exactly.
    ''' </summary>
    Public Function GetWaterQualityVisualManualTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "Visual/Manual")
    End Function

    Public Function GetWaterQualityI1586TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "I1586")
    End Function

    Public Function GetWaterQuality2550TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "2550")
    End Function

    Public Function GetWaterQuality4500OGTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-O-G")
    End Function

    Public Function GetWaterQuality2510TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "2510")
    End Function

    Public Function GetWaterQuality3305TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "330.5")
    End Function

    Public Function GetWaterQuality2320BTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "2320-B")
    End Function

    Public Function GetWaterQuality2340TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "2340")
    End Function

    Public Function GetWaterQuality9222DTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "9222-D")
    End Function

    Public Function GetWaterQuality4500NH3TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-NH3(H)")
    End Function

    Public Function GetWaterQuality4500NO2TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-NO2(B)")
    End Function

    Public Function GetWaterQuality4500NO3TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-NO3(I)")
    End Function

    Public Function GetWaterQuality4500NORTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-NOR(C)")
    End Function

    Public Function GetWaterQuality4500PHTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-P-H")
    End Function

    Public Function GetWaterQuality4500PGTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-P-G")
    End Function

    Public Function GetWaterQuality2540CTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "2540-C")
    End Function

    Public Function GetWaterQuality2540DTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "2540-D")
    End Function

    Public Function GetWaterQuality4500CLTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-CL(E)")
    End Function

    Public Function GetWaterQuality4500SO4TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "4500-SO4(G)")
    End Function

    ''' <summary>
    ''' The method code passed here is "180.1".
    ''' </summary>
    Public Function GetWaterQualityD1889TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, "180.1")
    End Function

    ''' <summary>
    ''' Uses the row's method_other1 text as the method code. If GetMethodOther1 ran earlier, this
    ''' is the derived method; a DBNull value becomes "" and only matches tests with an empty
    ''' analytic_method.
    ''' </summary>
    Public Function GetWaterQualityMethodOther1TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, eddRow("method_other1").ToString())
    End Function

    Public Function GetWaterQualityMethodOther2TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, eddRow("method_other2").ToString())
    End Function

    Public Function GetWaterQualityMethodOther3TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, eddRow("method_other3").ToString())
    End Function

    Public Function GetWaterQualityMethodOther4TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, eddRow("method_other4").ToString())
    End Function

    Public Function GetWaterQualityMethodOther5TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, eddRow("method_other5").ToString())
    End Function

    Public Function GetWaterQualityMethodOther6TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, eddRow("method_other6").ToString())
    End Function

    ''' <summary>
    ''' Finds a test_id in dt_test by sample_id, which comes from the base GetSampleId, plus
    ''' analytic_method, an analysis_date equal to the text of sample_date, and an optional
    ''' fraction. For example, it builds "sample_id = 'S1' AND analytic_method = '2510' AND
    ''' analysis_date = '...'". It returns the last matching row in view order, or -1.
    ''' </summary>
    Public Function GetWaterQualityTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow, ByVal analyticMethod As String, ByVal fraction As String) As Integer
        Dim filter As New StringBuilder(255)
        filter.Append("sample_id = '" & CStr(MyBase.GetSampleId(eddRow, targetRow)) & "'")
        filter.Append(String.Format(" AND analytic_method = '{0}' ", analyticMethod))
        filter.Append(String.Format(" AND analysis_date = '{0}' ", eddRow.Item("sample_date").ToString()))
        ' A null or empty fraction adds no fraction clause, so tests of any fraction match.
        If Not String.IsNullOrEmpty(fraction) Then
            filter.AppendFormat(" AND fraction = '{0}' ", fraction)
        End If
        ' Uses the shared DefaultView of dt_test in the target row's DataSet. That view's
        ' RowFilter is saved here and restored on every exit path so other users of the view see
        ' their own filter again.
        Dim dv As DataView = targetRow.Table.DataSet.Tables("dt_test").DefaultView
        Dim rowFilter As String = dv.RowFilter
        dv.RowFilter = filter.ToString()
        If dv.Count > 0 Then
            Try
                ' If test_id cannot be converted to Integer, for example because it is DBNull, the
                ' error is logged and control falls through to return -1.
                Return CInt(dv(dv.Count - 1)("test_id"))
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
            Finally
                dv.RowFilter = rowFilter
            End Try
        End If
        ' Reached when nothing matched or the conversion failed; the Finally block has already
        ' restored the filter in the second case, so setting it again changes nothing.
        dv.RowFilter = rowFilter
        Return -1
    End Function

    ''' <summary>
    ''' Three-argument form used by the wrappers; Nothing as the fraction omits the fraction clause.
    ''' </summary>
    Private Function GetWaterQualityTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow, ByVal analyticMethod As String) As Integer
        Return GetWaterQualityTestID(eddRow, targetRow, analyticMethod, Nothing)
    End Function

    ''' <summary>
    ''' Each single-column Has predicate returns true only when its column is non-null; an empty
    ''' string still counts as present.
    ''' </summary>
    Public Function HasStreamOutletCondition(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("stream_outlet_cond")
    End Function

    Public Function HasGeneralConditions(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("general_conditions")
    End Function

    Public Function HasFieldFlow(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_flow")
    End Function

    Public Function HasFieldPh(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_ph")
    End Function

    Public Function HasFieldTemperature(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_temperature")
    End Function

    Public Function HasFieldDO(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_d_o")
    End Function

    Public Function HasFieldConductivity(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_conductivity")
    End Function

    Public Function HasFieldChlorine(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_chlorine")
    End Function

    Public Function HasFieldOilGrease(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_oil_grease")
    End Function

    Public Function HasLabAlkalinity(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_alkalinity")
    End Function

    Public Function HasLabHardness(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_hardness")
    End Function

    Public Function HasLabEColi(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_e_coli")
    End Function

    Public Function HasLabFecalColiform(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_fecal_coliform")
    End Function

    Public Function HasLabToc(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_toc")
    End Function

    Public Function HasLabTotAmmonia(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_tot_ammonia")
    End Function

    Public Function HasLabNitrite(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_nitrite")
    End Function

    Public Function HasLabNitrate(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_nitrate")
    End Function

    Public Function HasLabTkn(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_tkn")
    End Function

    Public Function HasLabTotPhosphorous(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_tot_phosphorous")
    End Function

    Public Function HasLabOrthoPhosphate(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_ortho_phosphate")
    End Function

    Public Function HasLabTds(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_tds")
    End Function

    Public Function HasLabTss(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_tss")
    End Function

    Public Function HasLabChloride(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_chloride")
    End Function

    Public Function HasLabSulfate(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("lab_sulfate")
    End Function

    Public Function HasFieldTurbidity(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("field_turbidity")
    End Function

    ''' <summary>
    ''' Slot 1 requires only result and CAS, unlike slots 2 to 4 and 6, which also require
    ''' method_otherN. GetMethodOther1 can fill the method from name_other1.
    ''' </summary>
    Public Function HasOther1Test(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("result_other1") AndAlso
            Not eddRow.IsNull("cas_other1")
    End Function

    Public Function HasOther2Test(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("result_other2") AndAlso
            Not eddRow.IsNull("cas_other2") AndAlso
            Not eddRow.IsNull("method_other2")
    End Function

    Public Function HasOther3Test(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("result_other3") AndAlso
            Not eddRow.IsNull("cas_other3") AndAlso
            Not eddRow.IsNull("method_other3")
    End Function

    Public Function HasOther4Test(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("result_other4") AndAlso
            Not eddRow.IsNull("cas_other4") AndAlso
            Not eddRow.IsNull("method_other4")
    End Function
    ''' <summary>
    ''' Like slot 1, slot 5 does not require method_other5, which GetMethodOther5 can derive from
    ''' name_other5.
    ''' </summary>
    Public Function HasOther5Test(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("result_other5") AndAlso
            Not eddRow.IsNull("cas_other5")
    End Function

    Public Function HasOther6Test(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("result_other6") AndAlso
            Not eddRow.IsNull("cas_other6") AndAlso
            Not eddRow.IsNull("method_other6")
    End Function

    ''' <summary>
    ''' Adds the whole-number "minutes" value to measurement_date and returns the result formatted
    ''' with "g", the current culture's short date and short time. For example, a midnight
    ''' measurement with minutes "90" yields 01:30 that day. If minutes is not an integer (for
    ''' example "1.5" or empty) or the date does not parse, the raw measurement_date value is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetMeasurementDateTime(ByVal eddRow As DataRow) As Object
        Dim minutes = eddRow.Item("minutes").ToString()
        Dim min As Double
        If Integer.TryParse(minutes, min) Then
            Dim mdate As Date
            If Date.TryParse(eddRow.Item("measurement_date").ToString, mdate) Then
                Return mdate.AddMinutes(min).ToString("g")
            End If
        End If
        Return eddRow.Item("measurement_date")
    End Function

    ''' <summary>
    ''' Looks up dt_facility in the package by facility_code and returns the first match's
    ''' facility_id as a string, or Nothing when no facility matches. A DBNull code is formatted as
    ''' '' in the filter.
    ''' </summary>
    Public Function GetFacilityIDFromFacilityCode(ByVal eddRow As DataRow) As Object
        Dim eddTable As DataTable = CType(Efd.package, SyreRa.EDD.Common.EDDPackage).Tables("dt_facility")
        Dim Filter = String.Format("{0} = '{1}'", "facility_code", eddRow.Item("facility_code"))
        Dim foundrows As DataRow() = eddTable.Select(Filter)
        Dim facilityID As String = String.Empty
        If foundrows.Count > 0 Then
            facilityID = CStr(foundrows(0)("facility_id"))
        Else
            Return Nothing
        End If
        Return facilityID
    End Function
    ''' <summary>
    ''' Returns measurement_date as stored, without the minute offset that GetMeasurementDateTime
    ''' applies.
    ''' </summary>
    Public Function GetMeasurementDateTimeForFacility(ByVal eddRow As DataRow) As Object
        Return eddRow.Item("measurement_date")
    End Function

    ''' <summary>
    ''' Returns "Y" when fld_qualifier's text equals fldQualifierValue exactly, using a
    ''' case-sensitive comparison. Otherwise it passes through dry_indicator_yn's text, which is ""
    ''' for DBNull.
    ''' </summary>
    Public Function CheckFldQualifier(ByVal eddRow As DataRow) As String
        Dim fldQualifierData = eddRow.Item("fld_qualifier").ToString()
        Dim dry_indicator_yn = ""
        If (fldQualifierData.Equals(fldQualifierValue)) Then
            dry_indicator_yn = "Y"
        Else
            dry_indicator_yn = eddRow.Item("dry_indicator_yn").ToString()
        End If
        Return dry_indicator_yn
    End Function

    ''' <summary>
    ''' Same minute-offset logic as GetMeasurementDateTime, applied to start_date. Unparseable
    ''' minutes or dates return the raw start_date.
    ''' </summary>
    Public Function GetStartDateTime(ByVal eddRow As DataRow) As Object
        Dim minutes = eddRow.Item("minutes").ToString()
        Dim min As Double
        If Integer.TryParse(minutes, min) Then
            Dim mdate As Date
            If Date.TryParse(eddRow.Item("start_date").ToString, mdate) Then
                Return mdate.AddMinutes(min).ToString("g")
            End If
        End If
        Return eddRow.Item("start_date")
    End Function

    ''' <summary>
    ''' A null or empty source end_date falls back to the target row's current end_date, so an
    ''' existing target value is not blanked by a missing source value.
    ''' </summary>
    Public Function GetEndDateTime(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        If (String.IsNullOrEmpty(eddRow.Item("end_date").ToString())) Then
            Return targetRow.Item("end_date")
        Else
            Return eddRow.Item("end_date")
        End If
    End Function

    ''' <summary>
    ''' The remaining predicates follow the same rule: true only when the named column is non-null.
    ''' </summary>
    Public Function HasWeather(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Weather")
    End Function

    Public Function HasTemp(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Temp")
    End Function

    Public Function HasMethReconn(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("MethReconn")
    End Function

    Public Function HasPropAccess(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("PropAccess")
    End Function

    Public Function HasInAttend(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("InAttend")
    End Function

    Public Function HasSiteRepPres(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("SiteRepPres")
    End Function

    Public Function HasLandUseW(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("LandUseW")
    End Function


End Class
