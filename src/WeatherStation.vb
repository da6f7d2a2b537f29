Imports System.Text.RegularExpressions

''' <summary>
''' One station of the station table, with its latest report read into its parts.
''' </summary>
Friend Class WeatherStation
    Public Enum MetarStatuses
        Empty = 0 ' No report
        Verified = 1 ' Report read, waiting to be sent
        xmitted = 2 ' Sent to FSX
        failed = 3 ' None of the report's weather groups could be read
    End Enum

    ''' <summary>
    ''' FetchMetars' table counts 1600 metres a statute mile.
    ''' </summary>
    Private Const MetresPerMile As Integer = 1600
    Private Const WeatherGroup As String = "^(\+|-|VC)?(MI|PR|BC|DR|BL|SH|TS|FZ)?(DZ|RA|SN|SG|IC|PL|GR|GS|UP|BR|FG|FU|VA|DU|SA|HZ|PY|PO|SQ|FC|SS|DS)*$"
    Private Const CloudGroup As String = "^((FEW|SCT|BKN|OVC)\d{3}(CB|TCU)?|VV\d{3}|SKC|CLR|NSC|NCD)$"

    Public ICAO As String, Lat As Double, Lon As Double
    Public WindData As String, LastWinds As String
    Public NearUser As Boolean = False
    Public MetarStatus As MetarStatuses = MetarStatuses.Empty
    ' The parts of the report, each "" where the report lacks it. Visibility is in metres, or CAVOK.
    Public Time As String = "", MetarSurfaceWind As String = "", Visibility As String = ""
    Public Weather As String = "", Clouds As String = "", Temp As String = "", Pressure As String = ""
    ''' <summary>
    ''' The aircraft's position, set by Weatherstations.SetNearUser.
    ''' </summary>
    Friend UserLat As Double, UserLon As Double
    Private _Metar As String = ""

    ''' <summary>
    ''' Elevation is in feet. The report's heights are above the ground, so it is not kept.
    ''' </summary>
    Public Sub New(ByVal ICAO As String, ByVal Lat As Double, ByVal Lon As Double, ByVal Elevation As Double, _
                   ByVal WindData As String, ByVal LastWinds As String)
        Me.ICAO = ICAO
        Me.Lat = Lat
        Me.Lon = Lon
        Me.WindData = WindData
        Me.LastWinds = LastWinds
    End Sub

    ''' <summary>
    ''' The report without its station code, beginning with its time group. Setting it reads it into
    ''' its parts and sets MetarStatus; a trend (BECMG, NOSIG) ends the reading.
    ''' </summary>
    Public Property Metar() As String
        Get
            Return _Metar
        End Get
        Set(ByVal value As String)
            _Metar = Trim(value)
            Time = "" : MetarSurfaceWind = "" : Visibility = "" : Weather = "" : Clouds = "" : Temp = "" : Pressure = ""
            For Each Group In _Metar.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If Group = "BECMG" OrElse Group = "NOSIG" Then Exit For
                If Regex.IsMatch(Group, "^\d{4,6}Z$") Then
                    Time = Group
                ElseIf Regex.IsMatch(Group, "^(\d{3}|VRB)\d{2,3}(G\d{2,3})?(KT|MPS|KMH)$") Then
                    MetarSurfaceWind = Group
                ElseIf Regex.IsMatch(Group, "^\d{3}V\d{3}$") AndAlso MetarSurfaceWind <> "" Then
                    MetarSurfaceWind &= " " & Group
                ElseIf Group = "CAVOK" OrElse Regex.IsMatch(Group, "^\d{4}M?$") Then
                    Visibility = Group.TrimEnd("M"c)
                ElseIf Regex.IsMatch(Group, "^P?\d{1,2}SM$") Then
                    Visibility = Math.Min(9999, CInt(Group.Trim("P"c, "S"c, "M"c)) * MetresPerMile).ToString("0000")
                ElseIf Regex.IsMatch(Group, "^M?\d{2}/(M?\d{2})?$") Then
                    Temp = Group
                ElseIf Regex.IsMatch(Group, "^[QA]\d{4}$") Then
                    Pressure = Group
                ElseIf Regex.IsMatch(Group, CloudGroup) Then
                    Clouds = Trim(Clouds & " " & Group)
                ElseIf Regex.IsMatch(Group, WeatherGroup) Then
                    Weather = Trim(Weather & " " & Group)
                End If
            Next
            If _Metar = "" Then
                MetarStatus = MetarStatuses.Empty
            ElseIf MetarSurfaceWind & Visibility & Weather & Clouds & Temp & Pressure = "" Then
                MetarStatus = MetarStatuses.failed
            Else
                MetarStatus = MetarStatuses.Verified
            End If
        End Set
    End Property

    ''' <summary>
    ''' Distance in NM from the aircraft.
    ''' </summary>
    Public Function DistanceFromUser() As Double
        Return CalcDistance(UserLat, UserLon, Lat, Lon)
    End Function

    ''' <summary>
    ''' The report FSX takes, built from the parts, with the layers the weather options ask for.
    ''' High-level winds (WindData) are not yet included.
    ''' </summary>
    Public Function GenerateMetar() As String
        Dim Report As String = ICAO
        For Each Group In New String() {Time, MetarSurfaceWind, Visibility, VisibilityLayers(), Weather, Clouds, _
                                        FogCover(), HighClouds(), Temp, Pressure}
            If Group <> "" Then Report &= " " & Group
        Next
        Return Report
    End Function

    ''' <summary>
    ''' Visibility under 1000 metres gets a stratus layer just above the fog, 1000 to 2000 metres a
    ''' cirrus layer.
    ''' </summary>
    Private Function FogCover() As String
        If Not WeatherCoverFog OrElse Not IsNumeric(Visibility) Then Return ""
        If CInt(Visibility) < 1000 Then Return "OVC003"
        If CInt(Visibility) <= 2000 Then Return "BKN250"
        Return ""
    End Function

    ''' <summary>
    ''' 0, 1 or 2 layers between 20,000 and 50,000 feet, lowest first.
    ''' </summary>
    Private Function HighClouds() As String
        If Not WeatherHighClouds Then Return ""
        Dim Bases As New List(Of Integer)
        For Layer = 1 To RandomNextInt(0, 3)
            Bases.Add(RandomNextInt(200, 501))
        Next
        Bases.Sort()
        Return String.Join(" ", Bases.ConvertAll(Function(B) New String() {"FEW", "SCT", "BKN"}(RandomNextInt(0, 3)) & B.ToString("000")).ToArray())
    End Function

    ''' <summary>
    ''' A layer every 1500 feet from 1500 feet, its visibility rising evenly from 24 miles there to
    ''' 110 miles at 40,000 feet: visibility, then &amp;B base and &amp;D depth, all in metres.
    ''' </summary>
    Private Function VisibilityLayers() As String
        If Not WeatherLimitVisibility Then Return ""
        Dim Layers As New List(Of String)
        For Base As Integer = 1500 To 40000 Step 1500
            Dim Miles As Double = 24 + (Base - 1500) * (110 - 24) / (40000 - 1500)
            Layers.Add(CInt(Miles * MetresPerMile) & "&B" & CInt(ConvertFeetToMeters(Base)) & "&D" & CInt(ConvertFeetToMeters(1500)))
        Next
        Return String.Join(" ", Layers.ToArray())
    End Function

End Class
