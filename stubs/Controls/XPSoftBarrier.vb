' Stand-in for the outside panel control mdobler.XPCommonControls.XPSoftBarrier: a panel with a
' dark header band, as tall as its top padding, that shows Icon and HeaderText.
Namespace mdobler.XPCommonControls

    Public Class XPSoftBarrier
        Inherits Panel

        Private _Icon As Icon
        Private _HeaderText As String

        Public Property Icon() As Icon
            Get
                Return _Icon
            End Get
            Set(ByVal Value As Icon)
                _Icon = Value
                Invalidate()
            End Set
        End Property

        Public Property HeaderText() As String
            Get
                Return _HeaderText
            End Get
            Set(ByVal Value As String)
                _HeaderText = Value
                Invalidate()
            End Set
        End Property

        ' The controls sit below the header band as the designer placed them, not below the padding.
        Public Overrides ReadOnly Property DisplayRectangle() As Rectangle
            Get
                Return ClientRectangle
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.FillRectangle(Brushes.MidnightBlue, 0, 0, Width, Padding.Top)
            If _Icon IsNot Nothing Then e.Graphics.DrawIcon(_Icon, New Rectangle(8, 8, 32, 32))
            Using HeaderFont As New Font(Font.FontFamily, 12, FontStyle.Bold)
                e.Graphics.DrawString(_HeaderText, HeaderFont, Brushes.White, 64, 8)
            End Using
        End Sub

    End Class

End Namespace
