' Stand-in: Microsoft.VisualBasic.Vsa's engine and items as 004's VSAEngine uses them (the VSA engines are in neither
' net48's reference set nor Mono). Compile really compiles the code item, handing it on to Roslyn: under the engine's
' RootNamespace, with the reference items as references and each AppGlobal item as a property of a module beside the
' code that asks the site's GetGlobalInstance for its value. Errors go to the site's OnCompilerError with the line and
' column in the code item's SourceText.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Microsoft.Vsa

Namespace Microsoft.VisualBasic.Vsa

    Public Class VsaEngine
        Implements IVsaEngine

        ' the module that holds the AppGlobals; Run hands it the site
        Private Const GlobalsModule As String = "VsaGlobals"

        Private _Items As New VsaItems
        Private _Site As IVsaSite
        Private _RootMoniker As String
        Private _RootNamespace As String
        Private _Image() As Byte
        Private _Assembly As System.Reflection.Assembly

        Public Property RootMoniker() As String Implements IVsaEngine.RootMoniker
            Get
                Return _RootMoniker
            End Get
            Set(ByVal Value As String)
                _RootMoniker = Value
            End Set
        End Property

        Public Property Site() As IVsaSite Implements IVsaEngine.Site
            Get
                Return _Site
            End Get
            Set(ByVal Value As IVsaSite)
                _Site = Value
            End Set
        End Property

        Public Property RootNamespace() As String Implements IVsaEngine.RootNamespace
            Get
                Return _RootNamespace
            End Get
            Set(ByVal Value As String)
                _RootNamespace = Value
            End Set
        End Property

        Public ReadOnly Property Items() As IVsaItems Implements IVsaEngine.Items
            Get
                Return _Items
            End Get
        End Property

        Public ReadOnly Property Assembly() As System.Reflection.Assembly Implements IVsaEngine.Assembly
            Get
                Return _Assembly
            End Get
        End Property

        ''' <summary>
        ''' Empty in this stub. The library's engine initializes here and throws a VsaException when
        ''' RootMoniker or Site has not been set, which this one never checks.
        ''' </summary>
        Public Sub InitNew() Implements IVsaEngine.InitNew
        End Sub

        ' "Fast" has no meaning here; "autoRef" is what FindReference always does
        Public Sub SetOption(ByVal name As String, ByVal value As Object) Implements IVsaEngine.SetOption
        End Sub

        Public Overridable Function Compile() As Boolean Implements IVsaEngine.Compile
            Dim trees As New List(Of SyntaxTree)
            Dim paths As New List(Of String)
            Dim globals As New StringBuilder
            Dim codeItem As VsaCodeItem = Nothing

            ' the runtime, Visual Basic's run-time and this stand-in (the globals call its IVsaSite) are always referenced
            paths.Add(GetType(Object).Assembly.Location)
            paths.Add(GetType(Global.Microsoft.VisualBasic.Constants).Assembly.Location)
            paths.Add(GetType(IVsaSite).Assembly.Location)
            globals.AppendLine("<Global.Microsoft.VisualBasic.HideModuleName()> Friend Module " & GlobalsModule)
            globals.AppendLine("Public VsaSite As Global.Microsoft.Vsa.IVsaSite")
            For Each pair As KeyValuePair(Of String, IVsaItem) In _Items.List
                If TypeOf pair.Value Is VsaCodeItem Then
                    codeItem = CType(pair.Value, VsaCodeItem)
                    trees.Add(VisualBasicSyntaxTree.ParseText(codeItem.SourceText, path:=pair.Key))
                ElseIf TypeOf pair.Value Is VsaReferenceItem Then
                    Dim file As String = FindReference(CType(pair.Value, VsaReferenceItem).AssemblyName)
                    If file IsNot Nothing AndAlso Not paths.Contains(file) Then paths.Add(file)
                Else
                    globals.AppendLine("Public ReadOnly Property [" & pair.Key & "]() As " & CType(pair.Value, VsaGlobalItem).TypeString)
                    globals.AppendLine("Get")
                    globals.AppendLine("Return VsaSite.GetGlobalInstance(""" & pair.Key & """)")
                    globals.AppendLine("End Get")
                    globals.AppendLine("End Property")
                End If
            Next
            globals.AppendLine("End Module")
            trees.Add(VisualBasicSyntaxTree.ParseText(globals.ToString()))

            Dim refs As New List(Of MetadataReference)
            For Each file As String In paths
                refs.Add(MetadataReference.CreateFromFile(file))
            Next
            Dim options As New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, rootNamespace:=_RootNamespace,
                globalImports:=GlobalImport.Parse({"Microsoft.VisualBasic"}), optionStrict:=OptionStrict.Off)
            Dim compilation As VisualBasicCompilation = VisualBasicCompilation.Create("VsaScript" & Guid.NewGuid().ToString("N"), trees, refs, options)

            Using stream As New MemoryStream
                Dim result As Emit.EmitResult = compilation.Emit(stream)
                For Each d As Diagnostic In result.Diagnostics
                    If d.Severity <> DiagnosticSeverity.Error Then Continue For
                    Dim span As FileLinePositionSpan = d.Location.GetLineSpan()
                    Dim lineText As String = ""
                    If d.Location.IsInSource Then lineText = d.Location.SourceTree.GetText().Lines(span.StartLinePosition.Line).ToString()
                    _Site.OnCompilerError(New VsaCompilerError(d.GetMessage(), CInt(d.Id.Substring(2)), span.StartLinePosition.Line + 1,
                        span.StartLinePosition.Character + 1, span.EndLinePosition.Character + 1, lineText, codeItem, _RootMoniker))
                Next
                If Not result.Success Then Return False
                _Image = stream.ToArray()
            End Using
            Return True
        End Function

        ' Finds the file of a reference item: a file as named (VSAEngine names a widget's DLLs by path and copies them
        ' into the program's folder, where the compiled script finds them when it runs), an assembly already loaded,
        ' or one of the runtime's. As autoRef asks, a name made from an Imports line's namespace falls back to the
        ' namespace above it (System.Drawing.Drawing2D.dll -> System.Drawing.dll). A name that fits nothing is left out.
        Private Shared Function FindReference(ByVal name As String) As String
            Do
                If File.Exists(name) Then Return name
                Dim simple As String = Path.GetFileNameWithoutExtension(name)
                For Each loaded As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                    If Not loaded.IsDynamic AndAlso loaded.Location <> "" AndAlso String.Compare(loaded.GetName().Name, simple, True) = 0 Then Return loaded.Location
                Next
#Disable Warning BC40000
                Dim found As System.Reflection.Assembly = System.Reflection.Assembly.LoadWithPartialName(simple)
#Enable Warning BC40000
                If found IsNot Nothing Then Return found.Location
                If simple.IndexOf(".") < 0 Then Return Nothing
                name = simple.Substring(0, simple.LastIndexOf(".")) & ".dll"
            Loop
        End Function

        ''' <summary>
        ''' Before a successful Compile, or after RevokeCache or Close, _Image is Nothing and
        ''' Assembly.Load throws ArgumentNullException here, where the library's engine throws a
        ''' VsaException.
        ''' </summary>
        Public Sub Run() Implements IVsaEngine.Run
            _Assembly = System.Reflection.Assembly.Load(_Image)
            _Assembly.GetType(_RootNamespace & "." & GlobalsModule).GetField("VsaSite").SetValue(Nothing, _Site)
        End Sub

        Public Sub Reset() Implements IVsaEngine.Reset
            _Assembly = Nothing
        End Sub

        Public Sub RevokeCache() Implements IVsaEngine.RevokeCache
            _Image = Nothing
        End Sub

        Public Sub Close() Implements IVsaEngine.Close
            _Assembly = Nothing
            _Image = Nothing
            _Items.List.Clear()
            _Site = Nothing
        End Sub

    End Class

    Friend Class VsaItems
        Implements IVsaItems

        Friend ReadOnly List As New Dictionary(Of String, IVsaItem)

        Public Function CreateItem(ByVal name As String, ByVal itemType As VsaItemType, ByVal itemFlag As VsaItemFlag) As IVsaItem Implements IVsaItems.CreateItem
            Dim item As IVsaItem
            Select Case itemType
                Case VsaItemType.Code
                    item = New VsaCodeItem
                Case VsaItemType.Reference
                    item = New VsaReferenceItem
                Case Else
                    item = New VsaGlobalItem
            End Select
            ' A name already in use makes Dictionary.Add throw ArgumentException here, whereas the
            ' library's CreateItem throws a VsaException for it.
            List.Add(name, item)
            Return item
        End Function

        Public Sub Remove(ByVal name As String) Implements IVsaItems.Remove
            ' An unknown name is silently ignored here, as Dictionary.Remove does, whereas the
            ' library's engine throws a VsaException for it.
            List.Remove(name)
        End Sub

    End Class

    Public Class VsaCodeItem
        Implements IVsaItem
        Public SourceText As String
    End Class

    Public Class VsaReferenceItem
        Implements IVsaItem
        Public AssemblyName As String
    End Class

    Public Class VsaGlobalItem
        Implements IVsaItem
        Public TypeString As String
    End Class

    Friend Class VsaCompilerError
        Implements IVsaError

        Private _Description As String
        Private _Number As Integer
        Private _Line As Integer
        Private _StartColumn As Integer
        Private _EndColumn As Integer
        Private _LineText As String
        Private _SourceItem As IVsaItem
        Private _SourceMoniker As String

        Public Sub New(ByVal description As String, ByVal number As Integer, ByVal line As Integer, ByVal startColumn As Integer,
                       ByVal endColumn As Integer, ByVal lineText As String, ByVal sourceItem As IVsaItem, ByVal sourceMoniker As String)
            _Description = description
            _Number = number
            _Line = line
            _StartColumn = startColumn
            _EndColumn = endColumn
            _LineText = lineText
            _SourceItem = sourceItem
            _SourceMoniker = sourceMoniker
        End Sub

        Public ReadOnly Property Description() As String Implements IVsaError.Description
            Get
                Return _Description
            End Get
        End Property

        Public ReadOnly Property EndColumn() As Integer Implements IVsaError.EndColumn
            Get
                Return _EndColumn
            End Get
        End Property

        Public ReadOnly Property Line() As Integer Implements IVsaError.Line
            Get
                Return _Line
            End Get
        End Property

        Public ReadOnly Property LineText() As String Implements IVsaError.LineText
            Get
                Return _LineText
            End Get
        End Property

        Public ReadOnly Property Number() As Integer Implements IVsaError.Number
            Get
                Return _Number
            End Get
        End Property

        ' 0: an error (compile warnings are not reported)
        Public ReadOnly Property Severity() As Integer Implements IVsaError.Severity
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property SourceItem() As IVsaItem Implements IVsaError.SourceItem
            Get
                Return _SourceItem
            End Get
        End Property

        Public ReadOnly Property SourceMoniker() As String Implements IVsaError.SourceMoniker
            Get
                Return _SourceMoniker
            End Get
        End Property

        Public ReadOnly Property StartColumn() As Integer Implements IVsaError.StartColumn
            Get
                Return _StartColumn
            End Get
        End Property

    End Class

End Namespace
