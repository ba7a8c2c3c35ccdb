Imports SyreRa.EDGE
Imports Xunit

' Well construction segments, lithology and geo samples typed through the host's EDD.
Public Class WellConstructionTests

    ' Segments of a well: the riser ends where the screen starts (ERR07), the cap sits on the riser
    ' (ERR07, ERR08), the protective cover ends at 0 (ERR010). The map's inner-diameter check holds
    ' for the riser, which has one, and not for the cap.
    <Fact>
    Public Sub SegmentDepthsFollowTheirNeighbours()
        Assert.Equal("SOLID_WELL_RISER:2-12ft/in TOP_OF_CAP:1-1.05ft/in PROTECTIVE_COVER:-0/ True False", EdgeDomain.Run(AddressOf Segments, Format("wellconstruction")))
    End Sub

    Private Shared Function Segments(folder As String) As String
        Dim w As DataTable = Opened(folder).Edd.Tables("WellConstruction_v1")
        Dim riser As DataRow = Typed(w, "sys_loc_code", "MW-1", "start_depth", "1", "depth_unit", "ft", "diameter_unit", "in", "segment_type", "SOLID_WELL_RISER", "inner_diameter", "2")
        Typed(w, "sys_loc_code", "MW-1", "start_depth", "12", "segment_type", "SCREEN")
        Dim cap As DataRow = Typed(w, "sys_loc_code", "MW-1", "segment_type", "TOP_OF_CAP")
        Dim cover As DataRow = Typed(w, "sys_loc_code", "MW-1", "end_depth", "3", "segment_type", "PROTECTIVE_COVER")
        riser("start_depth") = "2"
        Return String.Join(" ", {riser, cap, cover}.Select(Function(r) r("segment_type") & ":" & r("start_depth") & "-" & r("end_depth") & r("depth_unit") & "/" & r("diameter_unit"))) &
            " " & CObj(w.DataSet).CustomHandler.IsPopulatedInner(riser) & " " & CObj(w.DataSet).CustomHandler.IsPopulatedInner(cap)
    End Function

    ' Lithology: an interval with no depths starts at the deepest end at its location (ERR12), a
    ' material needs an end depth (ERR28); a geo sample gets its code and percent recovery.
    <Fact>
    Public Sub LithologyAndGeoSampleChecks()
        Assert.Equal("12.5 !66 !66 SB-1-S1 80.0 SB-1-S2=", EdgeDomain.Run(AddressOf Lithology, Format("wellconstruction")))
    End Sub

    Private Shared Function Lithology(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Dim geo As DataTable = edd.Tables("lithology_field_geo")
        Typed(geo, "sys_loc_code", "SB-1", "Depth", 0, "End_Depth", 5)
        Typed(geo, "sys_loc_code", "SB-1", "Depth", 5, "End_Depth", 12.5)
        Dim nextOne As DataRow = Typed(geo, "sys_loc_code", "SB-1", "material", "SAND")
        Dim litho As DataRow = Typed(edd.Tables("Lithology_v1"), "sys_loc_code", "SB-1", "start_depth", 0, "material_type", "CLAY")
        Dim sample As DataRow = Typed(edd.Tables("GeoSample_v1"), "sys_loc_code", "SB-1", "sample_name", "S1", "sample_top", 2, "sample_bottom", 7, "recovery_length", 4)
        ' a sample whose top and bottom are the same depth has no percent recovery
        Dim flat As DataRow = Typed(edd.Tables("GeoSample_v1"), "sys_loc_code", "SB-1", "sample_name", "S2", "sample_top", 3, "sample_bottom", 3, "recovery_length", 1)
        Return String.Join(" ", nextOne("Depth"), Cell(nextOne, "End_Depth"), Cell(litho, "end_depth"), sample("geo_sample_code"), sample("percent_recovery"), flat("geo_sample_code") & "=" & Cell(flat, "percent_recovery"))
    End Function
End Class
