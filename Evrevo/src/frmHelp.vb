' Displays a help page in a browser control and re-enables the given widget form when closing.
' File must be set before Load, which navigates to it once; the constructor and OnResize size the
' browser inside the client area, and OnResize also keeps the close button at the bottom-right
' corner.
Partial Public Class frmHelp
    Inherits Carbon.DialogBase
    Public File As String
    Dim _Widget As frmWidget

    Public Sub New(ByRef Widget As frmWidget)
        MyBase.New()

        If Settings.ForeplayActive Then Me.TopMost = True
        Me.HeaderStartColor = "#663399"
        Me.HeaderEndColor = "#CEB6E7"
        Me.PaintCustom = True
        ShowShadow = modMain.ShowShadow()
        _Widget = Widget
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        wbHelp.Width = Me.ClientSize.Width - 32
        ' A 400 by 300 client area gives a 368 by 220 browser.
        wbHelp.Height = Me.ClientSize.Height - 80
        wbHelp.Left = 16
    End Sub

    Private Sub frmHelp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        wbHelp.Navigate2(File)
    End Sub

    Private Sub frmHelp_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        _Widget.Enabled = True
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        wbHelp.Width = Me.ClientSize.Width - 32
        wbHelp.Height = Me.ClientSize.Height - 80
        cmdClose.Location = New Point(Me.ClientSize.Width - cmdClose.Width - 10, _
            Me.ClientSize.Height - 5 - cmdClose.Height)
        MyBase.OnResize(e)
    End Sub
End Class
