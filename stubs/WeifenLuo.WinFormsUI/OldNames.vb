' Stand-in: the old DockPanel Suite names (WeifenLuo.WinFormsUI.DockPanel, DockContent, DockContentCollection) that Carbon's
' DebugConsole and DebugTab use, as a thin layer over DockPanelSuite 3.1.1, with a plain theme that shows tabs under Mono.
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Drawing
Imports WeifenLuo.WinFormsUI.Docking

Namespace WeifenLuo.WinFormsUI.Docking.MonoCompat
Public Class MonoTheme
    Inherits ThemeBase
    Public Sub New(Optional customStrip As Boolean = True)
        Dim defType = GetType(ThemeBase).Assembly.GetType("WeifenLuo.WinFormsUI.Docking.DefaultTheme")
        Dim def = DirectCast(Activator.CreateInstance(defType, True), ThemeBase)
        For Each p In GetType(DockPanelExtender).GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If p.CanRead AndAlso p.CanWrite Then p.SetValue(Me.Extender, p.GetValue(def.Extender, Nothing), Nothing)
        Next
        If customStrip Then
            Me.Extender.DockPaneStripFactory = New SimpleStripFactory()
            Me.Extender.AutoHideStripFactory = New MonoAutoHideStripFactory()
        End If
    End Sub
End Class

Public Class MonoAutoHideStripFactory
    Implements DockPanelExtender.IAutoHideStripFactory
    Public Function CreateAutoHideStrip(panel As DockPanel) As AutoHideStripBase Implements DockPanelExtender.IAutoHideStripFactory.CreateAutoHideStrip
        Return New MonoAutoHideStrip(panel)
    End Function
End Class

Public Class MonoAutoHideStrip
    Inherits AutoHideStripBase
    Public Sub New(panel As DockPanel)
        MyBase.New(panel)
    End Sub
    Protected Overrides Function MeasureHeight() As Integer
        ' This strip takes no height and HitTest gives no tab, so tabs of auto-hidden windows are
        ' neither drawn nor clickable here, unlike the library's default auto-hide strip, which
        ' draws them along the panel's edge.
        Return 0
    End Function
    Protected Overrides Function HitTest(point As Point) As IDockContent
        Return Nothing
    End Function
    Protected Overrides Function GetTabBounds(tab As Tab) As Rectangle
        Return Rectangle.Empty
    End Function
    Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
        MyBase.OnLayout(levent)
        If Parent IsNot Nothing AndAlso Parent.Controls.GetChildIndex(Me) <> Parent.Controls.Count - 1 Then SendToBack()
    End Sub
End Class

Public Class SimpleStripFactory
    Implements DockPanelExtender.IDockPaneStripFactory
    Public Function CreateDockPaneStrip(pane As DockPane) As DockPaneStripBase Implements DockPanelExtender.IDockPaneStripFactory.CreateDockPaneStrip
        Return New SimpleStrip(pane)
    End Function
End Class

Public Class SimpleStrip
    Inherits DockPaneStripBase
    Const TabW As Integer = 110, TabH As Integer = 22
    Public Sub New(pane As DockPane)
        MyBase.New(pane)
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
    End Sub
    Protected Overrides Function MeasureHeight() As Integer
        Return TabH
    End Function
    ''' <summary>
    ''' Empty, unlike the library's strips: tabs sit in fixed 110-pixel slots from the left edge and
    ''' are never scrolled or shrunk, so any tab past the strip's width is cut off and stays out of
    ''' view.
    ''' </summary>
    Protected Overrides Sub EnsureTabVisible(content As IDockContent)
    End Sub
    Protected Overrides Function HitTest(point As Point) As Integer
        For i = 0 To Tabs.Count - 1
            If GetTabBounds(Tabs(i)).Contains(point) Then Return i
        Next
        Return -1
    End Function
    Public Overrides Function GetOutline(index As Integer) As Drawing2D.GraphicsPath
        Dim gp As New Drawing2D.GraphicsPath()
        gp.AddRectangle(RectangleToScreen(GetTabBounds(Tabs(index))))
        Return gp
    End Function
    Protected Overrides Function GetTabBounds(tab As Tab) As Rectangle
        Return New Rectangle(Tabs.IndexOf(tab) * TabW, 0, TabW, TabH)
    End Function
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.Clear(SystemColors.Control)
        For i = 0 To Tabs.Count - 1
            Dim r = GetTabBounds(Tabs(i))
            Dim active = Tabs(i).Content Is DockPane.ActiveContent
            e.Graphics.FillRectangle(If(active, Brushes.White, Brushes.LightGray), r)
            e.Graphics.DrawRectangle(Pens.DimGray, r.X, r.Y, r.Width - 1, r.Height - 1)
            TextRenderer.DrawText(e.Graphics, Tabs(i).Content.DockHandler.TabText, Font, r, Color.Black)
        Next
    End Sub
    Protected Overrides Sub OnRefreshChanges()
        Invalidate()
    End Sub
End Class

End Namespace

Namespace WeifenLuo.WinFormsUI
    Public Class DockPanel
        Inherits Global.WeifenLuo.WinFormsUI.Docking.DockPanel
        Public Sub New()
            MyBase.New()
            Me.Theme = New Global.WeifenLuo.WinFormsUI.Docking.MonoCompat.MonoTheme()
            Me.DocumentStyle = Global.WeifenLuo.WinFormsUI.Docking.DocumentStyle.DockingWindow
        End Sub
        Public Shadows ReadOnly Property Contents As DockContentCollection
            Get
                Return New DockContentCollection(MyBase.Contents)
            End Get
        End Property
    End Class
    Public Class DockContent
        Inherits Global.WeifenLuo.WinFormsUI.Docking.DockContent
        ' The old name of AllowEndUserDocking.
        Public Property AllowRedocking As Boolean
            Get
                Return AllowEndUserDocking
            End Get
            Set(value As Boolean)
                AllowEndUserDocking = value
            End Set
        End Property
    End Class
    Public Class DockContentCollection
        Implements IEnumerable(Of Global.WeifenLuo.WinFormsUI.Docking.IDockContent)
        Private ReadOnly _inner As Global.WeifenLuo.WinFormsUI.Docking.DockContentCollection
        Friend Sub New(inner As Global.WeifenLuo.WinFormsUI.Docking.DockContentCollection)
            _inner = inner
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _inner.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Global.WeifenLuo.WinFormsUI.Docking.DockContent
            Get
                Return TryCast(_inner(index), Global.WeifenLuo.WinFormsUI.Docking.DockContent)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Global.WeifenLuo.WinFormsUI.Docking.IDockContent) Implements IEnumerable(Of Global.WeifenLuo.WinFormsUI.Docking.IDockContent).GetEnumerator
            Return DirectCast(_inner, IEnumerable(Of Global.WeifenLuo.WinFormsUI.Docking.IDockContent)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
