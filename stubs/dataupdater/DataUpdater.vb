' Stand-in for the vendor's dataupdater.exe, which a package brings to update the database named
' by its argument: exit 1 when that folder is missing; else it appends a line naming its own
' package folder to dataupdates.log in the database and exits 0.
Imports System.IO

Module DataUpdater

    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 OrElse Not Directory.Exists(args(0)) Then Return 1
        ' The package folder as the updater named it, which may hold Windows separators.
        Dim Program As String = Reflection.Assembly.GetEntryAssembly().Location
        File.AppendAllText(Path.Combine(args(0), "dataupdates.log"), Program.Substring(0, Program.LastIndexOfAny({"/"c, "\"c})) & Environment.NewLine)
        Return 0
    End Function

End Module
