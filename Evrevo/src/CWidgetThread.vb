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
    ''' One widget thread at a time uses the console's Temp fields and moves the tab indexes.
    ''' </summary>
    Private Shared ConsoleLock As New Object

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

    ''' <summary>
    ''' Makes the widget's window, its debug tab and its entry in OpenWidgetDict, starts its
    ''' script and runs its message loop until it closes; then takes the entry and tab away again.
    ''' </summary>
    Public Sub Load()
        Dim szName As String = _WidgetEntry.szWidgetName
        _Thread = Thread.CurrentThread
        ' A widget's thread does not keep the program alive once its main loop has ended.
        _Thread.IsBackground = True
        Try
            _Widget = New frmWidget(_WidgetEntry)

            ' The tab is made on the main form's thread, through the console's Temp fields.
            SyncLock ConsoleLock
                DebugConsole.TempItemText = szName
                DebugConsole.TempScriptFilename = _Widget.ScriptFile
                StartupForm.Invoke(New Func(Of Object)(AddressOf DebugConsole.AddTab))
                ConsoleIndex = DebugConsole.TempAddTabResult
            End SyncLock
            _Widget.ConsoleIndex = ConsoleIndex

            OpenWidgetDict.Add(szName, _Widget)

            If _Widget.StartScript() Then
                If _NewNode Then AddStartupNode(_Widget.ScriptFile)
                WidgetLoaded = True
                _Widget.UpdateWindowLevel()
                Application.Run(_Widget)
            End If
        Catch ex As Exception
            Dim Box As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, ex.Message, Language.alertsEvrevoError, ex.ToString)
            Box.ShowShadow = ShowShadow()
            Box.ShowDialog()
        Finally
            If OpenWidgetDict(szName) Is _Widget Then OpenWidgetDict.Remove(szName)
            If ConsoleIndex > 0 Then RemoveTab()
        End Try
    End Sub

    ''' <summary>
    ''' Puts the widget on the list that the next start reopens, once.
    ''' </summary>
    Private Sub AddStartupNode(ByVal szFile As String)
        SyncLock AppSettings
            If AppSettings.SelectNode("evrevo/startup/widget[.='" & szFile & "']") Is Nothing Then
                AppSettings.CreateNode("widget", "evrevo/startup", szFile)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removes the widget's tab; the tabs after it move down one place. Posted, not waited for:
    ''' at Quit the main form is busy closing this widget.
    ''' </summary>
    Private Sub RemoveTab()
        SyncLock ConsoleLock
            StartupForm.BeginInvoke(New Action(Of Integer)(AddressOf DebugConsole.RemoveTab), ConsoleIndex)
            For Each Widget As frmWidget In New ArrayList(OpenWidgetDict.Values)
                If Widget.ConsoleIndex > ConsoleIndex Then Widget.ConsoleIndex -= 1
            Next
        End SyncLock
    End Sub

End Class
