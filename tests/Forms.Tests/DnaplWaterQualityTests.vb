Imports SyreRa.EDGE
Imports Xunit

' DNAPL sampling and water quality rows typed through the host's EDD.
Public Class DnaplWaterQualityTests

    <Fact>
    Public Sub DnaplAndWaterQualityFieldsFilled()
        ' The first four values come from before: last_well_developed 2024-01-10, product
        ' thickness 5 (27.5 − 22.5), sediment 2.5 (30 − 27.5) and a rest period of 3 days. Total
        ' depth 31 then gives 3.5, and rest_period_required Y gives 0. The last five are the
        ' water-quality meter columns.
        Assert.Equal("2024-01-10 5 2.5 3 3.5 0 T-1 YSI YSI 2024-03-01 2024-03-16", EdgeDomain.Run(AddressOf Dnapl, Format("dnaplwaterquality")))
    End Sub

    Private Shared Function Dnapl(folder As String) As String
        Dim edd As DataSet = Opened(folder).Edd
        Dim location As DataRow = Typed(edd.Tables("Location_v1"), "sys_loc_code", "MW-1", "total_depth", 30)
        Dim d As DataRow = Typed(edd.Tables("DNAPL_Sampling_v1"), "sys_loc_code", "MW-1", "redeveloped_date", "2024-01-10", "dnapl_depth", "22.5", "measured_depth_of_well", "27.5",
                                 "rest_period_start_date", Date.Today.AddDays(-3).ToString("yyyy-MM-dd"))
        ' Changing redeveloped_date here leaves last_well_developed at 2024-01-10 in the expected
        ' string.
        d("redeveloped_date") = "2024-02-20"
        Dim before As String = String.Join(" ", d("last_well_developed"), d("product_thickness"), d("acc_sediment_measure"), d("rest_period"))
        location("total_depth") = 31
        d("rest_period_required") = "Y"
        Dim q As DataRow = Typed(edd.Tables("WaterQuality_v1"), "temp_meter_type", "T-1", "ph_meter_type", "YSI", "ph_meter_calib", "2024-03-01", "sample_date", "2024-03-15")
        q("sample_date") = "2024-03-16"
        ' Clearing sample_date does not blank turbidity_meter_calib, which stays 2024-03-16 in the
        ' expected string.
        q("sample_date") = DBNull.Value
        Return before & " " & d("acc_sediment_measure") & " " & d("rest_period") & " " & String.Join(" ", {"temp_meter_type", "d_o_meter_type", "conduct_meter_type", "ph_meter_calib", "turbidity_meter_calib"}.Select(Function(c) q(c)))
    End Function
End Class
