' Runs a Windows Forms window that connects to the flight simulator through SimConnect and, in its
' own weather mode, replaces the simulator's weather with station reports downloaded from the web.
' A background timer reconnects while the link is off line, and SimConnect posts a custom window
' message that DefWndProc turns into calls to the fsx_simconnect_On* handlers. Starting the mode
' fetches reports and asks for the user aircraft's position. The reply reaches
' CheckWeatherStationsCurrent, which ranks stations by distance, fills missing reports and fields
' from neighbours, and queues station codes. timerBackgroundMetar then sends one station per tick
' and marks each as xmitted so later ticks skip it, while _WeatherStations, _Metars and the queue
' are shared by all of these steps.
Imports System.IO
Imports Microsoft.FlightSimulator.SimConnect
Imports System.Runtime.InteropServices
Partial Friend Class Main
    ''' <summary>
    ''' Stations keyed by ICAO code: the store that the fetch, fill-in and send steps all read and
    ''' update.
    ''' </summary>
    Private _WeatherStations As New Weatherstations
    ''' <summary>
    ''' Maps an ICAO code to the cleaned report text from the last download that returned more than
    ''' 3000 reports; FetchMetars swaps in a whole new dictionary rather than editing this one.
    ''' </summary>
    Private _Metars As New Dictionary(Of String, String)
    ''' <summary>
    ''' Holds Nothing while off line. WithEvents lets OnRecvWeatherObservation bind through Handles,
    ''' while the other handlers are attached with AddHandler in initDataRequest on each new
    ''' connection.
    ''' </summary>
    Private WithEvents fsx_simconnect As SimConnect

    ''' <summary>
    ''' Only the open reply in fsx_simconnect_OnRecvOpen sets this to Online, not the building of
    ''' the SimConnect object; TimerBackground_Tick keeps trying to connect while it is OffLine.
    ''' </summary>
    Private FSXStatus As FSXStatuses = FSXStatuses.OffLine
    ''' <summary>
    ''' Custom window message id (WM_USER plus 2) handed to SimConnect, which posts it to this
    ''' form's handle whenever replies are waiting; DefWndProc matches on it.
    ''' </summary>
    Private Const WM_USER_SIMCONNECT As Integer = &H402

    Private Pushback As Boolean = False ' turned on may not be enhanced
    Private PushingBackNow As Boolean = False

    ''' <summary>
    ''' ICAO code of the station most recently sent by timerBackgroundMetar_Tick.
    ''' </summary>
    Private _ICAOLastWeatherSent As String

    ''' <summary>
    ''' Set by StartClouds and StopClouds. In CalsaVia mode, position changes re-request the
    ''' aircraft position and closing the form asks for confirmation.
    ''' </summary>
    Friend _WeatherMode As Main.WeatherModes = WeatherModes.FSXUnknown
    ''' <summary>
    ''' True when a reload comes from timerWeatherUpdate or Button1, and StartClouds resets it to
    ''' False. SendNearMetars reads it to choose between queuing stations for the background timer
    ''' and sending them all at once.
    ''' </summary>
    Private _TimerLoadingWeather As Boolean = False
    ''' <summary>
    ''' ICAO codes waiting to be sent, nearest first. SelectMetarsToSend fills it and
    ''' timerBackgroundMetar_Tick drains it one code per tick.
    ''' </summary>
    Private _BackgroundMetars As New Queue(Of String)
    ''' <summary>
    ''' StartClouds sets this so that the first background send after starting runs at a 50 ms
    ''' interval; CheckWeatherStationsCurrent clears it.
    ''' </summary>
    Private _StartingWeather As Boolean = False

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        Try
            InitializeComponent()

            ' No connection is made here; TimerBackground_Tick calls connect later.
            fsx_simconnect = Nothing

            ' line is an Object used as a running counter by DisplayText.
            line = 0


        Catch ex As Exception
            MsgBox(ex.Message)
            MsgBox(ex.InnerException)
        End Try
    End Sub

    Public Enum MessageType
        Queued = 1
    End Enum

    Public Enum FSXStatuses
        OffLine = 0 ' FSX not connected to in anyway
        Online = 1 ' Connected to FSX
    End Enum

    ''' <summary>
    ''' Request ids let fsx_simconnect_OnRecvSimobjectDataBytype tell replies apart.
    ''' LoadNewWeatherStations leads to a station reload, Plane leads to a nearest-observation
    ''' request, and NearestWeather tags that observation.
    ''' </summary>
    Public Enum DataRequests
        Plane = 2
        NearestWeather = 6 ' Weather Observation point to get weather of

        LoadNewWeatherStations = 7
    End Enum

    Public Enum fsxInputGroups
        Pushback = &H3
    End Enum

    Public Enum fsxNotificationGroups
        Pushback = 3
        MenuItems = 4
    End Enum

    ''' <summary>
    ''' Client event ids, also used as the system event id, the menu ids and the text request ids.
    ''' The values are distinct, which the single Select Case in OnRecvEvent relies on.
    ''' </summary>
    Public Enum FSXEvents
        Pushback = 7
        Keyboard1 = 8
        Keyboard2 = 9
        WeatherFailedLoading = 10
        UserPositionChanged = 11
        UserChangedWeatherMode = 12
        TextMessage = 13 ' type Simconnect.sim
        CalsaViaMenu = 14
        StartOpenClouds = 15
        StopOpenClouds = 16
    End Enum


    Public Enum WeatherModes
        FSXUnknown = 0 ' Way it was before CalsaVia nothing known
        CalsaVia = 1 'CalsaVia controls Weather 
        FSXRealWorld15Min = 2 ' FSX controls weather
    End Enum


    Dim line As Object
    ''' <summary>
    ''' Overridden so that the SimConnect message is handled here: ReceiveMessage raises the
    ''' matching On* events on this form's thread, and every other message goes on to the base
    ''' handler.
    ''' </summary>
    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)
        Try
            Select Case m.Msg
                Case WM_USER_SIMCONNECT
                    If Not fsx_simconnect Is Nothing Then
                        fsx_simconnect.ReceiveMessage()
                    End If
                Case Else
                    MyBase.DefWndProc(m)
            End Select
        Catch ex As COMException
            ' The simulator closed without its quit message: go off line, so the background timer
            ' reconnects.
            fsx_simconnect_OnRecvQuit(fsx_simconnect, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Called by TimerBackground_Tick while off line. A new SimConnect object gets its handlers and
    ''' definitions from initDataRequest. If an object already exists it is closed instead, so that
    ''' a later tick starts a fresh connection. When opening fails, for example because no simulator
    ''' is running, only text is shown and the status stays OffLine for the next attempt.
    ''' </summary>
    Private Sub connect()
        If fsx_simconnect Is Nothing Then
            Try
                ' Passing Nothing as the event handle, together with this window's handle and
                ' message id, makes SimConnect notify by posting WM_USER_SIMCONNECT to this form.
                fsx_simconnect = New SimConnect("Open Clouds", _
                 Me.Handle, WM_USER_SIMCONNECT, Nothing, 0)
                initDataRequest()
                DisplayText("Connection request sent ...")


            Catch ex As Exception
                DisplayText("Failed to connect")
            End Try
        Else
            DisplayText("Error - try again")
            closeConnection()
        End If
    End Sub

    ''' <summary>
    ''' Runs once for each new connection, before any reply is read. Every handler, data definition,
    ''' subscription and menu entry is therefore in place by the time the open reply and later
    ''' events are dispatched.
    ''' </summary>
    Private Sub initDataRequest()

        ' listen to connect and quit msgs
        AddHandler fsx_simconnect.OnRecvOpen, _
         New SimConnect.RecvOpenEventHandler(AddressOf fsx_simconnect_OnRecvOpen)
        AddHandler fsx_simconnect.OnRecvQuit, _
         New SimConnect.RecvQuitEventHandler(AddressOf fsx_simconnect_OnRecvQuit)

        ' listen to exceptions
        AddHandler fsx_simconnect.OnRecvException, _
         New SimConnect.RecvExceptionEventHandler(AddressOf fsx_simconnect_OnRecvException)

        ' define a data structure
        fsx_simconnect.AddToDataDefinition(StructDefinitions.Plane, "Title", _
                     "", SIMCONNECT_DATATYPE.STRING256, 0.0F, _
                     0)

        ' Datum ids 0 to 3 follow the field order of the Plane structure: a 256-character title,
        ' then three 8-byte doubles for latitude, longitude and altitude.
        fsx_simconnect.AddToDataDefinition(StructDefinitions.Plane, "Plane Latitude", _
                                         "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, _
                                         1)
        fsx_simconnect.AddToDataDefinition(StructDefinitions.Plane, "Plane Longitude", _
                                         "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, _
                                         2)
        fsx_simconnect.AddToDataDefinition(StructDefinitions.Plane, "Plane Altitude", _
                                        "feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, _
                                        3)
        ' IMPORTANT: register it with the simconnect managed wrapper marshaller
        ' if you skip this step, you will only receive a uint in the .dwData field.
        fsx_simconnect.RegisterDataDefineStruct(Of Main.Plane)(StructDefinitions.Plane)


        ' catch a simobject data request
        AddHandler fsx_simconnect.OnRecvSimobjectDataBytype, _
         New SimConnect.RecvSimobjectDataBytypeEventHandler _
          (AddressOf fsx_simconnect_OnRecvSimobjectDataBytype)

        AddHandler fsx_simconnect.OnRecvEvent, New SimConnect.RecvEventEventHandler(AddressOf fsx_simconnect_OnRecvEvent)

        ' The simulator's PositionChanged system event arrives in OnRecvEvent as
        ' UserPositionChanged when the user's position is changed.
        fsx_simconnect.SubscribeToSystemEvent(FSXEvents.UserPositionChanged, "PositionChanged")

        ' Menu ids are FSXEvents values, so choosing a sub item arrives in OnRecvEvent as
        ' StartOpenClouds or StopOpenClouds.
        fsx_simconnect.MenuAddItem("FS Open", FSXEvents.CalsaViaMenu, 0)
        fsx_simconnect.MenuAddSubItem(FSXEvents.CalsaViaMenu, "Start Open Clouds", FSXEvents.StartOpenClouds, 0)
        fsx_simconnect.MenuAddSubItem(FSXEvents.CalsaViaMenu, "Stop Open Clouds", FSXEvents.StopOpenClouds, 0)

        ' The two menu ids are also mapped to custom sim events and placed in a notification group
        ' set to the highest priority.
        fsx_simconnect.MapClientEventToSimEvent(FSXEvents.StartOpenClouds, "Custom.EventStartClouds")
        fsx_simconnect.MapClientEventToSimEvent(FSXEvents.StopOpenClouds, "Custom.EventStopClouds")


        fsx_simconnect.AddClientEventToNotificationGroup(fsxNotificationGroups.MenuItems, _
            FSXEvents.StartOpenClouds, False)
        fsx_simconnect.AddClientEventToNotificationGroup(fsxNotificationGroups.MenuItems, _
            FSXEvents.StopOpenClouds, False)

        fsx_simconnect.SetNotificationGroupPriority(fsxNotificationGroups.MenuItems, _
                SimConnect.SIMCONNECT_GROUP_PRIORITY_HIGHEST)

    End Sub

    Private Sub fsx_simconnect_OnRecvEvent(ByVal sender As SimConnect, _
        ByVal data As SIMCONNECT_RECV_EVENT)
        ' For the two keyboard events, a dwData of 1 turns by +0.07 or -0.07, and any other value
        ' sends 0.0.
        Select Case data.uEventID
            Case FSXEvents.Pushback
            Case FSXEvents.Keyboard1
                If data.dwData = 1 Then
                    PushBackTurn(0.07)
                Else
                    PushBackTurn(0.0)
                End If
            Case FSXEvents.Keyboard2
                If data.dwData = 1 Then
                    PushBackTurn(-0.07)
                Else
                    PushBackTurn(0.0)
                End If
            Case FSXEvents.UserPositionChanged
                ' A position change re-requests the aircraft only in CalsaVia mode, and the reply
                ' reloads the nearby stations; in the other modes the change is ignored.
                If _WeatherMode = WeatherModes.CalsaVia Then
                    fsx_simconnect.RequestDataOnSimObjectType(DataRequests.LoadNewWeatherStations, _
                      StructDefinitions.Plane, 0, SIMCONNECT_SIMOBJECT_TYPE.USER)
                End If
            Case FSXEvents.StartOpenClouds
                StartClouds()
            Case FSXEvents.StopOpenClouds
                StopClouds()
        End Select

    End Sub

    Private Sub PushBackTurn(ByVal Value As Double)

        ' Returns at once unless Pushback is True.
        If Not Pushback Then Exit Sub

    End Sub

    ''' <summary>
    ''' DefWndProc also calls this with data set to Nothing after a COMException, so it does not
    ''' read data.
    ''' </summary>
    Private Sub fsx_simconnect_OnRecvQuit(ByVal sender As SimConnect, _
      ByVal data As SIMCONNECT_RECV)
        LogMessage("Disconnected from FSX")
        closeConnection()
        FSXStatus = FSXStatuses.OffLine

    End Sub

    ''' <summary>
    ''' The user's aircraft, as asked for by StartClouds, the update timer and PositionChanged
    ''' (LoadNewWeatherStations) or by the "Nearest weather" button (Plane).
    ''' </summary>
    Private Sub fsx_simconnect_OnRecvSimobjectDataBytype(ByVal sender As SimConnect, _
      ByVal data As SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE)
        ' The cast works only because initDataRequest registered Main.Plane for this definition,
        ' so dwData(0) holds one whole Plane value.
        Dim PlaneData As Main.Plane = CType(data.dwData(0), Main.Plane)
        Select Case data.dwRequestID
            Case DataRequests.LoadNewWeatherStations
                CheckWeatherStationsCurrent(PlaneData.latitude, PlaneData.longitude)
            Case DataRequests.Plane
                ' The observation reply arrives in fsx_simconnect_OnRecvWeatherObservation.
                fsx_simconnect.WeatherRequestObservationAtNearestStation(DataRequests.NearestWeather, _
                  PlaneData.latitude, PlaneData.longitude)
        End Select
    End Sub

    Private Sub fsx_simconnect_OnRecvException(ByVal sender As SimConnect, _
      ByVal data As SIMCONNECT_RECV_EXCEPTION)
        ' dwException holds the numeric code; casting it gives the enum name, so the log line
        ' shows both the number and a name such as WEATHER_INVALID_METAR.
        Dim eException As SIMCONNECT_EXCEPTION = CType(data.dwException, SIMCONNECT_EXCEPTION)
        LogMessage("Exception received: " & data.dwException.ToString & " -" & _
                   eException.ToString)
        Select Case eException
            Case SIMCONNECT_EXCEPTION.WEATHER_INVALID_METAR

        End Select
    End Sub

    Private Sub Main_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        closeConnection()
        ' LoadWeatherStations only hid the login form, so it is disposed here when this window
        ' closes.
        LoginForm.Dispose()
    End Sub


    ''' <summary>
    ''' Can be called when already closed, in which case it only sets OffLine. Errors from Dispose
    ''' are swallowed, and the status always ends as OffLine, so TimerBackground_Tick will try to
    ''' connect again.
    ''' </summary>
    Private Sub closeConnection()
        Try
            If Not fsx_simconnect Is Nothing Then
                fsx_simconnect.Dispose()
                fsx_simconnect = Nothing
                DisplayText("Connection closed")
            End If
        Catch ex As Exception

        End Try
        Try
            FSXStatus = FSXStatuses.OffLine
        Catch ex As Exception
        End Try
    End Sub


    Private Sub DisplayText(ByVal text As String)
        ' line starts at 0 from the constructor and goes up by one on each call, through late
        ' binding because it is an Object.
        Dim msg = line.ToString() & ": " & text
        line += 1
    End Sub

    Public Sub LogMessage(ByVal Message As String)
        ' Puts the newest message at the top by rebuilding the whole text; double-clicking the box
        ' clears it.
        txtMessages.Text = Message & ControlChars.NewLine & txtMessages.Text
    End Sub

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Asks for confirmation only while the custom weather is being fed to a connected
        ' simulator; Cancel keeps the form open.
        If FSXStatus = FSXStatuses.Online And _WeatherMode = WeatherModes.CalsaVia Then
            Dim Result = MsgBox("Are you sure you want to close and stop Open Weather Updates?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, "Open Weather")

            If Result = MsgBoxResult.Cancel Then
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub


    Private Sub chkCoverFog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCoverFog.CheckedChanged
        ' Each option is written to the registry at once so that Main_Load can restore it on the
        ' next run. Setting Checked there raises this handler again, which writes back the same
        ' value.
        WeatherCoverFog = chkCoverFog.Checked
        My.Computer.Registry.SetValue(REGISTRYROOT, "WeatherCoverFog", WeatherCoverFog)
    End Sub

    Private Sub chkHighClouds_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHighClouds.CheckedChanged
        WeatherHighClouds = chkHighClouds.Checked
        My.Computer.Registry.SetValue(REGISTRYROOT, "WeatherHighClouds", WeatherHighClouds)
    End Sub

    Private Sub chkLimitVisibility_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLimitVisibility.CheckedChanged
        WeatherLimitVisibility = chkLimitVisibility.Checked
        My.Computer.Registry.SetValue(REGISTRYROOT, "WeatherLimitVisibility", WeatherLimitVisibility)
    End Sub


    Private Sub TimerBackground_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerBackground.Tick
        ' Tries to connect on every tick while off line. connect leaves the status OffLine until
        ' the open reply arrives.
        If FSXStatus = FSXStatuses.OffLine Then
            connect()
        End If

        Select Case FSXStatus
            Case FSXStatuses.OffLine
                ToolStripFSXStatus.Text = "Off Line"
                ToolStripFSXStatus.ForeColor = Color.Red
            Case FSXStatuses.Online
                ToolStripFSXStatus.Text = "On Line"
                ToolStripFSXStatus.ForeColor = Color.Green
        End Select
    End Sub

    Private Sub txtMessages_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMessages.DoubleClick
        txtMessages.Clear()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("http://www.calsavia.co.uk/")
    End Sub

    Private Sub Main_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            Me.TabControl1.TabPages.Remove(TabWelvavel)
            labelhelperHide()
            rand = New Random
            ' Shows the major version with two decimals followed by the minor version; for
            ' example, 1.5 and 3 give "Version : 1.50.3".
            LabVersion.Text = "Version : " & FormatNumber(OCversion, 2)
            LabVersion.Text &= "." & OCminorversion.ToString

            ' Registry values that are missing fall back to False, so a first run starts with all
            ' three options off.
            chkCoverFog.Checked = My.Computer.Registry.GetValue(REGISTRYROOT, "WeatherCoverFog", False)
            chkHighClouds.Checked = My.Computer.Registry.GetValue(REGISTRYROOT, "WeatherHighClouds", False)
            chkLimitVisibility.Checked = My.Computer.Registry.GetValue(REGISTRYROOT, "WeatherLimitVisibility", False)

        Catch ex As Exception
            MsgBox(ex.Message)
            MsgBox(ex.InnerException)
        End Try
    End Sub

    Private Sub txtFormatMetar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFormatMetar.KeyDown
        ' Only Enter triggers formatting; other keys are left to the text box.
        If e.KeyCode <> Keys.Enter Then
            Exit Sub
        End If

        formatedMetar()


    End Sub

    Public Sub formatedMetar()
        ' Takes the first four characters as the ICAO code and the rest as the report, with a
        ' fixed 1200Z time put in front. For example, "EGLL 27010KT" gives icao "EGLL" and Metar
        ' "1200Z  27010KT". Input with fewer than four characters makes Substring throw.
        Dim icao As String = txtFormatMetar.Text.Trim.Substring(0, 4)
        Dim Metar As String = "1200Z " & txtFormatMetar.Text.Trim.Substring(4)

        ' A GLOB station at 0,0 is created once, if it is absent, before the report is stored.
        If Not _WeatherStations.ContainsKey("GLOB") Then
            _WeatherStations.Add("GLOB", New WeatherStation("GLOB", 0.0, 0.0, 0.0, "", ""))
        End If

        _WeatherStations(icao).Metar = Metar

        ' Unlike in btnWeather_Click, a delay that is not a number throws here from CInt.
        fsx_simconnect.WeatherSetObservation(CInt(txtDelay.Text), _WeatherStations(icao).GenerateMetar())


    End Sub

    Private Sub txtMETAR_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMETAR.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnWeather_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnWeather_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWeather.Click

        Dim Delay As Integer
        Try
            ' Converts the text to an Integer implicitly. Text that does not convert throws, and
            ' the catch falls back to 0.
            Delay = txtDelay.Text
        Catch ex As Exception
            Delay = 0
            MsgBox("DELAY set to 0")
        End Try

        ' Sends the typed report as it is, without the cleaning that FetchMetars applies.
        fsx_simconnect.WeatherSetObservation(Delay, txtMETAR.Text)
    End Sub

    ''' <summary>
    ''' One find and replace pair for the visibility rewrite in FetchMetars.
    ''' </summary>
    Public Structure Replacer
        Dim _Find As String
        Dim _replace As String
        Sub New(ByVal find As String, ByVal replace As String)
            _Find = find
            _replace = replace
        End Sub
    End Structure

    ''' <summary>
    ''' Downloads every station's report, cleans each line, and replaces _Metars only if the
    ''' download looks complete. Each line is read as a four-letter ICAO code, one separator
    ''' character, and then the report.
    ''' </summary>
    Public Sub FetchMetars()

        ' Appending the current time makes every request URL differ from the one before.
        Dim url As String = "http://www.calsavia.co.uk/db/metar/ver2.php?" & Now()
        Dim vStream As Stream = FPdata.GetWebStreamSecure(url)
        Dim srReader = New StreamReader(vStream)
        Dim icao As String
        Dim metar As String
        Dim line As String
        Dim pos As Integer
        Dim Replacing As New List(Of Replacer)


        ' Visibility in statute miles is rewritten as metres. The order matters because Replace
        ' works on substrings: mixed numbers such as "1 1/4SM" must come before bare fractions
        ' such as "1/4SM", or "1 1/4SM" would become "1 0400M" instead of "2000M".
        Replacing.Add(New Replacer("M1 1/4SM", "2000M"))
        Replacing.Add(New Replacer("1 1/8SM", "1800M"))
        Replacing.Add(New Replacer("1 1/4SM", "2000M"))
        Replacing.Add(New Replacer("1 3/8SM", "2200M"))


        Replacing.Add(New Replacer("1 1/2SM", "2400M"))
        Replacing.Add(New Replacer("1 5/8SM", "2600M"))
        Replacing.Add(New Replacer("1 3/4SM", "2800M"))

        Replacing.Add(New Replacer("1 7/8SM", "3000M"))
        Replacing.Add(New Replacer("2 1/8SM", "3400M"))
        Replacing.Add(New Replacer("2 1/4SM", "3600M"))
        Replacing.Add(New Replacer("2 3/8SM", "3800M"))
        Replacing.Add(New Replacer("2 1/2SM", "4000M"))
        Replacing.Add(New Replacer("2 5/8SM", "4200M"))
        Replacing.Add(New Replacer("2 3/4SM", "4400M"))
        Replacing.Add(New Replacer("2 7/8SM", "4600M"))
        Replacing.Add(New Replacer("3 1/8SM", "5000M"))
        Replacing.Add(New Replacer("3 1/4SM", "5200M"))
        Replacing.Add(New Replacer("3 3/8SM", "5400M"))
        Replacing.Add(New Replacer("3 1/2SM", "5600M"))
        Replacing.Add(New Replacer("3 5/8SM", "5800M"))
        Replacing.Add(New Replacer("3 3/4SM", "6000M"))
        Replacing.Add(New Replacer("3 7/8SM", "6200M"))
        Replacing.Add(New Replacer("4 1/8SM", "6600M"))
        Replacing.Add(New Replacer("4 1/4SM", "6800M"))
        Replacing.Add(New Replacer("4 3/8SM", "7000M"))
        Replacing.Add(New Replacer("4 1/2SM", "7200M"))
        Replacing.Add(New Replacer("4 5/8SM", "7400M"))
        Replacing.Add(New Replacer("4 3/4SM", "7600M"))
        Replacing.Add(New Replacer("4 7/8SM", "7800M"))


        ' Fractions below one mile come after all the mixed numbers above; "M1/4SM" comes before
        ' "1/4SM" for the same substring reason.
        Replacing.Add(New Replacer("M1/4SM", "0100M"))
        Replacing.Add(New Replacer("1/16SM ", "0100M"))
        Replacing.Add(New Replacer("1/8SM", "0200M"))
        Replacing.Add(New Replacer("1/4SM", "0400M"))
        Replacing.Add(New Replacer("3/8SM", "0600M"))
        Replacing.Add(New Replacer("1/2SM", "0800M"))
        Replacing.Add(New Replacer("5/8SM", "1000M"))
        Replacing.Add(New Replacer("3/4SM", "1200M"))
        Replacing.Add(New Replacer("7/8SM", "1400M"))

        Dim FetchedMetars As New Dictionary(Of String, String)
        While Not srReader.EndOfStream
            line = srReader.ReadLine()
            If line <> "" Then
                ' For "EGLL 27010KT RMK AO2", icao is "EGLL" and metar starts as "27010KT RMK
                ' AO2".
                icao = line.Substring(0, 4)
                metar = Trim(line.Substring(5))
                pos = metar.IndexOf("RMK")

                ' Cuts the text from the first RMK onward, ending before the space in front of it;
                ' "27010KT RMK AO2" has pos 8 and gives "27010KT". A match at index 0 is not cut.
                If pos > 0 Then
                    metar = Trim(metar.Substring(0, pos - 1))
                End If
                ' Removes the trend part from TEMPO onward in the same way, after the remarks are
                ' gone.
                pos = metar.IndexOf("TEMPO")
                If pos > 0 Then
                    metar = Trim(metar.Substring(0, pos - 1))
                End If
                For Each repl In Replacing
                    metar = metar.Replace(repl._Find, repl._replace)
                Next

                Try
                    ' The key is the same four characters as icao. A repeated ICAO code makes Add
                    ' throw, and the exception is swallowed, so the first line for each code wins.
                    FetchedMetars.Add(line.Substring(0, 4), metar)


                Catch ex As Exception

                End Try

            End If
        End While
        ' A line shorter than five characters makes Substring throw before this point, which ends
        ' the loop with _Metars unchanged; each caller shown catches the exception.
        srReader.Close()
        ' More than 3000 reports counts as a good download. With 3000 or fewer, the previous
        ' dictionary is kept and a magenta notice is shown in the simulator for 60 seconds.
        If FetchedMetars.Count > 3000 Then
            _Metars = FetchedMetars
        Else
            fsx_simconnect.Text(SIMCONNECT_TEXT_TYPE.PRINT_MAGENTA, 60, FSXEvents.WeatherFailedLoading, _
                                "Failed to load new ZenteVio weather, will use old weather if possible.")
        End If
    End Sub

    ''' <summary>
    ''' Copies each fresh report onto its station when the text differs, and returns True if at
    ''' least one station changed. Stations with no entry in _Metars keep the report they had.
    ''' </summary>
    Public Function GetNewMetars() As Boolean
        ' populates _metars with the latest metars
        GetNewMetars = False
        For Each W In _WeatherStations.Values
            If _Metars.ContainsKey(W.ICAO) Then
                If W.Metar <> Trim(_Metars(W.ICAO)) Then
                    W.Metar = _Metars(W.ICAO)
                    GetNewMetars = True
                End If
            End If
        Next

    End Function


    ''' <summary>
    ''' Handles each near station whose report is Verified. With _TimerLoadingWeather set, the
    ''' station is queued for timerBackgroundMetar; otherwise it is sent at once with no delay and
    ''' marked xmitted. The background timer is stopped and the queue cleared first, then the timer
    ''' is restarted only in queued mode.
    ''' </summary>
    Public Sub SendNearMetars()
        ' if there is a new metar send it to fsx

        ' When a metar is stransmitted then it goes into xmitted until the next fetch is done (5 minutes)
        Dim count As Integer = 0
        timerBackgroundMetar.Enabled = False
        _BackgroundMetars.Clear()
        For Each W In _WeatherStations.Values
            If W.NearUser = True Then
                If W.MetarStatus = WeatherStation.MetarStatuses.Verified Then
                    If _TimerLoadingWeather Then
                        _BackgroundMetars.Enqueue(W.ICAO)
                    Else
                        fsx_simconnect.WeatherSetObservation(0, W.GenerateMetar)
                        W.MetarStatus = WeatherStation.MetarStatuses.xmitted
                    End If
                    count += 1
                End If
            End If
        Next
        If _TimerLoadingWeather Then
            timerBackgroundMetar.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Each near station whose status is Empty takes the report text of the nearest station that
    ''' has one, and stays as it is if there is none. SetMissingParts then fills in single fields.
    ''' </summary>
    Public Sub SetMissingMetarsNearUser()
        ' Sets the metar for weather stations that have no metar to the closest metar
        Dim NearestMetar As WeatherStation
        For Each W In _WeatherStations.Values
            If W.NearUser Then
                If W.MetarStatus = WeatherStation.MetarStatuses.Empty Then
                    NearestMetar = ClosestMetar(W)
                    If Not NearestMetar Is Nothing Then
                        W.Metar = NearestMetar.Metar
                    End If
                End If
            End If
        Next
        SetMissingParts()
    End Sub

    ''' <summary>
    ''' Only stations marked NearUser are repaired.
    ''' </summary>
    Public Sub SetMissingParts()
        For Each W In _WeatherStations.Values
            If W.NearUser Then
                FixMissingBit(W)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills each empty field of one station (surface wind, pressure, temperature and winds aloft)
    ''' from the nearest station that has that field, so each field can come from a different
    ''' station. Returns at once if nothing is missing.
    ''' </summary>
    Public Sub FixMissingBit(ByRef BrokenWS As WeatherStation)
        Dim WindMissing As Boolean = False
        Dim PressureMissing As Boolean = False
        Dim TempMissing As Boolean = False
        Dim MissingWindsAloft As Boolean = False

        If BrokenWS.MetarSurfaceWind = "" Then
            WindMissing = True
        End If
        If BrokenWS.Pressure = "" Then
            PressureMissing = True
        End If

        If BrokenWS.Temp = "" Then
            TempMissing = True
        End If

        If BrokenWS.WindData = "" Then
            MissingWindsAloft = True
        End If

        If Not WindMissing AndAlso Not PressureMissing AndAlso Not TempMissing AndAlso Not MissingWindsAloft Then Exit Sub

        ' Distances to every station, including BrokenWS itself at distance 0, are sorted through
        ' DataTable.Select. BrokenWS never supplies a field to itself, because only its empty
        ' fields are looked up.
        Dim ClosestData As New DataTable

        ClosestData.Columns.Add("ICAO", Type.GetType("System.String"))
        ClosestData.Columns.Add("Distance", Type.GetType("System.Double"))

        Dim rowData(1) As Object
        Dim W As WeatherStation
        For Each ws In _WeatherStations.Values
            rowData(0) = ws.ICAO
            rowData(1) = CalcDistance(ws.Lat, ws.Lon, BrokenWS.Lat, BrokenWS.Lon)

            ClosestData.Rows.Add(rowData)
        Next

        Dim fieldData As DataRow


        ' Walks the stations nearest first. For example, if only pressure and winds aloft are
        ' missing, the nearest station with a pressure supplies it, and the walk goes on until
        ' some station with WindData is found.
        For Each fieldData In ClosestData.Select("", "Distance")


            W = _WeatherStations(fieldData("ICAO"))
            If WindMissing Then
                If W.MetarSurfaceWind <> "" Then

                    BrokenWS.MetarSurfaceWind = W.MetarSurfaceWind
                    WindMissing = False
                End If
            End If

            If PressureMissing Then
                If W.Pressure <> "" Then
                    BrokenWS.Pressure = W.Pressure
                    PressureMissing = False
                End If
            End If

            If TempMissing Then
                If W.Temp <> "" Then
                    BrokenWS.Temp = W.Temp
                    TempMissing = False
                End If
            End If

            If MissingWindsAloft Then
                If W.WindData <> "" Then
                    BrokenWS.WindData = W.WindData
                    ' LastWinds is copied with WindData so that both come from the same station.
                    BrokenWS.LastWinds = W.LastWinds
                    MissingWindsAloft = False
                End If
            End If


            ' Stops as soon as all four fields are filled. If a field is empty at every station,
            ' the loop ends with that field still missing.
            If Not WindMissing And Not PressureMissing And Not TempMissing And Not MissingWindsAloft Then
                Exit Sub
            End If

        Next

    End Sub


    ''' <summary>
    ''' Scans every station for the nearest one whose status is neither Empty nor failed, and
    ''' returns Nothing if there is none; SetMissingMetarsNearUser checks for that.
    ''' </summary>
    Public Function ClosestMetar(ByVal ws As WeatherStation) As WeatherStation
        Dim MinDistance As Double = 999999999
        Dim Distance As Double
        For Each W In _WeatherStations.Values
            If W.MetarStatus <> WeatherStation.MetarStatuses.Empty AndAlso W.MetarStatus <> WeatherStation.MetarStatuses.failed Then
                Distance = CalcDistance(ws.Lat, ws.Lon, W.Lat, W.Lon)
                If Distance < MinDistance Then
                    MinDistance = Distance
                    ClosestMetar = W
                End If
            End If
        Next
    End Function

    Private Sub btnFSXWeather_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFSXWeather.Click
        StopClouds()
    End Sub

    ''' <summary>
    ''' Stops both weather timers before handing the weather back, so no queued station is sent
    ''' after the switch.
    ''' </summary>
    Sub StopClouds()
        If Not FSXStatus = FSXStatuses.Online Then
            MsgBox("Not connected to fsx")
            Exit Sub
        End If
        Try

            timerBackgroundMetar.Enabled = False
            timerWeatherUpdate.Enabled = False
            fsx_simconnect.Text(SIMCONNECT_TEXT_TYPE.PRINT_MAGENTA, 2, FSXEvents.TextMessage, "Open Clouds Stopped")
            ' The simulator takes its real world weather again, updated every 15 minutes.
            _WeatherMode = WeatherModes.FSXRealWorld15Min
            fsx_simconnect.WeatherSetModeServer(0, 900)
        Catch ex As Exception
            MsgBox("Not connected to fsx")
        End Try
    End Sub

    ''' <summary>
    ''' Both flags are set even when the online check below fails.
    ''' </summary>
    Sub StartClouds()
        _TimerLoadingWeather = False
        _StartingWeather = True
        If Not FSXStatus = FSXStatuses.Online Then
            MsgBox("Not connected to fsx")
            Exit Sub
        End If
        Try
            fsx_simconnect.Text(SIMCONNECT_TEXT_TYPE.PRINT_WHITE, 5, FSXEvents.TextMessage, "Loading weather from Open Clouds.")
            _WeatherMode = WeatherModes.CalsaVia
            timerWeatherUpdate.Enabled = True
            fsx_simconnect.WeatherSetModeTheme("")
            ' Custom weather mode is set before any observation is sent, so that the stations'
            ' reports are applied.
            fsx_simconnect.WeatherSetModeCustom()

            ' Stations sent in an earlier session go back to Verified so that the background timer
            ' sends them again.
            For Each W In _WeatherStations.Values
                If W.MetarStatus = WeatherStation.MetarStatuses.xmitted Then
                    W.MetarStatus = WeatherStation.MetarStatuses.Verified
                End If
            Next
            CheckNewMetars()
            ' The reply reaches fsx_simconnect_OnRecvSimobjectDataBytype as LoadNewWeatherStations
            ' and continues in CheckWeatherStationsCurrent.
            fsx_simconnect.RequestDataOnSimObjectType(DataRequests.LoadNewWeatherStations, _
                                     StructDefinitions.Plane, 0, SIMCONNECT_SIMOBJECT_TYPE.USER)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnCalsaViaWeather_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalsaViaWeather.Click
        StartClouds()
    End Sub

    ''' <summary>
    ''' Periodic refresh, enabled by StartClouds and disabled by StopClouds; it does nothing while
    ''' off line.
    ''' </summary>
    Private Sub timerWeatherUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerWeatherUpdate.Tick
        If FSXStatus = FSXStatuses.Online Then
            ' FSX is connected
            _TimerLoadingWeather = True
            ' A failed fetch leaves the old reports in use.
            Try
                CheckNewMetars()
            Catch ex As Exception
                LogMessage(ex.Message)
            End Try

            fsx_simconnect.RequestDataOnSimObjectType(DataRequests.LoadNewWeatherStations, _
                                     StructDefinitions.Plane, 0, SIMCONNECT_SIMOBJECT_TYPE.USER)
        End If
    End Sub


    Public Function CheckNewMetars() As Boolean
        ' New metars been requested
        ' Times up for another update so get latest metars
        ' If there are new metars then send the new / changed ones too fsx

        FetchMetars()
        Return GetNewMetars()

    End Function
    ''' <summary>
    ''' Runs after each aircraft position reply, and the order matters. SelectMetarsToSend stops the
    ''' sender and refills the queue, SetMissingMetarsNearUser fills gaps in the near stations, and
    ''' only then is the sender started, so each station is sent with its filled-in data.
    ''' </summary>
    Public Sub CheckWeatherStationsCurrent(ByVal lat As Double, ByVal lon As Double)
        ' Aircraft has moved so get weather near aircraft

        _WeatherStations.SetNearUser(lat, lon)
        SelectMetarsToSend()
        SetMissingMetarsNearUser()

        ' The grid shows the stations that ReturnNearUser gives.
        DGAirports.DataSource = _WeatherStations.ReturnNearUser()


            ' The first load after StartClouds sends one station every 50 ms, and later loads send
            ' one every 500 ms. The full 501-station queue therefore takes roughly 25 seconds at
            ' start and roughly 4 minutes on later loads.
            If _StartingWeather Then
                timerBackgroundMetar.Interval = 50
                _StartingWeather = False
            Else
                timerBackgroundMetar.Interval = 500
            End If

            timerBackgroundMetar.Enabled = True

    End Sub

    Public Sub SelectMetarsToSend()
        ' The background metar sender is doing its thing so stop it with all the old stuff before starting again
        timerBackgroundMetar.Enabled = False

        ' Clear the queue for new data
        _BackgroundMetars.Clear()

        ' used to order the weather stations for closeness to user

        Dim ClosestData As New DataTable

        ClosestData.Columns.Add("ICAO", Type.GetType("System.String"))
        ClosestData.Columns.Add("Distance", Type.GetType("System.Double"))

        Dim rowData(1) As Object
        ' Every station's NearUser flag is reset first, so only the stations picked below count as
        ' near.
        For Each w In _WeatherStations.Values
            w.NearUser = False
            rowData(0) = w.ICAO
            rowData(1) = w.DistanceFromUser()
            ClosestData.Rows.Add(rowData)
        Next


        Dim i As Integer = 0
        Dim fieldData As DataRow

        ' Stations sorted by DistanceFromUser are marked near and queued, nearest first.
        For Each fieldData In ClosestData.Select("", "Distance")
            _WeatherStations(fieldData("ICAO")).NearUser = True
            _BackgroundMetars.Enqueue(fieldData("ICAO"))
            i += 1
            ' i reaches 501 on the 501st station, so 501 stations are marked and queued.
            If i > 500 Then Exit For ' only loads upto 500 to waste less. 
        Next

    End Sub

    Private Sub fsx_simconnect_OnRecvOpen(ByVal sender As SimConnect, _
     ByVal data As SIMCONNECT_RECV_OPEN)
        LogMessage("Connected to FSX")

        ' Only this reply sets Online; from then on the weather buttons and timers act.
        FSXStatus = FSXStatuses.Online

    End Sub


    ''' <summary>
    ''' Reply to WeatherRequestObservationAtNearestStation; the whole message box is replaced by the
    ''' report.
    ''' </summary>
    Private Sub fsx_simconnect_OnRecvWeatherObservation(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_WEATHER_OBSERVATION) Handles fsx_simconnect.OnRecvWeatherObservation
        ' A weather observation request has made it, so show it
        txtMessages.Text = data.szMetar

    End Sub


    ''' <summary>
    ''' Fills _WeatherStations from a downloaded table. Column 0 is both the key and the first
    ''' argument, columns 1 to 3 follow, and then column 5 is passed before column 4. The form
    ''' passed in is hidden afterwards.
    ''' </summary>
    Friend Sub LoadWeatherStations(ByVal loginform As Form)
        Dim url As String = "http://www.calsavia.co.uk/db/windsaloftcache/ver2.php?" & Now.ToString()
        Dim dt As DataTable = FPdata.GetDTFromWebPage(url)
        Dim row As DataRow
        For Each row In dt.Rows
            _WeatherStations.Add(row(0), New WeatherStation(row(0), row(1), row(2), row(3), row(5), row(4)))
        Next
        loginform.Hide()
        loginform.Visible = False
    End Sub

    Private Sub btnNearestWeatherObservation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNearestWeatherObservation.Click

        ' Asks for the aircraft under request id Plane, and the reply leads to a nearest-station
        ' observation.
        fsx_simconnect.RequestDataOnSimObjectType(DataRequests.Plane, _
                  StructDefinitions.Plane, 0, SIMCONNECT_SIMOBJECT_TYPE.USER)

    End Sub

    ''' <summary>
    ''' Manual refresh that follows the same steps as timerWeatherUpdate_Tick, without its online
    ''' check.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        _TimerLoadingWeather = True
        Try
            CheckNewMetars()
        Catch ex As Exception
            LogMessage(ex.Message)
        End Try

            fsx_simconnect.RequestDataOnSimObjectType(DataRequests.LoadNewWeatherStations, _
                                     StructDefinitions.Plane, 0, SIMCONNECT_SIMOBJECT_TYPE.USER)

    End Sub

    ''' <summary>
    ''' Sends at most one station per tick, so reports reach the simulator spread over time; the
    ''' timer turns itself off when the queue is empty.
    ''' </summary>
    Private Sub timerBackgroundMetar_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerBackgroundMetar.Tick

        If Not FSXStatus = FSXStatuses.Online Then Exit Sub

        Try

            Dim ICAO As String
            Dim WS As WeatherStation

            ' Stations already marked xmitted are dequeued and dropped, and any other status is
            ' sent. For example, a queue of A (xmitted) then B (Verified) drops A and sends B in
            ' the same tick.
            Do
                If _BackgroundMetars.Count = 0 Then
                    timerBackgroundMetar.Enabled = False
                    Exit Sub
                End If
                ICAO = _BackgroundMetars.Dequeue
                WS = _WeatherStations(ICAO)
            Loop Until WS.MetarStatus <> WeatherStation.MetarStatuses.xmitted

            _ICAOLastWeatherSent = ICAO
            ' If sending throws, the catch swallows it and the dequeued station is not retried
            ' this round.
            fsx_simconnect.WeatherSetObservation(0, WS.GenerateMetar)
            ' Marked after sending, so later loads skip it until StartClouds turns it back to
            ' Verified.
            WS.MetarStatus = WeatherStation.MetarStatuses.xmitted


        Catch ex As Exception

        End Try

    End Sub

    Structure Heading
        Friend Rotation As Integer
    End Structure

    Structure Speed
        Friend g As Double
    End Structure

    Structure Tug
        Friend Heading As Double
    End Structure

    ''' <summary>
    ''' Data definition ids; Plane is the id used for the aircraft definition in initDataRequest.
    ''' </summary>
    Enum StructDefinitions
        Plane = 2
        Heading = 6
        Tug = 7
    End Enum

    ''' <summary>
    ''' The layout must mirror the four AddToDataDefinition calls: sequential fields with no padding
    ''' and the title as an inline 256-character field.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)> _
    Structure Plane
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=256)> _
        Public title As String
        ' TItle must be first 
        Public latitude As Double
        Public longitude As Double
        Public altitude As Double
    End Structure

    Public Sub labelhelperHide() Handles btnFSXWeather.MouseLeave, btnCalsaViaWeather.MouseLeave, chkLimitVisibility.MouseLeave, chkHighClouds.MouseLeave, chkCoverFog.MouseLeave
        labelHelp.Visible = False
    End Sub

    ''' <summary>
    ''' Places the help label over the message box at exactly its size, so the help covers the log
    ''' until labelhelperHide runs on mouse leave.
    ''' </summary>
    Public Sub labelhelper(ByVal text As String)
        labelHelp.Location = txtMessages.Location
        labelHelp.MinimumSize = txtMessages.Size
        labelHelp.MaximumSize = txtMessages.Size
        labelHelp.Text = text

        labelHelp.Visible = True

    End Sub

    Private Sub ChkTeamSpeakSync_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim help As String = "Selecting this option will allow automatically change channel in teamspeak "
        help &= ControlChars.NewLine & "when you change frequency on your communication radio in FSX."
        help &= ControlChars.NewLine & ControlChars.NewLine & "Changes take effect immediately"
        labelhelper(help)
    End Sub

    Private Sub chkPushBack_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim help As String = "Enhanced pushback gives you greater control in your direction when pushing back."
        help &= ControlChars.NewLine & "Start and stop a pushback as normal by using Shift+P."
        help &= ControlChars.NewLine & "While you are pushing back holding down the keys 1 or 2 will turn you left or right."
        help &= ControlChars.NewLine & "This means you can pushback straight  for however long you desire before making a turn."
        help &= ControlChars.NewLine & "Be aware when you stop pushing the plane will try to revert to its previous heading so "
        help &= ControlChars.NewLine & "you will need to stop the pushback quickly."
        help &= ControlChars.NewLine & ControlChars.NewLine & "Changes take effect immediately"

        ' labelhelper also sets these two values.
        labelHelp.Location = txtMessages.Location
        labelHelp.MinimumSize = txtMessages.Size
        labelhelper(help)

    End Sub

    ''' <summary>
    ''' Each MouseEnter handler builds its help text and shows it through labelhelper, and the
    ''' matching MouseLeave handlers hide it through labelhelperHide.
    ''' </summary>
    Private Sub chkCoverFog_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCoverFog.MouseEnter
        Dim Help As String = "If visability is less than 1000 meters a layer of stratus is added above the fog layer. Between 1000 and 2000 a layer of cirrus cloud is added."
        Help &= ControlChars.NewLine & "The effect helps to stop the FSX behaviour of fog appearing out of nowhere and looks better."
        Help &= ControlChars.NewLine & "Status and Cirrus clouds have little impact on your frame rates."
        Help &= ControlChars.NewLine & ControlChars.NewLine & "Changes take effect on the next weather load."
        labelhelper(Help)
    End Sub

    Private Sub chkHighClouds_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHighClouds.MouseEnter
        Dim Help As String = "FSX real weather gets its information from weather station reports which often only include information on the lowest cloud layer."
        Help &= ControlChars.NewLine & "Therefore it's unusual to see high level clouds in this mode."
        Help &= ControlChars.NewLine & "This simply adds 0, 1 or 2 layers of cloud between 20,000 and 50,000 feet"
        Help &= ControlChars.NewLine & "Should have little effect on frame rates."
        Help &= ControlChars.NewLine & ControlChars.NewLine & "Changes take effect on the next weather load."
        labelhelper(Help)
    End Sub

    Private Sub chkLimitVisibility_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLimitVisibility.MouseEnter
        Dim Help As String = "Adds visibility layers every 1500 feet starting at 1500 feet at 24 miles up to 40,000 feet at 110 miles."
        Help &= ControlChars.NewLine & "The effect is similar to flying on a slightly hazy day."
        Help &= ControlChars.NewLine & "This helps with the visual effect where FSX doesn't render clouds over a certain distance (60 to 110 miles)"
        Help &= ControlChars.NewLine & ControlChars.NewLine & "Changes take effect on the next weather load."
        labelhelper(Help)
    End Sub

    Private Sub btnCalsaViaWeather_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalsaViaWeather.MouseEnter
        Dim Help As String = "The weather is taken from published Metars like FSX but with:"
        Help &= ControlChars.NewLine & "1. Better interpretation of reports."
        Help &= ControlChars.NewLine & "2. Generation of missing reports."
        Help &= ControlChars.NewLine & "3. High level winds are not yet included"
        Help &= ControlChars.NewLine & ControlChars.NewLine & "Changes take effect on pushing button"
        labelhelper(Help)
    End Sub

    Private Sub btnFSXWeather_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFSXWeather.MouseEnter
        Dim Help As String = "Turns off CalsaVia weather and reverts to FSX Real Weather."
        Help &= ControlChars.NewLine & "Switching between the 2 options allows you to see the difference in the 2 modes."
        Help &= ControlChars.NewLine & ControlChars.NewLine & "Changes take effect on pushing button"
        labelhelper(Help)
    End Sub

End Class
