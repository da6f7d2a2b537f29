Imports Microsoft.FlightSimulator.SimConnect
Imports Microsoft.Win32

''' <summary>
''' What the login and main windows do, through the program's own forms and the stand-ins.
''' </summary>
Public Class ProgramTests
    ''' <summary>
    ''' Each record is a tilde-separated line giving code, latitude, longitude, a whole number, the
    ''' last-winds stamp and the wind data. Later asserts read those fields back from the loaded
    ''' stations. Gatwick's last field is empty, so it carries no wind data.
    ''' </summary>
    Private Const London As String = "EGLL~51.4775~-0.4614~83~151200~3000:24015"
    Private Const Gatwick As String = "EGKK~51.1481~-0.1903~202~151100~"

    <Fact>
    Public Sub StartShowsTheLoginWindowWithItsVersion()
        ' Only showing the form is needed. The title, the version label and the logo all come from
        ' the form's own setup.
        Using Login As New LoginForm
            Login.Show()
            Assert.Equal("Open Clouds", Login.Text)
            Assert.Equal("Version : 1.05", Login.labVersion.Text)
            Assert.NotNull(Login.LogoPictureBox.Image)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectLoadsTheStationsOpensMainAndHidesTheLogin()
        ' Both lines of the version file match the program's 1.05, so the connect click passes the
        ' version check. The test below serves 1.06 for the failing case.
        Serve(VersionFile, "1.05" & vbLf & "1.05" & vbLf)
        Serve(StationTable, Table(London, Gatwick))
        Using Login As New LoginForm
            Login.Show()
            ' The click is handled synchronously, so the Main form must already be open when the
            ' next line runs.
            Login.btnConnect.PerformClick()
            ' Single also fails the test if a Main form left over from another test is still open.
            Dim Opened As Main = Application.OpenForms.OfType(Of Main)().Single()
            Try
                Assert.False(Login.Visible)
                Assert.True(Opened.Visible)
                ' The two records served above give two stations, keyed by their codes.
                Assert.Equal(2, Stations(Opened).Count)
                Assert.Equal(51.1481, Stations(Opened)("EGKK").Lat)
                ' EGLL's last field is its wind data, and the field before it is the last-winds
                ' stamp read back for EGKK below.
                Assert.Equal("3000:24015", Stations(Opened)("EGLL").WindData)
                Assert.Equal("151100", Stations(Opened)("EGKK").LastWinds)
            Finally
                ' Main is not created in a Using block here, so it is disposed in Finally to keep
                ' it out of Application.OpenForms for later tests.
                Opened.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OutOfDateOrNoServerStopsBeforeTheMainWindow()
        Using Login As New LoginForm
            Login.Show()
            ' A newer version in the file makes the check fail. Answering No to its box keeps the
            ' login window up.
            Serve(VersionFile, "1.06" & vbLf & "1.06" & vbLf)
            Dim Boxes = MessageBoxes(DialogResult.No, Sub() Login.btnConnect.PerformClick())
            ' Each captured box is its caption and text joined by a colon, so field 0 is the
            ' caption.
            Assert.Equal("Program out of date", Boxes.Single().Split(":"c)(0))

            ' With no version file served, the connection error is the last box shown.
            Unserve(VersionFile)
            Boxes = MessageBoxes(DialogResult.OK, Sub() Login.btnConnect.PerformClick())
            Assert.Equal("Open Clouds: Cannot connect to the internet to download weather data", Boxes.Last())
            ' Neither failing case opens Main, and the login stays visible for another try.
            Assert.Empty(Application.OpenForms.OfType(Of Main)())
            Assert.True(Login.Visible)
        End Using

        ' The weather server gone before the station table is asked for: the error is shown and no
        ' station is loaded.
        Dim Proxy = Net.WebRequest.DefaultWebProxy
        ' Pointing the default proxy at port 1 on the loopback address makes every web request
        ' fail to connect, while the served files stay as they are.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:1")
        Try
            Using M As New Main
                ' LoadWeatherStations is called directly with a throwaway owner form, and exactly
                ' one box must appear.
                Assert.Single(MessageBoxes(DialogResult.OK, Sub() M.LoadWeatherStations(New Form)))
                Assert.Empty(Stations(M))
            End Using
        Finally
            ' Restoring the proxy in Finally keeps the failed connection from reaching other
            ' tests.
            Net.WebRequest.DefaultWebProxy = Proxy
        End Try
    End Sub

    <Fact>
    Public Sub TheBackgroundTimerConnectsAndShowsTheStatus()
        Serve(StationTable, Table(London))
        WithOnlineMain(Sub(M)
                           Assert.Equal("Off Line", M.ToolStripFSXStatus.Text)
                           ' The tick handler is private, so it is called by reflection with the
                           ' form as sender. One tick turns the status from Off Line to On Line.
                           CallPrivate(M, "TimerBackground_Tick", M, EventArgs.Empty)
                           Assert.Equal("On Line", M.ToolStripFSXStatus.Text)
                           Assert.Equal(Drawing.Color.Green, M.ToolStripFSXStatus.ForeColor)
                           Assert.StartsWith("Connected to FSX", M.txtMessages.Text)
                           ' After connecting, the version label shows three parts, "1.05.0",
                           ' unlike the login window's "1.05".
                           Assert.Equal("Version : 1.05.0", M.LabVersion.Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub AnOptionIsSavedAndReadBackAtTheNextStart()
        Using M As New Main
            M.Show()
            ' Checking the box on a shown form saves the option to the registry as the text
            ' "True". Disposing the form then ends this first run.
            M.chkHighClouds.Checked = True
        End Using
        Assert.Equal("True", Registry.GetValue(REGISTRYROOT, "WeatherHighClouds", Nothing).ToString())
        Using M As New Main
            ' The shared flag is cleared before the second Show. That proves the form's load reads
            ' the saved value back into both the box and WeatherHighClouds.
            WeatherHighClouds = False
            M.Show()
            Try
                Assert.True(M.chkHighClouds.Checked)
                Assert.True(WeatherHighClouds)
            Finally
                ' Unchecking in Finally saves False again, so the option does not carry over into
                ' later tests.
                M.chkHighClouds.Checked = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub StopCloudsGivesTheSimulatorItsRealWorldWeatherBack()
        Serve(StationTable, Table(London))
        Using M As New Main
            M.Show()
            ' Before any connection, the same button only shows a box whose text after the colon
            ' reads "Not connected to fsx".
            Assert.Equal("Not connected to fsx", MessageBoxes(DialogResult.OK, Sub() M.btnFSXWeather.PerformClick()).Single().Split(":"c)(1).Trim())
        End Using
        WithOnlineMain(Sub(M)
                           ' The mode field is set to CalsaVia and the update timer is enabled.
                           ' This puts the form into the state that the button's stop branch acts
                           ' on.
                           M._WeatherMode = Main.WeatherModes.CalsaVia
                           M.timerWeatherUpdate.Enabled = True
                           Dim Output = Printed(Sub() M.btnFSXWeather.PerformClick())
                           ' Stopping shows a magenta notice for 2 s, returns weather to
                           ' real-world mode refreshed every 900 s, and turns the update timer
                           ' off.
                           Assert.Contains("Text PRINT_MAGENTA for 2 s: Open Clouds Stopped", Output)
                           Assert.Contains("Weather mode: real world, updated every 900 s", Output)
                           Assert.False(M.timerWeatherUpdate.Enabled)

                           ' Moving the aircraft afterwards loads no stations and sends nothing.
                           Simulator.Execute("move 51.15 -0.19 500")
                           ' The exception serves as a marker. Once its message is logged, the
                           ' events caused by the move have been handled.
                           Simulator.Execute("exception 1")
                           PumpUntil(Function() M.txtMessages.Text.StartsWith("Exception"))
                           ' The background report timer stays off, so the move queued no
                           ' stations.
                           Assert.False(M.timerBackgroundMetar.Enabled)
                       End Sub)
    End Sub

    <Fact>
    Public Sub QuitDisconnectsUntilTheNextTickAndExceptionsAreLogged()
        Serve(StationTable, Table(London))
        WithOnlineMain(Sub(M)
                           Simulator.Execute("exception 1")
                           PumpUntil(Function() M.txtMessages.Text.StartsWith("Exception"))
                           ' Exception number 1 is logged together with its name.
                           Assert.StartsWith("Exception received: 1 -WEATHER_INVALID_METAR", M.txtMessages.Text)

                           ' The quit message takes the form offline and logs the disconnect. It
                           ' does not reconnect by itself.
                           Simulator.Execute("quit")
                           PumpUntil(Function() Not IsOnline(M))
                           Assert.StartsWith("Disconnected from FSX", M.txtMessages.Text)
                           ' Only the next background tick connects again. The log puts the newest
                           ' entry first, so Connected sits above Disconnected.
                           CallPrivate(M, "TimerBackground_Tick", M, EventArgs.Empty)
                           PumpUntil(Function() IsOnline(M))
                           Assert.StartsWith("Connected to FSX" & vbCrLf & "Disconnected from FSX", M.txtMessages.Text)

                           ' Gone without its quit message, the same.
                           Simulator.Execute("crash")
                           ' Losing the connection without a quit message also takes the form
                           ' offline.
                           PumpUntil(Function() Not IsOnline(M))
                           ' Again a single tick reconnects, and the third entry from the top is
                           ' the earlier connect.
                           CallPrivate(M, "TimerBackground_Tick", M, EventArgs.Empty)
                           PumpUntil(Function() IsOnline(M))
                           Assert.StartsWith("Connected to FSX" & vbCrLf & "Disconnected from FSX" & vbCrLf & "Connected", M.txtMessages.Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub ClosingWhileInOpenCloudsModeAsksFirst()
        Serve(StationTable, Table(London))
        WithOnlineMain(Sub(M)
                           M._WeatherMode = Main.WeatherModes.CalsaVia
                           ' In CalsaVia mode, closing asks first, and Cancel keeps the form open.
                           Assert.StartsWith("Open Weather: Are you sure", MessageBoxes(DialogResult.Cancel, Sub() M.Close()).Single())
                           Assert.True(M.Visible)
                           ' OK lets the close go through and disposes the form.
                           MessageBoxes(DialogResult.OK, Sub() M.Close())
                           Assert.True(M.IsDisposed)
                       End Sub)
        Using M As New Main
            M.Show()
            ' Outside that mode no box is shown, and the close goes straight through.
            Assert.Empty(MessageBoxes(DialogResult.Cancel, Sub() M.Close()))
            Assert.True(M.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub HelpCoversMessagesWhileHoveringAndDoubleClickClears()
        Using M As New Main
            M.Show()
            ' OnMouseEnter is protected, so it is raised by reflection. The help label is placed
            ' over the messages box, at the same location.
            CallPrivate(M.chkLimitVisibility, "OnMouseEnter", EventArgs.Empty)
            Assert.True(M.labelHelp.Visible)
            Assert.StartsWith("Adds visibility layers every 1500 feet", M.labelHelp.Text)
            Assert.Equal(M.txtMessages.Location, M.labelHelp.Location)
            CallPrivate(M.chkLimitVisibility, "OnMouseLeave", EventArgs.Empty)
            Assert.False(M.labelHelp.Visible)

            M.LogMessage("Connected to FSX")
            ' A double click on the log empties it.
            CallPrivate(M.txtMessages, "OnDoubleClick", EventArgs.Empty)
            Assert.Equal("", M.txtMessages.Text)
        End Using
    End Sub

    ''' <summary>
    ''' This machine has no desktop browser, so Mono answers that it cannot find the address.
    ''' </summary>
    <Fact>
    Public Sub TheLinkIsHandedToTheDesktopsBrowser()
        Using M As New Main
            M.Show()
            ' OnLinkClicked is reached by reflection, so the handler's exception arrives wrapped
            ' in a TargetInvocationException.
            Dim Handed = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() CallPrivate(M.LinkLabel1, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(M.LinkLabel1.Links(0))))
            Assert.IsType(Of ComponentModel.Win32Exception)(Handed.InnerException)
            ' The pattern requires the Process.Start frame to be followed directly by
            ' LinkLabel1_LinkClicked, so the handler itself starts the process.
            Assert.Matches("Process\.Start[^\n]*\n[^\n]*LinkLabel1_LinkClicked", Handed.InnerException.StackTrace)
        End Using
    End Sub

    <Fact>
    Public Sub TheHiddenTestPageSendsReportsAndShowsTheNearestObservation()
        Serve(StationTable, Table(London))
        WithOnlineMain(Sub(M)
                           ' The delay text becomes the "in 30 s" of every observation sent from
                           ' this page.
                           M.txtDelay.Text = "30"
                           M.txtMETAR.Text = "EGLL 151150Z 24012KT 9999 FEW030 12/08 Q1012"
                           M.txtFormatMetar.Text = "EGLL 24010KT 0800 FG 05/05 Q1020"
                           Dim Output = Printed(Sub()
                                                    ' Enter in either box sends its text. The raw box's
                                                    ' report goes out as typed, and the formatted box's
                                                    ' report gets "1200Z" inserted after the code.
                                                    CallPrivate(M.txtMETAR, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                                                    CallPrivate(M.txtFormatMetar, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                                                End Sub)
                           Assert.Contains("Observation in 30 s: EGLL 151150Z 24012KT 9999 FEW030 12/08 Q1012", Output)
                           Assert.Contains("Observation in 30 s: EGLL 1200Z 24010KT 0800 FG 05/05 Q1020", Output)

                           ' The nearest-observation button logs the report the simulator now
                           ' holds for the nearest station, which is the formatted one sent last.
                           CallPrivate(M.btnNearestWeatherObservation, "OnClick", EventArgs.Empty)
                           PumpUntil(Function() M.txtMessages.Text.StartsWith("EGLL 1200Z"))
                           Assert.Equal("EGLL 1200Z 24010KT 0800 FG 05/05 Q1020", M.txtMessages.Text)

                           Serve(Feed, LongFeed("EGLL 151220Z 25015KT 9999 SCT040 13/08 Q1011"))
                           ' Button1 fetches the served feed and sends EGLL's newer report with no
                           ' delay.
                           Output = SentAfter(M, Sub() CallPrivate(M.Button1, "OnClick", EventArgs.Empty))
                           Assert.Contains("Observation in 0 s: EGLL 151220Z 25015KT 9999 SCT040 13/08 Q1011", Output)
                       End Sub)
    End Sub

End Class
