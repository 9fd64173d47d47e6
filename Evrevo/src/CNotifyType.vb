''' <summary>
''' Exposes notification codes Critical 0 through Widget 4 as instance fields, matching the order
''' and values of CWidget.NotifyType.
''' </summary>
Public Class CNotifyType

    Public Critical As Integer
    Public Alert As Integer
    Public Info As Integer
    Public Evrevo As Integer
    Public Widget As Integer

    Sub New()
        Critical = 0
        Alert = 1
        Info = 2
        Evrevo = 3
        Widget = 4
    End Sub
End Class
