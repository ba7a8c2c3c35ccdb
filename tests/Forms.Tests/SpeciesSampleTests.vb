Imports SyreRa.EDGE
Imports Xunit

' Species sample checks typed through the host's EDD: matrix description from rt_matrix,
' collection/sample/lab date order, eggs of a male, filet weight not below total weight.
Public Class SpeciesSampleTests

    <Fact>
    Public Sub SpeciesSampleChecks()
        Assert.Equal("Tissue 2024-03-15!EDGE_SPECIES_ERR03 2024-03-14!EDGE_SPECIES_ERR04 Y!EDGE_SPECIES_ERR06 10!EDGE_SPECIES_ERR07| 2024-03-15 2024-03-15 Y 4", EdgeDomain.Run(AddressOf Species, Format("speciessample")))
    End Sub

    Private Shared Function Species(folder As String) As String
        Dim s As DataTable = Opened(folder).Edd.Tables("SpeciesSample")
        Dim bad As DataRow = Typed(s, "sample_matrix_code", "TI", "custom_field_3_ss", "2024-03-16", "sample_date_ss", "2024-03-15", "sent_to_lab_date_ss", "2024-03-14", "sex", "M", "eggs", "Y", "total_weight", "10", "filet_weight", "10")
        Dim good As DataRow = Typed(s, "sample_matrix_code", "XX", "custom_field_3_ss", "2024-03-14", "sample_date_ss", "2024-03-15", "sent_to_lab_date_ss", "2024-03-15", "sex", "F", "eggs", "Y", "total_weight", "10", "filet_weight", "4")
        Return String.Join("|", {bad, good}.Select(Function(r) String.Join(" ", {"custom_field_1", "sample_date_ss", "sent_to_lab_date_ss", "eggs", "filet_weight"}.Select(Function(c) Cell(r, c)))))
    End Function
End Class
