Imports SyreRa.EDGE
Imports Xunit

' Flow gauging typed through the host's EDD: the rating curve of the location's recent flow,
' culvert flow, and velocity-area measures rolled up into the sample's flow row.
Public Class FlowGaugingTests

    <Fact>
    Public Sub InstantFlowFromCurveCulvertAndMeasures()
        ' The expected flows fit 2 × (5 − 1)^1.5 = 16 for ST-1 and (8 / 2)^(1/2) = 2 for ST-2,
        ' whose curve has no y_intercept_c. The culvert's 3.142 fits a round barrel of width 2
        ' filled to depth 1: area π/2 times velocity 2.
        Assert.Equal("16ft3/s 2ft3/s 3.142ft3/s 3.5ft3/s ST-3_20240315 1.5 1.25 Instant flow filled in by EDP [] 5", EdgeDomain.Run(AddressOf Gauging, Format("flowgauging")))
    End Sub

    Private Shared Function Gauging(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Dim recent As DataTable = edd.Tables("Recent_Flow")
        Typed(recent, "sys_loc_code", "ST-1", "power_coefficient_a", "2", "power_coefficient_b", "1.5", "y_intercept_c", "1")
        Typed(recent, "sys_loc_code", "ST-2", "power_coefficient_a", "2", "power_coefficient_b", "2")
        Dim flow As DataTable = edd.Tables("Flow")
        Dim curve As DataRow = Typed(flow, "sys_loc_code", "ST-1", "flow_method", "Rating Curve", "gauge_unit", "ft", "gauge", "5")
        Dim inverse As DataRow = Typed(flow, "sys_loc_code", "ST-2", "flow_method", "Rating Curve", "gauge_unit", "ft", "gauge", "8")
        Dim culvert As DataRow = Typed(flow, "sys_loc_code", "ST-4", "flow_method", "Culvert", "velocity", "2", "depth_unit", "ft", "width", "2", "depth", "1")
        ' a culvert whose velocity is not typed yet gets no flow
        Dim pending As DataRow = Typed(flow, "sys_loc_code", "ST-5", "flow_method", "Culvert", "depth_unit", "ft", "width", "2", "depth", "1")
        Dim m As DataTable = edd.Tables("Flow_Measurement")
        ' Each measure gives interval × velocity × depth, so 2 × 1.5 × 0.5 = 1.5 here and 2 × 1 ×
        ' 1 = 2 for the next one. The rolled row is expected to hold their sum 3.5 and the mean
        ' velocity 1.25.
        Dim first As DataRow = Typed(m, "sys_loc_code", "ST-3", "measurement_date", "2024-03-15 10:00", "flow_method", "Velocity-Area", "interval_unit", "ft", "depth_unit", "ft", "velocity_unit", "ft/s", "interval", "2", "velocity", "1.5", "depth", "0.5")
        Typed(m, "sys_loc_code", "ST-3", "measurement_date", "2024-03-15 11:00", "flow_method", "Velocity-Area", "interval_unit", "ft", "depth_unit", "ft", "velocity_unit", "ft/s", "interval", "2", "velocity", "1", "depth", "1")
        ' The ST-3 flow row comes from the measures. Indexing (0) throws if none matched, and the
        ' expected count of 5 means only the rows for ST-1 to ST-5 exist.
        Dim rolled As DataRow = flow.Select("sys_loc_code = 'ST-3'")(0)
        ' a measure without a location adds no flow row
        Typed(m, "sys_sample_code", "ST-6_20240315", "flow_method", "Velocity-Area", "velocity", "1")
        ' Each instant_flow is joined straight to its unit, as in "16ft3/s". The pending culvert's
        ' flow sits between brackets so that its empty value still shows.
        Return String.Join(" ", {curve, inverse, culvert, rolled}.Select(Function(r) r("instant_flow") & r("instant_flow_unit").ToString)) & " " & first("sys_sample_code") & " " & first("interval_flow") & " " & rolled("velocity") & " " & culvert("remark") & " [" & pending("instant_flow").ToString & "] " & flow.Rows.Count
    End Function
End Class
