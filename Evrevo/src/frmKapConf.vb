' Implements a settings dialog. Load fills its controls from the nodes read through oSettings and
' from the module values such as mbPosition. OK writes the controls back to those nodes, saves
' them and updates the running values. When the startup choice changes, OK also adds or removes an
' entry under the machine's Run key. A side bar of items switches which settings panel is visible.
' oSettings must be assigned before the form loads, because Load reads through it.
Imports System.Security.Cryptography
Imports Microsoft.Win32

Public Class frmKapConf
    Inherits System.Windows.Forms.Form

    Public oSettings As CSettings

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Writes nothing, so the nodes and the running values keep their old state; it only sets
    ''' Settings.ShowConfig, as OK also does before closing.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Settings.ShowConfig = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs in a fixed order: nodes, registry, running Settings values, save, then the module
    ''' values. If SaveSettings throws, the About and alert module values below it are not updated.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        oSettings.SetNodeValue("evrevo/global/aboutboxen/fontcolor", txtAboutFontColor.Text)
        oSettings.SetNodeValue("evrevo/global/aboutboxen/aboutsize", Val(txtAboutTextSize.Text))
        oSettings.SetNodeValue("evrevo/global/aboutboxen/titlesize", Val(txtAboutTitleSize.Text))

        ' Stores the combo's zero-based index as text; this is -1 when nothing is selected. Load
        ' later restores the combo from mbPosition, not from this node.
        oSettings.SetNodeValue("evrevo/global/alerts/position", cmbAlertPosition.SelectedIndex.ToString)
        oSettings.SetNodeValue("evrevo/global/alerts/effect", cmbAlertEffect.SelectedIndex.ToString)
        oSettings.SetNodeValue("evrevo/global/alerts/interval", Val(txtEffectInt.Text))
        oSettings.SetNodeValue("evrevo/global/alerts/increment", Val(txtEffectInc.Text))

        Dim oReg As RegistryKey
        Dim oKey As RegistryKey

        ' This compares against the old Settings.StartOnStartup, so the registry is touched only when
        ' the choice changed. It must run before Settings.StartOnStartup is updated below.
        If Settings.StartOnStartup <> chkWinStartup.Checked Then

            oReg = Microsoft.Win32.Registry.LocalMachine
            ' CreateSubKey opens the Run key writable, which SetValue and DeleteValue need, and makes
            ' it where it is missing (Mono's registry starts without it).
            oKey = oReg.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")

            If chkWinStartup.Checked = False Then

                ' Passing False means a missing Evrevo value raises no error, so unchecking is
                ' harmless even if the entry was never written.
                oKey.DeleteValue("Evrevo", False)

                oKey.Close()

            Else

                ' Stores the full path of the running executable, so the Run entry points at this
                ' same file.
                oKey.SetValue("Evrevo", Application.ExecutablePath)

                oKey.Close()

            End If

        End If

        ' Writes "0" or "1" to match Load, where any text other than "0" counts as checked.
        If chkWinStartup.Checked = False Then
            oSettings.SetNodeValue("evrevo/global/winstartup", "0")
            Settings.StartOnStartup = False
        Else
            oSettings.SetNodeValue("evrevo/global/winstartup", "1")
            Settings.StartOnStartup = True
        End If

        If chkVirtualDesks.Checked = False Then
            oSettings.SetNodeValue("evrevo/global/onalldesks", "0")
            Settings.ShowOnAllDesktops = False
        Else
            oSettings.SetNodeValue("evrevo/global/onalldesks", "1")
            Settings.ShowOnAllDesktops = True
        End If

        If chkSnap.Checked = False Then
            oSettings.SetNodeValue("evrevo/global/widgets/snaptoscreen", "0")
            Settings.SnapToScreenEdges = False
        Else
            oSettings.SetNodeValue("evrevo/global/widgets/snaptoscreen", "1")
            Settings.SnapToScreenEdges = True
        End If

        ' Val reads empty text or letters as 0, here as for the other number boxes, so the nodes
        ' and the running values keep a number that the next start reads.
        oSettings.SetNodeValue("evrevo/global/widgets/snapdistance", Val(txtSnap.Text))
        Settings.SnapToScreenDistance = Val(txtSnap.Text)

        oSettings.SaveSettings()

        AboutFontColor = txtAboutFontColor.Text
        AboutFontSize = Val(txtAboutTextSize.Text)
        AboutTitleSize = Val(txtAboutTitleSize.Text)

        ' These values feed straight back into the combos and text boxes on the next Load.
        mbPosition = cmbAlertPosition.SelectedIndex
        mbEffect = cmbAlertEffect.SelectedIndex
        mbInterval = Val(txtEffectInt.Text)
        mbIncrement = Val(txtEffectInc.Text)

        Settings.ShowConfig = True

        Me.Close()

    End Sub

    Public Function EvrevoPath() As String
        ' Leaves the folder with its trailing backslash, e.g. C:\Apps\Evrevo.exe gives C:\Apps\.
        ' The match is case-sensitive.
        Return Application.ExecutablePath.Replace("Evrevo.exe", "")
    End Function

    Private Sub frmKapConf_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblEvrevoVersion.Text = "Evrevo Version " & Application.ProductVersion

        Dim NodeValue As String

        txtAboutFontColor.Text = _
            oSettings.GetSettingNode("evrevo/global/aboutboxen/fontcolor")
        txtAboutTextSize.Text = _
            oSettings.GetSettingNode("evrevo/global/aboutboxen/aboutsize")
        txtAboutTitleSize.Text = _
            oSettings.GetSettingNode("evrevo/global/aboutboxen/titlesize")

        NodeValue = oSettings.GetSettingNode("evrevo/global/widgets/snaptoscreen")

        ' Any text other than "0", empty included, checks the box. A node that was never written
        ' therefore shows the option as on.
        Select Case NodeValue
            Case "0"
                chkSnap.Checked = False
            Case Else
                chkSnap.Checked = True
        End Select

        txtSnap.Text = oSettings.GetSettingNode("evrevo/global/widgets/snapdistance")

        NodeValue = oSettings.GetSettingNode("evrevo/global/winstartup")

        Select Case NodeValue
            Case "0"
                chkWinStartup.Checked = False
            Case Else
                chkWinStartup.Checked = True
        End Select

        NodeValue = oSettings.GetSettingNode("evrevo/global/onalldesks")

        Select Case NodeValue
            Case "0"
                chkVirtualDesks.Checked = False
            Case Else
                chkVirtualDesks.Checked = True
        End Select

        ' Setting SelectedIndex outside -1 to the item count minus one raises
        ' ArgumentOutOfRangeException. These module values must therefore fit the items in each
        ' combo.
        cmbAlertPosition.SelectedIndex = mbPosition
        cmbAlertEffect.SelectedIndex = mbEffect
        ' The numbers become text through implicit conversion. A saved 0 from an empty box shows
        ' as "0".
        txtEffectInt.Text = mbInterval
        txtEffectInc.Text = mbIncrement

        ' The upper bound of 1 gives two items. Each image path is built beside the executable,
        ' e.g. C:\Apps\resources\config.general.png.
        Dim clbTopItems(1) As ButtonListBarItem
        clbTopItems(0) = New ButtonListBarItem("General", EvrevoPath() & "resources\config.general.png", "", True)
        clbTopItems(1) = New ButtonListBarItem("Dialogs", EvrevoPath() & "resources\config.dialogs.png", "Book and submit your weekly timecards, and track your time.", True)

        barMain.Items.Add(clbTopItems)

        barMain.Items(0).Selected = True

    End Sub

    Private Sub barMain_ItemClick(ByVal sender As Object, ByVal e As Evrevo.ItemClickEventArgs) Handles barMain.ItemClick

        Dim clicked As String = e.Item.Text

        ' Matches on the caption text, so each case must equal a caption built in Load exactly.
        ' Text with no case leaves every panel as it was.
        Select Case clicked

            Case "General"

                pnlDialogs.Visible = False
                pnlMisc.Visible = False
                pnlGeneral.Visible = True

            Case "Dialogs"

                pnlGeneral.Visible = False
                pnlMisc.Visible = False
                pnlDialogs.Visible = True

            Case "Misc"

                pnlDialogs.Visible = False
                pnlGeneral.Visible = False
                pnlMisc.Visible = True

        End Select

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Hands the label's text to the shell, which opens it with the handler registered for it,
        ' such as the default browser for a web address.
        Process.Start(LinkLabel1.Text)
    End Sub
End Class
