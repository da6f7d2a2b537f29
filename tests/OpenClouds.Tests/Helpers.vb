Imports System.Net
Imports System.Reflection
Imports Microsoft.FlightSimulator.SimConnect

' The forms and the simulator stand-in are shared by the whole program, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The weather server stand-in on a data folder the tests write, the simulator stand-in's printed
''' lines, the UI thread's messages, message boxes and private members.
''' </summary>
Friend Module Helpers
    Friend Const VersionFile As String = "software/openclouds/versionRequired.html"
    Friend Const StationTable As String = "db/windsaloftcache/ver2.php"
    Friend Const Feed As String = "db/metar/ver2.php"
    Private ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "OpenCloudsTests" & Guid.NewGuid().ToString("N"))
    Private Served As Boolean = False

    ''' <summary>
    ''' Serves the content at the path; the first call starts the server and points the program's
    ''' requests at it, as the http_proxy setting does.
    ''' </summary>
    Friend Sub Serve(ByVal RelativePath As String, ByVal Content As String)
        If Not Served Then
            Dim Listener = WeatherServer.WeatherServer.Start(0, DataFolder)
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & CType(Listener.LocalEndpoint, IPEndPoint).Port)
            Served = True
        End If
        Dim FilePath As String = Path.Combine(DataFolder, RelativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        File.WriteAllText(FilePath, Content)
    End Sub

    Friend Sub Unserve(ByVal RelativePath As String)
        File.Delete(Path.Combine(DataFolder, RelativePath))
    End Sub

    ''' <summary>
    ''' The station table from "ICAO~Lat~Lon~Elevation~LastWinds~WindData" records.
    ''' </summary>
    Friend Function Table(ByVal ParamArray Records() As String) As String
        Return "ICAO~Lat~Lon~Elevation~LastWinds~WindData^" & String.Join("^", Records) & "^"
    End Function

    ''' <summary>
    ''' A feed of the lines, made long enough (over 3000 stations) to be used.
    ''' </summary>
    Friend Function LongFeed(ByVal ParamArray Lines() As String) As String
        Dim Text As New Text.StringBuilder(String.Join(vbLf, Lines) & vbLf)
        For N = 0 To 3000
            Text.Append("Z" & N.ToString("X3") & " 151150Z 00000KT 9999 SKC 10/05 Q1020" & vbLf)
        Next
        Return Text.ToString()
    End Function

    Friend Sub PumpUntil(ByVal Condition As Func(Of Boolean))
        Dim Limit As Date = Date.Now.AddSeconds(10)
        Do Until Condition() OrElse Date.Now > Limit
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    Friend Function Member(ByVal Target As Object, ByVal Name As String) As Object
        Return Target.GetType().GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Target)
    End Function

    Friend Function CallPrivate(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
        Return Target.GetType().GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Target, Args)
    End Function

    Friend Function Stations(ByVal M As Main) As Weatherstations
        Return CType(Member(M, "_WeatherStations"), Weatherstations)
    End Function

    Friend Function IsOnline(ByVal M As Main) As Boolean
        Return CType(Member(M, "FSXStatus"), Main.FSXStatuses) = Main.FSXStatuses.Online
    End Function

    ''' <summary>
    ''' Runs the action and returns the lines the simulator stand-in printed meanwhile.
    ''' </summary>
    Friend Function Printed(ByVal Action As Action) As String
        Dim Saved As TextWriter = Console.Out
        Dim Output As New StringWriter
        Console.SetOut(Output)
        Try
            Action()
        Finally
            Console.SetOut(Saved)
        End Try
        Return Output.ToString()
    End Function

    ''' <summary>
    ''' Answers each message box opened while the action runs, and returns "caption: text" of each.
    ''' </summary>
    Friend Function MessageBoxes(ByVal Answer As DialogResult, ByVal Action As Action) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Watcher As New Timer With {.Interval = 20}
        AddHandler Watcher.Tick, Sub()
                                     For Each Box As Form In Application.OpenForms
                                         If Box.GetType().Name = "MessageBoxForm" AndAlso Box.DialogResult = DialogResult.None Then
                                             Seen.Add(Box.Text & ": " & CStr(Member(Box, "msgbox_text")))
                                             Box.DialogResult = Answer
                                             Exit For
                                         End If
                                     Next
                                 End Sub
        Watcher.Start()
        Try
            Action()
        Finally
            Watcher.Dispose()
        End Try
        Return Seen
    End Function

    ''' <summary>
    ''' Leaves the weather options that a shown main window read from the registry out of the reports.
    ''' </summary>
    Friend Sub NoWeatherOptions()
        WeatherCoverFog = False
        WeatherHighClouds = False
        WeatherLimitVisibility = False
    End Sub

    ''' <summary>
    ''' A shown main window, its stations loaded from the table served, connected to the simulator
    ''' stand-in by its background timer's tick, without the weather options. The simulator quits when
    ''' the test ends.
    ''' </summary>
    Friend Sub WithOnlineMain(ByVal Test As Action(Of Main))
        Dim M As New Main
        Try
            M.LoadWeatherStations(New Form)
            M.Show()
            NoWeatherOptions()
            CallPrivate(M, "TimerBackground_Tick", M, EventArgs.Empty)
            PumpUntil(Function() IsOnline(M))
            Test(M)
        Finally
            Simulator.Execute("quit")
            Application.DoEvents()
            M.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the action, lets the aircraft's data arrive, then runs the background timer's ticks until
    ''' its queue is sent; returns what the simulator stand-in printed meanwhile.
    ''' </summary>
    Friend Function SentAfter(ByVal M As Main, ByVal Action As Action) As String
        Return Printed(Sub()
                           Action()
                           PumpUntil(Function() M.timerBackgroundMetar.Enabled)
                           While M.timerBackgroundMetar.Enabled
                               CallPrivate(M, "timerBackgroundMetar_Tick", M, EventArgs.Empty)
                           End While
                       End Sub)
    End Function

End Module
