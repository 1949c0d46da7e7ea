Imports System.Net.Sockets

Public Class TrayTests

    <Fact>
    Public Sub ExitAsksThenClosesAndCleansTheRecordedBackup()
        Install.Reset()
        Install.ServerHasPackages(1)
        ' The server ini records a backup stamp and a folder of that name is made, which gives the
        ' exit path a recorded backup to remove.
        fundupdate.Updater.GetServerIni.BackupStamp = "20260101000000"
        Directory.CreateDirectory(Install.Share & "TmpUpdatesServer/20260101000000")
        ' The first exit question is answered No and the second Yes, so only the second click
        ' closes the window.
        Using Window As New fundupdate.frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.No), Dialogs.Reply(DialogResult.Yes))
            Window.Show()
            Window.mnExit.PerformClick()
            Assert.False(Window.IsDisposed)
            Window.mnExit.PerformClick()
            Assert.True(Window.IsDisposed)
            Assert.Equal(2, Answers.Texts.Count)
        End Using
        Assert.Contains("Fundraiser Live Updates shutdown", Install.ReadLog())
        ' The recorded backup folder is gone once the window has closed.
        Assert.False(Directory.Exists(Install.Share & "TmpUpdatesServer/20260101000000"))
    End Sub

    <Fact>
    Public Sub ProxySettingsAreShownSavedOnOkAndUsedForTheChecks()
        Install.Reset()
        ' The .invalid host never resolves, so the checks below can only succeed through the local
        ' proxy.
        Install.SetValue("AutoUpdateURL", "http://updates.invalid/")
        ' Port 0 lets the system pick a free port, which is read back next and saved as the proxy
        ' port.
        Dim Proxy As New TcpListener(Net.IPAddress.Loopback, 0)
        Proxy.Start()
        Dim Port As Integer = CType(Proxy.LocalEndpoint, Net.IPEndPoint).Port
        Dim Ini As New fundupdate.SettingsIni(fundupdate.Settings.SettingsFile)
        Ini.ProxyAddress = "127.0.0.1"
        Ini.ProxyPort = Port
        Dim Served As New List(Of String)
        Proxy.BeginAcceptTcpClient(AddressOf New ProxyAnswer(Proxy, Served).Serve, Nothing)
        Using Window As New fundupdate.frmMainWindow, Answers As New Dialogs(
                Sub(Box)
                    ' The first settings dialog must show the saved port and keep the address box
                    ' disabled until the proxy box is ticked. It then ticks the box and saves with
                    ' OK.
                    Dim Settings As fundupdate.frmSettings = Box
                    Assert.Equal(Port.ToString(), Settings.txtPort.Text)
                    Assert.False(Settings.txtAddress.Enabled)
                    Settings.chkProxy.Checked = True
                    Settings.btnOK.PerformClick()
                End Sub,
                Sub(Box)
                    ' The second dialog changes the port to 1 but cancels, so the saved port stays
                    ' as it was.
                    CType(Box, fundupdate.frmSettings).txtPort.Text = "1"
                    CType(Box, fundupdate.frmSettings).btnCancel.PerformClick()
                End Sub)
            Window.Show()
            Assert.Contains(Window.mnSettings, Window.SystrayIcon.ContextMenu.MenuItems.Cast(Of MenuItem))
            Window.mnSettings.PerformClick()
            Window.mnSettings.PerformClick()
            Assert.True(Ini.ProxyEnabled)
            Assert.Equal(Port, Ini.ProxyPort)
            Window.mnUpdateNow.PerformClick()
            ' The proxy's site ini says version 5, above anything installed, so the tray reports
            ' updates.
            Assert.Equal("Fundraiser Live Updates: Updates Available", Window.SystrayIcon.Text)
            Assert.Contains("http://updates.invalid/testconnection.html", Served)
            Assert.Contains("http://updates.invalid/updates.ini", Served)
        End Using
        Proxy.Stop()
    End Sub

    ' A proxy that answers every request with a site ini of version 5.
    Private Class ProxyAnswer
        Private ReadOnly Listener As TcpListener
        Private ReadOnly Served As List(Of String)
        Public Sub New(ByVal Listener As TcpListener, ByVal Served As List(Of String))
            Me.Listener = Listener
            Me.Served = Served
        End Sub
        Public Sub Serve(ByVal Result As IAsyncResult)
            Try
                ' Each accepted connection is answered and then the next accept is started. Once
                ' the listener is stopped, the call throws ObjectDisposedException and the loop
                ' ends.
                Answer(Listener.EndAcceptTcpClient(Result))
                Listener.BeginAcceptTcpClient(AddressOf Serve, Nothing)
            Catch Stopped As ObjectDisposedException
            End Try
        End Sub
        Private Sub Answer(ByVal Connection As TcpClient)
            Using Client As TcpClient = Connection, Stream As NetworkStream = Client.GetStream()
                Dim Request As New StreamReader(Stream)
                Served.Add(Request.ReadLine().Split(" "c)(1))
                ' Reads the headers up to the blank line. VB's <> treats a Nothing from a closed
                ' stream as empty, so the loop also ends there.
                While Request.ReadLine() <> String.Empty
                End While
                Dim Body As String = "[updates]" & vbCrLf & "latest_version=5" & vbCrLf
                ' Content-Length counts characters, which equal bytes in ASCII: 9 + 2 + 16 + 2 =
                ' 29 for this body.
                Dim Reply As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: " & Body.Length & vbCrLf & vbCrLf & Body)
                Stream.Write(Reply, 0, Reply.Length)
            End Using
        End Sub
    End Class

    <Fact>
    Public Sub AboutOpensAndCloses()
        ' The dialog handler presses Cancel as soon as the box appears, so ShowDialog returns
        ' Cancel.
        Using Box As New fundupdate.AboutBox, Answers As New Dialogs(Sub(Shown) CType(Shown, fundupdate.AboutBox).btnCancel.PerformClick())
            Assert.Equal(DialogResult.Cancel, Box.ShowDialog())
            Assert.Contains("Fundraiser", Box.TextBox1.Text)
        End Using
    End Sub

End Class
