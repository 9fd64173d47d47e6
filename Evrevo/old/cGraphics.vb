' Wraps a GDI+ Graphics object with helpers that widget code calls to draw images, rotated images,
' text, rectangles, rounded rectangles, capsules, gradients and lines. A CGraphics draws either
' onto a Bitmap set up for high-quality smoothing, compositing and ClearType text, or straight
' onto a form, and ReInit moves the bitmap kind onto a new bitmap. Text calls take font and colour
' from the shared CFont, while outlines and fills use the CPen and CBrush fields. Path-based image
' helpers load, draw and dispose a file on each call, while the cache helpers draw an Image the
' caller keeps and reuses.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Net

Public Class CGraphics
    Implements IDisposable

    ''' <summary>
    ''' The live drawing surface; ReInit replaces it and Dispose sets it to Nothing, after which
    ''' every drawing method fails.
    ''' </summary>
    Public oGraphics As Graphics
    Public Brush As CBrush
    Public Pen As CPen
    Public Font As CFont
    ''' <summary>
    ''' Folder of the widget's own images, found by deleting the text "Evrevo.exe" from the
    ''' executable path and appending widgets\&lt;szWidgetDir&gt;.widget\, so "clock" gives &lt;exe
    ''' folder&gt;\widgets\clock.widget\.
    ''' </summary>
    Private szWidgetPath As String
    Public Sub New(ByRef bmp As Bitmap, ByVal szWidgetDir As String) 'For Form Surface
        ' SourceOver blends semi-transparent pixels onto what is already in the bitmap instead of
        ' replacing them; the other settings favour quality over speed.
        oGraphics = Graphics.FromImage(bmp)
        oGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        oGraphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
        oGraphics.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
        oGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        oGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        oGraphics.TextContrast = 0
        'For Me.Font Class
        Font = New CFont
        'End Font
        'For Internal Gifs
        szWidgetPath = Application.ExecutablePath.Replace("Evrevo.exe", "") & "widgets\" & szWidgetDir & ".widget\"
        'End Gifs
        Brush = New CBrush
        Pen = New CPen
    End Sub
    Public Sub New(ByRef frm As Form, ByVal szWidgetdir As String) 'For Normal Form
        ' CreateGraphics draws straight onto the form's client area, and only interpolation is
        ' set, so the other quality settings keep their GDI+ defaults.
        oGraphics = frm.CreateGraphics
        oGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        'For Me.Font Class
        Font = New CFont
        'End Font
        'For Internal Gifs
        szWidgetPath = Application.ExecutablePath.Replace("Evrevo.exe", "") & "widgets\" & szWidgetdir & ".widget\"
        'End Gifs
    End Sub
    ''' <summary>
    ''' This points all later drawing at another bitmap, with the same quality settings as the
    ''' bitmap constructor. The old Graphics is disposed; Font, Brush and Pen are kept.
    ''' </summary>
    Public Sub ReInit(ByRef bmp As Bitmap)
        oGraphics.Dispose()
        oGraphics = Graphics.FromImage(bmp)
        oGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        oGraphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
        oGraphics.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
        oGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        oGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        oGraphics.TextContrast = 0
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        oGraphics.Dispose()
        oGraphics = Nothing
        ' The CFont's GDI font is released along with the surface, so text cannot be drawn after
        ' Dispose.
        Font.oFont.Dispose()
        Font = Nothing
    End Sub
    Public Function Clear()
        ' Alpha 0 makes every pixel fully transparent, so a bitmap surface is erased rather than
        ' painted black.
        oGraphics.Clear(Color.FromArgb(0, 0, 0, 0))
    End Function
    'Draw Image
    Public Function DrawImage(ByVal szImage As String, ByVal x As Integer, ByVal y As Integer)
        ' Image.FromFile keeps the file locked while the image lives, so it is drawn at natural
        ' size and disposed at once; each call reads and decodes the file again.
        Dim bmp As Bitmap = Image.FromFile(szImage)
        oGraphics.DrawImage(bmp, x, y, bmp.Width, bmp.Height)
        bmp.Dispose()
        bmp = Nothing
    End Function
    Public Function DrawImageSlice(ByVal szImage As String, ByVal x As Integer, ByVal y As Integer, ByVal srcX As Integer, ByVal srcY As Integer, ByVal width As Integer, ByVal height As Integer)
        Dim bmp As Bitmap = Image.FromFile(szImage)
        ' Destination and source share width and height, so the slice is copied without scaling:
        ' srcX 32 with width 16 puts source columns 32 to 47 at x to x+15.
        Dim rect As New Rectangle(x, y, width, height)
        oGraphics.DrawImage(bmp, rect, srcX, srcY, width, height, GraphicsUnit.Pixel)
        bmp.Dispose()
        bmp = Nothing
    End Function
    Public Function DrawImageSized(ByVal szImage As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        Dim bmp As Bitmap = Image.FromFile(szImage)
        oGraphics.DrawImage(bmp, x, y, width, height)
        bmp.Dispose()
        bmp = Nothing
    End Function
    Public Function ImageWidth(ByVal szFile As String) As Integer
        Dim width As Integer
        ' The whole file is decoded only to read its size, and ImageWidth and ImageHeight each
        ' open it separately.
        Dim bmp As Bitmap = Bitmap.FromFile(szFile)
        width = bmp.Width
        bmp.Dispose()
        bmp = Nothing
        Return width
    End Function
    Public Function ImageHeight(ByVal szFile As String) As Integer
        Dim height As Integer
        Dim bmp As Bitmap = Bitmap.FromFile(szFile)
        height = bmp.Height
        bmp.Dispose()
        bmp = Nothing
        Return height
    End Function
    Public Function LoadImage(ByVal szPath As String) As Image
        ' The returned image keeps the file locked until the caller disposes it; it can be passed
        ' to the DrawCache methods for repeated drawing.
        Return Image.FromFile(szPath)
    End Function
    Public Function LoadWebImage(ByVal szAddress As String) As Image
        Dim _WebReq As WebRequest = WebRequest.Create(szAddress)
        Using response As WebResponse = _WebReq.GetResponse
            Dim imgStream As Stream = response.GetResponseStream
            ' Image.FromStream needs its stream for the image's whole lifetime, so a copy that
            ' needs none is returned, and the response is closed to free its connection for the
            ' next request. GetResponse throws on a failed request.
            Using oImg As Image = Image.FromStream(imgStream)
                Return New Bitmap(oImg)
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Draws a caller-owned image, for example from LoadImage or LoadWebImage, without disposing
    ''' it, so repeated frames need no file reads.
    ''' </summary>
    Public Function DrawCacheImage(ByRef oImg As Image, ByVal x As Integer, ByVal y As Integer)
        oGraphics.DrawImage(oImg, x, y, oImg.Width, oImg.Height)
    End Function
    Public Function DrawCacheImageSized(ByRef oImg As Image, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        oGraphics.DrawImage(oImg, x, y, width, height)
    End Function
    Public Function DrawCacheImageSlice(ByRef oImg As Image, ByVal x As Integer, ByVal y As Integer, ByVal srcX As Integer, ByVal srcY As Integer, ByVal width As Integer, ByVal height As Integer)
        Dim rect As New Rectangle(x, y, width, height)
        oGraphics.DrawImage(oImg, rect, srcX, srcY, width, height, GraphicsUnit.Pixel)
    End Function
    'End Draw Image
    'Draw Rotated Image
    Public Function DrawRotateImage(ByVal szImage As String, ByVal iAngle As Integer, ByVal theX As Integer, ByVal theY As Integer, Optional ByVal pX As Integer = 0, Optional ByVal pY As Integer = 0)
        Dim oImg As Bitmap = Bitmap.FromFile(szImage)
        ' BeginContainer saves the current transform and EndContainer restores it, so the rotation
        ' affects only this image.
        Dim box As GraphicsContainer = oGraphics.BeginContainer
        ' Reading Transform returns a copy, so the rotation takes effect only when the matrix is
        ' assigned back.
        Dim matrix As Drawing2D.Matrix = oGraphics.Transform
        If iAngle <> 0 Then
            ' Degrees, clockwise on screen, about (pX, pY), applied after any existing transform.
            ' The pivot defaults to the surface origin, so to spin a 40 by 40 image drawn at (100,
            ' 100) about its centre pass pX 120 and pY 120.
            matrix.RotateAt(iAngle, New PointF(pX, pY), MatrixOrder.Append)
            oGraphics.Transform = matrix
        End If
        oGraphics.DrawImage(oImg, theX, theY, oImg.Width, oImg.Height)
        oGraphics.EndContainer(box)
        oImg.Dispose()
        oImg = Nothing
    End Function
    Public Function DrawRotateCacheImage(ByRef oImg As Image, ByVal iAngle As Integer, ByVal theX As Integer, ByVal theY As Integer, Optional ByVal pX As Integer = 0, Optional ByVal pY As Integer = 0)
        Dim box As GraphicsContainer = oGraphics.BeginContainer
        Dim matrix As Drawing2D.Matrix = oGraphics.Transform
        If iAngle <> 0 Then
            matrix.RotateAt(iAngle, New PointF(pX, pY), MatrixOrder.Append)
            oGraphics.Transform = matrix
        End If
        oGraphics.DrawImage(oImg, theX, theY, oImg.Width, oImg.Height)
        oGraphics.EndContainer(box)
    End Function
    'End Draw Rotated Image
    'Draw String
    Public Function DrawString(ByVal szText As String, ByVal x As Integer, ByVal y As Integer)
        ' Text colour comes from the CFont's brush, not from the Brush field.
        oGraphics.DrawString(szText, Font.oFont, Font.oBrush, x, y)
    End Function
    Public Function DrawStringRect(ByVal szText As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        oGraphics.DrawString(szText, Font.oFont, Font.oBrush, New RectangleF(x, y, width, height))
    End Function
    'End DrawString
    'Get String Extents
    Public Function GetStringWidth(ByVal szString As String) As Integer
        Dim iWidth As Integer
        Dim stringSize As SizeF

        ' MeasureString adds padding around the text, so the width exceeds the ink slightly; CInt
        ' then rounds halves to even, so 12.5 gives 12 and 13.5 gives 14.
        stringSize = oGraphics.MeasureString(szString, Font.oFont)
        iWidth = CInt(stringSize.Width)
        Return iWidth
    End Function
    Public Function GetStringHeight(ByVal szString As String) As Integer
        Dim iHeight As Integer
        Dim stringSize As SizeF

        stringSize = oGraphics.MeasureString(szString, Font.oFont)
        iHeight = CInt(stringSize.Height)
        Return iHeight
    End Function
    Public Function GetStringHeightSetWidth(ByVal szString As String, ByVal maxWidth As Integer) As Integer
        Dim iHeight As Integer
        Dim stringSize As SizeF

        ' Wrapping at maxWidth makes the height grow with the number of lines, which sizes text
        ' for a fixed-width box.
        stringSize = oGraphics.MeasureString(szString, Font.oFont, maxWidth)
        iHeight = CInt(stringSize.Height)
        Return iHeight
    End Function
    'End Get String Extents
    Public Function DrawRect(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, Optional ByVal bFill As Boolean = False)
        ' bFill picks the CBrush for a solid fill or the CPen for an outline; the outline covers
        ' one pixel more to the right and bottom than the fill.
        If bFill = True Then
            oGraphics.FillRectangle(Brush.Brush, x, y, width, height)
        Else
            oGraphics.DrawRectangle(Pen.Pen, x, y, width, height)
        End If
    End Function
    ' Draw Filled Rect with a gradient
    Public Function FillRectGradient(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal hexFrom As String, ByVal hexTo As String, Optional ByVal Mode As Integer = 0)
        ' Mode 1 runs top to bottom, 2 from top-left to bottom-right, and 0 or any other value
        ' left to right; hexFrom and hexTo are HTML colours such as "#3366CC".
        Dim mMode As Drawing2D.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
        If Mode = 1 Then mMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        If Mode = 2 Then mMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        ' The brush rectangle equals the filled one, so the colours run exactly edge to edge.
        Dim oBrush As New Drawing2D.LinearGradientBrush(New RectangleF(x, y, width, height), ColorTranslator.FromHtml(hexFrom), ColorTranslator.FromHtml(hexTo), mMode)
        oGraphics.FillRectangle(oBrush, x, y, width, height)
        oBrush.Dispose()
    End Function
    'Draw Round Rect
    Public Function DrawRoundRect(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal radius As Integer, Optional ByVal bFill As Boolean = False)
        Dim path As Drawing2D.GraphicsPath = GetRoundedRect(New RectangleF(x, y, width, height), radius)
        If bFill = True Then
            oGraphics.FillPath(Brush.Brush, path)
        Else
            oGraphics.DrawPath(Pen.Pen, path)
        End If
        path.Dispose()
    End Function
    ''' <summary>
    ''' A radius of zero or less gives a plain rectangle, and one reaching half the shorter side
    ''' gives a capsule: for 100 by 40, radius 20 yields a capsule while radius 10 yields 20 by 20
    ''' corner arcs joined by straight sides.
    ''' </summary>
    Private Function GetRoundedRect(ByVal BaseRect As RectangleF, ByVal Radius As Single) As Drawing2D.GraphicsPath
        Dim RoundRect As New Drawing2D.GraphicsPath
        Dim Diameter As Single
        Dim ArcRectangle As RectangleF
        If Radius <= 0.0F Then
            RoundRect.AddRectangle(BaseRect)
            RoundRect.CloseFigure()
            Return RoundRect
        End If
        If Radius >= (Math.Min(BaseRect.Width, BaseRect.Height)) / 2.0 Then Return GetCapsule(BaseRect)
        Diameter = Radius * 2.0F
        ArcRectangle = New RectangleF(BaseRect.Location, New SizeF(Diameter, Diameter))
        With RoundRect
            ' Corners go clockwise from top-left, each arc starting at the angle where the
            ' previous one ended, and GraphicsPath draws the straight sides between consecutive
            ' arcs.
            .AddArc(ArcRectangle, 180, 90)
            ArcRectangle.X = BaseRect.Right - Diameter
            .AddArc(ArcRectangle, 270, 90)
            ArcRectangle.Y = BaseRect.Bottom - Diameter
            .AddArc(ArcRectangle, 0, 90)
            ArcRectangle.X = BaseRect.Left
            .AddArc(ArcRectangle, 90, 90)
            .CloseFigure()
        End With
        Return RoundRect
    End Function
    'End Draw Round Rect
    'Draw Capsule
    Private Function GetCapsule(ByVal baseRect As RectangleF) As Drawing2D.GraphicsPath
        Dim diameter As Single
        Dim arc As RectangleF
        Dim path As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
        Try
            If (baseRect.Width > baseRect.Height) Then
                ' return horizontal capsule
                diameter = baseRect.Height
                Dim sizeF As SizeF = New SizeF(diameter, diameter)
                arc = New RectangleF(baseRect.Location, sizeF)
                ' The left half sweeps from bottom through left to top, then the right half
                ' continues from top to bottom, so the path never crosses itself.
                path.AddArc(arc, 90, 180)
                arc.X = baseRect.Right - diameter
                path.AddArc(arc, 270, 180)
            ElseIf (baseRect.Height > baseRect.Width) Then
                ' return vertical capsule
                diameter = baseRect.Width
                Dim sizeF As SizeF = New SizeF(diameter, diameter)
                arc = New RectangleF(baseRect.Location, sizeF)
                path.AddArc(arc, 180, 180)
                arc.Y = baseRect.Bottom - diameter
                path.AddArc(arc, 0F, 180)
            Else
                ' return circle
                path.AddEllipse(baseRect)
            End If
        Catch ex As System.Exception
            ' Any failure while adding arcs falls back to an ellipse in the same bounds, and
            ' Finally closes whichever figure was built.
            path.AddEllipse(baseRect)
        Finally
            path.CloseFigure()
        End Try
        Return path
    End Function
    'End Draw Capsule
    Public Function DrawLine(ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer)
        ' cx and cy are the end point, not a width and height.
        oGraphics.DrawLine(Pen.Pen, x, y, cx, cy)
    End Function
End Class
