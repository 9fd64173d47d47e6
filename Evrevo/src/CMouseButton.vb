Option Strict On

Public Class CMouseButton

    Public Middle As Integer
    Public None As Integer
    Public Left As Integer
    Public Right As Integer
    Public XButton1 As Integer
    Public XButton2 As Integer

    ''' <summary>
    ''' Assigns fixed codes None 0, Left 1, Right 2, Middle 3, XButton1 4, XButton2 5; the public
    ''' fields stay writable afterwards.
    ''' </summary>
    Sub New()
        Middle = 3
        None = 0
        Left = 1
        Right = 2
        XButton1 = 4
        XButton2 = 5
    End Sub
End Class
