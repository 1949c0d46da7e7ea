Option Explicit On 

Imports System

''' <summary>
''' Typed wrapper over an INI file: each property reads or writes one key through the IniFile base
''' class, supplying a default for a key that is absent.
''' </summary>
Public Class SettingsIni
  Inherits IniFile

  Public Sub New(ByVal Filename As String)
    MyBase.New(Filename)
  End Sub

  Public Property UpdateFrequency() As Integer
    Get
      ' Update frequency lives in the AutoUpdate section and reads as 1 when unset.
      Return GetInteger("AutoUpdate", "Frequency", 1)
    End Get
    Set(ByVal Value As Integer)
      Me.WriteInteger("AutoUpdate", "Frequency", Value)
    End Set
  End Property

  Public Property ProxyAddress() As String
    Get
      Return GetString("ProxyServer", "Address", String.Empty)
    End Get
    Set(ByVal Value As String)
      Me.WriteString("ProxyServer", "Address", Value)
    End Set
  End Property

  Public Property ProxyPort() As Integer
    Get
      ' Port 0 is returned when no proxy port is stored.
      Return GetInteger("ProxyServer", "Port", 0)
    End Get
    Set(ByVal Value As Integer)
      Me.WriteInteger("ProxyServer", "Port", Value)
    End Set
  End Property

  Public Property ProxyUserName() As String
    Get
      Return GetString("ProxyServer", "UserName", String.Empty)
    End Get
    Set(ByVal Value As String)
      Me.WriteString("ProxyServer", "UserName", Value)
    End Set
  End Property

  Public Property ProxyPassword() As String
    Get
      Return GetString("ProxyServer", "Password", String.Empty)
    End Get
    Set(ByVal Value As String)
      Me.WriteString("ProxyServer", "Password", Value)
    End Set
  End Property

  Public Property ProxyEnabled() As Boolean
    Get
      ' The flag is kept as text written by Value.ToString; only text matching Boolean.TrueString
      ' reads back as True, and a missing key yields FalseString and so False.
      If GetString("ProxyServer", "Enabled", Boolean.FalseString) = Boolean.TrueString Then
        Return True
      Else
        Return False
      End If
    End Get
    Set(ByVal Value As Boolean)
      Me.WriteString("ProxyServer", "Enabled", Value.ToString)
    End Set
  End Property

End Class
