Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports Xunit

' H24: a value typed into any table of the EDD marks the host window's EDD as modified; a new EDD
' starts unmodified.
Public Class EddModifiedTests

    <Fact>
    Public Sub TypedValueMarksTheEddModified()
        Assert.Equal("False True False", EdgeDomain.Run(AddressOf Modified, Format("eddmodified")))
    End Sub

    Private Shared Function Modified(folder As String) As String
        Dim main As Main = Opened(folder)
        Dim fresh As Boolean = main.EddModified
        Typed(main.Edd.Tables("SoilGas"), "technician", "JD")
        Dim afterTyping As Boolean = main.EddModified
        main.NewEdd()
        Return String.Join(" ", fresh, afterTyping, main.EddModified)
    End Function
End Class
