Partial Public Class frmWidgetWindow

    Friend WithEvents grpLevel As System.Windows.Forms.GroupBox
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents radTop As System.Windows.Forms.RadioButton
    Friend WithEvents radRegular As System.Windows.Forms.RadioButton
    Friend WithEvents radBottom As System.Windows.Forms.RadioButton
    Friend WithEvents radHide As System.Windows.Forms.RadioButton
    Friend WithEvents grpTrans As System.Windows.Forms.GroupBox
    Friend WithEvents lblTrans As System.Windows.Forms.Label
    Friend WithEvents numTrans As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents chkLock As System.Windows.Forms.CheckBox
    Friend WithEvents chkClickThru As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.grpLevel = New System.Windows.Forms.GroupBox
        Me.lblLevel = New System.Windows.Forms.Label
        Me.radTop = New System.Windows.Forms.RadioButton
        Me.radRegular = New System.Windows.Forms.RadioButton
        Me.radBottom = New System.Windows.Forms.RadioButton
        Me.radHide = New System.Windows.Forms.RadioButton
        Me.grpTrans = New System.Windows.Forms.GroupBox
        Me.lblTrans = New System.Windows.Forms.Label
        Me.numTrans = New System.Windows.Forms.NumericUpDown
        Me.lblPercent = New System.Windows.Forms.Label
        Me.chkLock = New System.Windows.Forms.CheckBox
        Me.chkClickThru = New System.Windows.Forms.CheckBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'grpLevel
        '
        Me.grpLevel.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblLevel, Me.radTop, Me.radRegular, Me.radBottom, Me.radHide})
        Me.grpLevel.Location = New System.Drawing.Point(16, 40)
        Me.grpLevel.Size = New System.Drawing.Size(328, 136)
        Me.lblLevel.Location = New System.Drawing.Point(8, 16)
        Me.lblLevel.Size = New System.Drawing.Size(312, 28)
        Me.radTop.Location = New System.Drawing.Point(16, 48)
        Me.radTop.Size = New System.Drawing.Size(300, 20)
        Me.radRegular.Location = New System.Drawing.Point(16, 68)
        Me.radRegular.Size = New System.Drawing.Size(300, 20)
        Me.radBottom.Location = New System.Drawing.Point(16, 88)
        Me.radBottom.Size = New System.Drawing.Size(300, 20)
        Me.radHide.Location = New System.Drawing.Point(16, 108)
        Me.radHide.Size = New System.Drawing.Size(300, 20)
        '
        'grpTrans
        '
        Me.grpTrans.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTrans, Me.numTrans, Me.lblPercent})
        Me.grpTrans.Location = New System.Drawing.Point(16, 184)
        Me.grpTrans.Size = New System.Drawing.Size(328, 72)
        Me.lblTrans.Location = New System.Drawing.Point(8, 16)
        Me.lblTrans.Size = New System.Drawing.Size(312, 20)
        Me.numTrans.Location = New System.Drawing.Point(16, 40)
        Me.numTrans.Size = New System.Drawing.Size(56, 20)
        Me.lblPercent.Location = New System.Drawing.Point(80, 42)
        Me.lblPercent.Size = New System.Drawing.Size(100, 20)
        '
        'chkLock, chkClickThru
        '
        Me.chkLock.Location = New System.Drawing.Point(24, 264)
        Me.chkLock.Size = New System.Drawing.Size(300, 20)
        Me.chkClickThru.Location = New System.Drawing.Point(24, 286)
        Me.chkClickThru.Size = New System.Drawing.Size(300, 20)
        '
        'cmdOk, cmdCancel
        '
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.Location = New System.Drawing.Point(208, 320)
        Me.cmdOk.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(280, 320)
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        '
        'frmWidgetWindow
        '
        Me.AcceptButton = Me.cmdOk
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(360, 360)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpLevel, Me.grpTrans, Me.chkLock, Me.chkClickThru, Me.cmdOk, Me.cmdCancel})
        Me.Name = "frmWidgetWindow"
        Me.ResumeLayout(False)
    End Sub

End Class
