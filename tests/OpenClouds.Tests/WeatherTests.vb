Imports Microsoft.FlightSimulator.SimConnect

''' <summary>
''' Starting and updating the weather, and main.vb's rules for choosing and mending the reports.
''' </summary>
Public Class WeatherTests

    Public Sub New()
        ' Every test starts with all weather options off.
        NoWeatherOptions()
    End Sub
    ' The stand-in aircraft starts at 51.47, -0.46, beside EGLL.
    Private ReadOnly LondonTable As String = Table("EGLL~51.4775~-0.4614~83~151200~3000:24015", _
        "EGKK~51.1481~-0.1903~202~151200~3000:23012", "EGLC~51.5053~0.0553~19~151200~3000:24014", _
        "EGKB~51.3308~0.0325~599~151200~")
    ''' <summary>
    ''' EGKK's line has a statute-mile visibility, a TEMPO group and no pressure. EGLC's line has
    ''' remarks, and EGKB has no line at all.
    ''' </summary>
    Private ReadOnly LondonFeed As String = LongFeed("EGLL 151150Z 24012KT 9999 FEW030 12/08 Q1012", _
        "EGKK 151150Z 23010KT 1 1/2SM BR BKN008 10/09 TEMPO 0800 FG", "EGLC 151150Z 25014G25KT 3/4SM -RA OVC005 11/10 Q1013 RMK RAIN")

    <Fact>
    Public Sub StartSendsAReportForEachNearStation()
        Serve(StationTable, LondonTable)
        Serve(Feed, LondonFeed)
        WithOnlineMain(Sub(M)
                           ' Placing the aircraft beside EGLL makes all four stations near.
                           Simulator.Execute("move 51.47 -0.46 80")
                           Dim Output = SentAfter(M, Sub() M.btnCalsaViaWeather.PerformClick())
                           Assert.Contains("Text PRINT_WHITE for 5 s: Loading weather from Open Clouds.", Output)
                           Assert.Contains("Weather mode: custom", Output)
                           ' Line ends are normalised, so the check can require the report to end
                           ' right after Q1012.
                           Assert.Contains("Observation in 0 s: EGLL 151150Z 24012KT 9999 FEW030 12/08 Q1012" & vbLf, Output.Replace(vbCrLf, vbLf))
                           ' EGKB has no report and takes its nearest neighbour's, EGLC's; EGKK's missing
                           ' pressure then comes from EGKB, the nearest station that has one.
                           Assert.Contains("Observation in 0 s: EGKB 151150Z 25014G25KT 1200 -RA OVC005 11/10 Q1013", Output)
                           ' One and a half statute miles becomes 2400 m, and the TEMPO part is
                           ' cut off.
                           Assert.Contains("Observation in 0 s: EGKK 151150Z 23010KT 2400 BR BKN008 10/09 Q1013", Output)
                           ' The grid shows one row for each of the four near stations.
                           Assert.Equal(4, CType(M.DGAirports.DataSource, DataTable).Rows.Count)
                           ' Once sent, every station is marked as transmitted.
                           Assert.All(Stations(M).Values, Sub(W) Assert.Equal(WeatherStation.MetarStatuses.xmitted, W.MetarStatus))

                           ' The simulator's menu starts it again, and every sent station is sent again.
                           Output = SentAfter(M, Sub() Simulator.Execute("menu Start Open Clouds"))
                           ' Resending through the menu repeats both real and borrowed reports.
                           Assert.Contains("Observation in 0 s: EGLL 151150Z 24012KT 9999 FEW030 12/08 Q1012", Output)
                           Assert.Contains("Observation in 0 s: EGKB ", Output)
                       End Sub)
    End Sub

    <Fact>
    Public Sub UpdatesResendChangedReportsAndStationsNearTheNewPosition()
        ' 510 stations a tenth of a degree apart northwards from the equator, so 501 are near either end.
        Dim Records As New List(Of String), Lines As New List(Of String)
        For N = 0 To 509
            ' Station N lies at latitude N/10, longitude 0, with a 151200 stamp and no wind data.
            Records.Add("S" & N.ToString("000") & "~" & (N / 10) & "~0~0~151200~")
            Lines.Add("S" & N.ToString("000") & " 151150Z 24012KT 9999 FEW030 12/08 Q1012")
        Next
        Serve(StationTable, Table(Records.ToArray()))
        Serve(Feed, LongFeed(Lines.ToArray()))
        WithOnlineMain(Sub(M)
                           ' At the equator, the nearest 501 stations are S000 to S500.
                           Simulator.Execute("move 0 0 1000")
                           Dim Output = SentAfter(M, Sub() M.btnCalsaViaWeather.PerformClick())
                           Assert.Contains("Observation in 0 s: S500 ", Output)
                           Assert.DoesNotContain("S501", Output)

                           ' Only S003's report changes, so the update tick resends that one line
                           ' alone.
                           Lines(3) = "S003 151155Z 30020KT 4000 RA OVC010 09/08 Q1004"
                           Serve(Feed, LongFeed(Lines.ToArray()))
                           Output = SentAfter(M, Sub() CallPrivate(M, "timerWeatherUpdate_Tick", M, EventArgs.Empty))
                           Assert.Equal("Observation in 0 s: S003 151155Z 30020KT 4000 RA OVC010 09/08 Q1004", Output.Trim())

                           ' At 51° north the nearest 501 are S009 to S509. S500 was already sent
                           ' unchanged and is not resent, and S000 loses its near flag.
                           Output = SentAfter(M, Sub() Simulator.Execute("move 51 0 1000"))
                           Assert.Contains("Observation in 0 s: S509 ", Output)
                           Assert.DoesNotContain("S500", Output)
                           Assert.False(Stations(M)("S000").NearUser)

                           ' A failed fetch is shown, and the stations are still chosen again for the position.
                           Unserve(Feed)
                           Dim Grid = M.DGAirports.DataSource
                           ' With the feed gone, the tick shows one box, yet the near stations are
                           ' still chosen again.
                           SentAfter(M, Sub() Assert.Single(MessageBoxes(DialogResult.OK, Sub() CallPrivate(M, "timerWeatherUpdate_Tick", M, EventArgs.Empty))))
                           ' A new grid source proves that the selection ran after the failed
                           ' fetch.
                           Assert.NotSame(Grid, M.DGAirports.DataSource)
                       End Sub)
    End Sub

    <Fact>
    Public Sub FetchMetarsConvertsAndCutsTheFeedAndKeepsTheOldOneWhenShort()
        ' The table holds only EGLL, but the fetched reports are kept for every code in the feed.
        Serve(StationTable, Table("EGLL~51.4775~-0.4614~83~151200~"))
        WithOnlineMain(Sub(M)
                           ' 1 1/4SM becomes 2000M and M1/4SM becomes 0100M. Remarks and TEMPO are
                           ' cut, and of the two EGKK lines only the first is kept.
                           Serve(Feed, LongFeed("KJFK 151151Z 18010KT 1 1/4SM BR OVC004 M01/M02 A2990 RMK AO2 SLP130", _
                                                "KBOS 151154Z 27015KT M1/4SM FG VV002 02/02 A2992", _
                                                "EGKK 151150Z 23010KT 9999 SCT030 10/09 Q1011 TEMPO 4000 RA", _
                                                "EGKK 151220Z 00000KT CAVOK 12/09 Q1012"))
                           M.FetchMetars()
                           Dim Fetched = CType(Member(M, "_Metars"), Dictionary(Of String, String))
                           Assert.Equal("151151Z 18010KT 2000M BR OVC004 M01/M02 A2990", Fetched("KJFK"))
                           Assert.Equal("151154Z 27015KT 0100M FG VV002 02/02 A2992", Fetched("KBOS"))
                           Assert.Equal("151150Z 23010KT 9999 SCT030 10/09 Q1011", Fetched("EGKK"))

                           ' A one-line feed counts as too short. A magenta notice shows for 60 s,
                           ' and the same dictionary object stays in place.
                           Serve(Feed, "EGLL 151150Z 24012KT 9999 FEW030 12/08 Q1012" & vbLf)
                           Dim Output = Printed(Sub() M.FetchMetars())
                           Assert.Contains("Text PRINT_MAGENTA for 60 s: Failed to load new", Output)
                           Assert.Same(Fetched, Member(M, "_Metars"))
                       End Sub)
    End Sub

    <Fact>
    Public Sub GetNewMetarsTellsWhetherAnyStationsReportChanged()
        Using M As New Main
            Stations(M).Add("EGLL", New WeatherStation("EGLL", 51.4775, -0.4614, 83, "", ""))
            Stations(M)("EGLL").Metar = "151150Z 24012KT 9999 FEW030 12/08 Q1012"
            Stations(M)("EGLL").MetarStatus = WeatherStation.MetarStatuses.xmitted
            Dim Fetched = CType(Member(M, "_Metars"), Dictionary(Of String, String))
            ' A fetched report that differs only by a trailing blank is no change. EGKK has no
            ' station in the list, so it is ignored.
            Fetched("EGLL") = "151150Z 24012KT 9999 FEW030 12/08 Q1012 "
            Fetched("EGKK") = "151150Z 23010KT 9999 SCT030 10/09 Q1011"
            ' GetNewMetars returns False, and the transmitted status is left alone.
            Assert.False(M.GetNewMetars())
            Assert.Equal(WeatherStation.MetarStatuses.xmitted, Stations(M)("EGLL").MetarStatus)

            Fetched("EGLL") = "151220Z 25015KT 9999 SCT040 13/08 Q1011"
            ' A different report replaces the stored one, sets the station back to Verified so it
            ' is sent again, and returns True.
            Assert.True(M.GetNewMetars())
            Assert.Equal(WeatherStation.MetarStatuses.Verified, Stations(M)("EGLL").MetarStatus)
            Assert.Equal("151220Z 25015KT 9999 SCT040 13/08 Q1011", Stations(M)("EGLL").Metar)
        End Using
    End Sub

    <Fact>
    Public Sub SelectMetarsToSendFlagsAndQueuesThe501Nearest()
        Using M As New Main
            For N = 0 To 519
                ' Here 520 stations are placed 0.1° apart, from the equator to 51.9° north.
                Stations(M).Add("S" & N.ToString("000"), New WeatherStation("S" & N.ToString("000"), N / 10, 0, 0, "", ""))
            Next
            ' From 52° north, the 501 nearest stations are S019 (50.1° away) through S519. S018 is
            ' just past the cut.
            Stations(M).SetNearUser(52, 0)
            M.SelectMetarsToSend()
            Dim Near = Stations(M).Values.Where(Function(W) W.NearUser).Select(Function(W) W.ICAO).ToList()
            Assert.Equal(501, Near.Count)
            Assert.DoesNotContain("S018", Near)
            Assert.Contains("S019", Near)
            ' The queue's head is S519, the nearest station, so the nearest is queued first.
            Assert.Equal("S519", CType(Member(M, "_BackgroundMetars"), Queue(Of String)).Peek())
            Assert.Equal(501, CType(Member(M, "_BackgroundMetars"), Queue(Of String)).Count)
        End Using
    End Sub

    <Fact>
    Public Sub MissingReportsAndPartsComeFromTheNearestStationThatHasThem()
        Using M As New Main
            ' Each added station sits at longitude 0 with a 1200 last-winds stamp, and is flagged
            ' near.
            Dim Add = Sub(ICAO As String, Lat As Double, Metar As String, WindData As String)
                          Stations(M).Add(ICAO, New WeatherStation(ICAO, Lat, 0, 0, WindData, "1200"))
                          Stations(M)(ICAO).Metar = Metar
                          Stations(M)(ICAO).NearUser = True
                      End Sub
            Add("AAAA", 50, "151150Z 24012KT 9999 FEW030 12/08 Q1012", "3000:24015")
            Add("BBBB", 50.5, "151150Z 9999 SCT020 11/07", "")
            Add("CCCC", 50.6, "", "")
            Add("DDDD", 50.75, "151150Z NIL", "")
            Add("EEEE", 50.8, "151150Z 30005KT 8000 BKN010 10/09 Q1009", "3000:30010")
            ' FFFF has no report and is not flagged near, so nothing is filled in for it.
            Stations(M).Add("FFFF", New WeatherStation("FFFF", 50.751, 0, 0, "", ""))
            ' BBBB lacks wind and pressure and takes both from EEEE, 0.3° away against AAAA's
            ' 0.5°. CCCC first copies BBBB's raw report, 0.1° away, then is filled the same way.
            M.SetMissingMetarsNearUser()

            ' EEEE is nearer to BBBB than AAAA is; CCCC has no report and takes BBBB's, the nearest.
            Assert.Equal("BBBB 151150Z 30005KT 9999 SCT020 11/07 Q1009", Stations(M)("BBBB").GenerateMetar())
            ' The wind data is borrowed along with the surface wind.
            Assert.Equal("3000:30010", Stations(M)("BBBB").WindData)
            Assert.Equal("151150Z 9999 SCT020 11/07", Stations(M)("CCCC").Metar)
            Assert.Equal("CCCC 151150Z 30005KT 9999 SCT020 11/07 Q1009", Stations(M)("CCCC").GenerateMetar())
            ' DDDD's failed report keeps only its time. Its wind, temperature and pressure all
            ' come from EEEE.
            Assert.Equal("DDDD 151150Z 30005KT 10/09 Q1009", Stations(M)("DDDD").GenerateMetar())
            Assert.Equal(WeatherStation.MetarStatuses.Empty, Stations(M)("FFFF").MetarStatus)
            ' The failed DDDD and the empty FFFF are nearer, but have no report to give.
            Assert.Same(Stations(M)("EEEE"), M.ClosestMetar(New WeatherStation("XXXX", 50.75, 0, 0, "", "")))
        End Using
    End Sub

End Class
