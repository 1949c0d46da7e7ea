' Runs a tray-resident update client. On load it checks the log file, the install folders and the
' icons. If the local or server ini records Succeeded = 99, it offers a rollback; otherwise it
' checks for updates and starts a timer that checks again or repeats the balloon. The CurrentState
' property drives the tray icon, the tooltip, the buttons and the timer, and CheckForUpdates only
' proceeds from Running, NoConnection or Halted. Updates and rollbacks run on thread-pool workers
' that receive the form as their IProgressCallBack; each callback marshals onto the form's thread
' to write the on-screen and file logs, while InitWork and FinishWork keep workers from
' overlapping and let Cancel request an abort.
Imports System.Threading
Imports System.IO

Public Class frmMainWindow
    Implements IProgressCallBack

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Init is only the starting value; the setter has no branch for it, so assigning Init changes
    ''' nothing on screen.
    ''' </summary>
    Private Enum AppState
        Running = &H0
        UpdateReady = &H1
        Checking = &H2
        Updating = &H3
        NoConnection = &H4
        RollBack = &H5
        Halted = &H6
        Init = &H7
    End Enum
    Private Property CurrentState() As AppState
        Get
            Return _CurrentState
        End Get
        Set(ByVal Value As AppState)
            ' The setter is called from worker threads too; it sets the controls, the tray icon
            ' and the timer on the form's thread.
            If Me.InvokeRequired Then
                ' Invoke blocks the calling worker until the form thread has run the setter, so
                ' the new state is in place when the worker continues.
                Me.Invoke(New MethodInvoker(Sub() CurrentState = Value))
                Return
            End If
            _CurrentState = Value

            ' Checking and NoConnection change only the tray icon and tooltip, leaving the buttons
            ' as the previous state set them.
            Select Case _CurrentState
                Case AppState.Checking
                    Me.SystrayIcon.Icon = PollingIcon
                    Me.SystrayIcon.Text = "Fundraiser Live Updates: Looking for Updates ..."

                Case AppState.NoConnection
                    Me.SystrayIcon.Text = "Fundraiser Live Updates: Unable to Connect to Server"
                    Me.SystrayIcon.Icon = ErrorIcon

                Case AppState.Running
                    Me.SystrayIcon.Icon = NormalIcon
                    Me.SystrayIcon.Text = "Fundraiser Live Updates: Fundraiser is up to date"
                    Me.btnCancel.Text = "Close"
                    Me.btnCancel.Enabled = True
                    Me.btnPrint.Enabled = True
                    Me.btnDownload.Enabled = False

                Case AppState.UpdateReady
                    Me.SystrayIcon.Icon = DownloadIcon
                    Me.SystrayIcon.Text = "Fundraiser Live Updates: Updates Available"
                    Me.btnCancel.Text = "Close"
                    Me.btnCancel.Enabled = True
                    Me.btnPrint.Enabled = True
                    Me.btnDownload.Enabled = True

                Case AppState.Updating
                    Me.SystrayIcon.Icon = DownloadIcon
                    Me.SystrayIcon.Text = "Fundraiser Live Updates: Performing Update..."
                    Me.btnCancel.Text = "Cancel"
                    Me.btnPrint.Enabled = False
                    Me.btnDownload.Enabled = False
                    ' Stopping the timer keeps ticks away for the whole update; Thread_UpdateNew
                    ' restarts it on the form thread when it ends.
                    Me.UpdateTimer.Stop()

                    lstLog.BringToFront()
                Case AppState.RollBack
                    Me.btnCancel.Text = "Cancel"
                    Me.btnPrint.Enabled = False
                    Me.btnDownload.Enabled = False
                    ' The button is disabled here: in RollBack state btnCancel_Click would only
                    ' hide the window, and the rollback worker never polls IsAborted.
                    Me.btnCancel.Enabled = False

                    Me.SystrayIcon.Icon = DownloadIcon
                    Me.SystrayIcon.Text = "Fundraiser Live Updates: Performing Rollback on Update..."
                    Me.UpdateTimer.Stop()
                    lstLog.BringToFront()
                ' Halted leaves Print and Download as Updating or RollBack left them, both
                ' disabled, so the user can only close the window.
                Case AppState.Halted
                    Me.btnCancel.Text = "Close"
                    Me.btnCancel.Enabled = True

                    Me.SystrayIcon.Icon = DownloadIcon
                    Me.SystrayIcon.Text = "Fundraiser Live Updates: Updates Stopped"
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Init is not a state CheckForUpdates accepts, so no check runs until frmMainWindow_Load moves
    ''' to Running.
    ''' </summary>
    Private _CurrentState As AppState = AppState.Init
    Private AppPath As String
    Private DatabasePath As String
    Private UpdatesEnabled As Boolean = True
    Private NormalIcon As Icon
    Private PollingIcon As Icon
    Private DownloadIcon As Icon
    Private ErrorIcon As Icon
    Private Const NO_CONNECTION As String = "Unable to establish connection to the server. Please check your internet connection settings."
    Private Const MSGBOX_TITLE As String = "Fundraiser Live Updates"
    Private SAK As String
    Private ECommServerURL As String
    Private UpdateThread As Thread
    ''' <summary>
    ''' Created first in Load; when that fails the form closes straight away, which is why the
    ''' Closing handler tests it for Nothing.
    ''' </summary>
    Private log As FileLogger

    Private Sub UpdatePopup()
        ' Clicking this balloon raises BalloonClick, which opens the change log through
        ' ShowUpdates.
        SystrayIcon.ShowBalloon(HansBlomme.Windows.Forms.NotifyIcon.EBalloonIcon.Info, "Updates for Fundraiser are available.  Click here for details ", MSGBOX_TITLE, 15000)
    End Sub


    Private Sub frmMainWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Called when the form is loaded
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Me.Hide()

        Try
            ' The log is opened before anything else because every later failure path writes to
            ' it; any failure here is reported as a permissions problem.
            log = New FileLogger(Settings.LogFile)
        Catch ex As Exception
            MessageBox.Show(Me, "You do not have sufficient network permissions to run Live Updates.", MSGBOX_TITLE, _
           MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Return

        End Try

        ' AlreadyRunning counts this process as well, so a second copy closes itself here.
        If (AlreadyRunning()) Then
            Me.Close()
            Return
        End If


        SAK = Settings.SakCode
        AppPath = Settings.AppDirectory
        DatabasePath = Settings.DataDirectory

        ' Or does not short-circuit, so Directory.Exists is still called on a path that is
        ' Nothing; it returns False for Nothing rather than throwing.
        If (AppPath Is Nothing Or DatabasePath Is Nothing Or _
              Not IO.Directory.Exists(AppPath) Or Not IO.Directory.Exists(DatabasePath)) Then

            MessageBox.Show(Me, "Please make sure you have Fundraiser installed and activated before using this update service.", MSGBOX_TITLE, _
           MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Exit Sub
        End If
        Dim myself As New FileInfo(Application.ExecutablePath)

        Dim Interval As Integer
        Dim UpdatePath As String = myself.DirectoryName
        Dim iniSettings As SettingsIni
        Dim u As Updater

        Try
            ' Icons are loaded from the folder of the running executable, not from AppPath.
            NormalIcon = New Icon(UpdatePath & "\" & Settings.ActiveIcon)
            PollingIcon = New Icon(UpdatePath & "\" & Settings.PollingIcon)
            DownloadIcon = New Icon(UpdatePath & "\" & Settings.UpdateReadyIcon)
            ErrorIcon = New Icon(UpdatePath & "\" & Settings.ErrorIcon)
        Catch ex As Exception
            ' AddLogText writes both to the file log and to the on-screen list.
            AddLogText(String.Format("Error loading icons: {0}", ex.Message))
            Me.Close()
            Exit Sub
        End Try

        log.AddSepperator()
        log.AddText("Fundraiser Live Updates launched")

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Scan for 
        '   1. Incomplete prior upgrades
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        u = New Updater
        ' A Succeeded value of 99 marks an update that was left unfinished; the server ini only
        ' counts when remote updates are allowed. For example, server 99 with remote updates off
        ' and local 0 takes the normal path.
        If (((u.GetServerIni.Succeeded = 99) And u.AllowRemoteUpdates()) Or (u.GetLocalIni.Succeeded = 99)) Then
            If (MessageBox.Show(Me, "Your last update was failed or cancelled. Do you want to restore to the previous version?", MSGBOX_TITLE, _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
                ' The rollback runs on a pool thread with this form as its callback; its first
                ' Invoke waits until Load has returned and the form thread is free.
                ThreadPool.QueueUserWorkItem(AddressOf Thread_RollbackNew, Me)
            Else
                Me.Close()
            End If
        Else
            CurrentState = AppState.Running

            CheckForUpdates(False)
        End If


        iniSettings = New SettingsIni(Settings.SettingsFile)
        Interval = iniSettings.UpdateFrequency
        UpdateTimer.Enabled = True


        ' UpdateFrequency is in minutes, and 0 selects a 10-minute default; 15 gives 15 * 60000 =
        ' 900000 ms.
        If (Interval = 0) Then
            UpdateTimer.Interval = 10 * 60 * 1000
        Else
            UpdateTimer.Interval = 60 * 1000 * Interval
        End If
        UpdateTimer.Start()

    End Sub

    ' Mono goes on showing a form that its Load closed: a closed form stays closed.
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        Try
            MyBase.SetVisibleCore(value)
        Catch ex As ObjectDisposedException When IsDisposed
        End Try
    End Sub

    Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateTimer.Tick
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Tells my client object that it's time to check the server for updates
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If (CurrentState = AppState.UpdateReady) Then
            UpdatePopup()
        Else
            CheckForUpdates(False)
        End If

    End Sub

    Private Sub OnUpdateCheck(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnUpdateNow.Click
        ' Test mode only adds this notice; the check below still runs.
        If (Settings.TestMode) Then
            MessageBox.Show(Me, "Test mode is activated.", MSGBOX_TITLE, _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        CheckForUpdates(True)
    End Sub

    Private Sub mnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnExit.Click
        If (MessageBox.Show(Me, "Are you sure you want to shut down Fundraiser Live Updates?", MSGBOX_TITLE, _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
            Me.Close()

        End If
    End Sub

    Private Sub frmMainWindow_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Runs however the form closes, including the early closes in Load.
        If log IsNot Nothing Then log.AddText("Fundraiser Live Updates shutdown")

        Dim u As New Updater
        If (u.AllowRemoteUpdates()) Then
            ' Server cleanup uses the BackupStamp from the server ini and only runs when remote
            ' updates are allowed.
            Updater.ServerCleanup(u.GetServerIni().BackupStamp)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' During an update the button only sets the abort event; the worker notices at its next
        ' IsAborted test, so the step in progress finishes first.
        If (CurrentState = AppState.Updating) Then
            If (MessageBox.Show(Me, "Are you sure you want to cancel the update?", MSGBOX_TITLE, _
                  MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes) Then
                AbortWork()
            End If
        Else
            ' In every other state the button just hides the window; the app stays in the tray.
            Me.Hide()
        End If


    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        ' Prints the change log page that ShowUpdates loaded, letting the user pick printer
        ' options first.
        webUpdateDescription.ExecWB(SHDocVw.OLECMDID.OLECMDID_PRINT, _
                                    SHDocVw.OLECMDEXECOPT.OLECMDEXECOPT_PROMPTUSER, _
                                    0, _
                                    0)

    End Sub

    Private Sub SystrayIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SystrayIcon.DoubleClick
        ' Only UpdateReady opens the change log directly; every other state, NoConnection
        ' included, forces a check with a popup.
        Select Case CurrentState
            Case AppState.UpdateReady : ShowUpdates()
            Case AppState.NoConnection : CheckForUpdates(True)
            Case Else : CheckForUpdates(True)

        End Select


    End Sub

    Private Sub mnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnSettings.Click

        Dim tmpsettings As frmSettings = New frmSettings
        tmpsettings.ShowDialog(Me)


    End Sub

    Private Sub CheckForUpdates(ByVal ForcePopup As Boolean)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'tells the updates module to check for updates
        'sets status of update object
        'Bring popup to the front
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim FoundUpdates As Boolean

        ' Checking, Updating, RollBack, UpdateReady and Init return here, so a check never
        ' overlaps another check or a worker.
        If (CurrentState <> AppState.Running And CurrentState <> AppState.NoConnection And CurrentState <> AppState.Halted) Then
            Exit Sub
        End If
        CurrentState = AppState.Checking
        ' The timer stays stopped while the check runs, and every path below this point starts it
        ' again.
        UpdateTimer.Stop()
        Dim U As New Updater


        ' The local, server and remote results are combined with OR, so any one of them finding an
        ' update is enough; the server and remote checks need remote updates to be allowed.
        If (U.CheckLocalUpdates()) Then
            FoundUpdates = True
        End If

        If (U.AllowRemoteUpdates()) Then

            If (U.CheckServerUpdates()) Then
                FoundUpdates = True
            End If

            Dim uc As UpdateCon = New UpdateCon
            ' A failed connection test ends the check as NoConnection even if local or server
            ' updates were already found.
            If (uc.CheckConnection(Settings.ConnectionTestURL)) Then
                If (U.CheckRemoteUpdates()) Then
                    FoundUpdates = True
                End If
            Else
                CurrentState = AppState.NoConnection

                If (ForcePopup) Then
                    MessageBox.Show(Me, NO_CONNECTION, MSGBOX_TITLE, _
           MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                UpdateTimer.Start()
                Exit Sub
            End If

        End If

        ' ForcePopup is True for the menu item and double-click, which open the window, and False
        ' for Load and the timer, which only show the balloon.
        If (FoundUpdates) Then
            CurrentState = AppState.UpdateReady
            If (ForcePopup) Then
                ShowUpdates()
            Else
                UpdatePopup()
            End If

        Else
            CurrentState = AppState.Running
        End If

        UpdateTimer.Start()
    End Sub

    Private Function AlreadyRunning() As Boolean
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Looks through all the running applications for multiplte instances
        ' of the update client
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim i As Integer
        Dim tmpname As String
        Dim myProc As Process
        Try
            ''''''''''''''''''''''''''''''''''''''''''''''
            'scan each running task for the update client
            ''''''''''''''''''''''''''''''''''''''''''''''
            For Each myProc In Process.GetProcesses()
                ' Process names carry no extension, and the comparison is exact and
                ' case-sensitive.
                tmpname = myProc.ProcessName
                If (tmpname = "fundupdate") Then
                    i = i + 1
                End If
            Next
            ' This process is one of the matches, so only two or more mean another copy is
            ' running; any error while listing processes gives False, so the app still starts.
            If (i > 1) Then
                Return True
            End If
        Catch
        End Try
        Return False

    End Function
    Private Function FundraiserActive() As Boolean
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Looks through all the running applications for the Fundraiser client
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim tmpname As String
        Dim myProc As Process
        ''''''''''''''''''''''''''''''''''''''''''''''
        'scan each running task for the Fundraiser client
        ''''''''''''''''''''''''''''''''''''''''''''''
        For Each myProc In Process.GetProcesses()
            tmpname = myProc.ProcessName
            ' Returns on the first exact match; unlike AlreadyRunning, errors from listing
            ' processes reach the caller.
            If (tmpname = "fund") Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub ShowUpdates()
        '''''''''''''''''''''''''''''''''''''''''''''
        'When this sub is called by the server object then it brings up the status/log window
        '''''''''''''''''''''''''''''''''''''''''''''


        Dim U As Updater


        U = New Updater
        ' Clears the previous run's log and puts the web view in front; the Updating and RollBack
        ' states bring the list forward again.
        lstLog.Items.Clear()
        lstLog.SendToBack()
        webUpdateDescription.Navigate(U.GetChangeLogLocation())

        webUpdateDescription.BringToFront()

        ' Show, restore and activate so the window appears even when hidden in the tray or
        ' minimized.
        Me.Show()
        Me.WindowState = FormWindowState.Normal

        Me.BringToFront()
        Me.Activate()

    End Sub

    Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click
        Dim doupdate As Boolean = True
        Dim u As Updater
        u = New Updater

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Checks to see if we're going to do remote updates
        ' Warns the user to close Fundraiser
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If (u.AllowRemoteUpdates) Then

            ' Button2, Cancel, is the default, so pressing Enter does not start an update.
            If (MessageBox.Show(Me, "Please ensure that nobody is using Fundraiser before clicking OK to continue", MSGBOX_TITLE, _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) <> DialogResult.OK) Then
                doupdate = False
            End If

        End If

        If (doupdate) Then
            ' This check runs whether or not remote updates are allowed; the worker only starts
            ' once the other program is closed.
            If (FundraiserActive()) Then
                MessageBox.Show(Me, "Fundraiser is running, please close it then try again.", MSGBOX_TITLE, _
                   MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' The form itself is passed as the IProgressCallBack through which the worker
                ' reports.
                ThreadPool.QueueUserWorkItem(AddressOf Thread_UpdateNew, Me)

            End If

        End If

    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Update log handling functions
    ''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub LogHeading(ByVal text As String)
        'Adds a bold heading with a icon box indicating success or failure of a update step
        log.AddHeading(text)
        ' Runs on the form thread through DoLogText: the file log first, then a bold list row,
        ' then a scroll to it.
        Dim li As ListViewItem
        li = New ListViewItem(text)
        li.Font = New Font(li.Font, li.Font.Style Or FontStyle.Bold)
        lstLog.Items.Add(li)
        lstLog.EnsureVisible(lstLog.Items.Count - 1)
        lstLog.Update()
    End Sub

    Private Sub AddLogText(ByVal text As String)
        'Adds a normal line to the log
        log.AddText(text)
        ' The two-space indent sets detail rows apart from the bold headings.
        lstLog.Items.Add("  " + text)
        lstLog.EnsureVisible(lstLog.Items.Count - 1)
        lstLog.Update()
    End Sub

    Private Sub SetLogSuccessful(ByVal pass As Boolean, ByVal errormessage As String)
        SetLogSuccessful(pass, errormessage, False)
    End Sub

    Private Sub SetLogSuccessful(ByVal pass As Boolean, ByVal errormessage As String, ByVal nonvital As Boolean)
        'sets the success/failure icon next to the last log entry
        Dim t As ListViewItem
        ' Marks whichever row was added last, so each SetResult has to follow the LogText of its
        ' own step.
        t = lstLog.Items(lstLog.Items.Count - 1)
        If (pass) Then
            ' Image 1 marks success, 2 a non-critical failure and 0 a critical failure.
            t.ImageIndex = 1
        Else
            If (nonvital) Then
                t.ImageIndex = 2
            Else
                t.ImageIndex = 0
            End If
            ' Only failures reach the file log; a success only changes the row's icon.
            log.AddText(String.Format("Failed: {0}", errormessage))
        End If
        lstLog.Update()

    End Sub
    Private Sub Thread_UpdateNew(ByVal status As Object)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'This is the secondary thread for updating
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        InitWork()

        Dim ws As IProgressCallBack = status
        CurrentState = AppState.Updating

        Dim counter As Integer
        Dim LocalIni, ServerIni, RemoteIni As UpdateIni
        Dim LatestVersion As Integer

        Dim u As New Updater

        Dim updatesuccessful As Boolean = True

        LocalIni = u.GetLocalIni()
        ServerIni = u.GetServerIni()
        RemoteIni = u.GetRemoteIni()

        ' Gets the version number we need to update to

        If (u.AllowRemoteUpdates) Then
            ' With remote updates the target is the remote ini's latest version; otherwise the
            ' client only catches up with what the server has installed.
            LatestVersion = RemoteIni.LatestVersion
        Else
            LatestVersion = ServerIni.InstalledVersion
        End If

        ' Check for left over files and bring the server back up to speed. 
        If (u.AllowRemoteUpdates) Then
            ws.LogText("Checking Previous Updates", True)
            u.CheckUpdateFiles(ws)
        End If

        ' Versions are applied one at a time, from the one after the local install up to the
        ' target. For example, local 4 and target 6 run counter 5 and then 6; a target at or below
        ' the local version runs no passes and reports up to date.
        For counter = LocalIni.InstalledVersion + 1 To LatestVersion
            ' Once a step fails, updatesuccessful stays False. Every later step in this and the
            ' following passes is then skipped, and no further headings are written.
            If (updatesuccessful) Then
                ws.LogText(String.Format("Update {0}", RemoteIni.GetVersionName(counter)), True)
            End If


            ' Download the database update
            If (u.AllowRemoteUpdates) Then

                ' download needs to be done, cope with aborted stuff
                ' let's check their SAK is for today if we need to
                If (updatesuccessful And Not (ws.IsAborted) AndAlso ServerIni.LatestVersion < counter) Then
                    ' The license is checked before each download. A failed check is shown as a
                    ' non-critical entry, but it still sets updatesuccessful to False.
                    If (u.CheckSak) Then
                        ws.LogText("Downloading", False)

                        updatesuccessful = u.RemoteUpdate(counter, Me)
                        ws.SetResult(updatesuccessful, u.LastError, False)
                    Else
                        ws.LogText("Your Fundraiser support license has expired, please contact Prinofen to renew it", False)
                        ws.LogText("           www.vendor-support.example", False)
                        ws.SetResult(False, "license expired", True)

                        updatesuccessful = False
                    End If
                End If

                ' Run the database update around here
                ' this routine handles updates and backups - when we have a sak but expired license
                ' so it may fail.
                If (updatesuccessful And Not (ws.IsAborted) AndAlso ServerIni.InstalledVersion < counter) Then
                    Try
                        ws.LogText("Backing up database (This may take some time depending on the size of your database.)", False)
                        ' IsAborted is tested between steps, never inside one, so each backup or
                        ' update step runs to the end.
                        updatesuccessful = u.ServerBackup(counter, ws)
                        ws.SetResult(updatesuccessful, u.LastError, False)

                        If (updatesuccessful And Not (ws.IsAborted)) Then
                            ws.LogText("Updating Database", False)
                            updatesuccessful = u.ServerUpdate(counter, Me)
                            ws.SetResult(updatesuccessful, u.LastError, False)

                            ' Rollback is only attempted when the server ini held Succeeded = 99
                            ' at the start of the run, the same condition frmMainWindow_Load uses
                            ' to offer a restore.
                            If (updatesuccessful = False AndAlso ServerIni.Succeeded = 99) Then
                                ws.LogText("Attempting server rollback (This may take some time depending on the size of your database.)", False)
                                ws.SetResult(u.ServerRollBack(ServerIni.BackupStamp, Me), u.LastError, False)
                            End If
                        End If
                    Finally
                        ' Finally runs the server cleanup with the Updater's TimeStamp even when
                        ' the backup or update throws.
                        ws.LogText("Cleaning Up Server Install", False)
                        ws.SetResult(Updater.ServerCleanup(u.TimeStamp), u.LastError, False)
                    End Try
                End If
            End If

            ' we can update the db already - so see if we can update the client
            If (updatesuccessful And Not (ws.IsAborted) AndAlso LocalIni.InstalledVersion < counter AndAlso counter <= ServerIni.InstalledVersion) Then
                Try
                    ws.LogText("Backing Up Client application", False)
                    updatesuccessful = u.LocalBackup(counter, ws)
                    ws.SetResult(updatesuccessful, u.LastError, False)

                    If (updatesuccessful And Not (ws.IsAborted)) Then
                        ws.LogText("Updating Up Client application", False)
                        updatesuccessful = u.LocalUpdate(counter, Me)
                        ws.SetResult(updatesuccessful, u.LastError, False)


                        If (updatesuccessful And Not (ws.IsAborted)) Then
                            updatesuccessful = u.InstallLibrarys(Me)
                            ' A library install failure is shown as non-critical, but its result
                            ' still becomes updatesuccessful and ends the run.
                            ws.SetResult(updatesuccessful, u.LastError, True)

                        Else
                            ' Reached when the client update failed or an abort was requested
                            ' right after it.
                            ws.LogText("Update Failed, Please ask your administrator to log into Fundraiser on this computer, then try running Live Updates again.", False)
                            ' The local rollback depends on the Succeeded value the local ini held
                            ' before the loop began.
                            If (LocalIni.Succeeded = 99) Then
                                ws.LogText("Attempting local rollback", False)
                                ws.SetResult(u.LocalRollBack(LocalIni.BackupStamp, Me), u.LastError, False)
                            End If

                        End If
                    End If
                Finally
                    ws.LogText("Cleaning up install", False)
                    ' Cleanup results are marked non-critical and never change updatesuccessful.
                    ws.SetResult(u.LocalCleanUp(), u.LastError, True)

                End Try
            End If
            ' After an abort the loop keeps running, so "Update Aborted." is written once for each
            ' remaining version.
            If Not (ws.IsAborted) Then
                If updatesuccessful Then
                    ws.LogText("Update Complete.", True)
                    ws.LogText("", False)
                End If
            Else
                ws.LogText("Update Aborted.", False)
            End If

        Next

        If updatesuccessful And Not (ws.IsAborted) Then
            ws.LogText("Fundraiser is up to date.", True)
            ' Running or Halted lets CheckForUpdates run again once the timer restarts.
            CurrentState = AppState.Running
        Else
            ws.LogText("Update Failed.", True)
            ws.LogText("Please contact Fundraiser support if the problem persists", False)
            CurrentState = AppState.Halted
        End If

        ' The forms timer belongs to the form thread, so it is restarted there; Updating had
        ' stopped it.
        Me.Invoke(New MethodInvoker(AddressOf UpdateTimer.Start))
        ' FinishWork releases the run, so a worker waiting in InitWork can continue.
        FinishWork()
    End Sub
    Private Sub Thread_RollbackNew(ByVal status As Object)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'This is the secondary thread for rolling back updates
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        InitWork()

        ' The window is shown first so the rollback log is visible while it is written.
        Me.Invoke(New MethodInvoker(Sub()
                                        Me.Show()
                                        Me.BringToFront()
                                        Me.WindowState = FormWindowState.Normal
                                    End Sub))
        Dim u As Updater


        Dim ws As IProgressCallBack = status
        CurrentState = AppState.RollBack
        u = New Updater
        ' The server is restored first, then the client, each only when its ini reports Succeeded
        ' 99.
        If (u.AllowRemoteUpdates() AndAlso u.GetServerIni.Succeeded = 99) Then
            ws.LogText("Attempting server rollback", False)
            ws.SetResult(u.ServerRollBack(u.GetServerIni.BackupStamp, Me), u.LastError, False)
        End If
        If (u.GetLocalIni.Succeeded = 99) Then
            ws.LogText("Attempting Local rollback", False)
            ws.SetResult(u.LocalRollBack(u.GetLocalIni.BackupStamp, Me), u.LastError, False)
        End If
        ' Stopping the timer means no automatic check follows the rollback; one only runs when the
        ' user asks.
        Me.Invoke(New MethodInvoker(AddressOf UpdateTimer.Stop))
        CurrentState = AppState.Halted
        ws.LogText("Rollback complete", False)

        FinishWork()


    End Sub

    Private Sub mnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnAbout.Click
        Dim frmAbout As AboutBox

        frmAbout = New AboutBox()
        frmAbout.ShowDialog(Me)


    End Sub

    Private Sub SystrayIcon_BalloonClick(ByVal sender As Object) Handles SystrayIcon.BalloonClick
        ShowUpdates()
    End Sub

    ' IProgressCallback methods
    ' essentially we are just wrapping the calls
    ' inside invokes to support cross thread calls
    ' in .NET 2.0
    Public Delegate Sub RangeInvoker(ByVal min As Integer, ByVal max As Integer)
    Public Delegate Sub OneIntInvoker(ByVal value As Integer)
    Public Delegate Sub LogInvoker(ByVal text As String, ByVal bold As Boolean)
    Public Delegate Sub OneStringInvoker(ByVal value As String)
    Public Delegate Sub ResultInvoker(ByVal result As Boolean, ByVal lasterror As String, ByVal noncrit As Boolean)

    Public Sub Begin() Implements IProgressCallBack.Begin
        Me.Invoke(New MethodInvoker(AddressOf DoBegin))
    End Sub
    ''' <summary>
    ''' Sets the range before adding the spacer row, so later StepTo and Increment values are read
    ''' against min and max.
    ''' </summary>
    Public Sub Begin(ByVal min As Integer, ByVal max As Integer) Implements IProgressCallBack.Begin
        Me.Invoke(New RangeInvoker(AddressOf DoBegin), New Object() {min, max})
    End Sub
    Public Sub LogText(ByVal value As String, ByVal bold As Boolean) Implements IProgressCallBack.LogText
        Me.Invoke(New LogInvoker(AddressOf DoLogText), New Object() {value, bold})
    End Sub
    Public Sub SetResult(ByVal result As Boolean, ByVal lasterror As String, ByVal noncrit As Boolean) Implements IProgressCallBack.SetResult
        Me.Invoke(New ResultInvoker(AddressOf DoSetResult), New Object() {result, lasterror, noncrit})
    End Sub
    Public Sub StepTo(ByVal value As Integer) Implements IProgressCallBack.StepTo
        Me.Invoke(New OneIntInvoker(AddressOf DoSetProgress), New Object() {value})
    End Sub
    Public Sub Increment(ByVal value As Integer) Implements IProgressCallBack.Increment
        Me.Invoke(New OneIntInvoker(AddressOf DoIncrement), New Object() {value})
    End Sub
    Public Sub TheEnd() Implements IProgressCallBack.TheEnd
        Me.Invoke(New MethodInvoker(AddressOf DoTheEnd))
    End Sub
    Public Sub LogTextSilent(ByVal value As String) Implements IProgressCallBack.LogTextSilent
        Me.Invoke(New OneStringInvoker(AddressOf DoLogTextSilent), New Object() {value})
    End Sub

    ' progress bar vars
    Private progress_now As Integer = 0
    Private progress_min As Integer = 0
    Private progress_max As Integer = 100
    ''' <summary>
    ''' The spacer row that DoBegin adds, DoSetProgress rewrites and DoTheEnd removes.
    ''' </summary>
    Private progress_list As ListViewItem
    ''' <summary>
    ''' These ManualResetEvents let workers and the form thread share flags without further locking.
    ''' </summary>
    Private progress_abort As Threading.ManualResetEvent = New Threading.ManualResetEvent(False)
    Private progress_finished As Threading.ManualResetEvent = New Threading.ManualResetEvent(False)
    Private progress_running As Threading.ManualResetEvent = New Threading.ManualResetEvent(False)
    Private progress_text As String


    ' do anything that needs to be done in the GUI thread
    ' no error checking
    Private Sub DoSetRange(ByVal min As Integer, ByVal max As Integer)
        progress_min = min
        progress_max = max
    End Sub
    Private Sub DoSetProgressText(ByVal text As String)
        progress_text = text
    End Sub
    Private Sub DoBegin()
        ' Progress restarts at the minimum; the range stays as the last Begin(min, max) set it, 0
        ' to 100 at first.
        progress_now = progress_min

        ' add space for the progress bar
        progress_list = New ListViewItem("")
        Me.lstLog.Items.Add(progress_list)
    End Sub
    Private Sub DoBegin(ByVal min As Integer, ByVal max As Integer)
        DoSetRange(min, max)
        DoBegin()

    End Sub
    Private Sub DoLogText(ByVal text As String, ByVal bold As Boolean)
        If bold Then
            LogHeading(text)
        Else
            AddLogText(text)
        End If
    End Sub
    Private Sub DoLogTextSilent(ByVal text As String)
        log.AddText(text)
    End Sub
    Private Sub DoSetResult(ByVal result As Boolean, ByVal lasterror As String, ByVal noncrit As Boolean)
        SetLogSuccessful(result, lasterror, noncrit)
    End Sub
    Private Sub DoIncrement(ByVal value As Integer)
        DoSetProgress(progress_now + value)
    End Sub
    Private Sub DoSetProgress(ByVal value As Integer)
        progress_now = value

        Me.SuspendLayout()

        ' replace the spacer with progress text
        progress_list.Text = String.Format("          Progress {0:P2}", CDbl(progress_now - progress_min) / (progress_max - progress_min))

        Me.ResumeLayout()
        ' Scrolls so that the progress row stays in view as rows are added below it.
        lstLog.EnsureVisible(progress_list.Index)
    End Sub
    Private Sub DoTheEnd()
        ' remove space for progressbar
        Me.lstLog.Items.Remove(progress_list)
    End Sub

    ' allow thread safe interrupting of work
    Public Function IsAborted() As Boolean Implements IProgressCallBack.IsAborted
        ' A zero timeout only tests whether the event is set and never blocks.
        Return progress_abort.WaitOne(0, False)
    End Function
    Private Sub AbortWork()
        ' The abort stays set until the next InitWork resets it, so IsAborted keeps returning True
        ' for the rest of this run.
        progress_abort.Set()
    End Sub
    Private Sub InitWork()
        ' Waits for a running worker to finish; the lock lets one waiting worker at a time take
        ' the run.
        SyncLock progress_running
            While (IsWorking() = True)
                ' Polls once a second, holding the lock while it waits.
                System.Threading.Thread.Sleep(1000)
            End While

            ' Events are reset before running is set, so a new run never sees the abort or
            ' finished flag of the last one.
            progress_abort.Reset()
            progress_finished.Reset()
            progress_running.Set()
        End SyncLock
    End Sub
    Private Sub FinishWork()
        ' Finished stays set until the next InitWork, so IsFinished reports the end of the latest
        ' run.
        progress_finished.Set()
        progress_running.Reset()
    End Sub
    Public Function IsFinished() As Boolean
        Return progress_finished.WaitOne(0, False)
    End Function
    Public Function IsWorking() As Boolean
        Return progress_running.WaitOne(0, False)
    End Function


End Class
