Imports System.Drawing

Public Class CBrush
    Implements IDisposable

    ' Public variable
    Public Brush As SolidBrush

    ' complete the IDisposable interface
    Public Sub Dispose() Implements IDisposable.Dispose
        ' clear the object from memory
        Brush.Dispose()
        Brush = Nothing
    End Sub

    Sub New()
        ' blank brush
        Brush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
    End Sub

    '''<summary>Sets the color in HTML using the string provided</summary>
    Public Function ColorHTML(ByVal szColor As String)
        Brush.Dispose()
        Brush = Nothing
        Try
            Brush = New SolidBrush(ColorTranslator.FromHtml(szColor))
        Catch ex As Exception
            Brush = New SolidBrush(ColorTranslator.FromHtml("#000000"))
        End Try
    End Function

    '''<summary>Sets the Color using RGB values provided</summary>
    Public Function ColorRGB(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        Brush.Dispose()
        Brush = Nothing
        Brush = New SolidBrush(Color.FromArgb(r, g, b))
    End Function

    '''<summary>Sets the Color using ARGB values provided</summary>
    Public Function ColorARGB(ByVal a As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        Brush.Dispose()
        Brush = Nothing
        Brush = New SolidBrush(Color.FromArgb(a, r, g, b))
    End Function
End Class
