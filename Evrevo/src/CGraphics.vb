Imports System.IO
Imports System.Net

Public Class CGraphics
    Implements IDisposable

#Region "Var declarations"
    Public oGraphics As System.Drawing.Graphics
    Public Brush As CBrush
    Public Pen As CPen
    Public Font As CFont
    Private szWidgetPath As String
    Private _Bitmap As Bitmap

    Private _Container As System.Drawing.Drawing2D.GraphicsContainer
#End Region

#Region "String drawing"
    Private _StringFormat As New System.Drawing.StringFormat
    Private _StringAlign As Integer
    Public StringShadow As Boolean
    Public StringShadowOpacity As Single = 120
    Public StringOutline As Boolean
    Public StringOutlineFill As Boolean = True
    Public StringHalo As Boolean
    Public StringHaloFill As Boolean = True
    Public StringHaloOpacity As Single = 20

    Public Property StringAlign() As Integer
        Get
            Return _StringAlign
        End Get
        Set(ByVal Value As Integer)
            ' Values 0 to 8 form a 3×3 grid read row by row: Value Mod 3 picks the horizontal
            ' alignment (Near, Center, Far) and Value \ 3 picks the vertical one. For example, 5
            ' gives Far horizontally and Center vertically. Any other value leaves the format
            ' unchanged but is still stored.
            Select Case Value
                Case 0
                    _StringFormat.Alignment = StringAlignment.Near
                    _StringFormat.LineAlignment = StringAlignment.Near
                Case 1
                    _StringFormat.Alignment = StringAlignment.Center
                    _StringFormat.LineAlignment = StringAlignment.Near
                Case 2
                    _StringFormat.Alignment = StringAlignment.Far
                    _StringFormat.LineAlignment = StringAlignment.Near
                Case 3
                    _StringFormat.Alignment = StringAlignment.Near
                    _StringFormat.LineAlignment = StringAlignment.Center
                Case 4
                    _StringFormat.Alignment = StringAlignment.Center
                    _StringFormat.LineAlignment = StringAlignment.Center
                Case 5
                    _StringFormat.Alignment = StringAlignment.Far
                    _StringFormat.LineAlignment = StringAlignment.Center
                Case 6
                    _StringFormat.Alignment = StringAlignment.Near
                    _StringFormat.LineAlignment = StringAlignment.Far
                Case 7
                    _StringFormat.Alignment = StringAlignment.Center
                    _StringFormat.LineAlignment = StringAlignment.Far
                Case 8
                    _StringFormat.Alignment = StringAlignment.Far
                    _StringFormat.LineAlignment = StringAlignment.Far
            End Select
            _StringAlign = Value
        End Set
    End Property
#End Region

#Region "Graphics surface properties"
    Private _UseAntiAlias As Boolean = True

    Public Property AntiAlias() As Boolean
        Get
            Return _UseAntiAlias
        End Get
        Set(ByVal Value As Boolean)
            _UseAntiAlias = Value

            ' This setter touches oGraphics, so it needs a live Graphics. Off uses ClearType at
            ' contrast 4, and on uses anti-aliasing at contrast 0.
            If Value = False Then
                oGraphics.SmoothingMode = Drawing2D.SmoothingMode.Default
                oGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                oGraphics.TextContrast = 4

            Else
                oGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                oGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
                oGraphics.TextContrast = 0
            End If
        End Set
    End Property

#End Region

    Public Sub New(ByRef bmp As Bitmap)
        _Bitmap = bmp
        ' Assign the oGraphics object to the current Graphics object
        oGraphics = Graphics.FromImage(bmp)

        ' Set surface params
        oGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

        oGraphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality

        oGraphics.CompositingMode = Drawing2D.CompositingMode.SourceOver

        oGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        oGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        oGraphics.TextContrast = 0
        ' Setup default font
        Font = New CFont

        ' Setup default brush and pen
        Brush = New CBrush
        Pen = New CPen
    End Sub

    Public Sub ReInit(ByRef bmp As Bitmap)
        _Bitmap = bmp
        ' The old Graphics is disposed before a new one is made over the new bitmap.
        oGraphics.Dispose()
        oGraphics = Nothing

        ' Assign the oGraphics object to the current Graphics object
        oGraphics = Graphics.FromImage(bmp)

        ' Set surface params
        oGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        oGraphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        oGraphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
        ' A new Graphics starts with default smoothing and text hints, so the stored anti-alias
        ' choice is applied again. Font, Brush and Pen carry over unchanged.
        AntiAlias = _UseAntiAlias
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
        ' After Dispose, oGraphics and Font are Nothing, so any further drawing call throws.
        oGraphics.Dispose()
        oGraphics = Nothing
        Font.oFont.Dispose()
        Font = Nothing
    End Sub

    Public Sub Clear()
        ' Clears to fully transparent rather than black.
        oGraphics.Clear(Color.FromArgb(0, 0, 0, 0))
    End Sub

    Public Sub ClearRect(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)

        Dim bmd As Imaging.BitmapData

        Dim PixelSize As Integer = 4

        Dim r As Rectangle

        Try
            ' Only the part of the area inside the bitmap is cleared; an area wholly outside it
            ' clears nothing.
            r = Rectangle.Intersect(New Rectangle(x, y, width, height), New Rectangle(0, 0, _Bitmap.Width, _Bitmap.Height))
            ' Zero bytes are transparent in the premultiplied layout too; Mono's libgdiplus points
            ' a lock in the bitmap's own layout (32bppArgb) at the bitmap's corner, not the area.
            bmd = _Bitmap.LockBits(r, Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppPArgb)
        Catch ex As Exception
            Exit Sub
        End Try

        For y = 0 To bmd.Height - 1

            ' One byte is written per pass, so a 10 pixel wide area takes 40 passes per row, at
            ' offset Stride * y + x.
            For x = 0 To bmd.Width * PixelSize - 1
                Try
                    Runtime.InteropServices.Marshal.WriteByte(bmd.Scan0, bmd.Stride * y + 1 * x, 0)
                Catch e As InvalidOperationException
                End Try
            Next
        Next y

        _Bitmap.UnlockBits(bmd)
    End Sub

    Public Function LoadImage(ByVal szPath As String) As Image

        Dim FileInfo As FileInfo

        Try
            FileInfo = New FileInfo(szPath)
        Catch ex As Exception
            ' A malformed path and a missing file both give Nothing instead of an exception.
            LoadImage = Nothing
            Exit Function
        End Try

        If FileInfo.Exists Then
            ' The comparison is case sensitive, so only a lowercase ".ico" takes the FromFile
            ' branch. Image.FromFile keeps the file locked until the image is disposed.
            If Not FileInfo.Extension = ".ico" Then
                Dim fsIn As New FileStream(szPath, FileMode.Open, FileAccess.Read)
                ' An image read from a stream needs that stream for its whole life, so a copy
                ' that needs none is returned and the stream is closed.
                Using img As Image = Bitmap.FromStream(fsIn)
                    LoadImage = New Bitmap(img)
                End Using
                fsIn.Close()
                fsIn = Nothing
            Else
                LoadImage = Bitmap.FromFile(szPath)
            End If

        Else
            Return Nothing
        End If


        szPath = Nothing
    End Function

    Public Function LoadWebImage(ByVal szAddress As String) As Image

        Try
            Dim requestPic As WebRequest = WebRequest.Create(szAddress)

            szAddress = Nothing

            ' Any failure, including a network error or undecodable data, returns Nothing. The
            ' request blocks until the response arrives. The response is closed, which frees its
            ' connection for the next request, so a copy of the image that needs no stream is
            ' returned.
            Using response As WebResponse = requestPic.GetResponse, img As Image = Bitmap.FromStream(response.GetResponseStream)
                Return New Bitmap(img)
            End Using
        Catch weException As WebException
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Function ImageWidth(ByVal szFile As String) As Integer
        Dim bmp As Bitmap

        ' This decodes the whole file just for one dimension and throws if the file is missing.
        bmp = Bitmap.FromFile(szFile)

        ImageWidth = bmp.Width

        bmp.Dispose()
        bmp = Nothing
    End Function

    Public Function ImageHeight(ByVal szFile As String) As Integer
        Dim bmp As Bitmap

        bmp = Bitmap.FromFile(szFile)

        ImageHeight = bmp.Height

        bmp.Dispose()
        bmp = Nothing
    End Function

    Function ImageAlpha(ByVal oImage As Object, ByVal Alpha As Integer) As Image
        Dim oRectangle As Rectangle
        Dim oGrapx As Graphics
        Dim oBitmap As Bitmap
        Dim oClone As Bitmap
        Dim oAttrib As Imaging.ImageAttributes
        Dim oColorMatrix As Imaging.ColorMatrix

        If Alpha < 0 Then Alpha = 0
        If Alpha > 100 Then Alpha = 100
        oBitmap = New Bitmap(CType(oImage, Image))
        oClone = New Bitmap(oBitmap)
        oAttrib = New Imaging.ImageAttributes()
        oColorMatrix = New Imaging.ColorMatrix()
        oColorMatrix.Matrix00 = 1
        oColorMatrix.Matrix11 = 1
        oColorMatrix.Matrix22 = 1
        ' Alpha is a percentage that only scales each pixel's alpha. For example, 40 gives 0.4, so
        ' alpha 255 becomes 102. The input image is left undisposed, and the caller owns the
        ' returned clone.
        oColorMatrix.Matrix33 = Alpha / 100
        oAttrib.SetColorMatrix(oColorMatrix, Imaging.ColorMatrixFlag.Default, Imaging.ColorAdjustType.Bitmap)
        oGrapx = Graphics.FromImage(oClone)
        oGrapx.Clear(Color.Transparent)
        oGrapx.DrawImage(oBitmap, New Rectangle(0, 0, oClone.Width, oClone.Height), _
          0, 0, oClone.Width, oClone.Height, GraphicsUnit.Pixel, oAttrib)
        oGrapx.Dispose()
        oAttrib.Dispose()
        oBitmap.Dispose()
        Return oClone
    End Function

    Function ImageGrayscale(ByVal source) As Image
        Dim i As Integer, tx As Integer, ty As Integer
        Dim bm As New Bitmap(CType(source, Image).Width, CInt(source.Height))
        For ty = 0 To bm.Height - 1
            For tx = 0 To bm.Width - 1
                Dim c As Color = source.GetPixel(tx, ty)
                ' Luma weights give the grey level. For example, R=200, G=100, B=50 gives 60 + 59
                ' + 5.5 = 124.5, and CInt rounds that to even, giving 124. The output alpha is
                ' always 255, so transparency is lost.
                i = CInt(c.R * 0.3 + c.G * 0.59 + c.B * 0.11)
                bm.SetPixel(tx, ty, Color.FromArgb(i, i, i))
            Next
        Next
        ' The source is disposed here, so callers must not use it afterwards.
        source.Dispose()
        Return bm
    End Function

    Public Sub DrawImage(ByVal img As Object, ByVal x As Integer, ByVal y As Integer, Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing, Optional ByVal srcwidth As Object = Nothing, Optional ByVal srcheight As Object = Nothing, Optional ByVal maxwidth As Object = Nothing, Optional ByVal maxheight As Object = Nothing)
        If img Is Nothing Then Exit Sub

        ' Draw tiled if they want to scale
        If Not maxheight Is Nothing And Not maxwidth Is Nothing And Not srcheight Is Nothing And Not srcwidth Is Nothing And Not a Is Nothing And Not b Is Nothing Then

            a = CInt(a)
            b = CInt(b)
            srcwidth = CInt(srcwidth)
            srcheight = CInt(srcheight)
            maxwidth = CInt(maxwidth)
            maxheight = CInt(maxheight)

            ' The argument order shifts here. The caller's maxwidth and maxheight become the area
            ' to fill, and srcwidth and srcheight become the size of one tile.
            DrawImageTiled(img, x, y, CInt(a), CInt(b), CInt(maxwidth), CInt(maxheight), CInt(srcwidth), CInt(srcheight))

            Exit Sub
        End If

        ' Draw a part of an image
        If Not srcheight Is Nothing And Not srcwidth Is Nothing And Not a Is Nothing And Not b Is Nothing Then

            a = CInt(a)
            b = CInt(b)
            srcwidth = CInt(srcwidth)
            srcheight = CInt(srcheight)

            oGraphics.DrawImage(img, New Rectangle(x, y, CInt(srcwidth), CInt(srcheight)), a, b, srcwidth, srcheight, GraphicsUnit.Pixel)

            Exit Sub
        End If

        ' Draw an image and scale it
        If Not a Is Nothing And Not b Is Nothing Then

            a = CInt(a)
            b = CInt(b)

            oGraphics.DrawImage(img, New Rectangle(x, y, CInt(a), CInt(b)), New Rectangle(0, 0, img.width, img.height), GraphicsUnit.Pixel)

            Exit Sub
        End If

        ' Draw an image
        oGraphics.DrawImage(img, x, y, img.Width, img.Height)
    End Sub

    Public Sub DrawImageFromFile(ByVal path As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing, Optional ByVal srcwidth As Object = Nothing, Optional ByVal srcheight As Object = Nothing, Optional ByVal maxwidth As Object = Nothing, Optional ByVal maxheight As Object = Nothing)
        Dim img As Image = LoadImage(path)

        If Not img Is Nothing Then
            DrawImage(img, x, y, a, b, srcwidth, srcheight, maxwidth, maxheight)

            ' The loaded image is disposed once drawn. A missing file draws nothing.
            img.Dispose()
            img = Nothing
        End If
    End Sub

    Private Sub DrawImageTiled(ByRef image As Object, ByVal x As Integer, ByVal y As Integer, ByVal srcX As Integer, ByVal srcY As Integer, ByVal width As Integer, ByVal height As Integer, ByVal tileWidth As Integer, ByVal tileHeight As Integer)
        Dim width2, height2, i, j, a, b As Integer
        ' The column count rounds up. For a 250 wide area with 100 wide tiles that is 3 columns,
        ' and the last is 50 wide. A tile size of zero raises DivideByZeroException.
        j = width \ tileWidth
        If width Mod tileWidth > 0 Then j = j + 1
        i = height \ tileHeight
        If height Mod tileHeight > 0 Then i = i + 1
        For a = 1 To i
            For b = 1 To j
                If (b - 1) * tileWidth + tileWidth > width Then
                    width2 = width - (b - 1) * tileWidth
                Else
                    width2 = tileWidth
                End If
                If (a - 1) * tileHeight + tileHeight > height Then
                    height2 = height - (a - 1) * tileHeight
                Else
                    height2 = tileHeight
                End If
                ' Each tile crops the source at (srcX, srcY) to width2 × height2, so edge tiles are
                ' cut off rather than squeezed.
                DrawImage(image, x + (b - 1) * tileWidth, y + (a - 1) * tileHeight, srcX, srcY, width2, height2)
            Next
        Next
    End Sub

    Public Sub DrawString(ByVal text As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)

        If Not width Is Nothing And Not height Is Nothing Then
            width = CInt(width)
            height = CInt(height)
        End If

        ' Draw a shadow
        Dim sBrush As System.Drawing.SolidBrush
        Dim t As System.Drawing.Drawing2D.Matrix
        Dim gPath As System.Drawing.Drawing2D.GraphicsPath


        ' If we have a shadow, draw it now
        If StringShadow Then
            ' Save the state
            Dim sContainer As System.Drawing.Drawing2D.GraphicsContainer = oGraphics.BeginContainer()
            ' This hint is set inside the container, so EndContainer restores the previous one.
            oGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

            ' Move 2x2 to draw the shadow
            t = New System.Drawing.Drawing2D.Matrix(1, 0, 0, 1, 2, 2)
            ' This Transform is set inside the container, so EndContainer undoes the 2,2 offset.
            ' The container is a local one, so the one BeginRotate keeps in _Container stays.
            oGraphics.Transform = t

            ' Setup the font and brush
            sBrush = New System.Drawing.SolidBrush(Color.FromArgb(StringShadowOpacity, Brush.Brush.Color.R, Brush.Brush.Color.G, Brush.Brush.Color.B))
            ' Draw it!
            If width Is Nothing And height Is Nothing Then
                oGraphics.DrawString(text, Font.oFont, sBrush, New PointF(x, y), _StringFormat)
            Else
                oGraphics.DrawString(text, Font.oFont, sBrush, New RectangleF(x, y, CSng(width), CSng(height)), _StringFormat)
            End If

            ' Clean up
            sBrush.Dispose()
            sBrush = Nothing

            ' Restore the state
            oGraphics.EndContainer(sContainer)
            sContainer = Nothing
        End If

        ' Draw the halo
        If StringHalo And StringShadow = False Then
            ' The halo is skipped whenever a shadow is on. The outline below follows the same
            ' rule.
            DrawHalo(text, x, y, width, height)
        End If

        ' We're not using a halo or an outline, or the shadow has skipped
        ' them both: draw the string itself
        If StringOutline = False And StringHalo = False Or StringShadow Then
            ' Draw the text
            If width Is Nothing And height Is Nothing Then
                oGraphics.DrawString(text, Font.oFont, Font.oBrush, New PointF(x, y), _StringFormat)
            Else
                oGraphics.DrawString(text, Font.oFont, Font.oBrush, New RectangleF(x, y, CSng(width), CSng(height)), _StringFormat)
            End If
        End If

        ' If we have an outline, draw that
        If StringOutline And StringShadow = False Then
            ' Draw the string into a graphics path
            gPath = New System.Drawing.Drawing2D.GraphicsPath()
            If width Is Nothing And height Is Nothing Then
                gPath.AddString(text, Font.oFont.FontFamily, Font.oFont.Style, Font.oFont.Size, New PointF(x, y), _StringFormat)
            Else
                gPath.AddString(text, Font.oFont.FontFamily, Font.oFont.Style, Font.oFont.Size, New RectangleF(x, y, CSng(width), CSng(height)), _StringFormat)
            End If

            ' Fill the path?
            If StringOutlineFill Then
                oGraphics.FillPath(Font.oBrush, gPath)
            End If

            oGraphics.DrawPath(Pen.Pen, gPath)

            gPath.Dispose()
            gPath = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Eight offsets at radii 1 to 3 give 24 draws at StringHaloOpacity, so the overlaps build up
    ''' to a stronger halo near the text. These draws ignore width, height and _StringFormat.
    ''' </summary>
    Private Sub DrawHalo(ByVal text As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)

        ' This holds the colour to draw
        Dim sBrush As System.Drawing.SolidBrush

        ' Setup the font and brush
        sBrush = New System.Drawing.SolidBrush(Color.FromArgb(StringHaloOpacity, Brush.Brush.Color.R, Brush.Brush.Color.G, Brush.Brush.Color.B))

        ' Move 1x1
        x = x + 1
        ' Every halo draw and the halo fill are shifted by one pixel right and down from the
        ' requested position.
        y = y + 1

        ' Draw the halo
        ' Draw each point around the text at (3 x 1)
        ' starting top left of original text and working around
        For i As Integer = 1 To 3
            oGraphics.DrawString(text, Font.oFont, sBrush, x - i, y - i)
            oGraphics.DrawString(text, Font.oFont, sBrush, x, y - i)
            oGraphics.DrawString(text, Font.oFont, sBrush, x + i, y - i)

            oGraphics.DrawString(text, Font.oFont, sBrush, x - i, y)
            oGraphics.DrawString(text, Font.oFont, sBrush, x + i, y)

            oGraphics.DrawString(text, Font.oFont, sBrush, x - i, y + i)
            oGraphics.DrawString(text, Font.oFont, sBrush, x, y + i)
            oGraphics.DrawString(text, Font.oFont, sBrush, x + i, y + i)
        Next

        ' Draw the fill?
        If StringHaloFill Then
            oGraphics.DrawString(text, Font.oFont, Font.oBrush, x, y, _StringFormat)
        End If

        sBrush.Dispose()
        sBrush = Nothing
    End Sub


    ' BeginRotate Rotates the coordinates of the pointer
    Function BeginRotate(ByVal iAngle As Single, Optional ByVal px As Integer = 0, Optional ByVal py As Integer = 0) As Drawing2D.GraphicsContainer

        ' Save the state
        If Not (iAngle = 0) Then
            ' Minus this off otherwise it will rotate 180 when it is 360
            iAngle = iAngle - 0.0001F

            ' The current transform is copied before the container opens. The rotation about (px,
            ' py) is then appended so it acts after any existing transform. A second BeginRotate
            ' overwrites _Container, so EndRotate can undo only the latest one. An angle of 0
            ' opens no container.
            Dim t As Drawing2D.Matrix = oGraphics.Transform()
            _Container = oGraphics.BeginContainer

            ' Rotate around the given point
            t.RotateAt(iAngle, New PointF(px, py), Drawing2D.MatrixOrder.Append)

            oGraphics.Transform = t
        End If
    End Function

    ' EndRotate resets the co-ordinate system
    Public Sub EndRotate()
        If Not _Container Is Nothing Then
            oGraphics.EndContainer(_Container)
            _Container = Nothing
        End If
    End Sub

    ' GetStringWidth?
    Function GetStringWidth(ByVal text As String) As Integer
        Return GetSize(text).Width
    End Function

    ' GetStringHeight?
    Function GetStringHeight(ByVal text As String, Optional ByVal width As Object = Nothing) As Integer
        Return GetSize(text, width).Height
    End Function

    ' Get the size
    Private Function GetSize(ByVal text As String, Optional ByVal width As Object = Nothing) As SizeF
        If width Is Nothing Then
            Return oGraphics.MeasureString(text, Font.oFont)
        Else

            ' width is passed through late-bound as the wrap width in pixels. GetStringWidth and
            ' GetStringHeight round the resulting Single to an Integer.
            Return oGraphics.MeasureString(text, Font.oFont, width)

        End If
    End Function

    ' DrawRect Draws a rectangle according to the parameters 
    Function DrawRect(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, Optional ByVal bFill As Boolean = False)
        If bFill = True Then
            oGraphics.FillRectangle(Brush.Brush, x, y, width, height)
        Else
            ' DrawRectangle's outline reaches x + width, one pixel wider than the fill.
            oGraphics.DrawRectangle(Pen.Pen, x, y, width, height)
        End If
    End Function

    ' FillRectGradient fills a rectangle with a gradient
    Function FillRectGradient(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal hexFrom As String, ByVal hexTo As String, Optional ByVal Mode As Integer = 0, Optional ByVal Alpha As Integer = 255)

        ' Mode 1 is vertical, Mode 2 is forward diagonal, and any other value falls back to
        ' horizontal.
        Dim setMode As System.Drawing.Drawing2D.LinearGradientMode = Drawing2D.LinearGradientMode.Horizontal

        If Mode = 1 Then
            setMode = Drawing2D.LinearGradientMode.Vertical
        End If

        If Mode = 2 Then
            setMode = Drawing2D.LinearGradientMode.ForwardDiagonal
        End If

        Dim from_color As Color = ColorTranslator.FromHtml(hexFrom)
        Dim to_color As Color = ColorTranslator.FromHtml(hexTo)

        ' When Alpha is 255, any alpha in the hex colours is kept. Below 255, Alpha replaces it on
        ' both ends.
        If Alpha < 255 Then
            from_color = Color.FromArgb(Alpha, from_color.R, from_color.G, from_color.B)
            to_color = Color.FromArgb(Alpha, to_color.R, to_color.G, to_color.B)
        End If

        Dim brush As New Drawing2D.LinearGradientBrush(New RectangleF(CSng(x), CSng(y), CSng(width), CSng(height)), from_color, to_color, setMode)

        oGraphics.FillRectangle(brush, x, y, width, height)

        brush.Dispose()
        brush = Nothing
        setMode = Drawing2D.LinearGradientMode.Horizontal
    End Function

    ' DrawRoundRect Draws a rectangle according to the parameters 
    Function DrawRoundRect(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal radius As Integer, Optional ByVal bFill As Boolean = False)
        Dim gP As Drawing2D.GraphicsPath
        gP = GetRoundedRect(New RectangleF(x, y, width, height), radius)
        If bFill = True Then
            oGraphics.FillPath(Brush.Brush, gP)
        Else
            oGraphics.DrawPath(Pen.Pen, gP)
        End If

        gP.Dispose()
        gP = Nothing
    End Function

    ' This draws a rounded rectangle
    Private Function GetRoundedRect(ByVal BaseRect As RectangleF, ByVal Radius As Single) As Drawing2D.GraphicsPath

        ' if corner radius is less than or equal to zero, 
        ' return the original rectangle 
        Dim gp As New Drawing2D.GraphicsPath()

        If Radius <= 0.0F Then
            gp.AddRectangle(BaseRect)
            gp.CloseFigure()
            Return gp
        End If

        ' if the corner radius is greater than or equal to 
        ' half the width, or height (whichever is shorter) 
        ' then return a capsule instead of a lozenge 
        If Radius >= (Math.Min(BaseRect.Width, BaseRect.Height)) / 2.0 Then
            Return GetCapsule(BaseRect)
        End If

        ' create the arc for the rectangle sides and declare 
        ' a graphics path object for the drawing 
        Dim diameter As Single = Radius * 2.0F
        Dim sizeF As New SizeF(diameter, diameter)
        Dim arc As New RectangleF(BaseRect.Location, sizeF)

        With gp
            ' The corners are added clockwise, starting top left, and CloseFigure joins them with
            ' straight edges.
            .AddArc(arc, 180, 90)

            arc.X = BaseRect.Right - diameter
            .AddArc(arc, 270, 90)

            arc.Y = BaseRect.Bottom - diameter
            .AddArc(arc, 0, 90)

            arc.X = BaseRect.Left
            .AddArc(arc, 90, 90)
            .CloseFigure()
        End With

        ' return the path to the calling procedure 
        Return gp
    End Function

    ' Get the rounded/capsule rec
    Private Function GetCapsule(ByVal BaseRect As RectangleF) As Drawing2D.GraphicsPath

        ' declare variables 
        Dim diameter As Single
        Dim arc As RectangleF
        Dim path As New Drawing2D.GraphicsPath()

        Try
            ' A wide rect gets half circles at left and right, and a tall one gets them at top and
            ' bottom. A square becomes a circle, as does any path that fails to build.
            If BaseRect.Width > BaseRect.Height Then

                ' determine the rect dimensions and build the path 
                diameter = BaseRect.Height

                With path
                    arc = New RectangleF(BaseRect.Location, New SizeF(diameter, diameter))
                    .AddArc(arc, 90, 180)

                    arc.X = BaseRect.Right - diameter
                    .AddArc(arc, 270, 180)
                End With

            ElseIf BaseRect.Height > BaseRect.Width Then

                ' determine the rect dimensions and build the path 
                diameter = BaseRect.Width

                With path
                    arc = New RectangleF(BaseRect.Location, New SizeF(diameter, diameter))
                    .AddArc(arc, 180, 180)

                    arc.Y = BaseRect.Bottom - diameter
                    .AddArc(arc, 0, 180)
                End With
            Else
                path.AddEllipse(BaseRect)
            End If
        Catch
            path.AddEllipse(BaseRect)
        Finally
            path.CloseFigure()
        End Try

        ' return the capsule to the calling procedure 
        Return path
    End Function

    ' DrawLine Draws a line
    Function DrawLine(ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer)
        oGraphics.DrawLine(Pen.Pen, x, y, cx, cy)
    End Function

    ' DrawArc Draws an arc
    Function DrawArc(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal startAngle As Integer, ByVal sweepAngle As Integer)
        oGraphics.DrawArc(Pen.Pen, x, y, width, height, startAngle, sweepAngle)
    End Function

    ' DrawPie Draws a pie
    Function DrawPie(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal startAngle As Integer, ByVal sweepAngle As Integer, Optional ByVal bFill As Boolean = False)
        If bFill = False Then
            oGraphics.DrawPie(Pen.Pen, x, y, width, height, startAngle, sweepAngle)
        Else
            oGraphics.FillPie(Brush.Brush, x, y, width, height, startAngle, sweepAngle)
        End If
    End Function
End Class
