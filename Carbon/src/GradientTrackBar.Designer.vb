Partial Class GradientTrackBar
    Inherits System.Windows.Forms.PictureBox

    Private components As System.ComponentModel.IContainer

    'remember to dispose of the components properly
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            _GradBrush.Dispose() : _GradBrush = Nothing
            _BorderPen.Dispose() : _BorderPen = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
