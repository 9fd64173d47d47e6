Partial Class frmKapConf
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents pnlDialogs As System.Windows.Forms.Panel
    Friend WithEvents barMain As Evrevo.ButtonListBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtEffectInc As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtEffectInt As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbAlertEffect As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlertPosition As System.Windows.Forms.ComboBox
    Friend WithEvents grpAbout As System.Windows.Forms.GroupBox
    Friend WithEvents btnAboutSelectColor As System.Windows.Forms.Button
    Friend WithEvents txtAboutFontColor As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtAboutTextSize As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAboutTitleSize As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlGeneral As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlMisc As System.Windows.Forms.Panel
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWinStartup As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkVirtualDesks As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSnap As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblEvrevoVersion As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents txtSnap As System.Windows.Forms.TextBox
    'NOTE: the following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.pnlDialogs = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtEffectInc = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtEffectInt = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbAlertEffect = New System.Windows.Forms.ComboBox
        Me.cmbAlertPosition = New System.Windows.Forms.ComboBox
        Me.grpAbout = New System.Windows.Forms.GroupBox
        Me.btnAboutSelectColor = New System.Windows.Forms.Button
        Me.txtAboutFontColor = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtAboutTextSize = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtAboutTitleSize = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.barMain = New Evrevo.ButtonListBar
        Me.pnlGeneral = New System.Windows.Forms.Panel
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.chkSnap = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtSnap = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkVirtualDesks = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chkWinStartup = New System.Windows.Forms.CheckBox
        Me.pnlMisc = New System.Windows.Forms.Panel
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.lblEvrevoVersion = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.pnlDialogs.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.grpAbout.SuspendLayout()
        Me.pnlGeneral.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.pnlMisc.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.Location = New System.Drawing.Point(312, 288)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(64, 24)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "&Ok"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(384, 288)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        '
        'pnlDialogs
        '
        Me.pnlDialogs.Controls.Add(Me.GroupBox1)
        Me.pnlDialogs.Controls.Add(Me.grpAbout)
        Me.pnlDialogs.Location = New System.Drawing.Point(72, 0)
        Me.pnlDialogs.Name = "pnlDialogs"
        Me.pnlDialogs.Size = New System.Drawing.Size(384, 280)
        Me.pnlDialogs.TabIndex = 3
        Me.pnlDialogs.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtEffectInc)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtEffectInt)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cmbAlertEffect)
        Me.GroupBox1.Controls.Add(Me.cmbAlertPosition)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 112)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(368, 152)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Alerts"
        '
        'txtEffectInc
        '
        Me.txtEffectInc.Location = New System.Drawing.Point(96, 112)
        Me.txtEffectInc.Name = "txtEffectInc"
        Me.txtEffectInc.Size = New System.Drawing.Size(64, 20)
        Me.txtEffectInc.TabIndex = 11
        Me.txtEffectInc.Text = ""
        '
        'Label7
        '
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(8, 112)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(104, 16)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Effect Increment"
        '
        'txtEffectInt
        '
        Me.txtEffectInt.Location = New System.Drawing.Point(96, 88)
        Me.txtEffectInt.Name = "txtEffectInt"
        Me.txtEffectInt.Size = New System.Drawing.Size(64, 20)
        Me.txtEffectInt.TabIndex = 9
        Me.txtEffectInt.Text = ""
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(8, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 16)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Effect Interval"
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(8, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 16)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Alert Position"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Alert Effect"
        '
        'cmbAlertEffect
        '
        Me.cmbAlertEffect.Items.AddRange(New Object() {"No Effect", "Slide Effect", "Fade Effect"})
        Me.cmbAlertEffect.Location = New System.Drawing.Point(96, 56)
        Me.cmbAlertEffect.Name = "cmbAlertEffect"
        Me.cmbAlertEffect.Size = New System.Drawing.Size(128, 21)
        Me.cmbAlertEffect.TabIndex = 1
        '
        'cmbAlertPosition
        '
        Me.cmbAlertPosition.Items.AddRange(New Object() {"Center Screen", "Top Center", "Bottom Center"})
        Me.cmbAlertPosition.Location = New System.Drawing.Point(96, 24)
        Me.cmbAlertPosition.Name = "cmbAlertPosition"
        Me.cmbAlertPosition.Size = New System.Drawing.Size(128, 21)
        Me.cmbAlertPosition.TabIndex = 0
        '
        'grpAbout
        '
        Me.grpAbout.Controls.Add(Me.btnAboutSelectColor)
        Me.grpAbout.Controls.Add(Me.txtAboutFontColor)
        Me.grpAbout.Controls.Add(Me.Label4)
        Me.grpAbout.Controls.Add(Me.txtAboutTextSize)
        Me.grpAbout.Controls.Add(Me.Label3)
        Me.grpAbout.Controls.Add(Me.txtAboutTitleSize)
        Me.grpAbout.Controls.Add(Me.Label1)
        Me.grpAbout.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpAbout.Location = New System.Drawing.Point(8, 12)
        Me.grpAbout.Name = "grpAbout"
        Me.grpAbout.Size = New System.Drawing.Size(368, 88)
        Me.grpAbout.TabIndex = 6
        Me.grpAbout.TabStop = False
        Me.grpAbout.Text = "About Dialogs"
        '
        'btnAboutSelectColor
        '
        Me.btnAboutSelectColor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAboutSelectColor.Location = New System.Drawing.Point(168, 48)
        Me.btnAboutSelectColor.Name = "btnAboutSelectColor"
        Me.btnAboutSelectColor.Size = New System.Drawing.Size(24, 20)
        Me.btnAboutSelectColor.TabIndex = 8
        Me.btnAboutSelectColor.Text = "..."
        Me.btnAboutSelectColor.Visible = False
        '
        'txtAboutFontColor
        '
        Me.txtAboutFontColor.Location = New System.Drawing.Point(96, 48)
        Me.txtAboutFontColor.Name = "txtAboutFontColor"
        Me.txtAboutFontColor.Size = New System.Drawing.Size(64, 20)
        Me.txtAboutFontColor.TabIndex = 7
        Me.txtAboutFontColor.Text = ""
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(8, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Font Color"
        '
        'txtAboutTextSize
        '
        Me.txtAboutTextSize.Location = New System.Drawing.Point(256, 24)
        Me.txtAboutTextSize.Name = "txtAboutTextSize"
        Me.txtAboutTextSize.Size = New System.Drawing.Size(48, 20)
        Me.txtAboutTextSize.TabIndex = 5
        Me.txtAboutTextSize.Text = ""
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(160, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Text Font Size"
        '
        'txtAboutTitleSize
        '
        Me.txtAboutTitleSize.Location = New System.Drawing.Point(96, 24)
        Me.txtAboutTitleSize.Name = "txtAboutTitleSize"
        Me.txtAboutTitleSize.Size = New System.Drawing.Size(48, 20)
        Me.txtAboutTitleSize.TabIndex = 1
        Me.txtAboutTitleSize.Text = ""
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Title Font Size"
        '
        'barMain
        '
        Me.barMain.AutoScroll = True
        Me.barMain.ButtonWidth = 72
        Me.barMain.Location = New System.Drawing.Point(0, 0)
        Me.barMain.Name = "barMain"
        Me.barMain.Size = New System.Drawing.Size(72, 312)
        Me.barMain.TabIndex = 4
        '
        'pnlGeneral
        '
        Me.pnlGeneral.Controls.Add(Me.GroupBox4)
        Me.pnlGeneral.Controls.Add(Me.GroupBox2)
        Me.pnlGeneral.Controls.Add(Me.GroupBox3)
        Me.pnlGeneral.Location = New System.Drawing.Point(72, 0)
        Me.pnlGeneral.Name = "pnlGeneral"
        Me.pnlGeneral.Size = New System.Drawing.Size(384, 280)
        Me.pnlGeneral.TabIndex = 5
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkSnap)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.txtSnap)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox4.Location = New System.Drawing.Point(8, 80)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(368, 56)
        Me.GroupBox4.TabIndex = 8
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Global Widget Settings"
        '
        'chkSnap
        '
        Me.chkSnap.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSnap.Location = New System.Drawing.Point(16, 24)
        Me.chkSnap.Name = "chkSnap"
        Me.chkSnap.Size = New System.Drawing.Size(160, 16)
        Me.chkSnap.TabIndex = 1
        Me.chkSnap.Text = "Snap to Screen Edges"
        '
        'Label8
        '
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(176, 27)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(136, 16)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Snap Distance (in pixels)"
        '
        'txtSnap
        '
        Me.txtSnap.Location = New System.Drawing.Point(312, 24)
        Me.txtSnap.Name = "txtSnap"
        Me.txtSnap.Size = New System.Drawing.Size(40, 20)
        Me.txtSnap.TabIndex = 2
        Me.txtSnap.Text = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkVirtualDesks)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(368, 56)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "General Settings"
        '
        'chkVirtualDesks
        '
        Me.chkVirtualDesks.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkVirtualDesks.Location = New System.Drawing.Point(16, 24)
        Me.chkVirtualDesks.Name = "chkVirtualDesks"
        Me.chkVirtualDesks.Size = New System.Drawing.Size(160, 16)
        Me.chkVirtualDesks.TabIndex = 1
        Me.chkVirtualDesks.Text = "Always on Virtual Desktops"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkWinStartup)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(8, 152)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(368, 48)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Startup"
        '
        'chkWinStartup
        '
        Me.chkWinStartup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkWinStartup.Location = New System.Drawing.Point(16, 24)
        Me.chkWinStartup.Name = "chkWinStartup"
        Me.chkWinStartup.Size = New System.Drawing.Size(160, 16)
        Me.chkWinStartup.TabIndex = 0
        Me.chkWinStartup.Text = "Run Evrevo on Startup"
        '
        'pnlMisc
        '
        Me.pnlMisc.Controls.Add(Me.GroupBox5)
        Me.pnlMisc.Location = New System.Drawing.Point(72, 0)
        Me.pnlMisc.Name = "pnlMisc"
        Me.pnlMisc.Size = New System.Drawing.Size(384, 272)
        Me.pnlMisc.TabIndex = 6
        Me.pnlMisc.Visible = False
        '
        'GroupBox5
        '
        Me.GroupBox5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox5.Location = New System.Drawing.Point(8, 12)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(368, 60)
        Me.GroupBox5.TabIndex = 6
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Misclaneous"
        '
        'lblEvrevoVersion
        '
        Me.lblEvrevoVersion.Enabled = False
        Me.lblEvrevoVersion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblEvrevoVersion.Location = New System.Drawing.Point(80, 280)
        Me.lblEvrevoVersion.Name = "lblEvrevoVersion"
        Me.lblEvrevoVersion.Size = New System.Drawing.Size(168, 16)
        Me.lblEvrevoVersion.TabIndex = 0
        Me.lblEvrevoVersion.Text = "Evrevo Version"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LinkLabel1.Location = New System.Drawing.Point(80, 296)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(216, 16)
        Me.LinkLabel1.TabIndex = 7
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://evrevo.example"
        '
        'frmKapConf
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(458, 318)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.barMain)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.pnlGeneral)
        Me.Controls.Add(Me.pnlDialogs)
        Me.Controls.Add(Me.lblEvrevoVersion)
        Me.Controls.Add(Me.pnlMisc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmKapConf"
        Me.Text = "Evrevo Configuration"
        Me.pnlDialogs.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.grpAbout.ResumeLayout(False)
        Me.pnlGeneral.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.pnlMisc.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
