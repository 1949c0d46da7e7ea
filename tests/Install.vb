Imports System.IO.Compression
Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh install for each test, as Fundraiser's setup leaves it: the client folder, the share
''' with its database, and the registry values, pointing at the site that tests/run.sh serves.
''' </summary>
Friend Module Install

    Public ReadOnly Root As String = Environment.GetEnvironmentVariable("FUNDUPDATE_ROOT")
    Public ReadOnly SiteUrl As String = "http://127.0.0.1:" & Environment.GetEnvironmentVariable("FUNDUPDATE_PORT") & "/"
    Public ReadOnly Client As String = Root & "/test/client/"
    Public ReadOnly Share As String = Root & "/test/share/"
    Public ReadOnly Database As String = Share & "data/fundraiser.db"

    Public Sub Reset(Optional ByVal Sak As String = "TEST-SAK")
        If Directory.Exists(Root & "/test") Then Directory.Delete(Root & "/test", True)
        Directory.CreateDirectory(Client)
        Directory.CreateDirectory(Share & "data")
        File.WriteAllText(Database, "database 0")
        File.Delete(fundupdate.Settings.SettingsFile)
        SetValue("Application", Client)
        SetValue("Database", Share & "data\")
        SetValue("SAK", Sak)
        SetValue("AutoUpdateURL", SiteUrl)
        SetValue("ECommUrl", SiteUrl)
        SetValue("UpdaterTest", Nothing)
    End Sub

    ' Nothing removes the value.
    Public Sub SetValue(ByVal Name As String, ByVal Value As String)
        Dim Key As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Prinofen\Fundraiser 7.0\Application Paths")
        If Value Is Nothing Then Key.DeleteValue(Name, False) Else Key.SetValue(Name, Value)
        Key.Flush()
        Key.Close()
    End Sub

    ' The site's packages unpacked on the server up to Latest, as another computer's download
    ' leaves them.
    Public Sub ServerHasPackages(ByVal Latest As Integer)
        Directory.CreateDirectory(Share & "Updates")
        File.Copy(Root & "/site/updates.ini", Share & "Updates/updates.ini", True)
        Dim Ini As New fundupdate.UpdateIni(Share & "Updates/Serverupdates.ini")
        For Version As Integer = 1 To Latest
            ZipFile.ExtractToDirectory(Root & "/site/" & Version & "/update.exe", Share & "Updates/" & Version)
            Ini.SetVersionName(Version, "Fundraiser 7.0." & Version)
        Next
        Ini.LatestVersion = Latest
    End Sub

    Public Function ReadLog() As String
        If Not File.Exists(Client & "FundUpdatelog.txt") Then Return String.Empty
        Return File.ReadAllText(Client & "FundUpdatelog.txt")
    End Function

    ' Pumps the window's messages until Condition holds or Seconds have gone.
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 60) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Now < Deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return Condition()
    End Function

End Module

''' <summary>The progress of an Updater step, its total, with an abort that the test sets.</summary>
Friend Class Progress
    Implements fundupdate.IProgressCallBack

    Public Aborted As Boolean
    Public Total As Integer
    Public ReadOnly Lines As New List(Of String)

    Public Sub Begin() Implements fundupdate.IProgressCallBack.Begin
    End Sub
    Public Sub Begin(ByVal min As Integer, ByVal max As Integer) Implements fundupdate.IProgressCallBack.Begin
        Total = max
    End Sub
    Public Sub LogText(ByVal value As String, ByVal bold As Boolean) Implements fundupdate.IProgressCallBack.LogText
        Lines.Add(value)
    End Sub
    Public Sub SetResult(ByVal result As Boolean, ByVal lasterror As String, ByVal noncrit As Boolean) Implements fundupdate.IProgressCallBack.SetResult
    End Sub
    Public Sub StepTo(ByVal value As Integer) Implements fundupdate.IProgressCallBack.StepTo
    End Sub
    Public Sub Increment(ByVal value As Integer) Implements fundupdate.IProgressCallBack.Increment
    End Sub
    Public Sub TheEnd() Implements fundupdate.IProgressCallBack.TheEnd
    End Sub
    Public Sub LogTextSilent(ByVal value As String) Implements fundupdate.IProgressCallBack.LogTextSilent
    End Sub
    Public Function IsAborted() As Boolean Implements fundupdate.IProgressCallBack.IsAborted
        Return Aborted
    End Function
End Class

''' <summary>
''' Hands each modal window that opens (a message box, the print or the settings dialog) to the
''' next of its handlers, and keeps each message box's text.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Private WithEvents Watch As New Timer With {.Interval = 100}
    Private ReadOnly Handlers As Queue(Of Action(Of Form))
    Private ReadOnly Handled As New List(Of Form)
    Public ReadOnly Texts As New List(Of String)

    Public Sub New(ByVal ParamArray Handlers() As Action(Of Form))
        Me.Handlers = New Queue(Of Action(Of Form))(Handlers)
        Watch.Start()
    End Sub

    Public Shared Function Reply(ByVal Result As DialogResult) As Action(Of Form)
        Return Sub(Box) Box.DialogResult = Result
    End Function

    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        For Each Window As Form In Application.OpenForms
            If Window.Modal AndAlso Window.Visible AndAlso Not Handled.Contains(Window) Then
                Handled.Add(Window)
                Dim Text As FieldInfo = Window.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If Text IsNot Nothing Then Texts.Add(CStr(Text.GetValue(Window)))
                If Handlers.Count > 0 Then Handlers.Dequeue()(Window) Else Window.DialogResult = DialogResult.Cancel
                Return
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Watch.Stop()
    End Sub

End Class

Friend Module Tray

    ' Raises a stand-in control's event as a click on the tray would.
    Public Sub Raise(ByVal Source As Object, ByVal EventName As String, ByVal ParamArray Args() As Object)
        CType(Source.GetType().GetField(EventName & "Event", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Source), [Delegate]).DynamicInvoke(Args)
    End Sub

    Public Function PageText(ByVal Window As fundupdate.frmMainWindow) As String
        Return Window.webUpdateDescription.Controls(0).Text
    End Function

End Module
