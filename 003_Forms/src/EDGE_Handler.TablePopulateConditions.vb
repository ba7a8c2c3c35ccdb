' Fills and filters rows during an import: each function takes one source row and either computes
' a value for a target column or returns a Boolean that decides whether a target row is written.
' The diameter and depth helpers look up other segments of the same location in
' WellConstruction_v1 and Location_v1 by sys_loc_code. The sample and test lookups look first in
' the package tables and, for samples, fall back to the database. GetTestID keeps the last key and
' test id between calls, so rows that share a test are resolved with one filter on dt_test.
Imports System.Text
Imports SyreRa.EDGE.Extra.EDD
Imports SyreRa.EDP
Imports SyreRa.EDP.EDP_ProviderCore
Imports SyreRa.EDP.EDP_ProviderCore.Formats
Imports SyreRa.EDP.EDP_ProviderCore.Tables
Imports SyreRa.EDP.EddFormatDefinition
Imports SyreRa.EDGE
Imports SyreRa.EDGE.GenericForms
Imports SyreRa.Common.Data
Imports log4net

Partial Public Class EDGE_Handler

    Inherits SyreRa.EDP.EddCustomHandler
#Region "Variables"

#End Region
#Region "EDD Properties"

#End Region

#Region "Custom Functions"


    ''' <summary>
    ''' Returns the outer diameter for the row's segment_type. Riser, screen and hole values come
    ''' from the same location's solid riser and screen segments (their inner_diameter) and from its
    ''' hole_diameter in Location_v1. A value that is missing or not numeric stays 0.0, so a
    ''' riser-based segment with no riser row gets 0.05.
    ''' </summary>
    Public Function GetOuterDiameter(eddRow As DataRow) As Object
        Dim outerdiameter As Object
        Dim tempValue As Double
        Dim solidWellRiserValue As Double = 0.0
        Dim holeValue As Double = 0.0
        Dim screenValue As Double = 0.0
        Dim diameterUnit As String = String.Empty
        Dim diameterUnitLocation As String = String.Empty
        With eddRow
            ' Single quotes in sys_loc_code are doubled so the DataTable.Select filter stays a
            ' valid string literal. When several riser rows match, only the first one is used.
            Dim drConstructs() As DataRow = WellConstruction_v1.Select(String.Format("segment_type like '" & segment_SOLID_WELL_RISER & "' and sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''")))
            If drConstructs.Length > 0 AndAlso drConstructs(0).Item("inner_diameter") IsNot DBNull.Value Then
                If Double.TryParse(drConstructs(0).Item("inner_diameter"), tempValue) Then
                    solidWellRiserValue = tempValue
                End If
            End If
            Dim drConstructScreen() As DataRow = WellConstruction_v1.Select(String.Format("segment_type like '" & segment_SCREEN & "' and sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''")))
            If drConstructScreen.Length > 0 AndAlso drConstructScreen(0).Item("inner_diameter") IsNot DBNull.Value Then
                If Double.TryParse(drConstructScreen(0).Item("inner_diameter"), tempValue) Then
                    screenValue = tempValue
                End If
            End If
            Dim drWell() As DataRow = Location_v1.Select(String.Format("sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''")))
            If drWell.Length > 0 AndAlso drWell(0).Item("hole_diameter") IsNot DBNull.Value Then
                If Double.TryParse(drWell(0).Item("hole_diameter"), tempValue) Then
                    holeValue = tempValue
                End If
            End If
            Dim materialTypeCode As String = .Item("segment_type").ToString()
            'Choose outer diameters for the segment
            Select Case materialTypeCode
                Case segment_GROUTED_ANNULUS
                    outerdiameter = holeValue
                Case segment_FILTER_PACK
                    outerdiameter = holeValue
                Case segment_SCREEN, segment_SUMP
                    outerdiameter = screenValue + 0.05
                Case segment_SOLID_WELL_RISER
                    outerdiameter = solidWellRiserValue + 0.05
                Case segment_SEAL
                    outerdiameter = holeValue
                Case segment_TOP_OF_CAP
                    outerdiameter = solidWellRiserValue + 0.05
                Case segment_PROTECTIVE_COVER, segment_BASE_BACKFILL
                    outerdiameter = holeValue + 0.05
                Case segment_END_CAP
                    outerdiameter = screenValue + 0.05
                Case Else
                    ' For any other segment type, the row's own outer_diameter is returned as
                    ' text, so the result may be a Double or a String.
                    outerdiameter = .Item("outer_diameter").ToString
            End Select
        End With
        Return outerdiameter
    End Function

    ''' <summary>
    ''' Copies the END_CAP segment's start_depth and depth_unit onto the location's Well_v1 row as
    ''' depth_of_well and depth_unit. A value is written only when it is non-empty, so existing well
    ''' values are kept when the end cap lacks them.
    ''' </summary>
    Public Sub PopulateWellDepth(eddRow As DataRow)
        Dim unitDepth As String = String.Empty
        Dim startDepth As String = String.Empty
        Dim endDepth As String = String.Empty
        With eddRow
            Dim dr() As DataRow = WellConstruction_v1.Select(String.Format("segment_type like '" & segment_END_CAP & "' and sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''")))
            If dr.Length > 0 Then
                If dr(0).Item("start_depth") IsNot DBNull.Value Then startDepth = dr(0).Item("start_depth")
                If dr(0).Item("depth_unit") IsNot DBNull.Value Then unitDepth = dr(0).Item("depth_unit")
            End If
            Dim dr1() As DataRow = Well_v1.Select(String.Format("sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''")))
            If dr1.Length > 0 Then
                ' This edits the Well_v1 table itself, not the passed row. The result therefore
                ' depends on the order in which segment rows are processed.
                If Len(startDepth) > 0 Then dr1(0).Item("depth_of_well") = startDepth
                If Len(unitDepth) > 0 Then dr1(0).Item("depth_unit") = unitDepth
            End If
        End With
    End Sub

    ''' <summary>
    ''' Marks a row with neither start_depth nor material_type_code as a comment by prefixing
    ''' sys_loc_code with the first element of Efd.CommentIndicator. Calling it twice prefixes
    ''' twice.
    ''' </summary>
    Sub CommentEmptyRows(eddRow As DataRow)
        With eddRow
            If Len(.Item("start_depth").ToString) < 1 AndAlso Len(.Item("material_type_code").ToString) < 1 Then
                .Item("sys_loc_code") = Efd.CommentIndicator(0) & .Item("sys_loc_code").ToString
            End If
        End With
    End Sub
    ''' <summary>
    ''' For END_CAP or TOP_OF_CAP rows with no end_depth, sets end_depth to start_depth plus 0.05.
    ''' For example, a start of 10 gives 10.05. The segment comparison ignores case, and a
    ''' non-numeric start_depth leaves end_depth empty.
    ''' </summary>
    Public Sub FillEmptyCAPDepth(eddRow As DataRow)
        With eddRow
            Dim startDepth As Double
            If Len(.Item("end_depth").ToString) < 1 AndAlso (.Item("segment_type").ToString.ToUpper = segment_END_CAP.ToUpper Or .Item("segment_type").ToString.ToUpper = segment_TOP_OF_CAP.ToUpper) Then
                If Not .IsNull("start_depth") AndAlso Double.TryParse(.Item("start_depth"), startDepth) Then
                    .Item("end_depth") = startDepth + 0.05
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keeps a non-empty inner_diameter from the row as it is. Otherwise it derives one from the
    ''' same lookups as GetOuterDiameter. Most fill and cap segments take the riser's inner
    ''' diameter, and PROTECTIVE_COVER takes the hole diameter.
    ''' </summary>
    Public Function GetInnerDiameter(eddrow As DataRow) As Object
        Dim innerdiameter As Object
        Dim tempValue As Double
        Dim solidWellRiserValue As Double = 0.0
        Dim holeValue As Double = 0.0
        Dim screenValue As Double = 0.0
        Dim diameterUnit As String = String.Empty
        Dim diameterUnitLocation As String = String.Empty
        With eddrow
            Dim currentInnerDiameter As String = .Item("inner_diameter").ToString
            If currentInnerDiameter.Length > 0 Then
                innerdiameter = currentInnerDiameter
            Else
                Dim drConstructs() As DataRow = WellConstruction_v1.Select(String.Format("segment_type like '" & segment_SOLID_WELL_RISER & "' and sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''")))
                If drConstructs.Length > 0 AndAlso drConstructs(0).Item("inner_diameter") IsNot DBNull.Value Then
                    If Double.TryParse(drConstructs(0).Item("inner_diameter"), tempValue) Then
                        solidWellRiserValue = tempValue
                    End If
                End If
                Dim drConstructScreen() As DataRow = WellConstruction_v1.Select(String.Format("segment_type like '" & segment_SCREEN & "' and sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''")))
                If drConstructScreen.Length > 0 AndAlso drConstructScreen(0).Item("inner_diameter") IsNot DBNull.Value Then
                    If Double.TryParse(drConstructScreen(0).Item("inner_diameter"), tempValue) Then
                        screenValue = tempValue
                    End If
                End If
                Dim drWell() As DataRow = Location_v1.Select(String.Format("sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''")))
                If drWell.Length > 0 AndAlso drWell(0).Item("hole_diameter") IsNot DBNull.Value Then
                    If Double.TryParse(drWell(0).Item("hole_diameter"), tempValue) Then
                        holeValue = tempValue
                    End If
                End If
                Dim materialTypeCode As String = .Item("segment_type").ToString()
                'Choose inner diameters for the segment
                Select Case materialTypeCode
                    Case segment_GROUTED_ANNULUS
                        innerdiameter = solidWellRiserValue
                    Case segment_FILTER_PACK
                        innerdiameter = solidWellRiserValue
                    Case segment_SEAL
                        innerdiameter = solidWellRiserValue
                    Case segment_TOP_OF_CAP
                        innerdiameter = solidWellRiserValue
                    Case segment_PROTECTIVE_COVER
                        innerdiameter = holeValue
                    Case segment_END_CAP
                        innerdiameter = solidWellRiserValue
                    ' Other segment types reach this branch only when inner_diameter is empty, so
                    ' they return an empty string.
                    Case Else
                        innerdiameter = .Item("inner_diameter").ToString
                End Select
            End If
        End With
        Return innerdiameter
    End Function

    ''' <summary>
    ''' Keeps a non-empty diameter_unit from the row. Otherwise it takes the unit of the location's
    ''' solid riser or screen segment, depending on segment_type.
    ''' </summary>
    Public Function GetUnitDiameter(eddrow As DataRow) As Object
        Dim unitDiameter As Object
        Dim diameterUnitSolidWell As String = String.Empty
        Dim diameterUnitScreen As String = String.Empty
        Dim diameterUnit As String = String.Empty
        With eddrow
            diameterUnit = .Item("diameter_unit").ToString
            If (diameterUnit.Length > 0) Then
                unitDiameter = diameterUnit
            Else
                ' Here segment_type is matched with "=" rather than "like", so only exact values
                ' (case-insensitive under default DataTable settings) select the riser or screen
                ' rows.
                Dim drConstructs() As DataRow = WellConstruction_v1.Select(String.Format("segment_type = '{1}' and sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''"), segment_SOLID_WELL_RISER))
                If drConstructs.Length > 0 AndAlso drConstructs(0).Item("diameter_unit") IsNot DBNull.Value Then
                    diameterUnitSolidWell = drConstructs(0).Item("diameter_unit").ToString
                End If
                Dim drConstructScreen() As DataRow = WellConstruction_v1.Select(String.Format("segment_type = '{1}' and sys_loc_code='{0}'", .Item("sys_loc_code").ToString().Replace("'", "''"), segment_SCREEN))
                If drConstructScreen.Length > 0 AndAlso drConstructScreen(0).Item("diameter_unit") IsNot DBNull.Value Then
                    diameterUnitScreen = drConstructScreen(0).Item("diameter_unit").ToString
                End If
                Dim materialTypeCode As String = .Item("segment_type").ToString()
                Select Case materialTypeCode
                    Case segment_GROUTED_ANNULUS
                        unitDiameter = diameterUnitScreen
                    Case segment_FILTER_PACK
                        unitDiameter = diameterUnitScreen
                    Case segment_SEAL
                        unitDiameter = diameterUnitSolidWell
                    Case segment_TOP_OF_CAP
                        unitDiameter = diameterUnitSolidWell
                    Case segment_PROTECTIVE_COVER
                        unitDiameter = diameterUnitScreen
                    Case segment_END_CAP
                        unitDiameter = diameterUnitScreen
                    Case Else
                        ' Reached only when the row's diameter_unit is empty, so other segment
                        ' types get an empty string.
                        unitDiameter = diameterUnit
                End Select
            End If
        End With
        Return unitDiameter
    End Function

#Region "Sample"
    ''' <summary>
    ''' Builds the sample code as sys_loc_code, a 12-digit yyyyMMddHHmm stamp of sample_date, and
    ''' DepthFrom, joined by underscores. Parsing sample_date to a DateTime first means any
    ''' parseable input format gives the same stamp. If sample_date is missing or unparsable, the
    ''' result is an empty string.
    ''' </summary>
    Function CreateSysSampleCode(eddRow As DataRow, targetRow As DataRow) As Object        'CreateSysSampleCode
        Dim sys_sample_code As String = String.Empty
        Dim dateValue As DateTime
        With eddRow

            If .Item("sample_date").ToString.Length > 0 AndAlso DateTime.TryParse(.Item("sample_date").ToString, dateValue) Then   'ADDED LOGIC TO FORMAT PLAIN DATE
                sys_sample_code = String.Format("{0}_{1}_{2}", .Item("sys_loc_code").ToString, dateValue.ToString("yyyyMMddHHmm"), .Item("DepthFrom").ToString)
            End If
        End With
        Return sys_sample_code
    End Function
    ''' <summary>
    ''' Multiplies nb_of_bags by bag_vol. For example, 3 bags of 20 gives 60. If either field is
    ''' empty, the Double default 0 is returned.
    ''' </summary>
    Function GetQuantity(eddRow As DataRow, targetRow As DataRow) As Object
        Dim quantity As Double
        With eddRow
            If .Item("nb_of_bags").ToString.Length = 0 OrElse .Item("bag_vol").ToString.Length = 0 Then
                'Nothing
            Else
                quantity = CType(.Item("nb_of_bags"), Double) * CType(.Item("bag_vol"), Double)
            End If
        End With
        Return quantity
    End Function
    ''' <summary>
    ''' Resolves sample_id for the row's sys_sample_code. It first looks in the package's dt_sample
    ''' table, so samples created in this import are found. Only then does it query the database for
    ''' the selected facility.
    ''' </summary>
    Function GetPkgOrDbSampleId(eddRow As DataRow, targetRow As DataRow) As Object           ' getting package sample-id from edd(or From DB If can not Find Sample_id in package)
        Dim sampleValue As Object
        Dim syssyssampleNumber As String = eddRow.Item("sys_sample_code").ToString
        Dim rowSample As DataRow() = targetRow.Table.DataSet.Tables("dt_sample").Select("sys_sample_code = '" + syssyssampleNumber.Replace("'", "''") + "'")
        If rowSample.Length > 0 Then
            sampleValue = rowSample(0).Item("sample_id")
        Else
            ' With no connection or no sys_sample_code, the database is not queried and DBNull is
            ' returned.
            If Connection Is Nothing OrElse eddRow.IsNull("sys_sample_code") Then
                sampleValue = DBNull.Value
            Else
                Try
                    Dim Facid As String = Efd.package.Connection.SelectedFacility.Id
                    ' The facility id goes into the SQL unquoted, and single quotes in the sample
                    ' code are doubled inside its literal.
                    Dim selectstatement As String = String.Format("select sample_id from dt_sample where facility_id = {1} and sys_sample_code = '{0}'", syssyssampleNumber.Replace("'", "''"), Facid)
                    Dim ds As New DataSet
                    Connection.Fill(ds, "sampleId", New SafeSqlString(selectstatement))
                    If ds.Tables("sampleId").Rows.Count > 0 Then
                        sampleValue = ds.Tables("sampleId").Rows(0).Item(0)
                    Else
                        sampleValue = DBNull.Value
                    End If
                Catch ex As Exception
                    ' Any failure in the database lookup is logged and turned into DBNull through
                    ' the label below, so the caller never sees the exception.
                    _Log.Error(ex.Message, ex)
                    GoTo ReturnDBNull
                End Try
            End If
        End If
        Return sampleValue
ReturnDBNull:
        sampleValue = DBNull.Value
        Return sampleValue
    End Function
#End Region
#Region "Test"

    ''' <summary>
    ''' Finds test_id in the package's dt_test table using the key sample_id, analytic method,
    ''' analysis date, fraction and test type. It returns -1 when no test matches.
    ''' </summary>
    Function GetTestID(eddRow As DataRow, targetRow As DataRow) As Integer
        ' Static locals keep the last key and its id across calls. Consecutive rows with an equal
        ' key return the cached id without filtering again.
        Static m_TestID As Integer
        Static m_TestAlternateKey As WqxTestAlternateKey
        Dim dv As DataView
        Dim currentKey = New WqxTestAlternateKey
        currentKey.sample_id = MyBase.GetSampleId(eddRow, targetRow)
        ' Field result rows build the key through helper methods. All other tables read the lab
        ' columns directly.
        If eddRow.Table.TableName = "FieldResults_v1" Then
            currentKey.analytic_method = GetAnalyticMethod(eddRow)
            currentKey.analysis_date = GetSmallDateTime(eddRow, "result_date")
            currentKey.fraction = GetFraction(eddRow)
            currentKey.test_type = GetTestType(eddRow)
        Else
            currentKey.analytic_method = eddRow.Item("lab_anl_method_name").ToString
            currentKey.analysis_date = eddRow.Item("analysis_date").ToString
            currentKey.fraction = eddRow.Item("total_or_dissolved").ToString
            currentKey.test_type = eddRow.Item("test_type").ToString
        End If

        If Not m_TestAlternateKey.Equals(currentKey) Then
            m_TestAlternateKey = currentKey

            Dim s As New StringBuilder(255)
            s.Append("sample_id = '" & currentKey.sample_id & "' AND analytic_method = '" & currentKey.analytic_method.Replace("'", "''") & "' ")
            ' Date.MinValue means no analysis date. Empty fraction or test_type also leave their
            ' condition out, so those parts of the key match any value.
            If Not currentKey.analysis_date.Equals(Date.MinValue) Then
                s.Append(" AND analysis_date = #" & currentKey.analysis_date.ToString("yyyy-MM-dd HH:mm:ss") & "# ")
            End If
            If currentKey.fraction.Length > 0 Then
                s.Append(" AND fraction = '" & currentKey.fraction.Replace("'", "''") & "' ")
            End If
            If currentKey.test_type.Length > 0 Then
                s.Append(" AND test_type = '" & currentKey.test_type.Replace("'", "''") & "' ")
            End If
            dv = targetRow.Table.DataSet.Tables("dt_test").DefaultView

            ' The shared DefaultView's RowFilter is saved and restored in Finally. Other users of
            ' dt_test's default view therefore do not keep this filter, even if the lookup throws.
            Dim f = dv.RowFilter
            Try
                dv.RowFilter = s.ToString
                If dv.Count > 0 Then
                    m_TestID = dv(0).Item("test_id")
                Else
                    m_TestID = -1
                End If
            Finally
                dv.RowFilter = f
            End Try

        End If
        Return m_TestID
    End Function


#End Region


    ''' <summary>
    ''' Returns True only when data_provider is set, not present in the package's rt_company (looked
    ''' up by primary key), and also not found by a parameterized query against the database. So
    ''' True means a new company record is needed.
    ''' </summary>
    Public Function CreateDataProvider(eddRow As DataRow) As Boolean
        'If data_provider is defined and is not present in rt_company, create a record
        If eddRow.IsNull("data_provider") = False Then
            Dim code As String = eddRow("data_provider").ToString
            If CType(Efd.package, DataSet).Tables("rt_company").Rows.Find(code) Is Nothing Then
                Efd.package.Connection.Open()
                Dim command As System.Data.IDbCommand
                command = Efd.package.Connection.CreateCommand
                command.CommandText = "select company_code from rt_company where company_code=@company_code"
                Dim param As System.Data.IDbDataParameter
                param = command.CreateParameter
                param.DbType = DbType.String
                param.ParameterName = "@company_code"
                param.Value = code
                command.Parameters.Add(param)
                Dim result As Object = command.ExecuteScalar
                Efd.package.Connection.Close()
                If result Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
#Region "DT_Measure Datum"
    ''' <summary>
    ''' Allows a measure datum row only when datum_start_date and datum_value are both present,
    ''' edge_update_yn is empty or not "n" (any case), and the handler-level datumUpdate setting is
    ''' not "n".
    ''' </summary>
    Function Populate_dt_measure_datum(eddRow As DataRow) As Boolean
        If Not eddRow.IsNull("datum_start_date") _
                    AndAlso Not eddRow.IsNull("datum_value") Then      ' function added for check to populate dt_measured_datum Table only when datum_start_date and datum_value is present in edd
            If eddRow.IsNull("edge_update_yn") OrElse Not eddRow.Item("edge_update_yn").ToString.ToLower.Equals("n") Then
                If Not datumUpdate.ToString().ToLower.Equals("n") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
#End Region

#Region "DT_Measure Datum NOLOC"
    ''' <summary>
    ''' Same rule as Populate_dt_measure_datum, except that edge_update_yn is not checked.
    ''' </summary>
    Function Populate_dt_measure_datum_noloc(eddRow As DataRow) As Boolean
        If Not eddRow.IsNull("datum_start_date") _
                    AndAlso Not eddRow.IsNull("datum_value") Then      ' function added for check to populate dt_measured_datum Table only when datum_start_date and datum_value is present in edd
            If Not datumUpdate.ToString().ToLower.Equals("n") Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    ''' Returns True when at least one of the listed soil-property columns is non-null. A
    ''' geo_sample_code alone is enough.
    ''' </summary>
    Function Populate_dt_static_props(eddRow As DataRow) As Boolean
        If eddRow.Item("geo_sample_code") IsNot DBNull.Value OrElse eddRow.Item("e") IsNot DBNull.Value OrElse eddRow.Item("e_max") IsNot DBNull.Value OrElse eddRow.Item("e_min") IsNot DBNull.Value OrElse eddRow.Item("n") IsNot DBNull.Value OrElse eddRow.Item("specific_gravity") IsNot DBNull.Value OrElse eddRow.Item("w") IsNot DBNull.Value OrElse eddRow.Item("opt_w") IsNot DBNull.Value OrElse eddRow.Item("s") IsNot DBNull.Value OrElse eddRow.Item("k") IsNot DBNull.Value OrElse eddRow.Item("k_unit") IsNot DBNull.Value OrElse eddRow.Item("unit_wt") IsNot DBNull.Value OrElse eddRow.Item("sat_unit_wt") IsNot DBNull.Value OrElse eddRow.Item("dry_unit_wt") IsNot DBNull.Value OrElse eddRow.Item("dry_unit_wt_max") IsNot DBNull.Value OrElse eddRow.Item("dry_unit_wt_min") IsNot DBNull.Value OrElse eddRow.Item("density_unit") IsNot DBNull.Value OrElse eddRow.Item("rel_density") IsNot DBNull.Value OrElse eddRow.Item("rel_compaction") IsNot DBNull.Value OrElse eddRow.Item("consistency") IsNot DBNull.Value OrElse eddRow.Item("organic_carbon") IsNot DBNull.Value OrElse eddRow.Item("organic_carbon_unit") IsNot DBNull.Value OrElse eddRow.Item("material_type") IsNot DBNull.Value OrElse eddRow.Item("geologic_unit_code") IsNot DBNull.Value Then ' these are the Column Header from DT_Static_props, added in function to populate row when data is present in the table
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True when geo_sample_code or any Atterberg limit or index column is non-null.
    ''' </summary>
    Function Populate_dt_atterberg(eddRow As DataRow) As Boolean
        If eddRow.Item("geo_sample_code") IsNot DBNull.Value OrElse eddRow.Item("liquid_limit") IsNot DBNull.Value OrElse eddRow.Item("plastic_limit") IsNot DBNull.Value OrElse eddRow.Item("shrinkage_limit") IsNot DBNull.Value OrElse eddRow.Item("flow_index") IsNot DBNull.Value OrElse eddRow.Item("plasticity_index") IsNot DBNull.Value OrElse eddRow.Item("activity") IsNot DBNull.Value Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Links the target row to its sample as a side effect before returning liquid_limit. An empty
    ''' string is returned when liquid_limit is DBNull.
    ''' </summary>
    Function GetLiquidLimit(eddRow As DataRow, targetRow As DataRow) As String
        If targetRow.Table.Columns.Contains("sample_id") Then       'We support both packages with column (sample_id and sys_sample_code)
            ' The current sample id is taken from the connection's id counter. This assumes the
            ' matching sample row was assigned its id earlier in the same import.
            targetRow.Item("sample_id") = Connection.CurrentId(Connection.Ids.sample)
        ElseIf targetRow.Table.Columns.Contains("sys_sample_code") Then
            targetRow.Item("sys_sample_code") = eddRow.Item("geo_sample_code")
        End If
        Return eddRow.Item("liquid_limit").ToString
    End Function
    ''' <summary>
    ''' activ, Populate_dt_note and Populate_dt_location all return UpdateYNPopulate's decision for
    ''' the row.
    ''' </summary>
    Function activ(eddRow As DataRow) As Boolean
        Return UpdateYNPopulate(eddRow)
    End Function
    ''' <summary>
    ''' Returns file_name with every ".remove" removed, ignoring case. For example, "log.REMOVE.txt"
    ''' becomes "log.txt". A null file_name gives an empty string.
    ''' </summary>
    Function GetFileName(eddRow As DataRow) As String
        Dim temp As String = String.Empty
        If Not eddRow.IsNull("file_name") Then
            If eddRow.Item("file_name").ToString.ToLower.Contains(".remove") Then
                temp = Replace(eddRow.Item("file_name").ToString, ".remove", "", 1, -1, CompareMethod.Text)
            Else
                temp = eddRow.Item("file_name").ToString
            End If
        End If
        Return temp
    End Function
    Function Populate_dt_note(eddRow As DataRow) As Boolean
        Return UpdateYNPopulate(eddRow)
    End Function

    ''' <summary>
    ''' Allows a coordinate row when edge_update_yn is empty or not "n" and x_coord, y_coord and
    ''' coord_type_code are all present.
    ''' </summary>
    Public Function Populate_dt_coordinate(eddRow As DataRow) As Boolean
        If eddRow.IsNull("edge_update_yn") OrElse Not eddRow.Item("edge_update_yn").ToString.ToLower.Equals("n") Then
            If Not eddRow.IsNull("x_coord") AndAlso Not eddRow.IsNull("y_coord") AndAlso Not eddRow.IsNull("coord_type_code") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Allows an alternate coordinate when both alt_x_coord and alt_y_coord, or elev alone, are
    ''' present, and coord_type_code is also set.
    ''' </summary>
    Public Function Populate_dt_coordinate_alternate(eddRow As DataRow) As Boolean
        If (Not eddRow.IsNull("alt_x_coord") AndAlso Not eddRow.IsNull("alt_y_coord")) OrElse Not eddRow.IsNull("elev") Then
            If (Not eddRow.IsNull("coord_type_code")) Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Function Populate_rt_company(eddRow As DataRow) As Boolean
        If eddRow.IsNull("subcontractor_name_code") Then    'If subcontractor_name_code is not defined, do not attempt to add the company name
            Return False
        Else
            Return True
        End If
    End Function
    Public Function Populate_construct_contractor(eddRow As DataRow) As Boolean
        If eddRow.IsNull("construct_contractor") Then    'If construct_contractor is not defined, do not attempt to add the company name
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' When CheckEmptyFieldResults is off, every field result row is kept. When it is on,
    ''' result_value and result_unit must both be non-null and non-empty.
    ''' </summary>
    Public Function PopulateCMSFieldResult(eddRow As DataRow) As Boolean
        If CheckEmptyFieldResults Then
            If Not eddRow.IsNull("result_value") AndAlso Not eddRow.IsNull("result_unit") AndAlso Not String.IsNullOrEmpty(eddRow.Item("result_value")) AndAlso Not String.IsNullOrEmpty(eddRow.Item("result_unit")) Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function
    Public Function Populate_dt_location(eddRow As DataRow) As Boolean
        Return UpdateYNPopulate(eddRow)
    End Function
    Public Function Populate_lab_name_code(eddRow As DataRow) As Boolean
        If eddRow.IsNull("lab_name_code") Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' A well segment is written only for rows flagged Is_Well_YN = "Y" (any case) whose
    ''' edge_update_yn is empty or not "n". The row also needs at least one screen depth plus both
    ''' segment_type and material_type_code.
    ''' </summary>
    Public Function Populate_dt_well_segment(eddRow As DataRow) As Boolean
        If Not eddRow.IsNull("Is_Well_YN") Then
            If eddRow.Item("Is_Well_YN").ToString.ToUpper.Equals("Y") Then
                If eddRow.IsNull("edge_update_yn") OrElse Not eddRow.Item("edge_update_yn").ToString.ToLower.Equals("n") Then
                    If (Not eddRow.IsNull("depth_to_top_of_screen") OrElse Not eddRow.IsNull("depth_to_bottom_of_screen")) AndAlso (Not eddRow.IsNull("segment_type") AndAlso Not eddRow.IsNull("material_type_code")) Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' A well row needs Is_Well_YN = "Y", depth_to_bedrock or top_casing_elev, and an
    ''' edge_update_yn that is empty or not "n".
    ''' </summary>
    Public Function Populate_dt_well(eddRow As DataRow) As Boolean
        If Not eddRow.IsNull("Is_Well_YN") Then
            If eddRow.Item("Is_Well_YN").ToString.ToUpper.Equals("Y") Then
                If Not eddRow.IsNull("depth_to_bedrock") OrElse Not eddRow.IsNull("top_casing_elev") Then
                    If eddRow.IsNull("edge_update_yn") OrElse Not eddRow.Item("edge_update_yn").ToString.ToLower.Equals("n") Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns False only when spm_YN is "Y" (any case) and both sys_sample_code and
    ''' chain_of_custody are present. Every other combination returns True.
    ''' </summary>
    Public Function Populate_at_spm_chain_of_custody(eddRow As DataRow) As Boolean
        If eddRow.IsNull("spm_YN") OrElse eddRow.Item("spm_YN").ToString.ToUpper <> "Y" OrElse eddRow.IsNull("sys_sample_code") OrElse eddRow.IsNull("chain_of_custody") Then
            Return True
        End If
        Return False
    End Function

#End Region
End Class
