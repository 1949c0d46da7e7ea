<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSettings))
		Me.chkProxy = New System.Windows.Forms.CheckBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.txtAddress = New System.Windows.Forms.TextBox
		Me.txtPort = New System.Windows.Forms.TextBox
		Me.btnOK = New System.Windows.Forms.Button
		Me.btnCancel = New System.Windows.Forms.Button
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.txtPassword = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.txtUserName = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.GroupBox1.SuspendLayout()
		Me.SuspendLayout()
		'
		'chkProxy
		'
		Me.chkProxy.Location = New System.Drawing.Point(8, 20)
		Me.chkProxy.Name = "chkProxy"
		Me.chkProxy.Size = New System.Drawing.Size(209, 20)
		Me.chkProxy.TabIndex = 0
		Me.chkProxy.Text = "Use a proxy server for your LAN"
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(25, 50)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(47, 13)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "Address:"
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(179, 50)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(28, 13)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "Port:"
		'
		'txtAddress
		'
		Me.txtAddress.Location = New System.Drawing.Point(75, 48)
		Me.txtAddress.Name = "txtAddress"
		Me.txtAddress.Size = New System.Drawing.Size(92, 20)
		Me.txtAddress.TabIndex = 3
		Me.txtAddress.Text = ""
		'
		'txtPort
		'
		Me.txtPort.Location = New System.Drawing.Point(215, 48)
		Me.txtPort.MaxLength = 5
		Me.txtPort.Name = "txtPort"
		Me.txtPort.Size = New System.Drawing.Size(42, 20)
		Me.txtPort.TabIndex = 4
		Me.txtPort.Text = ""
		'
		'btnOK
		'
		Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnOK.Location = New System.Drawing.Point(116, 155)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.TabIndex = 5
		Me.btnOK.Text = "OK"
		'
		'btnCancel
		'
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(199, 155)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.TabIndex = 6
		Me.btnCancel.Text = "Cancel"
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.txtPassword)
		Me.GroupBox1.Controls.Add(Me.Label4)
		Me.GroupBox1.Controls.Add(Me.txtUserName)
		Me.GroupBox1.Controls.Add(Me.Label3)
		Me.GroupBox1.Controls.Add(Me.chkProxy)
		Me.GroupBox1.Controls.Add(Me.Label2)
		Me.GroupBox1.Controls.Add(Me.txtAddress)
		Me.GroupBox1.Controls.Add(Me.txtPort)
		Me.GroupBox1.Controls.Add(Me.Label1)
		Me.GroupBox1.Location = New System.Drawing.Point(10, 8)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(268, 135)
		Me.GroupBox1.TabIndex = 7
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "Proxy Server"
		'
		'txtPassword
		'
		Me.txtPassword.Location = New System.Drawing.Point(74, 102)
		Me.txtPassword.Name = "txtPassword"
		Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.txtPassword.Size = New System.Drawing.Size(181, 20)
		Me.txtPassword.TabIndex = 8
		Me.txtPassword.Text = ""
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(16, 105)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(59, 13)
		Me.Label4.TabIndex = 7
		Me.Label4.Text = "Password:"
		'
		'txtUserName
		'
		Me.txtUserName.Location = New System.Drawing.Point(75, 75)
		Me.txtUserName.Name = "txtUserName"
		Me.txtUserName.Size = New System.Drawing.Size(181, 20)
		Me.txtUserName.TabIndex = 6
		Me.txtUserName.Text = ""
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(8, 78)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(70, 13)
		Me.Label3.TabIndex = 5
		Me.Label3.Text = "User Name:"
		'
		'frmSettings
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(288, 186)
		Me.Controls.Add(Me.GroupBox1)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOK)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmSettings"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Proxy Settings"
		Me.GroupBox1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	Private components As System.ComponentModel.IContainer
  Friend WithEvents chkProxy As System.Windows.Forms.CheckBox
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents txtAddress As System.Windows.Forms.TextBox
  Friend WithEvents txtPort As System.Windows.Forms.TextBox
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents txtUserName As System.Windows.Forms.TextBox
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents txtPassword As System.Windows.Forms.TextBox
#End Region
End Class
