Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents trayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents trayMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.trayMenu = New System.Windows.Forms.ContextMenu
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.trayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        '
        'trayIcon
        '
        Me.trayIcon.ContextMenu = Me.trayMenu
        Me.trayIcon.Text = "Evrevo"
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(320, 40)
        Me.Menu = Me.mnuMain
        Me.Name = "frmMain"
        Me.Text = "Evrevo"
    End Sub

End Class
