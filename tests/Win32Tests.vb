Imports System.Reflection

''' <summary>
''' Windows DLL calls under Mono, through the stand-in stubs/win32 mapped in Evrevo.exe.config.
''' </summary>
Public Class Win32Tests

    Private Class MainWindow
        Inherits Form
        Public HotkeyId As Integer
        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = &H312 Then HotkeyId = m.WParam.ToInt32
            MyBase.WndProc(m)
        End Sub
    End Class

    <Fact>
    Public Sub ForeplayClickSendsHotkeyToMainWindow()
        Using main As New MainWindow
            Dim fp As New Evrevo.frmForeplay
            fp.ForeplayBgColor = "True"
            fp.ForeplayColor = "#000000"
            fp.ForeplayOpacity = 30
            fp.MainHwnd = main.Handle.ToInt32
            fp.Show()
            Dim wndProc As MethodInfo = GetType(Evrevo.frmForeplay).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
            wndProc.Invoke(fp, New Object() {Message.Create(fp.Handle, &H202, IntPtr.Zero, IntPtr.Zero)})
            fp.Hide()
            Assert.Equal(&H1869E, main.HotkeyId)
        End Using
    End Sub

End Class
