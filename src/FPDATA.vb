''' <summary>
''' Fetches text, streams and files over HTTP, either by plain GET or by a POST whose form body
''' carries the account value held by WebBridge. GetDTFromWebPage builds on GetWebPageSecure,
''' turning a delimited response into a DataTable. Every request method except ATISDownload shows
''' the exception text in a message box and returns a marker value ("", "Failed" or Nothing) instead
''' of throwing. WebBridge keeps the account value and an extra payload, and joins them into one
''' form body.
''' </summary>
Module FPdata

    ''' <summary>
    ''' Turns each ampersand into its percent-encoded form, so the text can sit in a form body
    ''' without starting a new field; being ByRef, it changes the caller's variable.
    ''' </summary>
    Private Sub EscapeAmpersands(ByRef text As String)
        text = text.Replace("&", "%26")
    End Sub
    ''' <summary>
    ''' Records are separated by ^ and fields by ~, and the first record names the columns. For
    ''' "A~B^1~2^3~4^" the split gives four pieces: columns A and B, rows (1,2) and (3,4), and the
    ''' empty piece after the final ^ is skipped. If the secure fetch returns "Failed", the table
    ''' has one column of that name and no rows.
    ''' </summary>
    Public Function GetDTFromWebPage(ByVal URL As String) As DataTable
        Dim Row As String, X As Long
        Dim tmp() As String, fld() As String
        Dim dt As New DataTable

        Row = GetWebPageSecure(URL)
        tmp = Row.Split("^"c)
        fld = tmp(0).Split("~"c)
        ' Only the first header name loses its leading whitespace.
        fld(0) = LTrim(fld(0))
        With dt
            For X = 0 To fld.GetUpperBound(0)
                .Columns.Add(fld(X))
            Next
            ' The loop stops one short of the last piece, so the text after the final ^ is never
            ' read as a row.
            For X = 1 To tmp.GetUpperBound(0) - 1
                fld = tmp(X).Split("~"c)
                ' DataTable throws if a record has more fields than there are header columns.
                .Rows.Add(fld)
            Next
        End With
        Return dt
    End Function

    Public Function GetWebPage(ByVal url As String) As String
        Dim Q As System.Net.WebRequest, req As System.Net.WebResponse
        Dim Stream As System.IO.Stream, S As System.IO.StreamReader
        Q = System.Net.WebRequest.Create(url)
        With Q
            .Method = "GET"
            .ContentType = "application/x-www-form-urlencoded"
        End With
        Try
            req = Q.GetResponse
        Catch ex As Exception
            MsgBox(ex.Message)
            Return ""
        End Try
        Stream = req.GetResponseStream
        S = New IO.StreamReader(Stream)
        ' Reads the whole body as text; closing the reader also closes the response stream.
        GetWebPage = S.ReadToEnd
        S.Close()
    End Function

    Public Function GetWebPageSecure(ByVal url As String) As String
        Dim Q As System.Net.WebRequest, req As System.Net.WebResponse, WS As WebBridge
        Dim postData As Byte(), sendData, Stream As IO.Stream, S As IO.StreamReader
        Q = System.Net.WebRequest.Create(url)
        With Q
            .Method = "Post"
            .ContentType = "application/x-www-form-urlencoded"
        End With
        WS = New WebBridge
        ' The body is only acc=<account>, ASCII encoded, and ContentLength must be set before the
        ' request stream is opened.
        postData = Text.Encoding.ASCII.GetBytes("acc=" & WS.Account)
        Q.ContentLength = postData.Length
        Try
            ' Send data
            sendData = Q.GetRequestStream()
            sendData.Write(postData, 0, postData.Length)
            sendData.Close()
            req = Q.GetResponse
        Catch ex As Exception
            MsgBox(ex.Message)
            Return "Failed"
        End Try
        Stream = req.GetResponseStream
        S = New IO.StreamReader(Stream)
        GetWebPageSecure = S.ReadToEnd
        S.Close()

    End Function

    ''' <summary>
    ''' Returns the live response stream, which the caller must read and close, or Nothing if the
    ''' request fails.
    ''' </summary>
    Public Function GetWebStreamSecure(ByVal url As String) As IO.Stream
        Dim Q As System.Net.WebRequest, req As System.Net.WebResponse, WS As WebBridge
        Dim postData As Byte(), sendData As IO.Stream
        Q = System.Net.WebRequest.Create(url)
        With Q
            .Method = "Post"
            .ContentType = "application/x-www-form-urlencoded"
        End With
        WS = New WebBridge
        postData = Text.Encoding.ASCII.GetBytes("acc=" & WS.Account)
        Q.ContentLength = postData.Length
        Try
            ' Send data
            sendData = Q.GetRequestStream()
            sendData.Write(postData, 0, postData.Length)
            sendData.Close()
            req = Q.GetResponse
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
        Return req.GetResponseStream

    End Function

    ''' <summary>
    ''' Saves under the same name, relative to the current directory, and returns True unless the
    ''' download throws.
    ''' </summary>
    Public Function ATISDownload(ByRef Filename As String) As Boolean
        ATISDownload = True
        Dim Fil As System.Net.WebClient = New System.Net.WebClient()
        Dim cmd As String = "http://downloads.example/db/atis/wav/" & Filename
        Try
            Fil.DownloadFile(cmd, Filename)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetWebStream(ByVal url As String) As IO.Stream
        Dim Q As System.Net.WebRequest, req As System.Net.WebResponse
        Q = System.Net.WebRequest.Create(url)
        With Q
            .Method = "GET"
            .ContentType = "application/x-www-form-urlencoded"
        End With
        Try
            req = Q.GetResponse
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
        Return req.GetResponseStream
    End Function

#Region "New Web Tasks"
    Public Class WebBridge
        Private _acc As String = "YOUR_ACCOUNT_KEY"
        Private _pdata As Object, _rsp As String

        Public ReadOnly Property Account() As String
            Get
                Return _acc
            End Get
        End Property
        ''' <summary>
        ''' Reading prefixes the stored payload with the account field. For example, setting "x=1"
        ''' reads back as "acc=&lt;account&gt;&amp;x=1". The payload is not escaped here.
        ''' </summary>
        Friend Property PostData() As Object
            Get
                Return "acc=" & Account & "&" & _pdata
            End Get
            Set(ByVal value As Object)
                _pdata = value
            End Set
        End Property
        Friend ReadOnly Property WebPage() As String
            Get
                Return _rsp
            End Get
        End Property

        Private Sub SendData(ByRef req As System.Net.WebRequest, ByVal data As String)
            Dim postData() As Byte = Text.Encoding.ASCII.GetBytes(data)
            ' ContentLength comes from the ASCII byte count and has to be set before
            ' GetRequestStream is called.
            req.ContentLength = postData.Length
            ' Send data
            Dim sendData As IO.Stream = req.GetRequestStream()
            sendData.Write(postData, 0, postData.Length)
            sendData.Close()
        End Sub

        ''' <summary>
        ''' Returns the body text, or "Failed" when GetResponse throws.
        ''' </summary>
        Private Function GetWebResponse(ByRef req As System.Net.WebRequest) As String
            Dim writeStream As System.Net.WebResponse
            Try
                writeStream = req.GetResponse
            Catch ex As Exception
                MsgBox(ex.Message)
                Return "Failed"
            End Try
            Dim Stream As System.IO.Stream = writeStream.GetResponseStream
            Dim S As New System.IO.StreamReader(Stream)
            Return S.ReadToEnd

        End Function

    End Class
#End Region

    ''' <summary>
    ''' Returns the body from the address service as text, or "" on failure.
    ''' </summary>
    Public Function GetMyIP() As String
        Dim Q As System.Net.WebRequest, req As System.Net.WebResponse
        Dim Stream As System.IO.Stream, S As System.IO.StreamReader
        Q = System.Net.WebRequest.Create("http://downloads.example/db/vb/myip.php")
        With Q
            .Method = "GET"
            .ContentType = "application/x-www-form-urlencoded"
        End With
        Try
            req = Q.GetResponse
        Catch ex As Exception
            MsgBox(ex.Message)
            Return ""
        End Try
        Stream = req.GetResponseStream
        S = New IO.StreamReader(Stream)
        GetMyIP = S.ReadToEnd
        S.Close()
    End Function

End Module
