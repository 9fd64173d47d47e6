Imports System.Reflection
Imports Evrevo

''' <summary>
''' Windows DLL calls under Mono, through the stand-in stubs/win32 mapped in Evrevo.exe.config.
''' SendMessage is tested by MainFormTests (frmForeplay's click reaches the main form).
''' </summary>
Public Class Win32Tests

    <Fact>
    Public Sub ClickThroughStyleReadsBack()
        Dim Widget As frmWidget = OpenTestWidget("Example")
        Dim GetWindowLong As MethodInfo = GetType(CEvrevo).GetMethod("GetWindowLong", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim Evrevo As New CEvrevo
        Evrevo.EnableClickThru("Example", True)
        Assert.Equal(&H20, CInt(GetWindowLong.Invoke(Nothing, New Object() {Widget.Handle.ToInt32, -20})) And &H20)
        Evrevo.EnableClickThru("Example", False)
        Assert.Equal(0, CInt(GetWindowLong.Invoke(Nothing, New Object() {Widget.Handle.ToInt32, -20})) And &H20)
    End Sub

End Class
