Imports Xunit

Public Class GEOPointTests

    ''' <summary>
    ''' Both columns are added without a type, so they hold strings, and the single row carries the
    ''' given data and remark text.
    ''' </summary>
    Private Shared Function GeoRow(data As Object, remark As Object) As DataRow
        Dim t As New DataTable()
        t.Columns.Add(GEOPoint.FIELD_GEO_DATA)
        t.Columns.Add(GEOPoint.FIELD_GEO_REMARK)
        Return t.Rows.Add(data, remark)
    End Function

    <Fact>
    Public Sub ParsesGeoDataAndRemarkOfARow()
        ' Each part reads "name: value", with parts split on semicolons: four in the data and
        ' three in the remark.
        Dim p As New GEOPoint(GeoRow("latitude: 1.5; longitude: -2.25; altitude: 10; distance: 3", "Horizontal Error: 0.5; Vertical Error: 1.5; Satellites: 7"))
        Assert.Equal(1.5, p.lat)
        Assert.Equal(-2.25, p.lon)
        Assert.Equal(10.0, p.alt)
        Assert.Equal(3.0, p.dist)
        Assert.Equal(0.5, p.horizErr)
        Assert.Equal(1.5, p.vertErr)
        Assert.Equal(7, p.numSat)
    End Sub

    <Fact>
    Public Sub MalformedPartsZeroAllValues()
        ' a trailing semicolon makes five parts; "4.0" satellites fails Integer.Parse
        Dim p As New GEOPoint(GeoRow("latitude: 1; longitude: 2; altitude: 3; distance: 4;", "Horizontal Error: 1; Vertical Error: 2; Satellites: 4.0"))
        ' lat and dist come from the data text, horizErr and numSat from the remark. All four are
        ' expected to be zero, horizErr included, though its own part "1" is well formed.
        Assert.Equal(0.0, p.lat)
        Assert.Equal(0.0, p.dist)
        Assert.Equal(0.0, p.horizErr)
        Assert.Equal(0, p.numSat)
    End Sub

End Class
