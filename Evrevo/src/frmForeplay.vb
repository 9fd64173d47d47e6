' Shows a borderless, semi-transparent layered window spanning the union of every screen, filled
' with a solid color or a tiled image, with an optional centered logo. Callers set the write-only
' settings and then call Show. Its first call builds the backdrop bitmap in PreloadGfx, applies
' the opacity and cursor, and raises the window topmost, while later calls only re-show it.
' WndProc paints that cached bitmap on WM_PAINT and forwards any mouse-button release to the main
' window as a WM_HOTKEY message. Dispose drops the cached bitmap so the next Show rebuilds it, and
' Close also destroys the native handle.
Imports System.Drawing.Imaging
Imports System.Drawing.Image
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Drawing
Public Class frmForeplay
    Inherits NativeWindow
    Implements IDisposable

#Region " Win32 API Declares "

    Private Declare Function SetLayeredWindowAttributes Lib "user32" (ByVal hwnd As Integer, ByVal crey As Byte, ByVal bAlpha As Byte, ByVal dwFlags As Integer) As Integer
    Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function SetClassLong Lib "user32.dll" Alias "SetClassLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Private Declare Function GetClassLong Lib "user32.dll" Alias "GetClassLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function LoadCursor Lib "user32.dll" Alias "LoadCursorA" (ByVal hInstance As Integer, ByVal lpCursorName As Integer) As Integer
    Private Declare Function SetCursor Lib "user32.dll" (ByVal hCursor As Integer) As Integer

#End Region

#Region " Const "
    Const WM_HOTKEY As Integer = &H312
    Const WM_PAINT As Integer = &HF
    Const WM_LBUTTONUP As Integer = &H202
    Const WM_MBUTTONUP As Integer = &H208
    Const WM_RBUTTONUP As Integer = &H205
    Const CS_DBLCLKS As Integer = &H8
    Const WS_POPUP As Integer = &H80000000
    Const WS_CLIPCHILDREN As Integer = &H2000000
    Const WS_CLIPSIBLINGS As Integer = &H4000000
    Const HWND_TOPMOST As Integer = -1
    Const SWP_NOACTIVATE As Integer = &H10
    Const SWP_NOMOVE As Integer = &H2
    Const SWP_NOSIZE As Integer = &H1
    Const SWP_SHOWWINDOW As Integer = &H40
    Const SWP_HIDEWINDOW As Integer = &H80
    Const SWP_NOZORDER As Integer = &H4
    Const LWA_ALPHA As Integer = &H2
    Const GCL_HBRBACKGROUND As Integer = -10
    Const IDC_ARROW As Integer = 32512
    Const WS_EX_TRANSPARENT As Long = &H20
    Const WS_EX_LAYERED As Integer = &H80000
    Const WS_EX_TOOLWINDOW As Long = &H80
#End Region

#Region " Vars "
    ''' <summary>
    ''' Desktop rectangle covering all screens, fixed at construction; it sizes both the native
    ''' window and the backdrop bitmap, so screens added or moved later are not covered.
    ''' </summary>
    Private _Bounds As Rectangle
    ''' <summary>
    ''' Cached backdrop built by PreloadGfx; while it is Nothing, Show builds it before the window
    ''' appears.
    ''' </summary>
    Private _Bg As Bitmap
    Private _ForeplayImage As String
    ''' <summary>
    ''' Converted with CBool in PreloadGfx, so it must hold text such as "True", "False" or a
    ''' number; True selects a plain fill with _ForeplayColor instead of the image.
    ''' </summary>
    Private _ForeplayBgColor As String
    ''' <summary>
    ''' HTML-style color text read by ColorTranslator.FromHtml, such as "#000000"; used for the
    ''' plain fill and as the fallback when no image loads.
    ''' </summary>
    Private _ForeplayColor As String
    ''' <summary>
    ''' Percent from 0 to 100 that Show turns into layered-window alpha; a value outside that range
    ''' makes the byte conversion overflow.
    ''' </summary>
    Private _ForeplayOpacity As Integer
    Private _ForeplayUseLogo As Boolean
    Private _MainHwnd As String
#End Region

#Region " Properties "

    ''' <summary>
    ''' The settings are only read by PreloadGfx on the first Show, so they must be set before that
    ''' call; later changes take effect only after Dispose clears the cached backdrop.
    ''' </summary>
    Public WriteOnly Property ForeplayImage() As String
        Set(ByVal Value As String)
            _ForeplayImage = Value
        End Set
    End Property

    Public WriteOnly Property ForeplayBgColor() As String
        Set(ByVal Value As String)
            _ForeplayBgColor = Value
        End Set
    End Property

    Public WriteOnly Property ForeplayColor() As String
        Set(ByVal Value As String)
            _ForeplayColor = Value
        End Set
    End Property

    Public WriteOnly Property ForeplayOpacity() As Integer
        Set(ByVal Value As Integer)
            _ForeplayOpacity = Value
        End Set
    End Property

    Public WriteOnly Property ForeplayUseLogo() As Boolean
        Set(ByVal Value As Boolean)
            _ForeplayUseLogo = Value
        End Set
    End Property

    ''' <summary>
    ''' Handle of the window that receives the click notification sent from WndProc.
    ''' </summary>
    Public WriteOnly Property MainHwnd() As Integer
        Set(ByVal Value As Integer)
            _MainHwnd = Value
        End Set
    End Property

#End Region

#Region " New "
    ''' <summary>
    ''' The native window is created here at full desktop size and stays hidden until Show, since
    ''' the style carries no WS_VISIBLE flag.
    ''' </summary>
    Public Sub New()
        _Bounds = GetTotalScreenBounds()

        ' Below is the code for native Win32 window creation
        Dim cp As New System.Windows.Forms.CreateParams()

        cp.ClassStyle = CS_DBLCLKS
        cp.Style = WS_POPUP Or WS_CLIPCHILDREN Or WS_CLIPSIBLINGS

        ' Layered is needed for the per-window alpha set in Show; tool-window keeps the overlay
        ' off the taskbar and out of Alt+Tab.
        cp.ExStyle = CInt(WS_EX_LAYERED Or WS_EX_TOOLWINDOW)

        cp.X = _Bounds.X
        cp.Y = _Bounds.Y

        cp.Width = _Bounds.Width
        cp.Height = _Bounds.Height
        ' Mono's CreateHandle needs a caption (it throws on Nothing).
        cp.Caption = ""

        Me.CreateHandle(cp)
    End Sub

    ''' <summary>
    ''' Starts the union from an empty rectangle at the origin, so the origin is always included.
    ''' Example: a 1920x1080 screen at (0,0) and a 1280x1024 screen at (-1280,0) give X -1280, Y 0,
    ''' width 3200 and height 1080.
    ''' </summary>
    Public Function GetTotalScreenBounds() As Rectangle
        Dim b As Rectangle = Rectangle.Empty
        Dim screens As Screen() = System.Windows.Forms.Screen.AllScreens
        Dim screen As Screen
        For Each screen In screens
            b = Rectangle.Union(b, screen.Bounds)
        Next
        Return b
    End Function
#End Region

#Region " Win32 Event Hooks "
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_PAINT
                ' Composes into a temporary bitmap, draws that to the window and disposes both.
                ' This relies on _Bg, which Show builds before the window first becomes visible.
                Dim tempBitmap As New Bitmap(_Bounds.Width, _Bounds.Height)
                Dim tempGfx As Graphics = Graphics.FromImage(tempBitmap)

                tempGfx.DrawImage(_Bg, 0, 0)
                tempGfx.Dispose()

                tempGfx = Graphics.FromHwnd(Me.Handle)
                tempGfx.DrawImage(tempBitmap, 0, 0)

                tempGfx.Dispose()
                tempGfx = Nothing
                tempBitmap.Dispose()
            Case WM_LBUTTONUP, WM_RBUTTONUP, WM_MBUTTONUP
                ' Any mouse-button release is sent synchronously to the main window as a WM_HOTKEY
                ' with wParam &H1869E, so a click on the overlay reaches the main window through
                ' its hotkey handling.
                SendMessage(_MainHwnd, WM_HOTKEY, &H1869E, 1)
        End Select

        ' Every message, including the handled ones, still goes on to default processing.
        MyBase.WndProc(m)
    End Sub
#End Region

#Region " WinForm Code "
    ''' <summary>
    ''' Builds _Bg at full desktop size in 32-bit ARGB. It uses either a plain color fill or a tiled
    ''' image, falling back to the color when the path is empty or the file is missing, and then
    ''' draws the logo on top if enabled.
    ''' </summary>
    Private Sub PreloadGfx()
        _Bg = New Bitmap(_Bounds.Width, _Bounds.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(_Bg)
        If CBool(_ForeplayBgColor) Then
            Dim bgc As Color = ColorTranslator.FromHtml(_ForeplayColor)
            Dim b As New SolidBrush(bgc)
            g.FillRectangle(b, 0, 0, _Bounds.Width, _Bounds.Height)
        Else
            Dim img As Image

            ' Any exception while loading or drawing the image is swallowed; _Bg keeps whatever
            ' was drawn so far, and the logo step still runs.
            Try

                If _ForeplayImage.Length > 0 Then
                    Dim fi As New IO.FileInfo(_ForeplayImage)
                    If fi.Exists Then
                        Dim fi_s As New IO.FileStream(_ForeplayImage, IO.FileMode.Open, IO.FileAccess.Read)
                        ' A copy, as an image read from a stream needs that stream for its life.
                        Dim fi_img As Image = Image.FromStream(fi_s)
                        img = New Bitmap(fi_img)
                        fi_img.Dispose()
                        fi_s.Close()
                    End If
                    fi = Nothing
                End If

                If img Is Nothing Then
                    Dim bgc As Color = ColorTranslator.FromHtml(_ForeplayColor)
                    Dim b As New SolidBrush(bgc)
                    g.FillRectangle(b, 0, 0, _Bounds.Width, _Bounds.Height)
                Else
                    ' Tiles from the top-left corner with source offset 0,0, so every tile starts
                    ' at the image's own corner.
                    DrawImageTiled(g, img, 0, 0, 0, 0, _Bounds.Width, _Bounds.Height, img.Width, img.Height)
                End If

                If Not (img Is Nothing) Then
                    img.Dispose()
                End If

            Catch ex As Exception

            End Try
        End If

        If _ForeplayUseLogo Then
            ' The logo must exist at this path beside the executable; any error opening it
            ' propagates out of PreloadGfx and Show.
            Dim logoPath As String = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\resources\foreplay.logo.png"
            Dim logoStream As New IO.FileStream(logoPath, IO.FileMode.Open, IO.FileAccess.Read)
            Dim logo As Image = Image.FromStream(logoStream)
            ' Centering uses the logo's own pixel size, but it is drawn scaled to 281 by 268. CInt
            ' rounds half to even: on a 1920x1080 desktop a 281x268 logo lands at (820, 406).
            g.DrawImage(logo, CInt((_Bounds.Width - logo.Width) / 2), CInt((_Bounds.Height - logo.Height) / 2), 281, 268)
            logo.Dispose()
            logo = Nothing
            logoStream.Close()
        End If

        g.Dispose()
    End Sub

    ''' <summary>
    ''' Covers the area with tiles maxwidth by maxheight, cropping the last column and row to what
    ''' remains. Example: width 1000 with maxwidth 300 gives 3 by integer division plus 1 for the
    ''' remainder, so columns sit at x 0, 300, 600 and 900, the last 100 wide. maxwidth and
    ''' maxheight must be positive, as they are divisors.
    ''' </summary>
    Private Sub DrawImageTiled(ByRef g As Graphics, ByRef image As Object, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal width As Integer, ByVal height As Integer, ByVal maxwidth As Integer, ByVal maxheight As Integer)
        Dim xcount As Integer
        Dim ycount As Integer

        Dim i As Integer
        Dim j As Integer

        Dim sx, sy As Integer

        xcount = width \ maxwidth
        If (width Mod maxwidth) > 0 Then
            xcount += 1
        End If

        ycount = height \ maxheight
        If (height Mod maxheight) > 0 Then
            ycount += 1
        End If

        j = 1
        While (j <= ycount)
            i = 1
            While (i <= xcount)
                If (i - 1) * maxwidth + maxwidth > width Then
                    sx = width - (i - 1) * maxwidth
                Else
                    sx = maxwidth
                End If

                If ((j - 1) * maxheight + maxheight > height) Then
                    sy = height - (j - 1) * maxheight
                Else
                    sy = maxheight
                End If

                ' The source offset cx,cy is the same for every tile, so each tile shows the same
                ' top-left portion of the image.
                Call DrawCacheImageSlice(g, image, x + (i - 1) * maxwidth, y + (j - 1) * maxheight, cx, cy, sx, sy)

                i += 1
            End While
            j += 1
        End While
    End Sub

    ''' <summary>
    ''' Copies a width-by-height block from the source offset into a destination rectangle of the
    ''' same size, so no scaling occurs.
    ''' </summary>
    Private Sub DrawCacheImageSlice(ByRef g As Graphics, ByRef oImg As Object, ByVal x As Integer, ByVal y As Integer, ByVal srcX As Integer, ByVal srcY As Integer, ByVal width As Integer, ByVal height As Integer)
        Dim DstRect As New Rectangle(x, y, width, height)

        g.DrawImage(oImg, DstRect, srcX, srcY, width, height, GraphicsUnit.Pixel)

        DstRect = Nothing
    End Sub

    ''' <summary>
    ''' Releases only the cached bitmap; the native window remains, and the next Show rebuilds the
    ''' backdrop from the current settings.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Not (_Bg Is Nothing) Then _Bg.Dispose()
        _Bg = Nothing
    End Sub

    Public Sub Hide()
        ' Hides without moving, resizing or changing z-order, so Show brings the window back as it
        ' was.
        SetWindowPos(Me.Handle.ToInt32, 0, 0, 0, 0, 0, SWP_HIDEWINDOW Or SWP_NOZORDER Or SWP_NOMOVE Or SWP_NOSIZE)
    End Sub

    Public Sub Show()
        If _Bg Is Nothing Then
            PreloadGfx()
            ' Clearing the class background brush keeps the system from erasing the window to a
            ' solid color before WM_PAINT draws the backdrop.
            SetClassLong(Me.Handle.ToInt32, GCL_HBRBACKGROUND, 0)
            ' Alpha is the inverse of the percent: 20 gives (80/100)*255 = 204, 0 gives 255 (fully
            ' opaque) and 100 gives 0.
            SetLayeredWindowAttributes(Me.Handle.ToInt32, 0, CByte(((100 - _ForeplayOpacity) / 100) * 255), LWA_ALPHA)
            Dim hCursor As Integer
            hCursor = LoadCursor(0, IDC_ARROW)
            SetCursor(hCursor)
        End If
        ' Every call re-asserts topmost placement and shows the window without moving or resizing
        ' it.
        SetWindowPos(Me.Handle.ToInt32, HWND_TOPMOST, 0, 0, 0, 0, SWP_SHOWWINDOW Or SWP_NOMOVE Or SWP_NOSIZE)
    End Sub

    Public Sub Close()
        If Not (_Bg Is Nothing) Then _Bg.Dispose()
        DestroyHandle()
    End Sub
#End Region

End Class
