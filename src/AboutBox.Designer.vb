<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class AboutBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents XpSoftBarrier1 As mdobler.XPCommonControls.XPSoftBarrier

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutBox))
        Me.XpSoftBarrier1 = New mdobler.XPCommonControls.XPSoftBarrier
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.XpSoftBarrier1.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpSoftBarrier1
        '
        Me.XpSoftBarrier1.BackColor = System.Drawing.Color.Transparent
        Me.XpSoftBarrier1.Controls.Add(Me.TextBox1)
        Me.XpSoftBarrier1.Controls.Add(Me.Label1)
        Me.XpSoftBarrier1.Controls.Add(Me.btnCancel)
        Me.XpSoftBarrier1.Controls.Add(Me.lblCopyright)
        Me.XpSoftBarrier1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XpSoftBarrier1.HeaderText = "Fundraiser Live Updates"
        Me.XpSoftBarrier1.Icon = CType(resources.GetObject("XpSoftBarrier1.Icon"), System.Drawing.Icon)
        Me.XpSoftBarrier1.Location = New System.Drawing.Point(0, 0)
        Me.XpSoftBarrier1.Name = "XpSoftBarrier1"
        Me.XpSoftBarrier1.Padding = New System.Windows.Forms.Padding(0, 48, 0, 0)
        Me.XpSoftBarrier1.Size = New System.Drawing.Size(360, 174)
        Me.XpSoftBarrier1.TabIndex = 4
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.White
        Me.TextBox1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextBox1.Location = New System.Drawing.Point(8, 72)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(344, 64)
        Me.TextBox1.TabIndex = 7
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(16, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(336, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Version 3"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(144, 144)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "OK"
        '
        'lblCopyright
        '
        Me.lblCopyright.ForeColor = System.Drawing.Color.White
        Me.lblCopyright.Location = New System.Drawing.Point(69, 34)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(309, 16)
        Me.lblCopyright.TabIndex = 2
        Me.lblCopyright.Text = "Copyright © 2010 Prinofen Limited. All rights reserved."
        '
        'AboutBox
        '
        Me.AcceptButton = Me.btnCancel
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(360, 174)
        Me.Controls.Add(Me.XpSoftBarrier1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutBox"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About"
        Me.XpSoftBarrier1.ResumeLayout(False)
        Me.XpSoftBarrier1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

End Class
