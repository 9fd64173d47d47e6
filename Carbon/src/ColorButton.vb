''' <summary>
''' Button showing DialogColor in a square child panel at its left edge. Right-aligned text keeps
''' the label clear of the swatch.
''' </summary>
Public Class ColorButton

    'Set inital property values
    Private _DialogColor As Color = Color.Black

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Set standard properties
        Me.FlatStyle = FlatStyle.System
        Me.TextAlign = ContentAlignment.MiddleRight

        'Set up the child color panel
        _ColorPanel = New ColorPanel
        ' Square with a 4-pixel margin, sized from the button height at construction only.
        _ColorPanel.Height = Me.Height - 8
        _ColorPanel.Width = _ColorPanel.Height
        _ColorPanel.Location = New Point(5, 4)
        _ColorPanel.BackColor = _DialogColor
        Me.Controls.Add(_ColorPanel)
    End Sub

    Private _ColorPanel As ColorPanel
    Public Property DialogColor() As Color
        Get
            Return _DialogColor
        End Get
        Set(ByVal Value As Color)
            _DialogColor = Value
            _ColorPanel.BackColor = Value
        End Set
    End Property

End Class
