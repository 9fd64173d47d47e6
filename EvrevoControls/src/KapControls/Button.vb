' Draws a button as a stack of image layers whose middle layer follows a string state: "Up",
' "Over", "Down" or "Disabled". The mouse handlers move the state through the State setter, which
' marks the control Changed only on a real change. PaintControl then draws the text into a new
' bitmap stored under the "Text" key. It hands BufferImages the layer keys, with the current state
' between background and text. Each state's image setter also adds an opaque black colour entry
' for its key, which the matching colour property reads.
Namespace KapControls
Public Class Button
    Inherits Evrevo_Controls.KapControls.Label

    ''' <summary>
    ''' _state is also the key of the state image buffered in PaintControl, so it must match a key
    ''' the image setters use.
    ''' </summary>
    Private _state As String = "Up"

    Public Property State() As String
        Get
            Return _state
        End Get
        Set(ByVal Value As String)
            ' Only a real change raises Changed, so repeated MouseMove events inside the button
            ' cause no text redraw, only output of the existing buffer.
            If Value <> _state Then Me.Changed = True
            _state = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the "Up" entry, which the UpImage setter adds as opaque black (alpha 255, RGB 0, 0,
    ''' 0); the other three colour properties work the same way with their own keys.
    ''' </summary>
    Public ReadOnly Property UpColor() As Evrevo_Controls.KapControls.Color
        Get
            Return CType(_colours.Item("Up"), Evrevo_Controls.KapControls.Color)
        End Get
    End Property

    Public ReadOnly Property OverColor() As Evrevo_Controls.KapControls.Color
        Get
            Return CType(_colours.Item("Over"), Evrevo_Controls.KapControls.Color)
        End Get
    End Property

    Public ReadOnly Property DownColor() As Evrevo_Controls.KapControls.Color
        Get
            Return CType(_colours.Item("Down"), Evrevo_Controls.KapControls.Color)
        End Get
    End Property

    Public ReadOnly Property DisabledColor() As Evrevo_Controls.KapControls.Color
        Get
            Return CType(_colours.Item("Disabled"), Evrevo_Controls.KapControls.Color)
        End Get
    End Property

    Public Property UpImage() As Object
        Get
            ' With CacheImages on, the getter returns the loaded image, otherwise the stored file
            ' name; the other state image properties follow this pattern.
            If CacheImages Then
                Return GetImage("Up")
            End If
            Return GetImageFileName("Up")
        End Get
        Set(ByVal Value As Object)
            ' The value goes through CStr, so a file name is expected; an existing colour entry
            ' for the key is kept, not reset.
            SetImage("Up", CStr(Value))
            If Not _colours.Contains("Up") Then
                _colours.Add("Up", New Evrevo_Controls.KapControls.Color(255, 0, 0, 0))
            End If
        End Set
    End Property

    Public Property OverImage() As Object
        Get
            If CacheImages Then
                Return GetImage("Over")
            End If
            Return GetImageFileName("Over")
        End Get
        Set(ByVal Value As Object)
            SetImage("Over", CStr(Value))
            If Not _colours.Contains("Over") Then
                _colours.Add("Over", New Evrevo_Controls.KapControls.Color(255, 0, 0, 0))
            End If
        End Set
    End Property

    Public Property DownImage() As Object
        Get
            If CacheImages Then
                Return GetImage("Down")
            End If
            Return GetImageFileName("Down")
        End Get
        Set(ByVal Value As Object)
            SetImage("Down", CStr(Value))
            If Not _colours.Contains("Down") Then
                _colours.Add("Down", New Evrevo_Controls.KapControls.Color(255, 0, 0, 0))
            End If
        End Set
    End Property

    Public Property DisabledImage() As Object
        Get
            If CacheImages Then
                Return GetImage("Disabled")
            End If
            Return GetImageFileName("Disabled")
        End Get
        Set(ByVal Value As Object)
            SetImage("Disabled", CStr(Value))
            If Not _colours.Contains("Disabled") Then
                _colours.Add("Disabled", New Evrevo_Controls.KapControls.Color(255, 0, 0, 0))
            End If
        End Set
    End Property

    Public Overrides Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _enabled Then Me.Changed = True
            _enabled = Value
            ' Disabling forces "Disabled", while enabling keeps the current state, so a re-enabled
            ' button shows its "Disabled" layer until a mouse handler sets a new state. This
            ' assignment bypasses the State setter, so Changed comes only from the Enabled
            ' comparison.
            _state = IIf(Value, _state, "Disabled")
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub PaintControl(ByVal NOPAINT As Boolean)

        If Changed Then
            Dim _KImage As System.Drawing.Bitmap
            Dim _GImage As System.Drawing.Graphics

            Dim _GBrush As System.Drawing.SolidBrush

            Dim TextOffsetX As Integer
            Dim TextOffsetY As Integer
            Dim TextSize As Drawing.SizeF

            ' A fresh, fully transparent bitmap is made on each redraw, so earlier text never
            ' shows through, as in Label.
            _KImage = New System.Drawing.Bitmap(Me.Width, Me.Height)
            _GImage = Drawing.Graphics.FromImage(_KImage)
            _GImage.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

            ' Text is measured with GenericTypographic, the format used to draw it, and rounded up
            ' to whole pixels so the integer draw rectangle never trims the last glyph.
            TextSize = _GImage.MeasureString(Me.Text, _font, New Drawing.PointF(0, 0), System.Drawing.StringFormat.GenericTypographic)
            TextSize.Width() = Math.Ceiling(TextSize.Width)
            TextSize.Height() = Math.Ceiling(TextSize.Height)

            Me.CheckBuffer()
            ' Example: width 100, height 20, text 37.3 by 14.2 rounds to 38 by 15; "Center" gives
            ' X = Ceiling(62 / 2) = 31 and Y = Ceiling(5 / 2) = 3, and "Right" gives X = 62. Text
            ' wider than the control gets a negative X, and its start falls off the bitmap.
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

            _GBrush = New Drawing.SolidBrush(Drawing.Color.FromArgb(Me.TextColor.Alpha, Me.TextColor.Red, Me.TextColor.Green, Me.TextColor.Blue))

            _GImage.DrawString(Me.Text, Me._font, _GBrush, New Drawing.RectangleF(TextOffsetX, TextOffsetY, CType(TextSize.Width, Integer), CType(TextSize.Height, Integer)), System.Drawing.StringFormat.GenericTypographic)
            _GBrush.Dispose()
            _GImage.Dispose()

            ' The stored bitmap is disposed before the entry is replaced.
            If _images.Contains("Text") Then
                DirectCast(_images.Item("Text"), Drawing.Bitmap).Dispose()
                _images.Item("Text") = _KImage
            Else
                _images.Add("Text", _KImage)
            End If

            ' Passing _state here means a change of State changes which image is buffered between
            ' the background and the text.
            Me.BufferImages("Background", Me._state, "Text", "Foreground")

        End If
        If Me.Visible Then Me.OutputBuffer()

    End Sub

    Public Overrides Sub OnPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Me.PaintControl(False)
    End Sub

    ' Handle mouse up/down events for the button component
    Public Overrides Sub OnMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not Me.Enabled Then Exit Sub
        ' A release inside the button returns it to "Over", not "Up", because the pointer is still
        ' over it.
        If Me.HitTest(e.X, e.Y) Then
            Me.State = "Over"
        Else
            If Me.State <> "Up" Then Me.State = "Up"
        End If
    End Sub

    Public Overrides Sub OnMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Disabled buttons ignore the mouse, which keeps the "Disabled" state set by Enabled from
        ' being overwritten.
        If Not Me.Enabled Then Exit Sub
        If Me.HitTest(e.X, e.Y) Then
            Me.State = "Down"
        Else
            If Me.State <> "Up" Then Me.State = "Up"
        End If
    End Sub

    Public Overrides Sub OnMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not Me.Enabled Then Exit Sub
        ' Any move inside sets "Over", even while the button is held, so a pressed button leaves
        ' "Down" on its next move.
        If Me.HitTest(e.X, e.Y) Then
            Me.State = "Over"
        Else
            If Me.State <> "Up" Then Me.State = "Up"
        End If
    End Sub
End Class
End Namespace
