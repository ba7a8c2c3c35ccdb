Imports SyreRa.EDGE
Imports Xunit

' Field sample checks as the host joins them (CheckFieldSample_v1 and the before-change
' handler on FieldSample_v1).
Public Class FieldSampleChecksTests

    <Fact>
    Public Sub SampleChecksDefaultsAndRenamedCodeCarriedToChildRows()
        Assert.Equal("MW-1_20240316_N MW-1_20240316_N 03/16/2024 09:00:00 MW-1_20240316_N MW-1_20240316_N MW-1_20240316_N MW-1_20240316_N !InappropriateNullValue JD 20 ft !DataRangeOutOfRange 03/15/2099 11:00:00!InvalidDate", EdgeDomain.Run(AddressOf Samples, Format("fieldsamplechecks", "PersistentWeatherData=Y", "SPMDateCheck=Y")))
    End Sub

    Private Shared Function Samples(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Typed(edd.Tables("Facility_ReadOnly"), "facility_code", "FAC1", "default_length_unit", "ft")
        Dim s As DataTable = edd.Tables("FieldSample_v1")
        Dim first As DataRow = Typed(s, "EDGE_rowID", "r1", "sys_loc_code", "MW-1", "sampler", "JD", "air_temp", "20", "sample_type_code", "N", "sample_date", #3/15/2024 10:30#)
        Dim purge As DataRow = Typed(edd.Tables("WaterLevel_Purge"), "EDGE_parent_rowID", "r1", "sys_loc_code", "MW-1", "sys_sample_code", "MW-1_20240315_N")
        Dim coc As DataRow = Typed(edd.Tables("SampleCOCSPM_v1"), "EDGE_parent_rowID", "r1", "sys_sample_code", "MW-1_20240315_N")
        Dim bottle As DataRow = Typed(edd.Tables("ContractMagSPM_Bottles"), "EDGE_parent_rowID", "r1", "sys_sample_code", "MW-1_20240315_N")
        Dim litho As DataRow = Typed(edd.Tables("lithology_field_geo"), "sys_loc_code", "MW-1", "sys_sample_code", "MW-1_20240315_N")
        Dim result As DataRow = Typed(edd.Tables("FieldResults_v1"), "sys_loc_code", "MW-1", "sys_sample_code", "MW-1_20240315_N", "cas_rn", "PH")
        ' a normal sample without location; a duplicate with no normal sample at its location; a date to come
        Dim second As DataRow = Typed(s, "EDGE_rowID", "r2", "sample_type_code", "N", "sample_date", #3/15/2024 11:00#)
        Dim dup As DataRow = Typed(s, "EDGE_rowID", "r3", "sys_loc_code", "MW-2", "sample_type_code", "FD", "sample_date", #3/15/2099 11:00#)
        first("sample_date") = #3/16/2024 9:00#
        Return String.Join(" ", first("sys_sample_code"), purge("sys_sample_code"), purge("sample_date"), coc("sys_sample_code"), bottle("sys_sample_code"), litho("sys_sample_code"), result("sys_sample_code"),
                           Cell(second, "sys_loc_code"), second("sampler"), second("air_temp"), second("depth_unit"), Cell(dup, "parent_sample_code"), Cell(dup, "sample_date"))
    End Function

    ' Rows added and removed with the samples: a sample at a location of a batch group (rt_group_member)
    ' gets a partner row under each partner row of the group's sample, which goes again when it turns
    ' NST; a planned sample (spm_sample_id) gets its bottles as COC rows.
    <Fact>
    Public Sub BatchPartnersAndCocRowsFollowTheSamples()
        Assert.Equal("BATCH1_20240315_N>QC-1,MW-1_20240315>BATCH1_20240315 2 MW-2_20240315>COC-7", EdgeDomain.Run(AddressOf BatchAndCoc, Format("fieldsamplechecks", "COCAutoSelect=Y", "sampleid_schema=edge_locdate")))
    End Sub

    Private Shared Function BatchAndCoc(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Dim s As DataTable = edd.Tables("FieldSample_v1")
        Dim batch As DataTable = edd.Tables("FieldBatchPartner")
        Typed(s, "EDGE_rowID", "g1", "sys_loc_code", "BATCH1", "sample_date", "2024-03-15", "sample_type_code", "N")
        Typed(batch, "EDGE_parent_rowID", "g1", "sys_sample_code", "BATCH1_20240315_N", "qc_sys_sample_code", "QC-1")
        Dim sample As DataRow = Typed(s, "EDGE_rowID", "r1", "sys_loc_code", "MW-1", "sample_date", "2024-03-15", "sample_type_code", "N")
        Dim before As String = String.Join(",", batch.Rows.Cast(Of DataRow).Select(Function(r) r("sys_sample_code") & ">" & r("qc_sys_sample_code")))
        sample("sample_type_code") = "NST"
        Typed(edd.Tables("ContractMagSPM_Bottles"), "sample_id", "77", "chain_of_custody", "COC-7")
        Typed(s, "EDGE_rowID", "r2", "sys_loc_code", "MW-2", "sample_date", "2024-03-15", "sample_type_code", "N", "spm_sample_id", "77")
        Return before & " " & batch.Rows.Count & " " & String.Join(",", edd.Tables("SampleCOCSPM_v1").Rows.Cast(Of DataRow).Select(Function(r) r("sys_sample_code") & ">" & r("chain_of_custody")))
    End Function

    ' Required fields (field_checks_yn) of a normal and of an NST sample, and the inspection checks
    ' (InspectionCheck) of the inspected locations: sampler and date of the sample, PH of its results,
    ' the TDS sample parameter, the comments row once an outfall parameter is answered Y.
    <Fact>
    Public Sub RequiredFieldsAndInspectionChecks()
        Assert.Equal("sampling_method:/ custom_field_2:Need_All_items/ sampler:Required/ sample_date:/ fld_qualifier:/Need_All_items !Required !Required !Required", EdgeDomain.Run(AddressOf Required, Format("fieldsamplechecks", "field_checks_yn=Y", "InspectionCheck=Y")))
    End Sub

    Private Shared Function Required(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Dim s As DataTable = edd.Tables("FieldSample_v1")
        Dim normal As DataRow = Typed(s, "sys_loc_code", "MP001A", "sample_date", "2024-03-15", "sample_type_code", "N", "sampling_method", "GRAB")
        Dim nst As DataRow = Typed(s, "sys_loc_code", "MW-1", "sampler", "JD", "sample_date", "2024-03-15", "sample_type_code", "NST", "sampling_method", "GRAB")
        Dim ph As DataRow = Typed(edd.Tables("FieldResults_v1"), "sys_loc_code", "MP001A", "cas_rn", "PH")
        Dim p As DataTable = edd.Tables("SampleParameter_v1")
        Typed(p, "EDGE_parent_rowID", "1", "param_code", "")
        Dim tds As DataRow = Typed(p, "EDGE_parent_rowID", "1", "param_code", "TDS_SAMPLETAKEN")
        Dim comments As DataRow = Typed(p, "EDGE_parent_rowID", "1", "param_code", "OF_INSP_ADDCOMMENTS")
        Typed(p, "EDGE_parent_rowID", "1", "param_code", "OF_INSP_COLOR", "param_value", "Y")
        Return String.Join(" ", {"sampling_method", "custom_field_2", "sampler", "sample_date", "fld_qualifier"}.Select(Function(c) c & ":" & normal.GetColumnError(c) & "/" & nst.GetColumnError(c))) &
            " " & Cell(ph, "result_value") & " " & Cell(tds, "param_value") & " " & Cell(comments, "param_value")
    End Function
End Class
