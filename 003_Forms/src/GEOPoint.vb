''' <summary>
''' GEOPoint holds a location (latitude, longitude, altitude, distance) and its accuracy (horizontal
''' and vertical error, satellite count) as public numeric fields, and converts them to and from two
''' text columns of a DataRow. The constructor reads the geo_data and geo_remark columns into the
''' geoData and geoMeta properties. Their setters parse semicolon-separated "label: value" pairs
''' into the fields, and their getters rebuild the same layout from the current field values.
''' Missing or malformed text resets the affected group of fields to zero.
''' </summary>
Public Class GEOPoint

#Region "Constants"

    Public Const FIELD_GEO_DATA As String = "geo_data"
    Public Const FIELD_GEO_REMARK As String = "geo_remark"

#End Region

#Region "Public Member Variables"

    Public lat As Double = 0.0
    Public lon As Double = 0.0
    Public alt As Double = 0.0
    Public dist As Double = 0.0
    Public horizErr As Double = 0.0
    Public vertErr As Double = 0.0
    Public numSat As Integer = 0

#End Region

#Region "Constructor"

    ''' <summary>
    ''' A Nothing row or a DBNull column is passed on as an empty string, which each setter turns
    ''' into zeros.
    ''' </summary>
    Public Sub New(ByVal eddRow As DataRow)
        If Not IsNothing(eddRow) Then
            If Not eddRow.IsNull(FIELD_GEO_DATA) Then
                Me.geoData = eddRow(FIELD_GEO_DATA).ToString()
            Else
                Me.geoData = ""
            End If
            If Not eddRow.IsNull(FIELD_GEO_REMARK) Then
                Me.geoMeta = eddRow(FIELD_GEO_REMARK).ToString()
            Else
                Me.geoMeta = ""
            End If
        Else
            Me.geoData = ""
            Me.geoMeta = ""
        End If
    End Sub

#End Region

#Region "Public Properties"

    Public Property geoData() As String
        Get
            Dim res As String
            ' The labels and separators match what the setter parses, so assigning this text back
            ' reproduces the same field values.
            res = String.Format("latitude: {0}; longitude: {1}; altitude: {2}; distance: {3}", Me.lat.ToString, Me.lon.ToString, Me.alt.ToString, Me.dist.ToString)
            Return res
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                Me.lat = 0.0
                Me.lon = 0.0
                Me.alt = 0.0
                Me.dist = 0.0
                Exit Property
            End If
            ' A segment with no colon throws an index error that the Catch handles, and every
            ' field, including any already parsed, is reset.
            Try
                Dim parts() As String = value.Split(";"c)
                ' For "latitude: 1.5; longitude: 2; altitude: 3; distance: 4", each value is the
                ' trimmed text after the first colon; the labels themselves are never checked.
                If parts.Length = 4 Then
                    Me.lat = Double.Parse(parts(0).Split(":"c)(1).Trim())
                    Me.lon = Double.Parse(parts(1).Split(":"c)(1).Trim())
                    Me.alt = Double.Parse(parts(2).Split(":"c)(1).Trim())
                    Me.dist = Double.Parse(parts(3).Split(":"c)(1).Trim())
                Else
                    Me.lat = 0.0
                    Me.lon = 0.0
                    Me.alt = 0.0
                    Me.dist = 0.0
                End If
            Catch ex As Exception 'if we get a failure to parse to double, just set everything to 0
                Me.lat = 0.0
                Me.lon = 0.0
                Me.alt = 0.0
                Me.dist = 0.0
            End Try
        End Set
    End Property

    Public Property geoMeta() As String
        Get
            Dim res As String
            res = String.Format("Horizontal Error: {0}; Vertical Error: {1}; Satellites: {2}", Me.horizErr.ToString, Me.vertErr.ToString, Me.numSat.ToString)
            Return res
        End Get
        Set(ByVal value As String)
            ' There is no empty check here: Nothing throws on Split and is caught, and "" gives
            ' one segment, so both end at zeros.
            Try
                Dim parts() As String = value.Split(";"c)
                If parts.Length = 3 Then
                    Me.horizErr = Double.Parse(parts(0).Split(":"c)(1).Trim())
                    Me.vertErr = Double.Parse(parts(1).Split(":"c)(1).Trim())
                    ' The satellite count parses as Integer, so text like "4.0" fails and zeros
                    ' all three fields.
                    Me.numSat = Integer.Parse(parts(2).Split(":"c)(1).Trim())
                Else
                    Me.horizErr = 0
                    Me.vertErr = 0
                    Me.numSat = 0
                End If
            Catch ex As Exception  'if we get a failure to parse to double, just set everything to 0
                Me.horizErr = 0
                Me.vertErr = 0
                Me.numSat = 0
            End Try
        End Set
    End Property

#End Region

End Class
