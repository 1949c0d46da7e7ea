''' <summary>
''' Drives the main window through its update checks on a fresh install from Install.Reset, reading
''' the outcome from the tray icon's text, the change-log page and the message boxes Dialogs caught.
''' The site address starts at Dead, which the tests show failing at Show, and is switched to the
''' served site before the menu or timer check. A manual check shows the change log while the timer
''' only changes the tray text; packages on the share or a client behind the database count as
''' updates. Printing expects a message only when no printer is installed.
''' </summary>
Public Class CheckTests

    Private Const Dead As String = "http://127.0.0.1:9/"

    <Fact>
    Public Sub CheckFromTheTrayMenuShowsTheChangeLogOfANewVersion()
        Install.Reset()
        Install.SetValue("AutoUpdateURL", Dead)
        Using Window As New fundupdate.frmMainWindow, Answers As New Dialogs()
            Window.Show()
            Assert.Equal("Fundraiser Live Updates: Unable to Connect to Server", Window.SystrayIcon.Text)
            Install.SetValue("AutoUpdateURL", Install.SiteUrl)
            Window.mnUpdateNow.PerformClick()
            Assert.Equal("Fundraiser Live Updates: Updates Available", Window.SystrayIcon.Text)
            Assert.Contains("Fundraiser 7.0.2", Tray.PageText(Window))
            Assert.Empty(Answers.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub TheTimerCheckOnlyShowsTheBalloon()
        Install.Reset()
        Install.SetValue("AutoUpdateURL", Dead)
        Using Window As New fundupdate.frmMainWindow
            Window.Show()
            Install.SetValue("AutoUpdateURL", Install.SiteUrl)
            Window.UpdateTimer.Interval = 100
            Assert.True(Install.WaitFor(Function() Window.SystrayIcon.Text.EndsWith("Updates Available")))
            Assert.Equal(String.Empty, Tray.PageText(Window))
        End Using
    End Sub

    <Fact>
    Public Sub NothingNewIsUpToDateWhilePackagesOrAClientBehindCountAsFound()
        Install.Reset()
        Install.ServerHasPackages(2)
        Using Window As New fundupdate.frmMainWindow
            Window.Show()
            Assert.Equal("Fundraiser Live Updates: Updates Available", Window.SystrayIcon.Text)
        End Using
        fundupdate.Updater.GetServerIni.InstalledVersion = 2
        Using Window As New fundupdate.frmMainWindow
            Window.Show()
            Assert.Equal("Fundraiser Live Updates: Updates Available", Window.SystrayIcon.Text)
        End Using
        Dim Client As New fundupdate.UpdateIni(Install.Client & "updates.ini")
        Client.InstalledVersion = 2
        Using Window As New fundupdate.frmMainWindow
            Window.Show()
            Assert.Equal("Fundraiser Live Updates: Fundraiser is up to date", Window.SystrayIcon.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreachableSiteIsToldOnAManualCheckOnlyAfterTheTestModeNotice()
        Install.Reset()
        Install.SetValue("AutoUpdateURL", Dead)
        Install.SetValue("UpdaterTest", "True")
        Using Window As New fundupdate.frmMainWindow, Answers As New Dialogs()
            Window.Show()
            Assert.Empty(Answers.Texts)
            Window.mnUpdateNow.PerformClick()
            Assert.Equal({"Test mode is activated.", "Unable to establish connection to the server. Please check your internet connection settings."}, Answers.Texts)
            Assert.Equal("Fundraiser Live Updates: Unable to Connect to Server", Window.SystrayIcon.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickAndBalloonShowTheChangeLogAndPrintPrintsIt()
        Install.Reset()
        Using Window As New fundupdate.frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.OK), Dialogs.Reply(DialogResult.OK))
            Window.Show()
            Assert.Equal(String.Empty, Tray.PageText(Window))
            Tray.Raise(Window.SystrayIcon, "DoubleClick", Window.SystrayIcon, EventArgs.Empty)
            Assert.Contains("Fundraiser 7.0.2", Tray.PageText(Window))
            Window.webUpdateDescription.Controls(0).Text = String.Empty
            Tray.Raise(Window.SystrayIcon, "BalloonClick", Window.SystrayIcon)
            Assert.Contains("Fundraiser 7.0.2", Tray.PageText(Window))
            Window.btnPrint.PerformClick()
            If Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
                Assert.Equal("No printers are installed.", Answers.Texts.Last())
            Else
                Assert.Empty(Answers.Texts)
            End If
        End Using
    End Sub

End Class
