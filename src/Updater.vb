Imports System.IO
Imports System.IO.Compression

''' <summary>
''' The update steps: the checks against the client's, the server's and the site's inis, the
''' download of a version's package, and the backup, update and rollback of the database and the
''' client. Every step that fails sets LastError and returns False.
''' </summary>
Public Class Updater

    ''' <summary>
    ''' Stamp of this run, fourteen digits from year to second, that names both the database backup
    ''' folder and the client backup folder and is stored as each ini's BackupStamp, so a later
    ''' rollback can be given the folder this run filled.
    ''' </summary>
    Private _TimeStamp As String
    Private _LastError As String
    Private _Con As UpdateCon

    Public Sub New()
        _TimeStamp = Now.ToString("yyyyMMddHHmmss")
        _Con = New UpdateCon
    End Sub

    Public ReadOnly Property TimeStamp() As String
        Get
            Return _TimeStamp
        End Get
    End Property

    Public ReadOnly Property LastError() As String
        Get
            Return _LastError
        End Get
    End Property

    Public Function GetLocalIni() As UpdateIni
        Return New UpdateIni(Settings.AppDirectory & Settings.UpdateFile)
    End Function

    Public Shared Function GetServerIni() As UpdateIni
        Return New UpdateIni(Settings.LocalServerUpdates & Settings.ServerUpdateFile)
    End Function

    Public Function GetRemoteIni() As UpdateIni
        Return New UpdateIni(Settings.LocalServerUpdates & Settings.UpdateFile)
    End Function

    Public Function GetChangeLogLocation() As String
        Return Settings.LocalServerUpdates & Settings.ChangelogFile
    End Function

    Public Function AllowRemoteUpdates() As Boolean
        Return Not String.IsNullOrEmpty(Settings.SakCode)
    End Function

    Public Function CheckLocalUpdates() As Boolean
        ' True when the client lags the database, e.g. client at 1 and database at 2; LocalUpdate
        ' then catches the client up from the packages already on the share.
        Return GetLocalIni.InstalledVersion < GetServerIni.InstalledVersion
    End Function

    Public Function CheckServerUpdates() As Boolean
        ' True when the share holds unpacked packages beyond what the database has, e.g. installed
        ' 0 and latest 2, as the tests' ServerHasPackages(2) leaves it.
        Return GetServerIni.InstalledVersion < GetServerIni.LatestVersion
    End Function

    Public Function CheckRemoteUpdates() As Boolean
        ' AndAlso fetches the change log only after the site's ini came down, and neither download
        ' gets a callback; the comparison then reads the freshly downloaded ini against the latest
        ' version the share holds.
        If Not (_Con.DownloadFile(Settings.AutoUpdaterURL, Settings.UpdateFile, Settings.LocalServerUpdates, Nothing) AndAlso _
                _Con.DownloadFile(Settings.AutoUpdaterURL, Settings.ChangelogFile, Settings.LocalServerUpdates, Nothing)) Then
            _LastError = _Con.LastError
            Return False
        End If
        Return GetRemoteIni.LatestVersion > GetServerIni.LatestVersion
    End Function

    Public Function CheckSak() As Boolean
        If _Con.CheckSak(Settings.SakCode, Settings.ECommURL) Then Return True
        _LastError = "license expired " & _Con.LastError
        Return False
    End Function

    ' A version between the database's and the newest downloaded one whose package folder is
    ' missing makes it the next download; a package left in the scratch folder goes.
    Public Sub CheckUpdateFiles(ByVal Callback As IProgressCallBack)
        Dim ServerIni As UpdateIni = GetServerIni()
        Dim Version As Integer
        ' Example: installed 1, latest 4 and folder 3 missing sets latest to 2 and stops, so
        ' versions 3 and 4 count as not downloaded again; when installed already equals latest the
        ' loop does not run.
        For Version = ServerIni.InstalledVersion + 1 To ServerIni.LatestVersion
            If Not Directory.Exists(Settings.LocalServerUpdates & Version) Then
                ServerIni.LatestVersion = Version - 1
                Callback.LogText(String.Format("Update {0} is missing and will be downloaded again", Version), False)
                Exit For
            End If
        Next
        ' RemoteUpdate deletes the package once it is unpacked, so one still here comes from a run
        ' that stopped before that.
        If File.Exists(Settings.LocalServerTempPath & Settings.UpdateExecutable) Then File.Delete(Settings.LocalServerTempPath & Settings.UpdateExecutable)
    End Sub

    Public Function RemoteUpdate(ByVal Version As Integer, ByVal Callback As IProgressCallBack) As Boolean
        Dim Package As String = Settings.LocalServerTempPath & Settings.UpdateExecutable
        Dim Target As String = Settings.LocalServerUpdates & Version
        Try
            ' The package for version 3 comes from the "3/" folder under the site address and
            ' lands in the scratch folder under the name CheckUpdateFiles clears.
            If Not _Con.DownloadFile(Settings.AutoUpdaterURL & Version & "/", Settings.UpdateExecutable, Settings.LocalServerTempPath, Callback) Then
                _LastError = _Con.LastError
                Return False
            End If
            ' ExtractToDirectory fails on files that already exist, so a folder left by an earlier
            ' attempt at this version is removed first.
            If Directory.Exists(Target) Then Directory.Delete(Target, True)
            ZipFile.ExtractToDirectory(Package, Target)
            File.Delete(Package)
            ' The share's latest version moves only after the unpack succeeded; the version's name
            ' is copied from the site's ini that CheckRemoteUpdates downloaded.
            GetServerIni.LatestVersion = Version
            GetServerIni.SetVersionName(Version, GetRemoteIni.GetVersionName(Version))
            Return True
        Catch ex As Exception
            _LastError = ex.Message
            Return False
        End Try
    End Function

    Public Function ServerBackup(ByVal Version As Integer, ByVal Callback As IProgressCallBack) As Boolean
        If Not Copy(Settings.DataDirectory, Settings.LocalServerTempPath & _TimeStamp, Callback) Then Return False
        GetServerIni.BackupStamp = _TimeStamp
        ' 99 marks a backup that a restore may still need: ServerUpdate turns it to 1,
        ' ServerRollBack to 0, and ServerCleanup keeps the backup while it stays 99.
        GetServerIni.Succeeded = 99
        Return True
    End Function

    Public Function ServerUpdate(ByVal Version As Integer, ByVal Callback As IProgressCallBack) As Boolean
        Dim ExitCode As Integer
        Try
            ' The data folder is passed quoted and without its trailing backslash, because a
            ' backslash just before the closing quote would escape it and make the quote part of
            ' the argument.
            ExitCode = ShellOp.ShellExec(Settings.LocalServerUpdates & Version & "\" & Settings.DataUpdateExe, String.Format("""{0}""", Settings.DataDirectory.TrimEnd("\"c)))
        Catch ex As Exception
            _LastError = ex.Message
            Return False
        End Try
        ' A nonzero exit leaves the installed version and the 99 mark as they were, so the backup
        ' survives for ServerRollBack.
        If ExitCode <> 0 Then
            _LastError = String.Format("{0} exited with code {1}", Settings.DataUpdateExe, ExitCode)
            Return False
        End If
        GetServerIni.InstalledVersion = Version
        GetServerIni.Succeeded = 1
        Return True
    End Function

    Public Function ServerRollBack(ByVal Stamp As String, ByVal Callback As IProgressCallBack) As Boolean
        If Not Copy(Settings.LocalServerTempPath & Stamp, Settings.DataDirectory, Callback) Then Return False
        GetServerIni.Succeeded = 0
        Return True
    End Function

    ' The database backup of Stamp goes, unless a restore still needs it (succeeded = 99).
    Public Shared Function ServerCleanup(ByVal Stamp As String) As Boolean
        Dim Backup As String = Settings.LocalServerTempPath & Stamp
        Try
            ' An empty Stamp is skipped because the path would then be the whole scratch folder;
            ' failures return False without LastError, which this Shared method cannot set.
            If Stamp <> String.Empty AndAlso GetServerIni.Succeeded <> 99 AndAlso Directory.Exists(Backup) Then
                Directory.Delete(Backup, True)
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function LocalBackup(ByVal Version As Integer, ByVal Callback As IProgressCallBack) As Boolean
        If Not Copy(Settings.AppDirectory, Settings.AppBackupPath & _TimeStamp, Callback) Then Return False
        GetLocalIni.BackupStamp = _TimeStamp
        GetLocalIni.Succeeded = 99
        Return True
    End Function

    Public Function LocalUpdate(ByVal Version As Integer, ByVal Callback As IProgressCallBack) As Boolean
        ' The package is copied to the staging folder and from there over the client; AndAlso
        ' skips the second copy when the first fails, and the ini changes only after both
        ' succeeded.
        If Not (Copy(Settings.LocalServerUpdates & Version, Settings.TempPath, Callback) AndAlso _
                Copy(Settings.TempPath, Settings.AppDirectory, Callback)) Then Return False
        GetLocalIni.InstalledVersion = Version
        GetLocalIni.SetVersionName(Version, GetServerIni.GetVersionName(Version))
        GetLocalIni.Succeeded = 1
        Return True
    End Function

    ' Registers each library that the update brought into the client's system folder.
    Public Function InstallLibrarys(ByVal Callback As IProgressCallBack) As Boolean
        ' A missing system folder leaves the list empty, so Begin(0, 0) and True with nothing
        ' registered.
        Dim Libraries() As String = New String() {}
        If Directory.Exists(Settings.AppSystemPath) Then Libraries = Directory.GetFiles(Settings.AppSystemPath)
        Callback.Begin(0, Libraries.Length)
        Try
            For Each Library As String In Libraries
                ' Checked before each library; libraries registered before an abort or a failure
                ' stay registered.
                If Callback.IsAborted Then
                    _LastError = "Aborted"
                    Return False
                End If
                If Not ShellOp.RegisterLibrary(Library, String.Empty) Then
                    _LastError = String.Format("{0} could not be registered", Library)
                    Return False
                End If
                Callback.Increment(1)
            Next
        Catch ex As Exception
            _LastError = ex.Message
            Return False
        Finally
            ' TheEnd is called on each way out of the Try, the early returns from the loop
            ' included.
            Callback.TheEnd()
        End Try
        Return True
    End Function

    Public Function LocalRollBack(ByVal Stamp As String, ByVal Callback As IProgressCallBack) As Boolean
        If Not Copy(Settings.AppBackupPath & Stamp, Settings.AppDirectory, Callback) Then Return False
        GetLocalIni.Succeeded = 0
        Return True
    End Function

    ' The staging folder goes, and the client backups unless a restore still needs them.
    Public Function LocalCleanUp() As Boolean
        Try
            If Directory.Exists(Settings.TempPath) Then Directory.Delete(Settings.TempPath, True)
            ' Unlike ServerCleanup, which removes one stamp's folder, this removes the whole
            ' backup path with every stamp in it.
            If GetLocalIni.Succeeded <> 99 AndAlso Directory.Exists(Settings.AppBackupPath) Then
                Directory.Delete(Settings.AppBackupPath, True)
            End If
            Return True
        Catch ex As Exception
            _LastError = ex.Message
            Return False
        End Try
    End Function

    ' A copy counts only when it ran to its end, not stopped by the callback's abort.
    Private Function Copy(ByVal Source As String, ByVal Destination As String, ByVal Callback As IProgressCallBack) As Boolean
        If Not ShellOp.DirectoryCopy(Source, Destination, True, Callback) Then
            _LastError = String.Format("{0} could not be copied to {1}", Source, Destination)
            Return False
        End If
        ' Callback may be Nothing here; an abort seen once the copy returned turns its success
        ' into "Aborted".
        If Callback IsNot Nothing AndAlso Callback.IsAborted Then
            _LastError = "Aborted"
            Return False
        End If
        Return True
    End Function

End Class
