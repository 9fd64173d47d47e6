' Renders a text string as one image layer between background and foreground layers, whose keys go
' to the base control's BufferImages. Text, font and colour setters mark the control Changed only
' when a value really changes. The font setters rebuild the System.Drawing font from a name, a
' size and a FontStyle bit set. PaintControl measures and aligns the text, draws it on a new
' transparent bitmap stored under the "Text" key, and buffers the layers. The image properties
' keep a file name or cached image per key and add a matching colour entry on first use.
Namespace KapControls
Public Class Label
    Inherits KapControl

    ' Private Variables
    Protected _text As String = ""
    Protected _fontName As String = "Arial"
    Protected _fontSize As Integer = 10
    Protected _autoSize As Boolean

    Protected _bold As Boolean
    Protected _italic As Boolean
    Protected _underline As Boolean
    Protected _strikeout As Boolean

    ''' <summary>
    ''' _textAlign holds one of the nine names matched in PaintControl's Select Case, and the setter
    ''' keeps it to them.
    ''' </summary>
    Protected _textAlign As String = "TopLeft"
    Protected _imageAlign As String = "TopLeft"

    ''' <summary>
    ''' Every font setter rebuilds _font from _fontName, _fontSize and _fontStyle, so these fields
    ''' stay in step.
    ''' </summary>
    Protected _font As System.Drawing.Font = New Drawing.Font("Arial", 10)
    Protected _fontStyle As Drawing.FontStyle = Drawing.FontStyle.Regular

    Public Overridable Property Text() As String
        Get
            If _text Is Nothing Then
                Return String.Empty
            Else
                Return _text
            End If
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing as an empty string, so setting Nothing over ""
            ' does not mark a change.
            If Value <> _text Then Me.Changed = True
            _text = Value
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return _fontName
        End Get
        Set(ByVal Value As String)
            If Value <> _fontName Then Me.Changed = True
            _fontName = Value
            ' The font is rebuilt even when the name is unchanged; only Changed depends on the
            ' comparison.
            _font = New Drawing.Font(_fontName, _fontSize, _fontStyle)
        End Set
    End Property

    Public Property FontSize() As Integer
        Get
            Return _fontSize
        End Get
        Set(ByVal Value As Integer)
            If Value <> _fontSize Then Me.Changed = True
            ' Negative sizes are stored as 0.
            _fontSize = IIf(Value < 0, 0, Value)
            _font = New Drawing.Font(_fontName, _fontSize, _fontStyle)
        End Set
    End Property

    Public Property AutoSize() As Boolean
        Get
            Return _autoSize
        End Get
        Set(ByVal Value As Boolean)
            ' Unlike the other setters, this one never marks Changed, so changing it alone
            ' triggers no text redraw.
            _autoSize = Value
        End Set
    End Property

    Public Property Bold() As Boolean
        Get
            Return _bold
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _bold Then Me.Changed = True
            _bold = Value
            If (Value) Then
                ' Style flags combine bitwise: Bold (1) Or Italic (2) gives 3, and clearing Bold
                ' with And Not leaves 2, so each style setter touches only its own bit. Italic,
                ' Underline and Strikeout follow this pattern.
                _fontStyle = _fontStyle Or Drawing.FontStyle.Bold
            Else
                _fontStyle = _fontStyle And Not Drawing.FontStyle.Bold
            End If
            _font = New Drawing.Font(_fontName, _fontSize, _fontStyle)
        End Set
    End Property

    Public Property Italic() As Boolean
        Get
            Return _italic
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _italic Then Me.Changed = True
            _italic = Value
            If (Value) Then
                _fontStyle = _fontStyle Or Drawing.FontStyle.Italic
            Else
                _fontStyle = _fontStyle And Not Drawing.FontStyle.Italic
            End If
            _font = New Drawing.Font(_fontName, _fontSize, _fontStyle)
        End Set
    End Property

    Public Property Underline() As Boolean
        Get
            Return _underline
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _underline Then Me.Changed = True
            _underline = Value
            If (Value) Then
                _fontStyle = _fontStyle Or Drawing.FontStyle.Underline
            Else
                _fontStyle = _fontStyle And Not Drawing.FontStyle.Underline
            End If
            _font = New Drawing.Font(_fontName, _fontSize, _fontStyle)
        End Set
    End Property

    Public Property Strikeout() As Boolean
        Get
            Return _strikeout
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _strikeout Then Me.Changed = True
            _strikeout = Value
            If (Value) Then
                _fontStyle = _fontStyle Or Drawing.FontStyle.Strikeout
            Else
                _fontStyle = _fontStyle And Not Drawing.FontStyle.Strikeout
            End If
            _font = New Drawing.Font(_fontName, _fontSize, _fontStyle)
        End Set
    End Property

    Public Property TextAlign() As String
        Get
            Return _textAlign
        End Get
        Set(ByVal Value As String)
            If Value <> _textAlign Then Me.Changed = True
            ' An unknown name such as "Middle" leaves the alignment unchanged, though the
            ' comparison above may already have set Changed.
            _textAlign = IIf(Value = "TopLeft" Or Value = "Top" Or Value = "TopRight" _
                Or Value = "Left" Or Value = "Center" Or Value = "Right" _
                Or Value = "BottomLeft" Or Value = "Bottom" Or Value = "BottomRight", Value, _textAlign)
        End Set
    End Property

    Public ReadOnly Property TextColor() As Evrevo_Controls.KapControls.Color
        Get
            ' The constructor already adds an opaque red Text entry, so this opaque black fallback
            ' applies only if that entry is missing.
            If Not _colours.Contains("Text") Then
                _colours.Add("Text", New Evrevo_Controls.KapControls.Color(255, 0, 0, 0))
            End If
            Return CType(_colours.Item("Text"), Evrevo_Controls.KapControls.Color)
        End Get
    End Property

    Public Property BackgroundImage() As Object
        Get
            If CacheImages Then
                Return GetImage("Background")
            End If
            Return GetImageFileName("Background")
        End Get
        Set(ByVal Value As Object)
            ' The value goes through CStr, so a file name is expected; an existing Background
            ' colour entry is kept.
            SetImage("Background", CStr(Value))
            If Not _colours.Contains("Background") Then
                _colours.Add("Background", New Evrevo_Controls.KapControls.Color(255, 0, 0, 0))
            End If
        End Set
    End Property

    Public ReadOnly Property BackgroundColor() As Evrevo_Controls.KapControls.Color
        Get
            ' Reads the entry the BackgroundImage setter adds; ForegroundColor pairs with
            ' ForegroundImage the same way.
            Return CType(_colours.Item("Background"), Evrevo_Controls.KapControls.Color)
        End Get
    End Property

    Public Property ForegroundImage() As Object
        Get
            If CacheImages Then
                Return GetImage("Foreground")
            End If
            Return GetImageFileName("Foreground")
        End Get
        Set(ByVal Value As Object)
            SetImage("Foreground", CStr(Value))
            If Not _colours.Contains("Foreground") Then
                _colours.Add("Foreground", New Evrevo_Controls.KapControls.Color(255, 0, 0, 0))
            End If
        End Set
    End Property

    Public ReadOnly Property ForegroundColor() As Evrevo_Controls.KapControls.Color
        Get
            Return CType(_colours.Item("Foreground"), Evrevo_Controls.KapControls.Color)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        ' This is the alpha-first overload: opaque red.
        _colours.Add("Text", New Evrevo_Controls.KapControls.Color(255, 255, 0, 0))
    End Sub

    Public Overrides Sub PaintControl(ByVal NOPAINT As Boolean)

        ' If the text was altered (font/colour/text content/bold/etc) we must redraw our text image
        If Changed Then
            Dim _KImage As System.Drawing.Bitmap
            Dim _GImage As System.Drawing.Graphics

            Dim _GBrush As System.Drawing.SolidBrush

            Dim TextOffsetX As Integer
            Dim TextOffsetY As Integer
            Dim TextSize As Drawing.SizeF
            Dim FirstLoad As Boolean

            ' A new text bitmap, sized to the control and cleared, on each redraw, as in Button: a
            ' kept one stayed at the size of the first paint (1 by 1 in CreateControl) and kept the
            ' old text under the new.
            If _KImage Is Nothing Then
                _KImage = New System.Drawing.Bitmap(Me.Width, Me.Height)
                FirstLoad = True
            End If

            _GImage = Drawing.Graphics.FromImage(_KImage)
            If FirstLoad Then
                ' Clearing to alpha 0 keeps every pixel without text transparent, so the layers
                ' buffered under the text show through.
                _GImage.Clear(System.Drawing.Color.FromArgb(0, 0, 0, 0))
            End If
            _GImage.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

            ' The text is measured with the same GenericTypographic format used to draw it and
            ' rounded up to whole pixels so the integer rectangle keeps the last glyph.
            TextSize = _GImage.MeasureString(Me.Text, _font, New Drawing.PointF(0, 0), System.Drawing.StringFormat.GenericTypographic)
            TextSize.Width() = Math.Ceiling(TextSize.Width)
            TextSize.Height() = Math.Ceiling(TextSize.Height)

            Me.CheckBuffer()
            ' Example: height 30, text height 16.4 rounds to 17; "Bottom" gives Y = 13 and "Left"
            ' gives Y = Ceiling(13 / 2) = 7. There is no Case Else, so a name outside the nine
            ' would leave both offsets at 0, and the TextAlign setter never stores such a name.
            Select Case Me.TextAlign
                Case "TopLeft":
                    TextOffsetX = 0
                    TextOffsetY = 0
                Case "Top":
                    TextOffsetX = Math.Ceiling((Me.Width - TextSize.Width) / 2)
                    TextOffsetY = 0
                Case "TopRight":
                    TextOffsetX = Me.Width - CType(TextSize.Width, Integer)
                    TextOffsetY = 0
                Case "Left":
                    TextOffsetX = 0
                    TextOffsetY = Math.Ceiling((Me.Height - TextSize.Height) / 2)
                Case "Center":
                    TextOffsetX = Math.Ceiling((Me.Width - TextSize.Width) / 2)
                    TextOffsetY = Math.Ceiling((Me.Height - TextSize.Height) / 2)
                Case "Right":
                    TextOffsetX = Me.Width - CType(TextSize.Width, Integer)
                    TextOffsetY = Math.Ceiling((Me.Height - TextSize.Height) / 2)
                Case "BottomLeft":
                    TextOffsetX = 0
                    TextOffsetY = Me.Height - CType(TextSize.Height, Integer)
                Case "Bottom":
                    TextOffsetX = Math.Ceiling((Me.Width - TextSize.Width) / 2)
                    TextOffsetY = Me.Height - CType(TextSize.Height, Integer)
                Case "BottomRight":
                    TextOffsetX = Me.Width - CType(TextSize.Width, Integer)
                    TextOffsetY = Me.Height - CType(TextSize.Height, Integer)
            End Select

            ' The KapControls colour is converted channel by channel to a System.Drawing colour,
            ' alpha included.
            _GBrush = New Drawing.SolidBrush(Drawing.Color.FromArgb(Me.TextColor.Alpha, Me.TextColor.Red, Me.TextColor.Green, Me.TextColor.Blue))

            _GImage.DrawString(Me.Text, Me._font, _GBrush, New Drawing.RectangleF(TextOffsetX, TextOffsetY, CType(TextSize.Width, Integer), CType(TextSize.Height, Integer)), System.Drawing.StringFormat.GenericTypographic)
            _GBrush.Dispose()
            _GImage.Dispose()

            If _images.Contains("Text") Then
                ' The new bitmap is never the stored one, so the old bitmap is always disposed
                ' before the entry is replaced.
                If _images.Item("Text") IsNot _KImage Then
                    DirectCast(_images.Item("Text"), Drawing.Bitmap).Dispose()
                End If
                _images.Item("Text") = Nothing
                _images.Item("Text") = _KImage
            Else
                _images.Add("Text", _KImage)
            End If

            ' The layer keys are passed as background, text, foreground; unlike Button there is no
            ' state layer.
            Me.BufferImages("Background", "Text", "Foreground")

        End If
        ' Runs on every paint while the label is visible, so an unchanged label repaints from the
        ' existing buffer without redrawing its text.
        If Me.Visible Then Me.OutputBuffer()

    End Sub

    ''' <summary>
    ''' Every paint goes through PaintControl, which redraws the text only when Changed is set.
    ''' </summary>
    Public Overrides Sub OnPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Me.PaintControl(False)
    End Sub
End Class
End Namespace
