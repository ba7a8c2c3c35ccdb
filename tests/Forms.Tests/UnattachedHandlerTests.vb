Imports SyreRa.EDGE
Imports Xunit

' Handlers AddDataHandlers now attaches to the format's tables, typed through the host's EDD:
' lake field observations (name, codes, the field sample they make), well redevelopment times and
' rates, multi-location samples, equipment location edits, measurement equipment, YSI pre-trip and
' operational checks, filter ids of the samples (CheckFilterIDs).
Public Class UnattachedHandlerTests

    <Fact>
    Public Sub LakeObservationMakesItsCodesAndFieldSample()
        Assert.Equal("Mirror Lake LAKE1.2403151030.015S LAKE1.2403151030.015F LAKE1.2403151030.015S AB AIS-1 LAKE2.2403151030.000F", EdgeDomain.Run(AddressOf Lake, Format("unattachedhandler")))
    End Sub

    Private Shared Function Lake(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Typed(edd.Tables("Location_v1"), "sys_loc_code", "LAKE1", "loc_desc", "Mirror Lake", "custom_field_2", "AIS-1")
        Dim obs As DataRow = Typed(edd.Tables("LakeFieldObsrv"), "sys_loc_code", "LAKE1", "DateTaken", "2024-03-15", "TimeTaken", "10:30", "SampleDepthTop", "1.5", "CollectedBy", "JD", "ActivityTypeCode", "Sample", "pH", "7.1")
        obs("CollectedBy") = "AB"
        obs("SampleInterval") = "Field Data Only"
        obs("SampleInterval") = DBNull.Value ' a cleared interval
        ' a row with no top depth gets the 000 depth in its field sample code too
        Dim noDepth As DataRow = Typed(edd.Tables("LakeFieldObsrv"), "sys_loc_code", "LAKE2", "DateTaken", "2024-03-15", "TimeTaken", "10:30", "ActivityTypeCode", "Sample", "pH", "7.1")
        Dim sample As DataRow = edd.Tables("FieldSample_v1").Select("sys_loc_code = 'LAKE1'").Single()
        Return String.Join(" ", obs("LakeName"), obs("sys_sample_code"), obs("sys_sample_code_field"), sample("sys_sample_code"), sample("sampler"), sample("ais_information"), noDepth("sys_sample_code_field"))
    End Function

    <Fact>
    Public Sub OtherAttachedTablesCheckAndFill()
        Assert.Equal("30 0.5 1 15!OutOfBounds Y No 60!ActionLevelsFieldError 170 60 Pass 22!ActionLevelsFieldError F-1!NotMatch 45", EdgeDomain.Run(AddressOf Others, Format("unattachedhandler", "CheckFilterIDs=Y")))
    End Sub

    Private Shared Function Others(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Dim dev As DataRow = Typed(edd.Tables("Well_Redevelopment"), "sys_loc_code", "MW-1", "development_type", "R", "StartTime", "09:00", "StopTime", "09:30", "TotalVol", "15")
        ' a blank row and an undated one are passed over when a dated row is timed; the blank row can be deleted
        Dim blank As DataRow = Typed(edd.Tables("Well_Redevelopment"))
        Typed(edd.Tables("Well_Redevelopment"), "sys_loc_code", "MW-2", "development_type", "S")
        Dim timed As DataRow = Typed(edd.Tables("Well_Redevelopment"), "sys_loc_code", "MW-2", "development_type", "S", "redevelopment_date", "2024-03-15", "StartTime", "09:00", "StopTime", "09:45")
        blank.Delete()
        Dim multi As DataRow = Typed(edd.Tables("FieldSample_MultiLocation"), "sys_loc_code", "MW-1", "depth_to_water", "10", "depth_to_product", "9", "field_ph", "15")
        Dim located As DataRow = Typed(edd.Tables("Equipment_Location"), "equipment_code", "PUMP-1", "edge_update_yn", "N", "sys_loc_code", "MW-1")
        Dim meas As DataRow = Typed(edd.Tables("measurement_equipment"), "sys_loc_code", "MW-2")
        Dim ph As DataRow = Typed(edd.Tables("YSIPreTripCalib_PH"), "buffer_ph", "7", "span", "170", "mv", "60")
        Dim noBuffer As DataRow = Typed(edd.Tables("YSIPreTripCalib_PH"), "mv", "60")
        Dim turb As DataRow = Typed(edd.Tables("Op_Check_Turb"), "standard", "10", "reading", "9.5")
        Dim temp As DataRow = Typed(edd.Tables("YSIPreTripCalib_Temp"), "nist_temp", "20", "ysi_temp", "22")
        Dim sample As DataRow = Typed(edd.Tables("FieldSample_v1"), "custom_field_1", "F-1", "custom_field_2", "F-2")
        Return String.Join(" ", dev("TotalTime"), dev("FlowRate"), multi("product_thickness"), Cell(multi, "field_ph"), located("edge_update_yn"), meas("datalogger_present"),
                           Cell(ph, "mv"), Cell(ph, "span"), Cell(noBuffer, "mv"), turb("Pass_Fail_YN"), Cell(temp, "ysi_temp"), Cell(sample, "custom_field_1"), timed("TotalTime"))
    End Function
End Class
