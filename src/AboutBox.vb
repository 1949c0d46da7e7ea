''' <summary>
''' Keeps only one About box open at a time: Load closes any new instance while the shared flag says
''' one is showing, otherwise it sets that flag and marks itself active, so only the instance that
''' set the flag clears it on Closed.
''' </summary>
Public Class AboutBox
    Private Shared showing As Boolean
    Private active As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub AboutBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If showing Then
            Me.Close()
        Else
            showing = True
            active = True
        End If
    End Sub

    Private Sub AboutBox_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        If active Then showing = False
    End Sub

End Class
