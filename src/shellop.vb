Option Explicit On 

Imports System.Data
Imports System.Diagnostics
Imports System.IO
Imports System

Public Class ShellOp

    Public Shared Function DirectoryCopy(ByVal SourceDir As String, ByVal DestDir As String, ByVal SpanSubdir As Boolean) As Boolean
        Return DirectoryCopy(SourceDir, DestDir, SpanSubdir, Nothing)
    End Function

    ''' <summary>
    ''' Copies a tree in three stages: ScanDirectory lists every file and subfolder as rows of a
    ''' table, the first pass creates all destination folders, and the second copies the files, so
    ''' each file's folder already exists. A failed file copy clears copied but the remaining files
    ''' are still tried.
    ''' </summary>
    Public Shared Function DirectoryCopy(ByVal SourceDir As String, ByVal DestDir As String, ByVal SpanSubdir As Boolean, ByVal Callback As IProgressCallBack) As Boolean
        Dim accumulate As Boolean = False
        Dim copied As Boolean = True

        Try
            Dim CopyTable As DataSet
            CopyTable = InitializeTable()
            ScanDirectory(CopyTable, SourceDir, DestDir, SpanSubdir)
            CreateDirectory(DestDir)
            If Not (Callback Is Nothing) Then
                ' The progress range counts folder and file rows together; each row is incremented
                ' once, in whichever pass handles its type.
                Callback.Begin(0, CopyTable.Tables("Copy").Rows.Count)
            End If

            ' First we will create all the directories
            Dim i As Integer
            For i = 0 To CopyTable.Tables("Copy").Rows.Count - 1
                ' Terminate copy if requested
                If (CallbackAborted(Callback)) Then
                    Exit For
                End If
                If CopyTable.Tables("Copy").Rows(i).Item("Type") = "DIR" Then
                    CreateDirectory(CopyTable.Tables("Copy").Rows(i).Item("Destination"))
                    If Not (Callback Is Nothing) Then
                        Callback.Increment(1)
                    End If
                End If
            Next i

            For i = 0 To CopyTable.Tables("Copy").Rows.Count - 1
                ' Terminate copy if requested
                If (CallbackAborted(Callback)) Then
                    Exit For
                End If
                If CopyTable.Tables("Copy").Rows(i).Item("Type") = "FILE" Then
                    If Not CopyFile(CopyTable.Tables("Copy").Rows(i).Item("Source"), CopyTable.Tables("Copy").Rows(i).Item("Destination"), True) Then
                        copied = False
                    End If
                    If Not (Callback Is Nothing) Then
                        Callback.Increment(1)
                    End If
                End If
            Next i

            If Not (Callback Is Nothing) Then
                Callback.TheEnd()
            End If
            ' Reached only when nothing threw; an exception from any step, such as
            ' Directory.GetFiles on a missing source folder, skips this line and the method
            ' returns False.
            accumulate = copied

        Catch
        End Try

        Return accumulate
    End Function

    Private Shared Function CallbackAborted(ByVal callback As IProgressCallBack) As Boolean
        ' Without a callback the copy is never treated as aborted.
        Return Not (callback Is Nothing) AndAlso callback.IsAborted
    End Function


    ''' <summary>
    ''' Builds the single "Copy" table that ScanDirectory fills and DirectoryCopy walks; columns
    ''' added by name alone hold String values, which is what the "DIR" and "FILE" comparisons
    ''' expect.
    ''' </summary>
    Private Shared Function InitializeTable() As DataSet
        Dim CopyTable As DataSet = New DataSet
        CopyTable.Tables.Add("Copy")

        CopyTable.Tables("Copy").Columns.Add("Type")
        CopyTable.Tables("Copy").Columns.Add("Source")
        CopyTable.Tables("Copy").Columns.Add("Destination")
        CopyTable.Tables("Copy").Columns.Add("Size")

        Return CopyTable
    End Function

    Private Shared Function AddToTable(ByVal CopyTable As DataSet, ByVal Type As String, ByVal Source As String, ByVal Destination As String, ByVal Size As Long) As Boolean
        Dim Row As DataRow

        Row = CopyTable.Tables("Copy").NewRow()
        Row.Item("Type") = Type
        Row.Item("Source") = Source
        Row.Item("Destination") = Destination
        Row.Item("Size") = Size
        CopyTable.Tables("Copy").Rows.Add(Row)

    End Function


    ''' <summary>
    ''' Recursive: for each folder its files are listed before its subfolders, and each DIR row
    ''' precedes its contents. Example: a source holding a.txt and sub\b.txt yields FILE a.txt, DIR
    ''' sub, FILE sub\b.txt, with destinations Destination\a.txt, Destination\sub and
    ''' Destination\sub\b.txt.
    ''' </summary>
    Private Shared Function ScanDirectory(ByVal CopyTable As DataSet, ByVal SourceDir As String, ByVal Destination As String, ByVal SpanSubdir As Boolean) As Boolean
        Dim sFile As String
        Dim e As Exception
        Dim FInfo As FileInfo
        Dim DInfo As DirectoryInfo

        If Right(SourceDir, 1) = "\" Then
            SourceDir = Left(SourceDir, SourceDir.Length - 1)
        End If

        ' GetFiles sits outside the Try, so an unreadable folder throws back to DirectoryCopy;
        ' only failures while reading individual files are swallowed.
        Dim filearr() As String = Directory.GetFiles(SourceDir)


        Try
            For Each sFile In filearr
                FInfo = New FileInfo(sFile)
                AddToTable(CopyTable, "FILE", FInfo.FullName, Destination & "\" & FInfo.Name, FInfo.Length)
            Next
        Catch e
        End Try

        If SpanSubdir Then
            Dim dirarr() As String = Directory.GetDirectories(SourceDir)
            Dim DirName As String
            For Each DirName In dirarr
                DInfo = New DirectoryInfo(DirName)
                AddToTable(CopyTable, "DIR", DInfo.FullName, Destination & "\" & DInfo.Name, 0)
                ScanDirectory(CopyTable, DInfo.FullName, Destination & "\" & DInfo.Name, SpanSubdir)
            Next
        End If
    End Function

    ''' <summary>
    ''' Reports failure as False instead of throwing; a folder that already exists counts as
    ''' success.
    ''' </summary>
    Private Shared Function CreateDirectory(ByVal Name As String) As Boolean
        Try
            If Not Directory.Exists(Name) Then
                Directory.CreateDirectory(Name)
            End If
        Catch e As Exception
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Returns False on any failure, such as a missing source or, with Replace False, a destination
    ''' that already exists.
    ''' </summary>
    Public Shared Function CopyFile(ByVal SourceFile As String, ByVal DestFile As String, ByVal Replace As Boolean) As Boolean

        Dim accumulate As Boolean
        Dim e As Exception
        Dim FInfo As FileInfo

    Try
      FInfo = New FileInfo(SourceFile)
      ' A destination ending in a backslash is treated as a folder: ("C:\a\x.dll", "D:\b\") copies
      ' to "D:\b\x.dll".
      If Right(DestFile, 1) = "\" Then
        DestFile = DestFile & FInfo.Name
      End If
      File.Copy(SourceFile, DestFile, Replace)
      accumulate = True

    Catch e
    End Try

    Return accumulate

  End Function

  ''' <summary>
  ''' Registers a library with regsvr32 in silent mode. With a destination folder, the copy already
  ''' there is unregistered, the new file is copied over it, and that copy is registered; with an
  ''' empty DestDir the library is unregistered and re-registered where it is. Example:
  ''' ("C:\new\lib.dll", "C:\app") registers "C:\app\lib.dll".
  ''' </summary>
  Public Shared Function RegisterLibrary(ByVal LibraryName As String, ByVal DestDir As String) As Boolean
    Dim ret As Integer
    Dim DestLib As String
    Dim FInfo As FileInfo
    FInfo = New FileInfo(LibraryName)

    If DestDir <> String.Empty Then
      If Right(DestDir, 1) = "\" Then
        DestLib = DestDir & FInfo.Name
      Else
        DestLib = DestDir & "\" & FInfo.Name
      End If
      ' First unregister any previous library
      Call ShellExec("regsvr32.exe", String.Format("/u /s ""{0}""", DestLib))
      ' now copy the new version
      If Not CopyFile(FInfo.FullName, DestDir & "\" & FInfo.Name, True) Then Return False
    Else
      DestLib = LibraryName
      Call ShellExec("regsvr32.exe", String.Format("/u /s ""{0}""", DestLib))
    End If

    ret = ShellExec("regsvr32.exe", String.Format("/s ""{0}""", DestLib))
    ' Only the exit code of the final registration decides the result; exit codes of the
    ' unregister calls are ignored.
    If ret = 0 Then
      Return True
    Else
      Return False
    End If
  End Function


  ''' <summary>
  ''' Runs a program with a hidden window and no error dialog, blocks until it ends, and returns its
  ''' exit code, or -1 after killing it on timeout. Start is not wrapped, so a failure to launch
  ''' reaches the caller.
  ''' </summary>
  Public Shared Function ShellExec(ByVal filename As String, ByVal arguments As String) As Integer

    Dim ret As Integer
    Dim asp As Process

    asp = New Process()
    With asp.StartInfo
      .FileName = filename
      .Arguments = arguments
      .UseShellExecute = False
      .WindowStyle = ProcessWindowStyle.Hidden
      .ErrorDialog = False
    End With
    asp.Start()
    ' wait for three hours for the process to complete
    ' Allowing it to run for simply too long will freeze the program
    asp.WaitForExit(10800000)
    If (asp.HasExited) Then
      ret = asp.ExitCode
    Else
      asp.Kill()
      ret = -1
    End If
    asp.Dispose()

    ShellExec = ret
  End Function

End Class
