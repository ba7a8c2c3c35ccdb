Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports Xunit

' A value typed into any table of the EDD marks the host window's EDD as modified, and its title
' with " *"; a saved or new EDD is unmodified.
Public Class EddModifiedTests

    <Fact>
    Public Sub TypedValueMarksTheEddModified()
        Assert.Equal("False EDGE - EDGE|True EDGE - EDGE *|False EDGE - EDGE|True EDGE - EDGE *|False EDGE - EDGE", EdgeDomain.Run(AddressOf Modified, Format("eddmodified")))
    End Sub

    Private Shared Function Modified(folder As String) As String
        Dim main As Main = Opened(folder)
        Dim shown As Func(Of String) = Function() main.EddModified & " " & main.Text
        Dim states As New List(Of String) From {shown()}
        Typed(main.Edd.Tables("SoilGas"), "technician", "JD")
        states.Add(shown())
        main.SaveEdd(IO.Path.Combine(folder, "modified.xml"))
        states.Add(shown())
        Typed(main.Edd.Tables("SoilGas"), "technician", "AB")
        states.Add(shown())
        main.NewEdd()
        states.Add(shown())
        Return String.Join("|", states)
    End Function
End Class
