' Builds a settings dialog at run time from the entries under widgetroot/widgetdialog in the
' widget's CSettings, adding one labelled input per entry and stacking them down pnlMain by
' advancing _LastControlY. Each entry's type, label, description, target path and optional
' attribute are read into a SettingsControl, stored in _Controls under the entry's node name, and
' also used as the name of the created control, so later handlers find the entry from the
' control's Name. OK and Apply walk pnlMain's children and write each named control's value back
' through SaveSetting, then save and call the owner's ScriptSettingsChange. Cancel after an Apply
' rewrites the values captured at load through RestoreSetting. F1 help shows an entry's
' description in an HtmlHelp popup, and the form and panel heights follow each other with a fixed
' 115-pixel difference.
Option Explicit On


Partial Public Class frmSettings
    Inherits Carbon.DialogBase

    ''' <summary>
    ''' One dialog entry: the input type named in the config, the label text, the description (also
    ''' used as the tooltip and F1 help text) and where its value lives. It is a value type, so
    ''' changes to a copy must be stored back into _Controls to last.
    ''' </summary>
    Private Structure SettingsControl
        Public Setting As WidgetSetting
        Public ControlType As String
        Public ControlLabel As String
        Public ControlDesc As String
        Public ToolTip As String
    End Structure

    ''' <summary>
    ''' Where one entry's value lives and what was read at load. NodePath is relative to widgetroot.
    ''' An empty Attribute means the node's text holds the value; otherwise the named attribute
    ''' does. Value keeps the loaded text for RestoreSetting.
    ''' </summary>
    Private Structure WidgetSetting
        Public NodePath As String
        Public Attribute As String
        Public Value As String
        ''' <summary>
        ''' Current values of a "list" entry, keyed "&lt;node name&gt;\&lt;attribute&gt;||&lt;node
        ''' index&gt;" and edited through the PropertyGrid's GetValue and SetValue handlers.
        ''' </summary>
        Public List As Hashtable
        ''' <summary>
        ''' Separate copy of List taken right after loading, which RestoreSetting writes back when
        ''' Cancel follows Apply.
        ''' </summary>
        Public SavedList As Hashtable
        ''' <summary>
        ''' Font attributes read at load, kept only so RestoreSetting can write them back.
        ''' </summary>
        Public Font As FontStruct
    End Structure

    Private Structure FontStruct
        Public Italic As Boolean
        Public Bold As Boolean
        Public StrikeThrough As Boolean
        Public Underline As Boolean
        Public Name As String
        Public Size As Integer
    End Structure

    Private _Settings As CSettings
    ''' <summary>
    ''' Node name to boxed SettingsControl. Unnamed controls such as labels and browse buttons get
    ''' Nothing from it, which is how the save and restore loops skip them.
    ''' </summary>
    Private _Controls As New Hashtable
    Private _WidgetSettings As New Hashtable
    Private _NameLabelBottom As Integer
    ''' <summary>
    ''' Y position for the next row. Each Add*Control method sets it to the larger of
    ''' _NameLabelBottom and its own bottom plus a 12-pixel gap.
    ''' </summary>
    Private _LastControlY As Integer
    ''' <summary>
    ''' While True, pnlMain_Resize makes the form height follow the panel. OnResize and Load clear
    ''' it while they size the panel from the form, so the two handlers do not feed each other.
    ''' </summary>
    Private _SetWidgetHeight As Boolean = True
    ''' <summary>
    ''' Set in Load. OnResize does its layout work only after this is set, leaving the sizing done
    ''' in the constructor alone.
    ''' </summary>
    Private _DialogLoaded As Boolean
    Private _WidgetMinHeight As Integer
    ''' <summary>
    ''' Set by Apply. Cancel restores the loaded values only when it is set, because settings are
    ''' written only by Apply and OK.
    ''' </summary>
    Private _ApplyUsed As Boolean

    Const HH_DISPLAY_TEXT_POPUP = &HE ' // display html in a popup window

    ''' <summary>
    ''' Passed by reference to HtmlHelpA with HH_DISPLAY_TEXT_POPUP. The field order and types must
    ''' stay as they are, because the unmanaged call reads it by layout.
    ''' </summary>
    Private Structure HH_POPUP
        Dim cbStruct As Integer             '     // Size of this structure in bytes
        Dim hinst As Integer                '    // Instance handle for string resource
        Dim idString As Integer             '   // Does the text come from a stringsource?
        Dim pszText As String               '    // Text to display
        Dim pt As HH_POINT                  '   // Top, left coordinates of where topopup
        Dim clrForeground As Integer        '    // Foreground color
        Dim clrBackground As Integer        ' // Background color
        Dim rcMargins As HH_RECT            '     // Bounding rectangle relative totopLeft
        Dim pszfont As String               '  // Font. E.g. strFont = "Arial,8,,"
    End Structure

    Private Structure HH_POINT
        Dim X As Integer
        Dim Y As Integer
    End Structure

    Private Structure HH_RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure


    ''' <summary>
    ''' ANSI HtmlHelp entry point, used only to show a text popup with an entry's description.
    ''' </summary>
    Private Declare Function HtmlHelp Lib "HHCtrl.ocx" Alias "HtmlHelpA" (ByVal hwndCaller As IntPtr, ByVal pszFile As String, ByVal uCommand As Integer, ByRef dwData As HH_POPUP) As Integer


    ''' <summary>
    ''' Password edit style, OR-ed into the text box's window style through GetWindowLong and
    ''' SetWindowLong with GWL_STYLE.
    ''' </summary>
    Private Const ES_PASSWORD As Integer = &H20

    Private Const GWL_STYLE As Integer = (-16)
    Private Declare Function GetWindowLong Lib "user32.dll" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function SetWindowLong Lib "user32.dll" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Private Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Layout of the block that WM_HELP's lParam points to. hItemHandle identifies the control that
    ''' had focus, and MousePos gives where to show the popup.
    ''' </summary>
    Private Structure HELPINFO
        Public cbSize As Integer
        Public iContextType As Integer
        Public iCtrlId As Integer
        Public hItemHandle As Integer
        Public dwContextId As Integer
        Public MousePos As POINTAPI
    End Structure

    Private Const SC_CONTEXTHELP As Integer = &HF180
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const WM_HELP As Integer = &H53
    Private Const CS_DROPSHADOW As Long = &H20000


    Private _Owner As frmWidget

    ''' <summary>
    ''' Builds every row from the config before sizing the form. The sizing must come after
    ''' GenerateSettingsList, because it depends on the final _LastControlY.
    ''' </summary>
    Public Sub New(ByRef Config As CSettings, ByRef owner As frmWidget)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' When Settings.ForeplayActive is True, the dialog is kept above other windows.
        If Settings.ForeplayActive = True Then
            Me.TopMost = True
        End If

        'Add any initialization after the InitializeComponent() call
        _Settings = Config
        _Owner = owner

        HeaderStartColor = "#4897CF"
        HeaderEndColor = "#D7E8F4"
        ShowShadow = modMain.ShowShadow()
        PaintCustom = True
        Me.Enabled = True

        pnlMain.AutoScroll = True

        ' The title is the widget's kapinfo name followed by " Settings".
        Dim sb As New Text.StringBuilder
        sb.Append(_Settings.GetSettingNode("widgetroot/kapinfo/name"))
        sb.Append(" Settings")
        Me.Text = sb.ToString
        sb = Nothing

        GenerateSettingsList()

        ' Short lists shrink the dialog to fit: for example, a _LastControlY of 200 gives a
        ' 192-pixel panel. Longer lists keep the designed panel height and scroll, since
        ' AutoScroll is on. Setting pnlMain.Height here also runs pnlMain_Resize, because
        ' _SetWidgetHeight starts True. The explicit Me.Height on the next line is set after that.
        If _LastControlY <= 266 Then
            pnlMain.Height = _LastControlY - 8
            Me.Height = (pnlMain.Height + pnlMain.Top + 80)
            cmdOk.Top = (Me.Height - 16 - cmdOk.Height - 20)
            cmdCancel.Top = (Me.Height - 16 - cmdCancel.Height - 20)
        End If

        ' Widens the panel by 10 pixels on each side.
        pnlMain.Width += 20
        pnlMain.Left -= 10

        SetButtonPositions()


    End Sub

    ''' <summary>
    ''' Adds one row per child of widgetroot/widgetdialog, in document order, each time reading the
    ''' child's type, name, description, path, nodetype and nodename subnodes and then the current
    ''' value from widgetroot/&lt;path&gt;.
    ''' </summary>
    Private Sub GenerateSettingsList()

        Dim control As SettingsControl
        Dim NodeName As String
        Dim NodeType As String
        Dim sb As Text.StringBuilder

        For Each XmlNode As Xml.XmlNode In _Settings.GetNodeList("widgetroot/widgetdialog", True)
            ' ValidateEntry drops whitespace and comment nodes and any node name already in
            ' _Controls. Only the first of duplicate entries becomes a row.
            If ValidateEntry(XmlNode) Then
                control = New SettingsControl()
                control.Setting = New WidgetSetting()
                control.Setting.Attribute = String.Empty
                control.Setting.NodePath = String.Empty
                control.Setting.Value = String.Empty

                ' The entry's own config path. Its subnodes describe the row.
                sb = New Text.StringBuilder
                sb.Append("widgetroot/widgetdialog/")
                sb.Append(XmlNode.Name)
                NodeName = sb.ToString
                sb = Nothing

                sb = New Text.StringBuilder
                sb.Append(NodeName)
                sb.Append("/type")
                control.ControlType = _Settings.GetSettingNode(sb.ToString)
                sb = Nothing

                sb = New Text.StringBuilder
                sb.Append(NodeName)
                sb.Append("/name")

                control.ControlLabel = _Settings.GetSettingNode(sb.ToString)
                sb = Nothing

                sb = New Text.StringBuilder
                sb.Append(NodeName)
                sb.Append("/description")
                control.ControlDesc = _Settings.GetSettingNode(sb.ToString)
                sb = Nothing

                sb = New Text.StringBuilder
                sb.Append(NodeName)
                sb.Append("/path")
                control.Setting.NodePath = _Settings.GetSettingNode(sb.ToString)
                sb = Nothing

                sb = New Text.StringBuilder
                sb.Append(NodeName)
                sb.Append("/nodetype")
                NodeType = _Settings.GetSettingNode(sb.ToString)

                ' nodetype is matched case-insensitively. A missing nodetype does not equal
                ' "attribute", so the value comes from the node text.
                If Not NodeType Is Nothing Then
                    NodeType = NodeType.ToLower
                End If

                If NodeType = "attribute" Then
                    sb = Nothing
                    sb = New Text.StringBuilder
                    sb.Append(NodeName)
                    sb.Append("/nodename")
                    control.Setting.Attribute = _Settings.GetSettingNode(sb.ToString)
                End If
                sb = Nothing

                sb = New Text.StringBuilder
                sb.Append("widgetroot/")
                sb.Append(control.Setting.NodePath)
                ' Attribute was set to String.Empty above, so entries without nodetype "attribute"
                ' always take the node-text branch.
                If control.Setting.Attribute.Length <= 0 Then
                    control.Setting.Value = _Settings.GetSettingNode(sb.ToString)
                Else
                    control.Setting.Value = _Settings.GetSettingAttribute(sb.ToString, control.Setting.Attribute)
                End If

                ' The description is the tooltip and, through WndProc, the F1 help text.
                control.ToolTip = control.ControlDesc

                ' Added to _Controls before AddControl runs, so the font and list builders can
                ' overwrite this entry with the copy they complete.
                _Controls.Add(XmlNode.Name, control)
                AddControl(XmlNode, control)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True only for an element whose name is not yet in _Controls. A repeat raises a
    ''' widget alert through the owner and is skipped.
    ''' </summary>
    Private Function ValidateEntry(ByVal Node As Xml.XmlNode) As Boolean

        Dim sb As Text.StringBuilder

        If Node.NodeType = Xml.XmlNodeType.Whitespace Or Node.NodeType = Xml.XmlNodeType.Comment Then
            Return False
        End If

        If _Controls(Node.Name) Is Nothing Then
            Return True
        End If

        sb = New Text.StringBuilder
        sb.Append("<")
        sb.Append(Node.Name)
        sb.Append("> is a duplicate control request!")
        sb.Append(vbNewLine)
        sb.Append(vbNewLine)
        sb.Append("Please check your [widget].config file and correct this.")
        _Owner.Alert("Widget Settings Error", "The widget has an invalid <widgetdialog> entry!", sb.ToString, CAppSettings.NotifyType.Widget, "")
        Return False

    End Function

    ''' <summary>
    ''' Adds the label first and then the input that matches the config type. Any other type gets
    ''' only a label, although its entry is still in _Controls.
    ''' </summary>
    Private Sub AddControl(ByVal Node As Xml.XmlNode, ByVal Control As SettingsControl)
        AddControlLabel(Control)
        Select Case Control.ControlType
            Case "list"
                AddListControl(Node.Name, Control)
            Case "file"
                AddFileControl(Node.Name, Control)
            Case "directory"
                AddDirectoryControl(Node.Name, Control)
            Case "font"
                AddFontControl(Node.Name, Control)
            Case "color"
                AddColorControl(Node.Name, Control)
            Case "select"
                AddSelectControl(Node, Control)
            Case "checkbox"
                AddCheckboxControl(Node.Name, Control)
            Case "text", "password"
                AddTextControl(Node.Name, Control)
            Case "textarea", "mltext"
                AddTextAreaControl(Node.Name, Control)
        End Select
    End Sub

    Private Sub AddControlLabel(ByVal Control As SettingsControl)
        ' A checkbox shows its label as its own text, so it gets no separate label.
        If Control.ControlType = "checkbox" Then Exit Sub
        Dim lblControl As New Windows.Forms.Label
        lblControl.FlatStyle = FlatStyle.System
        lblControl.Top = _LastControlY
        lblControl.Width = 112
        lblControl.BringToFront()
        lblControl.Text = Control.ControlLabel
        lblControl.TextAlign = ContentAlignment.MiddleRight

        ' Grows the label to the measured height of its text wrapped at 112 pixels, for labels
        ' longer than one line. The label is never given a Name, so the save loops ignore it.
        Dim g As Graphics = lblControl.CreateGraphics()
        Dim size As SizeF = g.MeasureString(lblControl.Text, lblControl.Font, 112)

        If size.Height > lblControl.Height Then
            lblControl.Height = size.Height
        End If

        g.Dispose()
        g = Nothing

        pnlMain.Controls.Add(lblControl)
    End Sub

    ''' <summary>
    ''' Single-line input, also used for "password". It is named after the entry so the save loops
    ''' can find its SettingsControl.
    ''' </summary>
    Private Sub AddTextControl(ByVal NodeName As String, ByVal Control As SettingsControl)
        Dim ControlBottom As Integer
        Dim txtControl As New TextBox
        txtControl.Name = NodeName
        txtControl.Top = _LastControlY
        txtControl.Left = 120
        txtControl.Text = Control.Setting.Value
        ' Reading Handle creates the window, so the password style can be added to the live edit
        ' control. PasswordChar masks the text as well.
        If Control.ControlType = "password" Then
            Dim i As Integer = GetWindowLong(txtControl.Handle.ToInt32, GWL_STYLE)
            SetWindowLong(txtControl.Handle.ToInt32, GWL_STYLE, i Or ES_PASSWORD)
            txtControl.PasswordChar = "●"
        End If

        Dim g As Graphics = txtControl.CreateGraphics()
        Dim size As SizeF = g.MeasureString("W", txtControl.Font)
        g.Dispose()
        g = Nothing

        ' Width is half of the "W" glyph width times the entry's size subnode. For example, an
        ' 11-pixel W and size 30 give 165 pixels, and anything above 190 is capped. A non-numeric
        ' size gives 0 from Val and so a zero width.
        txtControl.Width = (size.Width * Val(_Settings.GetSettingNode("widgetroot/widgetdialog/" & NodeName & "/size"))) / 2

        If txtControl.Width > 190 Then
            txtControl.Width = 190
        End If

        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(txtControl, Control.ToolTip)
        tt.Active = True

        pnlMain.Controls.Add(txtControl)
        ' Moves the next row below this control with a 12-pixel gap, or below _NameLabelBottom if
        ' that is lower. Every Add*Control method ends this way.
        ControlBottom = (txtControl.Top + txtControl.Height + 12)
        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If

    End Sub

    Private Sub AddCheckboxControl(ByVal NodeName As String, ByVal Control As SettingsControl)
        Dim ControlBottom As Integer
        Dim chkControl As New CheckBox
        chkControl.Text = Control.ControlLabel
        chkControl.FlatStyle = FlatStyle.System
        chkControl.Name = NodeName
        chkControl.Top = _LastControlY
        chkControl.Left = 120
        ' The stored value must convert with CBool, such as "0", "1", "-1", "True" or "False".
        ' Empty or other text throws. SaveSetting writes "-1" or "0".
        chkControl.Checked = CBool(Control.Setting.Value)
        chkControl.Enabled = True

        Dim g As Graphics = chkControl.CreateGraphics()
        Dim size As SizeF = g.MeasureString(Control.ControlLabel, chkControl.Font)
        g.Dispose()
        g = Nothing
        ' Sized to the caption plus 20 pixels for the box.
        chkControl.Width = size.Width + 20

        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(chkControl, Control.ToolTip)
        tt.Active = True

        pnlMain.Controls.Add(chkControl)
        ControlBottom = (chkControl.Top + chkControl.Height + 12)
        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If

    End Sub

    ''' <summary>
    ''' Drop-down list of the entry's &lt;option&gt; children. The width follows the widest option,
    ''' kept within 70 to 204 pixels.
    ''' </summary>
    Private Sub AddSelectControl(ByVal Node As Xml.XmlNode, ByVal Control As SettingsControl)
        Dim ControlBottom As Integer
        Dim cboControl As New ComboBox
        ' Starting at 1 makes the first option always set the width.
        cboControl.Width = 1
        cboControl.Name = Node.Name
        cboControl.Top = _LastControlY
        cboControl.Left = 120
        cboControl.DropDownStyle = ComboBoxStyle.DropDownList

        Dim XNodeList As Xml.XmlNodeList = Node.SelectNodes("option")
        Dim g As Graphics = cboControl.CreateGraphics()

        For Each OptionNode As Xml.XmlNode In XNodeList
            cboControl.Items.Add(OptionNode.InnerText)
            Dim size As SizeF = g.MeasureString(OptionNode.InnerText, cboControl.Font)
            ' An option widens the box only if it is wider than the current width, which already
            ' has 20 pixels of padding. For example, options of 50 and 60 pixels give 70, then
            ' stay at 70. Adding 10 afterwards gives 80.
            If size.Width > cboControl.Width Then
                cboControl.Width = size.Width + 20
            End If
        Next

        g.Dispose()
        g = Nothing
        XNodeList = Nothing

        cboControl.Width += 10

        If cboControl.Width > 204 Then
            cboControl.Width = 204
        End If

        If cboControl.Width < 70 Then
            cboControl.Width = 70
        End If

        ' Selects the option whose text equals the stored value.
        cboControl.SelectedItem = Control.Setting.Value
        cboControl.Enabled = True

        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(cboControl, Control.ToolTip)
        tt.Active = True

        pnlMain.Controls.Add(cboControl)
        ControlBottom = (cboControl.Top + cboControl.Height + 12)
        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If

    End Sub

    ''' <summary>
    ''' Text box with a "..." button that opens a file picker. The button's Tag holds the text box,
    ''' so FileButtonClick knows which box to fill.
    ''' </summary>
    Private Sub AddFileControl(ByVal NodeName As String, ByVal Control As SettingsControl)
        Dim ControlBottom As Integer
        Dim dirButton As Button

        Dim txtControl As New TextBox
        txtControl.Name = NodeName
        txtControl.Top = _LastControlY
        txtControl.Left = 120
        txtControl.Width = 170
        txtControl.Text = Control.Setting.Value

        dirButton = New Button
        dirButton.FlatStyle = FlatStyle.System
        dirButton.Text = "..."
        dirButton.Top = txtControl.Top
        dirButton.Height = txtControl.Height
        dirButton.Left = (txtControl.Left + txtControl.Width) + 5
        ' The Tag link is also what WndProc uses to show the text box's help for this button.
        dirButton.Tag = txtControl
        dirButton.Width = 24

        AddHandler dirButton.Click, AddressOf FileButtonClick

        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(txtControl, Control.ToolTip)
        tt.Active = True

        pnlMain.Controls.Add(txtControl)
        pnlMain.Controls.Add(dirButton)

        ControlBottom = (txtControl.Top + txtControl.Height + 12)
        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If

    End Sub

    ''' <summary>
    ''' Same layout as the file row, but the button opens a folder browser through DirButtonClick.
    ''' </summary>
    Private Sub AddDirectoryControl(ByVal NodeName As String, ByVal Control As SettingsControl)
        Dim ControlBottom As Integer
        Dim dirButton As Button

        Dim txtControl As New TextBox
        txtControl.Name = NodeName
        txtControl.Top = _LastControlY
        txtControl.Left = 120
        txtControl.Width = 170
        txtControl.Text = Control.Setting.Value

        dirButton = New Button
        dirButton.FlatStyle = FlatStyle.System
        dirButton.Text = "..."
        dirButton.Top = txtControl.Top
        dirButton.Height = txtControl.Height
        dirButton.Left = (txtControl.Left + txtControl.Width) + 5
        dirButton.Tag = txtControl
        dirButton.Width = 24

        AddHandler dirButton.Click, AddressOf DirButtonClick

        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(txtControl, Control.ToolTip)
        tt.Active = True

        pnlMain.Controls.Add(txtControl)
        pnlMain.Controls.Add(dirButton)

        ControlBottom = (txtControl.Top + txtControl.Height + 12)
        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If
    End Sub

    ''' <summary>
    ''' Button that holds the chosen colour in DialogColor. The stored value is parsed by
    ''' ColorTranslator.FromHtml, so "#RRGGBB" or a known colour name is expected.
    ''' </summary>
    Private Sub AddColorControl(ByVal NodeName As String, ByVal Control As SettingsControl)
        Dim ControlBottom As Integer
        Dim clrButton As New Carbon.ColorButton
        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(clrButton, Control.ToolTip)
        tt.Active = True
        clrButton.DialogColor = ColorTranslator.FromHtml(Control.Setting.Value)

        clrButton.FlatStyle = FlatStyle.System
        clrButton.Location = New Point(120, _LastControlY)
        clrButton.Size = New Size(88, 24)
        clrButton.Text = "Select Color  "
        clrButton.Name = NodeName
        clrButton.TextAlign = ContentAlignment.MiddleRight

        AddHandler clrButton.Click, AddressOf ColorButtonClick

        pnlMain.Controls.Add(clrButton)
        ControlBottom = (clrButton.Top + clrButton.Height + 12)
        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If
    End Sub

    ''' <summary>
    ''' Font picker button. It reads the italic, bold, strikethrough, underline, name and size
    ''' attributes of the setting node, rather than a single value, and keeps them in the entry for
    ''' Cancel.
    ''' </summary>
    Private Sub AddFontControl(ByVal NodeName As String, ByVal Control As SettingsControl)
        Dim sb As New Text.StringBuilder
        Dim fntButton As New Carbon.FontButton
        fntButton.FlatStyle = FlatStyle.System
        fntButton.Location = New Point(120, _LastControlY)
        fntButton.Size = New System.Drawing.Size(88, 24)
        ' Placeholder caption, replaced below by the font's family name and size.
        fntButton.Text = "Select Color  "
        fntButton.Name = NodeName

        sb.Append("widgetroot/")
        sb.Append(Control.Setting.NodePath)
        ' Each style attribute must convert with CBool, as SaveSetting writes "-1" or "0".
        Dim lItalic As Boolean = CBool(_Settings.GetSettingAttribute(sb.ToString, "italic"))
        Dim lStrikeThrough As Boolean = CBool(_Settings.GetSettingAttribute(sb.ToString, "strikethrough"))
        Dim lBold As Boolean = CBool(_Settings.GetSettingAttribute(sb.ToString, "bold"))
        Dim lUnderline As Boolean = CBool(_Settings.GetSettingAttribute(sb.ToString, "underline"))

        ' Builds the FontStyle flags one by one from the four attributes.
        Dim fntStyle = New FontStyle
        If lItalic = True Then
            fntStyle = fntStyle Or FontStyle.Italic
        End If
        If lBold = True Then
            fntStyle = fntStyle Or FontStyle.Bold
        End If
        If lStrikeThrough = True Then
            fntStyle = fntStyle Or FontStyle.Strikeout
        End If
        If lUnderline = True Then
            fntStyle = fntStyle Or FontStyle.Underline
        End If

        Dim lSize As String
        Dim Value As Integer

        sb = Nothing
        sb = New Text.StringBuilder
        sb.Append("widgetroot/")
        sb.Append(Control.Setting.NodePath)
        lSize = _Settings.GetSettingAttribute(sb.ToString, "size")

        ' A fractional size is rounded up by cutting at the dot and adding one. For example,
        ' "9.75" becomes 10 and "12" stays 12.
        If lSize.IndexOf(".") > 0 Then
            lSize = lSize.Substring(0, lSize.IndexOf("."))
            Value = CInt(lSize) + 1

            lSize = Value.ToString()
        End If

        ' The base font is built from the name and whole size, then a styled copy is made for the
        ' button. The base font is disposed once its name and size are copied.
        Dim fnt As Font = New Font(_Settings.GetSettingAttribute(sb.ToString, "name"), CInt(lSize))
        Dim DialogFnt As Font = New Font(fnt, fntStyle)

        ' Snapshot of the loaded font that RestoreSetting writes back. Size is stored as an
        ' Integer.
        Dim strFont As FontStruct
        strFont.Italic = lItalic
        strFont.Bold = lBold
        strFont.StrikeThrough = lStrikeThrough
        strFont.Underline = lUnderline
        strFont.Name = fnt.Name
        strFont.Size = fnt.Size

        Control.Setting.Font = strFont
        ' Control is a copy of a structure, so the font snapshot reaches RestoreSetting only
        ' through this write-back to _Controls.
        _Controls(NodeName) = Control

        fntButton.DialogFont = DialogFnt
        fnt.Dispose()
        fnt = Nothing
        sb = Nothing

        sb = New Text.StringBuilder
        sb.Append(DialogFnt.FontFamily.Name)
        sb.Append(" ")
        sb.Append(CInt(DialogFnt.Size).ToString)
        fntButton.Text = sb.ToString
        sb = Nothing

        ' Sizes the button to its "<family> <size>" caption plus 20 pixels, the same as
        ' FontButtonClick does after a change.
        Dim g As Graphics = Me.CreateGraphics()
        Dim size As SizeF = g.MeasureString(fntButton.Text, fntButton.Font)
        fntButton.Width = size.Width + 20
        g.Dispose()
        g = Nothing

        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(fntButton, Control.ToolTip)
        tt.Active = True

        AddHandler fntButton.Click, AddressOf FontButtonClick

        pnlMain.Controls.Add(fntButton)
        Dim ControlBottom As Integer = (fntButton.Top + fntButton.Height + 12)

        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If
    End Sub

    ''' <summary>
    ''' Multi-line input sized from the entry's cols and rows subnodes, using the "W" glyph as the
    ''' unit.
    ''' </summary>
    Private Sub AddTextAreaControl(ByVal NodeName As String, ByVal Control As SettingsControl)
        Dim ControlBottom As Integer
        Dim txtControl As New TextBox
        txtControl.Name = NodeName
        txtControl.Multiline = True
        txtControl.Text = Control.Setting.Value
        txtControl.Top = _LastControlY
        txtControl.Left = 120
        txtControl.Enabled = True

        Dim g As Graphics = txtControl.CreateGraphics()
        Dim size As SizeF = g.MeasureString("W", txtControl.Font)
        g.Dispose()
        g = Nothing

        ' Same rule as the text row: half of cols times the W width, capped at 190.
        txtControl.Width = (size.Width * Val(_Settings.GetSettingNode("widgetroot/widgetdialog/" & NodeName & "/cols"))) / 2

        If txtControl.Width > 190 Then
            txtControl.Width = 190
        End If

        ' Height is rows times the measured line height. For example, a 13-pixel line and 4 rows
        ' give 52 pixels, with no cap.
        txtControl.Height = (size.Height * Val(_Settings.GetSettingNode("widgetroot/widgetdialog/" & NodeName & "/rows")))

        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(txtControl, Control.ToolTip)
        tt.Active = True

        pnlMain.Controls.Add(txtControl)

        ' A scrollbar subnode turns the vertical scrollbar on or off. Without that subnode, the
        ' scrollbar is on.
        If _Settings.NodeExists("widgetroot/widgetdialog/" & NodeName & "/scrollbar") = True Then
            If CBool(_Settings.GetSettingNode("widgetroot/widgetdialog/" & NodeName & "/scrollbar")) Then
                txtControl.ScrollBars = ScrollBars.Vertical
            End If
        Else
            txtControl.ScrollBars = ScrollBars.Vertical
        End If

        ControlBottom = (txtControl.Top + txtControl.Height + 12)
        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If
    End Sub

    ''' <summary>
    ''' PropertyGrid of fixed size that shows every attribute of the nodes matched under the setting
    ''' path. Values go through the entry's List table rather than the XML.
    ''' </summary>
    Private Sub AddListControl(ByVal NodeName As String, ByVal Control As SettingsControl)
        Dim ControlBottom As Integer
        Dim pg As New PropertyGrid
        Dim pb As New PropertyBag
        Dim sb As New Text.StringBuilder

        pg.PropertySort = PropertySort.Categorized
        pg.HelpVisible = False
        pg.ToolbarVisible = False

        pg.Name = NodeName
        pb.Name = NodeName
        pg.Top = _LastControlY
        pg.Left = 120
        pg.Width = 190
        pg.Height = 200

        sb.Append("widgetroot/widgetdialog/")
        sb.Append(NodeName)
        sb.Append("/nodename")
        ' The entry's nodename subnode selects which child nodes under the setting path become
        ' grid items.
        LoadPropGrid(pg, pb, _Settings.GetSettingNode(sb.ToString), Control)

        Dim tt As New ToolTip
        tt.ShowAlways = True
        tt.SetToolTip(pg, Control.ToolTip)
        tt.Active = True

        pnlMain.Controls.Add(pg)

        ControlBottom = (pg.Top + pg.Height + 12)
        If _NameLabelBottom > ControlBottom Then
            _LastControlY = _NameLabelBottom
        Else
            _LastControlY = ControlBottom
        End If

        ' A separate copy of the freshly loaded table, so grid edits to List leave SavedList
        ' unchanged for Cancel. The updated entry is then stored back, since Control is a
        ' structure copy.
        Control.Setting.SavedList = CType(Control.Setting.List.Clone, Hashtable)
        _Controls(NodeName) = Control

    End Sub

    ''' <summary>
    ''' Lines up Apply, Cancel and OK from the right edge of the client area: 10 pixels from the
    ''' right, 5 pixels apart and 5 pixels above the bottom.
    ''' </summary>
    Private Sub SetButtonPositions()
        cmdApply.Location = New Point(Me.ClientSize.Width - cmdApply.Width - 10, Me.ClientSize.Height - 5 - cmdApply.Height)
        cmdCancel.Location = New Point(cmdApply.Left - cmdCancel.Width - 5, Me.ClientSize.Height - 5 - cmdCancel.Height)
        cmdOk.Location = New Point(cmdCancel.Left - cmdOk.Width - 5, Me.ClientSize.Height - 5 - cmdCancel.Height)
    End Sub

    ''' <summary>
    ''' Fills Control.Setting.List and the property bag from the nodes at
    ''' widgetroot/&lt;path&gt;/&lt;szNode&gt;. Control is ByRef, so the new table reaches
    ''' AddListControl's copy.
    ''' </summary>
    Private Sub LoadPropGrid(ByRef propGrid As PropertyGrid, _
        ByRef propBag As PropertyBag, _
        ByVal szNode As String, _
        ByRef Control As SettingsControl)


        ' The bag fetches and stores values through these handlers, which rebuild the List key
        ' from each property's category and description.
        AddHandler propBag.GetValue, AddressOf GetListValue
        AddHandler propBag.SetValue, AddressOf SetListValue

        Dim x As Integer
        Dim xmlAttr As Xml.XmlAttribute
        Dim xmlAttrs As Xml.XmlAttributeCollection
        Dim XmlNode As Xml.XmlNode
        Dim sb As New Text.StringBuilder


        sb.Append("widgetroot/")
        sb.Append(Control.Setting.NodePath)
        sb.Append("/")
        sb.Append(szNode)
        Dim xNodeList As Xml.XmlNodeList = _Settings.GetNodeList(sb.ToString, False)
        sb = Nothing
        ' The table is created before the Nothing check, so List is never Nothing afterwards, even
        ' when no node matches.
        Control.Setting.List = New Hashtable


        If (xNodeList Is Nothing) = True Then
            Exit Sub
        End If

        For Each XmlNode In xNodeList
            xmlAttrs = XmlNode.Attributes
            For n As Integer = 0 To xmlAttrs.Count - 1
                xmlAttr = xmlAttrs(n)

                sb = New Text.StringBuilder
                sb.Append(XmlNode.Name)
                sb.Append("\")
                sb.Append(xmlAttr.Name)
                sb.Append("||")
                sb.Append(x.ToString)
                Control.Setting.List.Add(sb.ToString, xmlAttr.Value)
                sb = Nothing

                sb = New Text.StringBuilder
                sb.Append(XmlNode.Name)
                sb.Append(" ")
                sb.Append(x.ToString)

                ' One string property per attribute, grouped in the grid by node name and index.
                propBag.Properties.Add(New PropertySpec(xmlAttr.Name, GetType(System.String), sb.ToString, x.ToString))
                sb = Nothing
            Next
            x += 1
        Next

        xNodeList = Nothing
        xmlAttrs = Nothing
        XmlNode = Nothing
        xmlAttr = Nothing


        ' Assigning the bag last lets the grid read all properties through GetListValue.
        propGrid.SelectedObject = propBag
    End Sub

    ''' <summary>
    ''' Handles WM_HELP, which is sent for F1 or context help. It finds the panel child whose window
    ''' handle matches the one in HELPINFO and shows that entry's description at the mouse. WM_HELP
    ''' is not passed to the base class.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_HELP Then

            ' lParam points to a HELPINFO, which is copied out by layout.
            Dim hi As HELPINFO = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(m.LParam, New HELPINFO().GetType), HELPINFO)
            Dim tooltip As String
            Dim ctrl As Windows.Forms.Control

            For Each ctrl In pnlMain.Controls
                ' Reading Handle on each child compares window handles with hItemHandle. A child
                ' with no _Controls entry gets a default SettingsControl, whose ToolTip is
                ' Nothing.
                If ctrl.Handle.ToInt32 = hi.hItemHandle Then
                    Dim sc As SettingsControl = CType(_Controls(ctrl.Name), SettingsControl)
                    tooltip = sc.ToolTip

                    ' A browse button has no row of its own; its Tag holds the row's text box, whose
                    ' help it shows.
                    If tooltip Is Nothing And ctrl.Tag Is Nothing = False Then
                        tooltip = CType(_Controls(CType(ctrl.Tag, Control).Name), SettingsControl).ToolTip
                    End If
                    Exit For
                End If
            Next

            ' tooltip stays Nothing when no child matched, or when neither the control nor its Tag
            ' had an entry, and then nothing is shown.
            If tooltip Is Nothing = False Then
                Dim hh As New HH_POPUP
                With hh
                    ' The unmanaged side expects the marshaled size of the structure here.
                    .cbStruct = System.Runtime.InteropServices.Marshal.SizeOf(hh)
                    .pszText = "Html Help APIƒeƒXƒg"
                    .pt.X = hi.MousePos.X
                    .pt.Y = hi.MousePos.Y
                    .clrForeground = -1
                    .clrBackground = -1
                    .rcMargins.Top = 5
                    .rcMargins.Left = -1
                    .rcMargins.Bottom = -1
                    .rcMargins.Right = -1
                    .pszfont = Nothing
                    ' Set last, so the popup always shows the entry's description. The -1 colour
                    ' and margin values leave HtmlHelp's defaults.
                    .pszText = tooltip
                End With


                ' No owner window and no help file are given, because only the text popup is
                ' wanted.
                HtmlHelp(IntPtr.Zero, "", HH_DISPLAY_TEXT_POPUP, hh)

            End If
        Else
            MyBase.WndProc(m)
        End If

    End Sub

    ''' <summary>
    ''' Re-enables the owner and hands it the dialog's position and height. It also sets the flag
    ''' that Load reads in a dialog of this type.
    ''' </summary>
    Private Sub frmSettings_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        _Owner.Enabled = True
        _Owner.WidgetSettingsApplySavedData = True
        _Owner.WidgetSettingsPoint = Me.Location
        _Owner.WidgetSettingsHeight = Me.Height
        _Settings = Nothing
    End Sub

    ''' <summary>
    ''' Sets the button captions from the Language strings and marks the dialog as loaded, so
    ''' OnResize starts its layout work.
    ''' </summary>
    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        cmdCancel.Text = Language.wsCancel
        cmdOk.Text = Language.wsOk

        _DialogLoaded = True
        ' With saved data flagged, the panel is sized from the form's current height: for example,
        ' a 400-pixel form gives a 285-pixel panel. The flag is cleared so pnlMain_Resize does not
        ' resize the form in return.
        If _Owner.WidgetSettingsApplySavedData = True Then
            SetButtonPositions()

            _SetWidgetHeight = False
            pnlMain.Height = (Me.Height - 40 - 75)
            _SetWidgetHeight = True
        End If

    End Sub

    ''' <summary>
    ''' Writes one control's current value to the setting node or attribute, based on the entry's
    ''' type. The caller saves the file afterwards.
    ''' </summary>
    Private Sub SaveSetting(ByRef Item As Control, ByRef Control As SettingsControl)

        Dim NodePath As New Text.StringBuilder
        NodePath.Append("widgetroot/")
        NodePath.Append(Control.Setting.NodePath)

        Select Case Control.ControlType
            Case "list"
                Dim i As Integer
                Dim XNodeName As String
                ' The same nodename subnode that LoadPropGrid used, so the node list and index
                ' order match the List keys.
                XNodeName = _Settings.GetSettingNode("widgetroot/widgetdialog/" & Item.Name & "/nodename")

                NodePath = Nothing
                NodePath = New Text.StringBuilder
                NodePath.Append("widgetroot/")
                NodePath.Append(Control.Setting.NodePath)
                NodePath.Append("/")
                NodePath.Append(XNodeName)

                Dim xNodeList As Xml.XmlNodeList = _Settings.GetNodeList(NodePath.ToString, False)
                NodePath = Nothing

                For Each XmlNode As Xml.XmlNode In xNodeList
                    Dim xmlAttrs As Xml.XmlAttributeCollection = XmlNode.Attributes
                    For Each xmlAttr As Xml.XmlAttribute In xmlAttrs
                        NodePath = New Text.StringBuilder
                        NodePath.Append(XNodeName)
                        NodePath.Append("\")
                        NodePath.Append(xmlAttr.Name)
                        NodePath.Append("||")
                        NodePath.Append(i.ToString)
                        ' Each attribute takes the value stored under
                        ' "<nodename>\<attribute>||<index>". The index i counts nodes in the same
                        ' order as LoadPropGrid.
                        xmlAttr.Value = CStr(Control.Setting.List.Item(NodePath.ToString))
                    Next
                    i += 1
                Next

            Case "font"
                Dim fntButton As Carbon.FontButton = CType(Item, Carbon.FontButton)
                ' CInt of a Boolean is -1 for True, so these style attributes are written as "-1"
                ' or "0". The size is written rounded to a whole number.
                _Settings.SetAttributeValue(NodePath.ToString, "italic", CInt(fntButton.DialogFont.Italic).ToString)
                _Settings.SetAttributeValue(NodePath.ToString, "bold", CInt(fntButton.DialogFont.Bold).ToString)
                _Settings.SetAttributeValue(NodePath.ToString, "strikethrough", CInt(fntButton.DialogFont.Strikeout).ToString)
                _Settings.SetAttributeValue(NodePath.ToString, "underline", CInt(fntButton.DialogFont.Underline).ToString)
                _Settings.SetAttributeValue(NodePath.ToString, "name", fntButton.DialogFont.FontFamily.Name)
                _Settings.SetAttributeValue(NodePath.ToString, "size", CInt(fntButton.DialogFont.Size).ToString)

            Case "color"
                If Control.Setting.Attribute.Length <= 0 Then
                    ' ToHtml writes "#RRGGBB", or a name for colours that have one.
                    _Settings.SetNodeValue(NodePath.ToString, ColorTranslator.ToHtml(CType(Item, Carbon.ColorButton).DialogColor))
                Else
                    _Settings.SetAttributeValue(NodePath.ToString, Control.Setting.Attribute, ColorTranslator.ToHtml(CType(Item, Carbon.ColorButton).DialogColor))
                End If

            Case "select"
                If Control.Setting.Attribute.Length <= 0 Then
                    _Settings.SetNodeValue(NodePath.ToString, Item.Text)
                Else
                    _Settings.SetAttributeValue(NodePath.ToString, Control.Setting.Attribute, Item.Text)
                End If

            Case "checkbox"
                Dim chkControl As CheckBox = CType(Item, CheckBox)
                Dim booChecked As Boolean = chkControl.Checked

                If Control.Setting.Attribute.Length <= 0 Then
                    ' A checked box is saved as "-1" and an unchecked box as "0".
                    _Settings.SetNodeValue(NodePath.ToString, CStr(CInt(booChecked)))
                Else
                    _Settings.SetAttributeValue(NodePath.ToString, Control.Setting.Attribute, CStr(CInt(booChecked)))
                End If

            ' Every text-based row saves the control's Text as it stands.
            Case "text", "password", "textarea", "mltext", "file", "directory"
                If Control.Setting.Attribute.Length <= 0 Then
                    _Settings.SetNodeValue(NodePath.ToString, Item.Text)
                Else
                    _Settings.SetAttributeValue(NodePath.ToString, Control.Setting.Attribute, Item.Text)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Writes the values captured at load back to the same places SaveSetting uses, undoing an
    ''' earlier Apply. Lists take SavedList, fonts take the FontStruct snapshot, and all others take
    ''' Setting.Value.
    ''' </summary>
    Private Sub RestoreSetting(ByRef Item As Control, ByVal Control As SettingsControl)

        Dim NodePath As New Text.StringBuilder
        NodePath.Append("widgetroot/")
        NodePath.Append(Control.Setting.NodePath)

        Select Case Control.ControlType
            Case "list"
                Dim i As Integer
                Dim XNodeName As String
                XNodeName = _Settings.GetSettingNode("widgetroot/widgetdialog/" & Item.Name & "/nodename")

                NodePath = Nothing
                NodePath = New Text.StringBuilder
                NodePath.Append("widgetroot/")
                NodePath.Append(Control.Setting.NodePath)
                NodePath.Append("/")
                NodePath.Append(XNodeName)

                Dim xNodeList As Xml.XmlNodeList = _Settings.GetNodeList(NodePath.ToString, False)
                NodePath = Nothing

                For Each XmlNode As Xml.XmlNode In xNodeList
                    Dim xmlAttrs As Xml.XmlAttributeCollection = XmlNode.Attributes
                    For Each xmlAttr As Xml.XmlAttribute In xmlAttrs
                        NodePath = New Text.StringBuilder
                        NodePath.Append(XNodeName)
                        NodePath.Append("\")
                        NodePath.Append(xmlAttr.Name)
                        NodePath.Append("||")
                        NodePath.Append(i.ToString)
                        ' SavedList has the same keys as List, because it was cloned from it right
                        ' after loading.
                        xmlAttr.Value = CStr(Control.Setting.SavedList.Item(NodePath.ToString))
                    Next
                    i += 1
                Next

            Case "font"
                _Settings.SetAttributeValue(NodePath.ToString, "italic", CInt(Control.Setting.Font.Italic).ToString)
                _Settings.SetAttributeValue(NodePath.ToString, "bold", CInt(Control.Setting.Font.Bold).ToString)
                _Settings.SetAttributeValue(NodePath.ToString, "strikethrough", CInt(Control.Setting.Font.StrikeThrough).ToString)
                _Settings.SetAttributeValue(NodePath.ToString, "underline", CInt(Control.Setting.Font.Underline).ToString)
                _Settings.SetAttributeValue(NodePath.ToString, "name", Control.Setting.Font.Name)
                _Settings.SetAttributeValue(NodePath.ToString, "size", Control.Setting.Font.Size.ToString)

            Case "color"
                If Control.Setting.Attribute.Length <= 0 Then
                    _Settings.SetNodeValue(NodePath.ToString, Control.Setting.Value)
                Else
                    _Settings.SetAttributeValue(NodePath.ToString, Control.Setting.Attribute, Control.Setting.Value)
                End If

            Case "select"
                If Control.Setting.Attribute.Length <= 0 Then
                    _Settings.SetNodeValue(NodePath.ToString, Control.Setting.Value)
                Else
                    _Settings.SetAttributeValue(NodePath.ToString, Control.Setting.Attribute, Control.Setting.Value)
                End If

            Case "checkbox"
                Dim chkControl As CheckBox = CType(Item, CheckBox)
                Dim booChecked As Boolean = chkControl.Checked

                If Control.Setting.Attribute.Length <= 0 Then
                    _Settings.SetNodeValue(NodePath.ToString, Control.Setting.Value)
                Else
                    _Settings.SetAttributeValue(NodePath.ToString, Control.Setting.Attribute, Control.Setting.Value)
                End If

            Case "text", "password", "textarea", "mltext", "file", "directory"
                If Control.Setting.Attribute.Length <= 0 Then
                    _Settings.SetNodeValue(NodePath.ToString, Control.Setting.Value)
                Else
                    _Settings.SetAttributeValue(NodePath.ToString, Control.Setting.Attribute, Control.Setting.Value)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Closes the dialog. Only when Apply has already written values does it restore the loaded
    ''' ones, save, and tell the owner.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        If _ApplyUsed Then
            Dim Control As SettingsControl
            For Each ctrl As Windows.Forms.Control In pnlMain.Controls
                Control = CType(_Controls(ctrl.Name), SettingsControl)
                ' The cast above gives a default value for unnamed controls, so this Nothing check
                ' is what actually skips them.
                If _Controls(ctrl.Name) Is Nothing = False Then
                    RestoreSetting(ctrl, Control)
                End If
            Next

            _Settings.SaveSettings()
            _Owner.ScriptSettingsChange()
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves every named control, writes the file, tells the owner, and remembers that Cancel must
    ''' now undo the changes.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click

        Dim control As SettingsControl
        For Each ctrl As Windows.Forms.Control In pnlMain.Controls
            control = CType(_Controls(ctrl.Name), SettingsControl)
            If _Controls(ctrl.Name) Is Nothing = False Then
                SaveSetting(ctrl, control)
            End If
        Next

        _Settings.SaveSettings()

        _Owner.ScriptSettingsChange()


        _ApplyUsed = True
    End Sub

    ''' <summary>
    ''' Same save as Apply. The dialog is hidden before the owner is told, and closed afterwards.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim Control As SettingsControl

        For Each ctrl As Windows.Forms.Control In pnlMain.Controls
            Control = CType(_Controls(ctrl.Name), SettingsControl)
            If _Controls(ctrl.Name) Is Nothing = False Then
                SaveSetting(ctrl, Control)
            End If
        Next

        _Settings.SaveSettings()

        Me.Hide()

        _Owner.ScriptSettingsChange()

        Me.Close()

    End Sub

    ''' <summary>
    ''' Opens a folder browser at the linked text box's path. The path goes into the box only on OK.
    ''' </summary>
    Private Sub DirButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim btn As Button = CType(sender, Button)
        Dim control As TextBox = CType(btn.Tag, TextBox)

        Dim prefDir As New FolderBrowserDialog
        prefDir.SelectedPath = control.Text

        Dim drRetVal As DialogResult = prefDir.ShowDialog()

        If drRetVal = DialogResult.OK Then
            control.Text = prefDir.SelectedPath
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Opens a file picker. The linked text is used as the starting folder only when it names an
    ''' existing directory, so a full file path starts in the default folder.
    ''' </summary>
    Private Sub FileButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim btn As Button = CType(sender, Button)
        Dim control As TextBox = CType(btn.Tag, TextBox)

        Dim objDirInfo As IO.DirectoryInfo = Nothing
        Dim prefFile As New OpenFileDialog

        prefFile.Title = "Select File.."

        If control.Text.Length > 0 Then
            objDirInfo = New IO.DirectoryInfo(control.Text)

            If objDirInfo.Exists = True Then
                prefFile.InitialDirectory = objDirInfo.FullName
                prefFile.RestoreDirectory = True
            End If
        End If

        prefFile.Filter = "All Files (*.*)|*.*"
        Dim drRetVal As DialogResult = prefFile.ShowDialog()

        ' The chosen file goes into the box only on OK with a non-empty name.
        If drRetVal = DialogResult.OK AndAlso prefFile.FileName.Length <> 0 Then
            control.Text = prefFile.FileName
        End If

        prefFile.Dispose()
        prefFile = Nothing

    End Sub

    ''' <summary>
    ''' Lets the user pick a font starting from the button's current font. On OK it stores the font
    ''' and resizes the button to its new "&lt;family&gt; &lt;size&gt;" caption.
    ''' </summary>
    Private Sub FontButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim btn As Carbon.FontButton = CType(sender, Carbon.FontButton)

        Dim prefFont As New FontDialog

        prefFont.Font = btn.DialogFont

        Dim drRetVal As DialogResult = prefFont.ShowDialog()

        If drRetVal = DialogResult.OK Then
            btn.DialogFont = prefFont.Font

            Dim sb As New Text.StringBuilder
            sb.Append(prefFont.Font.FontFamily.Name)
            sb.Append(" ")
            sb.Append(CInt(prefFont.Font.Size).ToString())
            btn.Text = sb.ToString()
            sb = Nothing

            Dim g As Graphics = CreateGraphics()
            Dim size As SizeF = g.MeasureString(btn.Text, btn.Font)
            btn.Width = size.Width + 20
            g.Dispose()
            g = Nothing
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Shows the colour dialog with the button's colour and copies the dialog's Color back after it
    ''' closes, whatever ShowDialog returns.
    ''' </summary>
    Private Sub ColorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim btn As Carbon.ColorButton = CType(sender, Carbon.ColorButton)
        Dim frmColor As New Carbon.CarbonColorDialog

        frmColor.Color = btn.DialogColor

        frmColor.ShowDialog()
        btn.DialogColor = frmColor.Color
    End Sub
    Private Sub GetListValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
        Dim Control As SettingsControl
        Dim sb As New Text.StringBuilder
        sb.Append(" ")
        sb.Append(e.Property.Description)

        Dim sText As String = sb.ToString()
        sb = Nothing

        sb = New Text.StringBuilder
        sb.Append(e.Property.Category.Replace(sText, ""))
        sb.Append("\")
        sb.Append(e.Property.Name)
        sb.Append("||")
        sb.Append(e.Property.Description)


        ' The late-bound sender.Name is the bag's Name, which AddListControl set to the entry's
        ' node name.
        Control = CType(_Controls(sender.Name), SettingsControl)
        e.Value = Control.Setting.List.Item(sb.ToString)

        sb = Nothing

    End Sub

    ''' <summary>
    ''' Stores a grid edit in List under the same key that GetListValue builds.
    ''' </summary>
    Private Sub SetListValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
        Dim Control As SettingsControl
        Dim sb As New Text.StringBuilder
        sb.Append(" ")
        sb.Append(e.Property.Description)

        Dim sText As String = sb.ToString()
        sb = Nothing

        sb = New Text.StringBuilder
        sb.Append(e.Property.Category.Replace(sText, ""))
        sb.Append("\")
        sb.Append(e.Property.Name)
        sb.Append("||")
        sb.Append(e.Property.Description)

        Control = CType(_Controls(sender.Name), SettingsControl)
        ' Hashtable is a reference type, so writing through this structure copy still changes the
        ' table held by the entry in _Controls.
        Control.Setting.List.Item(sb.ToString) = e.Value

        sb = Nothing

    End Sub

    ''' <summary>
    ''' Moves focus to the scrolling panel so wheel input reaches it.
    ''' </summary>
    Private Sub pnlMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlMain.Click
        pnlMain.Focus()
    End Sub

    Private Sub frmSettings_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        pnlMain.Focus()
    End Sub

    ''' <summary>
    ''' Keeps the form 115 pixels taller than the panel and stops it from being resized shorter than
    ''' that height.
    ''' </summary>
    Private Sub pnlMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlMain.Resize
        If _SetWidgetHeight Then
            Me.Height = (pnlMain.Height + 40 + 75)

            Me.MinimumSize = New Size(408, Me.Height)
        End If
    End Sub

    ''' <summary>
    ''' After Load, resizing the form moves the buttons and makes the panel 115 pixels shorter than
    ''' the form. _SetWidgetHeight is cleared meanwhile, so pnlMain_Resize does not set the form
    ''' height again.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        If _DialogLoaded = False Then
            MyBase.OnResize(e)
            Exit Sub
        End If

        SetButtonPositions()

        _SetWidgetHeight = False
        pnlMain.Height = (Me.Height - 40 - 75)
        _SetWidgetHeight = True

        MyBase.OnResize(e)
    End Sub

End Class
