''' <summary>
''' Panel that paints only a sunken 3D border; the swatch fill comes from BackColor, which
''' ColorButton sets.
''' </summary>
Public Class ColorPanel

    Public Sub New()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim Rec As New Rectangle(0, 0, Me.Width, Me.Height)
        ControlPaint.DrawBorder3D(e.Graphics, Rec)
    End Sub
End Class
