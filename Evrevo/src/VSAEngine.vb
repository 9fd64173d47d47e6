#Region " Directives "
Imports Microsoft.Vsa
Imports System.Reflection
Imports Microsoft.JScript.Vsa
Imports Microsoft.VisualBasic.Vsa
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.CodeDom.Compiler
Imports System.CodeDom
#End Region

''' <summary>
''' This class handles running both Jscript.net and vb.net code in a VSA Engine. All syntaxes used are .net
''' </summary>
Public Class VSAEngine
    Implements Microsoft.Vsa.IVsaSite, IDisposable

#Region " Declares "
    ''' <summary>
    ''' Created by the Language setter, which must run before AddCode, AddObject or Start; Dispose
    ''' resets, closes and clears it.
    ''' </summary>
    Private _Engine As IVsaEngine
    Private _VBCodeItem As VsaCodeItem
    ''' <summary>
    ''' Held as Object and used late-bound, so setting SourceText on it is resolved at run time.
    ''' </summary>
    Private _JSCodeItem As Object
    Private _Assembly As System.Reflection.Assembly
    Private _Type As Type
    Private _Language As String
    ''' <summary>
    ''' Host objects keyed by the global name given to AddObject; GetGlobalInstance answers the
    ''' engine from here, so an unknown name yields Nothing.
    ''' </summary>
    Private _Objects As Hashtable
    ''' <summary>
    ''' Public methods of the compiled WidgetScript type, filled by Start; ProcExists searches this
    ''' array, so Run needs Start to have run first.
    ''' </summary>
    Private _Methods() As MethodInfo
    Private _WidgetPath As String
    ''' <summary>
    ''' File names of reference DLLs copied into _AppPath by AddReference, so that Dispose can
    ''' delete them again.
    ''' </summary>
    Private _Assemblies As ArrayList
    Private _AppPath As String
#End Region

#Region " Properties "
    ''' <summary>
    ''' Carries compiler errors from OnCompilerError, run-time errors from Run, and the
    ''' copy-permission error from AddReference.
    ''' </summary>
    Public Delegate Sub ErrorEventHandler(ByVal [error] As Microsoft.Vsa.IVsaError)

    Public Event [Error] As ErrorEventHandler
    ''' <summary>
    ''' Fallback procedure name for Run when it is passed Nothing; Run clears it once that procedure
    ''' is found to exist.
    ''' </summary>
    Public Method As String
#End Region

#Region " Methods "
    Public Sub New()
        _Objects = New Hashtable
        _Assemblies = New ArrayList
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Returns early when Language was never set, since then there is no engine to close and
        ' AddReference has copied nothing.
        GC.SuppressFinalize(Me)
        If _Engine Is Nothing Then Exit Sub
        _Engine.Reset()
        _Engine.RevokeCache()
        _VBCodeItem = Nothing
        _JSCodeItem = Nothing
        _Engine.Close()
        _Engine = Nothing

        Dim szAssembly As String
        Dim info As IO.FileInfo
        If Not _Assemblies Is Nothing Then
            For Each szAssembly In _Assemblies
                ' Each recorded name is resolved against _AppPath, where AddReference put the
                ' copy; a failed delete is ignored so the remaining files are still tried.
                info = New IO.FileInfo(_AppPath & "/" & szAssembly)
                Try
                    If info.Exists Then info.Delete()
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ' starts the classes running in the compiled instance
    Public Sub Start()
        ' Needs a successful AddCode first; the type name below joins the RootNamespace set in
        ' Language with the "WidgetScript" item name from AddCode, and the lookup ignores case and
        ' throws if the type is missing.
        _Engine.Run()
        _Assembly = _Engine.Assembly
        _Type = _Engine.Assembly.GetType("Evrevo.VSAEngine.WidgetScript", True, True)
        _Methods = _Type.GetMethods()
    End Sub

    ' checks if the specified process exists
    Private Function ProcExists(ByVal szProcName As String) As Boolean
        ' Compares names exactly and case-sensitively, so any overload with that name counts as a
        ' match.
        Dim x As Integer

        Dim mi As MethodInfo
        For x = 0 To _Methods.Length - 1
            mi = _Methods(x)

            If mi.Name = szProcName Then
                mi = Nothing
                Return True
            End If
        Next

        Return False
    End Function

    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(ByVal Value As String)

            _Language = Value

            ' Only "vb.net" and "jscript.net", in any case, choose an engine; any other value
            ' keeps the current _Engine, which on a new instance is Nothing, so the lines below
            ' would throw.
            Select Case Value.ToLower
                Case "vb.net"
                    _Engine = New Microsoft.VisualBasic.Vsa.VsaEngine
                Case "jscript.net"
                    _Engine = New Microsoft.JScript.Vsa.VsaEngine
            End Select

            Dim rootMoniker As String

            ' This is the name for the WidgetScript Module. 
            Dim str As New System.Text.StringBuilder
            Dim guid As System.Guid = System.Guid.NewGuid
            str.Append("evrevo://")
            str.Append(guid.ToString)
            rootMoniker = str.ToString
            str = Nothing

            ' Set the RootMoniker property of the vsaEngine to the value 
            ' that you computed above.
            _Engine.RootMoniker = rootMoniker
            ' Set the Site property. This step is necessary if you decide  
            ' to make your class Host an IVsaSite.
            _Engine.Site = Me

            ' Initialize the vsaEngine.
            _Engine.InitNew()

            ' Start looks the compiled type up by this namespace, so the two must stay in step.
            _Engine.RootNamespace = "Evrevo.VSAEngine"

            str = Nothing

            _Engine.SetOption("Fast", True)
            _Engine.SetOption("autoRef", True)
        End Set
    End Property

    ' add refereces that the design should include
    Private Sub AddReference(ByVal RefName As String)
        Dim bSystemFile As Boolean
        Dim str As New System.Text.StringBuilder
        ' Strips ".dll" from anywhere in the name and then appends it once, so "System.Data" and
        ' "System.Data.dll" both become "System.Data.dll".
        str.Append(RefName.Replace(".dll", ""))
        str.Append(".dll")
        RefName = str.ToString
        Try
            Dim bValid As Boolean
            Dim itemToAdd As VsaReferenceItem
            ' A relative name is resolved against the current directory; only a file found there
            ' is copied into _AppPath.
            Dim dll As New IO.FileInfo(RefName)
            If RefName.EndsWith(".dll") Then
                If dll.Exists Then
                    bValid = True
                    bSystemFile = True
                End If
            Else
                bValid = True
            End If
            ' The reference item is created whether or not the file was found, so framework names
            ' like "system.dll" are left for the engine to resolve.
            itemToAdd = CType(_Engine.Items.CreateItem(RefName, VsaItemType.Reference, VsaItemFlag.None), VsaReferenceItem)
            If bSystemFile Then
                Try
                    ' An IOException, such as the file already being in _AppPath, is ignored; any
                    ' other failure removes the reference and reports the permission message
                    ' through Error.
                    dll.CopyTo(_AppPath & "\" & dll.Name)
                    _Assemblies.Add(dll.Name)
                Catch ex As IOException
                Catch ex As Exception
                    Dim strError As String
                    Dim vsaErr As VsaError
                    strError = "Your user account does not have the required permissions to run this widget." & vbCrLf & vbCrLf & "This widget requires that Evrevo have access to copy a file into its installation directory."
                    vsaErr = New VsaError(strError, String.Empty, 0, 0, 0)
                    _Engine.Items.Remove(RefName)
                    RaiseEvent [Error](vsaErr)
                End Try
            End If
            itemToAdd.AssemblyName = RefName
        Catch ex As Exception
            ' Any failure while creating or naming the item removes the item by that name and is
            ' not reported.
            _Engine.Items.Remove(RefName)
        End Try
    End Sub

    ' add the script code to the design and attempt compilation
    Public Function AddCode(ByVal Script As String) As Boolean

        ' Requires Language to be set first, since _Language is Nothing until then.
        If _Language.ToLower = "vb.net" Then

            AddReference("system")
            AddReference("mscorlib")

            ' Script is passed ByRef, so header lines naming WidgetPath that ParseReferences
            ' removes are also gone from the source compiled below.
            ParseReferences(Script)

            _VBCodeItem = CType(_Engine.Items.CreateItem("WidgetScript", VsaItemType.Code, VsaItemFlag.Module), VsaCodeItem)

            Dim str As New System.Text.StringBuilder
            ' The two lines added here shift compiler-reported line numbers by two against the
            ' widget's own script.
            str.Append("Option Strict Off")
            str.Append(vbCrLf)
            str.Append(vbCrLf)
            str.Append(Script)
            _VBCodeItem.SourceText = str.ToString
            str = Nothing

        ElseIf _Language.ToLower = "jscript.net" Then
            _JSCodeItem = _Engine.Items.CreateItem("WidgetScript", Microsoft.Vsa.VsaItemType.Code, VsaItemFlag.Module)
            _JSCodeItem.SourceText = Script
        End If
        ' Compile errors arrive through OnCompilerError and so through the Error event; the
        ' Boolean returned only tells whether compilation succeeded.
        Return _Engine.Compile()
    End Function

    ' adds a new item to the VSAengine, who's value can be manipulated from the host
    Public Function AddObject(ByVal szName As String, ByRef obj As Object, Optional ByVal AddMembers As Boolean = True) As Object
        Dim item As Object

        ' Call before AddCode so that the script can refer to szName when it is compiled; at run
        ' time the engine fetches the object through GetGlobalInstance.
        item = _Engine.Items.CreateItem(szName, VsaItemType.AppGlobal, VsaItemFlag.None)

        ' Set the AppGlobal as an Object. This is how you would access the 
        ' object from within your code.
        item.TypeString = "Object"

        ' Add the entry and it's object to a hashtable
        _Objects.Add(szName, obj)

    End Function

    Private Sub ParseReferences(ByRef Script As String)
        Dim pos As Integer
        Dim referenceKey As String
        Dim commentKey As String
        Dim header As String
        Dim reference As String
        Dim line As String
        Select Case _Language.ToLower
            Case "jscript.net"
                ' The JScript search is case-sensitive and needs the lowercase text, while the VB
                ' search ignores case; if it is not found, pos is -1 and the header below is
                ' empty, so no references are added.
                pos = Script.IndexOf("module widgetscript")
                referenceKey = "using"
                commentKey = "// "
            Case Else
                pos = Script.IndexOf("Module WidgetScript", StringComparison.OrdinalIgnoreCase)
                referenceKey = "Imports"
                commentKey = "' "
        End Select
        header = Script.Substring(0, Math.Max(pos, 0))
        ' Splitting on CR alone leaves a LF at the start of the following pieces, which the
        ' Replace calls below remove.
        Dim referenceLines() As String = header.Split(CType(vbCr, Char))
        Dim i As Integer
        For i = 0 To referenceLines.Length - 1
            reference = referenceLines(i)
            reference = reference.Replace(vbCr, String.Empty)
            reference = reference.Replace(vbLf, String.Empty)
            reference = reference.Replace(vbCrLf, String.Empty)
            line = reference
            ' The keyword test is case-sensitive and matches anywhere in the line; every
            ' occurrence of the keyword is removed before the rest is taken as the reference name.
            If reference.IndexOf(referenceKey) >= 0 Then
                reference = reference.Replace(referenceKey, String.Empty)
                reference = reference.Trim()
                reference = reference.TrimStart()
                If reference.Length > 0 AndAlso reference.Substring(0, 1) = " " Then
                    reference = reference.Substring(1, reference.Length - 1)
                End If
                ' With WidgetPath "C:\w", the line "Imports #WidgetPath#\Helper" becomes
                ' "C:\w\Helper", which AddReference turns into "C:\w\Helper.dll".
                reference = reference.Replace("#WidgetPath#", _WidgetPath)
                AddReference(reference)
                ' Lines naming the widget path are removed from the script (the first matching
                ' text only), so the compiler never sees a file path in an Imports or using line.
                If line.IndexOf("WidgetPath") > 0 Then
                    Dim idx As Integer = Script.IndexOf(line)
                    Script = Script.Remove(idx, line.Length)
                End If
            End If
        Next
    End Sub

    ' runs an entry point in the compiles item in the vsa engine
    Public Sub Run(ByVal szProc As String, ByVal ParamArray Parameters() As System.Object)
        ' A caller can set Method and pass Nothing to run that procedure; it is cleared only once
        ' the procedure is found.
        If szProc Is Nothing Then szProc = Method

        ' see if our specified class exists, if not leave
        If Not ProcExists(szProc) Then Exit Sub

        Method = Nothing

        ' Get the type for the proc entry point
        Dim cm As MethodInfo = _Type.GetMethod(szProc)

        ' Does our method not exist ?
        If cm Is Nothing Then Exit Sub

        Dim ve As VsaError

        ' Invoked with no target, which works because the members of a compiled module are shared.
        Try
            ' run our proc
            cm.Invoke(Nothing, Parameters)
        Catch ex As Exception
            ' The script's own exception comes inside the one Invoke throws; a wrong number or
            ' type of parameters comes by itself.
            If Not ex.InnerException Is Nothing Then ex = ex.InnerException
            If _Language.ToLower = "jscript.net" And TypeOf ex Is Microsoft.JScript.JScriptException Then
                Dim je As Microsoft.JScript.JScriptException = CType(ex, Microsoft.JScript.JScriptException)
                ' JScript errors keep their own number, line and column; other errors use -1000
                ' for all three, and in both cases the stack trace travels in LineText.
                ve = New VsaError(je.Description, je.StackTrace, CInt(je.ErrorNumber), je.Line, je.Column)
            Else
                ve = New VsaError(ex.Message, ex.StackTrace, -1000, -1000, -1000)
            End If
            RaiseEvent [Error](ve)
        End Try

    End Sub

#End Region

#Region " IVsaSite Members "

    Public Sub GetCompiledState(ByRef pe() As Byte, ByRef debugInfo() As Byte) Implements IVsaSite.GetCompiledState
        Trace.WriteLine("IVsaSite.GetCompiledState()")
        ' Returning no bytes gives the engine no stored image or debug data.
        pe = Nothing
        debugInfo = Nothing
    End Sub

    Public Function GetEventSourceInstance(ByVal itemName As String, ByVal eventSourceName As String) As Object Implements Microsoft.Vsa.IVsaSite.GetEventSourceInstance
        Return Me
    End Function

    Public Function GetGlobalInstance(ByVal name As String) As Object Implements Microsoft.Vsa.IVsaSite.GetGlobalInstance
        ' Hashtable lookup: a name never passed to AddObject gives Nothing rather than throwing.
        Return _Objects(name)
    End Function

    Public Sub Notify(ByVal notify As String, ByVal info As Object) Implements Microsoft.Vsa.IVsaSite.Notify

    End Sub

    Public Function OnCompilerError(ByVal [error] As Microsoft.Vsa.IVsaError) As Boolean Implements Microsoft.Vsa.IVsaSite.OnCompilerError
        ' Passes each compiler error to the host as it is reported; the function returns the
        ' default False.
        RaiseEvent [Error]([error])
    End Function

#End Region

#Region " Properties "

    Public Property AppPath() As String
        Get
            Return _AppPath
        End Get
        Set(ByVal Value As String)
            ' Target folder for copied reference DLLs and where Dispose looks for them to delete.
            _AppPath = Value
        End Set
    End Property

    Public Property WidgetPath() As String
        Get
            Return _WidgetPath
        End Get
        Set(ByVal Value As String)
            ' Text that replaces "#WidgetPath#" in the script's reference lines during
            ' ParseReferences.
            _WidgetPath = Value
        End Set
    End Property

#End Region
End Class

#Region " VsaError "

Public Class VsaError
    Implements Microsoft.Vsa.IVsaError
    Private _Desc As String
    Private _Line As String
    Private _LineText As String
    Private _EndColumn As Integer
    Private _StartColumn As Integer
    Private _Number As Integer

    Public Sub New(ByVal Desc As String, ByVal LineText As String, ByVal number As Integer, ByVal line As Integer, ByVal column As Integer)
        _Desc = Desc
        _LineText = LineText
        _Number = number
        ' The line is stored as text and turned back into an Integer by the Line property.
        _Line = CStr(line)
        _StartColumn = column
    End Sub
    Public ReadOnly Property Description() As String Implements Microsoft.Vsa.IVsaError.Description
        Get
            Return _Desc
        End Get
    End Property

    Public ReadOnly Property EndColumn() As Integer Implements Microsoft.Vsa.IVsaError.EndColumn
        Get
            ' Never assigned by the constructor, so this is always 0.
            Return _EndColumn
        End Get
    End Property

    Public ReadOnly Property Line() As Integer Implements Microsoft.Vsa.IVsaError.Line
        Get
            Return CInt(_Line)
        End Get
    End Property

    Public ReadOnly Property LineText() As String Implements Microsoft.Vsa.IVsaError.LineText
        Get
            Return _LineText
        End Get
    End Property

    Public ReadOnly Property Number() As Integer Implements Microsoft.Vsa.IVsaError.Number
        Get
            Return _Number
        End Get
    End Property

    Public ReadOnly Property Severity() As Integer Implements Microsoft.Vsa.IVsaError.Severity
        Get
            ' Every error built here reports severity 0, whatever its cause.
            Return 0
        End Get
    End Property

    Public ReadOnly Property SourceItem() As Microsoft.Vsa.IVsaItem Implements Microsoft.Vsa.IVsaError.SourceItem
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SourceMoniker() As String Implements Microsoft.Vsa.IVsaError.SourceMoniker
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property StartColumn() As Integer Implements Microsoft.Vsa.IVsaError.StartColumn
        Get
            Return _StartColumn
        End Get
    End Property
End Class

#End Region
