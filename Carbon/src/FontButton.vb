Public Class FontButton

    Private _DialogFont As Font
    Public Property DialogFont() As Font
        Get
            Return _DialogFont
        End Get
        Set(ByVal value As Font)
            ' The previously assigned font is disposed, so callers must not keep using it. The
            ' value must not be Nothing.
            ' The button's font was made by the previous set too, so it goes once it is replaced.
            Dim oldFont As Font = Nothing
            If _DialogFont IsNot Nothing Then
                _DialogFont.Dispose()
                oldFont = Me.Font
            End If
            _DialogFont = value
            ' Only the family and style come from the value. The button keeps its own size
            ' truncated to whole points, for example 8.25 becomes 8.
            Dim intFontSize As Integer = CInt(Me.Font.Size)
            Me.Font = New Drawing.Font(value.Name, intFontSize, value.Style)
            If oldFont IsNot Nothing Then oldFont.Dispose()
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FlatStyle = Windows.Forms.FlatStyle.System
    End Sub

End Class
