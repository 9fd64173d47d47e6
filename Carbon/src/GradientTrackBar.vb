''' <summary>
''' Draws a fixed 103x7 gradient bar: a 3D border around the whole area, a left-to-right gradient in
''' the inner 99x4 strip, and a black outline around that strip. Reset changes the gradient colours
''' and repaints.
''' </summary>
Public Class GradientTrackBar

    Private _GradBrush As Drawing2D.LinearGradientBrush
    Private _BorderPen As Pen
    Private _StartColor As Color
    Private _EndColor As Color

    Public Sub New()
        MyBase.new()

        MyBase.SetStyle(ControlStyles.DoubleBuffer, True)
        MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
        MyBase.SetStyle(ControlStyles.UserPaint, True)
        InitializeComponent()

        Me.Width = 103
        Me.Height = 7
        _BorderPen = New Pen(Color.Black)

        Dim r As New Rectangle(2, 2, 99, 4)
        ' The brush is cached and reused on every paint. It is built from whatever the colour
        ' fields hold at this point, until Reset replaces it.
        _GradBrush = New Drawing2D.LinearGradientBrush(r, _StartColor, _EndColor, 0.0F, False)

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim BaseRect As Rectangle = Nothing
        BaseRect = New Rectangle(0, 0, 103, 7)
        ControlPaint.DrawBorder3D(e.Graphics, BaseRect)
        BaseRect = New Rectangle(2, 2, 99, 4)
        e.Graphics.FillRectangle(_GradBrush, BaseRect)

        BaseRect = New Rectangle(1, 1, 100, 5)
        e.Graphics.DrawRectangle(_BorderPen, BaseRect)

    End Sub

    Public Sub Reset(ByVal StartColor As Color, ByVal EndColor As Color)
        _StartColor = StartColor
        _EndColor = EndColor
        Dim r As New Rectangle(2, 2, 99, 4)
        ' The old brush is disposed before the new one is made, and Invalidate queues a repaint
        ' with the new colours.
        _GradBrush.Dispose()
        _GradBrush = New Drawing2D.LinearGradientBrush(r, _StartColor, _EndColor, 0.0F, False)
        Invalidate()
    End Sub

End Class
