''' <summary>
''' Label whose defaults are a transparent background and no border.
''' </summary>
Public Class Label

    Public Sub New()
        MyBase.New()
        ' – Set default style to greatly reduce flicker.
        SetDefaultControlStyles()
        'Set a custom set of default values
        customInitialisation()

        InitializeComponent()

    End Sub

    Private Sub SetDefaultControlStyles()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, False)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)                 'user handling of painting events
        ' This style must be set before BackColor is set to Transparent, or that assignment
        ' throws. That is why the styles are set before customInitialisation.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    Private Sub customInitialisation()
        Me.SuspendLayout()
        MyBase.BackColor = Color.Transparent
        BorderStyle = Windows.Forms.BorderStyle.None
        Me.ResumeLayout(False)
    End Sub

End Class
