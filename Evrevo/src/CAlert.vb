' Wraps the Carbon message box so that, when it closes, its owner form is enabled again and
' receives the box's own dialog result.
Imports System.ComponentModel

Imports Carbon

Public Class CAlert
    Inherits Carbon.MessageBox
    Dim _Owner As Form

    Public Sub New(ByVal Style As DialogBase.MessageStyle, ByVal Message As String, ByVal Title As String, _
                   ByVal More As String, ByRef Owner As Form)
        MyBase.New(Style, Message, Title, More)
        ' Kept so the Closing handler can reach the owner.
        _Owner = Owner
    End Sub

    Private Sub CAlert_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles MyBase.Closing
        _Owner.Enabled = True
        _Owner.DialogResult = Me.DialogResult
    End Sub

End Class
