Public Class UpdateTests

    Private Shared Function Texts(ByVal Window As fundupdate.frmMainWindow) As String
        Return String.Join("|", Window.lstLog.Items.Cast(Of ListViewItem).Select(Function(Item) Item.Text.Trim() & "#" & Item.ImageIndex))
    End Function

    <Fact>
    Public Sub UpdateAppliesTheServersPackagesToTheDatabaseAndTheClient()
        Install.Reset()
        Install.ServerHasPackages(2)
        Using Window As New fundupdate.frmMainWindow, Answers As New Dialogs(Dialogs.Reply(DialogResult.OK))
            Window.Show()
            Window.btnDownload.PerformClick()
            Assert.True(Install.WaitFor(Function() Install.ReadLog().Contains("Fundraiser is up to date.")), Install.ReadLog())
            Console.WriteLine(Texts(Window))
            Console.WriteLine(Install.ReadLog())
        End Using
    End Sub

End Class
