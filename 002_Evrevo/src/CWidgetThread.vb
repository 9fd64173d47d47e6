Imports System.Threading

''' <summary>
''' Carries the inputs for one widget load, because the parameterless Thread delegate cannot take
''' arguments.
''' </summary>
Public Class CWidgetThread
    Private _AppPath As String
    Private _WidgetEntry As frmMain.SWidgetEntry
    Private _NewNode As Boolean

    Private _Thread As Thread
    Private _Widget As frmWidget
    Private _AddDebugTab As Boolean
    Private _OldDebugIndex As Integer

    Public WidgetLoaded As Boolean

    ''' <summary>
    ''' Starts at -1 rather than 0.
    ''' </summary>
    Public ConsoleIndex As Integer = -1

    Public Property OldDebugIndex() As Integer
        Get
            Return _OldDebugIndex
        End Get
        Set(ByVal value As Integer)
            _OldDebugIndex = value
        End Set
    End Property

    Public Property AddDebugTab() As Boolean
        Get
            Return _AddDebugTab
        End Get
        Set(ByVal value As Boolean)
            _AddDebugTab = value
        End Set
    End Property

    Public Property ApplicationPath() As String
        Get
            Return _AppPath
        End Get
        Set(ByVal Value As String)
            _AppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Set this, NewNode and the other properties before the thread starts. Values set afterwards
    ''' race with the running load.
    ''' </summary>
    Public Property WidgetEntry() As frmMain.SWidgetEntry
        Get
            Return _WidgetEntry
        End Get
        Set(ByVal Value As frmMain.SWidgetEntry)
            _WidgetEntry = Value
        End Set
    End Property

    Public Property NewNode() As Boolean
        Get
            Return _NewNode
        End Get
        Set(ByVal Value As Boolean)
            _NewNode = Value
        End Set
    End Property

End Class
