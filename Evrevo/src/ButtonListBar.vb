Imports System.ComponentModel
Imports System.IO

''' <summary>
''' The ButtonListBar control that ssButtonListBar.vb's items, collection and event args belong to.
''' It shows each item's icon and caption as a button in a column, ButtonWidth wide, shows hover
''' and pressed, and selects an item on a click.
''' </summary>
Public Class ButtonListBar
    Inherits UserControl

#Region "Private Member Data"
    Private m_items As ButtonListBarItems
    Private m_buttonWidth As Integer = 72
    Private m_icons As New Hashtable
    Private Const IconSize As Integer = 32
    Private Const ButtonPadding As Integer = 6
#End Region

#Region "Events"
    Public Event ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
    Public Event SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        m_items = New ButtonListBarItems(Me)
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub
#End Region

#Region "Properties"

    <Description("Gets the items of the Listbar.")> _
    Public ReadOnly Property Items() As ButtonListBarItems
        Get
            Return m_items
        End Get
    End Property

    <Description("Gets/sets the width of each button.")> _
    Public Property ButtonWidth() As Integer
        Get
            Return m_buttonWidth
        End Get
        Set(ByVal Value As Integer)
            m_buttonWidth = Value
            OnItemChanged(Nothing)
        End Set
    End Property

#End Region

#Region "Item callbacks"

    ''' <summary>
    ''' Lays the items out again, one under the other, and repaints. The items and their collection
    ''' call this whenever something shown changes.
    ''' </summary>
    Friend Sub OnItemChanged(ByVal item As ButtonListBarItem)
        Dim y As Integer = 0
        For Each it As ButtonListBarItem In m_items
            it.Start = y
            it.Extent = ButtonPadding + IconSize + ButtonPadding + Font.Height + ButtonPadding
            y += it.Extent
        Next
        AutoScrollMinSize = New Size(0, y)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Asked by an item whose Selected is being changed; returns the state it takes. Selecting an
    ''' item clears the others and raises SelectionChanged.
    ''' </summary>
    Friend Function OnSelectItem(ByVal item As ButtonListBarItem, ByVal selected As Boolean) As Boolean
        If selected Then
            For Each it As ButtonListBarItem In m_items
                If it IsNot item AndAlso it.Selected Then it.Selected = False
            Next
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(item))
        End If
        Return selected
    End Function

#End Region

#Region "Mouse"

    Private Function ItemAt(ByVal y As Integer) As ButtonListBarItem
        y -= AutoScrollPosition.Y
        For Each it As ButtonListBarItem In m_items
            If y >= it.Start AndAlso y < it.Start + it.Extent Then Return it
        Next
        Return Nothing
    End Function

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim hit As ButtonListBarItem = If(e.X < m_buttonWidth, ItemAt(e.Y), Nothing)
        For Each it As ButtonListBarItem In m_items
            If it.MouseOver <> (it Is hit) Then
                it.MouseOver = (it Is hit)
                Invalidate()
            End If
        Next
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        For Each it As ButtonListBarItem In m_items
            it.MouseOver = False
        Next
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        OnMouseMove(e)
        For Each it As ButtonListBarItem In m_items
            it.MouseDown = it.MouseOver AndAlso it.Enabled
        Next
        Invalidate()
    End Sub

    ''' <summary>
    ''' A click is a release over the item that was pressed: it selects that item, then raises
    ''' ItemClick.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        OnMouseMove(e)
        Dim clicked As ButtonListBarItem = Nothing
        For Each it As ButtonListBarItem In m_items
            If it.MouseDown AndAlso it.MouseOver Then clicked = it
            it.MouseDown = False
        Next
        Invalidate()
        If clicked IsNot Nothing Then
            clicked.Selected = True
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(clicked, New Point(e.X, e.Y), e.Button))
        End If
    End Sub

#End Region

#Region "Painting"

    ''' <summary>
    ''' The item's icon, read once from its IconPath through a stream (so MONO_IOMAP maps the
    ''' path); Nothing when the item names no file that exists.
    ''' </summary>
    Private Function GetIcon(ByVal item As ButtonListBarItem) As Image
        If Not m_icons.ContainsKey(item.IconPath) Then
            Dim img As Image = Nothing
            If File.Exists(item.IconPath) Then
                Using fs As New FileStream(item.IconPath, FileMode.Open, FileAccess.Read)
                    Using loaded As Image = Image.FromStream(fs)
                        img = New Bitmap(loaded)
                    End Using
                End Using
            End If
            m_icons(item.IconPath) = img
        End If
        Return CType(m_icons(item.IconPath), Image)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center

        For Each it As ButtonListBarItem In m_items
            Dim rc As New Rectangle(0, it.Start + AutoScrollPosition.Y, m_buttonWidth, it.Extent)

            If it.Selected Then
                g.FillRectangle(SystemBrushes.ControlLight, rc)
            End If
            If it.MouseDown AndAlso it.MouseOver Then
                ControlPaint.DrawBorder3D(g, rc, Border3DStyle.Sunken)
            ElseIf it.MouseOver AndAlso it.Enabled Then
                ControlPaint.DrawBorder3D(g, rc, Border3DStyle.Raised)
            ElseIf it.Selected Then
                ControlPaint.DrawBorder3D(g, rc, Border3DStyle.SunkenOuter)
            End If

            Dim icon As Image = GetIcon(it)
            If icon IsNot Nothing Then
                g.DrawImage(icon, rc.X + (rc.Width - IconSize) \ 2, rc.Y + ButtonPadding, IconSize, IconSize)
            End If

            Dim textRc As New RectangleF(rc.X, rc.Y + ButtonPadding + IconSize + ButtonPadding, rc.Width, Font.Height)
            g.DrawString(it.Text, Font, If(it.Enabled, SystemBrushes.ControlText, SystemBrushes.GrayText), textRc, sf)
        Next

        sf.Dispose()
    End Sub

#End Region

End Class
