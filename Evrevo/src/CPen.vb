Imports System.Drawing

Public Class CPen
    Implements IDisposable

    ' Public variable
    Public Pen As Pen

    Sub New()
        Pen = New Pen(Color.FromArgb(0, 0, 0, 0))
    End Sub

    ' complete the IDisposable interface
    Public Sub Dispose() Implements IDisposable.Dispose
        ' clear the object from memory
        Pen.Dispose()
        Pen = Nothing
    End Sub

    '''<summary>Sets the color in HTML using the string provided</summary>
    Public Function ColorHTML(ByVal szColor As String)
        Try
            Pen.Color = ColorTranslator.FromHtml(szColor)
        Catch ex As Exception
            Pen.Color = ColorTranslator.FromHtml("#000000")
        End Try
    End Function

    '''<summary>Sets the color using RGB values</summary>
    Public Function ColorRGB(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        ' set the color
        Pen.Color = Color.FromArgb(r, g, b)
    End Function

    '''<summary>Sets the color using ARGB values</summary>
    Public Function ColorARGB(ByVal a As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        ' set the color
        Pen.Color = Color.FromArgb(a, r, g, b)
    End Function

End Class
