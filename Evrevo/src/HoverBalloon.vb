' Shows a native tooltip window, balloon-shaped by default, over a parent window given by its
' handle. SetToolTip reads Balloon, Title, TitleIcon and MaximumTextWidth only when it runs, so
' callers set those first. It then creates the window through the BalloonTool wrapper, makes it
' topmost, registers the parent's whole client area as the hover region, and applies width and
' title by SendMessage. Dispose destroys that window through the same wrapper.
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

''' <summary>
''' An empty subclass; it gives the tooltip window a managed owner through NativeWindow's
''' CreateHandle, Handle and DestroyHandle.
''' </summary>
Class BalloonTool : Inherits NativeWindow
End Class

Public Class HoverBalloon : Implements IDisposable
    Private Const TOOLTIPS_CLASS As String = "tooltips_class32"
    Private Const WS_POPUP As Integer = &H80000000
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const WM_USER As Integer = &H400
    ''' <summary>
    ''' This special handle value tells SetWindowPos to place the window above all non-topmost
    ''' windows.
    ''' </summary>
    Private Shared ReadOnly HWND_TOPMOST As IntPtr = New IntPtr(-1)
    Private m_tool As BalloonTool

    Private Declare Function SetWindowPos Lib "User32" ( _
                                                    ByVal hWnd As IntPtr, _
                                                    ByVal hWndInsertAfter As IntPtr, _
                                                    ByVal X As Integer, _
                                                    ByVal Y As Integer, _
                                                    ByVal cx As Integer, _
                                                    ByVal cy As Integer, _
                                                    ByVal uFlags As Integer _
                                                        ) As Boolean
    Private Declare Ansi Function GetClientRect Lib "User32" ( _
                                                    ByVal hWnd As IntPtr, _
                                                    ByRef lpRect As Rectangle _
                                                        ) As Integer
    Private Declare Ansi Function SendMessage Lib "User32" ( _
                                                    ByVal hWnd As IntPtr, _
                                                    ByVal Msg As Integer, _
                                                    ByVal wParam As Integer, _
                                                    ByVal lParam As IntPtr _
                                                        ) As Integer

    Private Const TTS_ALWAYSTIP As Integer = &H1
    Private Const TTS_NOPREFIX As Integer = &H2
    Private Const TTS_BALLOON As Integer = &H40

    ''' <summary>
    ''' A Structure is laid out sequentially by default, so the field order here must match the
    ''' native record that TTM_ADDTOOL reads.
    ''' </summary>
    Private Structure TOOLINFO
        Public cbSize As Integer
        Public uFlags As Integer
        Public hwnd As IntPtr
        Public uId As IntPtr
        Public rect As Rectangle
        Public hinst As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> _
        Public lpszText As String
        Public lParam As Integer
    End Structure
    Private Const TTF_SUBCLASS As Integer = &H10
    Private Const TTF_TRANSPARENT As Integer = &H100
    Private Const TTM_ADDTOOL As Integer = WM_USER + 50
    Private Const TTM_SETMAXTIPWIDTH As Integer = WM_USER + 24
    Private Const TTM_SETTITLE As Integer = WM_USER + 32 + 1

    Private disposed As Boolean
    Public Sub New()
        m_tool = New BalloonTool()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If (Not disposed) Then
            If (disposing) Then
            End If
            ' The disposed flag makes repeat calls do nothing after the first. Under Mono,
            ' NativeWindow.DestroyHandle throws for a window that is not a control's; the window
            ' goes with the program anyway.
            Try
                m_tool.DestroyHandle()
            Catch ex As InvalidCastException
            End Try
        End If
        disposed = True
    End Sub
    ''' <summary>
    ''' Changing this after SetToolTip has run does not restyle the window that already exists.
    ''' </summary>
    Dim _UseBalloon As Boolean = True
    Public Property Balloon() As Boolean
        Get
            Return _UseBalloon
        End Get
        Set(ByVal Value As Boolean)
            _UseBalloon = Value
        End Set
    End Property
    Public Sub SetToolTip(ByVal parent As IntPtr, ByVal tipText As String)
        m_displayText = tipText
        Dim cp As New CreateParams()
        cp.ClassName = TOOLTIPS_CLASS
        ' Both branches share the popup and tooltip styles. TTS_BALLOON is the only difference,
        ' and it switches the rectangular tip to the rounded balloon shape.
        If _UseBalloon Then
            cp.Style = WS_POPUP Or _
            TTS_NOPREFIX Or _
            TTS_ALWAYSTIP Or _
            TTS_BALLOON
        Else
            cp.Style = WS_POPUP Or _
            TTS_NOPREFIX Or _
            TTS_ALWAYSTIP
        End If
        cp.Parent = parent
        ' Mono's CreateHandle needs a caption (it throws on Nothing).
        cp.Caption = ""
        ' Handle is valid only after this call, and every later SetWindowPos and SendMessage goes
        ' to it.
        m_tool.CreateHandle(cp)
        ' The NOMOVE and NOSIZE flags make the zero coordinates and sizes ignored, and NOACTIVATE
        ' keeps focus with the parent.
        SetWindowPos(m_tool.Handle, _
                     HWND_TOPMOST, 0, 0, 0, 0, _
                     SWP_NOMOVE Or SWP_NOSIZE Or _
                     SWP_NOACTIVATE)
        Dim ti As New TOOLINFO()
        ' The control checks cbSize against the marshaled size to know which record layout it was
        ' given.
        ti.cbSize = Marshal.SizeOf(ti)
        ' TTF_SUBCLASS lets the control watch the parent's mouse messages itself, so the caller
        ' never has to relay them.
        ti.uFlags = TTF_SUBCLASS Or TTF_TRANSPARENT
        ti.hwnd = parent
        ti.lpszText = m_displayText
        ' The tool rectangle is the parent's entire client area, so hovering anywhere inside the
        ' parent shows the tip.
        GetClientRect(parent, ti.rect)
        ' The message takes a pointer, so the record is copied into unmanaged memory before
        ' sending and freed afterward.
        Dim ptrti As IntPtr = _
            Marshal.AllocHGlobal(Marshal.SizeOf(ti))
        Marshal.StructureToPtr(ti, ptrti, False)
        SendMessage(m_tool.Handle, _
                    TTM_ADDTOOL, 0, ptrti)
        ti = _
            DirectCast(Marshal.PtrToStructure(ptrti, ti.GetType), TOOLINFO)
        Marshal.FreeHGlobal(ptrti)

        ' The width travels as the lParam value itself rather than as a pointer. With the default
        ' 250, text wider than 250 pixels wraps onto further lines.
        Dim ptrMWidth As New IntPtr(m_maxWidth)
        SendMessage(m_tool.Handle, _
                    TTM_SETMAXTIPWIDTH, 0, ptrMWidth)

        ' VB compares Nothing as an empty string, so this holds only when the title has text; an
        ' empty title sends no title at all.
        If m_title <> Nothing Or m_title <> String.Empty Then
            Dim ptrTitle As IntPtr
            ptrTitle = Marshal.StringToHGlobalAuto(m_title)
            ' The icon goes in wParam. The +1 in TTM_SETTITLE selects the wide-character message,
            ' which matches the Unicode string StringToHGlobalAuto produces on Windows.
            SendMessage(m_tool.Handle, TTM_SETTITLE, CInt(m_titleIcon), ptrTitle)
            ' SendMessage returns only after the control has handled the message, so the string
            ' can be freed right away.
            Marshal.FreeHGlobal(ptrTitle)
        End If
    End Sub


    Dim m_maxWidth As Integer = 250
    Public Property MaximumTextWidth() As Integer
        Get
            Return m_maxWidth
        End Get
        Set(ByVal width As Integer)
            m_maxWidth = width
        End Set
    End Property

    ''' <summary>
    ''' SetToolTip replaces this text on each call, but the title default is shown unless Title is
    ''' changed first.
    ''' </summary>
    Dim m_displayText As String = "Contoso HoverBalloon Tooltip Control Display text"
    Dim m_title As String = "Contoso HoverBalloon"
    Dim m_titleIcon As TooltipIcon = TooltipIcon.None

    Public Property Title() As String
        Get
            Return m_title
        End Get
        Set(ByVal title As String)
            m_title = title
        End Set
    End Property

    Public Property TitleIcon() As TooltipIcon
        Get
            Return m_titleIcon
        End Get
        Set(ByVal iconID As TooltipIcon)
            m_titleIcon = iconID
        End Set
    End Property

End Class
