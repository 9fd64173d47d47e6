Namespace ShellLink
''' <summary>
''' A shell shortcut (.lnk) file. Its shortcut object comes from the Windows Script Host's shell
''' object ("WScript.Shell"); Save hands it the values set here and has it write the file.
''' </summary>
Public Class ShellShortcut

    Public Path As String
    Public WorkingDirectory As String
    Public Arguments As String
    Public Description As String
    Public IconPath As String
    Public IconIndex As Integer
    Public WindowStyle As ProcessWindowStyle

    Private _Link As Object

    Public Sub New(ByVal LinkPath As String)
        _Link = CreateObject("WScript.Shell").CreateShortcut(LinkPath)
    End Sub

    Public Sub Save()
        _Link.TargetPath = Path
        _Link.WorkingDirectory = WorkingDirectory
        _Link.Arguments = Arguments
        _Link.Description = Description
        _Link.IconLocation = IconPath & "," & IconIndex
        ' The shell's window styles: 1 normal, 3 maximized, 7 minimized.
        Select Case WindowStyle
            Case ProcessWindowStyle.Maximized
                _Link.WindowStyle = 3
            Case ProcessWindowStyle.Minimized
                _Link.WindowStyle = 7
            Case Else
                _Link.WindowStyle = 1
        End Select
        _Link.Save()
    End Sub

    Public Sub Dispose()
        _Link = Nothing
    End Sub

End Class

End Namespace
