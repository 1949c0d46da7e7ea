' Appends lines to a log file, opening and closing the file for each line so no handle stays open
' between writes; AddText prefixes the current time, and AddHeading puts a text line between two
' separator lines.
Imports System.IO
Imports System.Text
Friend Class FileLogger

    Private FileWriter As FileStream
    Private strLogFilePath As String

    Public Sub New(ByVal LogFilePath As String)
        strLogFilePath = LogFilePath
    End Sub

    Public Sub AddText(ByVal strMessage As String)
        ' Now is formatted by String.Format with the current culture's date and time pattern.
        Output(String.Format("{0}:  {1}", Now, strMessage))
    End Sub

    Public Sub AddSepperator()
        Output("==================")
    End Sub

    Public Sub AddHeading(ByVal strHeading As String)
        AddSepperator()
        AddText(strHeading)
        AddSepperator()
    End Sub

    Private Sub Output(ByVal strMessage As String)
        ' GetBytes does not emit a byte-order mark, so the True flag does not add one to each
        ' line.
        Dim line As Byte() = (New UTF8Encoding(True)).GetBytes(strMessage & vbNewLine)
        If File.Exists(strLogFilePath) Then
            FileWriter = File.Open(strLogFilePath, FileMode.Append)
        Else
            FileWriter = File.Create(strLogFilePath)
        End If
        FileWriter.Write(line, 0, line.Length)
        FileWriter.Flush()
        FileWriter.Close()
    End Sub

End Class
