Imports System.IO

''' <summary>
''' Reads and writes an ini file the way the Windows profile functions do: every Get reads the
''' file and every Write rewrites it, so one instance sees what another wrote. A missing file,
''' section or key gives the default; a Write creates what is missing.
''' </summary>
Public Class IniFile

    Private _Filename As String

    Public Sub New(ByVal Filename As String)
        _Filename = Filename
    End Sub

    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal _Default As String) As String
        Dim Lines As List(Of String) = ReadLines()
        Dim i As Integer = FindKey(Lines, FindSection(Lines, Section), Key)
        If i < 0 Then Return _Default
        Return Lines(i).Substring(Lines(i).IndexOf("="c) + 1).Trim()
    End Function

    Public Function GetInteger(ByVal Section As String, ByVal Key As String, ByVal _Default As Integer) As Integer
        Dim Value As Integer
        If Integer.TryParse(GetString(Section, Key, String.Empty), Value) Then Return Value
        Return _Default
    End Function

    Public Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Dim Lines As List(Of String) = ReadLines()
        Dim SectionLine As Integer = FindSection(Lines, Section)
        Dim i As Integer = FindKey(Lines, SectionLine, Key)
        If i >= 0 Then
            Lines(i) = Key & "=" & Value
        ElseIf SectionLine >= 0 Then
            i = SectionLine + 1
            While i < Lines.Count AndAlso Not Lines(i).Trim().StartsWith("[")
                i += 1
            End While
            Lines.Insert(i, Key & "=" & Value)
        Else
            Lines.Add("[" & Section & "]")
            Lines.Add(Key & "=" & Value)
        End If
        File.WriteAllLines(_Filename, Lines.ToArray())
    End Sub

    Public Sub WriteInteger(ByVal Section As String, ByVal Key As String, ByVal Value As Integer)
        WriteString(Section, Key, Value.ToString())
    End Sub

    Private Function ReadLines() As List(Of String)
        If Not File.Exists(_Filename) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(_Filename))
    End Function

    Private Shared Function FindSection(ByVal Lines As List(Of String), ByVal Section As String) As Integer
        Return Lines.FindIndex(Function(Line) String.Equals(Line.Trim(), "[" & Section & "]", StringComparison.OrdinalIgnoreCase))
    End Function

    ' The line of Key within the section that starts at SectionLine, or -1.
    Private Shared Function FindKey(ByVal Lines As List(Of String), ByVal SectionLine As Integer, ByVal Key As String) As Integer
        If SectionLine < 0 Then Return -1
        Dim i As Integer
        For i = SectionLine + 1 To Lines.Count - 1
            If Lines(i).Trim().StartsWith("[") Then Exit For
            If Lines(i).Contains("=") AndAlso String.Equals(Lines(i).Substring(0, Lines(i).IndexOf("="c)).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

End Class
