''' <summary>
''' Hosts a dockable tab with a read-only, timestamped and colored log, plus an optional bottom
''' strip for two script boxes, Eval and Exec. Each box is a one-line read-only preview that opens
''' into a hidden multiline editor, next to an owner-drawn button. The constructor builds the
''' controls and Resize keeps them pinned near the bottom edge. OnPaint draws the separator line and
''' the preview frames. Each button gets three pre-rendered bitmaps, drawn with visual-style or
''' plain GDI lines, and the mouse handlers swap between them. A click sends the full editor text to
''' MainForm.Eval on the DebugConsole that holds the dock panel, with True as an extra argument for
''' Exec.
''' </summary>
Public Class DebugTab

    ''' <summary>
    ''' Log control, created in the constructor and sized to leave a 30-pixel band at the bottom for
    ''' the Eval/Exec strip.
    ''' </summary>
    Private _TextArea As RichTextBox
    ''' <summary>
    ''' The preview boxes, editors and picture-box buttons are created only when ShowEval is True;
    ''' Resize and OnPaint test for Nothing before touching them.
    ''' </summary>
    Private _EvalSmall As TextBox
    Private _Eval As TextBox
    Private _ExecSmall As TextBox
    Private _Exec As TextBox
    Private lblEval As Label
    Private picEval As PictureBox
    Private picExec As PictureBox
    ''' <summary>
    ''' Dark and light pens used by OnPaint for the etched separator line and the frames around the
    ''' previews.
    ''' </summary>
    Private _Pen As System.Drawing.Pen
    Private _LightPen As System.Drawing.Pen
    ''' <summary>
    ''' Starts False and is shared by both previews: the first click or key on either preview only
    ''' sets it, and only later events open an editor.
    ''' </summary>
    Private _LargeEvalOk As Boolean
    ''' <summary>
    ''' Hover image (_EvalImage), pressed image and resting image (the BW field), composited once by
    ''' SetupEvalButton; the Exec fields mirror these for SetupExecButton.
    ''' </summary>
    Private _EvalImage As Image
    Private _EvalImagePressed As Image
    Private _EvalImageBW As Image
    Private _ExecImage As Image
    Private _ExecImagePressed As Image
    Private _ExecImageBW As Image
    ''' <summary>
    ''' Passed unchanged to MainForm.Eval with every Eval and Exec request.
    ''' </summary>
    Private _ScriptFilename As String

    ''' <summary>
    ''' Of these uxtheme declarations, only OpenThemeData, CloseThemeData, the six-argument
    ''' DrawThemeBackground and GetThemeBackgroundContentRect are called, all from
    ''' DrawToolbarButton.
    ''' </summary>
    Private Declare Unicode Function OpenThemeData Lib "uxtheme.dll" Alias "OpenThemeData" (ByVal hWnd As IntPtr, ByVal pszClassList As String) As IntPtr
    Private Declare Unicode Function CloseThemeData Lib "uxtheme.dll" (ByVal hTheme As IntPtr) As Integer
    Private Declare Unicode Function DrawThemeBackground Lib "uxtheme.dll" (ByVal hTheme As IntPtr, _
                  ByVal hDC As IntPtr, ByVal iPartId As Integer, _
                  ByVal iStateId As Integer, _
                  ByRef pRect As RECT, _
                  ByRef pClipRect As RECT) As Integer
    Private Declare Unicode Function DrawThemeParentBackground Lib "uxtheme.dll" (ByVal hTheme As IntPtr, _
                  ByVal hDC As IntPtr, _
                  ByRef prc As RECT) As Integer
    Private Declare Unicode Function GetThemeBackgroundContentRect Lib "uxtheme.dll" (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pBoundingRect As RECT, ByRef pContentRect As RECT) As Integer
    Private Declare Unicode Function DrawThemeText Lib "uxtheme.dll" (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByVal pszText As String, ByVal iCharCount As Integer, ByVal dwTextFlag As Integer, ByVal dwTextFlags2 As Integer, ByRef pRect As RECT) As Integer
    Private Declare Unicode Function DrawThemeIcon Lib "uxtheme.dll" (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pRect As RECT, ByVal hIml As IntPtr, ByVal iImageIndex As Integer) As Integer
    Private Declare Unicode Function GetThemePartSize Lib "uxtheme.dll" (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pRect As RECT, ByVal iSize As Integer, ByRef pSz As SIZEAPI) As Integer
    Private Declare Unicode Function GetThemeTextExtent Lib "uxtheme.dll" (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByVal pszText As String, ByVal iCharCount As Integer, ByVal dwTextFlags As Integer, ByRef pBoundingRect As RECT, ByRef pExtentRect As RECT) As Integer
    ''' <summary>
    ''' A second DrawThemeBackground overload; VB picks between the two by argument count, so the
    ''' six-argument calls bind to the earlier declaration.
    ''' </summary>
    Private Declare Unicode Function DrawThemeBackground Lib "uxtheme.dll" (ByVal hTheme As IntPtr, ByVal hDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pDestRect As RECT, ByVal uEdge As Integer, ByVal uFlags As Integer, ByRef pContentRect As RECT) As Integer
    Private Declare Function SelectObject Lib "gdi32" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr

    Private Structure SIZEAPI
        Public cx As Integer
        Public cy As Integer

        Public Overrides Function ToString() As String
            Return String.Format("{0} x {1}", cx, cy)
        End Function
    End Structure

    ''' <summary>
    ''' Field order matches the Win32 RECT layout; it is passed ByRef, so the native calls receive a
    ''' pointer they can read and fill.
    ''' </summary>
    Private Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer

        Public Overrides Function ToString() As String
            Return String.Format("({0},{1})-({2},{3})", left, top, right, bottom)
        End Function
    End Structure

    ''' <summary>
    ''' Class names for OpenThemeData; only the toolbar class is used, with the TP_ and TS_ part and
    ''' state IDs below.
    ''' </summary>
    Const UXTHEMEBUTTONCLASS As String = "Button"
    Const UXTHEMETOOLBARCLASS As String = "Toolbar"

    Private Const TS_NORMAL As Integer = 1
    Private Const TS_HOT As Integer = 2
    Private Const TS_PRESSED As Integer = 3
    Private Const TS_DISABLED As Integer = 4
    Private Const TP_BUTTON As Integer = 1
    Private Const TS_HOTCHECKED As Integer = 6

    Public Sub New(ByRef ParentDock As WeifenLuo.WinFormsUI.DockPanel, ByVal Heading As String, ByVal ScriptFilename As String, ByVal ShowEval As Boolean)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = Heading
        ' The tab is shown in the dock panel before the layout below reads ClientSize.
        Me.Show(ParentDock)
        _ScriptFilename = ScriptFilename

        _TextArea = New System.Windows.Forms.RichTextBox
        ' Leaves 4-pixel margins on the sides and top and a bottom band. With a 400x300 client the
        ' log is 392x270 at (4,4), so it ends at y=274, the same row where OnPaint draws the
        ' separator.
        _TextArea.Size = New Size(Me.ClientSize.Width - 8, Me.ClientSize.Height - 30)
        _TextArea.Location = New Point(4, 4)
        _TextArea.ScrollBars = RichTextBoxScrollBars.Vertical
        _TextArea.BorderStyle = BorderStyle.None
        _TextArea.HideSelection = True
        _TextArea.ReadOnly = True
        ' Gives the log the context menu whose Select All, Clear, Copy and Save items are handled
        ' by the _Context*_Click handlers.
        _TextArea.ContextMenu = _ContextMenu

        Me.CloseButton = False
        Me.AllowRedocking = False

        If ShowEval Then

            _EvalSmall = New System.Windows.Forms.TextBox()
            _Eval = New System.Windows.Forms.TextBox()
            _ExecSmall = New System.Windows.Forms.TextBox()
            _Exec = New System.Windows.Forms.TextBox()
            picEval = New PictureBox()
            picExec = New PictureBox()

            _EvalSmall.BorderStyle = BorderStyle.None
            ' Initial placement is flush with the bottom edge; Resize later moves it 4 pixels
            ' higher.
            _EvalSmall.Location = New Point(10, Me.ClientSize.Height - _EvalSmall.Height)
            _EvalSmall.Size = New Size(150, 12)
            _EvalSmall.ReadOnly = True
            _EvalSmall.BackColor = SystemColors.Window

            ' The button sits 5 pixels right of the preview and 2 pixels above its top. Its width
            ' grows later when SetupEvalButton adds room for the caption.
            picEval.Location = New Point(_EvalSmall.Left + _EvalSmall.Width + 5, _EvalSmall.Top - 2)
            picEval.Size = New Size(20, 20)

            _Eval.Multiline = True
            _Eval.BorderStyle = BorderStyle.Fixed3D
            _Eval.ScrollBars = ScrollBars.Vertical
            _Eval.Visible = False
            ' The editor width comes from the log width once, at construction; Resize moves the
            ' editor but never resizes it. With a 392-pixel log the editor is 322 wide and 150
            ' tall.
            _Eval.Size = New Size(_TextArea.Width - 70, 150)
            ' Left edge lines up with the preview and bottom with the client bottom, so the
            ' 150-pixel editor opens upward over the log.
            _Eval.Location = New Point(_EvalSmall.Left - 1, Me.ClientSize.Height - _Eval.Height)
            _Eval.Font = New Font("Courier New", _Eval.Font.Size)

            _ExecSmall.BorderStyle = BorderStyle.None
            ' The Exec preview uses a fixed x of 250, not a position relative to the Eval
            ' controls.
            _ExecSmall.Location = New Point(250, Me.ClientSize.Height - _ExecSmall.Height)
            _ExecSmall.Size = New Size(150, 12)
            _ExecSmall.ReadOnly = True
            _ExecSmall.BackColor = SystemColors.Window

            picExec.Location = New Point(_ExecSmall.Left + _ExecSmall.Width + 5, _ExecSmall.Top - 2)
            picExec.Size = New Size(20, 20)

            _Exec.Multiline = True
            _Exec.BorderStyle = BorderStyle.Fixed3D
            _Exec.ScrollBars = ScrollBars.Vertical
            _Exec.Visible = False
            _Exec.Size = New Size(_TextArea.Width - 70, 150)
            ' The right edge of the Exec editor is set 5 pixels in from the client's right edge,
            ' here and again on each Resize.
            _Exec.Location = New Point(Me.ClientSize.Width - 5 - _Exec.Width, Me.ClientSize.Height - _Exec.Height)
            _Exec.Font = New Font("Courier New", _Exec.Font.Size)

            ' Controls added earlier sit in front in the z-order, so the editors, buttons and
            ' previews overlay the log, which is added last.
            Me.Controls.Add(_Eval)
            Me.Controls.Add(_Exec)
            Me.Controls.Add(picEval)
            Me.Controls.Add(picExec)

            Me.Controls.Add(_EvalSmall)
            Me.Controls.Add(_ExecSmall)

            ' The Eval preview opens its editor on Click or on any KeyDown; the Exec preview has
            ' only a Click handler.
            AddHandler _EvalSmall.Click, AddressOf EvalGotFocus
            AddHandler _EvalSmall.KeyDown, AddressOf EvalSmall_KeyDown
            AddHandler _Eval.LostFocus, AddressOf EvalLostFocus
            AddHandler _Eval.KeyDown, AddressOf Eval_KeyDown

            AddHandler _ExecSmall.Click, AddressOf ExecGotFocus
            AddHandler _Exec.LostFocus, AddressOf ExecLostFocus
            AddHandler _Exec.KeyDown, AddressOf Exec_KeyDown

            AddHandler picEval.Click, AddressOf EvalButtonClick
            AddHandler picEval.MouseLeave, AddressOf EvalButton_MouseLeave
            AddHandler picEval.MouseEnter, AddressOf EvalButton_MouseEnter
            AddHandler picEval.MouseDown, AddressOf EvalButton_MouseDown
            AddHandler picEval.MouseUp, AddressOf EvalButton_MouseUp

            AddHandler picExec.Click, AddressOf ExecButtonClick
            AddHandler picExec.MouseLeave, AddressOf ExecButton_MouseLeave
            AddHandler picExec.MouseEnter, AddressOf ExecButton_MouseEnter
            AddHandler picExec.MouseDown, AddressOf ExecButton_MouseDown
            AddHandler picExec.MouseUp, AddressOf ExecButton_MouseUp

            ' Must run after the picture boxes have their 20x20 size, because the setup widens
            ' them by the measured caption width and renders bitmaps at the final size.
            SetupEvalButton()
            SetupExecButton()
        End If

        _TextArea.TabIndex = 0
        Me.Controls.Add(_TextArea)

        AddHandler Me.Click, AddressOf DebugTab_Click

        ' OnPaint uses these pens, so they must exist before the first paint after construction.
        _Pen = New System.Drawing.Pen(SystemColors.ControlDark)
        _LightPen = New System.Drawing.Pen(SystemColors.ControlLightLight)

        _TextArea.Focus()

    End Sub

    ''' <summary>
    ''' Hides only the Eval preview and button, not the editor. It relies on the tab having been
    ''' built with ShowEval True, since these fields are set only then.
    ''' </summary>
    Public Sub HideEval()

        _EvalSmall.Visible = False
        picEval.Visible = False

    End Sub

    Private Sub DebugTab_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Guarded because Resize can be raised before the constructor has created the log control.
        If Not _TextArea Is Nothing Then
            _TextArea.Size = New Size(Me.ClientSize.Width - 8, Me.ClientSize.Height - 30)
        End If

        ' Forces OnPaint to redraw the separator and frames, whose positions depend on the client
        ' height.
        Invalidate()

        If Not _Eval Is Nothing Then
            ' All strip controls sit 4 pixels above the bottom edge here, unlike their first
            ' placement in the constructor.
            _EvalSmall.Location = New Point(10, Me.ClientSize.Height - _EvalSmall.Height - 4)
            picEval.Location = New Point(_EvalSmall.Left + _EvalSmall.Width + 5, _EvalSmall.Top - 4)
            _Eval.Location = New Point(_EvalSmall.Left - 1, Me.ClientSize.Height - _Eval.Height - 4)

            _ExecSmall.Location = New Point(250, Me.ClientSize.Height - _ExecSmall.Height - 4)
            picExec.Location = New Point(_ExecSmall.Left + _ExecSmall.Width + 5, _ExecSmall.Top - 4)
            ' Keeps the Exec editor's right edge 5 pixels from the client edge. With a 400-wide
            ' client and a 322-wide editor, x is 400-5-322 = 73.
            _Exec.Location = New Point(Me.ClientSize.Width - 5 - _Exec.Width, Me.ClientSize.Height - _Exec.Height - 4)
        End If
    End Sub

    ''' <summary>
    ''' Loads the same icon three times. Each copy is drawn into a new composite and then disposed
    ''' and replaced by that composite, so each icon must be drawn before its Dispose.
    ''' </summary>
    Private Sub SetupEvalButton()

        _EvalImageBW = GetResource("Icon.Compile.png")
        _EvalImage = GetResource("Icon.Compile.png")
        _EvalImagePressed = GetResource("Icon.Compile.png")

        Dim g As Graphics = picEval.CreateGraphics()
        Dim sb As New SolidBrush(picEval.ForeColor)
        ' The caption is measured with a temporary control Graphics. The Single width is added to
        ' the Integer width, so a 20-pixel box with a 30.4-pixel caption becomes 50 pixels wide.
        Dim sizef As SizeF = g.MeasureString(" Eval", picEval.Font)

        g.Dispose()
        g = Nothing

        picEval.Width += sizef.Width

        ' Hover image: the hot toolbar-button background, the icon scaled to 16x16 at (2,2), and
        ' the caption starting at x=16.
        Dim i As New Bitmap(picEval.Width, picEval.Height)
        g = Graphics.FromImage(i)
        DrawToolbarButton(g, False, True, picEval.Size)
        g.DrawImage(_EvalImage, 2, 2, 16, 16)
        g.DrawString(" Eval", Me.picEval.Font, sb, 16, 3)
        g.Dispose()
        g = Nothing
        _EvalImage.Dispose()
        _EvalImage = Nothing
        _EvalImage = New Bitmap(i)
        i.Dispose()
        i = Nothing

        ' Pressed image: the pressed background, with the icon at its native size rather than
        ' scaled to 16x16.
        i = New Bitmap(picEval.Width, picEval.Height)
        g = Graphics.FromImage(i)
        DrawToolbarButton(g, True, False, picEval.Size)
        g.DrawImage(_EvalImagePressed, 2, 2, _EvalImagePressed.Width, _EvalImagePressed.Height)
        g.DrawString(" Eval", Me.picEval.Font, sb, 16, 3)
        g.Dispose()
        g = Nothing
        _EvalImagePressed.Dispose()
        _EvalImagePressed = Nothing
        _EvalImagePressed = New Bitmap(i)
        i.Dispose()
        i = Nothing

        ' Resting image: no button background. The icon is at native size, and a Control-colored
        ' rectangle is filled behind the caption before the text is drawn. This image is shown at
        ' start and after MouseLeave.
        i = New Bitmap(picEval.Width, picEval.Height)
        g = Graphics.FromImage(i)
        Dim bg As New SolidBrush(SystemColors.Control)

        g.DrawImage(_EvalImageBW, 2, 2, _EvalImageBW.Width, _EvalImageBW.Height)
        g.FillRectangle(bg, New RectangleF(16 + 2, 3, sizef.Width, sizef.Height))

        g.DrawString(" Eval", Me.picEval.Font, sb, 16, 3)
        bg.Dispose()
        bg = Nothing
        g.Dispose()
        g = Nothing
        _EvalImageBW.Dispose()
        _EvalImageBW = Nothing

        ' The composite is copied into a new Bitmap, and the drawing surface is disposed right
        ' after.
        _EvalImageBW = New Bitmap(i)
        picEval.Image = _EvalImageBW
        i.Dispose()
        i = Nothing
        sb.Dispose()
        sb = Nothing

    End Sub

    ''' <summary>
    ''' Same three-image composition as SetupEvalButton, with the " Exec" caption on picExec and the
    ''' Exec image fields.
    ''' </summary>
    Private Sub SetupExecButton()

        _ExecImageBW = GetResource("Icon.Compile.png")
        _ExecImage = GetResource("Icon.Compile.png")
        _ExecImagePressed = GetResource("Icon.Compile.png")

        Dim g As Graphics = picExec.CreateGraphics()
        Dim sb As New SolidBrush(picExec.ForeColor)
        Dim sizef As SizeF = g.MeasureString(" Exec", picExec.Font)

        g.Dispose()
        g = Nothing

        picExec.Width += sizef.Width

        Dim i As New Bitmap(picExec.Width, picExec.Height)
        g = Graphics.FromImage(i)
        DrawToolbarButton(g, False, True, picExec.Size)
        g.DrawImage(_ExecImage, 2, 2, 16, 16)
        g.DrawString(" Exec", Me.picExec.Font, sb, 16, 3)
        g.Dispose()
        g = Nothing
        _ExecImage.Dispose()
        _ExecImage = Nothing
        _ExecImage = New Bitmap(i)
        i.Dispose()
        i = Nothing

        i = New Bitmap(picExec.Width, picExec.Height)
        g = Graphics.FromImage(i)
        DrawToolbarButton(g, True, False, picExec.Size)
        g.DrawImage(_ExecImagePressed, 2, 2, _ExecImagePressed.Width, _ExecImagePressed.Height)
        g.DrawString(" Exec", Me.picExec.Font, sb, 16, 3)
        g.Dispose()
        g = Nothing
        _ExecImagePressed.Dispose()
        _ExecImagePressed = Nothing
        _ExecImagePressed = New Bitmap(i)
        i.Dispose()
        i = Nothing

        i = New Bitmap(picExec.Width, picExec.Height)
        g = Graphics.FromImage(i)
        Dim bg As New SolidBrush(SystemColors.Control)
        g.DrawImage(_ExecImageBW, 2, 2, _ExecImageBW.Width, _ExecImageBW.Height)
        g.FillRectangle(bg, New RectangleF(16 + 2, 3, sizef.Width, sizef.Height))
        g.DrawString(" Exec", Me.picExec.Font, sb, 16, 3)
        bg.Dispose()
        bg = Nothing
        g.Dispose()
        g = Nothing
        _ExecImageBW.Dispose()
        _ExecImageBW = Nothing
        _ExecImageBW = New Bitmap(i)
        picExec.Image = _ExecImageBW
        i.Dispose()
        i = Nothing
        sb.Dispose()
        sb = Nothing

    End Sub

    ''' <summary>
    ''' Reads the embedded resource named "Carbon." plus FileName from the calling assembly. It
    ''' returns Nothing when the stream is missing or any exception occurs, because the function
    ''' ends without a Return in those cases.
    ''' </summary>
    Private Function GetResource(ByVal FileName As String) As Image
        Try
            Dim assembly As Reflection.Assembly = Reflection.Assembly.GetCallingAssembly()
            Dim manifest As String = "Carbon"
            Dim s As System.IO.Stream

            manifest = manifest.Replace(" ", "_")

            s = assembly.GetManifestResourceStream(manifest + "." + FileName)

            If s IsNot Nothing Then
                Return New Bitmap(s)
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Draws only the button background; the callers add the icon and caption afterwards. Pressed
    ''' takes priority over Hover.
    ''' </summary>
    Private Sub DrawToolbarButton(ByRef g As Graphics, ByVal Pressed As Boolean, ByVal Hover As Boolean, ByVal s As Size)

        If ShowShadow() Then

            ' If no theme data can be opened, nothing is drawn at all. The GDI fallback is used
            ' only when ShowShadow returns False.
            Dim hTheme As IntPtr = OpenThemeData(Me.Handle, UXTHEMETOOLBARCLASS)
            If Not hTheme.Equals(IntPtr.Zero) Then

                ' GetHdc locks the Graphics, so ReleaseHdc must run before the caller draws the
                ' icon and text through g again.
                Dim hDC As IntPtr = g.GetHdc()
                Dim rect1 As New RECT()
                Dim rect2 As New RECT()

                ' The drawing rectangle covers the whole button, from (0,0) to the given width and
                ' height.
                rect2.right = s.Width
                rect2.bottom = s.Height

                If Pressed Then
                    DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_PRESSED, rect2, rect2)
                Else
                    If Hover Then
                        DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_HOT, rect2, rect2)
                    Else
                        DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_NORMAL, rect2, rect2)
                    End If
                End If
                GetThemeBackgroundContentRect(hTheme, hDC, TP_BUTTON, TS_NORMAL, rect2, rect1)

                g.ReleaseHdc(hDC)
                CloseThemeData(hTheme)
            End If
        Else

            ' Plain GDI look: a ControlDark frame with ControlLightLight highlights.
            Dim ControlDark As New System.Drawing.Pen(SystemColors.ControlDark)
            Dim ControlLightLight As New System.Drawing.Pen(SystemColors.ControlLightLight)
            Dim ControlDarkDark As New System.Drawing.Pen(SystemColors.ControlDarkDark)

            If Pressed = True Then
                g.DrawRectangle(ControlDark, New Rectangle(0, 0, s.Width - 1, s.Height - 1))
                ' Pressed adds highlights on the inner right and bottom edges. The vertical one
                ' ends at a fixed y of 18, which equals s.Height-2 for the 20-pixel-high buttons
                ' used here.
                g.DrawLine(ControlLightLight, s.Width - 2, 1, s.Width - 2, 18)
                g.DrawLine(ControlLightLight, 2, s.Height - 2, s.Width - 2, s.Height - 2)
            Else
                g.DrawRectangle(ControlDark, New Rectangle(0, 0, s.Width - 1, s.Height - 1))
                ' Not pressed adds highlights on the inner left and top edges, which gives a
                ' raised look.
                g.DrawLine(ControlLightLight, 1, 1, 1, s.Height - 2)
                g.DrawLine(ControlLightLight, 1, 1, s.Width - 2, 1)
            End If

            ControlDark.Dispose()
            ControlLightLight.Dispose()
            ControlDarkDark.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Does nothing when the editor is empty. Otherwise it refreshes the preview and sends the full
    ''' editor text, not the truncated preview.
    ''' </summary>
    Private Sub EvalButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _Eval.Text.Length > 0 Then

            ' Preview text is at most 50 characters plus "..", with CRLF pairs turned into spaces
            ' after truncation. A 120-character script gives a 52-character preview, and "a" CRLF
            ' "b" gives "a b..".
            If _Eval.Text.Length > 50 Then
                _EvalSmall.Text = _Eval.Text.Substring(0, 50)
            Else
                _EvalSmall.Text = _Eval.Text
            End If

            _EvalSmall.Text &= ".."
            _EvalSmall.Text = _EvalSmall.Text.Replace(vbCrLf, " ")

            ' CType throws if the dock panel's parent is not a DebugConsole.
            CType(Me.DockPanel.Parent, DebugConsole).MainForm.Eval(_Eval.Text, _ScriptFilename)

        End If
    End Sub


    ''' <summary>
    ''' Same as EvalButtonClick, except it reads the Exec editor, updates the Exec preview and
    ''' passes True as the third argument to MainForm.Eval.
    ''' </summary>
    Private Sub ExecButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _Exec.Text.Length > 0 Then

            If _Exec.Text.Length > 50 Then
                _ExecSmall.Text = _Exec.Text.Substring(0, 50)
            Else
                _ExecSmall.Text = _Exec.Text
            End If

            _ExecSmall.Text &= ".."
            _ExecSmall.Text = _ExecSmall.Text.Replace(vbCrLf, " ")

            CType(Me.DockPanel.Parent, DebugConsole).MainForm.Eval(_Exec.Text, _ScriptFilename, True)

        End If

    End Sub

    ''' <summary>
    ''' Handles Click on the Eval preview. After the shared flag is set, each click shows the editor
    ''' over the log and moves focus into it.
    ''' </summary>
    Private Sub EvalGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If _LargeEvalOk Then
            _Eval.Visible = True
            _Eval.Focus()
        Else
            _LargeEvalOk = True
        End If

    End Sub

    ''' <summary>
    ''' Escape closes the editor without clearing it and refreshes the preview using the same
    ''' 50-character rule; other keys pass through.
    ''' </summary>
    Private Sub Eval_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then


            _Eval.Visible = False

            If _Eval.Text.Length > 0 Then

                If _Eval.Text.Length > 50 Then
                    _EvalSmall.Text = _Eval.Text.Substring(0, 50)
                Else
                    _EvalSmall.Text = _Eval.Text
                End If

                _EvalSmall.Text &= ".."
                _EvalSmall.Text = _EvalSmall.Text.Replace(vbCrLf, " ")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Exec counterpart of Eval_KeyDown: Escape hides the editor and rebuilds the Exec preview
    ''' from its text.
    ''' </summary>
    Private Sub Exec_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            _Exec.Visible = False

            If _Exec.Text.Length > 0 Then

                If _Exec.Text.Length > 50 Then
                    _ExecSmall.Text = _Exec.Text.Substring(0, 50)
                Else
                    _ExecSmall.Text = _Exec.Text
                End If

                _ExecSmall.Text &= ".."
                _ExecSmall.Text = _ExecSmall.Text.Replace(vbCrLf, " ")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any key on the Eval preview, including navigation keys, acts like a click; the first one
    ''' only sets the shared flag.
    ''' </summary>
    Private Sub EvalSmall_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If _LargeEvalOk Then
            _Eval.Visible = True
            _Eval.Focus()
        Else
            _LargeEvalOk = True
        End If
    End Sub

    ''' <summary>
    ''' Leaving the Exec editor hides it and keeps its text. The preview is rebuilt only when the
    ''' text is non-empty, so clearing the editor leaves the old preview in place.
    ''' </summary>
    Private Sub ExecLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        _Exec.Visible = False

        If _Exec.Text.Length > 0 Then

            If _Exec.Text.Length > 50 Then
                _ExecSmall.Text = _Exec.Text.Substring(0, 50)
            Else
                _ExecSmall.Text = _Exec.Text
            End If

            _ExecSmall.Text &= ".."
            _ExecSmall.Text = _ExecSmall.Text.Replace(vbCrLf, " ")
        End If
    End Sub

    ''' <summary>
    ''' The Exec preview's Click handler; it uses the same shared flag as the Eval preview.
    ''' </summary>
    Private Sub ExecGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If _LargeEvalOk Then
            _Exec.Visible = True
            _Exec.Focus()
        Else
            _LargeEvalOk = True
        End If

    End Sub

    ''' <summary>
    ''' Leaving the Eval editor hides it and refreshes the preview, as the Exec version does.
    ''' </summary>
    Private Sub EvalLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        _Eval.Visible = False

        If _Eval.Text.Length > 0 Then

            If _Eval.Text.Length > 50 Then
                _EvalSmall.Text = _Eval.Text.Substring(0, 50)
            Else
                _EvalSmall.Text = _Eval.Text
            End If

            _EvalSmall.Text &= ".."
            _EvalSmall.Text = _EvalSmall.Text.Replace(vbCrLf, " ")
        End If

    End Sub

    ''' <summary>
    ''' sender is the tab itself. Focus is called late-bound on an Object.
    ''' </summary>
    Private Sub DebugTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        sender.Focus()
    End Sub

    ''' <summary>
    ''' An empty color string means the default text color. Otherwise the string goes through
    ''' ColorTranslator.FromHtml, which accepts forms such as "#RRGGBB" or a named color.
    ''' </summary>
    Public Sub Add(ByVal Text As String, Optional ByVal TextColor As String = "")
        Dim c As Color
        If TextColor = String.Empty Then
            c = SystemColors.ControlText
        Else
            c = System.Drawing.ColorTranslator.FromHtml(TextColor)
        End If

        Add(Text, c)
    End Sub

    ''' <summary>
    ''' Each entry is a gray "[timestamp] " prefix, the message in color c, and a CRLF.
    ''' SelectionColor is set before each append, so the appended text takes that color. Date.Now is
    ''' turned into text in the current culture's format.
    ''' </summary>
    Public Sub Add(ByVal Text As String, ByVal c As Color)
        _TextArea.SelectionColor = SystemColors.GrayText
        _TextArea.AppendText("[")
        _TextArea.AppendText(Date.Now)
        _TextArea.AppendText("] ")
        _TextArea.SelectionColor = c

        _TextArea.AppendText(Text)
        _TextArea.AppendText(vbCrLf)
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' Two adjacent lines, dark then light, form an etched separator 26 pixels above the
        ' bottom, matching the log's bottom edge.
        e.Graphics.DrawLine(_Pen, 0, Me.ClientSize.Height - 26, Me.ClientSize.Width, Me.ClientSize.Height - 26)
        e.Graphics.DrawLine(_LightPen, 0, Me.ClientSize.Height - 25, Me.ClientSize.Width, Me.ClientSize.Height - 25)

        If Not _Eval Is Nothing Then
            ' Frames the borderless preview 1 pixel outside its bounds. DrawRectangle covers
            ' width+1 pixels, so the right edge lands just past the preview.
            e.Graphics.DrawRectangle(_Pen, New Rectangle(_EvalSmall.Left - 1, _EvalSmall.Top - 1, _EvalSmall.Width + 1, _EvalSmall.Height + 1))
        End If

        If Not _Exec Is Nothing Then
            e.Graphics.DrawRectangle(_Pen, New Rectangle(_ExecSmall.Left - 1, _ExecSmall.Top - 1, _ExecSmall.Width + 1, _ExecSmall.Height + 1))
        End If
    End Sub

    ''' <summary>
    ''' Button image cycle: resting on leave, hover on enter, pressed on mouse down, hover again on
    ''' mouse up, since the pointer is still over the button.
    ''' </summary>
    Private Sub EvalButton_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        picEval.Image = _EvalImageBW
    End Sub

    Private Sub EvalButton_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        picEval.Image = _EvalImage
    End Sub

    Private Sub EvalButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        picEval.Image = _EvalImagePressed
    End Sub

    Private Sub EvalButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        picEval.Image = _EvalImage
    End Sub

    ''' <summary>
    ''' The Exec button uses the same cycle through its own three images.
    ''' </summary>
    Private Sub ExecButton_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        picExec.Image = _ExecImageBW
    End Sub

    Private Sub ExecButton_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        picExec.Image = _ExecImage
    End Sub

    Private Sub ExecButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        picExec.Image = _ExecImagePressed
    End Sub

    Private Sub ExecButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        picExec.Image = _ExecImage
    End Sub

    ''' <summary>
    ''' Returns False only for Windows NT 5.0. In that case DrawToolbarButton uses the plain GDI
    ''' lines instead of the visual-style background.
    ''' </summary>
    Friend Function ShowShadow() As Boolean

        ' remove shadow effects on 2K
        Dim osv As OperatingSystem = Environment.OSVersion
        Dim os As String

        Select Case osv.Platform
            Case PlatformID.Win32NT
                Select Case osv.Version.Major
                    Case 5
                        If osv.Version.Minor = 0 Then
                            os = "Windows 2000"
                            Return False
                        End If
                End Select
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Select All applies to the log only.
    ''' </summary>
    Private Sub _ContextAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ContextAll.Click
        _TextArea.SelectAll()
    End Sub

    ''' <summary>
    ''' Clears the whole log, including every timestamp and color.
    ''' </summary>
    Private Sub _ContextClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ContextClear.Click
        _TextArea.Text = String.Empty
    End Sub

    Private Sub _ContextCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ContextCopy.Click
        _TextArea.Copy()
    End Sub

    ''' <summary>
    ''' Saves .Text, so the colors are lost. An existing file is overwritten, and any write error
    ''' shows a message box instead of propagating.
    ''' </summary>
    Private Sub _ContextSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ContextSave.Click
        Dim d As New System.Windows.Forms.SaveFileDialog

        d.AddExtension = True
        d.Filter = "Debug File (*.debug)|*.debug"
        d.Title = "Save Debug Buffer..."

        If d.ShowDialog = DialogResult.OK Then

            Try
                Using writer As New System.IO.StreamWriter(d.FileName)
                    writer.Write(_TextArea.Text)
                    writer.Close()
                End Using
            Catch ex As Exception
                MsgBox("There was an error saving the debug buffer to file.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Evrevo Debug Console")
            End Try
        End If

        d.Dispose()
        d = Nothing

    End Sub

    ''' <summary>
    ''' Focuses the tab and then the Eval preview if it exists, not the log control. Focusing the
    ''' preview does not open the editor, because expansion is tied to Click and KeyDown.
    ''' </summary>
    Public Sub FocusTextArea()
        Me.Focus()
        If Not _EvalSmall Is Nothing Then _EvalSmall.Focus()
    End Sub

End Class
