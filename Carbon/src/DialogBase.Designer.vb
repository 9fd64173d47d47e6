Partial Class DialogBase
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Name = "DialogBase"

    End Sub

End Class
