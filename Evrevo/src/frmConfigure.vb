' Builds and runs the settings dialog. On load it fills a left-hand list with seven owner-drawn
' entries, each with an icon read from the application data folder. It then copies the current
' Settings and AppSettings values into the controls and selects the first entry. Picking an entry
' hides all content panels except one and moves that one to pnlGeneral's original spot. OnPaint
' draws the header with the selected entry's icon, title and description. OK writes every control
' back to both Settings and AppSettings nodes, adds or removes the startup shortcut, re-registers
' three global hotkeys on StartupForm's window, then saves and closes.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Evrevo.ShellLink
Imports Carbon
Imports System.Runtime.InteropServices

Public Class frmConfigure
    Inherits DialogBase
    ''' <summary>
    ''' Used here only by ProcessHotkeys, which writes the six hotkey nodes through it, and by
    ''' frmConfigure_Closing, which clears it. Nothing in this class assigns it, so it must refer to
    ''' a settings object before OK is pressed.
    ''' </summary>
    Public _Settings As CSettings
    ''' <summary>
    ''' Taken from pnlGeneral at load. Every panel is moved here before it is shown, so all panels
    ''' occupy the same area.
    ''' </summary>
    Private _PanelLocation As Point
    Private _PanelSize As Size

#Region "Evrevo Form Events"
    Private Const CS_DROPSHADOW As Long = &H20000
    ''' <summary>
    ''' Widget directory text as it was when the dialog opened, captured before cmdWidgetDir_Click
    ''' or typing can change the box.
    ''' </summary>
    Private _WidgetDir As String

    ''' <summary>
    ''' Paints the chrome in layers: background, the content panel, and a header strip. When an
    ''' entry is selected it adds that entry's icon, title and description. Then it draws the
    ''' divider beside the list and an embossed version string. Only after all that does the base
    ''' class raise Paint.
    ''' </summary>
    Protected Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Me.PaintBackground(e.Graphics, Nothing, Nothing)
        ' The content panel starts right of the list and leaves 8 pixels on the right and 42 below
        ' for the button row. For a 600x400 client area it is 448x308 at (144,50).
        Me.PaintPanel(e.Graphics, 144, 50, Me.ClientSize.Width - 144 - 8, Me.ClientSize.Height - 50 - 42)
        ' The header strip starts 10 pixels above the client area and is 10 pixels wider than the
        ' space left of x 144. Its top and right edges are therefore clipped, and only its left
        ' and bottom edges show along a 40-pixel visible band.
        Me.PaintPanel(e.Graphics, 144, -10, Me.ClientSize.Width - 144 + 10, 50)

        ' With no selected entry the header stays empty and only the divider and version text are
        ' drawn.
        If lstPanels.SelectedItem IsNot Nothing Then
            Dim item As KListItem
            item = DirectCast(lstPanels.SelectedItem, KListItem)

            Dim bm As System.Drawing.Bitmap
            ' The icon is scaled to 48x48 into a 48x39 bitmap, so its bottom 9 rows are cut off.
            ' The result fits the 40-pixel visible header band when drawn at (149,0).
            bm = New Bitmap(48, 39)
            Dim g As System.Drawing.Graphics
            g = Graphics.FromImage(bm)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.CompositingMode = Drawing2D.CompositingMode.SourceOver
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.DrawImage(item.ItemImage, 0, 0, 48, 48)
            g.Dispose()
            Dim b As New SolidBrush(System.Drawing.SystemColors.ControlDark)
            ' The description goes in the dimmer ControlDark color on the second header line (y
            ' 20). The title follows on the first line (y 3) in a font 3 points larger.
            e.Graphics.DrawString(item.Description, Me.Font, b, 200, 20)
            Dim titleFont As Font
            titleFont = New Font(Me.Font.FontFamily, Me.Font.Size + 3, Me.Font.Style, Me.Font.Unit)
            b = New SolidBrush(System.Drawing.SystemColors.ControlText)
            e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            e.Graphics.DrawString(item.Text, titleFont, b, 200, 3)
            titleFont.Dispose()
            b.Dispose()

            ' Drawn after the text, at x 149, which sits between the header's left edge (144) and
            ' the text column (200).
            e.Graphics.DrawImage(bm, 149, 0, 48, 39)
            bm.Dispose()
            bm = Nothing
            g = Nothing
        End If

        Dim p As Pen
        p = New Pen(Drawing.SystemColors.ControlDarkDark)

        ' Vertical rule at x 136 separating the panel list from the content area, drawn the full
        ' client height.
        e.Graphics.DrawLine(p, 136, 0, 136, Me.ClientSize.Height)
        p.Dispose()
        p = Nothing

        ' The version string is drawn twice. The first pass uses the Control color one pixel right
        ' and down; the second uses GrayText at (144, top of OK button). The light copy shows as
        ' an embossed edge beside the grey text on the button row.
        Dim strVersion As New System.Text.StringBuilder

        strVersion.Append("Evrevo Version ")
        strVersion.Append(Application.ProductVersion)


        Dim sb As SolidBrush
        sb = New SolidBrush(Drawing.SystemColors.Control)

        e.Graphics.DrawString(strVersion.ToString, Me.Font, sb, 145, cmdOk.Top + 1)
        sb.Dispose()


        sb = New SolidBrush(Drawing.SystemColors.GrayText)
        e.Graphics.DrawString(strVersion.ToString, Me.Font, sb, 144, cmdOk.Top)
        sb.Dispose()
        sb = Nothing

        ' The Paint handlers run last, so they draw over the dialog.
        MyBase.OnPaint(e)
    End Sub


    ''' <summary>
    ''' The order matters here. Location and size are applied first, then the seven list entries are
    ''' added, then _Pen and _PanelLocation are set. Only then is index 0 selected and
    ''' LoadInitialSettings fills the controls.
    ''' </summary>
    Private Sub frmConfigure_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ConfigSavedPoint is written by frmConfigure_Closing. Until the dialog has been closed
        ' once it is the empty point (0,0), and the designer position is kept.
        If Not ConfigSavedPoint.IsEmpty Then
            Me.Location = ConfigSavedPoint
        End If
        ' Mono does not shrink the designer's larger layout size to MaximumSize by itself.
        Me.Size = Me.MaximumSize
        'load items into listbox...

        Dim fs As System.IO.FileStream
        Dim objImage As Bitmap

        ' Each icon is read through a FileStream and copied into a new Bitmap before the stream is
        ' closed. GDI+ needs the stream of an image made by Image.FromStream for as long as that
        ' image lives, but the copy does not. FileMode.Open throws if any of the seven png files
        ' is missing, which aborts the load.
        fs = New System.IO.FileStream(String.Format("{0}\resources\config\general.png", AppDataPath), IO.FileMode.Open)
        objImage = New Bitmap(Image.FromStream(fs))
        fs.Close()
        fs = Nothing

        ' The order of the Add calls is the order of the list. Index 0, General, is the entry
        ' selected at the end of the load.
        lstPanels.Items.Add(New KListItem(Language.listGeneral, objImage, Language.tagGeneral))

        fs = New System.IO.FileStream(String.Format("{0}\resources\config\widgets.png", AppDataPath), IO.FileMode.Open)
        objImage = New Bitmap(Image.FromStream(fs))
        fs.Close()

        lstPanels.Items.Add(New KListItem(Language.listWidgets, objImage, Language.tagWidgets))

        fs = New System.IO.FileStream(String.Format("{0}\resources\config\hotkeys.png", AppDataPath), IO.FileMode.Open)
        objImage = New Bitmap(Image.FromStream(fs))
        fs.Close()

        lstPanels.Items.Add(New KListItem(Language.listHotkeys, objImage, Language.tagHotkeys))

        fs = New System.IO.FileStream(String.Format("{0}\resources\config\foreplay.png", AppDataPath), IO.FileMode.Open)
        objImage = New Bitmap(Image.FromStream(fs))
        fs.Close()
        lstPanels.Items.Add(New KListItem(Language.listForeplay, objImage, Language.tagForeplay))

        fs = New System.IO.FileStream(String.Format("{0}\resources\config\updates.png", AppDataPath), IO.FileMode.Open)
        objImage = New Bitmap(Image.FromStream(fs))
        fs.Close()

        lstPanels.Items.Add(New KListItem(Language.listUpdates, objImage, Language.tagUpdates))

        fs = New System.IO.FileStream(String.Format("{0}\resources\config\advanced.png", AppDataPath), IO.FileMode.Open)
        objImage = New Bitmap(Image.FromStream(fs))
        fs.Close()

        lstPanels.Items.Add(New KListItem(Language.listAdvanced, objImage, Language.tagAdvanced))

        fs = New System.IO.FileStream(String.Format("{0}\resources\config\debug.png", AppDataPath), IO.FileMode.Open)
        objImage = New Bitmap(Image.FromStream(fs))
        fs.Close()

        ' The debug entry has an empty tag. It is matched by text in lstPanels_SelectedIndexChanged
        ' like the others.
        lstPanels.Items.Add(New KListItem(Language.listDebugConsole, objImage, String.Empty))

        ' DrawItemHandler draws the thin rule under each list row with this pen.
        _Pen = New Pen(System.Drawing.SystemColors.ControlLight)
        ' Every panel is shown where the General panel is laid out.
        _PanelLocation = pnlGeneral.Location
        ' Setting the index raises lstPanels_SelectedIndexChanged, which shows pnlGeneral at
        ' _PanelLocation. That is why _PanelLocation is assigned just before.
        lstPanels.SelectedIndex = 0

        'Set form settings
        LoadInitialSettings()

    End Sub

    ''' <summary>
    ''' Sets the localized captions and mirrors each Settings value into its control. It also checks
    ''' the startup shortcut against the file system, builds the language list, reads the widget
    ''' directory node and finally loads the hotkeys.
    ''' </summary>
    Private Sub LoadInitialSettings()
        lblSnapDistance.Text = Language.cgSnapDistance

        lblLanguage.Text = Language.cgSelectLauguage
        chkSnap.Text = Language.cgSnapToScreen
        chkVirtualDesks.Text = Language.cgAlwaysOnVDesks
        chkWinStartup.Text = Language.cgRunStartup
        cmdOk.Text = Language.cdOK
        cmdCancel.Text = Language.cdCancel

        Dim strVersion As New StringBuilder
        strVersion.Append("Evrevo Version ")
        strVersion.Append(Application.ProductVersion)

        strVersion = Nothing
        'Set snaptoscreen checkbox
        If Settings.SnapToScreenEdges Then
            chkSnap.Checked = True
        Else
            chkSnap.Checked = False
        End If
        If Settings.GamesMode Then
            chkGamesMode.Checked = True
        Else
            chkGamesMode.Checked = False
        End If

        'Set snaptoscreen distance
        txtSnap.Text = Settings.SnapToScreenDistance
        If Settings.ShowDonateBalloon Then
            chkShowDonateBalloon.Checked = True
        Else
            chkShowDonateBalloon.Checked = False
        End If

        If Settings.InputCloneName Then
            chkInputClone.Checked = True
        Else
            chkInputClone.Checked = False
        End If

        ' The setting counts as on only while Evrevo.lnk actually exists in StartupFolder().
        If Settings.StartOnStartup Then
            Dim szDIR As String
            szDIR = StartupFolder()
            Dim fShortcut As New FileInfo(szDIR & "\Evrevo.lnk")

            If fShortcut.Exists Then
                chkWinStartup.Checked = True
            Else
                'Make sure the value is still correct in the settings file
                Settings.StartOnStartup = False
                chkWinStartup.Checked = False
            End If
        Else
            chkWinStartup.Checked = False
        End If

        If Settings.ShowOnAllDesktops Then
            chkVirtualDesks.Checked = True
        Else
            chkVirtualDesks.Checked = False
        End If

        ' The checkbox is the inverse of the setting: checked means the tray icon is hidden.
        ' cmdOk_Click applies the same inversion when saving.
        If Settings.ShowTrayIcon Then
            chkHideTray.Checked = False
        Else
            chkHideTray.Checked = True
        End If

        ' Checked is the Standard behaviour (every widget above Foreplay), as cmdOk_Click reads it.
        If Settings.ForeplayAlwaysOnTop = CAppSettings.KapsposeBehavior.Standard Then
            chkKapspose.Checked = True
        Else
            chkKapspose.Checked = False
        End If

        If Settings.AutoUpdate Then
            chkAutoUpdate.Checked = True
        Else
            chkAutoUpdate.Checked = False
        End If

        ' The betas option can be changed only while auto update is on.
        ' chkAutoUpdate_CheckedChanged keeps the same rule when the user toggles it.
        If chkAutoUpdate.Checked Then
            chkUpdateBetas.Enabled = True
        Else
            chkUpdateBetas.Enabled = False
        End If

        If Settings.UpdateIncludeBetas Then
            chkUpdateBetas.Checked = True
        Else
            chkUpdateBetas.Checked = False
        End If

        ' A TrackBar throws ArgumentOutOfRangeException if the stored opacity lies outside its
        ' Minimum..Maximum.
        trkTrans.Value = Settings.ForeplayOpacity

        'Has a color background been selected?
        If Settings.ForeplayBgColor Then
            radBgColor.Checked = True
            pnlBgColor.Enabled = True
            radBgImage.Checked = False
            pnlBgFile.Enabled = False
        Else
            radBgImage.Checked = True
            pnlBgFile.Enabled = True
            radBgColor.Checked = False
            pnlBgColor.Enabled = False
        End If

        ' The color is stored as an HTML color string, such as "#FF8000" or a color name.
        ' cmdOk_Click writes it back with ColorTranslator.ToHtml.
        cmdFpColor.DialogColor = ColorTranslator.FromHtml(Settings.ForeplayColor)
        txtBgImage.Text = Settings.ForeplayImage
        chkForeplayBg.Checked = Settings.ForeplayUseBackground
        chkKapLogo.Checked = Settings.ForeplayUseLogo
        trkTrans.Value = Settings.ForeplayOpacity

        'Language Panel
        Dim di As New DirectoryInfo(Path.GetDirectoryName(Application.ExecutablePath) & "\resources\lang")
        Dim diar As FileInfo() = di.GetFiles
        Dim File As FileInfo

        For Each File In diar
            ' The Extension comparison is case-sensitive, so a file named "French.XML" is not
            ' listed. "Deutsch.xml" becomes the entry "Deutsch".
            If File.Extension = ".xml" Then
                Dim str As String
                str = File.Name.Replace(".xml", "")
                cmbLanguage.Items.Add(str)
            End If
        Next
        File = Nothing
        di = Nothing
        diar = Nothing

        ' English is always appended after the files found, so it needs no xml file of its own.
        cmbLanguage.Items.Add("English")

        Dim i As Integer

        ' The loop does not stop at a match, so with duplicate names the last one is selected. If
        ' nothing matches the current language name, no entry is selected.
        For i = 0 To cmbLanguage.Items.Count - 1
            If cmbLanguage.Items(i) = Language.LanguageName Then
                cmbLanguage.SelectedIndex = i
            End If
        Next

        ' The widget directory comes straight from the AppSettings node rather than from Settings.
        txtWidgetDir.Text = AppSettings.GetSettingNode("evrevo/global/widgetdir")
        _WidgetDir = txtWidgetDir.Text

        Loadhotkeys()
    End Sub

    ''' <summary>
    ''' Runs for OK, Cancel and closing through the window frame alike. It remembers the window
    ''' position so the next Load reopens at the same place, and it drops the _Settings reference.
    ''' </summary>
    Private Sub frmConfigure_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Settings.ShowConfig = True
        ConfigSavedPoint = Me.Location
        _Settings = Nothing
    End Sub
#End Region

#Region "CB lstPanels Events"
    ''' <summary>
    ''' Created in frmConfigure_Load, before index 0 is selected.
    ''' </summary>
    Private _Pen As Pen
    ''' <summary>
    ''' Owner-draws one list row. It draws the background and focus rectangle, an 18x18 icon one
    ''' pixel in from the corner, and the text 23 pixels in and 3 down. Finally it draws a rule
    ''' along the row's bottom pixel row; a row at top 40 with height 20 gets its rule at y 59.
    ''' </summary>
    Private Sub DrawItemHandler(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles lstPanels.DrawItem
        ' Draw the background of the ListBox control for each item. 
        Dim r As Rectangle = e.Bounds
        e.DrawBackground()
        ' If the ListBox has focus, draw a focus rectangle around the selected item. 

        e.DrawFocusRectangle()
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        ' Any failure, such as index -1 on an empty list or an item that is not a KListItem, falls
        ' back to plain text at the row's corner. That text is the item's ToString, or the form
        ' caption when there is no index.
        Try

            Dim li As KListItem = DirectCast(lstPanels.Items(e.Index), KListItem)

            If li.ItemImage IsNot Nothing Then
                e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                e.Graphics.DrawImage(li.ItemImage, r.Left + 1, r.Top + 1, 18, 18)
                e.Graphics.DrawString(li.Text, e.Font, New SolidBrush(e.ForeColor), r.Left + 18 + 5, r.Top + 3)
            Else
                e.Graphics.DrawString(li.Text, e.Font, New SolidBrush(e.ForeColor), r.Left, r.Top + 3)
            End If

        Catch
            If e.Index <> -1 Then
                e.Graphics.DrawString(lstPanels.Items(e.Index).ToString(), e.Font, New SolidBrush(e.ForeColor), r.Left, r.Top)
            Else
                e.Graphics.DrawString(Me.Text, e.Font, New SolidBrush(e.ForeColor), r.Left, r.Top)
            End If
        End Try
        e.Graphics.DrawLine(_Pen, r.Left, r.Top + r.Height - 1, r.Width, r.Top + r.Height - 1)
    End Sub

    ''' <summary>
    ''' Rows are 20 pixels high, leaving one pixel above and below the 18-pixel icon drawn by
    ''' DrawItemHandler.
    ''' </summary>
    Private Sub MeasureItemHandler(ByVal sender As Object, ByVal e As MeasureItemEventArgs) Handles lstPanels.MeasureItem
        'Increase size of list box text..
        e.ItemHeight = 20
    End Sub

    ''' <summary>
    ''' Chooses the panel by the selected entry's displayed text. The entry texts were fixed from
    ''' the Language strings at load, so the cases still match even if the language changes while
    ''' the dialog is open.
    ''' </summary>
    Private Sub lstPanels_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPanels.SelectedIndexChanged
        Dim txtSelection As String
        txtSelection = DirectCast(lstPanels.SelectedItem, KListItem).Text
        'Invalidate panel button region
        'select appropriate panel
        Select Case txtSelection
            ' Opening the debug console hides no panel and leaves the header alone. The previously
            ' shown panel stays visible.
            Case Language.listDebugConsole
                ShowDebugConsole()
            Case Language.listGeneral
                ' Invalidates the same rectangle that OnPaint uses for the header strip, so the
                ' new icon, title and description are repainted. The other panels are hidden
                ' first, then the chosen one is moved to _PanelLocation and shown.
                Me.Invalidate(New Rectangle(144, -10, Me.ClientSize.Width - 144 + 10, 50))
                pnlForeplay.Visible = False
                pnlAdvanced.Visible = False
                pnlUpdates.Visible = False
                pnlHotkeys.Visible = False
                pnlWidgets.Visible = False
                pnlGeneral.Location = _PanelLocation
                pnlGeneral.Visible = True
            Case Language.listWidgets
                Me.Invalidate(New Rectangle(144, -10, Me.ClientSize.Width - 144 + 10, 50))
                pnlGeneral.Visible = False
                pnlForeplay.Visible = False
                pnlAdvanced.Visible = False
                pnlUpdates.Visible = False
                pnlHotkeys.Visible = False
                pnlWidgets.Location = _PanelLocation
                pnlWidgets.Visible = True
            Case Language.listHotkeys
                Me.Invalidate(New Rectangle(144, -10, Me.ClientSize.Width - 144 + 10, 50))
                pnlGeneral.Visible = False
                pnlWidgets.Visible = False
                pnlForeplay.Visible = False
                pnlAdvanced.Visible = False
                pnlUpdates.Visible = False
                pnlHotkeys.Location = _PanelLocation
                pnlHotkeys.Visible = True
            Case Language.listForeplay
                Me.Invalidate(New Rectangle(144, -10, Me.ClientSize.Width - 144 + 10, 50))
                pnlGeneral.Visible = False
                pnlWidgets.Visible = False
                pnlHotkeys.Visible = False
                pnlAdvanced.Visible = False
                pnlUpdates.Visible = False
                pnlForeplay.Location = _PanelLocation
                pnlForeplay.Visible = True
            Case Language.listUpdates
                Me.Invalidate(New Rectangle(144, -10, Me.ClientSize.Width - 144 + 10, 50))
                pnlGeneral.Visible = False
                pnlWidgets.Visible = False
                pnlHotkeys.Visible = False
                pnlForeplay.Visible = False
                pnlAdvanced.Visible = False
                pnlUpdates.Location = _PanelLocation
                pnlUpdates.Visible = True
            Case Language.listAdvanced
                Me.Invalidate(New Rectangle(144, -10, Me.ClientSize.Width - 144 + 10, 50))
                pnlGeneral.Visible = False
                pnlWidgets.Visible = False
                pnlHotkeys.Visible = False
                pnlForeplay.Visible = False
                pnlUpdates.Visible = False
                pnlAdvanced.Location = _PanelLocation
                pnlAdvanced.Visible = True
        End Select
    End Sub
#End Region


#Region "Auto Update Configuration"

    ''' <summary>
    ''' Unchecking auto update disables the betas box but keeps its checked state, which cmdOk_Click
    ''' still saves to updatebeta.
    ''' </summary>
    Private Sub chkAutoUpdate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoUpdate.CheckedChanged
        If chkAutoUpdate.Checked Then
            chkUpdateBetas.Enabled = True
        Else
            chkUpdateBetas.Enabled = False
        End If
    End Sub

#End Region

#Region "Foreplay Configuration"


    ''' <summary>
    ''' Lets the user pick the widget directory. The dialog starts at the current text when that
    ''' folder exists. Cancelling leaves the text unchanged, and the value is saved only by
    ''' cmdOk_Click.
    ''' </summary>
    Private Sub cmdWidgetDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWidgetDir.Click
        Dim f As New FolderBrowserDialog
        f.ShowNewFolderButton = True
        f.Description = Language.kapsSelectWidgetDirectory

        If Directory.Exists(txtWidgetDir.Text) Then
            f.SelectedPath = txtWidgetDir.Text
        End If
        f.RootFolder = Environment.SpecialFolder.MyComputer
        If f.ShowDialog() = DialogResult.OK Then
            txtWidgetDir.Text = f.SelectedPath
        End If
        f.Dispose()
    End Sub

    Private Sub cmdBgImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBgImage.Click
        Dim f As New OpenFileDialog
        f.Title = "Select File.."
        f.Filter = "Image Files |*.png; *.tiff; *.gif; *.jpg; *.jpeg; *.bmp; *.emf"
        If f.ShowDialog() = DialogResult.OK Then
            ' Length is used as a condition, so an empty file name (length 0) counts as False and
            ' leaves the text box unchanged.
            If f.FileName.Length Then
                txtBgImage.Text = f.FileName
            End If
        End If
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub radBgColor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        pnlBgColor.Enabled = True
        pnlBgFile.Enabled = False
    End Sub

    Private Sub radBgImage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        pnlBgColor.Enabled = False
        pnlBgFile.Enabled = True
    End Sub
#End Region

#Region "Hotkey Configuration"
    ''' <summary>
    ''' Writes a readable name for a key code into the box. The names are the Win32 virtual-key
    ''' names without the VK_ prefix: Keys.F5 gives "F5", Keys.PageUp gives "PRIOR" and Keys.Menu
    ''' (Alt) gives "MENU". Codes not listed fall through to Chr of the code.
    ''' </summary>
    Private Sub MaskHotkey(ByRef txtHotkey As TextBox, ByVal KeyCode As Integer)
        Dim strKeyCode As String
        Select Case KeyCode
            Case Keys.Back
                strKeyCode = "BACK"
            Case Keys.Tab
                strKeyCode = "TAB"
            Case Keys.Clear
                strKeyCode = "CLEAR"
            Case Keys.Enter
                strKeyCode = "RETURN"
            Case Keys.ShiftKey
                strKeyCode = "SHIFT"
            Case Keys.ControlKey
                strKeyCode = "CONTROL"
            Case Keys.Menu
                strKeyCode = "MENU"
            Case Keys.Pause
                strKeyCode = "PAUSE"
            Case Keys.CapsLock
                strKeyCode = "CAPITAL"
            Case Keys.KanaMode
                strKeyCode = "KANA"
            Case Keys.JunjaMode
                strKeyCode = "JUNJA"
            Case Keys.FinalMode
                strKeyCode = "FINAL"
            Case Keys.HanjaMode
                strKeyCode = "HANJA"
            Case Keys.Escape
                strKeyCode = "ESCAPE"
            Case Keys.IMEConvert
                strKeyCode = "CONVERT"
            Case Keys.IMENonconvert
                strKeyCode = "NONCONVERT"
            Case Keys.IMEAccept
                strKeyCode = "ACCEPT"
            Case Keys.IMEModeChange
                strKeyCode = "MODECHANGE"
            Case Keys.Space
                strKeyCode = "SPACE"
            Case Keys.PageUp
                strKeyCode = "PRIOR"
            Case Keys.PageDown
                strKeyCode = "NEXT"
            Case Keys.End
                strKeyCode = "END"
            Case Keys.Home
                strKeyCode = "HOME"
            Case Keys.Left
                strKeyCode = "LEFT"
            Case Keys.Up
                strKeyCode = "UP"
            Case Keys.Right
                strKeyCode = "RIGHT"
            Case Keys.Down
                strKeyCode = "DOWN"
            Case Keys.Select
                strKeyCode = "SELECT"
            Case Keys.Print
                strKeyCode = "PRINT"
            Case Keys.Execute
                strKeyCode = "EXECUTE"
            Case Keys.PrintScreen
                strKeyCode = "SNAPSHOT"
            Case Keys.Insert
                strKeyCode = "INSERT"
            Case Keys.Delete
                strKeyCode = "DELETE"
            Case Keys.Help
                strKeyCode = "HELP"
            Case Keys.D0
                strKeyCode = "0"
            Case Keys.D1
                strKeyCode = "1"
            Case Keys.D2
                strKeyCode = "2"
            Case Keys.D3
                strKeyCode = "3"
            Case Keys.D4
                strKeyCode = "4"
            Case Keys.D5
                strKeyCode = "5"
            Case Keys.D6
                strKeyCode = "6"
            Case Keys.D7
                strKeyCode = "7"
            Case Keys.D8
                strKeyCode = "8"
            Case Keys.D9
                strKeyCode = "9"
            Case Keys.A
                strKeyCode = "A"

            Case Keys.B
                strKeyCode = "B"
            Case Keys.C
                strKeyCode = "C"
            Case Keys.D
                strKeyCode = "D"
            Case Keys.E
                strKeyCode = "E"
            Case Keys.F
                strKeyCode = "F"
            Case Keys.G
                strKeyCode = "G"
            Case Keys.H
                strKeyCode = "H"
            Case Keys.I
                strKeyCode = "I"
            Case Keys.J
                strKeyCode = "J"
            Case Keys.K
                strKeyCode = "K"
            Case Keys.L
                strKeyCode = "L"
            Case Keys.M
                strKeyCode = "M"
            Case Keys.N
                strKeyCode = "N"
            Case Keys.O
                strKeyCode = "O"
            Case Keys.P
                strKeyCode = "P"
            Case Keys.Q
                strKeyCode = "Q"
            Case Keys.R
                strKeyCode = "R"
            Case Keys.S
                strKeyCode = "S"
            Case Keys.T
                strKeyCode = "T"
            Case Keys.U
                strKeyCode = "U"
            Case Keys.V
                strKeyCode = "V"
            Case Keys.W
                strKeyCode = "W"
            Case Keys.X
                strKeyCode = "X"
            Case Keys.Y
                strKeyCode = "Y"
            Case Keys.Z
                strKeyCode = "Z"
            Case Keys.LWin
                strKeyCode = "LWIN"
            Case Keys.RWin
                strKeyCode = "RWIN"
            Case Keys.Apps
                strKeyCode = "APPS"
            Case Keys.Sleep
                strKeyCode = "SLEEP"
            Case Keys.NumPad0
                strKeyCode = "NUMPAD0"
            Case Keys.NumPad1
                strKeyCode = "NUMPAD1"
            Case Keys.NumPad2
                strKeyCode = "NUMPAD2"
            Case Keys.NumPad3
                strKeyCode = "NUMPAD3"
            Case Keys.NumPad4
                strKeyCode = "NUMPAD4"
            Case Keys.NumPad5
                strKeyCode = "NUMPAD5"
            Case Keys.NumPad6
                strKeyCode = "NUMPAD6"
            Case Keys.NumPad7
                strKeyCode = "NUMPAD7"
            Case Keys.NumPad8
                strKeyCode = "NUMPAD8"
            Case Keys.NumPad9
                strKeyCode = "NUMPAD9"
            Case Keys.Multiply
                strKeyCode = "MULTIPLY"
            Case Keys.Add
                strKeyCode = "ADD"
            Case Keys.Separator
                strKeyCode = "SEPARATOR"
            Case Keys.Subtract
                strKeyCode = "SUBTRACT"
            Case Keys.Decimal
                strKeyCode = "DECIMAL"
            Case Keys.Divide
                strKeyCode = "DIVIDE"
            Case Keys.F1
                strKeyCode = "F1"
            Case Keys.F2
                strKeyCode = "F2"
            Case Keys.F3
                strKeyCode = "F3"
            Case Keys.F4
                strKeyCode = "F4"
            Case Keys.F5
                strKeyCode = "F5"
            Case Keys.F6
                strKeyCode = "F6"
            Case Keys.F7
                strKeyCode = "F7"
            Case Keys.F8
                strKeyCode = "F8"
            Case Keys.F9
                strKeyCode = "F9"
            Case Keys.F10
                strKeyCode = "F10"
            Case Keys.F11
                strKeyCode = "F11"
            Case Keys.F12
                strKeyCode = "F12"
            Case Keys.F13
                strKeyCode = "F13"
            Case Keys.F14
                strKeyCode = "F14"
            Case Keys.F15
                strKeyCode = "F15"
            Case Keys.F16
                strKeyCode = "F16"
            Case Keys.F17
                strKeyCode = "F17"
            Case Keys.F18
                strKeyCode = "F18"
            Case Keys.F19
                strKeyCode = "F19"
            Case Keys.F20
                strKeyCode = "F20"
            Case Keys.F21
                strKeyCode = "F21"
            Case Keys.F22
                strKeyCode = "F22"
            Case Keys.F23
                strKeyCode = "F23"
            Case Keys.F24
                strKeyCode = "F24"
            Case Keys.NumLock
                strKeyCode = "NUMLOCK"
            Case Keys.Scroll
                strKeyCode = "SCROLL"
            Case Keys.LShiftKey
                strKeyCode = "LSHIFT"
            Case Keys.RShiftKey
                strKeyCode = "RSHIFT"
            Case Keys.LControlKey
                strKeyCode = "LCONTROL"
            Case Keys.RControlKey
                strKeyCode = "RCONTROL"
            Case Keys.LMenu
                strKeyCode = "LMENU"
            Case Keys.RMenu
                strKeyCode = "RMENU"
            Case Keys.BrowserBack
                strKeyCode = "BROWSER_BACK"
            Case Keys.BrowserForward
                strKeyCode = "BROWSER_FORWARD"
            Case Keys.BrowserRefresh
                strKeyCode = "BROWSER_REFRESH"
            Case Keys.BrowserStop
                strKeyCode = "BROWSER_STOP"
            Case Keys.BrowserSearch
                strKeyCode = "BROWSER_SEARCH"
            Case Keys.BrowserFavorites
                strKeyCode = "BROWSER_FAVORITES"
            Case Keys.BrowserHome
                strKeyCode = "BROWSER_HOME"
            Case Keys.VolumeMute
                strKeyCode = "VOLUME_MUTE"
            Case Keys.VolumeDown
                strKeyCode = "VOLUME_DOWN"
            Case Keys.VolumeUp
                strKeyCode = "VOLUME_UP"
            Case Keys.MediaNextTrack
                strKeyCode = "MEDIA_NEXT_TRACK"
            Case Keys.MediaPreviousTrack
                strKeyCode = "MEDIA_PREV_TRACK"
            Case Keys.MediaStop
                strKeyCode = "MEDIA_STOP"
            Case Keys.MediaPlayPause
                strKeyCode = "MEDIA_PLAY_PAUSE"
            Case Keys.LaunchMail
                strKeyCode = "LAUNCH_MAIL"
            Case Keys.SelectMedia
                strKeyCode = "LAUNCH_MEDIA_SELECT"
            Case Keys.LaunchApplication1
                strKeyCode = "LAUNCH_APP1"
            Case Keys.LaunchApplication2
                strKeyCode = "LAUNCH_APP2"
            Case Keys.Oem1
                strKeyCode = "OEM_1"
            Case Keys.Oemplus
                strKeyCode = "OEM_PLUS"
            Case Keys.Oemcomma
                strKeyCode = "OEM_COMMA"
            Case Keys.OemMinus
                strKeyCode = "OEM_MINUS"
            Case Keys.OemPeriod
                strKeyCode = "OEM_PERIOD"
            Case Keys.Oem2
                strKeyCode = "OEM_2"
            Case Keys.Oem3
                strKeyCode = "OEM_3"
            Case Keys.Oem4
                strKeyCode = "OEM_4"
            Case Keys.Oem5
                strKeyCode = "OEM_5"
            Case Keys.Oem6
                strKeyCode = "OEM_6"
            Case Keys.Oem7
                strKeyCode = "OEM_7"
            Case Keys.Oem8
                strKeyCode = "OEM_8"
            Case Keys.Oem102
                strKeyCode = "OEM_102"
            Case Keys.ProcessKey
                strKeyCode = "PROCESSKEY"
            Case Keys.Packet
                strKeyCode = "PACKET"
            Case Keys.Attn
                strKeyCode = "ATTN"
            Case Keys.Crsel
                strKeyCode = "CRSEL"
            Case Keys.Exsel
                strKeyCode = "EXSEL"
            Case Keys.EraseEof
                strKeyCode = "EREOF"
            Case Keys.Play
                strKeyCode = "PLAY"
            Case Keys.Zoom
                strKeyCode = "ZOOM"
            Case Keys.NoName
                strKeyCode = "NONAME"
            Case Keys.Pa1
                strKeyCode = "PA1"
            Case Keys.OemClear
                strKeyCode = "OEM_CLEAR"
            Case Else
                'Handle all other keys here
                strKeyCode = Chr(KeyCode)
        End Select
        ' The box text is what ProcessHotkeys later stores as the key and passes to GetKeyValue.
        txtHotkey.Text = strKeyCode
    End Sub

    ''' <summary>
    ''' Each KeyDown empties the box, so after a chord the box holds only the last key released.
    ''' Pressing Ctrl+A and releasing A and then Ctrl leaves "CONTROL". Modifiers are chosen with
    ''' the checkboxes instead.
    ''' </summary>
    Private Sub txtTrayMenuKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrayMenuKey.KeyDown
        e.Handled = True
        txtTrayMenuKey.Text = String.Empty
    End Sub

    Private Sub txtForeplayKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtForeplayKey.KeyDown
        e.Handled = True
        txtForeplayKey.Text = String.Empty
    End Sub

    Private Sub txtFocusKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFocusKey.KeyDown
        e.Handled = True
        txtFocusKey.Text = String.Empty
    End Sub

    ''' <summary>
    ''' The numeric key value goes into Settings at once, before OK, so Cancel does not undo it. On
    ''' OK, ProcessHotkeys overwrites it with the box text.
    ''' </summary>
    Private Sub txtTrayMenuKey_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrayMenuKey.KeyUp
        e.Handled = True
        MaskHotkey(txtTrayMenuKey, e.KeyValue)
        Settings.TrayMenuKey = e.KeyValue
    End Sub

    Private Sub txtForeplayKey_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtForeplayKey.KeyUp
        MaskHotkey(txtForeplayKey, e.KeyValue)
        Settings.ForeplayKey = e.KeyValue
        e.Handled = True
    End Sub

    Private Sub txtFocusKey_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFocusKey.KeyUp
        e.Handled = True
        MaskHotkey(txtFocusKey, e.KeyValue)
        Settings.WidgetFocusKey = e.KeyValue
    End Sub

    ''' <summary>
    ''' Shows the stored keys as they are and ticks a modifier box for each bit set. A mask of 6
    ''' (CONTROL plus SHIFT) ticks the CTL and SHIFT boxes. The boxes are only ever set, never
    ''' cleared, which is enough on a freshly built form.
    ''' </summary>
    Private Sub Loadhotkeys()
        txtForeplayKey.Text = Settings.ForeplayKey
        txtFocusKey.Text = Settings.WidgetFocusKey
        txtTrayMenuKey.Text = Settings.TrayMenuKey
        If (Settings.ForeplayMod And HotkeyModifiers.MOD_ALT) Then
            chkForeplayALT.Checked = True
        End If
        If (Settings.ForeplayMod And HotkeyModifiers.MOD_CONTROL) Then
            chkForeplayCTL.Checked = True
        End If
        If (Settings.ForeplayMod And HotkeyModifiers.MOD_SHIFT) Then
            chkForeplaySHIFT.Checked = True
        End If
        If (Settings.ForeplayMod And HotkeyModifiers.MOD_WIN) Then
            chkForeplayWIN.Checked = True
        End If

        If (Settings.WidgetFocusMod And HotkeyModifiers.MOD_ALT) Then
            chkFocusALT.Checked = True
        End If
        If (Settings.WidgetFocusMod And HotkeyModifiers.MOD_CONTROL) Then
            chkFocusCTL.Checked = True
        End If
        If (Settings.WidgetFocusMod And HotkeyModifiers.MOD_SHIFT) Then
            chkFocusSHIFT.Checked = True
        End If
        If (Settings.WidgetFocusMod And HotkeyModifiers.MOD_WIN) Then
            chkFocusWIN.Checked = True
        End If

        If (Settings.TrayMenuMod And HotkeyModifiers.MOD_ALT) Then
            chkTrayALT.Checked = True
        End If
        If (Settings.TrayMenuMod And HotkeyModifiers.MOD_CONTROL) Then
            chkTrayCTL.Checked = True
        End If
        If (Settings.TrayMenuMod And HotkeyModifiers.MOD_SHIFT) Then
            chkTraySHIFT.Checked = True
        End If
        If (Settings.TrayMenuMod And HotkeyModifiers.MOD_WIN) Then
            chkTrayWIN.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' These values match the Win32 RegisterHotKey fsModifiers flags, so a combined mask can be
    ''' passed to RegisterHotKey unchanged.
    ''' </summary>
    Enum HotkeyModifiers
        MOD_ALT = 1
        MOD_CONTROL = 2
        MOD_SHIFT = 4
        MOD_WIN = 8
    End Enum

    ''' <summary>
    ''' Rebuilds the three modifier masks from zero by ORing in each ticked box, so ALT plus WIN
    ''' gives 1 Or 8 = 9. It then takes the keys from the box texts and re-registers the hotkeys on
    ''' StartupForm's window. Last, it writes keys and masks to the hotkey nodes.
    ''' </summary>
    Private Sub ProcessHotkeys()
        Settings.ForeplayMod = 0
        Settings.WidgetFocusMod = 0
        Settings.TrayMenuMod = 0
        If chkForeplayALT.Checked Then
            Settings.ForeplayMod = (Settings.ForeplayMod Or HotkeyModifiers.MOD_ALT)
        End If
        If chkForeplayCTL.Checked Then
            Settings.ForeplayMod = (Settings.ForeplayMod Or HotkeyModifiers.MOD_CONTROL)
        End If
        If chkForeplaySHIFT.Checked Then
            Settings.ForeplayMod = (Settings.ForeplayMod Or HotkeyModifiers.MOD_SHIFT)
        End If
        If chkForeplayWIN.Checked Then
            Settings.ForeplayMod = (Settings.ForeplayMod Or HotkeyModifiers.MOD_WIN)
        End If

        If chkFocusALT.Checked Then
            Settings.WidgetFocusMod = (Settings.WidgetFocusMod Or HotkeyModifiers.MOD_ALT)
        End If
        If chkFocusCTL.Checked Then
            Settings.WidgetFocusMod = (Settings.WidgetFocusMod Or HotkeyModifiers.MOD_CONTROL)
        End If
        If chkFocusSHIFT.Checked Then
            Settings.WidgetFocusMod = (Settings.WidgetFocusMod Or HotkeyModifiers.MOD_SHIFT)
        End If
        If chkFocusWIN.Checked Then
            Settings.WidgetFocusMod = (Settings.WidgetFocusMod Or HotkeyModifiers.MOD_WIN)
        End If

        If chkTrayALT.Checked Then
            Settings.TrayMenuMod = (Settings.TrayMenuMod Or HotkeyModifiers.MOD_ALT)
        End If
        If chkTrayCTL.Checked Then
            Settings.TrayMenuMod = (Settings.TrayMenuMod Or HotkeyModifiers.MOD_CONTROL)
        End If
        If chkTraySHIFT.Checked Then
            Settings.TrayMenuMod = (Settings.TrayMenuMod Or HotkeyModifiers.MOD_SHIFT)
        End If
        If chkTrayWIN.Checked Then
            Settings.TrayMenuMod = (Settings.TrayMenuMod Or HotkeyModifiers.MOD_WIN)
        End If

        Settings.ForeplayKey = txtForeplayKey.Text
        Settings.WidgetFocusKey = txtFocusKey.Text
        Settings.TrayMenuKey = txtTrayMenuKey.Text

        ' All three ids are released before any is registered again. A key moved from one action
        ' to another is therefore free when it is registered under its new id.
        Dim iRet As Int32
        iRet = UnregisterHotKey(StartupForm.Handle.ToInt32, 100001)
        iRet = UnregisterHotKey(StartupForm.Handle.ToInt32, 100002)
        iRet = UnregisterHotKey(StartupForm.Handle.ToInt32, 100003)

        ' Id 100001 is the widget focus key, 100002 the Foreplay key and 100003 the tray menu key.
        ' RegisterHotKey returns zero when the combination is already held elsewhere; iRet just
        ' receives each result in turn.
        iRet = RegisterHotKey(StartupForm.Handle.ToInt32, 100001, Settings.WidgetFocusMod, GetKeyValue(Settings.WidgetFocusKey))
        iRet = RegisterHotKey(StartupForm.Handle.ToInt32, 100002, Settings.ForeplayMod, GetKeyValue(Settings.ForeplayKey))
        iRet = RegisterHotKey(StartupForm.Handle.ToInt32, 100003, Settings.TrayMenuMod, GetKeyValue(Settings.TrayMenuKey))

        ' These nodes go through _Settings, while every other value in cmdOk_Click is written
        ' through AppSettings.
        _Settings.SetNodeValue("evrevo/global/hotkeys/foreplay/key", Settings.ForeplayKey)
        _Settings.SetNodeValue("evrevo/global/hotkeys/foreplay/mod", Settings.ForeplayMod)

        _Settings.SetNodeValue("evrevo/global/hotkeys/focuswidgets/key", Settings.WidgetFocusKey)
        _Settings.SetNodeValue("evrevo/global/hotkeys/focuswidgets/mod", Settings.WidgetFocusMod)

        _Settings.SetNodeValue("evrevo/global/hotkeys/traymenu/key", Settings.TrayMenuKey)
        _Settings.SetNodeValue("evrevo/global/hotkeys/traymenu/mod", Settings.TrayMenuMod)
    End Sub
#End Region

    Private Sub radBgColor_CheckedChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radBgColor.CheckedChanged
        pnlBgColor.Enabled = True
        pnlBgFile.Enabled = False
    End Sub

    Private Sub radBgImage_CheckedChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radBgImage.CheckedChanged
        pnlBgColor.Enabled = False
        pnlBgFile.Enabled = True
    End Sub

#Region "Apply and Save Settings"
    ''' <summary>
    ''' Returns the executable's folder with a trailing backslash. An executable at
    ''' C:\Apps\Evrevo\Evrevo.exe gives "C:\Apps\Evrevo\".
    ''' </summary>
    Function EvrevoPath() As String
        Dim strPath As New Text.StringBuilder

        strPath.Append(Path.GetDirectoryName(Application.ExecutablePath))
        strPath.Append("\")
        Return strPath.ToString
    End Function

    ''' <summary>
    ''' The Startup folder. Mono has none (GetFolderPath gives ""), so there it is the desktop's
    ''' autostart folder, ~/.config/autostart, made when missing.
    ''' </summary>
    Private Function StartupFolder() As String
        StartupFolder = Environment.GetFolderPath(Environment.SpecialFolder.Startup)
        ' Directory.CreateDirectory returns the existing directory's info when the folder already
        ' exists, so this branch is harmless on later calls.
        If StartupFolder = "" Then
            StartupFolder = Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "autostart")).FullName
        End If
    End Function

    ''' <summary>
    ''' Applies the dialog. The startup shortcut is touched only when its checkbox differs from
    ''' Settings.StartOnStartup, which LoadInitialSettings already matched to the file. Each option
    ''' is then written as a "1"/"0" node and a Settings value, hotkeys and language are applied,
    ''' and the tray and Foreplay values are stored. Finally AppSettings is saved and the dialog
    ''' closes with OK.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        Dim szDIR As String
        'check startup settings
        If Settings.StartOnStartup <> chkWinStartup.Checked Then
            szDIR = StartupFolder()

            If chkWinStartup.Checked = False Then
                'Remove 'Startup' shortcut from link
                Dim fi As New FileInfo(szDIR & "\Evrevo.lnk")
                ' The delete is skipped when the file is already gone, so a missing shortcut
                ' raises no error.
                If fi.Exists Then
                    fi.Delete()
                End If
                fi = Nothing
            Else
                'set shortcut information
                Dim Shortcut As New ShellLink.ShellShortcut(szDIR & "\Evrevo.lnk")

                Shortcut.Path = Application.ExecutablePath
                Shortcut.WorkingDirectory = IO.Path.GetDirectoryName(Application.ExecutablePath)
                Shortcut.Arguments = String.Empty
                Shortcut.Description = "Evrevo"
                Shortcut.IconPath = Application.ExecutablePath
                Shortcut.IconIndex = 0
                Shortcut.WindowStyle = ProcessWindowStyle.Normal
                'save shortcut
                Shortcut.Save()
                Shortcut.Dispose()
                Shortcut = Nothing
            End If
        End If

        If chkShowDonateBalloon.Checked = False Then
            AppSettings.SetNodeValue("evrevo/global/donatereminder", "0")
            Settings.ShowDonateBalloon = False
        Else
            AppSettings.SetNodeValue("evrevo/global/donatereminder", "1")
            Settings.ShowDonateBalloon = True
        End If

        If chkWinStartup.Checked = False Then
            AppSettings.SetNodeValue("evrevo/global/winstartup", "0")
            Settings.StartOnStartup = False
        Else
            AppSettings.SetNodeValue("evrevo/global/winstartup", "1")
            Settings.StartOnStartup = True
        End If

        If chkVirtualDesks.Checked = False Then
            AppSettings.SetNodeValue("evrevo/global/onalldesks", "0")
            Settings.ShowOnAllDesktops = False
        Else
            AppSettings.SetNodeValue("evrevo/global/onalldesks", "1")
            Settings.ShowOnAllDesktops = True
        End If

        ' hidetray stores the inverse of ShowTrayIcon: "1" means the icon is hidden.
        If chkHideTray.Checked = False Then
            AppSettings.SetNodeValue("evrevo/global/hidetray", "0")
            Settings.ShowTrayIcon = True
        Else
            AppSettings.SetNodeValue("evrevo/global/hidetray", "1")
            Settings.ShowTrayIcon = False
        End If

        If chkAutoUpdate.Checked Then
            AppSettings.SetNodeValue("evrevo/global/autoupdate", "1")
            Settings.AutoUpdate = True
        Else
            AppSettings.SetNodeValue("evrevo/global/autoupdate", "0")
            Settings.AutoUpdate = False
        End If

        If chkUpdateBetas.Checked Then
            AppSettings.SetNodeValue("evrevo/global/updatebeta", "1")
            Settings.UpdateIncludeBetas = True
        Else
            AppSettings.SetNodeValue("evrevo/global/updatebeta", "0")
            Settings.UpdateIncludeBetas = False
        End If

        ProcessHotkeys()

        ' Unchecked means the RegularWindowLevel behaviour. The ontop node is written again
        ' further down from ForeplayAlwaysOnTop converted to Boolean, so the saved node is
        ' whatever that later branch produces for the enum's numeric value.
        If chkKapspose.Checked = False Then
            AppSettings.SetNodeValue("evrevo/global/foreplay/ontop", "1")
            Settings.ForeplayAlwaysOnTop = CAppSettings.KapsposeBehavior.RegularWindowLevel
        Else
            AppSettings.SetNodeValue("evrevo/global/foreplay/ontop", "0")
            Settings.ForeplayAlwaysOnTop = CAppSettings.KapsposeBehavior.Standard
        End If

        If chkSnap.Checked = False Then
            AppSettings.SetNodeValue("evrevo/global/widgets/snaptoscreen", "0")
            Settings.SnapToScreenEdges = False
        Else
            AppSettings.SetNodeValue("evrevo/global/widgets/snaptoscreen", "1")
            Settings.SnapToScreenEdges = True
        End If

        AppSettings.SetNodeValue("evrevo/global/widgets/snapdistance", Val(txtSnap.Text))
        ' Val reads text that is not a number, including empty text, as 0, so the node above and
        ' the setting both hold a number. Text such as "7.5" is rounded to 8 here, while the node
        ' keeps 7.5, which the next start rounds the same way.
        Settings.SnapToScreenDistance = CType(Val(txtSnap.Text), Integer)

        'change language if it has been selected.

        If cmbLanguage.SelectedItem <> Language.LanguageName Then
            AppSettings.SetNodeValue("evrevo/global/language", CType(cmbLanguage.Items(cmbLanguage.SelectedIndex), String))
            Language.LanguageName = cmbLanguage.SelectedItem
            StartupForm.LoadLanguage()
        End If


        If chkInputClone.Checked = False Then
            AppSettings.SetNodeValue("evrevo/global/widgets/inputclone", "0")
            Settings.InputCloneName = False
        Else
            AppSettings.SetNodeValue("evrevo/global/widgets/inputclone", "1")
            Settings.InputCloneName = True
        End If

        'Set tray icon visibility
        If Not Settings.ShowTrayIcon Then
            StartupForm.trayIcon.Visible = False
            StartupForm.Visible = True
        Else
            StartupForm.Visible = False
            StartupForm.trayIcon.Visible = True
        End If

        'Save foreplay settings
        Settings.ForeplayOpacity = trkTrans.Value
        Settings.ForeplayBgColor = radBgColor.Checked
        Settings.ForeplayColor = ColorTranslator.ToHtml(cmdFpColor.DialogColor)
        Settings.ForeplayImage = txtBgImage.Text
        Settings.ForeplayUseBackground = chkForeplayBg.Checked
        Settings.ForeplayUseLogo = chkKapLogo.Checked

        'save foreplay semphore
        If Settings.ForeplayAlwaysOnTop Then
            AppSettings.SetNodeValue("evrevo/global/foreplay/ontop", "1")
        Else
            AppSettings.SetNodeValue("evrevo/global/foreplay/ontop", "0")
        End If

        If Settings.ForeplayBgColor Then
            AppSettings.SetNodeValue("evrevo/global/foreplay/bgcolor", "1")
        Else
            AppSettings.SetNodeValue("evrevo/global/foreplay/bgcolor", "0")
        End If

        AppSettings.SetNodeValue("evrevo/global/foreplay/color", Settings.ForeplayColor)
        AppSettings.SetNodeValue("evrevo/global/foreplay/image", Settings.ForeplayImage)
        If Settings.ForeplayUseBackground Then
            AppSettings.SetNodeValue("evrevo/global/foreplay/usebg", "1")
        Else
            AppSettings.SetNodeValue("evrevo/global/foreplay/usebg", "0")
        End If

        If Settings.ForeplayUseLogo Then
            AppSettings.SetNodeValue("evrevo/global/foreplay/uselogo", "1")
        Else
            AppSettings.SetNodeValue("evrevo/global/foreplay/uselogo", "0")
        End If

        AppSettings.SetNodeValue("evrevo/global/foreplay/trans", CType(Settings.ForeplayOpacity, String))

        If chkGamesMode.Checked = False Then
            AppSettings.SetNodeValue("evrevo/global/widgets/gamesmode", "0")
            Settings.GamesMode = False
        Else
            AppSettings.SetNodeValue("evrevo/global/widgets/gamesmode", "1")
            Settings.GamesMode = True
        End If

        ' The directory is saved exactly as typed, without checking that it exists.
        AppSettings.SetNodeValue("evrevo/global/widgetdir", txtWidgetDir.Text)

        ' Everything written through AppSettings since the dialog opened is saved in one call.
        ' Closing then runs frmConfigure_Closing.
        AppSettings.Save()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region

#Region "SetConfig Alternative"

    ''' <summary>
    ''' Loads the executable's .config file and finds the add elements under
    ''' configuration/appSettings. It sets the value attribute of each add whose key equals key,
    ''' then saves the file. A key that is not found adds nothing. Any exception, such as a missing
    ''' file, a missing appSettings element or no write access, only shows the fixed alert.
    ''' </summary>
    Sub ReplaceConfigSettings(ByVal key As String, ByVal val As String)
        Dim xmlDoc As XmlDocument
        Try
            'Initialize node object
            Dim node As XmlNode
            xmlDoc = New XmlDocument
            ' With no resolver, the document's external references such as DTDs or entities are
            ' not fetched while loading.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(Application.ExecutablePath & ".config")
            For Each node In xmlDoc("configuration")("appSettings")
                'loop through all child nodes of appsettings
                If node.Name = "add" Then
                    'if single key node...
                    If node.Attributes.GetNamedItem("key").Value = key Then
                        'set key value if it matches requested key
                        node.Attributes.GetNamedItem("value").Value = val
                    End If
                End If
            Next
            xmlDoc.Save(Application.ExecutablePath & ".config")
            xmlDoc = Nothing
        Catch ex As Exception
            StartupForm.Alert("Error Changing Settings", "Sorry, but your account does not have the proper permissions to turn off" & vbCrLf & "Multiple User Support within Evrevo", "", CAppSettings.NotifyType.Evrevo, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Nothing is written to AppSettings. Changes already made to Settings, such as keys captured
    ''' by the hotkey KeyUp handlers, remain.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the color dialog at the current color. ShowDialog's result is not checked, so the
    ''' button takes whatever Color the dialog holds afterwards.
    ''' </summary>
    Private Sub cmdFpColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFpColor.Click
        Dim btn As ColorButton
        btn = CType(sender, ColorButton)
        Dim form As CarbonColorDialog
        form = New CarbonColorDialog
        form.Color = cmdFpColor.DialogColor
        form.ShowDialog()
        cmdFpColor.DialogColor = form.Color
    End Sub


#Region "Create Shortcut Alternative."
    ' Allocate a buffer for filenames and code for identifying special Windows
    ' folders
    Private Const MAX_PATH As Integer = 260
    Private Const CSIDL_STARTUP As Integer = 7
    Private Const CSIDL_RECENT As Integer = 8

    ' Declare a structure to pass to API calls to delete files, copy files..
    Private Structure SHFILEOPSTRUCT
        Public hWnd As Integer
        Public wFunc As Integer
        Public pFrom As String
        Public pTo As String
        Public fFlags As Integer
        Public fAborted As Integer
        Public hNameMaps As Integer
        Public sProgress As String
    End Structure

    ' These are the values that the wFunc element of the SHFILEOPSTRUCT
    ' structure can hold
    Private Const FO_MOVE As Integer = &H1
    ''' <summary>
    ''' FO_MOVE and FO_RENAME are the two operations CreateShortcut performs.
    ''' </summary>
    Private Const FO_RENAME As Integer = &H4

    ' These are the values that the fFlags element of the SHFILEOPSTRUCT
    ' structure can hold
    Private Const FOF_SILENT As Integer = &H4
    Private Const FOF_NOCONFIRMATION As Integer = &H10
    ''' <summary>
    ''' CreateShortcut moves silently, then renames silently with FOF_RENAMEONCOLLISION, so an
    ''' existing file of the same name gets a new name instead of being replaced.
    ''' </summary>
    Private Const FOF_RENAMEONCOLLISION As Integer = &H8

    ''' <summary>
    ''' Tells SHAddToRecentDocs that its data argument is a path string.
    ''' </summary>
    Private Const SHARD_PATH As Long = &H2


    ''' <summary>
    ''' An item id starts with its byte count, cb. Only that first field is read, in
    ''' fGetSpecialFolder.
    ''' </summary>
    Private Structure SHITEMID
        Dim cb As Integer
        Dim abID As Byte
    End Structure
    Private Structure ITEMIDLIST
        Dim mkid As SHITEMID
    End Structure

    ' Declarations for Constants used with SHGetPathFromIDList and 
    ' SHChangeNotify API functions.
    Const SHCNF_IDLIST As Integer = &H0
    ''' <summary>
    ''' CreateShortcut sends this with SHChangeNotify, so the shell refreshes after the shortcut
    ''' appears.
    ''' </summary>
    Const SHCNE_ALLEVENTS As Integer = &H7FFFFFFF

    Private Declare Function SHGetSpecialFolderLocation Lib "shell32.dll" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByRef pidl As ITEMIDLIST) As Integer

    ' Declare routine(s) to perform various shortcut functions
    Private Declare Function SHGetSpecialFolderLocationD Lib "Shell32.dll" Alias "SHGetSpecialFolderLocation" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByRef ppidl As Integer) As Integer
    Private Declare Function SHAddToRecentDocs Lib "Shell32.dll" (ByVal dwflags As Integer, ByVal dwdata As String) As Integer
    Private Declare Function SHFileOperation Lib "Shell32.dll" Alias "SHFileOperationA" (ByVal lpFileOp As SHFILEOPSTRUCT) As Integer
    Private Declare Function SHChangeNotify Lib "Shell32.dll" (ByVal wEventID As Integer, ByVal uFlags As Integer, ByVal dwItem1 As Integer, ByVal dwItem2 As Long) As Integer
    Private Declare Function SHGetPathFromIDList Lib "Shell32.dll" Alias "SHGetPathFromIDListA" (ByVal pidl As Integer, ByVal pszPath As String) As Integer

    ''' <summary>
    ''' Resolves a CSIDL to a folder path. It asks for the folder's item list, has the shell fill a
    ''' 260-character buffer, and cuts the buffer at the first NUL. The result ends in a backslash,
    ''' and either call failing returns an empty string.
    ''' </summary>
    Private Function fGetSpecialFolder(ByVal CSIDL As Long) As String
        Dim pidl As ITEMIDLIST
        Dim lRetVal As Long, sPath As String
        Dim r As Integer

        fGetSpecialFolder = ""

        lRetVal = SHGetSpecialFolderLocation(Me.Handle.ToInt32, CSIDL, pidl)
        If lRetVal = 0 Then
            sPath = Space(MAX_PATH)
            r = SHGetPathFromIDList(pidl.mkid.cb, sPath)
            If r Then
                fGetSpecialFolder = Split(sPath, Chr(0))(0) & "\"
            End If
        End If
    End Function

    ''' <summary>
    ''' Makes a named shortcut in the folder given by the CSIDL vTarget, e.g. 7 for Startup. The
    ''' file is added to Recent documents so the shell writes a .lnk there. That link is then moved
    ''' to the target folder and renamed to txtName plus ".lnk", and the shell is notified.
    ''' sUnWanted records the current stage for the error message.
    ''' </summary>
    Public Function CreateShortcut(ByRef txtFilePath As String, ByRef txtName As String, ByRef vTarget As Integer)
        Dim RecentPath As String
        Dim FileName As String

        Dim ShortcutName As String
        Dim DesktopPath As String

        Dim sUnWanted As String
        Dim lRetVal As Long

        Dim lngIDL As Long

        Dim TmpLoc As String
        Dim lreturn As Integer
        Dim tstruct As SHFILEOPSTRUCT

        'Simple Error Handling
        Try
            'preset path to shortcut
            FileName = Trim$(txtFilePath)
            ShortcutName = Trim$(txtName) & ".lnk"

            'get / preset Shortcut folder paths
            RecentPath = fGetSpecialFolder(CSIDL_RECENT)
            DesktopPath = fGetSpecialFolder(vTarget)

            'if the folder locations aren't found, then Error Handling gracefully exits
            sUnWanted = "Error retrieving folder location."

            ' Both the Recent folder and the target folder must resolve, or nothing is done.
            If Not RecentPath.Equals(String.Empty) And Not DesktopPath.Equals(String.Empty) Then
                ' add shortcut to recent folder
                sUnWanted = "Error adding shortcut to the Recent File list."
                lRetVal = SHAddToRecentDocs(SHARD_PATH, FileName)
                ' The pause gives the shell time to write the link into Recent before it is moved.
                ' The same wait follows the move.
                Sleep(1500)
                If lRetVal <> 0 Then
                    'Get the pointer to the EXE name within the Recent\ path (eliminates problems with spaces in long folder names when naming shortcut on Desktop)
                    lreturn = 1
                    TmpLoc = FileName
                    While lreturn > 0
                        lreturn = InStr(1, TmpLoc, "\")
                        If lreturn > 0 Then TmpLoc = Mid(TmpLoc, lreturn + 1)
                    End While
                    'Set the full path to the shortcut
                    FileName = RecentPath & "\" & TmpLoc & ".lnk" & Chr(0) & Chr(0)

                    ' move shortcut from recent folder to desktop
                    With tstruct
                        .wFunc = FO_MOVE
                        .pFrom = FileName
                        .pTo = DesktopPath
                        .fFlags = FOF_SILENT
                    End With
                    sUnWanted = "Error creating desktop shortcut."
                    lRetVal = SHFileOperation(tstruct)
                    Sleep(1500)
                    If lRetVal = 0 Then
                        'Make a full path to the new shortcut file.
                        FileName = DesktopPath & "\" & TmpLoc & ".lnk" & Chr(0) & Chr(0)
                        ShortcutName = DesktopPath & "\" & ShortcutName & Chr(0) & Chr(0)
                        ' Rename the shortcut:
                        With tstruct
                            .wFunc = FO_RENAME
                            .pFrom = FileName
                            .pTo = ShortcutName
                            .fFlags = FOF_SILENT Or FOF_RENAMEONCOLLISION
                        End With
                        sUnWanted = "Error renaming desktop shortcut."
                        lRetVal = SHFileOperation(tstruct)
                        sUnWanted = ""
                        'Refreshing the desktop so the icon will show up.
                        SHGetSpecialFolderLocationD(0, vTarget, lngIDL)
                        SHChangeNotify(SHCNE_ALLEVENTS, 0, lngIDL, 0)
                    End If
                End If
            End If

        Catch Errobj As Exception
            ' The message combines a fixed prefix with the stage text held in sUnWanted when the
            ' exception occurred.
            MsgBox("Error creating desktop shortcut. " & sUnWanted, MsgBoxStyle.Exclamation, "Create Shortcut")
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Win32 hotkey registration. ProcessHotkeys calls both with StartupForm's window handle and
    ''' the ids 100001 to 100003.
    ''' </summary>
    Private Declare Function RegisterHotKey Lib "user32" (ByVal hwnd As Integer, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Integer
    Private Declare Function UnregisterHotKey Lib "user32" (ByVal hwnd As Integer, ByVal id As Integer) As Integer
    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds. CreateShortcut uses it for its
    ''' 1.5-second waits.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)


End Class
