' Stand-in: the Microsoft.Vsa interfaces and enums that 004's VSAEngine uses (Microsoft.Vsa is in neither net48's
' reference set nor Mono), with only the members it calls or implements.
Namespace Microsoft.Vsa

    Public Interface IVsaSite
        Sub GetCompiledState(ByRef pe() As Byte, ByRef debugInfo() As Byte)
        Function GetEventSourceInstance(ByVal itemName As String, ByVal eventSourceName As String) As Object
        Function GetGlobalInstance(ByVal name As String) As Object
        Sub Notify(ByVal notify As String, ByVal info As Object)
        Function OnCompilerError(ByVal [error] As IVsaError) As Boolean
    End Interface

    Public Interface IVsaError
        ReadOnly Property Description() As String
        ReadOnly Property EndColumn() As Integer
        ReadOnly Property Line() As Integer
        ReadOnly Property LineText() As String
        ReadOnly Property Number() As Integer
        ReadOnly Property Severity() As Integer
        ReadOnly Property SourceItem() As IVsaItem
        ReadOnly Property SourceMoniker() As String
        ReadOnly Property StartColumn() As Integer
    End Interface

    ''' <summary>
    ''' Empty in this stub, unlike the library's IVsaItem, which has Name, ItemType, IsDirty,
    ''' GetOption and SetOption; code here can tell items apart only by their class.
    ''' </summary>
    Public Interface IVsaItem
    End Interface

    Public Interface IVsaItems
        Function CreateItem(ByVal name As String, ByVal itemType As VsaItemType, ByVal itemFlag As VsaItemFlag) As IVsaItem
        Sub Remove(ByVal name As String)
    End Interface

    Public Interface IVsaEngine
        Property RootMoniker() As String
        Property Site() As IVsaSite
        Property RootNamespace() As String
        ReadOnly Property Items() As IVsaItems
        ReadOnly Property Assembly() As System.Reflection.Assembly
        Sub InitNew()
        Sub SetOption(ByVal name As String, ByVal value As Object)
        Function Compile() As Boolean
        Sub Run()
        Sub Reset()
        Sub RevokeCache()
        Sub Close()
    End Interface

    Public Enum VsaItemType
        Reference
        AppGlobal
        Code
    End Enum

    Public Enum VsaItemFlag
        None
        [Module]
    End Enum

End Namespace
