Imports System.Net

Public Class RulesTests

    <Fact>
    Public Sub IniFileGivesDefaultsAndReadsWhatAnotherInstanceWrote()
        Install.Reset()
        Dim Path As String = Install.Client & "rules.ini"
        ' Reader is made before anything is written, so its later results show that it reads the
        ' file on each get rather than keeping what it saw when it was created.
        Dim Reader As New fundupdate.UpdateIni(Path)
        ' With no installed key written yet, the given default comes back, 7 here.
        Assert.Equal(7, Reader.GetInteger("updates", "installed", 7))
        Dim Writer As New fundupdate.UpdateIni(Path)
        Writer.InstalledVersion = 3
        Writer.SetVersionName(3, "Three")
        ' The second write replaces the first, so Reader must report 4, not 3.
        Writer.InstalledVersion = 4
        Assert.Equal(4, Reader.InstalledVersion)
        Assert.Equal("Three", Reader.GetVersionName(3))
        ' A version with no stored name falls back to version_ followed by its number.
        Assert.Equal("version_5", Reader.GetVersionName(5))
        ' LatestVersion reads as 0 when it has never been written.
        Assert.Equal(0, Reader.LatestVersion)
    End Sub

    <Fact>
    Public Sub UpdateConFailsOnAShortDownloadNoConnectionAndTheRefusingLicence()
        Install.Reset()
        Dim Con As New fundupdate.UpdateCon
        Assert.False(Con.CheckSak("TEST-SAK", Install.SiteUrl))
        ' Nothing answers on port 9 of the loopback address here, so both the connection check and
        ' the download must return False.
        Assert.False(Con.CheckConnection("http://127.0.0.1:9/testconnection.html"))
        Assert.False(Con.DownloadFile("http://127.0.0.1:9/", "updates.ini", Install.Client, Nothing))

        Dim Server As New HttpListener
        ' The port is one above FUNDUPDATE_PORT. VB adds a String and an Integer as numbers, so a
        ' value of 8080 gives port 8081.
        Server.Prefixes.Add("http://127.0.0.1:" & (Environment.GetEnvironmentVariable("FUNDUPDATE_PORT") + 1) & "/")
        Server.Start()
        Dim Answer As IAsyncResult = Server.BeginGetContext(
            Sub(Result)
                Dim Context As HttpListenerContext = Server.EndGetContext(Result)
                Context.Response.ContentLength64 = 100
                ' New Byte(49) holds 50 bytes, half the declared length of 100, and Abort cuts the
                ' connection before the rest is sent.
                Context.Response.OutputStream.Write(New Byte(49) {}, 0, 50)
                Context.Response.Abort()
            End Sub, Nothing)
        Assert.False(Con.DownloadFile(Server.Prefixes.First(), "update.exe", Install.Client, New Progress))
        ' The short file stays on disk with the 50 bytes that did arrive.
        Assert.Equal(50, New FileInfo(Install.Client & "update.exe").Length)
        Assert.Contains("lenght", Con.LastError)
        Server.Close()
    End Sub

    <Fact>
    Public Sub DirectoryCopyStopsWhenAborted()
        Install.Reset()
        Dim Aborted As New Progress With {.Aborted = True}
        ' With Aborted already set, the copy still returns True but copies no file. The
        ' destination folder is still made, since GetFiles would throw if it were absent.
        Assert.True(fundupdate.ShellOp.DirectoryCopy(Install.Share & "data", Install.Client & "copy", True, Aborted))
        Assert.Empty(Directory.GetFiles(Install.Client & "copy"))
        fundupdate.ShellOp.DirectoryCopy(Install.Share & "data", Install.Client & "copy", True, New Progress)
        Assert.Equal("database 0", File.ReadAllText(Install.Client & "copy/fundraiser.db"))
    End Sub

    <Fact>
    Public Sub LocalServerPathIsTheDatabasePathBeforeItsDataFolder()
        Install.Reset()
        Install.SetValue("Database", "/srv/Shares/Fundraiser/DATA\")
        ' The trailing DATA\ is removed, upper case and backslash included, leaving the path up to
        ' the share folder.
        Assert.Equal("/srv/Shares/Fundraiser/", fundupdate.Settings.LocalServerPath)
    End Sub

End Class
