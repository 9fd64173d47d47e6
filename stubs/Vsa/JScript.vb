' Stand-in: Microsoft.JScript.Vsa's engine and Microsoft.JScript.JScriptException as 004's VSAEngine uses them. No
' package served here compiles JScript .NET, so this engine only takes the items (as the Visual Basic stand-in does)
' and its Compile reports through the site's OnCompilerError that JScript .NET is not available, and fails.
Imports Microsoft.Vsa

Namespace Microsoft.JScript.Vsa

    Public Class VsaEngine
        Inherits Microsoft.VisualBasic.Vsa.VsaEngine

        Public Overrides Function Compile() As Boolean
            Site.OnCompilerError(New Microsoft.VisualBasic.Vsa.VsaCompilerError("JScript .NET is not available here: this script engine cannot compile it.",
                0, 0, 0, 0, "", Nothing, RootMoniker))
            Return False
        End Function

    End Class

End Namespace

Namespace Microsoft.JScript

    ' never thrown here: no JScript .NET script runs
    Public Class JScriptException
        Inherits Exception

        Public ReadOnly Property Description() As String
            Get
                Return Message
            End Get
        End Property

        Public ReadOnly Property ErrorNumber() As Integer
        Public ReadOnly Property Line() As Integer
        Public ReadOnly Property Column() As Integer

    End Class

End Namespace
