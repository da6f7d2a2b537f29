' Stand-in for the flight simulator itself, behind the SimConnect stand-in. It holds the user's
' aircraft and the weather observations it was given. A person plays it through the program's
' standard input, one command a line (see Execute and the README).
Imports System.Globalization
Imports System.Threading

Public NotInheritable Class Simulator
    Friend Shared Title As String = "Stand-in Aircraft"
    Friend Shared Latitude As Double = 51.47, Longitude As Double = -0.46, Altitude As Double = 80
    Friend Shared LastObservation As String = ""
    Friend Shared ReadOnly Observations As New Dictionary(Of String, String)
    Private Shared ReadOnly Connections As New List(Of SimConnect)
    Private Shared Reader As Thread

    Friend Shared Sub Connect(ByVal Connection As SimConnect)
        SyncLock Connections
            Connections.Add(Connection)
            If Reader Is Nothing Then
                Reader = New Thread(AddressOf ReadCommands)
                Reader.IsBackground = True
                Reader.Start()
            End If
        End SyncLock
    End Sub

    Friend Shared Sub Disconnect(ByVal Connection As SimConnect)
        SyncLock Connections
            Connections.Remove(Connection)
        End SyncLock
    End Sub

    Private Shared Sub ReadCommands()
        Dim Line As String = Console.In.ReadLine()
        While Line IsNot Nothing
            Execute(Line)
            Line = Console.In.ReadLine()
        End While
    End Sub

    Friend Shared Function Variable(ByVal Name As String) As Object
        Select Case Name
            Case "Title" : Return Title
            Case "Plane Latitude" : Return Latitude
            Case "Plane Longitude" : Return Longitude
            Case "Plane Altitude" : Return Altitude
        End Select
        ' An unknown variable name throws an ArgumentException here, from inside
        ' RequestDataOnSimObjectType. The real SimConnect instead sends the client an exception
        ' message naming an unrecognized name, without failing the call.
        Throw New ArgumentException("Unknown simulation variable " & Name)
    End Function

    Friend Shared Sub SetObservation(ByVal Metar As String)
        SyncLock Observations
            Observations(Metar.Trim().Split(" "c)(0)) = Metar
            LastObservation = Metar
        End SyncLock
    End Sub

    ''' <summary>
    ''' move LAT LON ALT (degrees, degrees, feet) | menu TEXT | quit | crash | exception NUMBER
    ''' </summary>
    Public Shared Sub Execute(ByVal Command As String)
        Dim Words() As String = Command.Trim().Split(New Char() {" "c}, 2)
        Dim Rest As String = If(Words.Length > 1, Words(1).Trim(), "")
        SyncLock Connections
            Select Case Words(0).ToLowerInvariant()
                Case "move"
                    Dim Place() As String = Rest.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Latitude = Double.Parse(Place(0), CultureInfo.InvariantCulture)
                    Longitude = Double.Parse(Place(1), CultureInfo.InvariantCulture)
                    Altitude = Double.Parse(Place(2), CultureInfo.InvariantCulture)
                    For Each Connection In Connections
                        If Connection.SystemEvents.ContainsKey("PositionChanged") Then
                            Connection.Post(New SIMCONNECT_RECV_EVENT With {.uEventID = Connection.SystemEvents("PositionChanged")})
                        End If
                    Next
                Case "menu"
                    For Each Connection In Connections
                        If Connection.MenuEvents.ContainsKey(Rest) Then
                            Connection.Post(New SIMCONNECT_RECV_EVENT With {.uEventID = Connection.MenuEvents(Rest)})
                        End If
                    Next
                Case "quit"
                    For Each Connection In Connections
                        Connection.Post(New SIMCONNECT_RECV)
                    Next
                    Connections.Clear()
                Case "crash"
                    ' Gone without a quit message: the next ReceiveMessage throws.
                    For Each Connection In Connections
                        Connection.Post(Nothing)
                    Next
                    Connections.Clear()
                Case "exception"
                    For Each Connection In Connections
                        Connection.Post(New SIMCONNECT_RECV_EXCEPTION With {.dwException = UInteger.Parse(Rest)})
                    Next
                Case Else
                    Console.WriteLine("Commands: move LAT LON ALT | menu TEXT | quit | crash | exception NUMBER")
            End Select
        End SyncLock
    End Sub
End Class
