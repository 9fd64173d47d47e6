Imports System.Reflection
Imports Evrevo

''' <summary>
''' Named to run last (the runner takes the classes in order of name): quitting ends the program
''' that the other tests share.
''' </summary>
Public Class ZQuitTests

    <Fact>
    Public Sub QuitClosesWidgetsAndKeepsSettings()
        Dim Widget As frmWidget = OpenTestWidget("Example")
        Dim Quit As MethodInfo = GetType(frmMain).GetMethod("mnuQuit_Click", BindingFlags.NonPublic Or BindingFlags.Instance)
        Quit.Invoke(StartupForm, New Object() {Nothing, Nothing})
        Assert.True(WaitFor(Function() OpenWidgetDict("Example") Is Nothing))
        Dim Saved As New CSettings(IO.Path.Combine(TestFolder, "settings.xml"))
        Assert.NotNull(Saved.SelectNode("evrevo/startup/widget[.='" & Widget.ScriptFile & "']"))
    End Sub

End Class
