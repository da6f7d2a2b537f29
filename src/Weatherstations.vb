''' <summary>
''' The weather stations, keyed by ICAO code.
''' </summary>
Friend Class Weatherstations
    Inherits Dictionary(Of String, WeatherStation)

    ''' <summary>
    ''' The aircraft's position, from which every station's DistanceFromUser measures.
    ''' </summary>
    Public Sub SetNearUser(ByVal lat As Double, ByVal lon As Double)
        For Each W In Values
            W.UserLat = lat
            W.UserLon = lon
        Next
    End Sub

    ''' <summary>
    ''' The stations flagged NearUser, as a table for the grid.
    ''' </summary>
    Public Function ReturnNearUser() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ICAO")
        dt.Columns.Add("Distance", GetType(Double))
        dt.Columns.Add("Metar")
        For Each W In Values
            If W.NearUser Then dt.Rows.Add(W.ICAO, W.DistanceFromUser(), W.Metar)
        Next
        Return dt
    End Function

End Class
