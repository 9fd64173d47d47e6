''' <summary>
''' Draws a fixed 103x7 strip with a red, yellow, green, cyan, blue, magenta, red hue gradient
''' inside a 3D border and a black outline. The constructor builds the gradient brush and the pen
''' once and keeps them in fields. OnPaint only reuses them, so a resize redraws the strip without
''' rebuilding the gradient.
''' </summary>
Public Class ColorTrackBar

    Public Sub New()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Width = 103
        Me.Height = 7

        Dim Rec As New Rectangle(0, 0, 99, 4)
        _GradBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Rec, System.Drawing.Color.Blue, System.Drawing.Color.Red, 0.0!)

        Dim colors() As System.Drawing.Color = {Color.Red, Color.Yellow, _
            Color.FromArgb(0, 255, 0), Color.Cyan, Color.Blue, _
            Color.Magenta, Color.Red}
        ' These stop positions match the ColorBar hue rows, so both controls place each hue at the
        ' same fraction of their width.
        Dim positions() As Single = {0.0F, 0.1667F, 0.3372F, _
        0.502F, 0.6686F, 0.8313F, 1.0F}
        _ColorBlend = New System.Drawing.Drawing2D.ColorBlend
        _ColorBlend.Colors = colors
        _ColorBlend.Positions = positions

        _GradBrush.InterpolationColors = _ColorBlend

        _BorderPen = New Pen(Color.Black)
    End Sub

    Private _GradBrush As Drawing2D.LinearGradientBrush
    Private _BorderPen As Pen
    Private _ColorBlend As New Drawing2D.ColorBlend
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim Rec As New Rectangle(0, 0, 103, 7)
        ControlPaint.DrawBorder3D(e.Graphics, Rec)

        Rec = New Rectangle(2, 2, 99, 4)
        e.Graphics.FillRectangle(_GradBrush, Rec)

        Rec = New Rectangle(1, 1, 100, 5)
        e.Graphics.DrawRectangle(_BorderPen, Rec)

    End Sub

End Class
