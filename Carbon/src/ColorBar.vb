''' <summary>
''' Shows a hue map shaded from light at the top to dark at the bottom, and lets the user pick a
''' color from it by clicking or by dragging with the left button. The constructor builds three
''' aligned bitmaps: _Base holds the raw hue rows, Image holds that map under a vertical
''' light-to-dark overlay, and _Alpha holds the overlay alone over white. A pick reads one point
''' from all three and raises ColorSelected. Over the map the cursor becomes a dropper loaded from
''' an embedded resource.
''' </summary>
Public Class ColorBar

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        _BorderPen = New Pen(Color.Black)

        InitializeComponent()

        'Adding base color
        If Image Is Nothing = False Then Image.Dispose()
        _Base = DrawMultiGradientBitmap()

        'Draw a shadow around the colorbar - to look like a sunken 3D-control with a border
        Dim Colors() As Color = {Color.White, Color.Transparent, Color.FromArgb(200, 0, 0, 0)}
        Dim Positions() As Single = {0.0F, 0.502F, 1.0F}

        Dim Rec As New Rectangle(2, 2, _Base.Width, _Base.Height)
        Dim G As Graphics
        Dim Brush As New Drawing2D.LinearGradientBrush(Rec, Color.White, Color.Black, 90.0F)
        Dim CB As New Drawing2D.ColorBlend
        CB.Colors = Colors
        CB.Positions = Positions

        Brush.InterpolationColors = CB

        ' The composite is 2 pixels larger than the 199x16 hue map drawn at 2,2, which leaves its
        ' first two columns and rows transparent; this offset is why picks read _Base at X - 2, Y
        ' - 2.
        Dim Bmp As New Bitmap(_Base.Width + 2, _Base.Height + 2, Imaging.PixelFormat.Format32bppArgb)
        G = Graphics.FromImage(Bmp)
        G.DrawImage(_Base, 2, 2, _Base.Width, _Base.Height)

        Dim Bound As New Rectangle(2, 2, _Base.Width, _Base.Height)
        G.FillRectangle(Brush, Bound)
        G.Dispose()
        G = Nothing

        Image = Bmp

        Bound = New Rectangle(2, 2, _Base.Width, _Base.Height)

        Dim SBrush As New SolidBrush(Color.White)
        ' Painting the same overlay over opaque white gives a brightness map aligned with Image:
        ' white down to the middle, then fading to about 55 grey at the bottom, since 255 x (1 -
        ' 200/255) = 55.
        _Alpha = New Bitmap(_Base.Width + 2, _Base.Height + 2, Imaging.PixelFormat.Format32bppArgb)
        G = Graphics.FromImage(_Alpha)

        G.FillRectangle(SBrush, Bound)
        G.FillRectangle(Brush, Bound)
        SBrush.Dispose()
        SBrush = Nothing

        Brush.Dispose()
        Brush = Nothing

        G.Dispose()
        G = Nothing

    End Sub

    Private _BorderPen As Pen
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' The border and outline use fixed coordinates that fit the 201x18 image plus a 2-pixel
        ' frame, not the control's current size; the rectangle at 1,1 with size 200x17 covers x
        ' 1..201 and y 1..18.
        Dim Rec As New Rectangle(0, 0, 203, 20)
        ControlPaint.DrawBorder3D(e.Graphics, Rec)

        e.Graphics.DrawRectangle(_BorderPen, 1, 1, 200, 17)

    End Sub

    Public Delegate Sub ColorSelectedEventHandler(ByVal ActualColor As Color, ByVal BaseColor As Color, ByVal BrightColor As Color)
    Public Event ColorSelected As ColorSelectedEventHandler

    Private Shared Function DrawMultiGradientBitmap() As Bitmap
        Dim X As Integer
        Dim Full As Integer
        Full = 255
        Dim Image As New Bitmap(199, 16)
        Using G As Graphics = Graphics.FromImage(Image)
            Dim Rec As Rectangle

            ' Each pass fills the 1-pixel row at y = X with a horizontal red, yellow, green, cyan,
            ' blue, magenta, red wheel, and X also raises the zero components, so row 10 starts at
            ' (255,10,10). Rows from 16 up fall outside the 16-pixel bitmap.
            For X = 0 To 198
                Rec = New Rectangle(0, X, 199, 1)
                Using Brush As New Drawing2D.LinearGradientBrush(Rec, Color.Blue, Color.Red, 0.0F)
                    Dim Colors() As Color = {Color.FromArgb(Full, X, X), _
                    Color.FromArgb(Full, Full, X), _
                    Color.FromArgb(X, Full, X), _
                    Color.FromArgb(X, Full, Full), _
                    Color.FromArgb(X, X, Full), _
                    Color.FromArgb(Full, X, Full), _
                    Color.FromArgb(Full, X, X)}
                    Dim Positions() As Single = {0.0F, 0.1667F, 0.3372F, _
                    0.502F, 0.6686F, 0.8313F, 1.0F}

                    Dim CB As New Drawing2D.ColorBlend
                    CB.Colors = Colors
                    CB.Positions = Positions

                    Brush.InterpolationColors = CB
                    G.FillRectangle(Brush, Rec)

                End Using
            Next

        End Using

        Return Image

    End Function

    Private _Base As Drawing.Bitmap
    Private _Alpha As Drawing.Bitmap
    Private Declare Function SetCursor Lib "user32.dll" (ByVal hCursor As Integer) As Integer
    Private _Dropper As Boolean
    Private _DropperCursor As Cursor
    Private Sub ColorBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        'If in bounds
        If e.X > 0 And e.X < 203 And e.Y > 0 And e.Y < 20 Then
            ' Inside the 203x20 frame the dropper cursor is shown; outside it, the Else branch
            ' restores the default cursor.
            Me.SetDropperCursor()
            'Want to paint with it
            If e.Button = MouseButtons.Left Then
                Dim Map As New Bitmap(Image)
                ' The hit test allows points up to 202x19 but the bitmaps are 201x18 (the hue map
                ' 199x16, shown from 2,2), so GetPixel throws there and the catch drops that pick
                ' without an event.
                Try
                    Dim C As Color = Map.GetPixel(e.X, e.Y)
                    ' At an X or Y of 1 this index is -1, so GetPixel throws here too and the pick
                    ' is dropped the same way.
                    Dim BaseColor As Color = _Base.GetPixel(e.X - 2, e.Y - 2)
                    Dim Bright As Color = _Alpha.GetPixel(e.X, e.Y)

                    If C.Equals(Color.Transparent) = False And _
                    BaseColor.Equals(Color.Transparent) = False Then
                        ' The handler gets the shaded pixel, its raw hue and its brightness; a
                        ' point at 52,10 reads Image(52,10), _Base(50,8) and _Alpha(52,10).
                        RaiseEvent ColorSelected(C, BaseColor, Bright)
                    End If
                Catch ex As Exception

                End Try
                Map.Dispose()
                Map = Nothing
            End If

        Else
            _Dropper = False
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ColorBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' This is the same pick as a left-button drag, but the position comes from the cursor's
        ' screen position mapped into client space.
        Dim P As Point = Me.PointToClient(Control.MousePosition)

        'If in bounds
        If P.X > 0 And P.X < 203 And P.Y > 0 And P.Y < 20 Then
            Me.SetDropperCursor()
            Dim Map As New Bitmap(Image)
            Try
                Dim C As Color = Map.GetPixel(P.X, P.Y)
                Dim BaseColor As Color = _Base.GetPixel(P.X - 2, P.Y - 2)
                Dim Bright As Color = _Alpha.GetPixel(P.X, P.Y)

                If C.Equals(Color.Transparent) = False And _
                BaseColor.Equals(Color.Transparent) = False Then
                    RaiseEvent ColorSelected(C, BaseColor, Bright)
                End If
            Catch ex As Exception

            End Try
            Map.Dispose()
            Map = Nothing
        End If


    End Sub

    Private Sub SetDropperCursor()
        ' The cursor is loaded from the resource on first use and cached in _DropperCursor, so
        ' later calls only assign it.
        If _Dropper = False Then
            'Change to dropper cursor
            If _DropperCursor Is Nothing Then
                Dim s As System.IO.Stream = Me.GetResource("dropper.cur")
                _DropperCursor = New Cursor(s)
                s.Close()
                s = Nothing
            End If
            Me.Cursor = _DropperCursor
        End If
    End Sub

    Public Function GetResource(ByVal FileName As String) As System.IO.Stream
        Try
            Dim Assem As System.Reflection.Assembly
            ' GetCallingAssembly is the assembly of the method that called GetResource, and the
            ' resource name is Carbon.<FileName>. Any exception falls through to the end, so the
            ' function returns Nothing.
            Assem = System.Reflection.Assembly.GetCallingAssembly
            Dim name As String = "Carbon"
            name = name.Replace(" ", "_")
            Return Assem.GetManifestResourceStream(name & "." & FileName)
        Catch ex As Exception

        End Try
    End Function

    Private Sub ColorBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Shows the dropper as soon as a button goes down inside the frame, before any move.
        If e.X > 0 And e.X < 203 And e.Y > 0 And e.Y < 20 Then
            Me.SetDropperCursor()
        End If
    End Sub

    Private Sub ColorBar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Linear scan for the first pixel exactly equal to ActualColor, up to 201x18 GetPixel calls.
    ''' Returns that pixel's brightness from _Alpha, or an empty Color if none matches. Image must
    ''' be a Bitmap.
    ''' </summary>
    Public Function GetBrightColor(ByVal ActualColor As Color) As Drawing.Color

        Dim Map As Bitmap = CType(Image, Bitmap)

        For X As Integer = 0 To Map.Width - 1
            For Y As Integer = 0 To Map.Height - 1
                Dim C As Color = Map.GetPixel(X, Y)
                If C.Equals(ActualColor) = True Then
                    Return _Alpha.GetPixel(X, Y)
                End If
            Next
        Next

    End Function

End Class
