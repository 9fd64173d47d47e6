Partial Class DebugTab
    Inherits WeifenLuo.WinFormsUI.DockContent

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    Private Sub InitializeComponent()
        Me._ContextMenu = New System.Windows.Forms.ContextMenu
        Me._ContextClear = New System.Windows.Forms.MenuItem
        Me._ContextCopy = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me._ContextAll = New System.Windows.Forms.MenuItem
        Me._ContextSave = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        '
        '_ContextMenu
        '
        Me._ContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._ContextSave, Me.MenuItem2, Me._ContextClear, Me._ContextCopy, Me.MenuItem3, Me._ContextAll})
        '
        '_ContextClear
        '
        Me._ContextClear.Index = 2
        Me._ContextClear.Text = "Clear"
        '
        '_ContextCopy
        '
        Me._ContextCopy.Index = 3
        Me._ContextCopy.Text = "Copy"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 4
        Me.MenuItem3.Text = "-"
        '
        '_ContextAll
        '
        Me._ContextAll.Index = 5
        Me._ContextAll.Text = "Select All"
        '
        '_ContextSave
        '
        Me._ContextSave.Index = 0
        Me._ContextSave.Text = "Save Buffer"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'DebugTab
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Name = "DebugTab"

    End Sub

#End Region

    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents _ContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents _ContextSave As System.Windows.Forms.MenuItem
    Friend WithEvents _ContextClear As System.Windows.Forms.MenuItem
    Friend WithEvents _ContextAll As System.Windows.Forms.MenuItem
    Friend WithEvents _ContextCopy As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem

End Class
