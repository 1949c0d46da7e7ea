''' <summary>
''' Dialog for editing the proxy settings kept in settings.ini beside the executable. Loading fills
''' the controls from a new SettingsIni, OK writes every field back through another instance and
''' closes, and Cancel closes without writing. A shared flag marks that a settings form is already
''' open, and each form remembers in active whether it set that flag, so only the form that set it
''' clears it when it closes.
''' </summary>
Public Class frmSettings
  Inherits System.Windows.Forms.Form
  Shared showing As Boolean
  Private active As Boolean = False
  Private Const SettingsFile = "\settings.ini"

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  Private Sub chkProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProxy.CheckedChanged

    ' Proxy fields are editable only while the proxy checkbox is ticked.
    If chkProxy.Checked Then
      txtAddress.Enabled = True
      txtPort.Enabled = True
      txtUserName.Enabled = True
      txtPassword.Enabled = True
    Else
      txtAddress.Enabled = False
      txtPort.Enabled = False
      txtUserName.Enabled = False
      txtPassword.Enabled = False
    End If

  End Sub

  Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim ini As SettingsIni

    If showing Then
      Me.Close()
    Else
      showing = True
      active = True
    End If

    ini = New SettingsIni(System.Windows.Forms.Application.StartupPath + SettingsFile)

    txtAddress.Text = ini.ProxyAddress
    txtPort.Text = ini.ProxyPort
    txtUserName.Text = ini.ProxyUserName
    txtPassword.Text = ini.ProxyPassword
    chkProxy.Checked = ini.ProxyEnabled
    ' Setting Checked to the value it already holds raises no CheckedChanged event, so the handler
    ' is called directly to bring the text boxes' enabled state in line with the checkbox.
    chkProxy_CheckedChanged(sender, e)
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    Me.Close()
  End Sub

  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    Dim ini As SettingsIni

    ini = New SettingsIni(System.Windows.Forms.Application.StartupPath + SettingsFile)

    ini.ProxyAddress = txtAddress.Text
    ini.ProxyPort = txtPort.Text
    ini.ProxyUserName = txtUserName.Text
    ini.ProxyPassword = txtPassword.Text
    ini.ProxyEnabled = chkProxy.Checked

    Me.Close()
  End Sub

  Private Sub frmSettings_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    If active Then
      showing = False
    End If
  End Sub

End Class
