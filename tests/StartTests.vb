''' <summary>
''' Starts the program as a user would, both as a separate process through run.sh and as
''' mdlDownload.Main inside the test, and checks the admin user, that a second copy exits, the tray
''' icon and error reporting. Reflection reaches private members of mdlDownload and
''' ConfigurationManager to read the tray icon, swap the RAPI object and force settings to reload.
''' Each change to shared state is undone in Finally.
''' </summary>
Public Class StartTests
    Inherits UiTest

    ''' <summary>
    ''' Handle on mdlDownload's private static m_rapi, so the error test can remove the RAPI object
    ''' and put it back afterwards.
    ''' </summary>
    Private Shared ReadOnly m_piRapi As PropertyInfo = GetType(mdlDownload).GetProperty("m_rapi", BindingFlags.NonPublic Or BindingFlags.Static)

    <Fact>
    Public Sub StartAddsAdminAndSecondCopyExits()
        ResetCentral()
        Dim strStart As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "run.sh")
        ' Quoting the path keeps bash from splitting it at spaces; UseShellExecute must be False
        ' for EnvironmentVariables to reach the child process.
        Dim psiStart As New ProcessStartInfo("bash", """" & Path.GetFullPath(strStart) & """") With {.UseShellExecute = False}
        psiStart.EnvironmentVariables("DEVICE_FOLDER") = Path.Combine(Path.GetTempPath(), "no-device")
        Using prcFirst As Process = Process.Start(psiStart)
            Try
                Dim dtEnd As Date = Now.AddSeconds(60)
                ' Polls every 200 ms for up to 60 s; an empty Guid means the started program has
                ' not added admin yet, and if it never does, Rows(0) below fails the test.
                While clsUsers.CheckUser("admin") = Nothing AndAlso Now < dtEnd
                    Threading.Thread.Sleep(200)
                End While
                Dim drAdmin As DataRow = clsUsers.GetDataSet(New SqlParameter("@UserName", "admin")).Tables(0).Rows(0)
                Assert.Equal("admin", drAdmin("UserPassword"))
                Assert.True(drAdmin("UserIsActive"))
                ' Started with the same settings while the first copy still runs, the second must
                ' exit on its own within 30 s, and the first must stay up.
                Using prcSecond As Process = Process.Start(psiStart)
                    Assert.True(prcSecond.WaitForExit(30000))
                End Using
                Assert.False(prcFirst.HasExited)
            Finally
                prcFirst.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Main as the program runs it: the tray icon with its text, balloon and menu; the message
    ''' that Setup leaves shows once, the next start shows the default; Exit ends the loop.
    ''' </summary>
    <Fact>
    Public Sub TrayShowsLeftMessageOnceAndExitEnds()
        ResetCentral()
        clsAppconfigSettings.WriteSetting("StartUpMessage", "Saving Settings... Program Restarted")
        Dim listSeen As New List(Of String)
        For i As Integer = 1 To 2
            RunSta(Sub()
                       ' Main blocks in its message loop, so the check runs from a timer created
                       ' on the same thread; stopping it first makes each start record exactly one
                       ' line.
                       Dim tmr As New Timer With {.Interval = 100}
                       AddHandler tmr.Tick, Sub()
                                                tmr.Stop()
                                                Dim niTray As NotifyIcon = GetPrivate(GetType(mdlDownload), "NotifyIcon")
                                                listSeen.Add(niTray.Visible & " " & niTray.Text & " " & niTray.BalloonTipText & " " &
                                                             String.Join("/", niTray.ContextMenuStrip.Items.Cast(Of ToolStripItem).Select(Function(item) item.Text)))
                                                ' Items(2) is the third menu entry, &Exit, whose
                                                ' click ends Main's loop and lets RunSta return for
                                                ' the next pass.
                                                niTray.ContextMenuStrip.Items(2).PerformClick()
                                            End Sub
                       tmr.Start()
                       mdlDownload.Main()
                   End Sub)
        Next
        ' Main hides the tray icon once Exit has ended its loop. As when the program's process
        ' ends, the device is no longer handled, so the sync tests run the handler alone.
        Assert.False(CType(GetPrivate(GetType(mdlDownload), "NotifyIcon"), NotifyIcon).Visible)
        GetType(mdlDownload).GetProperty("m_activesync", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        ' Each entry is Visible, Text, BalloonTipText and the menu texts joined by "/"; only the
        ' first start shows the saved message, and the second falls back to the connect prompt.
        Assert.Equal({"True Download Utitility - Waiting for Connection Saving Settings... Program Restarted &Data/&Setup/&Exit",
                      "True Download Utitility - Waiting for Connection Please connect mobile device via USB to download database &Data/&Setup/&Exit"}, listSeen)
        Assert.Equal("", clsAppconfigSettings.ReadSetting("StartUpMessage"))
        Assert.NotEqual(Guid.Empty, clsUsers.CheckUser("admin"))
    End Sub

    ''' <summary>
    ''' An exception in Main's Try (here no RAPI object) is e-mailed, or shown with Debug = 1.
    ''' </summary>
    <Fact>
    Public Sub ErrorInMainIsMailedOrShownWithDebug()
        Dim objRapi As Object = m_piRapi.GetValue(Nothing)
        ' Without the RAPI object, Main's Try throws a NullReferenceException, the error both
        ' halves of this test look for.
        m_piRapi.SetValue(Nothing, Nothing)
        Try
            SetDebug("0")
            Dim tlSmtp As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 25)
            tlSmtp.Start()
            ' The listener accepts on its own task, started before Main, so the mail that Main
            ' sends is answered while Main runs.
            Dim tskMail As Threading.Tasks.Task(Of String) = Threading.Tasks.Task.Run(Function() ReceiveMail(tlSmtp))
            RunSta(Sub() mdlDownload.Main())
            Assert.True(tskMail.Wait(30000))
            tlSmtp.Stop()
            Assert.Contains("MAIL FROM:<downloadutility@localhost>", tskMail.Result)
            Assert.Contains("RCPT TO:<support@localhost>", tskMail.Result)
            Assert.Contains("Subject: Stocktake Download Error", tskMail.Result)
            ' Removing "=" followed by CRLF undoes quoted-printable soft line breaks, so an
            ' exception name wrapped across lines still matches.
            Assert.Contains("NullReferenceException", tskMail.Result.Replace("=" & vbCrLf, ""))

            SetDebug("1")
            Dim strShown As String = Nothing
            RunSta(Sub()
                       ' With Debug at 1 the error appears as a message; the callback records its
                       ' caption and text, then closes it so the dialog ends.
                       Using Watch(Sub(frm)
                                       If MessageText(frm) Is Nothing Then Return
                                       strShown = frm.Text & ": " & MessageText(frm)
                                       frm.Close()
                                   End Sub)
                           mdlDownload.Main()
                       End Using
                   End Sub)
            Assert.StartsWith("Error: Exception " & vbNewLine & "Object reference not set", strShown)
        Finally
            m_piRapi.SetValue(Nothing, objRapi)
            SetDebug("0")
        End Try
    End Sub

    ''' <summary>
    ''' Mono's ConfigurationManager keeps the settings it first read (its RefreshSection does
    ''' nothing), so after writing Debug they are dropped, as the restart after a change drops them.
    ''' </summary>
    Private Shared Sub SetDebug(ByVal strValue As String)
        clsAppconfigSettings.WriteSetting("Debug", strValue)
        Dim objConfig As Object = GetPrivate(GetType(Configuration.ConfigurationManager), "configSystem")
        ' Writing first and then dropping the cached cfg means the next read loads the file with
        ' the new Debug value.
        objConfig.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(objConfig, Nothing)
    End Sub

    ''' <summary>
    ''' A small SMTP listener: takes one message and returns the whole conversation.
    ''' </summary>
    Private Shared Function ReceiveMail(ByVal tlSmtp As Net.Sockets.TcpListener) As String
        ' Serves a single client; the conversation ends when it sends QUIT or closes the
        ' connection.
        Using tcClient As Net.Sockets.TcpClient = tlSmtp.AcceptTcpClient()
            Dim srIn As New StreamReader(tcClient.GetStream())
            Dim swOut As New StreamWriter(tcClient.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim sbMail As New Text.StringBuilder
            swOut.WriteLine("220 localhost")
            Dim blnData As Boolean = False
            Do
                Dim strLine As String = srIn.ReadLine()
                If strLine Is Nothing Then Exit Do
                sbMail.Append(strLine).Append(vbCrLf)
                If blnData Then
                    ' Body lines get no reply; only a lone "." ends the message and is
                    ' acknowledged.
                    If strLine = "." Then
                        blnData = False
                        swOut.WriteLine("250 OK")
                    End If
                ElseIf strLine.StartsWith("DATA") Then
                    blnData = True
                    swOut.WriteLine("354 Go ahead")
                ElseIf strLine.StartsWith("QUIT") Then
                    swOut.WriteLine("221 Bye")
                    Exit Do
                Else
                    ' Any other command, such as HELO, MAIL FROM or RCPT TO, is simply accepted
                    ' with 250.
                    swOut.WriteLine("250 OK")
                End If
            Loop
            Return sbMail.ToString()
        End Using
    End Function

End Class
