Imports fundupdate

Public Class UpdateTests

    ' The log list, an entry a line, with its result mark (1 pass, 2 non-vital failure, 0 failure).
    Private Shared Function Marks(ByVal Window As frmMainWindow) As String
        ' ImageIndex -1 means the entry has no mark; the assertions below expect it on plain
        ' messages such as Update Complete.
        Return String.Join(vbLf, Window.lstLog.Items.Cast(Of ListViewItem).Select(Function(Item) Item.Text.Trim() & "#" & Item.ImageIndex))
    End Function

    Private Shared Function RunUpdate(ByVal Window As frmMainWindow) As String
        Window.Show()
        Window.btnDownload.PerformClick()
        ' Waits for either end state of a run: up to date after success, or Stopped after a
        ' failure or an abort.
        Assert.True(Install.WaitFor(Function() Window.SystrayIcon.Text.EndsWith("up to date") Or Window.SystrayIcon.Text.EndsWith("Stopped")))
        Return Marks(Window)
    End Function

    <Fact>
    Public Sub UpdateAppliesTheServersPackagesToTheDatabaseAndTheClient()
        Install.Reset()
        Install.ServerHasPackages(2)
        Using Window As New frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.OK))
            Dim Log As String = RunUpdate(Window)
            ' Exactly one dialog is shown: the confirmation asking that nobody is using
            ' Fundraiser.
            Assert.Contains("nobody is using Fundraiser", Answers.Texts.Single())
            ' There are two matches, one for each of the two packages, and each ends with a passed
            ' cleanup and a completion line.
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(Log, "Cleaning up install#1\nUpdate Complete.#-1").Count)
            Assert.DoesNotContain("#0", Log)
            Assert.DoesNotContain("#2", Log)
            Assert.EndsWith("Fundraiser is up to date.#-1", Log)
        End Using
        ' Each line of the data log ends with a package folder. The last 9 characters, after
        ' backslashes become slashes, are Updates/1 and Updates/2, in that order.
        Assert.Equal({"Updates/1", "Updates/2"}, File.ReadAllLines(Install.Share & "data/dataupdates.log").Select(Function(Line) Line.Replace("\", "/").Substring(Line.Length - 9)))
        Assert.Equal(2, Updater.GetServerIni.InstalledVersion)
        ' Succeeded is 1 after a finished run, while a backup that has been taken leaves 99.
        Assert.Equal(1, Updater.GetServerIni.Succeeded)
        Dim Client As New UpdateIni(Install.Client & "updates.ini")
        Assert.Equal(2, Client.InstalledVersion)
        Assert.Equal("Fundraiser 7.0.2", Client.GetVersionName(2))
        Assert.Contains("version 2", File.ReadAllText(Install.Client & "fundraiser.txt"))
        Assert.True(File.Exists(Install.Client & "system/fundctl.ocx"))
        ' No backup folder is left on the share or on the client after success.
        Assert.Empty(Directory.GetDirectories(Install.Share & "TmpUpdatesServer"))
        Assert.False(Directory.Exists(Install.Client & "AppBackup") Or Directory.Exists(Install.Client & "TmpUpdates"))
        Assert.Contains("Update Complete.", Install.ReadLog())
    End Sub

    <Fact>
    Public Sub ACancelledConfirmationOrARunningFundraiserStartNothing()
        Install.Reset()
        Install.ServerHasPackages(2)
        ' A copy of sleep is placed at the fund path, so starting it gives a running process under
        ' that name.
        File.Copy("/bin/sleep", Install.Root & "/test/fund")
        ' The first confirmation is cancelled. The second is accepted, and the third dialog then
        ' reports the running process.
        Using Window As New frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.Cancel), Dialogs.Reply(DialogResult.OK), Dialogs.Reply(DialogResult.OK))
            Window.Show()
            Window.btnDownload.PerformClick()
            Dim Fund As Process = Process.Start(Install.Root & "/test/fund", "60")
            Window.btnDownload.PerformClick()
            Fund.Kill()
            Assert.Equal("Fundraiser is running, please close it then try again.", Answers.Texts(2))
            ' Neither click may start a run, so the log list stays empty through the wait.
            Assert.False(Install.WaitFor(Function() Window.lstLog.Items.Count > 0, 2))
        End Using
    End Sub

    <Fact>
    Public Sub TheRefusingLicenceHaltsTheDownload()
        Install.Reset()
        Using Window As New frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.OK))
            ' No packages are on the share here, so the run must fetch them from the site and is
            ' refused at the licence check.
            Dim Log As String = RunUpdate(Window)
            Assert.Contains("Your Fundraiser support license has expired, please contact Prinofen to renew it#-1", Log)
            Assert.EndsWith("Update Failed.#-1" & vbLf & "Please contact Fundraiser support if the problem persists#-1", Log)
            Assert.Equal("Fundraiser Live Updates: Updates Stopped", Window.SystrayIcon.Text)
            ' The scheduled checks go on after the run.
            Window.UpdateTimer.Interval = 100
            ' A 100 ms interval makes the next scheduled check fire within the wait.
            Assert.True(Install.WaitFor(Function() Window.SystrayIcon.Text.EndsWith("Updates Available"), 5))
        End Using
        ' The refused run downloads nothing into the share.
        Assert.False(Directory.Exists(Install.Share & "Updates/1"))
    End Sub

    <Fact>
    Public Sub AFailingDataUpdaterRollsTheDatabaseBack()
        Install.Reset()
        Install.ServerHasPackages(2)
        ' Package 1 loses its data updater, so the database step fails and the server is rolled
        ' back.
        File.Delete(Install.Share & "Updates/1/dataupdater.exe")
        Using Window As New frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.OK))
            Dim Log As String = RunUpdate(Window)
            Assert.Contains("Updating Database#0" & vbLf & "Attempting server rollback (This may take some time depending on the size of your database.)#1", Log)
            ' No client step runs once the database step has failed.
            Assert.DoesNotContain("Client", Log)
        End Using
        Assert.Equal(0, Updater.GetServerIni.InstalledVersion)
        Assert.Equal(0, Updater.GetServerIni.Succeeded)
        ' The database content from before the run is back.
        Assert.Equal("database 0", File.ReadAllText(Install.Database))
        Assert.Empty(Directory.GetDirectories(Install.Share & "TmpUpdatesServer"))
    End Sub

    <Fact>
    Public Sub WithoutASakOnlyTheClientIsUpdatedAndAFailureRollsItBack()
        Install.Reset(Nothing)
        Install.ServerHasPackages(2)
        ' The server already reports version 2, so only the client is behind.
        Updater.GetServerIni.InstalledVersion = 2
        File.WriteAllText(Install.Client & "fundraiser.txt", "client 0")
        ' With package 1 moved away, the client update fails and the local rollback runs.
        Directory.Move(Install.Share & "Updates/1", Install.Share & "Updates/1.away")
        Using Window As New frmMainWindow, Answers As New Dialogs()
            Dim Log As String = RunUpdate(Window)
            Assert.Contains("Updating Up Client application#0", Log)
            Assert.Contains("Attempting local rollback#1", Log)
        End Using
        ' The client file is back to its content from before the run, and its ini records no
        ' success.
        Assert.Equal("client 0", File.ReadAllText(Install.Client & "fundraiser.txt"))
        Assert.Equal(0, New UpdateIni(Install.Client & "updates.ini").Succeeded)
        ' With the package back, a second run finishes and shows no dialog at all.
        Directory.Move(Install.Share & "Updates/1.away", Install.Share & "Updates/1")
        Using Window As New frmMainWindow, Answers As New Dialogs()
            Assert.EndsWith("Fundraiser is up to date.#-1", RunUpdate(Window))
            Assert.Empty(Answers.Texts)
        End Using
        Assert.Contains("version 2", File.ReadAllText(Install.Client & "fundraiser.txt"))
        ' The database was never touched, so no data log exists.
        Assert.False(File.Exists(Install.Share & "data/dataupdates.log"))
    End Sub

    <Fact>
    Public Sub CancelStopsTheRunAtItsNextCheck()
        Install.Reset()
        Install.ServerHasPackages(2)
        ' 1500 extra files make the database backup last long enough for Cancel to be pressed
        ' during it.
        For Table As Integer = 1 To 1500
            File.WriteAllText(Install.Share & "data/table" & Table, "rows")
        Next
        ' OK confirms the run and Yes answers the cancel question.
        Using Window As New frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.OK), Dialogs.Reply(DialogResult.Yes))
            Window.Show()
            Window.btnDownload.PerformClick()
            Assert.True(Install.WaitFor(Function() Marks(Window).Contains("Backing up database")))
            Window.btnCancel.PerformClick()
            Assert.True(Install.WaitFor(Function() Window.SystrayIcon.Text.EndsWith("Stopped")))
            Assert.Contains("Update Aborted.#-1", Marks(Window))
            ' The aborted run leaves the server version at 0.
            Assert.Equal(0, Updater.GetServerIni.InstalledVersion)
            ' A manual check after the abort still finds the updates.
            Window.mnUpdateNow.PerformClick()
            Assert.Equal("Fundraiser Live Updates: Updates Available", Window.SystrayIcon.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartOffersToRestoreAFailedUpdate()
        Install.Reset()
        Directory.CreateDirectory(Install.Share & "Updates")
        Dim Server As UpdateIni = Updater.GetServerIni(), Client As New UpdateIni(Install.Client & "updates.ini")
        ' Both inis record the same stamp with Succeeded 99, the value that a taken but unfinished
        ' backup leaves. Both backup folders hold the content to restore.
        Server.BackupStamp = "20260101000000"
        Server.Succeeded = 99
        Client.BackupStamp = "20260101000000"
        Client.Succeeded = 99
        Directory.CreateDirectory(Install.Share & "TmpUpdatesServer/20260101000000")
        File.WriteAllText(Install.Share & "TmpUpdatesServer/20260101000000/fundraiser.db", "database 0")
        Directory.CreateDirectory(Install.Client & "AppBackup/20260101000000")
        File.WriteAllText(Install.Client & "AppBackup/20260101000000/fundraiser.txt", "client 0")
        ' The live database differs from the backup, so a restore can be seen.
        File.WriteAllText(Install.Database, "database 1")
        ' Refusing the restore closes the window during Show.
        Using Window As New frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.No))
            Window.Show()
            Assert.True(Window.IsDisposed)
        End Using
        Using Window As New frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.Yes))
            Window.Show()
            Assert.True(Install.WaitFor(Function() Marks(Window).Contains("Rollback complete")))
            ' The server is restored first, then the client, and the tray shows Stopped
            ' afterwards.
            Assert.Equal("Attempting server rollback#1" & vbLf & "Attempting Local rollback#1" & vbLf & "Rollback complete#-1", Marks(Window))
            Assert.Equal("Fundraiser Live Updates: Updates Stopped", Window.SystrayIcon.Text)
        End Using
        Assert.Equal("database 0", File.ReadAllText(Install.Database))
        Assert.Equal("client 0", File.ReadAllText(Install.Client & "fundraiser.txt"))
        ' The restore resets both Succeeded values to 0.
        Assert.Equal(0, Server.Succeeded + Client.Succeeded)
    End Sub

End Class
