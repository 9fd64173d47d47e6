Imports WeifenLuo.WinFormsUI

Partial Class DebugConsole
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents dockPanel As WeifenLuo.WinFormsUI.DockPanel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.dockPanel = New WeifenLuo.WinFormsUI.DockPanel
        Me.SuspendLayout()
        '
        'dockPanel
        '
        Me.dockPanel.ActiveAutoHideContent = Nothing
        Me.dockPanel.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.dockPanel.Location = New System.Drawing.Point(0, 0)
        Me.dockPanel.Name = "dockPanel"
        Me.dockPanel.Size = New System.Drawing.Size(400, 272)
        Me.dockPanel.TabIndex = 0
        '
        'DebugConsole
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(520, 266)
        Me.Controls.Add(Me.dockPanel)
        Me.MinimumSize = New System.Drawing.Size(528, 300)
        Me.Name = "DebugConsole"
        Me.Text = "DebugConsole"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
