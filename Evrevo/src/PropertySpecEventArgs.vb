''' <summary>
''' Carries the property a PropertyBag's GetValue or SetValue is about, and its value: a GetValue
''' handler sets Value, a SetValue handler reads it.
''' </summary>
Public Class PropertySpecEventArgs
    Inherits EventArgs

    Private _Property As PropertySpec
    Public Value As Object

    Public Sub New(ByVal [Property] As PropertySpec, ByVal Value As Object)
        _Property = [Property]
        Me.Value = Value
    End Sub

    Public ReadOnly Property [Property]() As PropertySpec
        Get
            Return _Property
        End Get
    End Property
End Class
