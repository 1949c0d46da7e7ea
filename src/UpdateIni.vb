''' <summary>
''' Gives typed access to an update settings INI file through the inherited IniFile readers and
''' writers. Version numbers and a success value sit under "updates", a backup timestamp under
''' "backup", and a display name for each version under "versions". Each getter passes 0 or an empty
''' string as the fallback value. Nothing is cached in this class, so every access goes through the
''' IniFile calls.
''' </summary>
Public Class UpdateIni
    Inherits IniFile

    Public Sub New(ByVal Filename As String)
        MyBase.New(Filename)
    End Sub
    Public Property LatestVersion() As Integer
        Get
            Return GetInteger("updates", "latest_version", 0)
        End Get
        Set(ByVal Value As Integer)
            WriteInteger("updates", "latest_version", Value)
        End Set
    End Property
    Public Property InstalledVersion() As Integer
        Get
            Return GetInteger("updates", "installed", 0)
        End Get
        Set(ByVal Value As Integer)
            WriteInteger("updates", "installed", Value)
        End Set
    End Property
    Public Property BackupStamp() As String
        Get
            Return GetString("backup", "timestamp", String.Empty)
        End Get
        Set(ByVal Value As String)
            WriteString("backup", "timestamp", Value)
        End Set
    End Property
    ''' <summary>
    ''' Held as an integer rather than a Boolean, with 0 as the fallback.
    ''' </summary>
    Public Property Succeeded() As Integer
        Get
            Return GetInteger("updates", "succeeded", 0)
        End Get
        Set(ByVal Value As Integer)
            WriteInteger("updates", "succeeded", Value)
        End Set
    End Property
    ''' <summary>
    ''' The key is built as "version_N", so version 3 reads "version_3". When no name is stored, the
    ''' key text itself is the fallback, and the result is "version_3".
    ''' </summary>
    Public Function GetVersionName(ByVal iVersion As Integer) As String
        Dim Version_Section As String = _
            String.Format("version_{0}", iVersion)
        Return GetString("versions", Version_Section, Version_Section)
    End Function
    ''' <summary>
    ''' Writes under the same "version_N" key that GetVersionName reads.
    ''' </summary>
    Public Sub SetVersionName(ByVal iVersion As Integer, ByVal Name As String)
        Dim Version_Section As String = _
            String.Format("version_{0}", iVersion)
        WriteString("versions", Version_Section, Name)
    End Sub
End Class
