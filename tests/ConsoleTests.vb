Imports Evrevo

''' <summary>
''' The debug console: a widget's tab, its script's lines, and Eval and Exec through the main form.
''' </summary>
Public Class ConsoleTests

    Private Function TabText(ByVal Widget As frmWidget) As String
        ' Reads the first RichTextBox on the console tab at the widget's ConsoleIndex; the waits
        ' below call it over and over while messages are pumped.
        Return DebugConsole.Tabs(Widget.ConsoleIndex).Controls.OfType(Of RichTextBox)().First().Text
    End Function

    <Fact>
    Public Sub ScriptLinesEvalAndExecReachTheWidgetsTab()
        WriteTestWidget("Talker", "Module WidgetScript" & vbCrLf & "Sub OnLoad()" & vbCrLf & _
            "Widget.Width = 123" & vbCrLf & "For i As Integer = 1 To 30" & vbCrLf & "Console.Write(""hello from the script "" & i, 1)" & vbCrLf & _
            "Next" & vbCrLf & "End Sub" & vbCrLf & "End Module")
        Dim Widget As frmWidget = OpenTestWidget("Talker")
        Assert.Equal("Talker", DebugConsole.Tabs(Widget.ConsoleIndex).Text)
        ' The script writes 30 numbered lines, so seeing the last one shows they all reached this
        ' widget's tab. The tab's text becomes the failure message.
        Assert.True(WaitFor(Function() TabText(Widget).Contains("hello from the script 30")), TabText(Widget))

        StartupForm.Eval("Widget.Width * 2", Widget.ScriptFile)
        ' OnLoad set Width to 123, so the result written to the tab is 246.
        Assert.True(WaitFor(Function() TabText(Widget).Contains("246")), TabText(Widget))

        StartupForm.Eval("Widget.Left = 33", Widget.ScriptFile, True)
        Assert.True(WaitFor(Function() Widget.Left = 33))
    End Sub

End Class
