''' <summary>
''' Draws a small 9x8 pointer that the user drags or clicks along the control, and reports its
''' position as a fraction. One integer, _ArrowLeft, holds the pointer's left edge. Mouse moves,
''' clicks and both properties write it, OnPaint shifts every line by it, and Value turns it into a
''' ratio of Width minus 9. Each write redraws through Invalidate and raises ValueChanged.
''' </summary>
Public Class CarbonSlider

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        _DarkPen = New Pen(SystemColors.ControlDarkDark)
        _LightPen = New Pen(SystemColors.ControlDark)
        _HiLitePen = New Pen(SystemColors.InactiveCaption)

        InitializeComponent()

    End Sub

    Private _DarkPen As Pen
    Private _LightPen As Pen
    Private _HiLitePen As Pen
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        With e.Graphics
            .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            .CompositingMode = Drawing2D.CompositingMode.SourceOver
            .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            .TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            .TextContrast = 0
        End With

        ' Relative to _ArrowLeft the pointer covers x 0..8 and y 0..7: dark lines form the right
        ' slope, right side and base, light lines the left slope and side, and highlight lines one
        ' pixel inside give the bevel.
        e.Graphics.DrawLine(_DarkPen, 4 + _ArrowLeft, 0, 8 + _ArrowLeft, 4)
        e.Graphics.DrawLine(_DarkPen, 8 + _ArrowLeft, 4, 8 + _ArrowLeft, 6)
        e.Graphics.DrawLine(_DarkPen, 0 + _ArrowLeft, 7, 8 + _ArrowLeft, 7)

        e.Graphics.DrawLine(_LightPen, 3 + _ArrowLeft, 1, 0 + _ArrowLeft, 4)
        e.Graphics.DrawLine(_LightPen, 0 + _ArrowLeft, 4, 0 + _ArrowLeft, 6)

        e.Graphics.DrawLine(_HiLitePen, 4 + _ArrowLeft, 1, 7 + _ArrowLeft, 4)
        e.Graphics.DrawLine(_HiLitePen, 1 + _ArrowLeft, 6, 7 + _ArrowLeft, 6)
    End Sub

    Private Sub SliderArrow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = MouseButtons.Left Then
            _ArrowLeft = e.X
            _ArrowLeft = _ArrowLeft - 4
            ' Testing e.X below 4 is the same as the shifted value being negative. The right clamp
            ' keeps the pointer's last column at Width - 1, so with Width 109 a drag at e.X 54
            ' gives _ArrowLeft 50 and Value 50/100 = 0.5.
            If e.X < 4 Then _ArrowLeft = 0
            If _ArrowLeft > Me.Width - 9 Then _ArrowLeft = Me.Width - 9
            Me.Invalidate()

            'Raise event
            RaiseEvent ValueChanged(Me.Value)
        End If
    End Sub

    Private Sub SliderArrow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Click has no coordinates, so the cursor's screen position is read now and mapped into
        ' client space; subtracting 4 centres the pointer on it.
        _ArrowLeft = PointToClient(New Point(Control.MousePosition.X, Control.MousePosition.Y)).X
        _ArrowLeft = _ArrowLeft - 4
        If _ArrowLeft < 0 Then _ArrowLeft = 0
        If _ArrowLeft > Me.Width - 9 Then _ArrowLeft = Me.Width - 9
        Me.Invalidate()

        'Raise event
        RaiseEvent ValueChanged(Me.Value)
    End Sub

    Private _Value As Single
    Private _ArrowLeft As Integer
    Public Property [Value]() As Single
        Get

            Dim Left As Integer = _ArrowLeft
            ' Max equals the right clamp, Width - 9, so a clamped pointer gives 0 at the left edge
            ' and 1 at the right.
            Dim Max As Integer = Me.Width - 5 - 4

            If Left < 0 Then Return 0

            _Value = (Left / Max)
            Return _Value

        End Get
        Set(ByVal Value As Single)

            If Value = 0 Then
                _ArrowLeft = 0
            Else
                Dim Max As Integer = Me.Width - 5 - 4
                ' Inverse of the getter: the fraction is scaled by Width - 9 and converted to
                ' Integer. The result is not clamped, and ValueChanged receives the value passed
                ' in.
                _ArrowLeft = (Value * Max)
            End If

            Me.Invalidate()

            'Raise event
            RaiseEvent ValueChanged(Value)

        End Set
    End Property

    Public Property X() As Integer
        Get
            X = _ArrowLeft + 4
        End Get
        Set(ByVal Value As Integer)
            ' X is the pointer's centre column, so this subtracts the same 4 that X's getter adds.
            _ArrowLeft = Value - 4
            Me.Invalidate()

            'Raise event
            RaiseEvent ValueChanged(Me.Value)

        End Set
    End Property

    Public Delegate Sub ValueChangedEventHandler(ByVal Value As Single)
    Public Event ValueChanged As ValueChangedEventHandler

End Class
