' Stand-in for the flight simulator's managed SimConnect library, which ships only with the
' simulator. It holds only what Open Clouds calls. Each SimConnect is one connection to the
' stand-in simulator (Simulator.vb); what the simulator would show or take is printed on standard
' output, one line each.
Imports System.Reflection
Imports System.Threading

Public Class SimConnect
    Implements IDisposable
    Public Const SIMCONNECT_GROUP_PRIORITY_HIGHEST As UInteger = 1

    Public Delegate Sub RecvOpenEventHandler(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_OPEN)
    Public Delegate Sub RecvQuitEventHandler(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV)
    Public Delegate Sub RecvExceptionEventHandler(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_EXCEPTION)
    Public Delegate Sub RecvEventEventHandler(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_EVENT)
    Public Delegate Sub RecvSimobjectDataBytypeEventHandler(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE)
    Public Delegate Sub RecvWeatherObservationEventHandler(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_WEATHER_OBSERVATION)

    Public Event OnRecvOpen As RecvOpenEventHandler
    Public Event OnRecvQuit As RecvQuitEventHandler
    Public Event OnRecvException As RecvExceptionEventHandler
    Public Event OnRecvEvent As RecvEventEventHandler
    Public Event OnRecvSimobjectDataBytype As RecvSimobjectDataBytypeEventHandler
    Public Event OnRecvWeatherObservation As RecvWeatherObservationEventHandler

    ''' <summary>
    ''' Under Mono a message is posted to a window's own queue through WinForms' internal XplatUI.
    ''' </summary>
    Private Shared ReadOnly Msg As Type = GetType(System.Windows.Forms.Control).Assembly.GetType("System.Windows.Forms.Msg")
    Private Shared ReadOnly PostMessage As MethodInfo = GetType(System.Windows.Forms.Control).Assembly _
        .GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", BindingFlags.Static Or BindingFlags.NonPublic, _
                                                           Nothing, New Type() {GetType(IntPtr), Msg, GetType(IntPtr), GetType(IntPtr)}, Nothing)

    Private ReadOnly _Window As IntPtr, _UserMessage As UInteger
    Private ReadOnly _Waiting As New Queue(Of SIMCONNECT_RECV)
    ''' <summary>
    ''' For each data definition, the simulation variables by datum id, so in datum order.
    ''' </summary>
    Private ReadOnly _Definitions As New Dictionary(Of UInteger, SortedList(Of UInteger, String))
    Private ReadOnly _Structs As New Dictionary(Of UInteger, Type)
    Friend ReadOnly SystemEvents As New Dictionary(Of String, UInteger)
    Friend ReadOnly MenuEvents As New Dictionary(Of String, UInteger)

    ''' <summary>
    ''' Connects to the stand-in simulator and queues the open message. Whenever messages wait,
    ''' UserEventWin32 is posted to hWnd, whose owner then calls ReceiveMessage.
    ''' </summary>
    Public Sub New(ByVal szName As String, ByVal hWnd As IntPtr, ByVal UserEventWin32 As UInteger, _
                   ByVal hEventHandle As WaitHandle, ByVal ConfigIndex As UInteger)
        _Window = hWnd
        _UserMessage = UserEventWin32
        Simulator.Connect(Me)
        Post(New SIMCONNECT_RECV_OPEN)
    End Sub

    ''' <summary>
    ''' Closes the connection: the simulator sends it nothing more.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Simulator.Disconnect(Me)
    End Sub

    Private Shared Function Key(ByVal id As [Enum]) As UInteger
        Return Convert.ToUInt32(id)
    End Function

    Friend Sub Post(ByVal Message As SIMCONNECT_RECV)
        SyncLock _Waiting
            _Waiting.Enqueue(Message)
        End SyncLock
        PostMessage.Invoke(Nothing, New Object() {_Window, [Enum].ToObject(Msg, _UserMessage), IntPtr.Zero, IntPtr.Zero})
    End Sub

    ''' <summary>
    ''' Raises the events of all waiting messages, on the caller's thread.
    ''' </summary>
    Public Sub ReceiveMessage()
        Do
            Dim Message As SIMCONNECT_RECV
            SyncLock _Waiting
                If _Waiting.Count = 0 Then Exit Sub
                Message = _Waiting.Dequeue()
            End SyncLock
            If Message Is Nothing Then
                Throw New System.Runtime.InteropServices.COMException("The simulator closed the connection")
            ElseIf TypeOf Message Is SIMCONNECT_RECV_OPEN Then
                RaiseEvent OnRecvOpen(Me, DirectCast(Message, SIMCONNECT_RECV_OPEN))
            ElseIf TypeOf Message Is SIMCONNECT_RECV_EXCEPTION Then
                RaiseEvent OnRecvException(Me, DirectCast(Message, SIMCONNECT_RECV_EXCEPTION))
            ElseIf TypeOf Message Is SIMCONNECT_RECV_EVENT Then
                RaiseEvent OnRecvEvent(Me, DirectCast(Message, SIMCONNECT_RECV_EVENT))
            ElseIf TypeOf Message Is SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE Then
                RaiseEvent OnRecvSimobjectDataBytype(Me, DirectCast(Message, SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE))
            ElseIf TypeOf Message Is SIMCONNECT_RECV_WEATHER_OBSERVATION Then
                RaiseEvent OnRecvWeatherObservation(Me, DirectCast(Message, SIMCONNECT_RECV_WEATHER_OBSERVATION))
            Else
                RaiseEvent OnRecvQuit(Me, Message)
            End If
        Loop
    End Sub

    Public Sub AddToDataDefinition(ByVal DefineID As [Enum], ByVal DatumName As String, ByVal UnitsName As String, _
                                   ByVal DatumType As SIMCONNECT_DATATYPE, ByVal fEpsilon As Single, ByVal DatumID As UInteger)
        If Not _Definitions.ContainsKey(Key(DefineID)) Then
            _Definitions(Key(DefineID)) = New SortedList(Of UInteger, String)
        End If
        _Definitions(Key(DefineID))(DatumID) = DatumName
    End Sub

    Public Sub RegisterDataDefineStruct(Of T)(ByVal dwID As [Enum])
        _Structs(Key(dwID)) = GetType(T)
    End Sub

    ''' <summary>
    ''' Answers for the user's aircraft with the registered structure, its fields filled in datum
    ''' order from the simulation variables of the definition.
    ''' </summary>
    Public Sub RequestDataOnSimObjectType(ByVal RequestID As [Enum], ByVal DefineID As [Enum], _
                                          ByVal dwRadiusMeters As UInteger, ByVal type As SIMCONNECT_SIMOBJECT_TYPE)
        ' Typed ValueType, not Object, so that Visual Basic does not copy the boxed structure.
        Dim Data As ValueType = DirectCast(Activator.CreateInstance(_Structs(Key(DefineID))), ValueType)
        Dim Fields() As FieldInfo = Data.GetType().GetFields()
        Array.Sort(Fields, Function(a, b) a.MetadataToken.CompareTo(b.MetadataToken))
        Dim I As Integer = 0
        For Each Datum In _Definitions(Key(DefineID)).Values
            Fields(I).SetValue(Data, Convert.ChangeType(Simulator.Variable(Datum), Fields(I).FieldType))
            I += 1
        Next
        Post(New SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE With {.dwRequestID = Key(RequestID), .dwData = New Object() {Data}})
    End Sub

    Public Sub SubscribeToSystemEvent(ByVal EventID As [Enum], ByVal SystemEventName As String)
        SystemEvents(SystemEventName) = Key(EventID)
    End Sub

    Public Sub MenuAddItem(ByVal szMenuItem As String, ByVal MenuEventID As [Enum], ByVal dwData As UInteger)
        MenuEvents(szMenuItem) = Key(MenuEventID)
        Console.WriteLine("Menu added: " & szMenuItem)
    End Sub

    Public Sub MenuAddSubItem(ByVal MenuEventID As [Enum], ByVal szMenuItem As String, ByVal SubMenuEventID As [Enum], ByVal dwData As UInteger)
        MenuEvents(szMenuItem) = Key(SubMenuEventID)
        Console.WriteLine("Menu entry added: " & szMenuItem)
    End Sub

    ''' <summary>
    ''' The stand-in raises menu events by their own ids, so the names they are mapped to, their
    ''' groups and priorities change nothing.
    ''' </summary>
    Public Sub MapClientEventToSimEvent(ByVal EventID As [Enum], ByVal EventName As String)
    End Sub

    Public Sub AddClientEventToNotificationGroup(ByVal GroupID As [Enum], ByVal EventID As [Enum], ByVal bMaskable As Boolean)
    End Sub

    Public Sub SetNotificationGroupPriority(ByVal GroupID As [Enum], ByVal uPriority As UInteger)
    End Sub

    Public Sub Text(ByVal type As SIMCONNECT_TEXT_TYPE, ByVal fTimeSeconds As Single, ByVal EventID As [Enum], ByVal pDataSet As Object)
        Console.WriteLine("Text " & type.ToString() & " for " & fTimeSeconds & " s: " & pDataSet.ToString())
    End Sub

    Public Sub WeatherSetModeTheme(ByVal szThemeName As String)
        Console.WriteLine("Weather theme: """ & szThemeName & """")
    End Sub

    Public Sub WeatherSetModeCustom()
        Console.WriteLine("Weather mode: custom")
    End Sub

    Public Sub WeatherSetModeServer(ByVal dwPort As UInteger, ByVal dwSeconds As UInteger)
        Console.WriteLine("Weather mode: real world, updated every " & dwSeconds & " s")
    End Sub

    ''' <summary>
    ''' The observation is kept for its station, the report's first word.
    ''' </summary>
    Public Sub WeatherSetObservation(ByVal Seconds As UInteger, ByVal szMETAR As String)
        Console.WriteLine("Observation in " & Seconds & " s: " & szMETAR)
        Simulator.SetObservation(szMETAR)
    End Sub

    ''' <summary>
    ''' The stand-in holds no station positions, so the nearest observation is the one set last.
    ''' </summary>
    Public Sub WeatherRequestObservationAtNearestStation(ByVal RequestID As [Enum], ByVal lat As Single, ByVal lon As Single)
        Post(New SIMCONNECT_RECV_WEATHER_OBSERVATION With {.dwRequestID = Key(RequestID), .szMetar = Simulator.LastObservation})
    End Sub

End Class

Public Class SIMCONNECT_RECV
End Class

Public Class SIMCONNECT_RECV_OPEN
    Inherits SIMCONNECT_RECV
End Class

Public Class SIMCONNECT_RECV_EVENT
    Inherits SIMCONNECT_RECV
    Public uEventID As UInteger
    Public dwData As UInteger
End Class

Public Class SIMCONNECT_RECV_EXCEPTION
    Inherits SIMCONNECT_RECV
    Public dwException As UInteger
End Class

Public Class SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE
    Inherits SIMCONNECT_RECV
    Public dwRequestID As UInteger
    Public dwData() As Object
End Class

Public Class SIMCONNECT_RECV_WEATHER_OBSERVATION
    Inherits SIMCONNECT_RECV
    Public dwRequestID As UInteger
    Public szMetar As String
End Class

Public Enum SIMCONNECT_DATATYPE
    FLOAT64 = 4
    STRING256 = 8
End Enum

Public Enum SIMCONNECT_SIMOBJECT_TYPE
    USER = 0
End Enum

Public Enum SIMCONNECT_TEXT_TYPE
    PRINT_WHITE = 0
    PRINT_MAGENTA = 5
End Enum

Public Enum SIMCONNECT_EXCEPTION As UInteger
    WEATHER_INVALID_METAR = 1
End Enum
