''' <summary>
''' A Windows Forms TextBox subclass that adds no members of its own.
''' </summary>
Public Class KTextBox
    Inherits System.Windows.Forms.TextBox

End Class
