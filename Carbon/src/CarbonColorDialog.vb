' A color picker form that keeps one actual color in sync across three hue, saturation and value
' sliders with their text boxes, a color bar, two gradient bars, a hex text box and a
' toolbar-style button that opens the standard color dialog. The starting color is stored by the
' Color property and only applied in the Load handler, so it must be set before the form is shown.
' HSV components travel as 0–255 integers, and the sliders work in 0–1, so each handler rescales
' between the two. Boolean flags are cleared around programmatic slider and text updates so that
' handlers which feed each other do not overwrite the color or the typed text. Closing always
' reports OK, and callers read the result back through Color.
Option Explicit On 
Option Strict On

Partial Public Class CarbonColorDialog
    Inherits System.Windows.Forms.Form

    Private Declare Function SelectObject Lib "gdi32" ( _
    ByVal hDC As IntPtr, _
    ByVal hObject As IntPtr) As IntPtr

    ''' <summary>
    ''' The uxtheme imports are used by DrawToolbarButton to paint the button through the active
    ''' visual style. A handle from OpenThemeData must be released with CloseThemeData.
    ''' </summary>
    Private Declare Unicode Function OpenThemeData Lib "uxtheme.dll" ( _
    ByVal hWnd As IntPtr, _
    ByVal pszClassList As String) As IntPtr

    Private Declare Unicode Function CloseThemeData Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr) As Integer

    Private Declare Unicode Function DrawThemeBackground Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, _
    ByVal iStateId As Integer, _
    ByRef pRect As RECT, _
    ByRef pClipRect As RECT) As Integer

    Private Declare Unicode Function DrawThemeParentBackground Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByRef prc As RECT) As Integer

    Private Declare Unicode Function GetThemeBackgroundContentRect Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, _
    ByVal iStateId As Integer, _
    ByRef pBoundingRect As RECT, _
    ByRef pContentRect As RECT) As Integer

    Private Declare Unicode Function DrawThemeText Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, _
    ByVal iStateId As Integer, _
    ByVal pszText As String, _
    ByVal iCharCount As Integer, _
    ByVal dwTextFlag As Integer, _
    ByVal dwTextFlags2 As Integer, _
    ByRef pRect As RECT) As Integer

    Private Declare Unicode Function DrawThemeIcon Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, _
    ByVal iStateId As Integer, _
    ByRef pRect As RECT, _
    ByVal hIml As IntPtr, _
    ByVal iImageIndex As Integer) As Integer

    Private Declare Unicode Function GetThemePartSize Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, _
    ByVal iStateId As Integer, _
    ByRef pRect As RECT, _
    ByVal iSize As Integer, _
    ByRef pSz As SIZEAPI) As Integer

    Private Declare Unicode Function GetThemeTextExtent Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, _
    ByVal iStateId As Integer, _
    ByVal pszText As String, _
    ByVal iCharCount As Integer, _
    ByVal dwTextFlags As Integer, _
    ByRef pBoundingRect As RECT, _
    ByRef pExtentRect As RECT) As Integer

    Private Declare Unicode Function DrawThemeBackground Lib "uxtheme.dll" ( _
    ByVal hTheme As IntPtr, _
    ByVal hDC As IntPtr, _
    ByVal iPartId As Integer, _
    ByVal iStateId As Integer, _
    ByRef pDestRect As RECT, _
    ByVal uEdge As Integer, _
    ByVal uFlags As Integer, _
    ByRef pContentRect As RECT) As Integer

    Private Const UXTHEMEBUTTONCLASS As String = "Button"
    Private Const UXTHEMETOOLBARCLASS As String = "Toolbar"
    ''' <summary>
    ''' State ids for the toolbar button part; DrawToolbarButton picks pressed over hot over normal.
    ''' </summary>
    Private Const TS_NORMAL As Integer = 1
    Private Const TS_HOT As Integer = 2
    Private Const TS_PRESSED As Integer = 3
    Private Const TS_DISABLED As Integer = 4
    Private Const TP_BUTTON As Integer = 1
    Private Const TS_HOTCHECKED As Integer = 6

    ''' <summary>
    ''' The three button images are composed once in Load and then swapped by the mouse handlers:
    ''' hover, pressed, and the idle image without a frame.
    ''' </summary>
    Private _SystemDialogImage As System.Drawing.Image
    Private _SystemDialogImagePressed As System.Drawing.Image
    Private _SystemDialogImageBW As System.Drawing.Image

    ''' <summary>
    ''' When False, a slider's ValueChanged leaves its text box alone. The text handlers clear it
    ''' while moving the slider, so a value being typed is not rewritten.
    ''' </summary>
    Private _ChangeHText As Boolean = True
    Private _ChangeSText As Boolean = True
    Private _ChangeLText As Boolean = True

    ''' <summary>
    ''' When False, a slider change updates only its text box and not the actual color. These start
    ''' False and are set True in Load.
    ''' </summary>
    Private _ChangeH As Boolean
    Private _ChangeS As Boolean
    Private _ChangeL As Boolean

    Private _ttHtml As ToolTip

    ''' <summary>
    ''' Starting color from the Color setter. It is read only in Load, so setting it later does not
    ''' change the display.
    ''' </summary>
    Private _SetColor As Drawing.Color

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub CarbonColorDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddHandler cbColor.ColorSelected, AddressOf ColorBar_ColorSelected

        ' AutoSize makes the picture box take its image's size, and the bitmaps below are sized
        ' from that box.
        picSystemDialog.SizeMode = PictureBoxSizeMode.AutoSize

        _SystemDialogImageBW = GetResource("Icon.StructBW.png")

        ' Both images come from the same icon. Each is then drawn over a different button
        ' background.
        _SystemDialogImage = GetResource("Icon.Struct.png")
        _SystemDialogImagePressed = GetResource("Icon.Struct.png")

        ' Each state image is a fresh bitmap with the themed or classic button frame first and the
        ' icon on top at offset 2,2.
        Dim bmp As New Bitmap(picSystemDialog.Width, picSystemDialog.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)

        DrawToolbarButton(g, False, True)
        g.DrawImage(_SystemDialogImage, 2, 2, _SystemDialogImage.Width, _SystemDialogImage.Height)
        picSystemDialog.Image = bmp

        _SystemDialogImage.Dispose()
        _SystemDialogImage = Nothing
        ' New Bitmap(bmp) makes a separate copy, so bmp can be disposed after it.
        _SystemDialogImage = New Bitmap(bmp)

        bmp.Dispose()
        bmp = Nothing

        g.Dispose()
        g = Nothing

        bmp = New Bitmap(picSystemDialog.Width, picSystemDialog.Height)
        g = Graphics.FromImage(bmp)

        DrawToolbarButton(g, True, False)
        g.DrawImage(_SystemDialogImagePressed, 2, 2, _SystemDialogImagePressed.Width, _SystemDialogImagePressed.Height)
        picSystemDialog.Image = bmp

        _SystemDialogImagePressed.Dispose()
        _SystemDialogImagePressed = Nothing
        _SystemDialogImagePressed = New Bitmap(bmp)

        bmp.Dispose()
        bmp = Nothing

        g.Dispose()
        g = Nothing

        ' The idle image gets no button frame, so at rest the button appears flat.
        bmp = New Bitmap(picSystemDialog.Width, picSystemDialog.Height)
        g = Graphics.FromImage(bmp)

        g.DrawImage(_SystemDialogImageBW, 2, 2, _SystemDialogImageBW.Width, _SystemDialogImageBW.Height)

        _SystemDialogImageBW.Dispose()
        _SystemDialogImageBW = Nothing
        _SystemDialogImageBW = New Bitmap(bmp)

        bmp.Dispose()
        bmp = Nothing

        g.Dispose()
        g = Nothing

        picSystemDialog.Image = _SystemDialogImageBW

        Dim ttActual As New ToolTip()
        ttActual.Active = True
        ttActual.ShowAlways = True
        ttActual.SetToolTip(pnlActualColor, "Actual Color")

        Dim ttBase As New ToolTip()
        ttBase.Active = True
        ttBase.ShowAlways = True
        ttBase.SetToolTip(pnlBaseColor, "Base Color")

        ' With every delay at zero, the hex box hint appears and hides at once.
        Me._ttHtml = New ToolTip()
        _ttHtml.Active = True
        _ttHtml.ShowAlways = True
        _ttHtml.AutomaticDelay = 0
        _ttHtml.AutoPopDelay = 0
        _ttHtml.InitialDelay = 0

        _ttHtml.SetToolTip(txtHTML, "Enter a valid Hex (HTML) Color and press Enter")

        Me._ChangeH = True
        Me._ChangeS = True
        Me._ChangeL = True

        ' The base colour keeps the hue of the starting colour but uses full saturation and full
        ' value (255), as the hue slider makes it.
        Dim RGB As New ColorConverter.RGB(_SetColor.R, _SetColor.G, _SetColor.B)
        Dim HSV As ColorConverter.HSV = ColorConverter.RGBtoHSV(RGB)
        HSV.Saturation = 255
        HSV.Value = 255

        ' The starting color goes through the same path as a color bar selection, so the sliders,
        ' gradient bars and both panels are synced from one place.
        Me.ColorBar_ColorSelected(_SetColor, ColorConverter.HSVtoColor(HSV), cbColor.GetBrightColor(_SetColor))

        Me.ChangeActualColor(_SetColor)

    End Sub

    ''' <summary>
    ''' Applies a color picked on the color bar. BaseColor is the hue at full saturation and value,
    ''' and BrightColor starts the saturation gradient. Any exception is swallowed, which can leave
    ''' the controls partly updated.
    ''' </summary>
    Private Sub ColorBar_ColorSelected(ByVal ActualColor As Color, ByVal BaseColor As Color, ByVal BrightColor As Color) Handles ColorBar.ColorSelected

        Try

            ChangeActualColor(ActualColor)
            pnlBaseColor.BackColor = BaseColor

            LBar.Reset(Color.Black, BaseColor)

            Dim RGB As New ColorConverter.RGB(ActualColor.R, ActualColor.G, ActualColor.B)
            Dim HSV As ColorConverter.HSV = ColorConverter.RGBtoHSV(RGB)

            ' With these cleared, the slider assignments below only refresh the text boxes. This
            ' keeps rounding through the 0–255 HSV scale from replacing the picked color.
            _ChangeH = False
            _ChangeS = False
            _ChangeL = False

            ' Hue is on a 0–255 scale here. For example, hue 128 gives 0.502, which the hue box
            ' shows as CInt(0.502 × 360) = 181.
            HTrack.Value = CSng(HSV.Hue / 255)
            STrack.Value = CSng(HSV.Saturation / 255)
            LTrack.Value = CSng(HSV.Value / 255)

            _ChangeH = True
            _ChangeS = True
            _ChangeL = True

            ' Keeps hue and value but forces full saturation, giving the color at the far end of
            ' SBar.
            HSV.Saturation = 255

            SBar.Reset(BrightColor, ColorConverter.HSVtoColor(HSV))

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Value runs from 0 to 1, and the text shows it as 0–360 degrees. When enabled, the new hue is
    ''' applied to the current actual color, and then both gradient bars and the base panel are
    ''' rebuilt for that hue.
    ''' </summary>
    Private Sub HTrack_ValueChanged(ByVal Value As Single) Handles HTrack.ValueChanged

        If Me._ChangeHText = True Then
            Me.HText.Text = CInt(Value * 360).ToString
        End If

        If Me._ChangeH = True Then

            Dim c As Color = pnlActualColor.BackColor

            Dim RGB As New ColorConverter.RGB(c.R, c.G, c.B)
            Dim HSV As ColorConverter.HSV = ColorConverter.RGBtoHSV(RGB)

            ' For example, 0.5 × 255 = 127.5, which CInt rounds to the even 128.
            HSV.Hue = CInt(HTrack.Value * 255)
            ChangeActualColor(ColorConverter.HSVtoColor(HSV))

            HSV.Saturation = 255

            ' _ChangeL is cleared around each Reset, so any LTrack change raised during it updates
            ' only its text box and not the color.
            Me._ChangeL = False
            SBar.Reset(cbColor.GetBrightColor(pnlActualColor.BackColor), ColorConverter.HSVtoColor(HSV))
            Me._ChangeL = True

            ' Saturation is already 255, so raising value too yields the pure hue for the base
            ' panel.
            HSV.Value = 255
            pnlBaseColor.BackColor = ColorConverter.HSVtoColor(HSV)

            Me._ChangeL = False
            LBar.Reset(Color.Black, pnlBaseColor.BackColor)
            Me._ChangeL = True

        End If

    End Sub

    ''' <summary>
    ''' The text shows percent, and saturation is rescaled to 0–255. For example, 0.4 shows "40" and
    ''' sets saturation 102, keeping the current hue and value.
    ''' </summary>
    Private Sub STrack_ValueChanged(ByVal Value As Single) Handles STrack.ValueChanged

        If Me._ChangeSText = True Then
            Me.SText.Text = CInt(Value * 100).ToString
        End If

        If Me._ChangeS = True Then

            Dim c As Color = pnlActualColor.BackColor

            Dim RGB As New ColorConverter.RGB(c.R, c.G, c.B)
            Dim HSV As ColorConverter.HSV = ColorConverter.RGBtoHSV(RGB)

            HSV.Saturation = CInt(Value * 255)

            ChangeActualColor(ColorConverter.HSVtoColor(HSV))

        End If

    End Sub

    ''' <summary>
    ''' This slider drives the HSV value (brightness), not an HSL lightness. For example, 1.0 sets
    ''' value 255.
    ''' </summary>
    Private Sub LTrack_ValueChanged(ByVal Value As Single) Handles LTrack.ValueChanged

        If Me._ChangeLText = True Then
            Me.LText.Text = CInt(Value * 100).ToString
        End If

        If Me._ChangeL = True Then

            Dim c As Color = pnlActualColor.BackColor

            Dim RGB As New ColorConverter.RGB(c.R, c.G, c.B)
            Dim HSV As ColorConverter.HSV = ColorConverter.RGBtoHSV(RGB)

            HSV.Value = CInt(Value * 255)

            ChangeActualColor(ColorConverter.HSVtoColor(HSV))

        End If

    End Sub

    ''' <summary>
    ''' Non-numeric text is replaced with "0", which raises this handler again. A number over 360 is
    ''' clamped the same way: "400" becomes "360", and the second pass moves the slider to 1.0.
    ''' </summary>
    Private Sub HText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HText.TextChanged

        If Not (IsNumeric(HText.Text)) Then
            HText.Text = "0"
        End If

        If HText.Text = String.Empty Then Exit Sub

        If CInt(HText.Text) > 360 Then
            HText.Text = "360"
        Else
            Dim val As Single = CSng(HText.Text) / 360
            ' The slider's own text update is suppressed, but its color update still runs.
            _ChangeHText = False
            HTrack.Value = val
            _ChangeHText = True
        End If

    End Sub

    ''' <summary>
    ''' The same clamp and sync as the hue box, on a 0–100 percent scale.
    ''' </summary>
    Private Sub SText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SText.TextChanged

        If Not (IsNumeric(SText.Text)) Then
            SText.Text = "0"
        End If

        If SText.Text = String.Empty Then Exit Sub

        If CInt(SText.Text) > 100 Then
            SText.Text = "100"
        Else
            Dim val As Single = CSng(SText.Text) / 100
            _ChangeSText = False
            STrack.Value = val
            _ChangeSText = True
        End If

    End Sub

    ''' <summary>
    ''' The same clamp and sync as the hue box, on a 0–100 percent scale, driving the value slider.
    ''' </summary>
    Private Sub LText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LText.TextChanged

        If Not (IsNumeric(LText.Text)) Then
            LText.Text = "0"
        End If

        If LText.Text = String.Empty Then Exit Sub

        If CInt(LText.Text) > 100 Then
            LText.Text = "100"
        Else
            Dim val As Single = CSng(LText.Text) / 100
            _ChangeLText = False
            LTrack.Value = val
            _ChangeLText = True
        End If

    End Sub

    ''' <summary>
    ''' Looks up the embedded resource "Carbon." followed by FileName in the assembly of the method
    ''' calling this one. It returns Nothing when the resource is absent or loading fails.
    ''' </summary>
    Public Function GetResource(ByVal FileName As String) As Image

        Try

            Dim asm As System.Reflection.Assembly = Reflection.Assembly.GetCallingAssembly()

            Dim [nameSpace] As String = "Carbon"
            [nameSpace] = [nameSpace].Replace(" ", "_")

            Dim stm As System.IO.Stream = asm.GetManifestResourceStream([nameSpace] & "." & FileName)

            If stm IsNot Nothing Then

                Return New Bitmap(stm)

            End If

        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Mouse state picks the image: leaving shows the idle image, entering or releasing shows the
    ''' hover image, and pressing shows the pressed image.
    ''' </summary>
    Private Sub picSystemDialog_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSystemDialog.MouseLeave
        picSystemDialog.Image = _SystemDialogImageBW
    End Sub

    Private Sub picSystemDialog_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSystemDialog.MouseEnter
        picSystemDialog.Image = _SystemDialogImage
    End Sub

    Private Sub picSystemDialog_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSystemDialog.MouseDown
        picSystemDialog.Image = _SystemDialogImagePressed
    End Sub

    Private Sub picSystemDialog_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSystemDialog.MouseUp
        picSystemDialog.Image = _SystemDialogImage
    End Sub

    ''' <summary>
    ''' Draws a 20×20 toolbar button at the origin of g. When ShowShadow is True it uses the visual
    ''' style, and if no theme data opens it draws nothing. Otherwise it draws a classic raised or
    ''' sunken frame.
    ''' </summary>
    Public Sub DrawToolbarButton(ByRef g As System.Drawing.Graphics, ByVal Pressed As Boolean, ByVal Hover As Boolean)

        If Me.ShowShadow = True Then

            Dim hTheme As IntPtr
            hTheme = OpenThemeData(Me.Handle, UXTHEMETOOLBARCLASS)

            If Not (hTheme.Equals(IntPtr.Zero)) Then

                Dim hDC As IntPtr
                Dim rctContent As RECT

                ' While the HDC is held, GDI+ drawing on g is not allowed, so every theme call
                ' sits before ReleaseHdc.
                hDC = g.GetHdc()

                ' Right and bottom are exclusive, so 0,0 to 20,20 covers 20×20 pixels. The same
                ' rectangle serves as the clip.
                Dim dRect As New RECT
                dRect.right = 20
                dRect.bottom = 20

                rctContent = New RECT

                If Pressed Then
                    DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_PRESSED, dRect, dRect)
                ElseIf Hover Then
                    DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_HOT, dRect, dRect)
                Else
                    DrawThemeBackground(hTheme, hDC, TP_BUTTON, TS_NORMAL, dRect, dRect)
                End If

                GetThemeBackgroundContentRect(hTheme, hDC, TP_BUTTON, TS_NORMAL, dRect, rctContent)
                g.ReleaseHdc(hDC)

                CloseThemeData(hTheme)

            End If


        Else

            Dim darkPen As New System.Drawing.Pen(System.Drawing.SystemColors.ControlDark), lightPen As New System.Drawing.Pen(System.Drawing.SystemColors.ControlLightLight), darkDarkPen As New System.Drawing.Pen(System.Drawing.SystemColors.ControlDarkDark)

            ' DrawRectangle on a 19×19 rectangle touches pixels 0 to 19, matching the themed 20×20
            ' area. Light lines on the right and bottom edges look sunken, and on the left and top
            ' they look raised.
            Dim frame As New System.Drawing.Rectangle(0, 0, 19, 19)

            If Pressed = True Then

                g.DrawRectangle(darkPen, frame)

                g.DrawLine(lightPen, 18, 1, 18, 18)
                g.DrawLine(lightPen, 2, 18, 18, 18)

            Else

                g.DrawRectangle(darkPen, frame)

                g.DrawLine(lightPen, 1, 1, 1, 18)
                g.DrawLine(lightPen, 1, 1, 18, 1)

            End If

            darkPen.Dispose()
            lightPen.Dispose()
            darkDarkPen.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Seeds the standard dialog with the custom colors shared through CarbonGlobal, and stores
    ''' them back even on Cancel so edits made there persist.
    ''' </summary>
    Private Sub picSystemDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSystemDialog.Click

        Dim cdlg As New ColorDialog
        cdlg.CustomColors = CarbonGlobal.CustomColors

        If cdlg.ShowDialog() = DialogResult.OK Then
            Me.ColorChanged(cdlg.Color)
        End If

        CarbonGlobal.CustomColors = cdlg.CustomColors

    End Sub

    ''' <summary>
    ''' Applies an arbitrary color. The slider assignments run with the change flags still set, so
    ''' each handler recomputes a color from the panel. The final ChangeActualColor restores the
    ''' exact color, so it must stay last.
    ''' </summary>
    Private Sub ColorChanged(ByVal c As Drawing.Color)

        Try

            Dim RGB As New ColorConverter.RGB(c.R, c.G, c.B)
            Dim HSV As ColorConverter.HSV = ColorConverter.RGBtoHSV(RGB)


            HTrack.Value = CSng(HSV.Hue / 255)
            STrack.Value = CSng(HSV.Saturation / 255)
            LTrack.Value = CSng(HSV.Value / 255)

            HSV.Saturation = 255

            ' SBar runs from the bright color to the same hue and value at full saturation.
            SBar.Reset(cbColor.GetBrightColor(c), ColorConverter.HSVtoColor(HSV))

            HSV.Saturation = 255
            HSV.Value = 255
            pnlBaseColor.BackColor = ColorConverter.HSVtoColor(HSV)

            LBar.Reset(Color.Black, pnlBaseColor.BackColor)

            Me.ChangeActualColor(c)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sets the actual panel and the hex text together. The Color property reads its result from
    ''' that panel.
    ''' </summary>
    Public Sub ChangeActualColor(ByVal ActualColor As Color)

        pnlActualColor.BackColor = ActualColor
        Me.SetHtmlText(ActualColor)

    End Sub

    ''' <summary>
    ''' On Enter, FromHtml parses the text, which takes #RRGGBB or a known color name. If it throws,
    ''' a message is shown and the box is reset from the current actual color.
    ''' </summary>
    Private Sub txtHTML_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHTML.KeyDown

        If e.KeyCode = Keys.Enter Then

            Try

                Me.ColorChanged(Drawing.ColorTranslator.FromHtml(txtHTML.Text))

            Catch ex As Exception

                MsgBox("Invalid HTML color value!", MsgBoxStyle.Exclamation, "Invalid Color")
                Me.SetHtmlText(pnlActualColor.BackColor)

            End Try
        End If

    End Sub

    ''' <summary>
    ''' ToHtml returns a name for named colors, such as "Red" for Color.Red. In that case the hex
    ''' form is built from RGB instead, giving "#FF0000". Colors made from ARGB values already come
    ''' back as "#RRGGBB".
    ''' </summary>
    Public Sub SetHtmlText(ByVal c As Drawing.Color)

        Dim hexStr As String = Drawing.ColorTranslator.ToHtml(c)

        If Not (hexStr.StartsWith("#")) Then

            Dim sb As New System.Text.StringBuilder

            sb.Append("#")
            sb.Append(Me.ToHex(c.R))
            sb.Append(Me.ToHex(c.G))
            sb.Append(Me.ToHex(c.B))

            hexStr = sb.ToString
        End If


        Me.txtHTML.Text = hexStr

    End Sub

    ''' <summary>
    ''' Hex gives uppercase digits without padding, and odd-length results get a leading zero. For
    ''' example, 10 gives "A" and then "0A", while 255 stays "FF".
    ''' </summary>
    Public Function ToHex(ByVal Num As Integer) As String

        Dim Hex2 As String = Hex(Num)

        If (Len(Hex2) Mod 2 = 1) Then
            Hex2 = "0" + Hex2
        End If

        ToHex = Hex2

    End Function

    ''' <summary>
    ''' The getter returns the current actual color. The setter only stores the value for Load.
    ''' </summary>
    Public Property Color() As Color

        Get

            Return pnlActualColor.BackColor

        End Get

        Set(ByVal c As Color)

            _SetColor = c

        End Set

    End Property

    ''' <summary>
    ''' However the form is closed, including the close box, ShowDialog reports OK.
    ''' </summary>
    Private Sub CarbonColorDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.DialogResult = DialogResult.OK
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' Returns False only on Win32NT version 5.0 and True otherwise. DrawToolbarButton uses the
    ''' result to choose themed over classic drawing.
    ''' </summary>
    Friend Function ShowShadow() As Boolean

        ' initialize version and platform properties
        Dim osinfo As OperatingSystem = [Environment].OSVersion
        Dim ffVer As String

        With osinfo

            Select Case .Platform
                Case PlatformID.Win32NT ' NT can be NT4, Win2K, XP
                    Select Case .Version.Major
                        Case 5
                            If .Version.Minor = 0 Then
                                ffVer = "Windows 2000"
                                Return False
                            End If
                    End Select
            End Select

        End With

        Return True

    End Function

#End Region

#Region "   Structs "

    ''' <summary>
    ''' Matches the Win32 RECT layout, four integers in left, top, right, bottom order. The field
    ''' order must stay fixed because the structure is marshalled to uxtheme by reference.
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
    ''' Width and height pair in the Win32 SIZE layout for GetThemePartSize.
    ''' </summary>
    Private Structure SIZEAPI

        Public cx As Integer
        Public cy As Integer

        Public Overrides Function ToString() As String
            Return String.Format("{0} x {1}", cx, cy)
        End Function

    End Structure

#End Region

End Class
