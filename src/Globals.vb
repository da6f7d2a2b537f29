''' <summary>
''' Holds the registry root, the version numbers, weather option flags and a shared Random, together
''' with unit conversion and distance helpers.
''' </summary>
Module Globals
    Public Const REGISTRYROOT As String = "HKEY_CURRENT_USER\SOFTWARE\CalsaVia\OpenClouds"
    Friend OCversion As Double = 1.05, OCminorversion As Integer = 0, g_MyIPAddress As Long
    Friend WeatherCoverFog As Boolean = False, WeatherHighClouds As Boolean = False, WeatherLimitVisibility As Boolean = False
    ''' <summary>
    ''' Must be assigned before RandomNextInt is called.
    ''' </summary>
    Friend rand As Random

    Public Function RandomNextInt(ByVal minval As Integer, ByVal MaxVal As Integer) As Integer
        ' The upper bound is exclusive, so (1, 5) returns 1 to 4.
        Return rand.Next(minval, MaxVal)
    End Function

    Public Function ConvertFeetToKm(ByVal Feet As Integer) As Double
        Return (Feet / 3280.839895013123)
    End Function

    Public Function ConvertFeetToMeters(ByVal Feet As Integer) As Double
        Return (Feet / 3.280839895013123)
    End Function

    Public Function FormatSQL(ByVal strSQL As String) As String
        ' Swapping single quotes for backticks keeps text from closing a quoted SQL literal.
        Return strSQL.Replace("'", "`")
    End Function

    Public Function CalcDistance(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Double
        ' Distance in NM
        lat1 = lat1 / 180 * Math.PI
        lat2 = lat2 / 180 * Math.PI
        lon1 = lon1 / 180 * Math.PI
        lon2 = lon2 / 180 * Math.PI
        ' The spherical law of cosines gives the central angle in radians.
        Dim x = Math.Acos(Math.Sin(lat1) * Math.Sin(lat2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Cos(lon1 - lon2))
        ' Radians are turned into arcminutes, which equal nautical miles, so one degree of
        ' latitude gives 60.
        Return (60 * 180 / Math.PI) * x
    End Function

End Module
