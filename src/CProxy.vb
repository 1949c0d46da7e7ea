' Builds a web proxy from settings.ini in the application's startup folder, and creates a fresh
' SettingsIni on every call, so each call reads the current file.
Imports System.Net
Public Class CProxy

    Private Shared FILE_Settings As String = Application.StartupPath & "\settings.ini"

    Public Shared Function ProxySet() As Boolean
        Dim m_Settings As New SettingsIni(FILE_Settings)
        Return m_Settings.ProxyEnabled
    End Function

    Public Shared Function GetProxy() As WebProxy
        Dim u As NetworkCredential
        Dim m_Settings As New SettingsIni(FILE_Settings)
        u = New NetworkCredential(m_Settings.ProxyUserName, m_Settings.ProxyPassword)
        ' Address, port, user name and password all come from that same settings file.
        Dim p As New WebProxy(m_Settings.ProxyAddress, m_Settings.ProxyPort)
        p.Credentials = u
        Return p
    End Function

End Class
