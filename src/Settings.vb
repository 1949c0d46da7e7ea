Option Explicit On 

Imports Microsoft.Win32
Imports System
Imports System.Windows.Forms
Imports System.Xml.Serialization


''' <summary>
''' Shared, read-only lookups of the updater's file names, folder paths and URLs; nothing is cached,
''' so each read of a registry-backed property queries the registry again through GetRegValue.
''' </summary>
Public Class Settings

  ''' <summary>
  ''' Folder names carry a trailing backslash and are appended straight onto base paths, so bases
  ''' such as AppDirectory or LocalServerPath must themselves end with a backslash for the result to
  ''' be a valid path.
  ''' </summary>
  Const _DirAppSystem As String = "system\"
  Const _DirAppWinSystem As String = "winsystem\"
  Const _DirAppTempServer As String = "TmpUpdatesServer\"
  Const _DirAppUpdates As String = "Updates\"
  Const _DirAppTemplates As String = "Templates\"
  Const _DirAppTemp As String = "TmpUpdates\"
  Const _DirAppBackup As String = "AppBackup\"
  Const _DirAppData As String = "data\"
  Const _FileUpdateExe As String = "update.exe"
  Const _FileUpdateIni As String = "updates.ini"
  Const _FileSettingsIni As String = "settings.ini"
  Const _FileTestConnection As String = "testconnection.html"
  Const _FileDataUpdateExe As String = "dataupdater.exe"
  Const _FileChangeLog As String = "updateinfo.html"
  Const _IconPolling As String = "polling.ico"
  Const _IconUpdateReady As String = "updateready.ico"
  Const _IconActive As String = "active.ico"
  Const _IconError As String = "warning.ico"
  ''' <summary>
  ''' Fallback URLs returned by AutoUpdaterURL and ECommURL when the registry gives no value; the
  ''' trailing slash lets file names be appended directly, as ConnectionTestURL does.
  ''' </summary>
  Const _UrlAutoUpdater As String = "http://updates.example/AutoUpdater/"
  Const _UrlEComm As String = "http://updates.example/eCommNet/"
  ''' <summary>
  ''' Both key paths are opened under the current-user hive: HKLM_RegKey by GetRegValue and
  ''' SetRegValue, HKCU_RegKey only by LastUser.
  ''' </summary>
  Const HKLM_RegKey As String = "SOFTWARE\Prinofen\Fundraiser 7.0\Application Paths"
  Const HKCU_RegKey As String = "SOFTWARE\Prinofen\Fundraiser 7.0"


  Public Shared ReadOnly Property PollingIcon() As String
    Get
      Return _IconPolling
    End Get
  End Property

  Public Shared ReadOnly Property UpdateReadyIcon() As String
    Get
      Return _IconUpdateReady
    End Get
  End Property

  Public Shared ReadOnly Property ActiveIcon() As String
    Get
      Return _IconActive
    End Get
  End Property

  Public Shared ReadOnly Property ErrorIcon() As String
    Get
      Return _IconError
    End Get
  End Property

  Public Shared ReadOnly Property UpdateFile() As String
    Get
      Return _FileUpdateIni
    End Get
  End Property

  Public Shared ReadOnly Property ServerUpdateFile() As String
    Get
      Return "Serverupdates.ini"
    End Get
    End Property

  Public Shared ReadOnly Property ChangelogFile() As String
    Get
      Return _FileChangeLog
    End Get
  End Property

  Public Shared ReadOnly Property UpdateExecutable() As String
    Get
      Return _FileUpdateExe
    End Get
  End Property

  Public Shared ReadOnly Property DataUpdateExe() As String
    Get
      Return _FileDataUpdateExe
    End Get
  End Property

  Public Shared ReadOnly Property SettingsFile() As String
    Get
      ' StartupPath has no trailing separator, hence the explicit backslash.
      Return System.Windows.Forms.Application.StartupPath + "\" + _FileSettingsIni
    End Get
  End Property

  Public Shared ReadOnly Property ConnectionTestURL() As String
    Get
      Return Settings.AutoUpdaterURL + _FileTestConnection
    End Get
  End Property

  Public Shared ReadOnly Property SakCode() As String
    Get
      Return GetRegValue("SAK", Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Setting this writes to the registry, so later reads of AutoUpdaterURL and ConnectionTestURL
  ''' return the new URL.
  ''' </summary>
  Public Shared Property AutoUpdaterURL() As String
    Get
      Dim url As String = GetRegValue("AutoUpdateURL", _UrlAutoUpdater)
      Return url
    End Get
    Set(ByVal Value As String)
      SetRegValue("AutoUpdateURL", Value)
    End Set
  End Property

  Public Shared Property ECommURL() As String
    Get
      Dim url As String = GetRegValue("ECommUrl", _UrlEComm)
      Return url
    End Get
    Set(ByVal Value As String)
      SetRegValue("ECommUrl", Value)
    End Set
  End Property

  Public Shared ReadOnly Property AppDirectory() As String
    Get
      Return GetRegValue("Application", Nothing)
    End Get
  End Property

  Public Shared ReadOnly Property DataDirectory() As String
    Get
      Return GetRegValue("Database", Nothing)
    End Get
  End Property

  Public Shared ReadOnly Property LogFile() As String
    Get
      ' The log name, FundUpdatelog.txt unless the registry says otherwise, is joined with no
      ' separator, so AppDirectory must end with a backslash.
      Return AppDirectory & GetRegValue("UpdateLogFile", "FundUpdatelog.txt")
    End Get
  End Property

  Public Shared ReadOnly Property LocalServerPath() As String
    Get
      ' Cuts DataDirectory just before its first "data\" segment, matched case-insensitively by
      ' upper-casing both sides. Example: "C:\Srv\Data\" finds "DATA\" at position 8, so Mid keeps
      ' the first 7 characters, "C:\Srv\", the folder the server temp and update paths below build
      ' on.
      Return Mid(Settings.DataDirectory, 1, InStr(1, Settings.DataDirectory.ToUpper, _DirAppData.ToUpper) - 1)
    End Get
  End Property

  Public Shared ReadOnly Property LocalServerTempPath() As String
    Get
      Return Settings.LocalServerPath + _DirAppTempServer
    End Get
  End Property

  Public Shared ReadOnly Property LocalServerUpdates() As String
    Get
      Return Settings.LocalServerPath + _DirAppUpdates
    End Get
  End Property

  Public Shared ReadOnly Property LastUser() As String
    Get
      ' The last login name comes from the shorter key without the "Application Paths" suffix and
      ' defaults to an empty string.
      Return CRegistry.RegValue(RegistryHive.CurrentUser, Settings.HKCU_RegKey, "LastLogin", "")
    End Get
  End Property

  Public Shared ReadOnly Property TemplatePath() As String
    Get
      Return Settings.AppDirectory + _DirAppTemplates
    End Get
  End Property

  Public Shared ReadOnly Property TempPath() As String
    Get
      Return Settings.AppDirectory + _DirAppTemp
    End Get
  End Property

  Public Shared ReadOnly Property AppBackupPath() As String
    Get
      Return Settings.AppDirectory + _DirAppBackup
    End Get
  End Property

  Public Shared ReadOnly Property AppSystemPath() As String
    Get
      Return Settings.AppDirectory + _DirAppSystem
    End Get
  End Property


  Public Shared ReadOnly Property SystemTempPath() As String
    Get
      Return System.Environment.GetEnvironmentVariable("Temp") + "\"
    End Get
  End Property

  Public Shared ReadOnly Property SystemPath() As String
    Get
      Return System.Environment.SystemDirectory + "\"
    End Get
  End Property

  ''' <summary>
  ''' The lookup itself is given an empty-string default; _Default is returned only when
  ''' CRegistry.RegValue gives back Nothing.
  ''' </summary>
  Private Shared Function GetRegValue(ByVal Name As String, ByVal _Default As String) As String
    Dim value As String
    value = CRegistry.RegValue(RegistryHive.CurrentUser, Settings.HKLM_RegKey, Name, "")
    If value Is Nothing Then
      Return _Default
    Else
      Return value
    End If
  End Function

  Private Shared Function SetRegValue(ByVal Name As String, ByVal Value As String)
    Call CRegistry.WriteToRegistry(RegistryHive.CurrentUser, Settings.HKLM_RegKey, Name, Value)
  End Function


  Public Shared ReadOnly Property TestMode() As Boolean
    Get
      ' Test mode is on only when the stored UpdaterTest text matches Boolean.TrueString ("True");
      ' a missing value falls back to "false", which does not match.
      Return Boolean.TrueString = GetRegValue("UpdaterTest", "false")
    End Get
  End Property

End Class
