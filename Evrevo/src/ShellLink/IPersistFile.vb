Imports System.Runtime.InteropServices

Namespace ShellLink
''' <summary>
''' The GUID is the standard IPersistFile interface ID. Methods must stay in this order, with
''' GetClassID from IPersist first, because COM calls go by vtable position.
''' </summary>
<ComImportAttribute(), Guid("0000010B-0000-0000-C000-000000000046"), InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IPersistFile

    ' Inherited members:

    ' Retrieves the class identifier (CLSID) of an object. 
    Sub GetClassID(<Out()> ByRef pClassID As System.Guid)

    ' Checks an object for changes since it was last saved. 
    <PreserveSig()> _
    Function IsDirty() As Integer

    ' New Members:

    ' File related methods 
    Sub Load(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFileName As String, ByVal dwMode As Integer)
    Sub Save(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFileName As String, <MarshalAs(UnmanagedType.Bool)> ByVal fRemember As Boolean)
    Sub SaveCompleted(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFileName As String)
    ''' <summary>
    ''' The returned string is allocated with CoTaskMemAlloc; read it with Marshal.PtrToStringUni
    ''' and free it with Marshal.FreeCoTaskMem.
    ''' </summary>
    Sub GetCurFile(ByRef ppszFileName As IntPtr)

End Interface

End Namespace
