' Applies 3x3 convolution filters to System.Drawing bitmaps through shared functions. Each preset
' builds a ConvolutionMatrix, sets its weights and a Factor equal to their sum, and passes it to
' Convolve3x3. Convolve3x3 recomputes each inner pixel from the source's weighted neighbours,
' divided by Factor, shifted by Offset and clamped per channel to 0 to 255.
Namespace KapControls
Public Class ConvolutionFilter
    ''' <summary>
    ''' Returns a new bitmap of the source's size, which is only read. Every pixel with all eight
    ''' neighbours in the source is computed; the one-pixel edge, which has not, is the source's own.
    ''' A source less than 3 wide or high is copied as it is.
    ''' </summary>
    Public Shared Function Convolve3x3(ByVal _Bitmap As Bitmap, ByVal m As ConvolutionMatrix) As Bitmap

        ' Reads come only from _Bitmap and writes go only to _Buffer, so each output pixel uses
        ' unchanged source neighbours whatever the scan order.
        Dim _Buffer As New Bitmap(_Bitmap.Width, _Bitmap.Height)
        Dim GrBuffer As Graphics
        GrBuffer = System.Drawing.Graphics.FromImage(_Buffer)
        GrBuffer.DrawImage(_Bitmap, 0, 0, _Bitmap.Width, _Bitmap.Height)
        GrBuffer.Dispose()

        ' For width 5, MaxX is 4 and x takes 1, 2 and 3.
        Dim MaxY As Integer = _Bitmap.Height - 1
        Dim MaxX As Integer = _Bitmap.Width - 1
        Dim y As Integer = 1
        Dim x As Integer
        Dim rr As Integer, rg As Integer, rb As Integer, ra As Integer

        While y < MaxY
            x = 1
            While x < MaxX

                ra = 0
                rr = 0
                rg = 0
                rb = 0

                ' Pixel 0/0
                Dim p00 As System.Drawing.Color = _Bitmap.GetPixel(x - 1, y - 1)
                ra += p00.A * m.TopLeft
                rr += p00.R * m.TopLeft
                rg += p00.G * m.TopLeft
                rb += p00.B * m.TopLeft

                ' Pixel 0/1
                Dim p01 As System.Drawing.Color = _Bitmap.GetPixel(x - 1, y)
                ra += p01.A * m.MidLeft
                rr += p01.R * m.MidLeft
                rg += p01.G * m.MidLeft
                rb += p01.B * m.MidLeft

                ' Pixel 0/2
                Dim p02 As System.Drawing.Color = _Bitmap.GetPixel(x - 1, y + 1)
                ra += p02.A * m.BottomLeft
                rr += p02.R * m.BottomLeft
                rg += p02.G * m.BottomLeft
                rb += p02.B * m.BottomLeft

                ' Pixel 1/0
                Dim p10 As System.Drawing.Color = _Bitmap.GetPixel(x, y - 1)
                ra += p10.A * m.TopMid
                rr += p10.R * m.TopMid
                rg += p10.G * m.TopMid
                rb += p10.B * m.TopMid

                ' Pixel 1/1
                Dim p11 As System.Drawing.Color = _Bitmap.GetPixel(x, y)
                ' Alpha is filtered like the colour channels, so transparency edges are blurred or
                ' sharpened too.
                ra += p11.A * m.Pixel
                rr += p11.R * m.Pixel
                rg += p11.G * m.Pixel
                rb += p11.B * m.Pixel

                ' Pixel 1/2
                Dim p12 As System.Drawing.Color = _Bitmap.GetPixel(x, y + 1)
                ra += p12.A * m.BottomMid
                rr += p12.R * m.BottomMid
                rg += p12.G * m.BottomMid
                rb += p12.B * m.BottomMid

                ' Pixel 2/0
                Dim p20 As System.Drawing.Color = _Bitmap.GetPixel(x + 1, y - 1)
                ra += p20.A * m.TopRight
                rr += p20.R * m.TopRight
                rg += p20.G * m.TopRight
                rb += p20.B * m.TopRight

                ' Pixel 2/1
                Dim p21 As System.Drawing.Color = _Bitmap.GetPixel(x + 1, y)
                ra += p21.A * m.MidRight
                rr += p21.R * m.MidRight
                rg += p21.G * m.MidRight
                rb += p21.B * m.MidRight

                ' Pixel 2/2
                Dim p22 As System.Drawing.Color = _Bitmap.GetPixel(x + 1, y + 1)
                ra += p22.A * m.BottomRight
                rr += p22.R * m.BottomRight
                rg += p22.G * m.BottomRight
                rb += p22.B * m.BottomRight

                ' Now get the actual values by dividing by factor
                ' and then increasing by the offset
                ra = CInt(ra / m.Factor + m.Offset)
                rr = CInt(rr / m.Factor + m.Offset)
                rg = CInt(rg / m.Factor + m.Offset)
                rb = CInt(rb / m.Factor + m.Offset)

                ' Check for any values outside of the upper
                ' and lower boundaries
                If ra > 255 Then ra = 255
                If ra < 0 Then ra = 0
                If rr > 255 Then rr = 255
                If rr < 0 Then rr = 0
                If rg > 255 Then rg = 255
                If rg < 0 Then rg = 0
                If rb > 255 Then rb = 255
                If rb < 0 Then rb = 0

                ' Set the new RGB values onto the destination
                _Buffer.SetPixel(x, y, System.Drawing.Color.FromArgb(ra, rr, rg, rb))
                x += 1
            End While
            y += 1
        End While

        ' Return the convolved bitmap
        Return _Buffer
    End Function

    Public Shared Function Smooth(ByVal b As Bitmap, ByVal Weight As Integer) As Bitmap
        Dim m As New ConvolutionMatrix
        m.SetAll(1)

        ' With neighbours at 1 and the centre at Weight, Weight + 8 is the sum of the weights, so
        ' flat areas keep their value; the default 4 divides by 12.
        m.Pixel = Weight
        m.Factor = Weight + 8

        Return Convolve3x3(b, m)
    End Function

    Public Shared Function Smooth(ByVal b As Bitmap) As Bitmap
        Return Smooth(b, 4)
    End Function

    Public Shared Function GaussianBlur(ByVal b As Bitmap, ByVal Weight As Integer) As Bitmap
        Dim m As New ConvolutionMatrix
        m.SetAll(1)

        m.Pixel = Weight
        ' Edge neighbours weigh 2 and corners 1, so the weights sum to Weight + 12; the default 4
        ' divides by 16.
        m.TopMid = 2
        m.MidLeft = 2
        m.MidRight = 2
        m.BottomMid = 2
        m.Factor = Weight + 12

        Return Convolve3x3(b, m)
    End Function

    Public Shared Function GaussianBlur(ByVal b As Bitmap) As Bitmap
        Return GaussianBlur(b, 4)
    End Function

    Public Shared Function MeanRemoval(ByVal b As Bitmap, ByVal Weight As Integer) As Bitmap
        Dim m As New ConvolutionMatrix
        ' Neighbours weigh -1, so the sum is Weight - 8; the default 9 gives Factor 1, keeping
        ' flat areas and amplifying differences from the neighbourhood.
        m.SetAll(-1)
        m.Pixel = Weight
        m.Factor = Weight - 8
        Return Convolve3x3(b, m)
    End Function

    Public Shared Function MeanRemoval(ByVal b As Bitmap) As Bitmap
        Return MeanRemoval(b, 9)
    End Function

    Public Shared Function Sharpen(ByVal b As Bitmap, ByVal Weight As Integer) As Bitmap
        Dim m As New ConvolutionMatrix
        ' Corners weigh 0 and edge neighbours -2, so the sum is Weight - 8; the default 11 gives
        ' Factor 3, keeping flat areas and boosting differences from the four direct neighbours.
        m.SetAll(0)
        m.Pixel = Weight
        m.TopMid = -2
        m.MidLeft = -2
        m.MidRight = -2
        m.BottomMid = -2
        m.Factor = Weight - 8
        Return Convolve3x3(b, m)
    End Function

    Public Shared Function Sharpen(ByVal b As Bitmap) As Bitmap
        Return Sharpen(b, 11)
    End Function

End Class
End Namespace
