' Stand-in for the outside tray icon control HansBlomme.Windows.Forms.NotifyIcon: only the members
' the forms use, over the Windows Forms NotifyIcon, whose balloon tip and its click it passes on.
Namespace HansBlomme.Windows.Forms

    Public Class NotifyIcon
        Inherits System.ComponentModel.Component

        Public Enum EBalloonIcon
            None = 0
            Info = 1
            Warning = 2
            [Error] = 3
        End Enum

        Private WithEvents TrayIcon As New System.Windows.Forms.NotifyIcon

        Public Event DoubleClick As EventHandler
        Public Event BalloonClick(ByVal sender As Object)

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property Icon() As Icon
            Get
                Return TrayIcon.Icon
            End Get
            Set(ByVal Value As Icon)
                TrayIcon.Icon = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return TrayIcon.Text
            End Get
            Set(ByVal Value As String)
                TrayIcon.Text = Value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return TrayIcon.Visible
            End Get
            Set(ByVal Value As Boolean)
                TrayIcon.Visible = Value
            End Set
        End Property

        Public Property ContextMenu() As ContextMenu
            Get
                Return TrayIcon.ContextMenu
            End Get
            Set(ByVal Value As ContextMenu)
                TrayIcon.ContextMenu = Value
            End Set
        End Property

        Public Sub ShowBalloon(ByVal BalloonIcon As EBalloonIcon, ByVal Text As String, ByVal Title As String, ByVal Timeout As Integer)
            TrayIcon.ShowBalloonTip(Timeout, Title, Text, CType(BalloonIcon, ToolTipIcon))
        End Sub

        Private Sub TrayIcon_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TrayIcon.DoubleClick
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Private Sub TrayIcon_BalloonTipClicked(ByVal sender As Object, ByVal e As EventArgs) Handles TrayIcon.BalloonTipClicked
            RaiseEvent BalloonClick(Me)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then TrayIcon.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
