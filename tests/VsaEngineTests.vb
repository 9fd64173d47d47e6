''' <summary>
''' The script host (004 VSAEngine) on the VSA stand-in: a VB.NET script compiled by Roslyn works on an object the host
''' hands it; compile errors and a JScript .NET script come back through its Error event.
''' </summary>
Public Class VsaEngineTests

    Private ReadOnly _Errors As New List(Of Microsoft.Vsa.IVsaError)

    Private Function NewEngine(ByVal language As String) As Evrevo.VSAEngine
        Dim engine As New Evrevo.VSAEngine
        AddHandler engine.Error, Sub(e As Microsoft.Vsa.IVsaError) _Errors.Add(e)
        engine.AppPath = IO.Path.GetTempPath()
        engine.WidgetPath = IO.Path.GetTempPath()
        engine.Language = language
        Return engine
    End Function

    <Fact>
    Public Sub VbScriptRunsProcedureOnHostObject()
        Dim engine As Evrevo.VSAEngine = NewEngine("vb.net")
        Dim log As Object = New System.Text.StringBuilder("log:")
        engine.AddObject("Log", log)
        Dim script As String = "Imports System.Text" & vbCrLf & vbCrLf &
            "Module WidgetScript" & vbCrLf &
            "    Sub Greet(ByVal name As String, ByVal times As Integer)" & vbCrLf &
            "        Log.Append(UCase(name) & times * 2)" & vbCrLf &
            "    End Sub" & vbCrLf &
            "End Module" & vbCrLf

        Assert.True(engine.AddCode(script))
        engine.Start()
        engine.Run("Greet", "ab", 3)
        engine.Dispose()

        Assert.Empty(_Errors)
        Assert.Equal("log:AB6", log.ToString())
    End Sub

    <Fact>
    Public Sub VbScriptErrorRaisesErrorWithLine()
        Dim engine As Evrevo.VSAEngine = NewEngine("vb.net")
        Dim script As String = "Module WidgetScript" & vbCrLf &
            "    Sub OnLoad()" & vbCrLf &
            "        Dim x As Integer = NotDeclared" & vbCrLf &
            "    End Sub" & vbCrLf &
            "End Module" & vbCrLf

        Assert.False(engine.AddCode(script))
        engine.Dispose()

        ' the script's third line is the fifth of the source: VSAEngine puts "Option Strict Off" and a blank line before it
        Dim e As Microsoft.Vsa.IVsaError = Assert.Single(_Errors)
        Assert.Equal(5, e.Line)
        Assert.Equal(28, e.StartColumn)
        Assert.Contains("NotDeclared", e.Description)
    End Sub

    <Fact>
    Public Sub JScriptIsRefusedThroughErrorEvent()
        Dim engine As Evrevo.VSAEngine = NewEngine("jscript.net")

        Assert.False(engine.AddCode("function OnLoad() { }"))
        engine.Dispose()

        Assert.Contains("JScript .NET is not available", Assert.Single(_Errors).Description)
    End Sub

End Class
