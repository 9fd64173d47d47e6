<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigure
    Inherits Carbon.DialogBase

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstPanels = New System.Windows.Forms.ListBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.pnlGeneral = New System.Windows.Forms.Panel
        Me.chkGamesMode = New System.Windows.Forms.CheckBox
        Me.chkShowDonateBalloon = New System.Windows.Forms.CheckBox
        Me.chkWinStartup = New System.Windows.Forms.CheckBox
        Me.lblLanguage = New System.Windows.Forms.Label
        Me.cmbLanguage = New System.Windows.Forms.ComboBox
        Me.chkVirtualDesks = New System.Windows.Forms.CheckBox
        Me.pnlWidgets = New System.Windows.Forms.Panel
        Me.chkKapspose = New System.Windows.Forms.CheckBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.cmdWidgetDir = New System.Windows.Forms.Button
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtWidgetDir = New System.Windows.Forms.TextBox
        Me.chkInputClone = New System.Windows.Forms.CheckBox
        Me.lblSnapDistance = New System.Windows.Forms.Label
        Me.chkSnap = New System.Windows.Forms.CheckBox
        Me.txtSnap = New System.Windows.Forms.TextBox
        Me.pnlHotkeys = New System.Windows.Forms.Panel
        Me.chkTraySHIFT = New System.Windows.Forms.CheckBox
        Me.chkTrayWIN = New System.Windows.Forms.CheckBox
        Me.chkTrayCTL = New System.Windows.Forms.CheckBox
        Me.chkTrayALT = New System.Windows.Forms.CheckBox
        Me.chkFocusSHIFT = New System.Windows.Forms.CheckBox
        Me.chkFocusWIN = New System.Windows.Forms.CheckBox
        Me.chkFocusCTL = New System.Windows.Forms.CheckBox
        Me.chkFocusALT = New System.Windows.Forms.CheckBox
        Me.chkForeplaySHIFT = New System.Windows.Forms.CheckBox
        Me.chkForeplayWIN = New System.Windows.Forms.CheckBox
        Me.chkForeplayCTL = New System.Windows.Forms.CheckBox
        Me.chkForeplayALT = New System.Windows.Forms.CheckBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtTrayMenuKey = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtFocusKey = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtForeplayKey = New System.Windows.Forms.TextBox
        Me.pnlForeplay = New System.Windows.Forms.Panel
        Me.trkTrans = New System.Windows.Forms.TrackBar
        Me.lblTransparency = New System.Windows.Forms.Label
        Me.radBgImage = New System.Windows.Forms.RadioButton
        Me.pnlBgFile = New System.Windows.Forms.Panel
        Me.cmdBgImage = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtBgImage = New System.Windows.Forms.TextBox
        Me.pnlBgColor = New System.Windows.Forms.Panel
        Me.cmdFpColor = New Carbon.ColorButton
        Me.Label11 = New System.Windows.Forms.Label
        Me.radBgColor = New System.Windows.Forms.RadioButton
        Me.chkKapLogo = New System.Windows.Forms.CheckBox
        Me.chkForeplayBg = New System.Windows.Forms.CheckBox
        Me.pnlUpdates = New System.Windows.Forms.Panel
        Me.chkUpdateBetas = New System.Windows.Forms.CheckBox
        Me.chkAutoUpdate = New System.Windows.Forms.CheckBox
        Me.pnlAdvanced = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkHideTray = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.pnlGeneral.SuspendLayout()
        Me.pnlWidgets.SuspendLayout()
        Me.pnlHotkeys.SuspendLayout()
        Me.pnlForeplay.SuspendLayout()
        CType(Me.trkTrans, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBgFile.SuspendLayout()
        Me.pnlBgColor.SuspendLayout()
        Me.pnlUpdates.SuspendLayout()
        Me.pnlAdvanced.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstPanels
        '
        Me.lstPanels.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstPanels.Location = New System.Drawing.Point(8, 10)
        Me.lstPanels.Name = "lstPanels"
        Me.lstPanels.Size = New System.Drawing.Size(120, 316)
        Me.lstPanels.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(448, 312)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.Location = New System.Drawing.Point(376, 312)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(64, 24)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "&OK"
        '
        'pnlGeneral
        '
        Me.pnlGeneral.AutoScroll = True
        Me.pnlGeneral.BackColor = System.Drawing.Color.White
        Me.pnlGeneral.Controls.Add(Me.chkGamesMode)
        Me.pnlGeneral.Controls.Add(Me.chkShowDonateBalloon)
        Me.pnlGeneral.Controls.Add(Me.chkWinStartup)
        Me.pnlGeneral.Controls.Add(Me.lblLanguage)
        Me.pnlGeneral.Controls.Add(Me.cmbLanguage)
        Me.pnlGeneral.Controls.Add(Me.chkVirtualDesks)
        Me.pnlGeneral.Location = New System.Drawing.Point(152, 56)
        Me.pnlGeneral.Name = "pnlGeneral"
        Me.pnlGeneral.Size = New System.Drawing.Size(355, 240)
        Me.pnlGeneral.TabIndex = 4
        '
        'chkGamesMode
        '
        Me.chkGamesMode.BackColor = System.Drawing.Color.Transparent
        Me.chkGamesMode.CheckAlign = System.Drawing.ContentAlignment.TopCenter
        Me.chkGamesMode.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkGamesMode.Location = New System.Drawing.Point(16, 32)
        Me.chkGamesMode.Name = "chkGamesMode"
        Me.chkGamesMode.Size = New System.Drawing.Size(232, 16)
        Me.chkGamesMode.TabIndex = 24
        Me.chkGamesMode.Text = "Games Mode"
        Me.chkGamesMode.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'chkShowDonateBalloon
        '
        Me.chkShowDonateBalloon.BackColor = System.Drawing.Color.Transparent
        Me.chkShowDonateBalloon.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkShowDonateBalloon.Location = New System.Drawing.Point(16, 120)
        Me.chkShowDonateBalloon.Name = "chkShowDonateBalloon"
        Me.chkShowDonateBalloon.Size = New System.Drawing.Size(232, 16)
        Me.chkShowDonateBalloon.TabIndex = 23
        Me.chkShowDonateBalloon.Text = "Show Donation Reminder"
        '
        'chkWinStartup
        '
        Me.chkWinStartup.BackColor = System.Drawing.Color.Transparent
        Me.chkWinStartup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkWinStartup.Location = New System.Drawing.Point(16, 56)
        Me.chkWinStartup.Name = "chkWinStartup"
        Me.chkWinStartup.Size = New System.Drawing.Size(232, 16)
        Me.chkWinStartup.TabIndex = 22
        Me.chkWinStartup.Text = "Run Evrevo on Startup"
        '
        'lblLanguage
        '
        Me.lblLanguage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblLanguage.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblLanguage.Location = New System.Drawing.Point(16, 88)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(110, 32)
        Me.lblLanguage.TabIndex = 21
        Me.lblLanguage.Text = "Select a Language"
        Me.lblLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbLanguage
        '
        Me.cmbLanguage.Location = New System.Drawing.Point(136, 88)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(136, 21)
        Me.cmbLanguage.Sorted = True
        Me.cmbLanguage.TabIndex = 20
        '
        'chkVirtualDesks
        '
        Me.chkVirtualDesks.BackColor = System.Drawing.Color.Transparent
        Me.chkVirtualDesks.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkVirtualDesks.Location = New System.Drawing.Point(16, 8)
        Me.chkVirtualDesks.Name = "chkVirtualDesks"
        Me.chkVirtualDesks.Size = New System.Drawing.Size(232, 16)
        Me.chkVirtualDesks.TabIndex = 19
        Me.chkVirtualDesks.Text = "Always on Virtual Desktops"
        '
        'pnlWidgets
        '
        Me.pnlWidgets.AutoScroll = True
        Me.pnlWidgets.BackColor = System.Drawing.Color.White
        Me.pnlWidgets.Controls.Add(Me.chkKapspose)
        Me.pnlWidgets.Controls.Add(Me.Label18)
        Me.pnlWidgets.Controls.Add(Me.cmdWidgetDir)
        Me.pnlWidgets.Controls.Add(Me.Label13)
        Me.pnlWidgets.Controls.Add(Me.txtWidgetDir)
        Me.pnlWidgets.Controls.Add(Me.chkInputClone)
        Me.pnlWidgets.Controls.Add(Me.lblSnapDistance)
        Me.pnlWidgets.Controls.Add(Me.chkSnap)
        Me.pnlWidgets.Controls.Add(Me.txtSnap)
        Me.pnlWidgets.Location = New System.Drawing.Point(520, 56)
        Me.pnlWidgets.Name = "pnlWidgets"
        Me.pnlWidgets.Size = New System.Drawing.Size(355, 240)
        Me.pnlWidgets.TabIndex = 5
        '
        'chkKapspose
        '
        Me.chkKapspose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkKapspose.Location = New System.Drawing.Point(16, 96)
        Me.chkKapspose.Name = "chkKapspose"
        Me.chkKapspose.Size = New System.Drawing.Size(248, 24)
        Me.chkKapspose.TabIndex = 24
        Me.chkKapspose.Text = "Always on Top with Foreplay"
        Me.chkKapspose.Visible = False
        '
        'Label18
        '
        Me.Label18.Enabled = False
        Me.Label18.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label18.Location = New System.Drawing.Point(112, 152)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(240, 56)
        Me.Label18.TabIndex = 23
        Me.Label18.Text = "If you choose to change the widget directory location, you must restart Evrevo " & _
            "for it to take effect. Only experienced users should change this setting."
        '
        'cmdWidgetDir
        '
        Me.cmdWidgetDir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdWidgetDir.Location = New System.Drawing.Point(320, 128)
        Me.cmdWidgetDir.Name = "cmdWidgetDir"
        Me.cmdWidgetDir.Size = New System.Drawing.Size(24, 20)
        Me.cmdWidgetDir.TabIndex = 21
        Me.cmdWidgetDir.Text = "..."
        '
        'Label13
        '
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(16, 128)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(96, 16)
        Me.Label13.TabIndex = 20
        Me.Label13.Text = "Widgets Directory"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtWidgetDir
        '
        Me.txtWidgetDir.Location = New System.Drawing.Point(112, 128)
        Me.txtWidgetDir.Name = "txtWidgetDir"
        Me.txtWidgetDir.Size = New System.Drawing.Size(208, 20)
        Me.txtWidgetDir.TabIndex = 22
        Me.txtWidgetDir.Text = ""
        '
        'chkInputClone
        '
        Me.chkInputClone.BackColor = System.Drawing.Color.Transparent
        Me.chkInputClone.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkInputClone.Location = New System.Drawing.Point(16, 64)
        Me.chkInputClone.Name = "chkInputClone"
        Me.chkInputClone.Size = New System.Drawing.Size(248, 24)
        Me.chkInputClone.TabIndex = 19
        Me.chkInputClone.Text = "Choose custom name for Widget Clones"
        '
        'lblSnapDistance
        '
        Me.lblSnapDistance.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSnapDistance.Location = New System.Drawing.Point(16, 40)
        Me.lblSnapDistance.Name = "lblSnapDistance"
        Me.lblSnapDistance.Size = New System.Drawing.Size(110, 32)
        Me.lblSnapDistance.TabIndex = 17
        Me.lblSnapDistance.Text = "Snap Distance  (pixels)"
        Me.lblSnapDistance.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSnap
        '
        Me.chkSnap.BackColor = System.Drawing.Color.Transparent
        Me.chkSnap.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSnap.Location = New System.Drawing.Point(16, 8)
        Me.chkSnap.Name = "chkSnap"
        Me.chkSnap.Size = New System.Drawing.Size(248, 24)
        Me.chkSnap.TabIndex = 16
        Me.chkSnap.Text = "Snap to Screen Edges"
        '
        'txtSnap
        '
        Me.txtSnap.Location = New System.Drawing.Point(136, 40)
        Me.txtSnap.Name = "txtSnap"
        Me.txtSnap.Size = New System.Drawing.Size(40, 20)
        Me.txtSnap.TabIndex = 18
        Me.txtSnap.Text = ""
        '
        'pnlHotkeys
        '
        Me.pnlHotkeys.AutoScroll = True
        Me.pnlHotkeys.BackColor = System.Drawing.Color.White
        Me.pnlHotkeys.Controls.Add(Me.chkTraySHIFT)
        Me.pnlHotkeys.Controls.Add(Me.chkTrayWIN)
        Me.pnlHotkeys.Controls.Add(Me.chkTrayCTL)
        Me.pnlHotkeys.Controls.Add(Me.chkTrayALT)
        Me.pnlHotkeys.Controls.Add(Me.chkFocusSHIFT)
        Me.pnlHotkeys.Controls.Add(Me.chkFocusWIN)
        Me.pnlHotkeys.Controls.Add(Me.chkFocusCTL)
        Me.pnlHotkeys.Controls.Add(Me.chkFocusALT)
        Me.pnlHotkeys.Controls.Add(Me.chkForeplaySHIFT)
        Me.pnlHotkeys.Controls.Add(Me.chkForeplayWIN)
        Me.pnlHotkeys.Controls.Add(Me.chkForeplayCTL)
        Me.pnlHotkeys.Controls.Add(Me.chkForeplayALT)
        Me.pnlHotkeys.Controls.Add(Me.Label17)
        Me.pnlHotkeys.Controls.Add(Me.Label16)
        Me.pnlHotkeys.Controls.Add(Me.txtTrayMenuKey)
        Me.pnlHotkeys.Controls.Add(Me.Label14)
        Me.pnlHotkeys.Controls.Add(Me.txtFocusKey)
        Me.pnlHotkeys.Controls.Add(Me.Label10)
        Me.pnlHotkeys.Controls.Add(Me.txtForeplayKey)
        Me.pnlHotkeys.Location = New System.Drawing.Point(8, 336)
        Me.pnlHotkeys.Name = "pnlHotkeys"
        Me.pnlHotkeys.Size = New System.Drawing.Size(355, 240)
        Me.pnlHotkeys.TabIndex = 6
        '
        'chkTraySHIFT
        '
        Me.chkTraySHIFT.BackColor = System.Drawing.Color.Transparent
        Me.chkTraySHIFT.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkTraySHIFT.Location = New System.Drawing.Point(264, 160)
        Me.chkTraySHIFT.Name = "chkTraySHIFT"
        Me.chkTraySHIFT.Size = New System.Drawing.Size(64, 24)
        Me.chkTraySHIFT.TabIndex = 52
        Me.chkTraySHIFT.Text = "SHIFT"
        '
        'chkTrayWIN
        '
        Me.chkTrayWIN.BackColor = System.Drawing.Color.Transparent
        Me.chkTrayWIN.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkTrayWIN.Location = New System.Drawing.Point(208, 160)
        Me.chkTrayWIN.Name = "chkTrayWIN"
        Me.chkTrayWIN.Size = New System.Drawing.Size(48, 24)
        Me.chkTrayWIN.TabIndex = 51
        Me.chkTrayWIN.Text = "WIN"
        '
        'chkTrayCTL
        '
        Me.chkTrayCTL.BackColor = System.Drawing.Color.Transparent
        Me.chkTrayCTL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkTrayCTL.Location = New System.Drawing.Point(264, 136)
        Me.chkTrayCTL.Name = "chkTrayCTL"
        Me.chkTrayCTL.Size = New System.Drawing.Size(56, 24)
        Me.chkTrayCTL.TabIndex = 50
        Me.chkTrayCTL.Text = "CTRL"
        '
        'chkTrayALT
        '
        Me.chkTrayALT.BackColor = System.Drawing.Color.Transparent
        Me.chkTrayALT.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkTrayALT.Location = New System.Drawing.Point(208, 136)
        Me.chkTrayALT.Name = "chkTrayALT"
        Me.chkTrayALT.Size = New System.Drawing.Size(48, 24)
        Me.chkTrayALT.TabIndex = 49
        Me.chkTrayALT.Text = "ALT"
        '
        'chkFocusSHIFT
        '
        Me.chkFocusSHIFT.BackColor = System.Drawing.Color.Transparent
        Me.chkFocusSHIFT.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkFocusSHIFT.Location = New System.Drawing.Point(264, 96)
        Me.chkFocusSHIFT.Name = "chkFocusSHIFT"
        Me.chkFocusSHIFT.Size = New System.Drawing.Size(64, 24)
        Me.chkFocusSHIFT.TabIndex = 48
        Me.chkFocusSHIFT.Text = "SHIFT"
        '
        'chkFocusWIN
        '
        Me.chkFocusWIN.BackColor = System.Drawing.Color.Transparent
        Me.chkFocusWIN.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkFocusWIN.Location = New System.Drawing.Point(208, 96)
        Me.chkFocusWIN.Name = "chkFocusWIN"
        Me.chkFocusWIN.Size = New System.Drawing.Size(48, 24)
        Me.chkFocusWIN.TabIndex = 47
        Me.chkFocusWIN.Text = "WIN"
        '
        'chkFocusCTL
        '
        Me.chkFocusCTL.BackColor = System.Drawing.Color.Transparent
        Me.chkFocusCTL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkFocusCTL.Location = New System.Drawing.Point(264, 72)
        Me.chkFocusCTL.Name = "chkFocusCTL"
        Me.chkFocusCTL.Size = New System.Drawing.Size(56, 24)
        Me.chkFocusCTL.TabIndex = 46
        Me.chkFocusCTL.Text = "CTRL"
        '
        'chkFocusALT
        '
        Me.chkFocusALT.BackColor = System.Drawing.Color.Transparent
        Me.chkFocusALT.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkFocusALT.Location = New System.Drawing.Point(208, 72)
        Me.chkFocusALT.Name = "chkFocusALT"
        Me.chkFocusALT.Size = New System.Drawing.Size(48, 24)
        Me.chkFocusALT.TabIndex = 45
        Me.chkFocusALT.Text = "ALT"
        '
        'chkForeplaySHIFT
        '
        Me.chkForeplaySHIFT.BackColor = System.Drawing.Color.Transparent
        Me.chkForeplaySHIFT.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkForeplaySHIFT.Location = New System.Drawing.Point(264, 32)
        Me.chkForeplaySHIFT.Name = "chkForeplaySHIFT"
        Me.chkForeplaySHIFT.Size = New System.Drawing.Size(64, 24)
        Me.chkForeplaySHIFT.TabIndex = 44
        Me.chkForeplaySHIFT.Text = "SHIFT"
        '
        'chkForeplayWIN
        '
        Me.chkForeplayWIN.BackColor = System.Drawing.Color.Transparent
        Me.chkForeplayWIN.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkForeplayWIN.Location = New System.Drawing.Point(208, 32)
        Me.chkForeplayWIN.Name = "chkForeplayWIN"
        Me.chkForeplayWIN.Size = New System.Drawing.Size(48, 24)
        Me.chkForeplayWIN.TabIndex = 43
        Me.chkForeplayWIN.Text = "WIN"
        '
        'chkForeplayCTL
        '
        Me.chkForeplayCTL.BackColor = System.Drawing.Color.Transparent
        Me.chkForeplayCTL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkForeplayCTL.Location = New System.Drawing.Point(264, 8)
        Me.chkForeplayCTL.Name = "chkForeplayCTL"
        Me.chkForeplayCTL.Size = New System.Drawing.Size(56, 24)
        Me.chkForeplayCTL.TabIndex = 42
        Me.chkForeplayCTL.Text = "CTRL"
        '
        'chkForeplayALT
        '
        Me.chkForeplayALT.BackColor = System.Drawing.Color.Transparent
        Me.chkForeplayALT.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkForeplayALT.Location = New System.Drawing.Point(208, 8)
        Me.chkForeplayALT.Name = "chkForeplayALT"
        Me.chkForeplayALT.Size = New System.Drawing.Size(48, 24)
        Me.chkForeplayALT.TabIndex = 41
        Me.chkForeplayALT.Text = "ALT"
        '
        'Label17
        '
        Me.Label17.Enabled = False
        Me.Label17.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label17.Location = New System.Drawing.Point(16, 200)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(331, 32)
        Me.Label17.TabIndex = 40
        Me.Label17.Text = "* Tray Menu Hotkey is only available when  'Hide System Tray Menu' is enabled in " & _
            "the Advanced Tab."
        '
        'Label16
        '
        Me.Label16.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label16.Location = New System.Drawing.Point(16, 136)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(104, 24)
        Me.Label16.TabIndex = 39
        Me.Label16.Text = "Tray Menu Hotkey*"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTrayMenuKey
        '
        Me.txtTrayMenuKey.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTrayMenuKey.Location = New System.Drawing.Point(128, 136)
        Me.txtTrayMenuKey.Name = "txtTrayMenuKey"
        Me.txtTrayMenuKey.Size = New System.Drawing.Size(72, 20)
        Me.txtTrayMenuKey.TabIndex = 38
        Me.txtTrayMenuKey.Text = ""
        '
        'Label14
        '
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(16, 72)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(104, 24)
        Me.Label14.TabIndex = 37
        Me.Label14.Text = "Widget Focus Hotkey"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFocusKey
        '
        Me.txtFocusKey.Location = New System.Drawing.Point(128, 72)
        Me.txtFocusKey.Name = "txtFocusKey"
        Me.txtFocusKey.Size = New System.Drawing.Size(72, 20)
        Me.txtFocusKey.TabIndex = 36
        Me.txtFocusKey.Text = ""
        '
        'Label10
        '
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(16, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 24)
        Me.Label10.TabIndex = 35
        Me.Label10.Text = "Foreplay Hotkey"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtForeplayKey
        '
        Me.txtForeplayKey.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtForeplayKey.Location = New System.Drawing.Point(128, 8)
        Me.txtForeplayKey.Name = "txtForeplayKey"
        Me.txtForeplayKey.Size = New System.Drawing.Size(72, 20)
        Me.txtForeplayKey.TabIndex = 34
        Me.txtForeplayKey.Text = ""
        '
        'pnlForeplay
        '
        Me.pnlForeplay.AutoScroll = True
        Me.pnlForeplay.BackColor = System.Drawing.Color.White
        Me.pnlForeplay.Controls.Add(Me.trkTrans)
        Me.pnlForeplay.Controls.Add(Me.lblTransparency)
        Me.pnlForeplay.Controls.Add(Me.radBgImage)
        Me.pnlForeplay.Controls.Add(Me.pnlBgFile)
        Me.pnlForeplay.Controls.Add(Me.pnlBgColor)
        Me.pnlForeplay.Controls.Add(Me.radBgColor)
        Me.pnlForeplay.Controls.Add(Me.chkKapLogo)
        Me.pnlForeplay.Controls.Add(Me.chkForeplayBg)
        Me.pnlForeplay.Location = New System.Drawing.Point(152, 208)
        Me.pnlForeplay.Name = "pnlForeplay"
        Me.pnlForeplay.Size = New System.Drawing.Size(355, 240)
        Me.pnlForeplay.TabIndex = 7
        '
        'trkTrans
        '
        Me.trkTrans.Location = New System.Drawing.Point(104, 56)
        Me.trkTrans.Maximum = 95
        Me.trkTrans.Name = "trkTrans"
        Me.trkTrans.Size = New System.Drawing.Size(232, 45)
        Me.trkTrans.TabIndex = 28
        Me.trkTrans.TickFrequency = 5
        '
        'lblTransparency
        '
        Me.lblTransparency.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTransparency.Location = New System.Drawing.Point(16, 64)
        Me.lblTransparency.Name = "lblTransparency"
        Me.lblTransparency.Size = New System.Drawing.Size(96, 29)
        Me.lblTransparency.TabIndex = 29
        Me.lblTransparency.Text = "Transparency"
        Me.lblTransparency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'radBgImage
        '
        Me.radBgImage.BackColor = System.Drawing.Color.Transparent
        Me.radBgImage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radBgImage.Location = New System.Drawing.Point(16, 120)
        Me.radBgImage.Name = "radBgImage"
        Me.radBgImage.Size = New System.Drawing.Size(192, 24)
        Me.radBgImage.TabIndex = 25
        Me.radBgImage.Text = "Use Tiled Image Background"
        '
        'pnlBgFile
        '
        Me.pnlBgFile.Controls.Add(Me.Label3)
        Me.pnlBgFile.Controls.Add(Me.cmdBgImage)
        Me.pnlBgFile.Controls.Add(Me.Label8)
        Me.pnlBgFile.Controls.Add(Me.txtBgImage)
        Me.pnlBgFile.Enabled = False
        Me.pnlBgFile.Location = New System.Drawing.Point(8, 184)
        Me.pnlBgFile.Name = "pnlBgFile"
        Me.pnlBgFile.Size = New System.Drawing.Size(344, 56)
        Me.pnlBgFile.TabIndex = 27
        '
        'cmdBgImage
        '
        Me.cmdBgImage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdBgImage.Location = New System.Drawing.Point(312, 8)
        Me.cmdBgImage.Name = "cmdBgImage"
        Me.cmdBgImage.Size = New System.Drawing.Size(24, 20)
        Me.cmdBgImage.TabIndex = 9
        Me.cmdBgImage.Text = "..."
        '
        'Label8
        '
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(8, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(96, 16)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Tile Image"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBgImage
        '
        Me.txtBgImage.Location = New System.Drawing.Point(104, 8)
        Me.txtBgImage.Name = "txtBgImage"
        Me.txtBgImage.Size = New System.Drawing.Size(200, 20)
        Me.txtBgImage.TabIndex = 11
        Me.txtBgImage.Text = ""
        '
        'pnlBgColor
        '
        Me.pnlBgColor.Controls.Add(Me.cmdFpColor)
        Me.pnlBgColor.Controls.Add(Me.Label11)
        Me.pnlBgColor.Enabled = False
        Me.pnlBgColor.Location = New System.Drawing.Point(8, 144)
        Me.pnlBgColor.Name = "pnlBgColor"
        Me.pnlBgColor.Size = New System.Drawing.Size(320, 32)
        Me.pnlBgColor.TabIndex = 26
        '
        'cmdFpColor
        '
        Me.cmdFpColor.DialogColor = System.Drawing.Color.Black
        Me.cmdFpColor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdFpColor.Location = New System.Drawing.Point(120, 6)
        Me.cmdFpColor.Name = "cmdFpColor"
        Me.cmdFpColor.Size = New System.Drawing.Size(88, 22)
        Me.cmdFpColor.TabIndex = 8
        Me.cmdFpColor.Text = "Select Color"
        Me.cmdFpColor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(8, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(96, 16)
        Me.Label11.TabIndex = 7
        Me.Label11.Text = "Color"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'radBgColor
        '
        Me.radBgColor.BackColor = System.Drawing.Color.Transparent
        Me.radBgColor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radBgColor.Location = New System.Drawing.Point(16, 96)
        Me.radBgColor.Name = "radBgColor"
        Me.radBgColor.Size = New System.Drawing.Size(160, 24)
        Me.radBgColor.TabIndex = 24
        Me.radBgColor.Text = "Use Colored Background"
        '
        'chkKapLogo
        '
        Me.chkKapLogo.BackColor = System.Drawing.Color.Transparent
        Me.chkKapLogo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkKapLogo.Location = New System.Drawing.Point(16, 32)
        Me.chkKapLogo.Name = "chkKapLogo"
        Me.chkKapLogo.Size = New System.Drawing.Size(248, 16)
        Me.chkKapLogo.TabIndex = 23
        Me.chkKapLogo.Text = "Show Evrevo Logo"
        '
        'chkForeplayBg
        '
        Me.chkForeplayBg.BackColor = System.Drawing.Color.Transparent
        Me.chkForeplayBg.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkForeplayBg.Location = New System.Drawing.Point(16, 8)
        Me.chkForeplayBg.Name = "chkForeplayBg"
        Me.chkForeplayBg.Size = New System.Drawing.Size(248, 16)
        Me.chkForeplayBg.TabIndex = 22
        Me.chkForeplayBg.Text = "Enable Foreplay Background"
        '
        'pnlUpdates
        '
        Me.pnlUpdates.AutoScroll = True
        Me.pnlUpdates.BackColor = System.Drawing.Color.White
        Me.pnlUpdates.Controls.Add(Me.chkUpdateBetas)
        Me.pnlUpdates.Controls.Add(Me.chkAutoUpdate)
        Me.pnlUpdates.Location = New System.Drawing.Point(480, 344)
        Me.pnlUpdates.Name = "pnlUpdates"
        Me.pnlUpdates.Size = New System.Drawing.Size(355, 240)
        Me.pnlUpdates.TabIndex = 8
        '
        'chkUpdateBetas
        '
        Me.chkUpdateBetas.BackColor = System.Drawing.Color.Transparent
        Me.chkUpdateBetas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkUpdateBetas.Location = New System.Drawing.Point(16, 32)
        Me.chkUpdateBetas.Name = "chkUpdateBetas"
        Me.chkUpdateBetas.Size = New System.Drawing.Size(248, 16)
        Me.chkUpdateBetas.TabIndex = 9
        Me.chkUpdateBetas.Text = "Check for New Beta Versions"
        '
        'chkAutoUpdate
        '
        Me.chkAutoUpdate.BackColor = System.Drawing.Color.Transparent
        Me.chkAutoUpdate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkAutoUpdate.Location = New System.Drawing.Point(16, 8)
        Me.chkAutoUpdate.Name = "chkAutoUpdate"
        Me.chkAutoUpdate.Size = New System.Drawing.Size(248, 16)
        Me.chkAutoUpdate.TabIndex = 8
        Me.chkAutoUpdate.Text = "Check for New Versions"
        '
        'pnlAdvanced
        '
        Me.pnlAdvanced.AutoScroll = True
        Me.pnlAdvanced.BackColor = System.Drawing.Color.White
        Me.pnlAdvanced.Controls.Add(Me.Label2)
        Me.pnlAdvanced.Controls.Add(Me.chkHideTray)
        Me.pnlAdvanced.Controls.Add(Me.Label1)
        Me.pnlAdvanced.Location = New System.Drawing.Point(472, 344)
        Me.pnlAdvanced.Name = "pnlAdvanced"
        Me.pnlAdvanced.Size = New System.Drawing.Size(355, 240)
        Me.pnlAdvanced.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.Enabled = False
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(32, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(240, 40)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "You may display the Evrevo Tray Menu again by using the set Tray Menu Hotkey."
        '
        'chkHideTray
        '
        Me.chkHideTray.BackColor = System.Drawing.Color.Transparent
        Me.chkHideTray.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkHideTray.Location = New System.Drawing.Point(16, 8)
        Me.chkHideTray.Name = "chkHideTray"
        Me.chkHideTray.Size = New System.Drawing.Size(248, 16)
        Me.chkHideTray.TabIndex = 4
        Me.chkHideTray.Text = "Hide System Tray Icon"
        '
        'Label1
        '
        Me.Label1.Enabled = False
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(8, 168)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(344, 64)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "These settings should ONLY be modified by experienced Evrevo users. If you are " & _
            "a novice computer user please do not attempt to modify these settings until you " & _
            "inquire as to their end-effect."
        '
        'Label3
        '
        Me.Label3.Enabled = False
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(104, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(232, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Select only images 100 x 100 pixels."
        '
        'frmConfigure
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(842, 528)
        Me.Controls.Add(Me.pnlAdvanced)
        Me.Controls.Add(Me.pnlUpdates)
        Me.Controls.Add(Me.pnlForeplay)
        Me.Controls.Add(Me.pnlHotkeys)
        Me.Controls.Add(Me.pnlWidgets)
        Me.Controls.Add(Me.pnlGeneral)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lstPanels)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(528, 376)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(528, 376)
        Me.Name = "frmConfigure"
        Me.Text = "Evrevo Configuration"
        Me.pnlGeneral.ResumeLayout(False)
        Me.pnlWidgets.ResumeLayout(False)
        Me.pnlHotkeys.ResumeLayout(False)
        Me.pnlForeplay.ResumeLayout(False)
        CType(Me.trkTrans, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBgFile.ResumeLayout(False)
        Me.pnlBgColor.ResumeLayout(False)
        Me.pnlUpdates.ResumeLayout(False)
        Me.pnlAdvanced.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstPanels As System.Windows.Forms.ListBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents pnlGeneral As System.Windows.Forms.Panel
    Friend WithEvents chkGamesMode As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowDonateBalloon As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkWinStartup As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkVirtualDesks As System.Windows.Forms.CheckBox
    Friend WithEvents pnlWidgets As System.Windows.Forms.Panel
    Friend WithEvents pnlHotkeys As System.Windows.Forms.Panel
    Friend WithEvents pnlForeplay As System.Windows.Forms.Panel
    Friend WithEvents pnlUpdates As System.Windows.Forms.Panel
    Friend WithEvents pnlAdvanced As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkHideTray As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateBetas As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents trkTrans As System.Windows.Forms.TrackBar
    Friend WithEvents lblTransparency As System.Windows.Forms.Label
    Friend WithEvents radBgImage As System.Windows.Forms.RadioButton
    Friend WithEvents cmdWidgetDir As System.Windows.Forms.Button
    Friend WithEvents pnlBgFile As System.Windows.Forms.Panel
    Friend WithEvents cmdBgImage As System.Windows.Forms.Button
    Friend WithEvents txtBgImage As System.Windows.Forms.TextBox
    Friend WithEvents pnlBgColor As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents radBgColor As System.Windows.Forms.RadioButton
    Friend WithEvents chkKapLogo As System.Windows.Forms.CheckBox
    Friend WithEvents chkForeplayBg As System.Windows.Forms.CheckBox
    Friend WithEvents chkTraySHIFT As System.Windows.Forms.CheckBox
    Friend WithEvents chkTrayWIN As System.Windows.Forms.CheckBox
    Friend WithEvents chkTrayCTL As System.Windows.Forms.CheckBox
    Friend WithEvents chkTrayALT As System.Windows.Forms.CheckBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents chkFocusSHIFT As System.Windows.Forms.CheckBox
    Friend WithEvents chkFocusWIN As System.Windows.Forms.CheckBox
    Friend WithEvents chkFocusCTL As System.Windows.Forms.CheckBox
    Friend WithEvents chkFocusALT As System.Windows.Forms.CheckBox
    Friend WithEvents chkSnap As System.Windows.Forms.CheckBox
    Friend WithEvents chkForeplaySHIFT As System.Windows.Forms.CheckBox
    Friend WithEvents chkForeplayWIN As System.Windows.Forms.CheckBox
    Friend WithEvents chkForeplayCTL As System.Windows.Forms.CheckBox
    Friend WithEvents chkForeplayALT As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtTrayMenuKey As System.Windows.Forms.TextBox
    Friend WithEvents txtForeplayKey As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtFocusKey As System.Windows.Forms.TextBox
    Friend WithEvents txtWidgetDir As System.Windows.Forms.TextBox
    Friend WithEvents chkInputClone As System.Windows.Forms.CheckBox
    Friend WithEvents lblSnapDistance As System.Windows.Forms.Label
    Friend WithEvents txtSnap As System.Windows.Forms.TextBox
    Friend WithEvents chkKapspose As System.Windows.Forms.CheckBox
    Friend WithEvents cmdFpColor As Carbon.ColorButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
