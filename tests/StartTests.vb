''' <summary>
''' Starts the main window against a freshly reset install and checks what startup does: the tray
''' icon is shown, the launch is logged, a first check runs at once, and the settings file's
''' Frequency sets the update timer. A second process of the same program is started while the first
''' still runs, and it must exit by itself. A database folder that does not exist, or a polling icon
''' that has been moved away, must leave the window hidden. In the first case a dialog is shown, and
''' in the second an error is logged.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartShowsTheTrayIconLogsAndMakesItsFirstCheck()
        Install.Reset()
        ' Frequency is in minutes: 30 gives 30 * 60 * 1000 = 1,800,000 ms on the timer.
        File.WriteAllText(fundupdate.Settings.SettingsFile, "[AutoUpdate]" & vbNewLine & "Frequency=30")
        Using Window As New fundupdate.frmMainWindow
            Window.Show()
            Assert.True(Window.SystrayIcon.Visible)
            Assert.Contains("Fundraiser Live Updates launched", Install.ReadLog())
            Assert.Equal("Fundraiser Live Updates: Updates Available", Window.SystrayIcon.Text)
            ' The first check runs during Show, so its page is already written to the share when
            ' Show returns.
            Assert.True(File.Exists(Install.Share & "Updates/updateinfo.html"))
            Assert.Equal(30 * 60 * 1000, Window.UpdateTimer.Interval)
        End Using
        ' A Frequency of 0 is not used as given; the timer falls back to 10 minutes, 600,000 ms.
        File.WriteAllText(fundupdate.Settings.SettingsFile, "[AutoUpdate]" & vbNewLine & "Frequency=0")
        Using Window As New fundupdate.frmMainWindow
            Window.Show()
            Assert.Equal(10 * 60 * 1000, Window.UpdateTimer.Interval)
        End Using
    End Sub

    <Fact>
    Public Sub ASecondCopyClosesAtOnce()
        Install.Reset(Nothing)
        Dim Program As String = Path.GetDirectoryName(GetType(fundupdate.Updater).Assembly.Location) & "/fundupdate.exe"
        Dim First As Process = Process.Start(Install.Root & "/fundupdate", Program)
        Try
            Assert.True(Install.WaitFor(Function() Install.ReadLog().Contains("launched")))
            Dim Second As Process = Process.Start(Install.Root & "/fundupdate", Program)
            ' The second copy must exit by itself within 30 seconds while the first keeps running,
            ' and only the first logs a launch.
            Assert.True(Second.WaitForExit(30000))
            Assert.False(First.HasExited)
            Assert.Single(Text.RegularExpressions.Regex.Matches(Install.ReadLog(), "launched"))
        Finally
            ' Killing in Finally stops the first copy even when an assertion above fails.
            First.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AMissingFolderOrIconStopsIt()
        Install.Reset()
        ' Points the database at a folder that does not exist on the share.
        Install.SetValue("Database", Install.Share & "gone/data\")
        Using Window As New fundupdate.frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.OK))
            Window.Show()
            Assert.True(Install.WaitFor(Function() Answers.Texts.Count = 1))
            Assert.Contains("installed and activated", Answers.Texts(0))
            Assert.False(Window.Visible)
        End Using
        Install.Reset()
        Dim Icon As String = Path.GetDirectoryName(Application.ExecutablePath) & "/polling.ico"
        ' The icon is moved back in Finally, so later tests still find it.
        File.Move(Icon, Icon & ".away")
        Try
            Using Window As New fundupdate.frmMainWindow
                Window.Show()
                Assert.Contains("Error loading icons", Install.ReadLog())
                Assert.DoesNotContain("launched", Install.ReadLog())
                Assert.False(Window.Visible)
            End Using
        Finally
            File.Move(Icon & ".away", Icon)
        End Try
    End Sub

End Class
