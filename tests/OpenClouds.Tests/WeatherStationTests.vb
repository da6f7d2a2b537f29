''' <summary>
''' Reading a station's report and generating the one FSX takes, with the weather options.
''' </summary>
Public Class WeatherStationTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so the shared weather options are cleared before
    ''' every test. A test that needs an option sets it itself.
    ''' </summary>
    Public Sub New()
        NoWeatherOptions()
    End Sub

    ''' <summary>
    ''' Builds EGLL with a fixed position and fixed winds, then assigns the report, which is parsed
    ''' when it is set.
    ''' </summary>
    Private Function Station(ByVal Metar As String) As WeatherStation
        Station = New WeatherStation("EGLL", 51.4775, -0.4614, 83, "3000:24015", "151200")
        Station.Metar = Metar
    End Function

    <Fact>
    Public Sub AReportIsReadIntoItsPartsAndGeneratedWithoutWhatCannotBeRead()
        ' The surrounding blanks are trimmed from the stored report. The generated report adds the
        ' code in front and drops AUTO, NOSIG and the 9999 after it.
        Dim W = Station("  151150Z AUTO 27010G20KT 240V300 2400 -RA BR BKN008 OVC020 M02/M05 A2992 NOSIG 9999 ")
        Assert.Equal(WeatherStation.MetarStatuses.Verified, W.MetarStatus)
        Assert.Equal("151150Z AUTO 27010G20KT 240V300 2400 -RA BR BKN008 OVC020 M02/M05 A2992 NOSIG 9999", W.Metar)
        Assert.Equal("27010G20KT 240V300", W.MetarSurfaceWind)
        Assert.Equal("M02/M05", W.Temp)
        Assert.Equal("A2992", W.Pressure)
        Assert.Equal("EGLL 151150Z 27010G20KT 240V300 2400 -RA BR BKN008 OVC020 M02/M05 A2992", W.GenerateMetar())
    End Sub

    <Theory>
    <InlineData("0800", "0800")>
    <InlineData("2000M", "2000")>
    <InlineData("3SM", "4800")>
    <InlineData("P6SM", "9600")>
    <InlineData("CAVOK", "CAVOK")>
    Public Sub VisibilityIsReadInMetres(ByVal Group As String, ByVal Metres As String)
        Assert.Equal(Metres, Station("151150Z 24012KT " & Group & " 12/08 Q1012").Visibility)
    End Sub

    <Fact>
    Public Sub ABlankReportIsEmptyAndOneWithNoWeatherGroupsFailed()
        Assert.Equal(WeatherStation.MetarStatuses.Empty, Station(" ").MetarStatus)
        ' A report with a time but no weather groups is failed, and no pressure is read from it.
        Assert.Equal(WeatherStation.MetarStatuses.failed, Station("151150Z NIL").MetarStatus)
        Assert.Equal("", Station("151150Z NIL").Pressure)
    End Sub

    <Fact>
    Public Sub CoverFogAddsStratusOverFogAndCirrusOverMist()
        WeatherCoverFog = True
        ' With fog cover on, fog with a vertical visibility gains an overcast layer. Mist at 2000
        ' m gains a high broken layer, but at 2100 m, and under CAVOK, nothing is added.
        Assert.Equal("EGLL 151150Z 00000KT 0400 FG VV001 OVC003 05/05 Q1020", Station("151150Z 00000KT 0400 FG VV001 05/05 Q1020").GenerateMetar())
        Assert.Equal("EGLL 151150Z 00000KT 2000 BR BKN250 05/04 Q1020", Station("151150Z 00000KT 2000 BR 05/04 Q1020").GenerateMetar())
        Assert.Equal("EGLL 151150Z 00000KT 2100 BR 05/04 Q1020", Station("151150Z 00000KT 2100 BR 05/04 Q1020").GenerateMetar())
        Assert.Equal("EGLL 151150Z 00000KT CAVOK 05/04 Q1020", Station("151150Z 00000KT CAVOK 05/04 Q1020").GenerateMetar())
    End Sub

    <Fact>
    Public Sub HighCloudsAddsNoneOneOrTwoLayersBetween20000And50000Feet()
        WeatherHighClouds = True
        Dim Counts As New HashSet(Of Integer)
        For Seed = 1 To 30
            rand = New Random(Seed)
            ' The groups are code, time, wind, visibility and FEW030, then any added layers, then
            ' temperature and pressure. Added layers therefore start at index 5, and Count - 7 of
            ' them lie between.
            Dim Groups = Station("151150Z 24012KT 9999 FEW030 12/08 Q1012").GenerateMetar().Split(" "c).ToList()
            ' Substring(3) keeps the base in hundreds of feet, so the range 200 to 500 means 20000
            ' to 50000 feet.
            Dim Bases = Groups.GetRange(5, Groups.Count - 7).Select(Function(Layer) CInt(Layer.Substring(3))).ToList()
            Assert.All(Bases, Sub(B) Assert.InRange(B, 200, 500))
            Assert.Equal(Bases.OrderBy(Function(B) B), Bases)
            Counts.Add(Bases.Count)
        Next
        ' Over the 30 seeds, each count of 0, 1 and 2 layers appears, and no other count.
        Assert.Equal(New Integer() {0, 1, 2}, Counts.OrderBy(Function(C) C))
    End Sub

    <Fact>
    Public Sub LimitVisibilityAddsALayerEvery1500FeetFrom24Miles()
        WeatherLimitVisibility = True
        ' Only the added visibility layers contain "&B", so this keeps just those groups.
        Dim Layers = Station("151150Z 24012KT 9999 FEW030 12/08 Q1012").GenerateMetar().Split(" "c).Where(Function(G) G.Contains("&B")).ToList()
        Assert.Equal(26, Layers.Count)
        Assert.Equal("38400&B457&D457", Layers(0))
        Assert.Equal("172426&B11887&D457", Layers(25))
    End Sub

    <Fact>
    Public Sub DistancesAreInNauticalMilesFromTheUsersPosition()
        Dim Stations As New Weatherstations
        Stations.Add("EGLL", Station(""))
        ' The user is one degree of latitude south, and one degree is 60 nautical miles. The
        ' distance must match to six places.
        Stations.SetNearUser(50.4775, -0.4614)
        Assert.Equal(60, Stations("EGLL").DistanceFromUser(), 6)
        Stations("EGLL").NearUser = True
        ' ReturnNearUser gives a table with one row per station flagged near, and the code in its
        ' ICAO column.
        Assert.Equal("EGLL", Stations.ReturnNearUser().Rows(0)("ICAO"))
    End Sub

End Class
