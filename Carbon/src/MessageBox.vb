''' <summary>
''' Shows a themed modal dialog with a measured message, a chosen set of buttons, an optional
''' expandable details box and an optional link. The constructor stores the text and style, calls
''' InitDialog to size the label and form, then hides and moves buttons for the style. EngineError
''' and UpdateNotice rewrite the message and title after construction, call InitDialog again and
''' reveal the link. OnResize keeps the buttons anchored to the lower right and re-measures the
''' label, while cmdMore_Click toggles the details box and the minimum size. LinkClicked and the
''' Ctrl+C copy handler each choose the link target from the same flags and engine name, so the two
''' must stay in step.
''' </summary>
Public Class MessageBox
    Inherits Carbon.DialogBase

    Private _More As String
    Private _Message As String
    Private _Title As String
    ''' <summary>
    ''' Target for a beta update notice; UpdateNotice always stores its url here, but the link and
    ''' copy code only read it when _Beta is set.
    ''' </summary>
    Private _BetaURL As String
    ''' <summary>
    ''' Engine name from EngineError, compared lowercased to pick both the link caption and the link
    ''' target.
    ''' </summary>
    Private _Engine As String
    ''' <summary>
    ''' Set by UpdateNotice; switches the link and copy logic from the engine-based choice to the
    ''' download choice.
    ''' </summary>
    Private _UpdateNotice As Boolean
    Private _Beta As Boolean

    ''' <summary>
    ''' Form size after InitDialog, used as the minimum size while details are hidden.
    ''' </summary>
    Private _MinimizeNoMoreSize As System.Drawing.Size
    ''' <summary>
    ''' Minimum size while details are shown: taller, but it keeps the collapsed width.
    ''' </summary>
    Private _MinimizeMoreSize As System.Drawing.Size

    ''' <summary>
    ''' Style decides which of the four buttons stay visible; a More text that is not blank enables
    ''' the details button.
    ''' </summary>
    Public Sub New(ByVal Style As MessageStyle, ByVal Message As String, ByVal Title As String, ByVal More As String)
        MyBase.New()
        InitializeComponent()
        Me._MessageStyle = Style
        Me._More = More
        Me._Message = Message
        Me._Title = Title

        ' Sizes the label and form from the message before the buttons are arranged.
        InitDialog()

        AddHandler Link.LinkClicked, AddressOf LinkClicked

        Select Case Style
            Case MessageStyle.Ok
                cmdYes.Visible = False
                cmdNo.Visible = False
                cmdCancel.Visible = False
                ' With Ok alone, OK moves into Cancel's right-hand slot.
                cmdOK.Left = cmdCancel.Left
                Me.AcceptButton = cmdOK
            Case MessageStyle.OkCancel
                cmdYes.Visible = False
                cmdNo.Visible = False
                Me.AcceptButton = cmdOK
                Me.CancelButton = cmdCancel
            Case MessageStyle.YesNo
                cmdOK.Visible = False
                cmdCancel.Visible = False
                ' Yes and No take the OK and Cancel slots so the pair sits at the right; this
                ' style sets neither an accept nor a cancel button.
                cmdYes.Left = cmdOK.Left
                cmdNo.Left = cmdCancel.Left
            Case MessageStyle.YesNoCancel
                cmdOK.Visible = False
                ' Yes, No and Cancel all stay visible; only Cancel is bound, as the form's cancel
                ' button.
                Me.CancelButton = cmdCancel
        End Select
    End Sub

    ''' <summary>
    ''' Public so later message changes can resize the form; the height is rebuilt from fixed sums
    ''' each time, so repeated calls don't pile up.
    ''' </summary>
    Public Sub InitDialog()
        Dim res As System.Drawing.SizeF
        Dim g As System.Drawing.Graphics

        'create a stringbuilder and add the message and '
        'two empty rows                                '
        Dim message As New System.Text.StringBuilder
        ' The two trailing line breaks add blank space under the text, which the link later sits
        ' over.
        message.Append(_Message)
        message.Append(vbCrLf)
        message.Append(vbCrLf)

        'assign the text so we can determine the height '
        'required                                       '
        lblMessage.Text = message.ToString

        'GDI+ string measurement                        '
        g = lblMessage.CreateGraphics
        ' The wrap width leaves 16 pixels on each side, matching txtMore.Left.
        res = g.MeasureString(lblMessage.Text, lblMessage.Font, Me.ClientSize.Width - 32)
        g.Dispose()
        g = Nothing
        message = Nothing

        'assign the width and height of the message     '
        lblMessage.Width = res.Width
        lblMessage.Height = res.Height

        Me.Text = _Title

        'obtain the height required for form     '
        Me.Height = 20 + lblMessage.Height + 100

        'set position of more information box               '
        txtMore.Top = lblMessage.Top + lblMessage.Height + 10
        txtMore.Left = 16

        ' For a 45 pixel label the base height is 165; a details text adds cmdMore.Height + 5,
        ' e.g. 28 for a 23 pixel button, giving 193.
        If Not _More Is Nothing Then
            ' Whitespace-only details count as none, so the details button stays hidden.
            If _More.Trim.Length > 0 Then
                txtMore.Text = _More

                'get the height required for form       '
                cmdMore.Visible = True
                cmdMore.BringToFront()
                cmdMore.Top = lblMessage.Top + lblMessage.Height + 10

                Me.Height += (cmdMore.Height + 5)
            End If
        End If

        ' Records the collapsed size and bars resizing the form below it.
        _MinimizeNoMoreSize = Me.Size
        Me.MinimumSize = _MinimizeNoMoreSize
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        PaintBackground(e.Graphics, Nothing, Nothing)
        PaintHeader(e.Graphics)
        ' The panel starts at (10, 32) and leaves 67 pixels at the bottom for the buttons; a 200
        ' pixel client height gives a 133 pixel panel.
        PaintPanel(e.Graphics, 10, 32, Me.ClientSize.Width - 20, Me.ClientSize.Height - 22 - 20 - 25)

        Dim headerTextBrush As New System.Drawing.SolidBrush(System.Drawing.Color.White)
        Dim headerFont As New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Bold)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit        'so we get ULTRA HIGH QUALITY TEXT DAMMIT!!!
        e.Graphics.TextContrast = 0     'so we get ULTRA HIGH QUALITY TEXT DAMMIT!!!

        'white text
        e.Graphics.DrawString(_Title, headerFont, headerTextBrush, 8, 4)
        headerTextBrush.Dispose()
        headerTextBrush = Nothing
        headerFont.Dispose()
        headerFont = Nothing

        Dim sb As New System.Drawing.SolidBrush(System.Drawing.SystemColors.Control)
        ' The hint is drawn twice, first in the control color one pixel right and down, then in
        ' gray text on top, giving an engraved look.
        e.Graphics.DrawString("Control + C to Copy Dialog Text", Me.Font, sb, 17, cmdOK.Top + 5 + 1)
        sb.Dispose()
        sb = New System.Drawing.SolidBrush(System.Drawing.SystemColors.GrayText)
        e.Graphics.DrawString("Control + C to Copy Dialog Text", Me.Font, sb, 16, cmdOK.Top + 5)
        sb.Dispose()
        sb = Nothing

        ' The Paint handlers run last, so they draw over the dialog.
        MyBase.OnPaint(e)
    End Sub

    Private Sub MessageBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyData = (Keys.Alt Or Keys.F4) Then
            e.Handled = True

        ElseIf e.KeyData = (Keys.Control Or Keys.C) Then
            ' Copies title, message and details separated by blank lines; when the link is shown,
            ' its caption and target follow in parentheses.
            Dim message As New System.Text.StringBuilder
            message.Append(_Title)
            message.Append(vbCrLf)
            message.Append(vbCrLf)
            message.Append(_Message)
            message.Append(vbCrLf)
            message.Append(vbCrLf)
            message.Append(_More)
            If Link.Visible = True Then
                message.Append(vbCrLf)
                message.Append(vbCrLf)
                message.Append(Me.Link.Text)
                message.Append(" (")
                ' This target choice repeats the one in LinkClicked; change both together.
                If _UpdateNotice Then
                    If _Beta Then
                        message.Append(_BetaURL)
                    Else
                        message.Append("http://www.sample-host.example/downloads.aspx")
                    End If
                Else
                    Select Case _Engine.ToLower
                        Case "ruby", "rubyscript"
                            message.Append("http://www.sample-host.example/guide/ow.asp?RubyScript")
                        Case "python"
                            message.Append("http://www.sample-host.example/guide/ow.asp?PythonScript")
                        Case "php", "activephp", "phpscript"
                            message.Append("http://www.sample-host.example/guide/ow.asp?PhpScript")
                        Case "perl", "perlscript"
                            message.Append("http://www.sample-host.example/guide/ow.asp?PerlScript")
                        Case Else
                            message.Append("http://www.sample-host.example/wiki")
                    End Select
                End If
                message.Append(")")
            End If

            System.Windows.Forms.Clipboard.SetDataObject(message.ToString)
            message = Nothing

        ElseIf e.KeyData = Keys.Escape Then
            ' Escape closes without setting DialogResult in this handler.
            Me.Close()
        End If
    End Sub

    Private Sub MessageBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        ' Returns focus to the form after a click, so the form's KeyDown keeps receiving the
        ' shortcuts.
        Me.Focus()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' Cancel sits 10 pixels from the right and 5 from the bottom; with a 400 pixel client
        ' width and 75 pixel buttons, Cancel is at 315, No at 235, OK at 235 (315 for Ok) and Yes
        ' at 155.
        cmdCancel.Location = New System.Drawing.Point(Me.ClientSize.Width - cmdCancel.Width - 10, Me.ClientSize.Height - 5 - cmdCancel.Height)
        cmdNo.Location = New System.Drawing.Point(cmdCancel.Left - cmdCancel.Width - 5, Me.ClientSize.Height - 5 - cmdNo.Height)

        If _MessageStyle = MessageStyle.Ok Then
            cmdOK.Location = cmdCancel.Location
        Else
            cmdOK.Location = cmdNo.Location
        End If

        cmdYes.Location = New System.Drawing.Point(cmdOK.Left - cmdOK.Width - 5, Me.ClientSize.Height - 5 - cmdYes.Height)
        ' YesNo sits one slot further right, as the constructor places it.
        If _MessageStyle = MessageStyle.YesNo Then cmdYes.Location = cmdNo.Location : cmdNo.Location = cmdCancel.Location

        'obtain the height required for dialog  '
        'GDI+ string measurement                '
        Dim res As System.Drawing.SizeF
        Dim g As System.Drawing.Graphics
        g = lblMessage.CreateGraphics
        ' Re-measures at the new width so the label rewraps.
        res = g.MeasureString(lblMessage.Text, lblMessage.Font, Me.ClientSize.Width - 32)
        g.Dispose()
        g = Nothing

        lblMessage.Width = res.Width
        lblMessage.Height = res.Height

        txtMore.Width = Me.ClientSize.Width - 32
        ' Keeps 79 pixels below the details box; a client height of 400 with txtMore.Top at 65
        ' gives h = 256.
        Dim h As Integer = Me.ClientSize.Height - txtMore.Top - 79
        ' The button caption doubles as the expanded flag shared with cmdMore_Click, so changing
        ' the caption text breaks both.
        If cmdMore.Text = "&Less Information" Then
            ' The box only grows beyond 168 pixels; a smaller h leaves its height unchanged.
            If h > 168 Then
                txtMore.Height = h
            End If
            cmdMore.Top = txtMore.Top + txtMore.Height + 5
        End If
        MyBase.OnResize(e)
    End Sub

    ''' <summary>
    ''' Each button sets DialogResult and then closes, so ShowDialog returns that result.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()                      'returns 2
    End Sub

    Private Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        Me.DialogResult = Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes     'returns 6
        Me.Close()
    End Sub

    Private Sub cmdMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMore.Click
        ' Expanding with a 45 pixel label, 23 pixel button and 100 pixel box gives
        ' 20+45+100+23+5+110 = 303; collapsing subtracts 110, back to the 193 from InitDialog.
        If cmdMore.Text = "&More Information" Then
            cmdMore.Text = "&Less Information"

            'bottom border is 100
            'top border is 10
            'msgbox label ends at...120 then message box label begins (20)
            'then more info begins    5, cmdMore is 122 (is height + 5)
            'link label adds height n10)

            Me.Height = 20 + lblMessage.Height + 100 + cmdMore.Height + 5 + (10 + txtMore.Height)

            ' Moves the details button below the box it just revealed.
            cmdMore.Top = txtMore.Top + txtMore.Height + 5
            txtMore.Visible = True

            _MinimizeMoreSize = Me.Size
            ' Only the height of the minimum grows; the width stays at the collapsed minimum.
            _MinimizeMoreSize.Width = _MinimizeNoMoreSize.Width
            Me.MinimumSize = _MinimizeMoreSize
        Else
            ' The minimum is lowered first, since WinForms would clamp the smaller height to the
            ' expanded minimum.
            Me.MinimumSize = _MinimizeNoMoreSize

            cmdMore.Text = "&More Information"
            Me.Height -= (10 + txtMore.Height)
            cmdMore.Top = lblMessage.Top + lblMessage.Height + 10
            txtMore.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Must run after the constructor: rebuilds message and title, resizes through InitDialog, then
    ''' sets the link caption and shows the link.
    ''' </summary>
    Public Sub EngineError(ByVal WidgetName As String, ByVal engine As String)
        ' Stored first, because the link and copy handlers read it later.
        _Engine = engine

        Dim message As New System.Text.StringBuilder
        message.Append(WidgetName)
        message.Append(" could not be loaded.")
        message.Append(vbCrLf)
        message.Append("A script engine for ")
        message.Append(engine)
        message.Append(" has not been installed!")
        message.Append(vbCrLf)
        message.Append(vbCrLf)

        _Message = message.ToString
        _Title = "Widget ScriptEngine Error"

        Me.InitDialog()
        message = Nothing

        ' Lowercasing makes the match case-blind, e.g. "Python" and "python" give the same
        ' caption; unknown names fall to the general guide caption.
        Select Case _Engine.ToLower
            Case "ruby", "rubyscript"
                link.Text = "RubyScript FAQ - READ THIS!"
            Case "python"
                link.Text = "Python FAQ - READ THIS!"
            Case "php", "activephp", "phpscript"
                link.Text = "PHPScript FAQ - READ THIS!"
            Case "perl", "perlscript"
                link.Text = "PerlScript FAQ - READ THIS!"
            Case Else
                link.Text = "Evrevo User Guide"
        End Select

        ' Places the link so its bottom sits 5 pixels below the label's bottom, over the label's
        ' trailing blank lines.
        Me.Link.Top = Me.lblMessage.Top + Me.lblMessage.Height - Me.Link.Height + 5
        Me.Link.Visible = True
    End Sub

    ''' <summary>
    ''' Beta adds beta wording to the message; url is opened only when Beta is true, otherwise a
    ''' fixed download page is used.
    ''' </summary>
    Public Sub UpdateNotice(ByVal ver As String, ByVal url As String, Optional ByVal Beta As Boolean = False)
        _UpdateNotice = True
        _Beta = Beta
        _BetaURL = url

        Link.Text = "Click here to download!"

        Dim message As New System.Text.StringBuilder
        message.Append("A new ")
        If Beta Then
            message.Append("BETA ")
        End If
        message.Append("version of Evrevo is available!")
        message.Append(vbCrLf)
        message.Append(vbCrLf)
        If Beta Then
            message.Append("Beta ")
        End If
        message.Append("Version ")
        message.Append(ver)
        message.Append(vbCrLf)
        message.Append(vbCrLf)

        _Message = message.ToString
        _Title = "New Evrevo Version"
        message = Nothing

        ' Resizes for the new message before the link is placed against the label.
        Me.InitDialog()

        'determine how where link label will be displayed '
        Me.Link.Top = Me.lblMessage.Top + Me.lblMessage.Height - Me.Link.Height + 5

        'make link label visible (uneditable by user)     '
        Me.Link.Visible = True
    End Sub

    Private Sub LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ' Wired once in the constructor; only a Win32Exception from starting the target is caught
        ' and reported.
        Try
            Dim p As New System.Diagnostics.ProcessStartInfo
            ' Shell execute hands the address to the system's default handler instead of running
            ' it as a program.
            p.UseShellExecute = True
            If _UpdateNotice Then
                If _Beta Then
                    p.FileName = _BetaURL
                Else
                    p.FileName = "http://www.sample-host.example/downloads.aspx"
                End If
            Else
                Select Case _Engine.ToLower
                    Case "ruby", "rubyscript"
                        p.FileName = "http://www.sample-host.example/guide/ow.asp?RubyScript"
                    Case "python"
                        p.FileName = "http://www.sample-host.example/guide/ow.asp?PythonScript"
                    Case "php", "activephp", "phpscript"
                        p.FileName = "http://www.sample-host.example/guide/ow.asp?PhpScript"
                    Case "perl", "perlscript"
                        p.FileName = "http://www.sample-host.example/guide/ow.asp?PerlScript"
                    Case Else
                        p.FileName = "http://www.sample-host.example/wiki"
                End Select
            End If
            System.Diagnostics.Process.Start(p)
        Catch ex As System.ComponentModel.Win32Exception
            MsgBox("There was an error launching the Evrevo homepage.")
        End Try
    End Sub
End Class
