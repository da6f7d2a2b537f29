' Stand-in for the weather server that Open Clouds fetches its version file, station table and
' METAR feed from. It listens on 127.0.0.1 only and answers each request, GET or POST, with the
' file under its data folder whose path is the request's path; the query is ignored. The program
' reaches it through the http_proxy setting, so a request line may hold the full URL.
' Usage: WeatherServer.exe PORT DATAFOLDER
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module WeatherServer

    Sub Main(ByVal args() As String)
        Start(CInt(args(0)), args(1))
        Console.WriteLine("Weather server stand-in on 127.0.0.1:" & args(0) & ", serving " & Path.GetFullPath(args(1)))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering on a background thread; port 0 takes a free port.
    ''' </summary>
    Public Function Start(ByVal Port As Integer, ByVal DataFolder As String) As TcpListener
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Dim Acceptor As New Thread(Sub()
                                       Do
                                           Dim Client As TcpClient = Listener.AcceptTcpClient()
                                           ThreadPool.QueueUserWorkItem(Sub(State) Answer(Client, DataFolder))
                                       Loop
                                   End Sub)
        Acceptor.IsBackground = True
        Acceptor.Start()
        Return Listener
    End Function

    Private Sub Answer(ByVal Client As TcpClient, ByVal DataFolder As String)
        Using Client
            Dim Stream As NetworkStream = Client.GetStream()
            Dim Reader As New StreamReader(Stream, Encoding.ASCII)
            Dim Target As String = Reader.ReadLine().Split(" "c)(1)
            Dim BodyLength As Integer = 0
            Dim Header As String = Reader.ReadLine()
            While Header <> ""
                If Header.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then BodyLength = CInt(Header.Substring(15))
                If Header.StartsWith("Expect: 100-continue", StringComparison.OrdinalIgnoreCase) Then Send(Stream, "HTTP/1.1 100 Continue", Nothing)
                Header = Reader.ReadLine()
            End While
            Reader.Read(New Char(BodyLength - 1) {}, 0, BodyLength)

            Dim RequestPath As String = If(Target.StartsWith("/"), Target, New Uri(Target).PathAndQuery)
            Dim FilePath As String = Path.Combine(DataFolder, Uri.UnescapeDataString(RequestPath.Split("?"c)(0).TrimStart("/"c)))
            If File.Exists(FilePath) Then
                Send(Stream, "HTTP/1.1 200 OK", File.ReadAllBytes(FilePath))
            Else
                Send(Stream, "HTTP/1.1 404 Not Found", Encoding.ASCII.GetBytes("Not found"))
            End If
        End Using
    End Sub

    Private Sub Send(ByVal Stream As NetworkStream, ByVal Status As String, ByVal Body() As Byte)
        Dim Head As String = Status & vbCrLf
        If Body IsNot Nothing Then Head &= "Content-Length: " & Body.Length & vbCrLf & "Connection: close" & vbCrLf
        Dim HeadBytes() As Byte = Encoding.ASCII.GetBytes(Head & vbCrLf)
        Stream.Write(HeadBytes, 0, HeadBytes.Length)
        If Body IsNot Nothing Then Stream.Write(Body, 0, Body.Length)
    End Sub

End Module
