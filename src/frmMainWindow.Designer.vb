Partial Public Class frmMainWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mnUpdateNow As System.Windows.Forms.MenuItem
    Friend WithEvents mnExit As System.Windows.Forms.MenuItem
    Friend WithEvents XpSoftBarrier1 As mdobler.XPCommonControls.XPSoftBarrier
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnDownload As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents SystrayMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnAbout As System.Windows.Forms.MenuItem
    Friend WithEvents UpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lstLog As System.Windows.Forms.ListView
    Friend WithEvents Images As System.Windows.Forms.ImageList
    Friend WithEvents SystrayIcon As HansBlomme.Windows.Forms.NotifyIcon
    Friend WithEvents mnSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnSettings As System.Windows.Forms.MenuItem
    Friend WithEvents webUpdateDescription As AxSHDocVw.AxWebBrowser
    Friend WithEvents Message As System.Windows.Forms.ColumnHeader

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainWindow))
        Me.SystrayMenu = New System.Windows.Forms.ContextMenu
        Me.mnAbout = New System.Windows.Forms.MenuItem
        Me.mnUpdateNow = New System.Windows.Forms.MenuItem
        Me.mnSep = New System.Windows.Forms.MenuItem
        Me.mnExit = New System.Windows.Forms.MenuItem
        Me.mnSettings = New System.Windows.Forms.MenuItem
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.XpSoftBarrier1 = New mdobler.XPCommonControls.XPSoftBarrier
        Me.btnPrint = New System.Windows.Forms.Button
        Me.btnDownload = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lstLog = New System.Windows.Forms.ListView
        Me.Message = New System.Windows.Forms.ColumnHeader
        Me.Images = New System.Windows.Forms.ImageList(Me.components)
        Me.webUpdateDescription = New AxSHDocVw.AxWebBrowser
        Me.SystrayIcon = New HansBlomme.Windows.Forms.NotifyIcon(Me.components)
        Me.XpSoftBarrier1.SuspendLayout()
        CType(Me.webUpdateDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SystrayMenu
        '
        Me.SystrayMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnAbout, Me.mnUpdateNow, Me.mnSettings, Me.mnSep, Me.mnExit})
        '
        'mnAbout
        '
        Me.mnAbout.Index = 0
        Me.mnAbout.Text = "&About..."
        Me.mnAbout.Visible = False
        '
        'mnUpdateNow
        '
        Me.mnUpdateNow.Index = 1
        Me.mnUpdateNow.Text = "Check For &Updates"
        '
        'mnSep
        '
        Me.mnSep.Index = 3
        Me.mnSep.Text = "-"
        '
        'mnExit
        '
        Me.mnExit.Index = 4
        Me.mnExit.Text = "E&xit"
        '
        'mnSettings
        '
        Me.mnSettings.Index = 2
        Me.mnSettings.Text = "&Settings..."
        '
        'UpdateTimer
        '
        Me.UpdateTimer.Interval = 1000
        '
        'lblCopyright
        '
        Me.lblCopyright.ForeColor = System.Drawing.Color.White
        Me.lblCopyright.Location = New System.Drawing.Point(69, 33)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(435, 16)
        Me.lblCopyright.TabIndex = 2
        Me.lblCopyright.Text = "Copyright © 2010 Prinofen Limited. All rights reserved. v3"
        '
        'XpSoftBarrier1
        '
        Me.XpSoftBarrier1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpSoftBarrier1.BackColor = System.Drawing.Color.Transparent
        Me.XpSoftBarrier1.Controls.Add(Me.btnPrint)
        Me.XpSoftBarrier1.Controls.Add(Me.btnDownload)
        Me.XpSoftBarrier1.Controls.Add(Me.btnCancel)
        Me.XpSoftBarrier1.Controls.Add(Me.lblCopyright)
        Me.XpSoftBarrier1.Controls.Add(Me.lstLog)
        Me.XpSoftBarrier1.Controls.Add(Me.webUpdateDescription)
        Me.XpSoftBarrier1.HeaderText = "Fundraiser Update Details"
        Me.XpSoftBarrier1.Icon = CType(resources.GetObject("XpSoftBarrier1.Icon"), System.Drawing.Icon)
        Me.XpSoftBarrier1.Location = New System.Drawing.Point(0, 0)
        Me.XpSoftBarrier1.Name = "XpSoftBarrier1"
        Me.XpSoftBarrier1.Padding = New System.Windows.Forms.Padding(0, 48, 0, 0)
        Me.XpSoftBarrier1.Size = New System.Drawing.Size(615, 332)
        Me.XpSoftBarrier1.TabIndex = 0
        Me.XpSoftBarrier1.TabStop = False
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPrint.Location = New System.Drawing.Point(14, 302)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(75, 23)
        Me.btnPrint.TabIndex = 1
        Me.btnPrint.Text = "Print"
        '
        'btnDownload
        '
        Me.btnDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDownload.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDownload.Location = New System.Drawing.Point(525, 302)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(75, 23)
        Me.btnDownload.TabIndex = 3
        Me.btnDownload.Text = "Update"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(443, 302)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Close"
        '
        'lstLog
        '
        Me.lstLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstLog.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Message})
        Me.lstLog.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstLog.Location = New System.Drawing.Point(14, 65)
        Me.lstLog.MultiSelect = False
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(586, 227)
        Me.lstLog.SmallImageList = Me.Images
        Me.lstLog.TabIndex = 0
        Me.lstLog.TabStop = False
        Me.lstLog.UseCompatibleStateImageBehavior = False
        Me.lstLog.View = System.Windows.Forms.View.Details
        '
        'Message
        '
        Me.Message.Text = "Message"
        Me.Message.Width = 557
        '
        'Images
        '
        Me.Images.ImageStream = CType(resources.GetObject("Images.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Images.TransparentColor = System.Drawing.Color.Transparent
        Me.Images.Images.SetKeyName(0, "")
        Me.Images.Images.SetKeyName(1, "")
        Me.Images.Images.SetKeyName(2, "")
        Me.Images.Images.SetKeyName(3, "")
        '
        'webUpdateDescription
        '
        Me.webUpdateDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.webUpdateDescription.Enabled = True
        Me.webUpdateDescription.Location = New System.Drawing.Point(14, 65)
        Me.webUpdateDescription.OcxState = CType(resources.GetObject("webUpdateDescription.OcxState"), System.Windows.Forms.AxHost.State)
        Me.webUpdateDescription.Size = New System.Drawing.Size(585, 226)
        Me.webUpdateDescription.TabIndex = 0
        '
        'SystrayIcon
        '
        Me.SystrayIcon.ContextMenu = Me.SystrayMenu
        Me.SystrayIcon.Icon = CType(resources.GetObject("SystrayIcon.Icon"), System.Drawing.Icon)
        Me.SystrayIcon.Text = "Fundraiser Live Updates"
        Me.SystrayIcon.Visible = True
        '
        'frmMainWindow
        '
        Me.AcceptButton = Me.btnDownload
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(614, 331)
        Me.ControlBox = False
        Me.Controls.Add(Me.XpSoftBarrier1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "frmMainWindow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fundraiser Live Updates"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.XpSoftBarrier1.ResumeLayout(False)
        CType(Me.webUpdateDescription, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
