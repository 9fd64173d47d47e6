Imports System.Reflection
Imports Evrevo

''' <summary>
''' The main form's hotkeys and Foreplay.
''' </summary>
Public Class MainFormTests

    Private Sub SendToMainForm(ByVal Msg As Integer, ByVal WParam As Integer)
        Dim WndProc As MethodInfo = GetType(frmMain).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        WndProc.Invoke(StartupForm, New Object() {Message.Create(StartupForm.Handle, Msg, New IntPtr(WParam), IntPtr.Zero)})
    End Sub

    <Fact>
    Public Sub ForeplayHotkeyShowsItAndItsClickEndsIt()
        StartProgram()
        Settings.ForeplayBgColor = True
        Settings.ForeplayColor = "#FF0000"
        SendToMainForm(&H312, 100002)
        Assert.True(Settings.ForeplayActive)

        ' Mono's X11 driver maps no window that isn't a control's, so the picture is checked.
        Dim Foreplay As Object = GetType(frmMain).GetField("Foreplay", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(StartupForm)
        Dim Picture As Bitmap = GetType(frmForeplay).GetField("_Bg", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Foreplay)
        Assert.Equal(Color.Red.ToArgb, Picture.GetPixel(3, 3).ToArgb)

        ' frmForeplay tells the main form on a mouse release.
        Dim WndProc As MethodInfo = GetType(frmForeplay).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        WndProc.Invoke(Foreplay, New Object() {Message.Create(CType(Foreplay, NativeWindow).Handle, &H202, IntPtr.Zero, IntPtr.Zero)})
        Assert.False(Settings.ForeplayActive)
    End Sub

End Class
