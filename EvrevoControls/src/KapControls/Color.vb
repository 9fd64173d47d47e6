Namespace KapControls
''' <summary>
''' Holds ARGB channels as Integers, and every public setter clamps them to 0..255. The fields start
''' at 255, so only the parameterless constructor begins at black.
''' </summary>
Public Class Color

    Private _alpha As Integer = 255
    Private _red As Integer = 255
    Private _green As Integer = 255
    Private _blue As Integer = 255

#Region " Constructor & Methods "

    Public Sub New()
        MyBase.New()
        ResetColor() ' Make the color black
    End Sub

    ' Create using Hex value
    Public Sub New(ByVal hex As String)
        MyBase.New()
        SetHTML(hex)
    End Sub

    Public Sub New(ByVal a As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        MyBase.New()
        SetARGB(a, r, g, b)
    End Sub

    Public Sub New(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        MyBase.New()
        SetRGB(r, g, b)
    End Sub

    ' Overridden ToString method
    Public Overrides Function ToString() As String
        Return "Alpha:" & Convert.ToString(Alpha) & ", Red:" & Convert.ToString(Red) & ", Green:" & Convert.ToString(Green) & ", Blue:" & Convert.ToString(Blue)
    End Function

#End Region

#Region " Properties "

    ' Alpha property, just in case we later need to
    ' work with colours having alpha channels
    Public Property Alpha() As Integer
        Get
            Return _alpha
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values are clamped, not rejected: -5 stores 0 and 300 stores 255. Red,
            ' Green and Blue follow the same rule.
            If Not ((Value < 0) Or (Value > 255)) Then
                _alpha = Value
            End If

            ' Set the value to either black or white
            ' depending on the out of range value
            If Value < 0 Then
                _alpha = 0
            ElseIf Value > 255 Then
                _alpha = 255
            End If
        End Set
    End Property

    Public Property Red() As Integer
        Get
            Return _red
        End Get
        Set(ByVal Value As Integer)
            If Not ((Value < 0) Or (Value > 255)) Then
                _red = Value
            End If

            ' Set the value to either black or white
            ' depending on the out of range value
            If Value < 0 Then
                _red = 0
            ElseIf Value > 255 Then
                _red = 255
            End If
        End Set
    End Property

    Public Property Green() As Integer
        Get
            Return _green
        End Get
        Set(ByVal Value As Integer)
            If Not ((Value < 0) Or (Value > 255)) Then
                _green = Value
            End If

            ' Set the value to either black or white
            ' depending on the out of range value
            If Value < 0 Then
                _green = 0
            ElseIf Value > 255 Then
                _green = 255
            End If
        End Set
    End Property

    Public Property Blue() As Integer
        Get
            Return _blue
        End Get
        Set(ByVal Value As Integer)
            If Not ((Value < 0) Or (Value > 255)) Then
                _blue = Value
            End If

            ' Set the value to either black or white
            ' depending on the out of range value
            If Value < 0 Then
                _blue = 0
            ElseIf Value > 255 Then
                _blue = 255
            End If
        End Set
    End Property

#End Region

#Region " Function Methods "

    Public Sub ResetColor()
        _alpha = 255
        _red = 0
        _green = 0
        _blue = 0
    End Sub

    ' Set the color using a Hex value
    Public Sub SetHTML(ByVal hex As String)

        ' If the function is given a normal
        ' web HTML format, containing _red and blue
        ' values concatinated together then
        ' we need to strip it first
        If hex.Length = 7 Then
            ' Only a seven-character string loses its first character, which is meant to be a
            ' leading "#". Six digits pass through unchanged, and any other length is parsed as
            ' given.
            hex = hex.Substring(1, 6)
        End If

        ' Convert the Hex string value to
        ' a real working value for each _red,
        ' blue etc.
        Dim DecValue As Int32 = Convert.ToInt32(hex, 16)
        ' Example "#1A2B3C": DecValue is 1715004, Red 26, Green 43, Blue 60. The order matters
        ' because the Green and Blue lines Xor away the channels already assigned. More than six
        ' digits pushes DecValue >> 16 past a byte or below zero, and Convert.ToByte throws
        ' OverflowException. Alpha is never touched here.
        Red = Convert.ToByte(DecValue >> 16)
        Green = Convert.ToByte((DecValue Xor (Red << 16)) >> 8)
        Blue = Convert.ToByte(DecValue Xor (Red << 16) Xor (Green << 8))
    End Sub

    Public Sub SetARGB(ByVal a As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        Alpha = a
        Red = r
        Green = g
        Blue = b
    End Sub

    Public Sub SetRGB(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        ' Alpha is forced to 255, so SetRGB always yields an opaque colour.
        SetARGB(255, r, g, b)
    End Sub

    ''' <summary>
    ''' Alpha is left out, so the result is "#" plus six hex digits and loses any transparency.
    ''' </summary>
    Public Function GetHTML() As String

        Dim hexr As String
        Dim hexb As String
        Dim hexg As String
        ' Base 16 gives lowercase digits with no padding: Red 10 becomes "a", then "0a", then
        ' "0A".
        hexr = Convert.ToString(Red, 16)
        hexg = Convert.ToString(Green, 16)
        hexb = Convert.ToString(Blue, 16)

        ' Ensure the format is always correct, having
        ' a leading 0 if the value is less than 10
        ' and to have the full 6 digit hex format
        hexr = IIf(hexr.Length < 2, "0" & hexr, hexr)
        hexg = IIf(hexg.Length < 2, "0" & hexg, hexg)
        hexb = IIf(hexb.Length < 2, "0" & hexb, hexb)

        ' Return the result
        ' Convert to uppercase as that is the 
        ' standard format of a HTML colour value
        Return String.Concat("#", (hexr & hexg & hexb).ToUpper)
    End Function

#End Region

End Class
End Namespace
