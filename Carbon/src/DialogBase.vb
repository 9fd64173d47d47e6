' A base dialog that, when PaintCustom is on, draws its own look: a vertical gradient background,
' a 22-pixel horizontal gradient header with the window text in white, and a white rounded panel
' with a grey border. OnPaint runs these in order through PaintBackground, PaintHeader and
' PaintPanel, then lets the Paint handlers draw on top. PaintPanel gets its outline from
' GetRoundedRect, which hands off to GetCapsule when the radius is too big for the rectangle. The
' panel brush and pen are made in the Load handler and released in the Disposed handler, so custom
' painting relies on Load having run. Header colours are kept as Color values but are read and
' written as HTML strings.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class DialogBase

    Protected _HeaderBrush As Brush
    Private _PanelBrush As Brush
    Private _PanelPen As Pen

    Private _HeaderStartColor As Color
    Private _HeaderEndColor As Color
    Private _ShowShadow As Boolean
    Private _PaintCustom As Boolean

    Protected _MessageStyle As MessageStyle = MessageStyle.OkCancel

    ''' <summary>
    ''' Window class style bit that CreateParams ORs in to ask the system for a drop shadow.
    ''' </summary>
    Const CS_DROPSHADOW As Long = &H20000

    Public Enum MessageStyle As Integer
        Ok = 0
        OkCancel = 1
        YesNo = 2
        YesNoCancel = 3
        Critical = Ok ' an error notice: MessageBox has no icons, so it gets the OK button alone
    End Enum
    Public Enum MessageResult As Integer
        Ok = 0
        Yes = 1
        No = 2
        Cancel = 3
    End Enum

    Public Sub New()
        MyBase.New()
        ' These go through the string properties, so the HTML text is parsed into the Color fields
        ' that PaintHeader uses.
        HeaderStartColor = "#FD8812"
        HeaderEndColor = "#FABC28"

        ' Double buffering with AllPaintingInWmPaint and UserPaint sends all drawing through
        ' OnPaint into an off-screen buffer. ResizeRedraw repaints the whole client area on each
        ' resize, so the stretched gradients and panel are redrawn at the new size.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' CreateParams is read when the window handle is created, so ShowShadow only has an
            ' effect if it is set before then.
            If _ShowShadow Then
                cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            End If
            Return cp
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' When PaintCustom is False only MyBase.OnPaint runs, so the Paint handlers still draw.
        If Not _PaintCustom Then MyBase.OnPaint(e) : Return
        PaintBackground(e.Graphics)
        PaintHeader(e.Graphics)
        ' The panel sits 10 px in from the left and right and 32 px from the top, just under the
        ' 22 px header, and leaves 35 px below it. For example, a 300x200 client area gives a
        ' panel at (10,32) that is 280x133 and ends at y 165.
        PaintPanel(e.Graphics, 10, 32, ClientSize.Width - 20, ClientSize.Height - 22 - 20 - 25)
        Dim headerTextBrush As Brush = New SolidBrush(Color.White)
        Dim headerFont As Font = New Font("Tahoma", 8, FontStyle.Bold)
        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.TextContrast = 0
        ' Text drawn at (8,4) falls inside the 22-pixel header strip.
        e.Graphics.DrawString(Me.Text, headerFont, headerTextBrush, 8, 4)

        headerTextBrush.Dispose() : headerTextBrush = Nothing
        headerFont.Dispose() : headerFont = Nothing

        ' The Paint handlers run last, so they draw over the custom background.
        MyBase.OnPaint(e)
    End Sub


    Private Sub DialogBase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        _PanelBrush = New SolidBrush(Color.White)
        _PanelPen = New Pen(System.Drawing.ColorTranslator.FromHtml("#999999"))
    End Sub

    Private Sub DialogBase_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If _PanelBrush IsNot Nothing Then _PanelBrush.Dispose()
        If _PanelPen IsNot Nothing Then _PanelPen.Dispose()
    End Sub

    ''' <summary>
    ''' StartColor and r are typed Object so they can be optional. When left out they default to
    ''' SystemColors.ControlLight and the full client area; when given they must convert to Color
    ''' and Rectangle.
    ''' </summary>
    Protected Sub PaintBackground(ByRef g As Graphics, Optional ByVal StartColor As Object = Nothing, Optional ByVal r As Object = Nothing)
        If StartColor Is Nothing Then StartColor = SystemColors.ControlLight
        If r Is Nothing Then r = New Rectangle(0, 0, ClientSize.Width, ClientSize.Height)
        ' The two colours passed here are replaced by the three-stop InterpolationColors below, so
        ' only the 90-degree (top-to-bottom) angle counts.
        Dim lgb As New Drawing2D.LinearGradientBrush(CType(r, Rectangle), SystemColors.ControlLight, SystemColors.ControlDark, 90.0F, False)
        Dim cblend As Drawing2D.ColorBlend = New ColorBlend()
        Dim colors(2) As System.Drawing.Color
        colors(0) = StartColor
        colors(1) = SystemColors.Control
        colors(2) = SystemColors.ControlDark
        Dim pos(2) As Single
        pos(0) = 0.0F
        ' The middle stop puts SystemColors.Control at 80% of the height, so only the last fifth
        ' shades into ControlDark.
        pos(1) = 0.8F
        pos(2) = 1.0F
        cblend.Colors = colors
        cblend.Positions = pos
        lgb.InterpolationColors = cblend

        g.FillRectangle(lgb, r)

        lgb.Dispose() : lgb = Nothing
        cblend = Nothing
    End Sub

    Protected Sub PaintHeader(ByRef g As Graphics)
        Dim r As Rectangle = New Rectangle(0, 0, ClientSize.Width, 22)
        Dim lgb As New Drawing2D.LinearGradientBrush(r, _HeaderStartColor, _HeaderEndColor, 0.0F, False)
        Dim cblend As Drawing2D.ColorBlend = New ColorBlend()
        Dim colors() As System.Drawing.Color = {_HeaderStartColor, _HeaderEndColor, _HeaderStartColor}
        ' With the centre stop just past halfway, the header runs from the start colour to the end
        ' colour in the middle and back to the start colour on the right.
        Dim pos() As Single = {0.0F, 0.502F, 1.0F}
        cblend.Colors = colors
        cblend.Positions = pos
        lgb.InterpolationColors = cblend
        g.FillRectangle(lgb, r)
        lgb.Dispose() : lgb = Nothing
        cblend = Nothing
    End Sub

    Protected Sub PaintPanel(ByRef g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        ' One pixel is taken off the width and height so that the outline drawn along the path's
        ' edge stays inside the requested area.
        Dim r As New RectangleF(x, y, width - 1, height - 1)
        Dim path As GraphicsPath = GetRoundedRect(r, 6.0F)
        ' Antialiasing smooths the rounded corners. These settings stay on the Graphics for
        ' anything drawn later in the same paint, including the header text.
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.CompositingMode = Drawing2D.CompositingMode.SourceOver
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        g.FillPath(_PanelBrush, path)
        g.DrawPath(_PanelPen, path)
        path.Dispose() : path = Nothing
    End Sub

    Protected Function GetRoundedRect(ByVal BaseRect As RectangleF, ByVal Radius As Single) As GraphicsPath

        Dim gp As New GraphicsPath()
        With gp
            ' A zero or negative radius gives a plain rectangle.
            If Radius <= 0.0F Then
                .AddRectangle(BaseRect)
                .CloseFigure()
                Return gp
            End If
            ' Two radii spanning the shorter side would make the corners overlap, so a capsule is
            ' drawn instead. For example, a 100x10 rectangle with radius 6 is at least 5, so it
            ' becomes a capsule.
            If Radius >= (Math.Min(BaseRect.Width, BaseRect.Height)) / 2.0 Then
                Return GetCapsule(BaseRect)
            End If
            Dim Diameter As Single = Radius + Radius
            Dim sizeF As New SizeF(Diameter, Diameter)
            Dim arc As New RectangleF(BaseRect.Location, sizeF)
            ' Corner arcs are added clockwise from the top-left, each a 90-degree sweep inside a
            ' Diameter-sized square that moves to the next corner. CloseFigure joins them with
            ' straight edges.
            .AddArc(arc, 180, 90)
            arc.X = BaseRect.Right - Diameter
            .AddArc(arc, 270, 90)
            arc.Y = BaseRect.Bottom - Diameter
            .AddArc(arc, 0, 90)
            arc.X = BaseRect.Left
            .AddArc(arc, 90, 90)
            .CloseFigure()
        End With
        Return gp

    End Function

    Protected Function GetCapsule(ByVal BaseRect As RectangleF) As GraphicsPath

        Dim gp As New GraphicsPath()
        With gp
            Try
                Dim diameter As Single
                Dim arc As RectangleF
                ' The shorter side sets the diameter, and two half-circles cap the ends of the
                ' longer side; equal sides give a circle.
                If BaseRect.Width > BaseRect.Height Then
                    ' Horizontal capsule
                    diameter = BaseRect.Height
                    Dim sizeF As New SizeF(diameter, diameter)
                    arc = New RectangleF(BaseRect.Location, sizeF)
                    .AddArc(arc, 90, 180)
                    arc.X = BaseRect.Right - diameter
                    .AddArc(arc, 270, 180)
                ElseIf BaseRect.Height > BaseRect.Width Then
                    ' Vertical capsule
                    diameter = BaseRect.Width
                    Dim sizeF As New SizeF(diameter, diameter)
                    arc = New RectangleF(BaseRect.Location, sizeF)
                    .AddArc(arc, 180, 180)
                    arc.Y = BaseRect.Bottom - diameter
                    .AddArc(arc, 0, 180)
                Else
                    ' Circle
                    .AddEllipse(BaseRect)
                End If
            Catch ex As Exception
                ' Any failure while adding arcs falls back to an ellipse with the same bounds, and
                ' Finally closes the figure in both cases.
                .AddEllipse(BaseRect)
            Finally
                .CloseFigure()
            End Try
        End With
        Return gp

    End Function



    ''' <summary>
    ''' Holds the colour as an HTML string: setting it parses the text with FromHtml, and reading it
    ''' formats the colour with ToHtml. Setting it does not repaint by itself.
    ''' </summary>
    Public Property HeaderStartColor() As String
        Get
            Return ColorTranslator.ToHtml(_HeaderStartColor)
        End Get
        Set(ByVal value As String)
            _HeaderStartColor = ColorTranslator.FromHtml(value)
        End Set
    End Property

    Public Property HeaderEndColor() As String
        Get
            Return ColorTranslator.ToHtml(_HeaderEndColor)
        End Get
        Set(ByVal value As String)
            _HeaderEndColor = ColorTranslator.FromHtml(value)
        End Set
    End Property

    Public WriteOnly Property ShowShadow() As Boolean
        Set(ByVal value As Boolean)
            _ShowShadow = value
        End Set
    End Property

    ''' <summary>
    ''' Off by default, in which case OnPaint leaves all drawing to the base class and the Paint
    ''' handlers.
    ''' </summary>
    Public Property PaintCustom() As Boolean
        Get
            Return _PaintCustom
        End Get
        Set(ByVal value As Boolean)
            _PaintCustom = value
        End Set
    End Property

End Class
