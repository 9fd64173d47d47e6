Namespace KapControls
''' <summary>
''' The 3x3 kernel that ConvolutionFilter.Convolve3x3 applies: nine weights, the Factor each
''' weighted sum is divided by and the Offset added after.
''' </summary>
Public Class ConvolutionMatrix

    Public TopLeft As Integer = 0, TopMid As Integer = 0, TopRight As Integer = 0
    Public MidLeft As Integer = 0, Pixel As Integer = 1, MidRight As Integer = 0
    Public BottomLeft As Integer = 0, BottomMid As Integer = 0, BottomRight As Integer = 0
    Public Factor As Integer = 1
    Public Offset As Integer = 0

    Public Sub SetAll(ByVal Value As Integer)
        TopLeft = Value : TopMid = Value : TopRight = Value
        MidLeft = Value : Pixel = Value : MidRight = Value
        BottomLeft = Value : BottomMid = Value : BottomRight = Value
    End Sub

End Class
End Namespace
