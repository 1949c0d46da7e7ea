Imports fundupdate

Public Class UpdaterTests

    <Fact>
    Public Sub ChecksCompareTheClientTheServerAndTheSite()
        Install.Reset()
        Dim U As New Updater
        ' On a fresh install the client and the server have nothing pending, while the site offers
        ' version 2.
        Assert.False(U.CheckLocalUpdates() Or U.CheckServerUpdates())
        Assert.True(U.CheckRemoteUpdates())
        Assert.Equal(2, U.GetRemoteIni.LatestVersion)
        ' The changelog file written by the remote check names the version it found.
        Assert.Contains("Fundraiser 7.0.2", File.ReadAllText(U.GetChangeLogLocation()))
        ' Once the server knows of version 2, the site has nothing newer, but the server has a
        ' version that is not installed.
        Updater.GetServerIni.LatestVersion = 2
        Assert.False(U.CheckRemoteUpdates())
        Assert.True(U.CheckServerUpdates())
        ' Installing 2 on the server leaves only the client behind.
        Updater.GetServerIni.InstalledVersion = 2
        Assert.False(U.CheckServerUpdates())
        Assert.True(U.CheckLocalUpdates())
        U.GetLocalIni.InstalledVersion = 2
        Assert.False(U.CheckLocalUpdates())
        ' A new Updater picks up the changed URL. With nothing answering there and the server's
        ' latest reset to 0, the remote check returns False.
        Install.SetValue("AutoUpdateURL", "http://127.0.0.1:9/")
        Updater.GetServerIni.LatestVersion = 0
        Assert.False(New Updater().CheckRemoteUpdates())
    End Sub

    <Fact>
    Public Sub CheckUpdateFilesDownloadsAgainFromTheFirstMissingPackage()
        Install.Reset()
        Install.ServerHasPackages(2)
        ' Package 2 is removed and a partial update.exe is left in the temporary folder.
        Directory.Delete(Install.Share & "Updates/2", True)
        Directory.CreateDirectory(Install.Share & "TmpUpdatesServer")
        File.WriteAllText(Install.Share & "TmpUpdatesServer/update.exe", "part")
        Dim Lines As New Progress
        Call New Updater().CheckUpdateFiles(Lines)
        ' LatestVersion drops to 1, the last package still present, so version 2 counts as not yet
        ' downloaded. One progress line is written and the partial file is deleted.
        Assert.Equal(1, Updater.GetServerIni.LatestVersion)
        Assert.Single(Lines.Lines)
        Assert.False(File.Exists(Install.Share & "TmpUpdatesServer/update.exe"))
    End Sub

    <Fact>
    Public Sub RemoteUpdateDownloadsAndUnpacksAPackage()
        Install.Reset()
        Dim U As New Updater
        U.CheckRemoteUpdates()
        ' The second argument is the message shown if the assertion fails.
        Assert.True(U.RemoteUpdate(2, New Progress), U.LastError)
        Assert.True(File.Exists(Install.Share & "Updates/2/dataupdater.exe"))
        Assert.True(File.Exists(Install.Share & "Updates/2/system/fundctl.ocx"))
        Assert.False(File.Exists(Install.Share & "TmpUpdatesServer/update.exe"))
        Assert.Equal(2, Updater.GetServerIni.LatestVersion)
        Assert.Equal("Fundraiser 7.0.2", Updater.GetServerIni.GetVersionName(2))
        ' The site has no version 3, so the download fails with a 404 in LastError.
        Assert.False(U.RemoteUpdate(3, New Progress))
        Assert.Contains("404", U.LastError)
    End Sub

    <Fact>
    Public Sub BackupThenRollbackRestoresTheDatabaseAndTheClient()
        Install.Reset()
        File.WriteAllText(Install.Client & "fund.exe", "client 0")
        Directory.CreateDirectory(Install.Share & "Updates")
        Dim U As New Updater
        ' And is used rather than AndAlso, so the local backup runs even if the server backup
        ' fails.
        Assert.True(U.ServerBackup(1, New Progress) And U.LocalBackup(1, New Progress))
        ' A backup that has been taken sets Succeeded to 99 in both inis.
        Assert.Equal(99, Updater.GetServerIni.Succeeded)
        Assert.Equal(99, U.GetLocalIni.Succeeded)
        File.WriteAllText(Install.Database, "database 1")
        File.WriteAllText(Install.Client & "fund.exe", "client 1")
        ' Cleanup while Succeeded is still 99 returns True but leaves the backups, since the
        ' rollbacks below still restore from them.
        Assert.True(Updater.ServerCleanup(U.TimeStamp))
        Assert.True(U.LocalCleanUp())
        Assert.True(U.ServerRollBack(Updater.GetServerIni.BackupStamp, New Progress), U.LastError)
        Assert.True(U.LocalRollBack(U.GetLocalIni.BackupStamp, New Progress), U.LastError)
        Assert.Equal("database 0", File.ReadAllText(Install.Database))
        Assert.Equal("client 0", File.ReadAllText(Install.Client & "fund.exe"))
        ' The rollback resets the server's Succeeded to 0.
        Assert.Equal(0, Updater.GetServerIni.Succeeded)
        ' After the rollback, the same cleanups remove both backup folders.
        Assert.True(Updater.ServerCleanup(U.TimeStamp) And U.LocalCleanUp())
        Assert.False(Directory.Exists(Install.Share & "TmpUpdatesServer/" & U.TimeStamp))
        Assert.False(Directory.Exists(Install.Client & "AppBackup"))
    End Sub

    <Fact>
    Public Sub ABackupIsNotTakenWhenAFileCannotBeCopiedOrItIsAborted()
        Install.Reset()
        Directory.CreateDirectory(Install.Share & "Updates")
        ' An exclusive lock on the database makes its copy fail, so the backup returns False.
        Using Database As New FileStream(Install.Database, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Assert.False(New Updater().ServerBackup(1, New Progress))
        End Using
        Using Archive As New FileStream(Install.Share & "data/archive.db", FileMode.Create)
            ' 3L << 30 is 3,221,225,472 bytes, above Integer.MaxValue of 2,147,483,647.
            Archive.SetLength(3L << 30)
        End Using
        Dim Counted As New Progress With {.Aborted = True}
        ' The progress is already aborted, so the backup stops after counting and returns False.
        Assert.False(New Updater().ServerBackup(1, Counted))
        ' Every file is counted, the one over 2 GB too.
        Assert.Equal(2, Counted.Total)
        ' Neither failed attempt recorded a backup.
        Assert.Equal(0, Updater.GetServerIni.Succeeded)
    End Sub

    <Fact>
    Public Sub AFailingDataUpdaterLeavesTheDatabaseVersion()
        Install.Reset()
        Install.ServerHasPackages(1)
        ' Without the data folder the data updater exits with code 1, and the update reports that
        ' code.
        Directory.Delete(Install.Share & "data", True)
        Dim U As New Updater
        Assert.False(U.ServerUpdate(1, New Progress))
        Assert.Contains("code 1", U.LastError)
        ' The database version is not raised when the update fails.
        Assert.Equal(0, Updater.GetServerIni.InstalledVersion)
    End Sub

    <Fact>
    Public Sub AFailingRegistrationNamesTheLibrary()
        Install.Reset()
        Directory.CreateDirectory(Install.Client & "system")
        File.WriteAllText(Install.Client & "system/good.ocx", "library")
        Dim U As New Updater
        ' With only a real library file present, registration succeeds.
        Assert.True(U.InstallLibrarys(New Progress), U.LastError)
        ' A symbolic link to a file that does not exist makes that library's registration fail,
        ' and the error names it.
        Process.Start("ln", "-s missing.ocx " & Install.Client & "system/broken.ocx").WaitForExit()
        Assert.False(U.InstallLibrarys(New Progress))
        Assert.Contains("broken.ocx", U.LastError)
    End Sub

End Class
