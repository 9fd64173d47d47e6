Public Class CFont
    ' This object re-creates the .NET Font object
    ' so that the most commonly used properties can
    ' by used in Javascript

    ' Public variables
    Public oFont As New Font("Verdana", 12)
    Public oBrush As Brush = New SolidBrush(Color.Black)

    ' Private variables
    Private szName As String = "Verdana"
    Private mSize As Integer = 12

    Sub New()

    End Sub

    '''<summary>Sets the name of the font to use</summary>
    Public Property Name() As String
        Get
            Return oFont.Name
        End Get
        Set(ByVal value As String)
            oFont = New Font(value, oFont.Size, oFont.Style)
        End Set
    End Property

    '''<summary>Sets the size of the font to use</summary>
    Public Property Size() As Integer
        Get
            Return CInt(oFont.Size)
        End Get
        Set(ByVal Value As Integer)
            oFont = New Font(oFont.Name, CSng(Value), oFont.Style)
        End Set
    End Property

    '''<summary>Sets whether the font is bold or not</summary>
    Public Property Bold() As Boolean
        Get
            Return oFont.Bold
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                oFont = New Font(oFont, oFont.Style Or FontStyle.Bold)
            Else
                oFont = New Font(oFont, oFont.Style And Not FontStyle.Bold)
            End If
        End Set
    End Property

    '''<summary>Sets whether the font is italics or not</summary>
    Public Property Italic() As Boolean
        Get
            Return oFont.Italic
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                oFont = New Font(oFont, oFont.Style Or FontStyle.Italic)
            Else
                oFont = New Font(oFont, oFont.Style And Not FontStyle.Italic)
            End If
        End Set
    End Property

    '''<summary>Specifies whether the current font is regular formatted</summary>
    Public Property Regular() As Boolean
        Get
            If oFont.Style = FontStyle.Regular Then
                Return True
            Else : Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                oFont = New Font(oFont, FontStyle.Regular)
            End If
        End Set
    End Property

    '''<summary>Sets whether the font is strikeout or not</summary>
    Public Property Strikeout() As Boolean
        Get
            Return oFont.Strikeout
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                oFont = New Font(oFont, oFont.Style Or FontStyle.Strikeout)
            Else
                oFont = New Font(oFont, oFont.Style And Not FontStyle.Strikeout)
            End If
        End Set
    End Property

    '''<summary>Sets whether the font is underline or not</summary>
    Public Property Underline() As Boolean
        Get
            Return oFont.Underline
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                oFont = New Font(oFont, oFont.Style Or FontStyle.Underline)
            Else
                oFont = New Font(oFont, oFont.Style And Not FontStyle.Underline)
            End If
        End Set
    End Property

    '''<summary>Gets the font height</summary>
    Public Function Height() As Integer
        Return oFont.Height
    End Function

    '''<summary>Sets the font color using HTML</summary>
    Public Function ColorHTML(ByVal szColor As String)
        oBrush.Dispose()
        oBrush = Nothing
        Try
            oBrush = New SolidBrush(ColorTranslator.FromHtml(szColor))
        Catch ex As Exception
            oBrush = New SolidBrush(ColorTranslator.FromHtml("#000000"))
        End Try
    End Function

    '''<summary>Sets the font color using RGB values</summary>
    Public Function ColorRGB(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        oBrush.Dispose()
        oBrush = Nothing
        oBrush = New SolidBrush(Color.FromArgb(r, g, b))
    End Function

    '''<summary>Sets the font color using ARGB values</summary>
    Public Function ColorARGB(ByVal a As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        oBrush.Dispose()
        oBrush = Nothing
        oBrush = New SolidBrush(Color.FromArgb(a, r, g, b))
    End Function
End Class
