' Stand-in: the Windows Script Host's shell object (COM ProgId "WScript.Shell"), of which the program uses only
' CreateShortcut. There is no COM under Mono; CreateObject("WScript.Shell") finds this class by its ProgId.
' The shortcut file it saves is not a Windows .lnk: it is plain text, a [Shortcut] line and then one
' Name=value line for each property.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WshShell

    Public Function CreateShortcut(ByVal PathLink As String) As WshShortcut
        Return New WshShortcut(PathLink)
    End Function

End Class

''' <summary>
''' The shortcut object CreateShortcut gives: Save writes the properties to FullName.
''' </summary>
Public Class WshShortcut

    Public ReadOnly FullName As String
    Public TargetPath As String = ""
    Public WorkingDirectory As String = ""
    Public Arguments As String = ""
    Public Description As String = ""
    Public IconLocation As String = ""
    Public WindowStyle As Integer = 1

    Public Sub New(ByVal PathLink As String)
        FullName = PathLink
    End Sub

    Public Sub Save()
        File.WriteAllText(FullName, "[Shortcut]" & vbLf & "TargetPath=" & TargetPath & vbLf & "WorkingDirectory=" & WorkingDirectory & vbLf & _
            "Arguments=" & Arguments & vbLf & "Description=" & Description & vbLf & "IconLocation=" & IconLocation & vbLf & "WindowStyle=" & WindowStyle & vbLf)
    End Sub

End Class
