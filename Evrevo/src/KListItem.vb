' Holds one list entry's display text, optional image and description as plain settable values.
' ToString returns the text, so any control that shows items by their string form displays it.
' TooltipIcon lists four icon kinds with fixed numbers 0 to 3.
Imports System.Drawing.Imaging
Imports System.Drawing.Image
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Public Class KListItem
    Private _Text As String
    Private _Image As Image
    Private _Desc As String

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

    Public Property ItemImage() As Image
        Get
            Return _Image
        End Get
        Set(ByVal Value As Image)
            _Image = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Desc
        End Get
        Set(ByVal Value As String)
            _Desc = Value
        End Set
    End Property

    Public Sub New(ByVal ItemText As String, ByVal Img As Image, ByVal Desc As String)
        _Text = ItemText
        _Image = Img
        _Desc = Desc
    End Sub

    Public Sub New()
        ' The parameterless form uses a single space as text, no image and an empty description,
        ' so a default-built item shows a blank rather than an empty string.
        Me.New(" ", Nothing, String.Empty)
    End Sub

    Public Overrides Function ToString() As String
        Return _Text
    End Function

End Class

Public Enum TooltipIcon
    None = 0
    Info = 1
    Warning = 2
    [Error] = 3
End Enum
