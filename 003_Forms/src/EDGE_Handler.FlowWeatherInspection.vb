' Derives flow summaries from per-interval flow measurements, keeps generated sample codes and
' well-redevelopment times and rates up to date as cells are edited, and supplies the column
' predicates and value builders that the weather, inspection and well-development mappings call.
' CalculateFlowMeasure groups measurement rows by sample code, sums their flows and averages their
' velocities, converting units through the package's rt_unit_conversion_factor table. It then
' writes the results into the matching Flow row or adds a new one. The ColumnChanged handlers
' route each edited column to the calculation that depends on it, and skip work while IsLoading is
' set. DetectPluginHandlerObjects loads handler objects from a Plugins\Handlers folder beside the
' format file.
Imports System.Drawing.Design
Imports System.Drawing
Imports SyreRa.EDP
Imports System.IO
Imports System.Data
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.Registration
Imports System.Reflection

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    'private Log 

#Region "Flow"

    ''' <summary>
    ''' For each sample code, walks its measurement rows once, filling each row's interval_flow and
    ''' accumulating a velocity total and a flow total. The first row sets the reference flow
    ''' method, velocity unit and flow unit. Each code must match at least one row, because rows(0)
    ''' is read before the loop. Any failure flag, once set, stops further accumulation for that
    ''' total, and the last failure message is kept for the Flow row.
    ''' </summary>
    Private Sub CalculateFlowMeasure(ByVal sampleCodes As List(Of String), ByVal flowMeasureTable As DataTable)
        For Each sampleCode As String In sampleCodes
            ' Single quotes are doubled so that a sample code containing an apostrophe still forms
            ' a valid DataTable filter expression.
            Dim rows = flowMeasureTable.Select(String.Format("sys_sample_code = '{0}'", sampleCode.Replace("'", "''")))

            Dim velocityAvg As Double = 0
            Dim velocityCount As Integer = 0
            Dim flowSum As Double = 0

            Dim flowMethod As String = rows(0)("flow_method").ToString
            Dim velocityUnit As String = rows(0)("velocity_unit").ToString
            ' The flow unit starts as the first row's stored interval_flow_unit and may be filled
            ' from the first computed unit when it is empty.
            Dim flowUnit As String = rows(0)("interval_flow_unit").ToString

            Dim calcFlow As Boolean = False
            Dim calcFlowFailure As Boolean = False
            Dim calcVelocity As Boolean = False
            Dim calcVelocityFailure As Boolean = False

            Dim failureRemark As String = String.Empty
            Dim calcFlowFailureMsg As String = String.Empty

            For Each row As DataRow In rows
                'Calculate Instant Flow (ls)
                If Not flowMethod.ToLower.Contains("volumetric") Then
                    Dim intervalVal As Double
                    Dim velocityVal As Double
                    Dim depthVal As Double

                    If Not row.IsNull("interval") AndAlso Double.TryParse(row("interval").ToString, intervalVal) _
                    And Not row.IsNull("velocity") And Double.TryParse(row("velocity").ToString, velocityVal) _
                    AndAlso Not row.IsNull("depth") And Double.TryParse(row("depth").ToString, depthVal) Then
                        ' Flow through one interval is width times velocity times depth; for
                        ' example 0.5 m × 0.2 m/s × 0.3 m gives 0.03.
                        row("interval_flow") = intervalVal * velocityVal * depthVal

                        ' Units match only when interval and depth units are equal and the
                        ' velocity unit is that unit plus "/s", ignoring case; "m", "m" and "m/s"
                        ' give the flow unit "m3/s".
                        If Not row.IsNull("interval_unit") AndAlso Not row.IsNull("velocity_unit") AndAlso Not row.IsNull("depth_unit") _
                        AndAlso row("interval_unit").ToString.ToLower = row("depth_unit").ToString.ToLower() _
                        AndAlso row("interval_unit").ToString.ToLower & "/s" = row("velocity_unit").ToString.ToLower Then

                            row("interval_flow_unit") = row("interval_unit").ToString & "3/s"

                            If String.IsNullOrEmpty(flowUnit) Then
                                flowUnit = CStr(row("interval_flow_unit"))
                            End If
                        Else
                            ' The message replaces the unit, so this row's unit later fails to
                            ' match flowUnit and has no conversion, which marks the flow total as
                            ' failed.
                            row("interval_flow_unit") = "Units do not match."
                        End If
                    Else
                        ' The text stored in interval_flow fails the numeric parse in the flow-sum
                        ' step below, so the flow total for this sample is reported as not
                        ' numeric.
                        row("interval_flow") = "Cannot calculate value because interval, velocity, or depth is missing."
                    End If
                End If

                'Flow method is different than the first row's flow method
                If row("flow_method").ToString <> flowMethod Then
                    calcVelocityFailure = True
                    failureRemark = String.Format("Could not calculate velocity average because one or more flow methods are different: '{0}' vs '{1}'", row("flow_method").ToString, flowMethod)
                    calcFlowFailure = True
                    calcFlowFailureMsg = String.Format("Could not calculate flow sum because one or more flow methods are different: '{0}' vs '{1}'", row("flow_method").ToString, flowMethod)
                End If

                'Calculate Velocity Average (m/s)
                If Not calcVelocityFailure Then
                    If Not row.IsNull("velocity") Then
                        Dim velocityVal As Double
                        If Double.TryParse(row("velocity").ToString, velocityVal) Then
                            ' Velocities already in the reference unit are added directly; others
                            ' must be converted before they can be averaged.
                            If row("velocity_unit").ToString = velocityUnit Then
                                calcVelocity = True
                                velocityAvg += velocityVal
                                velocityCount += 1
                            Else
                                ' Find searches the conversion table's primary key with the row's
                                ' unit first and the reference unit second; the factor found
                                ' converts this row's value into the reference unit.
                                Dim unitConversion = Efd.package.Tables("rt_unit_conversion_factor").Rows.Find(New Object() {row("velocity_unit").ToString, velocityUnit})
                                If unitConversion IsNot Nothing Then
                                    velocityAvg += velocityVal * CDbl(unitConversion("conversion_factor"))
                                    velocityCount += 1
                                    calcVelocity = True
                                Else
                                    calcVelocityFailure = True
                                    failureRemark = String.Format("Could not calculate velocity average because one or more units are different and cannot be converted: '{0}' to '{1}'", row("velocity_unit").ToString, velocityUnit)
                                End If
                            End If
                        Else
                            calcVelocityFailure = True
                            failureRemark = String.Format("Could not calculate velocity average because one or more values is not numeric: '{0}'", row("velocity").ToString)
                        End If
                    Else
                        ' A missing velocity fails the average for culvert methods, or once a
                        ' velocity has been summed; for other methods, leading rows without
                        ' velocity are skipped.
                        If flowMethod.ToLower.Contains("culvert") OrElse calcVelocity Then
                            calcVelocityFailure = True
                            failureRemark = "Could not calculate velocity average because one or more rows are missing velocity"
                        End If
                    End If
                End If

                'Calculate Flow Sum (ls)
                If Not calcFlowFailure Then
                    If (Not row.IsNull("interval_flow")) Then
                        ' Rows whose own method contains "curve" are not added to the flow total.
                        If (Not row("flow_method").ToString.ToLower.Contains("curve")) Then
                            Dim intervalFlowValue As Double
                            If Double.TryParse(row("interval_flow").ToString, intervalFlowValue) Then
                                If row("interval_flow_unit").ToString = flowUnit Then
                                    ' A volumetric interval_flow is a volume, so it is divided by
                                    ' its interval to give a rate; volumes 2 and 3 over intervals
                                    ' 10 and 20 add 0.2 and 0.15.
                                    If flowMethod.ToLower.Contains("volumetric") Then
                                        Dim intervalValue As Double
                                        If Not row.IsNull("interval") AndAlso Double.TryParse(row("interval").ToString, intervalValue) Then
                                            flowSum += intervalFlowValue / intervalValue
                                            calcFlow = True
                                        Else
                                            calcFlowFailure = True
                                            calcFlowFailureMsg = String.Format("Could not calculate flow because one or more interval values is null or not numeric: '{0}'", row("interval").ToString)
                                        End If
                                    Else
                                        flowSum += intervalFlowValue
                                        calcFlow = True
                                    End If
                                Else
                                    ' Uses the same composite-key lookup as the velocity
                                    ' conversion, from the row's flow unit to the reference flow
                                    ' unit.
                                    Dim flowConversion = Efd.package.Tables("rt_unit_conversion_factor").Rows.Find(New Object() {row("interval_flow_unit").ToString, flowUnit})
                                    If flowConversion IsNot Nothing Then
                                        flowSum += intervalFlowValue * CDbl(flowConversion("conversion_factor"))
                                        calcFlow = True
                                    Else
                                        calcFlowFailure = True
                                        calcFlowFailureMsg = String.Format("Could not calculate flow total because one or more units are different and cannot be converted: '{0}' to '{1}'", row("interval_flow_unit").ToString, flowUnit)
                                    End If
                                End If
                            Else
                                calcFlowFailure = True
                                calcFlowFailureMsg = String.Format("Could not calculate flow total because one or more values is not numeric: '{0}'", row("interval_flow").ToString)
                            End If
                        End If
                    Else
                        ' A missing interval_flow fails the flow total for non-culvert methods, or
                        ' once some flow has been summed; culvert rows without it are otherwise
                        ' skipped.
                        If (Not flowMethod.ToLower.Contains("culvert")) OrElse calcFlow Then
                            calcFlowFailure = True
                            calcFlowFailureMsg = "Could not calculate flow total because one or more rows are missing interval_flow"
                        End If
                    End If
                End If
            Next

            ' Matches Flow rows for the sample with the same method or no method; when flowMethod
            ' is empty, len('')=0 is true, so every row for the sample matches.
            Dim flowRows = Flow.Select(String.Format("sys_sample_code = '{0}' and (flow_method = '{1}' or flow_method is null or len('{1}')=0)", sampleCode.Replace("'", "''"), flowMethod.Replace("'", "''")))
            Dim flowRow As DataRow = Nothing

            ' The first matching row that Efd.IsCommentRow does not flag is updated; if none
            ' exists a new Flow row is added below.
            For Each row As DataRow In flowRows
                If Not Efd.IsCommentRow(row) Then
                    flowRow = row
                    Exit For
                End If
            Next

            Dim instantFlow As Double
            ' Volumetric flow is the mean of the per-interval rates, so the total is divided by
            ' the row count; continuing the example, 0.35 over 2 rows gives 0.175. The method can
            ' also come from the Flow row when the measurements carry none.
            If flowMethod.ToLower.Contains("volumetric") OrElse (flowMethod.Length = 0 AndAlso flowRows.Length > 0 AndAlso flowRows(0)("flow_method").ToString.ToLower.Contains("volumetric")) Then
                instantFlow = flowSum / rows.Length
            Else
                instantFlow = flowSum
            End If
            If flowRow IsNot Nothing Then
                ' AndAlso binds tighter than OrElse, so the existing row is updated when either
                ' the flow total or the velocity average succeeded.
                If calcFlow <> False AndAlso calcFlowFailure = False OrElse calcVelocity <> False AndAlso calcVelocityFailure = False Then
                    Dim flowRemark As String = flowRow("remark").ToString
                    If flowRow.IsNull("flow_method") Then
                        flowRow("flow_method") = flowMethod
                    End If
                    If calcFlow AndAlso Not calcFlowFailure Then
                        flowRow("instant_flow") = Math.Round(instantFlow, 3)
                        If flowMethod.ToLower.Contains("volumetric") Then
                            ' Volumetric rates are volume per interval unit, so a flow unit "L"
                            ' with interval unit "s" yields "L/s".
                            flowRow("instant_flow_unit") = flowUnit & "/" & rows(0)("interval_unit").ToString
                        Else
                            flowRow("instant_flow_unit") = flowUnit
                        End If
                        If flowRemark.Length > 0 Then
                            flowRemark &= "; EDP populated instant_flow"
                        Else
                            flowRemark &= "EDP populated instant_flow"
                        End If
                    End If
                    If calcVelocity AndAlso Not calcVelocityFailure Then
                        Dim depthVal As Double
                        Dim widthVal As Double
                        ' Double.TryParse is given the cell objects directly here, which relies on
                        ' Visual Basic's implicit conversion of those values to String.
                        If flowMethod.ToLower.Contains("culvert") AndAlso Not flowRow.IsNull("depth") AndAlso Not flowRow.IsNull("width") _
                            AndAlso Double.TryParse(flowRow("depth"), depthVal) AndAlso Double.TryParse(flowRow("width"), widthVal) Then
                            'calculate instant flow for circle culverts given depth and width

                            Dim theta As Double = 2 * Math.Acos(((widthVal / 2) - depthVal) / (widthVal / 2))
                            ' The wetted area of a circular culvert of diameter width is the
                            ' circular segment r²(θ − sin θ)/2, where θ comes from the depth. It
                            ' is multiplied by the mean velocity. Width 2 and depth 1 give r = 1
                            ' and θ = π, so the area is π/2 ≈ 1.571; at 0.5 m/s the flow is 0.785.
                            Dim culvertInstantFlow As Double = Math.Round((((widthVal / 2) ^ 2) * (theta - Math.Sin(theta))) / 2 * (velocityAvg / velocityCount), 3)

                            flowRow("instant_flow") = culvertInstantFlow
                            flowRow("instant_flow_unit") = flowRow("depth_unit").ToString & "3/s"

                            If flowRemark.Length > 0 Then
                                flowRemark &= "; EDP populated instant_flow"
                            Else
                                flowRemark &= "EDP populated instant_flow"
                            End If
                        End If

                        ' The mean velocity is the converted sum divided by the number of rows
                        ' summed. For example, 0.2 and 0.4 give 0.3.
                        flowRow("velocity") = Math.Round(velocityAvg / velocityCount, 3)
                        flowRow("velocity_unit") = velocityUnit
                        If flowRemark.Length > 0 Then
                            flowRemark &= "; EDP populated velocity"
                        Else
                            flowRemark &= "EDP populated velocity"
                        End If
                    End If
                    ' The remark is written once, after both the flow note and the velocity note
                    ' have been appended.
                    flowRow("remark") = flowRemark
                End If
            Else
                ' A new Flow row copies its date, location and task from the first measurement
                ' row. A failed total is written into the value column as its message, so the
                ' failure is visible in the grid.
                Dim newRow As DataRow = Flow.NewRow()
                newRow("measurement_start_date") = rows(0)("measurement_date")
                newRow("sys_loc_code") = rows(0)("sys_loc_code")
                newRow("sys_sample_code") = sampleCode
                newRow("task_code") = rows(0)("task_code")
                newRow("flow_method") = flowMethod
                If calcFlow Then
                    If Not calcFlowFailure Then
                        newRow("instant_flow") = Math.Round(instantFlow, 3)
                        If flowMethod.ToLower.Contains("volumetric") Then
                            newRow("instant_flow_unit") = flowUnit & "/" & rows(0)("interval_unit").ToString
                        Else
                            newRow("instant_flow_unit") = flowUnit
                        End If
                        newRow("remark") = "EDP populated instant_flow"
                    Else
                        newRow("instant_flow") = calcFlowFailureMsg
                    End If
                End If
                If calcVelocity Then
                    If Not calcVelocityFailure Then
                        newRow("velocity") = Math.Round(velocityAvg / velocityCount, 3)
                        newRow("velocity_unit") = velocityUnit
                        ' The velocity note is appended after any flow note written above.
                        If newRow.IsNull("remark") Then
                            newRow("remark") = "EDP populated velocity"
                        Else
                            newRow("remark") = newRow("remark").ToString & "; EDP populated velocity"
                        End If
                    Else
                        newRow("velocity") = failureRemark
                    End If
                End If
                Flow.Rows.Add(newRow)
            End If
        Next
    End Sub

    'Calculates instant_flow and flow_interval values for the flow measure data
    'Overview: velocity Average and flow Sum are calculated from flow_measure data. Those values are used to populate the existing or a new flow row
    'Sum the interval_flow values and write the sum to the instant_flow value for a flow row
    Public Sub FlowMeasure_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        ' Static keeps this flag between calls on the same handler instance. While the flow
        ' calculations run, further column changes they raise skip all recalculation here.
        Static _DisableCalculation As Boolean = False
        If Not IsLoading AndAlso Not _DisableCalculation Then
            Select Case e.Column.ColumnName.ToLower

                ' The sample code is built from the location and the date, so changing either one
                ' regenerates it.
                Case "sys_loc_code", "measurement_date"
                    'calculate measure date, loc, samp
                    GenerateSysSampleCode(e.Row)
                ' Inputs to interval_flow change both the measurement row and its Flow summary, so
                ' both are recalculated in that order under the guard.
                Case "interval", "velocity", "depth", "interval_unit", "velocity_unit", "depth_unit", "flow_method"
                    'flow_sheet
                    _DisableCalculation = True
                    CalculateFlowMeasure(e.Row)
                    CalculateFlowRow(e.Row)
                    _DisableCalculation = False
                ' Editing interval_flow directly affects only the Flow summary.
                Case "interval_flow", "interval_flow_unit"
                    CalculateFlowRow(e.Row)
            End Select
        End If
    End Sub


    Private Sub Flow_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        Select Case e.Column.ColumnName.ToLower
            ' Gauge and method inputs drive the general flow calculation, while width and depth
            ' drive the culvert calculation.
            Case "sys_loc_code", "flow_method", "gauge", "gauge_unit"
                CalculateFlow(e.Row)
            Case "width", "width_unit", "depth", "depth_unit"
                CalculateCulvertFlow(e.Row)
            Case Else
                'do nothing
        End Select
    End Sub

    ''' <summary>
    ''' Writes the location code, an underscore and the measurement date as yyyyMMdd. The row is
    ''' left unchanged when either value is null or the date does not parse.
    ''' </summary>
    Private Sub GenerateSysSampleCode(ByVal row As DataRow)
        Dim measurementDate As Date
        With row
            If Not .IsNull("sys_loc_code") AndAlso Not .IsNull("measurement_date") AndAlso Date.TryParse(.Item("measurement_date").ToString, measurementDate) Then
                .Item("sys_sample_code") = String.Format("{0}_{1:yyyyMMdd}", .Item("sys_loc_code").ToString, measurementDate.Date)
            End If
        End With
    End Sub

#End Region

#Region "Weather"

    ''' <summary>
    ''' Each weather predicate reports whether the source row has a value in its column; targetRow
    ''' is not read.
    ''' </summary>
    Public Function HasWeatherAirTemp(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("air_temp")
    End Function

    Public Function HasWeatherWindDirection(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("wind_direction")
    End Function

    Public Function HasWeatherWindSpeed(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("wind_speed")
    End Function

    Public Function HasWeatherPrecipitation(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("precipitation")
    End Function

    Public Function HasWeatherCloudCover(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("cloud_cover")
    End Function

    Public Function HasWeatherHumidity(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("humidity")
    End Function

    Public Function HasWeatherPressure(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure")
    End Function

#End Region

#Region "Inspection"

    ''' <summary>
    ''' Appends the row's EDGE_Form_ID to the column name, so "Priority" with form id 3 gives
    ''' "Priority3"; a null form id leaves the column name unchanged.
    ''' </summary>
    Public Function InspectionStandardParamCode(ByVal colName As String, ByVal eddRow As DataRow) As String
        Dim formId As String = ""
        If Not eddRow("EDGE_Form_ID").Equals(DBNull.Value) Then
            formId = eddRow("EDGE_Form_ID").ToString
        End If
        Return colName & formId
    End Function

    ''' <summary>
    ''' Each Has predicate tests the source column for null, and the paired value function returns
    ''' the parameter code built from that column's name, not the cell's value.
    ''' </summary>
    Public Function Inspection_HasInspectionNo(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Inspection_No")
    End Function

    Public Function Inspection_InspectionNo(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return InspectionStandardParamCode("Inspection_No", eddRow)
    End Function

    Public Function Inspection_HasDescription(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Description")
    End Function

    Public Function Inspection_Description(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return InspectionStandardParamCode("Description", eddRow)
    End Function

    Public Function Inspection_HasPriority(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Priority")
    End Function

    Public Function Inspection_Priority(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return InspectionStandardParamCode("Priority", eddRow)
    End Function

    Public Function Inspection_HasCorrectiveAction(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Corrective_Action")
    End Function

    Public Function Inspection_CorrectiveAction(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return InspectionStandardParamCode("Corrective_Action", eddRow)
    End Function

    Public Function Inspection_HasAssignedTo(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Assigned_to")
    End Function

    Public Function Inspection_AssignedTo(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return InspectionStandardParamCode("Assigned_to", eddRow)
    End Function

    Public Function Inspection_HasDeadline(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Deadline")
    End Function

    Public Function Inspection_Deadline(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return InspectionStandardParamCode("Deadline", eddRow)
    End Function

    Public Function Inspection_HasConfirmationInit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Confirmation_Init")
    End Function

    Public Function Inspection_ConfirmationInit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Object
        Return InspectionStandardParamCode("Confirmation_Init", eddRow)
    End Function

#End Region

#Region "Plugins"

    ''' <summary>
    ''' Resets the plugin list, then scans Plugins\Handlers under the folder containing the format
    ''' file. Any exception is logged and ends the scan, so DLLs after a failing one are not
    ''' examined.
    ''' </summary>
    Private Sub DetectPluginHandlerObjects()
        _PluginHandlerObjects = New List(Of Object)
        Try
            Dim handlerFolder As String = Efd.Filename
            ' Cuts the path at its last directory separator to keep only the folder part.
            handlerFolder = handlerFolder.Substring(0, handlerFolder.LastIndexOf(Path.DirectorySeparatorChar))
            handlerFolder = Path.Combine(handlerFolder, "Plugins")
            handlerFolder = Path.Combine(handlerFolder, "Handlers")
            If Directory.Exists(handlerFolder) Then
                For Each dllFile As String In Directory.GetFiles(handlerFolder, "*.dll")
                    Dim pluginAssembly As Assembly = Assembly.LoadFrom(dllFile)
                    Dim pluginObject As Object
                    For Each pluginType As Type In pluginAssembly.GetExportedTypes()
                        ' Only exported types whose full name contains ".plugin.handler." (any
                        ' case) are considered.
                        If pluginType.FullName.ToLower.Contains(".plugin.handler.") Then
                            pluginObject = Nothing
                            Dim hasBefore As Boolean = False
                            Dim hasAfter As Boolean = False
                            For Each method As MethodInfo In pluginType.GetMethods()
                                If String.Compare(method.Name, "BeforeAddDataHandlers", True) = 0 OrElse String.Compare(method.Name, "AfterAddDataHandlers", True) = 0 Then
                                    ' A handler method qualifies only when it takes exactly one
                                    ' parameter whose type name begins with EddFormatDefinition's
                                    ' full name, compared ignoring case.
                                    If method.GetParameters().Length = 1 AndAlso method.GetParameters()(0).ParameterType.FullName.ToLower.StartsWith(GetType(EddFormatDefinition).FullName.ToLower) Then
                                        ' Only the two handler names reach this point, so the
                                        ' first letter tells Before from After.
                                        hasBefore = hasBefore OrElse method.Name.ToLower.StartsWith("b")
                                        hasAfter = hasAfter OrElse method.Name.ToLower.StartsWith("a")
                                    End If
                                ElseIf _customSampleCodeObject Is Nothing AndAlso String.Compare(method.Name, "GetCustomSysSampleCode", True) = 0 Then
                                    _customSampleCodeObject = pluginAssembly.CreateInstance(pluginType.FullName)
                                    pluginObject = _customSampleCodeObject
                                End If
                            Next
                            ' A type is registered only when it has both qualifying methods. The
                            ' instance created for sample codes is reused, so one type never gets
                            ' two instances.
                            If hasBefore Then
                                If hasAfter Then
                                    If pluginObject Is Nothing Then
                                        pluginObject = pluginAssembly.CreateInstance(pluginType.FullName)
                                    End If
                                    _PluginHandlerObjects.Add(pluginObject)
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "WellDevelopment"

    Public Function GetWellRedevelopmentRemapParam(ByVal eddRow As DataRow, ByVal param As String) As Object
        ' The parameter mapping is looked up by internal code, while the unit mapping below is
        ' looked up by external code.
        Return GetRemapInternal(REMAP_CODE_WELL_DEV, REMAP_CODE_WELL_DEV_PARM, param, Efd.package)
    End Function

    Public Function GetWellRedevelopmentRemapUnit(ByVal eddRow As DataRow, ByVal unit As String) As Object
        Return GetRemapExternal(REMAP_CODE_WELL_DEV, REMAP_CODE_WELL_DEV_UNIT, unit, Efd.package)
    End Function

    ''' <summary>
    ''' An explicit SpecCond_Unit in the row takes precedence over the remapped unit.
    ''' </summary>
    Public Function GetSpecCondUnit(ByVal eddRow As DataRow, ByVal unit As String) As Object
        Dim result As Object
        If eddRow.IsNull("SpecCond_Unit") Then
            result = GetRemapExternal(REMAP_CODE_WELL_DEV, REMAP_CODE_WELL_DEV_UNIT, unit, Efd.package)
        Else
            result = eddRow("SpecCond_Unit")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Combines the development date with the time of day from the stop time and formats it with
    ''' "g", the current culture's short date and short time. With no valid stop time the time shows
    ''' as midnight, and with no valid date the result is Nothing.
    ''' </summary>
    Public Function GetDevelopmentDate(ByVal eddRow As DataRow) As Object
        Dim result As Object
        Dim devDate As Date
        If Not eddRow.IsNull(COLUMN_WELL_DEV_DATE) AndAlso Date.TryParse(eddRow(COLUMN_WELL_DEV_DATE).ToString, devDate) Then
            Dim stopTime As Date
            If Not eddRow.IsNull(COLUMN_WELL_DEV_STOP_TIME) AndAlso Date.TryParse(eddRow(COLUMN_WELL_DEV_STOP_TIME).ToString, stopTime) Then
                result = (devDate.Date + stopTime.TimeOfDay).ToString("g")
            Else
                result = devDate.Date.ToString("g")
            End If
        Else
            result = Nothing
        End If
        Return result
    End Function

    Public Function WellRedevelopmentValuePresent(ByVal eddRow As DataRow, ByVal param As String) As Boolean
        ' The parameter name is trimmed before it is used as a column name.
        Return Not eddRow.IsNull(param.Trim)
    End Function

    Private Sub WellRedevelopment_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        If IsEdge AndAlso Not IsLoading Then

            ' Start and stop times feed total time, and total time and volumes feed the rate and
            ' volume columns. A change here can raise further ColumnChanged events that continue
            ' the chain.
            Select Case e.Column.ColumnName.ToLower
                Case "starttime", "stoptime"
                    CalculateTotalTime(e.Row)
                Case "totaltime"
                    CalculateFlowRate(e.Row)
                    CalculateFlowRateDev(e.Row)
                    CalculateTotalVolDev(e.Row)
                Case "totalvol"
                    CalculateFlowRate(e.Row)
                Case "intervvol"
                    CalculateTotalVolDev(e.Row)
                    CalculateFlowRateDev(e.Row)
                Case Else
                    'do nothing
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The location and development type are captured here because a row's current values can no
    ''' longer be read once the row is deleted.
    ''' </summary>
    Private Sub WellRedevelopment_RowDeleting(sender As Object, e As DataRowChangeEventArgs)
        If IsEdge AndAlso Not IsLoading Then
            VALUE_WELL_REDEV_SYSLOCCODE = e.Row("sys_loc_code").ToString
            VALUE_WELL_REDEV_DEVTYPE = e.Row(COLUMN_WELL_DEV_TYPE).ToString
        End If
    End Sub

    ''' <summary>
    ''' Total time is in minutes from a start time to this row's stop time; 08:00 to 08:45 gives 45.
    ''' For types other than "R", the start is the earliest start time among rows with the same
    ''' location, type and date. Type "R" uses the row's own start time.
    ''' </summary>
    Private Sub CalculateTotalTime(ByVal eddRow As DataRow)
        If Not eddRow.IsNull(COLUMN_WELL_DEV_START_TIME) AndAlso Not eddRow.IsNull(COLUMN_WELL_DEV_STOP_TIME) Then
            Dim curdate As Date
            Dim prevdate As Date
            Dim startTime As String = ""
            Dim stopTime As String
            Dim devType = eddRow(COLUMN_WELL_DEV_TYPE).ToString

            If Not devType.Equals("R") Then
                ' Get a list of all rows that are the same development_type, loc_code, and redev_date
                Dim rows = GetTimeSortedRowsForDate(eddRow.Table, COLUMN_WELL_DEV_START_TIME, eddRow("sys_loc_code").ToString, devType, eddRow(COLUMN_WELL_DEV_DATE).ToString)
                ' The edited row is placed in the list by its stop time before the earliest start
                ' time is taken.
                InsertInPlace(rows, eddRow, COLUMN_WELL_DEV_STOP_TIME)

                ' Set start as the first rows (sorted) start time
                ' If eddRow is the first row, then iterate over all rows and populate total_time
                If rows.Count > 0 AndAlso Not rows(0).IsNull(COLUMN_WELL_DEV_START_TIME) Then
                    startTime = CStr(rows(0)(COLUMN_WELL_DEV_START_TIME))
                    ' When the edited row is the earliest, every later row's total time is
                    ' recomputed from this shared start to its own stop time.
                    If eddRow Is rows(0) AndAlso Date.TryParse(startTime, curdate) Then
                        For i As Int16 = 1 To rows.Count - 1
                            stopTime = rows(i)(COLUMN_WELL_DEV_STOP_TIME).ToString
                            If Date.TryParse(stopTime, prevdate) Then
                                Dim interval = New TimeSpan(prevdate.Ticks - curdate.Ticks)
                                rows(i)(COLUMN_WELL_DEV_TOTAL_TIME) = interval.TotalMinutes.ToString
                            End If
                        Next
                    End If
                End If
            Else
                startTime = eddRow(COLUMN_WELL_DEV_START_TIME).ToString
            End If

            ' Calculate the total_time for the row passed in
            stopTime = eddRow(COLUMN_WELL_DEV_STOP_TIME).ToString
            If Date.TryParse(startTime, curdate) AndAlso Date.TryParse(stopTime, prevdate) Then
                Dim interval = New TimeSpan(prevdate.Ticks - curdate.Ticks)
                eddRow(COLUMN_WELL_DEV_TOTAL_TIME) = interval.TotalMinutes.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects rows that are not deleted and share the location and type, then sorts them by the
    ''' given time field. An empty devType returns an empty list, and an empty devDate matches every
    ''' date. Unparsable times sort as Date.MinValue and so come first.
    ''' </summary>
    Private Function GetTimeSortedRowsForDate(ByVal table As DataTable, ByVal timeField As String, ByVal sysLocCode As String, ByVal devType As String, ByVal devDate As String) As List(Of DataRow)
        Dim rows As New List(Of DataRow)
        For Each row As DataRow In table.Rows
            If row.RowState <> DataRowState.Deleted AndAlso row("sys_loc_code").ToString = sysLocCode AndAlso Not String.IsNullOrEmpty(devType) AndAlso row(COLUMN_WELL_DEV_TYPE).ToString = devType Then
                If String.IsNullOrEmpty(devDate) OrElse row(COLUMN_WELL_DEV_DATE).ToString = devDate Then
                    rows.Add(row)
                End If
            End If
        Next
        rows.Sort(Function(first As DataRow, second As DataRow)
                      Dim firstTime As Date
                      Dim secondTime As Date
                      Date.TryParse(first(timeField).ToString, firstTime)
                      Date.TryParse(second(timeField).ToString, secondTime)
                      Return firstTime.CompareTo(secondTime)
                  End Function)
        Return rows
    End Function

    ''' <summary>
    ''' Rate is total volume divided by total time, rounded to two places; 30 over 45 gives 0.67.
    ''' The row is left unchanged unless both values parse.
    ''' </summary>
    Private Sub CalculateFlowRate(ByVal eddRow As DataRow)
        Dim totalTime As Double
        Dim totalVol As Double
        If Not eddRow.IsNull(COLUMN_WELL_DEV_TOTAL_TIME) AndAlso Not eddRow.IsNull(COLUMN_WELL_DEV_TOTAL_VOL) AndAlso Double.TryParse(eddRow(COLUMN_WELL_DEV_TOTAL_TIME).ToString, totalTime) AndAlso Double.TryParse(eddRow(COLUMN_WELL_DEV_TOTAL_VOL).ToString, totalVol) Then
            eddRow(COLUMN_WELL_DEV_FLOW) = Math.Round(totalVol / totalTime, 2)
        End If
    End Sub

#End Region

End Class
