' Stand-in for the outside browser control AxSHDocVw.AxWebBrowser and SHDocVw's command enums:
' Navigate shows the page's text, tags left out, in a read-only box; ExecWB's print command shows
' the PrintDialog and prints that text, or shows why it cannot (no printer).
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Namespace SHDocVw

    Public Enum OLECMDID
        OLECMDID_PRINT = 6
    End Enum

    Public Enum OLECMDEXECOPT
        OLECMDEXECOPT_DODEFAULT = 0
        OLECMDEXECOPT_PROMPTUSER = 1
        OLECMDEXECOPT_DONTPROMPTUSER = 2
    End Enum

End Namespace

Namespace AxSHDocVw

    Public Class AxWebBrowser
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Private PageText As New TextBox
        Private WithEvents Document As New PrintDocument
        Private PrintedChars As Integer
        Private _OcxState As AxHost.State

        Public Sub New()
            PageText.Multiline = True
            PageText.ReadOnly = True
            PageText.ScrollBars = ScrollBars.Vertical
            PageText.BackColor = Color.White
            PageText.Dock = DockStyle.Fill
            Controls.Add(PageText)
        End Sub

        ''' <summary>
        ''' The state is only kept in this stub and never applied, unlike AxHost, where OcxState
        ''' restores the ActiveX control's saved state.
        ''' </summary>
        Public Property OcxState() As AxHost.State
            Get
                Return _OcxState
            End Get
            Set(ByVal Value As AxHost.State)
                _OcxState = Value
            End Set
        End Property

        Public Sub Navigate(ByVal URL As String)
            Dim Html As String
            If URL.Contains("://") Then
                Html = New System.Net.WebClient().DownloadString(URL)
            Else
                Html = System.IO.File.ReadAllText(URL)
            End If
            PageText.Text = System.Net.WebUtility.HtmlDecode(Regex.Replace(Html, "<[^>]*>", String.Empty)).Trim()
        End Sub

        ''' <summary>
        ''' cmdID is ignored, so every command prints in this stub, while the real control runs the
        ''' command it names.
        ''' </summary>
        Public Sub ExecWB(ByVal cmdID As SHDocVw.OLECMDID, ByVal cmdexecopt As SHDocVw.OLECMDEXECOPT, ByVal pvaIn As Object, ByVal pvaOut As Object)
            Dim Dialog As New PrintDialog
            Dialog.Document = Document
            If cmdexecopt = SHDocVw.OLECMDEXECOPT.OLECMDEXECOPT_PROMPTUSER AndAlso Dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            PrintedChars = 0
            Try
                Document.Print()
            Catch ex As InvalidPrinterException
                MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Sub

        Private Sub Document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles Document.PrintPage
            Dim Fitted, Lines As Integer
            Dim Rest As String = PageText.Text.Substring(PrintedChars)
            e.Graphics.MeasureString(Rest, PageText.Font, e.MarginBounds.Size, StringFormat.GenericTypographic, Fitted, Lines)
            e.Graphics.DrawString(Rest, PageText.Font, Brushes.Black, e.MarginBounds, StringFormat.GenericTypographic)
            PrintedChars += Fitted
            e.HasMorePages = Fitted > 0 AndAlso PrintedChars < PageText.Text.Length
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
