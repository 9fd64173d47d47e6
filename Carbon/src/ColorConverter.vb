''' <summary>
''' All components, including hue, use the range 0..255, not degrees or percentages.
''' </summary>
Public Class ColorConverter

    ''' <summary>Represents RGB color information</summary>
    Public Structure RGB
        Public Red, Green, Blue As Integer

        Public Sub New(ByVal R As Integer, _
         ByVal G As Integer, ByVal B As Integer)
            Red = R : Green = G : Blue = B
        End Sub

        Public Overrides Function ToString() As String
            Return [String].Format("({0}, {1}, {2})", Red, Green, Blue)
        End Function

    End Structure

    ''' <summary>Represents HSV color information</summary>
    Public Structure HSV

        Public Hue, Saturation, Value As Integer

        Public Sub New(ByVal H As Integer, ByVal S As Integer, _
                       ByVal V As Integer)
            Hue = H : Saturation = S : Value = V
        End Sub

        Public Overrides Function ToString() As String
            Return [String].Format("({0}, {1}, {2})", _
                                    Hue, Saturation, Value)
        End Function

    End Structure

    ''' <summary>Converts color information from HSV to RGB</summary>
    ''' <remarks>
    ''' Algorithm adapted from Foley and Van Dam's 'Fundamentals of 
    ''' Interactive Computer Graphics', p. 613
    ''' </remarks>
    Public Shared Function HSVtoRGB(ByVal H As Integer, _
            ByVal S As Integer, ByVal V As Integer) As RGB

        Dim hsv As New HSV(H, S, V)
        Return HSVtoRGB(hsv)

    End Function

    ''' <summary>Converts a color from HSV to RGB</summary>
    ''' <remarks>
    ''' Algorithm adapted from Foley and Van Dam's 'Fundamentals of 
    ''' Interactive Computer Graphics', p. 613
    ''' </remarks>
    Public Shared Function HSVtoColor(ByVal HSV As HSV) As Color
        Dim rgbVal As RGB = HSVtoRGB(HSV)
        Return Color.FromArgb(rgbVal.Red, rgbVal.Green, rgbVal.Blue)
    End Function

    ''' <summary>Converts a color from HSV to RGB</summary>
    ''' <remarks>
    ''' Algorithm adapted from Foley and Van Dam's 'Fundamentals of 
    ''' Interactive Computer Graphics', p. 613
    ''' </remarks>
    Public Shared Function HSVtoColor(ByVal H As Integer, _
                    ByVal S As Integer, ByVal V As Integer) As Color
        Dim hsvVal As New HSV(H, S, V)
        Return HSVtoColor(hsvVal)
    End Function

    ''' <summary>Converts color information from HSV to RGB</summary>
    ''' <remarks>
    ''' Algorithm adapted from Foley and Van Dam's 'Fundamentals of 
    ''' Interactive Computer Graphics', p. 613
    ''' </remarks>
    Public Shared Function HSVtoRGB(ByVal HSV As HSV) As RGB

        Dim Red, Green, Blue As Decimal
        Dim Hue, Saturation, Value As Decimal

        ' Convert hue from normal color range (255) to 
        ' angular color range (360)
        Hue = ((CDec(HSV.Hue) / 255) * 360) Mod 360
        Saturation = CDec(HSV.Saturation) / 255
        Value = CDec(HSV.Value) / 255

        ' With no saturation, hue is ignored.
        If Saturation = 0 Then
            ' Saturation = 0; monochromatic color with 'Value' intensity
            Red = Value
            Green = Value
            Blue = Value
        Else
            Dim f, p, q, t As Decimal
            Dim sextant As Integer
            ' Hue is below 360 here, so sextant is 0..5 and f is the fraction within that
            ' 60-degree sector.
            sextant = CType(Math.Floor(Hue / 60), Integer)
            f = Hue / 60 - sextant
            p = Value * (1 - Saturation)
            q = Value * (1 - Saturation * f)
            t = Value * (1 - Saturation * (1 - f))
            Select Case sextant
                Case 0      '   Red, 0..60                  rgb(V, t, p)
                    Red = Value : Green = t : Blue = p
                Case 1      '   Red, 60..120                rgb(q, V, p)
                    Red = q : Green = Value : Blue = p
                Case 2      '   Green, 120..180             rgb(p, V, t)
                    Red = p : Green = Value : Blue = t
                Case 3      '   Green, 180..240             rgb(p, q, V)
                    Red = p : Green = q : Blue = Value
                Case 4      '   Blue, 240..300              rgb(t, p, V)
                    Red = t : Green = p : Blue = Value
                Case 5      '   Blue, 300..360              rgb(V, p, q)
                    Red = Value : Green = p : Blue = q
            End Select
        End If

        ' Scale values to standard color range (255)
        Return New RGB(CInt(Red * 255), _
                      CInt(Green * 255), CInt(Blue * 255))
    End Function

    ''' <summary>Converts color information from RGB to HSV</summary>
    ''' <remarks>
    ''' Algorithm adapted from Foley and Van Dam's 'Fundamentals of 
    ''' Interactive Computer Graphics', p. 615
    ''' </remarks>
    Public Shared Function RGBtoHSV(ByVal RGB As RGB) As HSV

        Dim Red As Decimal = CDec(RGB.Red) / 255
        Dim Green As Decimal = CDec(RGB.Green) / 255
        Dim Blue As Decimal = CDec(RGB.Blue) / 255
        Dim Min, Max, Delta As Decimal
        Dim Hue, Saturation, Value As Decimal

        Min = Math.Min(Math.Min(Red, Green), Blue)
        Max = Math.Max(Math.Max(Red, Green), Blue)
        Value = Max
        Delta = Max - Min

        ' Black or gray has no defined hue, so hue and saturation are set to 0.
        If Max = 0 Or Delta = 0 Then
            Hue = 0 : Saturation = 0
        Else
            Saturation = Delta / Max
            ' When red is max the hue lies between -1 and 1 sectors; negative results are wrapped
            ' by the 360 added below.
            If Red = Max Then
                Hue = (Green - Blue) / Delta
            ElseIf Green = Max Then
                Hue = 2 + (Blue - Red) / Delta
            Else
                Hue = 4 + (Red - Green) / Delta
            End If
        End If

        ' Scale values to standard color range
        Hue *= 60
        If Hue < 0 Then Hue += 360
        ' Pure green (0,255,0) gives hue 120 degrees, then 120/360*255 = 85, so (85,255,255).
        ' Converting that back with HSVtoRGB returns (0,255,0).
        Return New HSV(CInt((Hue / 360) * 255), _
          CInt(Saturation * 255), CInt(Value * 255))

    End Function

End Class
