''' <summary>
''' Login window that shows the program version on load and, when Connect is clicked, checks a
''' remotely published version text before opening the main window. The load handler formats the
''' version label. The click handler downloads the version text and compares its first line (major)
''' and second line (minor) against OCversion. The user may leave to a download page, and that path
''' closes this form. Otherwise a Main form is created, loads its weather stations and is shown,
''' with start-up failures offering an installer download.
''' </summary>
Friend Class LoginForm


    Private Sub LoginForm_Load(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Fixing the culture to en-US makes FormatNumber use a period as the decimal separator
            ' whatever the machine settings are.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            ' Two decimals are shown, and the minor number is appended only when positive, so
            ' OCversion 1.5 with minor 3 gives "Version : 1.50.3".
            labVersion.Text = "Version : " & FormatNumber(OCversion, 2)
            If OCminorversion > 0 Then
                labVersion.Text = labVersion.Text & "." & OCminorversion.ToString
            End If

        Catch ex As Exception
            ' Any failure while loading ends the whole application after the message.
            MsgBox("A serious error occured", MsgBoxStyle.Critical)
            End
        End Try
        Exit Sub
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs)
        Me.Close()
        Exit Sub
    End Sub

    Private Sub labVersion_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles labVersion.Click
    End Sub

   
    Private Sub btnConnect_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles btnConnect.Click
        'force the version call to always be a 'new enquiry'
        'to bypass browser caching 
        Dim versioncall As String = "http://www.weatherupdates.example/db/opencloud/versionRequired.html?" _
                           & Now.ToString

        Dim response As String = GetWebPage("http://www.weatherupdates.example/software/openclouds/versionRequired.html")
        Dim msg As String
        ' The text is split on line feeds. Line one must be numeric, so an empty reply or any
        ' non-numeric first line is reported as no connection.
        Dim array() As String = response.Split(vbLf)
        If Not IsNumeric(array(0)) Then
            MsgBox("Cannot connect to the internet to download weather data", MsgBoxStyle.Critical, "Open Clouds")
            Exit Sub
        End If

        Dim requiredmajorVersion As Double = CDbl(array(0))
        ' Answering No here skips the Else branch entirely, so the main form is not opened and the
        ' login window stays up.
        If requiredmajorVersion > OCversion Then
            msg = "You need to download a new version of this program"
            msg = msg & vbCrLf & vbCrLf & "Do you want to do that now?"
            If MsgBox(msg, _
                      MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, _
                      "Program out of date") = MsgBoxResult.Yes Then

                System.Diagnostics.Process.Start("http://www.weatherupdates.example/software/openclouds/")
                Me.Close()
                Exit Sub
            End If
        Else

            ' The second line is read only when the major check passed. Declining this optional
            ' update still continues to start-up.
            Dim requiredminorVersion As Double = CDbl(array(1))
            If requiredminorVersion > OCversion Then
                msg = "A new version of this program is available."
                msg = msg & vbCrLf & vbCrLf & "Do you want to get it now?"
                If MsgBox(msg, _
                          MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                          "Program out of date") = MsgBoxResult.Yes Then

                    System.Diagnostics.Process.Start("http://www.weatherupdates.example/software/openclouds/")
                    Me.Close()
                    Exit Sub
                End If
            End If

            labResponse.Text = "....Please Wait"
            ' Refresh repaints the label at once, because the handler keeps the UI thread busy
            ' until it returns.
            Me.Refresh()

            Try
                labResponse.Text = "....caching weather stations"
                Me.Refresh()

            Catch ex As Exception
                MsgBox(ex.Message)

                Exit Sub
            End Try


            Try
                Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                ' The main form receives this form and loads stations before it is shown. Any
                ' exception during that is handled by the download prompt below.
                Dim mainForm As New Main
                mainForm.LoadWeatherStations(Me)
                mainForm.Show()
            Catch ex As Exception
                Me.Cursor = System.Windows.Forms.Cursors.Default

                msg = "An error occured starting up."
                msg = msg & vbCrLf & vbCrLf & "Check you are using SP2 in fsx (Download from fsinsider.com)"
                msg = msg & vbCrLf & vbCrLf & "If this is installed then run the simconnect installer."
                msg = msg & vbCrLf & vbCrLf & "Do you want to download simconnect?"
                If MsgBox(msg, MsgBoxStyle.Question Or _
                              MsgBoxStyle.YesNo, _
                              "Error loading application") = MsgBoxResult.Yes Then
                    Dim link As String = "http://www.weatherupdates.example/sc/2/SimConnect.msi"
                    System.Diagnostics.Process.Start(link)
                    Me.Close()
                    Exit Sub
                End If
            End Try

            ' Reached after a successful start or after the installer download is declined.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
        Exit Sub

    End Sub

End Class
