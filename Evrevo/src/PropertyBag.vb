Imports System.ComponentModel

''' <summary>
''' An object for a PropertyGrid whose properties are the PropertySpecs in Properties. The grid
''' reads and writes them through the GetValue and SetValue events, whose sender is the bag;
''' Name tells the handlers which bag that is.
''' </summary>
Public Class PropertyBag
    Implements ICustomTypeDescriptor

    ''' <summary>
    ''' Passed to the GetValue and SetValue handlers only as part of the sender, so a handler reads
    ''' it from the bag it receives.
    ''' </summary>
    Public Name As String
    ''' <summary>
    ''' GetProperties builds new descriptors from this list on every call, so specs added or removed
    ''' later appear the next time the grid asks, in list order.
    ''' </summary>
    Public ReadOnly Properties As New Generic.List(Of PropertySpec)

    Public Event GetValue As PropertySpecEventHandler
    Public Event SetValue As PropertySpecEventHandler

    ''' <summary>
    ''' Private, but the nested PropertySpecDescriptor calls it; nested classes may reach the outer
    ''' class's private members.
    ''' </summary>
    Private Sub OnGetValue(ByVal e As PropertySpecEventArgs)
        RaiseEvent GetValue(Me, e)
    End Sub

    Private Sub OnSetValue(ByVal e As PropertySpecEventArgs)
        RaiseEvent SetValue(Me, e)
    End Sub

    ''' <summary>
    ''' Stands for one PropertySpec of a bag, with its category and description as attributes. Its
    ''' Name holds the category too, since specs of different categories may share a name (Mono's
    ''' grid merges entries of one name); the grid shows DisplayName, the spec's own name.
    ''' </summary>
    Private Class PropertySpecDescriptor
        Inherits PropertyDescriptor

        Private _Bag As PropertyBag
        Private _Spec As PropertySpec

        Public Sub New(ByVal Bag As PropertyBag, ByVal Spec As PropertySpec)
            ' For example, category "Display" and name "Width" give the internal name
            ' "Display\Width", while the grid still shows "Width".
            MyBase.New(Spec.Category & "\" & Spec.Name, New Attribute() {New CategoryAttribute(Spec.Category), New DescriptionAttribute(Spec.Description)})
            _Bag = Bag
            _Spec = Spec
        End Sub

        Public Overrides ReadOnly Property DisplayName() As String
            Get
                Return _Spec.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                ' Ties the descriptor to PropertyBag instances, the objects the grid passes as
                ' component.
                Return GetType(PropertyBag)
            End Get
        End Property

        ''' <summary>
        ''' Every spec is editable in the grid; a handler that ignores SetValue is the only way a
        ''' value stays unchanged.
        ''' </summary>
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return _Spec.Type
            End Get
        End Property

        ''' <summary>
        ''' With no reset support, the grid offers no reset for any spec, and ResetValue below does
        ''' nothing.
        ''' </summary>
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        ''' <summary>
        ''' No value is reported as needing serialization.
        ''' </summary>
        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' The component argument is ignored, and the bag captured in the constructor is used. The
        ''' value starts as Nothing, so the grid gets Nothing unless a GetValue handler puts a value
        ''' in e.Value.
        ''' </summary>
        Public Overrides Function GetValue(ByVal component As Object) As Object
            Dim e As New PropertySpecEventArgs(_Spec, Nothing)
            _Bag.OnGetValue(e)
            Return e.Value
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            ' With no SetValue handler attached, the new value is dropped.
            _Bag.OnSetValue(New PropertySpecEventArgs(_Spec, value))
        End Sub
    End Class

#Region "ICustomTypeDescriptor"

    Private Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' Passing Nothing gives an empty, writable collection. The attributes filter is not
        ' applied; every spec is returned.
        Dim Descriptors As New PropertyDescriptorCollection(Nothing)
        For Each Spec As PropertySpec In Properties
            Descriptors.Add(New PropertySpecDescriptor(Me, Spec))
        Next
        Return Descriptors
    End Function

    Private Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' The parameterless form goes through the same path, so both give the same descriptors.
        Return GetProperties(Nothing)
    End Function

    Private Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' The bag owns every descriptor, so the grid hands the bag back as the component in
        ' GetValue and SetValue.
        Return Me
    End Function

    Private Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' Passing True skips this custom type descriptor, so the call does not recurse back into
        ' this class; the same holds for the calls below.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Private Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Private Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Private Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Private Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Private Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        ' No spec is marked as the default property.
        Return Nothing
    End Function

    Private Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Private Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Private Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

#End Region

End Class
