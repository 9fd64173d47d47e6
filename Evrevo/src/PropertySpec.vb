''' <summary>
''' One property that a PropertyBag shows in a PropertyGrid: its name, type, category and
''' description. The value is not kept here; the bag asks for it through its events.
''' </summary>
Public Class PropertySpec
    Public Name As String
    Public Type As Type
    Public Category As String
    Public Description As String

    Public Sub New(ByVal Name As String, ByVal Type As Type, ByVal Category As String, ByVal Description As String)
        Me.Name = Name
        Me.Type = Type
        Me.Category = Category
        Me.Description = Description
    End Sub
End Class
