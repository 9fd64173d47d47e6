Partial Class CControls
  Inherits System.Windows.Forms.Form

  'Required by the Windows Form Designer 
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer 
  'It can be modified using the Windows Form Designer.   
  'Do not modify it using the code editor. 
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    AutoScaleBaseSize = New System.Drawing.Size(9, 27)
    ClientSize = New System.Drawing.Size(292, 266)
    ControlBox = False
    Font = New System.Drawing.Font("Zurich BT", 14, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    MaximizeBox = False
    MinimizeBox = False
    Name = "CControls"
    ShowInTaskbar = False
    StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Text = "Evrevo Control Wnd"
    TransparencyKey = System.Drawing.SystemColors.Control

  End Sub

End Class
