' Defines the item collection, the item class and the event data for a ButtonListBar. Each item
' keeps a back-reference to its owning bar, set whenever the collection adds, inserts or replaces
' it, and changes to Text, IconPath, IconIndex or Enabled report to that owner through
' OnItemChanged, as do changes to the collection itself. Selection is routed through the owner's
' OnSelectItem, which decides the final selected state. Start, Extent, MouseOver and MouseDown are
' Friend state for the bar's layout and mouse handling, and the two event argument classes carry
' an item plus, for clicks, the point and button.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.ControlStyles
Imports System.Windows.Forms.Control
Imports System.Resources
Imports System.Drawing.Text
Imports System.Runtime.InteropServices.Marshal

#End Region

#Region "GENERAL INFORMATION"
' Module  :   ssButtonListBar.vb
' Date    :   21/Sep/2006
' Comment :   ButtonListBar User Control
#End Region

#Region "Items Collecion"
Public Class ButtonListBarItems
    Inherits CollectionBase

#Region "Private Member Data"
    ''' <summary>
    ''' Receives every change notice; each method below dereferences it, so the collection must be
    ''' built with a real owner.
    ''' </summary>
    Private m_owner As ButtonListBar = Nothing
#End Region

#Region "Methods"

    <Description("Adds an array of items to the Listbar.")> _
    Public Sub Add(ByVal items() As ButtonListBarItem)
        ' Writing to InnerList skips CollectionBase's insert hooks, so Owner is set by hand and
        ' the bar is told once for the whole batch; Nothing entries are skipped, and an empty
        ' array still sends one notice.
        For Each item As ButtonListBarItem In items
            If item IsNot Nothing Then
                item.Owner = m_owner
                Me.InnerList.Add(item)
            End If
        Next

        m_owner.OnItemChanged(Nothing)
    End Sub

    <Description("Inserts an item to the Listbar at the specified zero-based index.")> _
    Public Sub Insert(ByVal index As Integer, ByVal item As ButtonListBarItem)
        ' Also uses InnerList, so OnInsertComplete does not run and the notice names the inserted
        ' item; index must lie between 0 and Count, or ArrayList throws.
        item.Owner = m_owner
        Me.InnerList.Insert(index, item)
        m_owner.OnItemChanged(item)
    End Sub

    <Description("Gets/sets the item with the specified index.")> _
    Default Public Property Item(ByVal index As Integer) As ButtonListBarItem
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException.
            Return CType(Me.InnerList.Item(index), ButtonListBarItem)
        End Get
        Set(ByVal Value As ButtonListBarItem)
            ' This writes through List, so OnSetComplete gives the new item its Owner and
            ' refreshes the bar.
            Me.List(index) = Value
        End Set
    End Property

#End Region

#Region "Constructors"
    <Description("Creates a new, blank instance of the class for the specified ButtonListBar.")> _
    Public Sub New(ByVal owner As ButtonListBar)
        MyBase.New()
        m_owner = owner
    End Sub
#End Region

#Region "Overrides"

    ''' <summary>
    ''' Runs after RemoveAt or List.Remove; passing Nothing tells the bar the change concerns the
    ''' list, not one item.
    ''' </summary>
    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        MyBase.OnRemoveComplete(index, value)
        m_owner.OnItemChanged(Nothing)
    End Sub

    ''' <summary>
    ''' Clear sends this single notice, not one per removed item.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        MyBase.OnClearComplete()
        m_owner.OnItemChanged(Nothing)
    End Sub

    ''' <summary>
    ''' Runs for inserts made through List, such as List.Add, but not for Add or Insert above; CType
    ''' throws if the value is not a ButtonListBarItem.
    ''' </summary>
    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        MyBase.OnInsertComplete(index, value)
        Dim item As ButtonListBarItem = CType(value, ButtonListBarItem)
        item.Owner = m_owner
        m_owner.OnItemChanged(Nothing)
    End Sub

    ' only the new value is important in our case, the oldValue is fully discarded
    Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.OnSetComplete(index, oldValue, newValue)
        Dim item As ButtonListBarItem = CType(newValue, ButtonListBarItem)
        item.Owner = m_owner
        m_owner.OnItemChanged(Nothing)
    End Sub

#End Region

End Class
#End Region

#Region "Item Class"

Public Class ButtonListBarItem
    Implements ICloneable

#Region "Private Member Data"

    Private m_caption As String = ""
    Private m_iconpath As String = ""
    Private m_toolTip As String = ""
    Private m_tag As Object = Nothing
    Private m_iconIndex As Integer = -1
    Private m_enabled As Boolean = True
    ''' <summary>
    ''' The item's place in the bar's layout, written only through the Friend properties Start and
    ''' Extent.
    ''' </summary>
    Private m_start As Integer = 0
    Private m_extent As Integer = 0
    Private m_owner As ButtonListBar = Nothing
    ''' <summary>
    ''' Hover and press flags change through Friend properties without any owner notice, while
    ''' m_selected changes only through Selected.
    ''' </summary>
    Private m_mouseOver As Boolean = False
    Private m_mouseDown As Boolean = False
    Private m_selected As Boolean = False

#End Region

#Region "Methods"

    <Description("Creates a copy of this object.")> _
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The copy shares the same Tag object; owner, selection, mouse state and layout are not
        ' copied, so the clone starts detached and unselected.
        Dim item As ButtonListBarItem = New ButtonListBarItem(Me.m_caption, Me.m_iconpath, Me.m_toolTip, Me.m_enabled)
        item.m_iconIndex = Me.m_iconIndex
        item.Tag = Me.m_tag

        Return item
    End Function

#End Region

#Region "Constructor"
    <Description("Creates a new, blank instance of the class.")> _
    Public Sub New()
        MyBase.New()
    End Sub

    <Description("Creates a new instance of the class and sets the Text, Icon Index, ToolTip and Enabled properties.")> _
    Public Sub New(ByVal text As String, ByVal iconPath As String, ByVal toolTip As String, ByVal enabled As Boolean)
        ' Fields are set directly, so no OnItemChanged is sent, which matters because a new item
        ' has no owner yet.
        m_caption = text
        m_iconpath = iconPath
        m_toolTip = toolTip
        m_enabled = enabled
    End Sub

#End Region

#Region "Properties"

    <Description("Gets/sets the text for this item")> _
    Public Property IconPath() As String
        Get
            Return m_iconpath
        End Get
        Set(ByVal Value As String)
            m_iconpath = Value
            ' A detached item just stores the value; once in a bar, the change is reported with
            ' the item itself.
            If m_owner IsNot Nothing Then
                m_owner.OnItemChanged(Me)
            End If
        End Set
    End Property

    <Description("Gets/sets the text for this item")> _
    Public Property Text() As String
        Get
            Return m_caption
        End Get
        Set(ByVal Value As String)
            m_caption = Value
            If m_owner IsNot Nothing Then
                m_owner.OnItemChanged(Me)
            End If
        End Set
    End Property

    <Description("Gets/sets the tooltip for this item")> _
    Public Property ToolTip() As String
        Get
            Return m_toolTip
        End Get
        Set(ByVal Value As String)
            ' Unlike Text, a tooltip change is not reported to the owner, and neither is a Tag
            ' change.
            m_toolTip = Value
        End Set
    End Property

    <Description("Gets/sets an object associated with this item")> _
    Public Property Tag() As Object
        Get
            Return m_tag
        End Get
        Set(ByVal Value As Object)
            m_tag = Value
        End Set
    End Property

    <Description("Gets/sets the icon index for this item")> _
    Public Property IconIndex() As Integer
        Get
            Return m_iconIndex
        End Get
        Set(ByVal Value As Integer)
            m_iconIndex = Value
            If m_owner IsNot Nothing Then
                m_owner.OnItemChanged(Me)
            End If
        End Set
    End Property

    <Description("Gets/sets whether this item is enabled")> _
    Public Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
        Set(ByVal Value As Boolean)
            m_enabled = Value
            If m_owner IsNot Nothing Then
                m_owner.OnItemChanged(Me)
            End If
        End Set
    End Property

    <Description("Gets/sets the owning ButtonListBar for this item")> _
    Friend Property Owner() As ButtonListBar
        Get
            Return m_owner
        End Get
        Set(ByVal Value As ButtonListBar)
            m_owner = Value
        End Set
    End Property

    <Description("Gets/sets the start position of the item in the bar.  For internal use only")> _
    Friend Property Start() As Integer
        Get
            Return m_start
        End Get
        Set(ByVal Value As Integer)
            m_start = Value
        End Set
    End Property

    <Description("Gets/sets the extent of the item in the bar.  For internal use only")> _
    Friend Property Extent() As Integer
        Get
            Return m_extent
        End Get
        Set(ByVal Value As Integer)
            m_extent = Value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return m_selected
        End Get
        Set(ByVal Value As Boolean)
            ' Nothing happens unless the value changes and the item belongs to a bar, and the
            ' stored state is whatever OnSelectItem returns, so the owner can refuse a change;
            ' setting True on a detached item leaves it False.
            If (Value <> m_selected) AndAlso (m_owner IsNot Nothing) Then
                m_selected = m_owner.OnSelectItem(Me, Value)
                m_owner.OnItemChanged(Me)
            End If
        End Set
    End Property

    Friend Property MouseDown() As Boolean
        Get
            Return m_mouseDown
        End Get
        Set(ByVal Value As Boolean)
            m_mouseDown = Value
        End Set
    End Property

    Friend Property MouseOver() As Boolean
        Get
            Return m_mouseOver
        End Get
        Set(ByVal Value As Boolean)
            m_mouseOver = Value
        End Set
    End Property


#End Region


End Class

#End Region

#Region "Events Classes"


''' <summary>
''' The item is stored exactly as the raiser passes it, with no check.
''' </summary>
Public Class SelectionChangedEventArgs

#Region "Private Members"

    '-------------------------------------------------------------------------------
    ' Member Variables
    '-------------------------------------------------------------------------------

    Private m_item As ButtonListBarItem = Nothing

#End Region

#Region "Properties"
    <Description("Gets the item that selection has changed to")> _
    Public ReadOnly Property Item() As ButtonListBarItem
        Get
            Return m_item
        End Get
    End Property

#End Region

#Region "Constructors"
    <Description("Creates a new instance of the SelectionChangedEventArgs class for the specified item")> _
    Public Sub New(ByVal item As ButtonListBarItem)
        MyBase.New()
        m_item = item
    End Sub

#End Region

End Class

Public Class ItemClickEventArgs

#Region "Private Members"

    '-------------------------------------------------------------------------------
    ' Member Variables
    '-------------------------------------------------------------------------------

    Private m_item As ButtonListBarItem = Nothing
    Private m_ptClick As Point
    Private m_button As MouseButtons

#End Region

#Region "Properties"
    <Description("Gets the item that selection has changed to")> _
    Public ReadOnly Property Item() As ButtonListBarItem
        Get
            Return m_item
        End Get
    End Property

    <Description("Gets the X position of the mouse if the item click was done using the Mouse.  If the click was done using keys, this property is 0.  Check MouseButton parameter to see if it was a mouse event.")> _
    Public ReadOnly Property X() As Integer
        Get
            Return m_ptClick.X
        End Get
    End Property

    <Description("Gets the Y position of the mouse if the item click was done using the Mouse.  If the click was done using keys, this property is 0.  Check MouseButton parameter to see if it was a mouse event.")> _
    Public ReadOnly Property Y() As Integer
        Get
            Return m_ptClick.Y
        End Get
    End Property

    <Description("Gets the mouse button used to perform the item click if it was done using the Mouse.  If the click was done using keys, the button will be set to None.")> _
    Public ReadOnly Property Button() As MouseButtons
        Get
            Return m_button
        End Get
    End Property

#End Region

#Region "Constructors"
    <Description("Creates a new instance of the ItemClickEventArgs class")> _
    Public Sub New(ByVal item As ButtonListBarItem, ByVal ptClick As Point, ByVal button As MouseButtons)
        MyBase.New()
        m_ptClick = ptClick
        m_item = item
        m_button = button
    End Sub

#End Region

End Class

#End Region
