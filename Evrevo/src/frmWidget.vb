Imports System.IO

''' <summary>
''' The window of one open widget. It shows the bitmap that its script draws, runs that script
''' and hands the script its timers, mouse events, dropped files and settings changes.
''' </summary>
Public Class frmWidget
    Inherits System.Windows.Forms.Form

#Region "Types"

    ''' <summary>
    ''' Window levels, in the order of Language.wwAlwaysOnTop, wwRegularLevel, wwSendToBack and
    ''' wwHide.
    ''' </summary>
    Public Const LEVEL_TOP As Integer = 0
    Public Const LEVEL_REGULAR As Integer = 1
    Public Const LEVEL_BOTTOM As Integer = 2
    Public Const LEVEL_HIDE As Integer = 3

    Public Delegate Sub EvalHandler(ByVal Code As String, ByVal Exec As Boolean)

    ''' <summary>
    ''' Sent by EvrevoControls' KControlManager when it has painted its controls bitmap.
    ''' </summary>
    Private Const KM_UPDATEWIDGET As Integer = &H2B4F

#End Region

#Region "Vars"

    Public WidgetName As String
    Public ScriptFile As String
    Public ConfigFile As String

    Public LockPosition As Boolean
    Public ClickThrough As Boolean
    ''' <summary>
    ''' 255 is opaque and 0 fully transparent.
    ''' </summary>
    Public WidgetTransLevel As Integer = 255
    ''' <summary>
    ''' SavedWindowLevel is the user's choice; WidgetWindowLevel is what is applied now, which
    ''' Foreplay changes for a while.
    ''' </summary>
    Public SavedWindowLevel As Integer = LEVEL_REGULAR
    Public WidgetWindowLevel As Integer = LEVEL_REGULAR

    Public WidgetSettingsApplySavedData As Boolean
    Public WidgetSettingsPoint As Point
    Public WidgetSettingsHeight As Integer

    Private _Entry As frmMain.SWidgetEntry
    Private _WidgetPath As String
    Private _Config As CSettings
    Private _Engine As VSAEngine
    Private _Bitmap As Bitmap
    Private _Graphics As CGraphics
    Private _Console As New CWidgetConsole
    Private _Timers As New Hashtable
    Private _ToolTip As HoverBalloon

    ''' <summary>
    ''' EvrevoControls' CControls form over this widget and its KControlManager, which paints
    ''' into _ControlsBitmap.
    ''' </summary>
    Private _Controls As Form
    Private _KControls As Object
    Private _ControlsBitmap As Bitmap

    Private _Evaluating As Boolean
    Private _Dragging As Boolean
    Private _DragOffset As Point

    Private WithEvents mnuWidget As New ContextMenu

#End Region

    Public Sub New(ByVal Entry As frmMain.SWidgetEntry)
        MyBase.New()

        _Entry = Entry
        WidgetName = Entry.szWidgetName
        _WidgetPath = WidgetDirectory() & "/" & Entry.szWidgetDir & ".widget/"
        ScriptFile = _WidgetPath & Entry.szKapName & ".kap"
        ConfigFile = _WidgetPath & Entry.szKapName & ".config"
        _Config = New CSettings(ConfigFile)

        Me.Text = WidgetName
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.ShowInTaskbar = False
        ' Placed here rather than at Show, so that a position the script's OnLoad sets stands.
        Me.StartPosition = FormStartPosition.Manual
        Me.AllowDrop = True
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.ClientSize = New Size(100, 100)
        _Bitmap = New Bitmap(ClientSize.Width, ClientSize.Height)
        _Graphics = New CGraphics(_Bitmap)
        Dim Area As Rectangle = Screen.PrimaryScreen.WorkingArea
        Me.Location = New Point(Area.Left + (Area.Width - Width) \ 2, Area.Top + (Area.Height - Height) \ 2)

        BuildMenu()
        ' The handle is made here, on the widget's own thread, so a listed widget can be invoked.
        CreateHandle()
    End Sub

    ''' <summary>
    ''' The widget folder: the widgetdir setting, or the widgets folder beside the program.
    ''' </summary>
    Public Shared Function WidgetDirectory() As String
        Dim Dir As String = AppSettings.GetSettingNode("evrevo/global/widgetdir")
        If Dir.Length = 0 Then Dir = AppDataPath & "/widgets"
        Return Dir
    End Function

#Region "Script"

    ''' <summary>
    ''' The widget's tab in the debug console.
    ''' </summary>
    Public Property ConsoleIndex() As Integer
        Get
            Return _Console.TabIndex
        End Get
        Set(ByVal Value As Integer)
            _Console.TabIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Compiles the widget's script with its objects and runs its OnLoad. False when the
    ''' language has no engine or the script does not compile; the user has been told then.
    ''' </summary>
    Public Function StartScript() As Boolean
        Dim Language As String = _Config.GetSettingNode("widgetroot/kapinfo/language")
        If Language.ToLower <> "vb.net" And Language.ToLower <> "jscript.net" Then
            Dim Box As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, String.Empty, String.Empty, String.Empty)
            Box.EngineError(WidgetName, Language)
            Box.ShowShadow = ShowShadow()
            Box.ShowDialog()
            Return False
        End If

        LoadControls()
        _Engine = CreateEngine(Language)
        If Not _Engine.AddCode(File.ReadAllText(ScriptFile)) Then Return False
        _Engine.Start()
        _Engine.Run("OnLoad")
        Return True
    End Function

    Private Function CreateEngine(ByVal Language As String) As VSAEngine
        Dim Engine As New VSAEngine
        AddHandler Engine.Error, AddressOf Engine_Error
        Engine.AppPath = Path.GetDirectoryName(Application.ExecutablePath)
        Engine.WidgetPath = _WidgetPath
        Engine.Language = Language

        Engine.AddObject("Widget", New CWidget(Me))
        Engine.AddObject("Graphics", _Graphics)
        Engine.AddObject("Info", New CInfo(_Entry.szWidgetDir))
        Engine.AddObject("Settings", _Config)
        Engine.AddObject("Console", _Console)
        Engine.AddObject("NotifyType", New CNotifyType)
        Engine.AddObject("MouseButton", New CMouseButton)
        Engine.AddObject("Evrevo", New CEvrevo)
        Engine.AddObject("Controls", _Controls)
        Engine.AddObject("KControls", _KControls)
        Return Engine
    End Function

    ''' <summary>
    ''' EvrevoControls is built on the program, so the program reaches it by name at run time.
    ''' </summary>
    Private Sub LoadControls()
        Dim Library As Reflection.Assembly = Reflection.Assembly.Load("EvrevoControls")
        _Controls = Activator.CreateInstance(Library.GetType("Evrevo_Controls.CControls"), New Object() {Me})
        _ControlsBitmap = New Bitmap(_Bitmap.Width, _Bitmap.Height)
        _KControls = Activator.CreateInstance(Library.GetType("Evrevo_Controls.KapControls.KControlManager"), New Object() {Me, _ControlsBitmap})
    End Sub

    ''' <summary>
    ''' CControls' events: runs the script procedure that szProc names, e.g. txtName_OnClick.
    ''' </summary>
    Public Sub ControlsMessage(ByVal szProc As String, ByVal Params As Object())
        _Engine.Run(szProc, Params)
    End Sub

    Private Sub Engine_Error(ByVal [error] As Microsoft.Vsa.IVsaError)
        Dim More As String = String.Format("Line {0}, column {1}: {2}", [error].Line, [error].StartColumn, [error].LineText)
        _Console.Write([error].Description & " (" & More & ")", CWidgetConsole.LINE_PRIORITY.Red)
        If Not _Evaluating Then Alert(Language.alertsWidgetError, WidgetName & ": " & [error].Description, More, CAppSettings.NotifyType.Widget, ScriptFile)
    End Sub

    ''' <summary>
    ''' The debug console's Eval and Exec: the code runs in a script of its own over this
    ''' widget's objects, and an expression's value is written to the widget's tab.
    ''' </summary>
    Public Sub Eval(ByVal Code As String, ByVal Exec As Boolean)
        Dim Script As New Text.StringBuilder
        Script.Append("Module WidgetScript" & vbCrLf & "Sub Eval()" & vbCrLf)
        If Exec Then
            Script.Append(Code)
        Else
            Script.Append("Console.Write(CStr(" & Code & "), 3)")
        End If
        Script.Append(vbCrLf & "End Sub" & vbCrLf & "End Module")

        _Evaluating = True
        Dim Engine As VSAEngine = CreateEngine("vb.net")
        If Engine.AddCode(Script.ToString) Then
            Engine.Start()
            Engine.Run("Eval")
        End If
        Engine.Dispose()
        _Evaluating = False
    End Sub

    ''' <summary>
    ''' frmSettings calls this after it has written the config.
    ''' </summary>
    Public Sub ScriptSettingsChange()
        _Engine.Run("OnSettingsChange")
    End Sub

#End Region

#Region "Drawing"

    ''' <summary>
    ''' Called by CEvrevo from other threads too; it runs on the widget's own.
    ''' </summary>
    Public Sub UpdateLayers()
        If InvokeRequired Then
            Invoke(New MethodInvoker(AddressOf UpdateLayers))
            Return
        End If
        Opacity = WidgetTransLevel / 255
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        e.Graphics.DrawImageUnscaled(_Bitmap, 0, 0)
        If _ControlsBitmap IsNot Nothing Then e.Graphics.DrawImageUnscaled(_ControlsBitmap, 0, 0)
    End Sub

    ''' <summary>
    ''' KM_UPDATEWIDGET: the KapControls have painted; OnPaint draws them over the widget's picture.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = KM_UPDATEWIDGET Then
            Invalidate()
            Return
        End If
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' A new bitmap of the new size, with the old picture on it, for the script's Graphics.
    ''' </summary>
    Public Sub ResetBmpWidth(ByVal Width As Integer)
        ResetBitmap(New Size(Width, _Bitmap.Height))
    End Sub

    Public Sub ResetBmpheight(ByVal Height As Integer)
        ResetBitmap(New Size(_Bitmap.Width, Height))
    End Sub

    Private Sub ResetBitmap(ByVal NewSize As Size)
        Dim Old As Bitmap = _Bitmap
        _Bitmap = New Bitmap(Math.Max(NewSize.Width, 1), Math.Max(NewSize.Height, 1))
        Using g As Graphics = Graphics.FromImage(_Bitmap)
            g.DrawImageUnscaled(Old, 0, 0)
        End Using
        _Graphics.ReInit(_Bitmap)
        Old.Dispose()
        If _KControls IsNot Nothing Then
            _ControlsBitmap = New Bitmap(_Bitmap.Width, _Bitmap.Height)
            _KControls.ReInit(_ControlsBitmap)
            _KControls.PaintControls()
        End If
    End Sub

#End Region

#Region "Window"

    Public Sub UpdateWindowLevel()
        If InvokeRequired Then
            Invoke(New MethodInvoker(AddressOf UpdateWindowLevel))
            Return
        End If
        Select Case WidgetWindowLevel
            Case LEVEL_TOP
                TopMost = True
                Show()
            Case LEVEL_REGULAR
                TopMost = False
                Show()
            Case LEVEL_BOTTOM
                TopMost = False
                Show()
                SendToBack()
            Case LEVEL_HIDE
                Hide()
        End Select
    End Sub

    ''' <summary>
    ''' A window manager that raises the widget as it activates it, raises it over its CControls
    ''' form too (it was shown before the widget, so the manager does not keep it above).
    ''' </summary>
    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        If _Controls IsNot Nothing AndAlso _Controls.Visible Then _Controls.BringToFront()
        MyBase.OnActivated(e)
    End Sub

    ''' <summary>
    ''' A script shows its CControls form before the widget's window shows, when a window manager
    ''' can't take that window as the form's owner yet. Under Mono the form is given its owner again
    ''' once the widget has shown, so the manager keeps it above the widget and in its layer, as
    ''' Windows keeps an owned window.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        Dim Driver As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI")
        If Visible AndAlso Driver IsNot Nothing AndAlso _Controls IsNot Nothing AndAlso _Controls.IsHandleCreated Then
            Dim SetOwner As Reflection.MethodInfo = Driver.GetMethod("SetOwner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            BeginInvoke(New MethodInvoker(Sub() SetOwner.Invoke(Nothing, New Object() {_Controls.Handle, Handle})))
        End If
        MyBase.OnVisibleChanged(e)
    End Sub

    ''' <summary>
    ''' The CControls form stays on the widget as it moves.
    ''' </summary>
    Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
        If _Controls IsNot Nothing Then _Controls.Location = Location
        MyBase.OnLocationChanged(e)
    End Sub

    Public Sub Sleep(ByVal Interval As Integer)
        Threading.Thread.Sleep(Interval)
    End Sub

    Public Sub Alert(ByVal Title As String, ByVal Message As String, ByVal More As String, ByVal Type As CAppSettings.NotifyType, ByVal File As String)
        ' CAlert enables the widget again when it closes.
        Me.Enabled = False
        Dim Box As New CAlert(Carbon.DialogBase.MessageStyle.Ok, Message, Title, More, Me)
        Box.ShowShadow = ShowShadow()
        Box.ShowDialog()
    End Sub

    Public Sub SetToolTip(ByVal Text As String)
        RemoveToolTip()
        _ToolTip = New HoverBalloon
        _ToolTip.SetToolTip(Handle, Text)
    End Sub

    Public Sub RemoveToolTip()
        If _ToolTip IsNot Nothing Then
            _ToolTip.Dispose()
            _ToolTip = Nothing
        End If
    End Sub

#End Region

#Region "Timers"

    ''' <summary>
    ''' Each tick runs the script procedure named like the timer.
    ''' </summary>
    Public Sub AddTimer(ByVal Name As String, ByVal Interval As Integer, ByVal Enable As Boolean)
        DeleteTimer(Name)
        Dim Timer As New Timer
        Timer.Interval = Interval
        AddHandler Timer.Tick, Sub() _Engine.Run(Name)
        _Timers.Add(Name, Timer)
        Timer.Enabled = Enable
    End Sub

    Public Sub DeleteTimer(ByVal Name As String)
        Dim Timer As Timer = _Timers(Name)
        If Timer Is Nothing Then Return
        Timer.Dispose()
        _Timers.Remove(Name)
    End Sub

    Public Sub StopTimer(ByVal Name As String)
        CType(_Timers(Name), Timer).Stop()
    End Sub

    Public Sub StartTimer(ByVal Name As String, ByVal Interval As Integer)
        ResetTimer(Name, Interval)
        CType(_Timers(Name), Timer).Start()
    End Sub

    Public Sub ResetTimer(ByVal Name As String, ByVal Interval As Integer)
        CType(_Timers(Name), Timer).Interval = Interval
    End Sub

#End Region

#Region "Mouse and drops"

    Private Function ButtonCode(ByVal Button As MouseButtons) As Integer
        Select Case Button
            Case MouseButtons.Left
                Return 1
            Case MouseButtons.Right
                Return 2
            Case MouseButtons.Middle
                Return 3
            Case MouseButtons.XButton1
                Return 4
            Case MouseButtons.XButton2
                Return 5
        End Select
        Return 0
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left And Not LockPosition Then
            _Dragging = True
            _DragOffset = e.Location
        End If
        _Engine.Run("OnMouseDown", ButtonCode(e.Button), e.X, e.Y)
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Drags the widget; with SnapToScreenEdges it sticks to an edge of the screen within
    ''' SnapToScreenDistance pixels.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If _Dragging Then
            Dim NewPos As Point = Cursor.Position - New Size(_DragOffset)
            If Settings.SnapToScreenEdges Then
                Dim Area As Rectangle = Screen.FromPoint(Cursor.Position).WorkingArea
                If Math.Abs(NewPos.X - Area.Left) <= Settings.SnapToScreenDistance Then NewPos.X = Area.Left
                If Math.Abs(NewPos.Y - Area.Top) <= Settings.SnapToScreenDistance Then NewPos.Y = Area.Top
                If Math.Abs(Area.Right - NewPos.X - Width) <= Settings.SnapToScreenDistance Then NewPos.X = Area.Right - Width
                If Math.Abs(Area.Bottom - NewPos.Y - Height) <= Settings.SnapToScreenDistance Then NewPos.Y = Area.Bottom - Height
            End If
            Location = NewPos
        End If
        _Engine.Run("OnMouseMove", ButtonCode(e.Button), e.X, e.Y)
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        _Dragging = False
        _Engine.Run("OnMouseUp", ButtonCode(e.Button), e.X, e.Y)
        If e.Button = MouseButtons.Right Then mnuWidget.Show(Me, e.Location)
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        _Engine.Run("OnClick")
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        _Engine.Run("OnDoubleClick")
        MyBase.OnDoubleClick(e)
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
        MyBase.OnDragEnter(e)
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        _Engine.Run("OnDropFiles", New CDropFiles(CType(e.Data.GetData(DataFormats.FileDrop), String())))
        MyBase.OnDragDrop(e)
    End Sub

#End Region

#Region "Menu"

    Private Sub BuildMenu()
        ' Widget Settings is offered only when the config describes a settings dialog.
        If _Config.GetNodeList("widgetroot/widgetdialog/*").Count > 0 Then
            mnuWidget.MenuItems.Add(Language.wmWidgetSettings, AddressOf ItemSettings_Click)
        End If
        mnuWidget.MenuItems.Add(Language.wmWidgetWindow, AddressOf ItemWindowSettings_Click)
        mnuWidget.MenuItems.Add(Language.wmClone, AddressOf ItemClone_Click)
        mnuWidget.MenuItems.Add(Language.wmAbout, AddressOf ItemAbout_Click)
        mnuWidget.MenuItems.Add("-")
        mnuWidget.MenuItems.Add(Language.wmClose, AddressOf ItemClose_Click)
    End Sub

    ''' <summary>
    ''' The three items that CEvrevo also calls by name, from other threads: each opens its
    ''' dialog on the widget's own thread.
    ''' </summary>
    Public Sub ItemSettings_Click(ByVal sender As Object, ByVal e As EventArgs)
        If InvokeRequired Then
            BeginInvoke(New EventHandler(AddressOf ItemSettings_Click), sender, e)
            Return
        End If
        ' frmSettings enables the widget again when it closes.
        Me.Enabled = False
        Dim Dialog As New frmSettings(_Config, Me)
        Dialog.Show()
    End Sub

    Public Sub ItemWindowSettings_Click(ByVal sender As Object, ByVal e As EventArgs)
        If InvokeRequired Then
            BeginInvoke(New EventHandler(AddressOf ItemWindowSettings_Click), sender, e)
            Return
        End If
        Dim Dialog As New frmWidgetWindow(Me)
        Dialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' Copies the widget's folder under a new name, its .kap and .config renamed to match and
    ''' the config named after it, and opens the copy.
    ''' </summary>
    Public Sub ItemClone_Click(ByVal sender As Object, ByVal e As EventArgs)
        If InvokeRequired Then
            BeginInvoke(New EventHandler(AddressOf ItemClone_Click), sender, e)
            Return
        End If
        Dim NewName As String
        If Settings.InputCloneName Then
            Dim Input As New frmInput("Name of the new widget:", Language.wmClone.Replace("&", ""), _Entry.szWidgetDir & "2", frmInput.SInputValidation.File)
            If Input.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
            NewName = Input.Value
        Else
            Dim i As Integer = 2
            Do While Directory.Exists(WidgetDirectory() & "/" & _Entry.szWidgetDir & i & ".widget")
                i += 1
            Loop
            NewName = _Entry.szWidgetDir & i
        End If

        Dim NewDir As String = WidgetDirectory() & "/" & NewName & ".widget/"
        My.Computer.FileSystem.CopyDirectory(_WidgetPath, NewDir)
        File.Move(NewDir & _Entry.szKapName & ".kap", NewDir & NewName & ".kap")
        File.Move(NewDir & _Entry.szKapName & ".config", NewDir & NewName & ".config")
        Dim Config As New CSettings(NewDir & NewName & ".config")
        Config.SetNodeValue("widgetroot/kapinfo/name", NewName)
        Config.Save()

        Dim Evrevo As New CEvrevo
        Evrevo.OpenWidget(NewDir & NewName & ".kap")
    End Sub

    Private Sub ItemAbout_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' frmHelp enables the widget again when it closes.
        Me.Enabled = False
        Dim Help As New frmHelp(Me)
        Help.File = _WidgetPath & _Config.GetSettingNode("widgetroot/kapinfo/about")
        Help.Show()
    End Sub

    ''' <summary>
    ''' Closing from the menu also takes the widget off the list that the next start reopens.
    ''' </summary>
    Private Sub ItemClose_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim szNode As String = "evrevo/startup/widget[.='" & ScriptFile & "']"
        SyncLock AppSettings
            If AppSettings.NodeExists(szNode) Then
                AppSettings.DeleteNode(szNode)
                AppSettings.Save()
            End If
        End SyncLock
        Close()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        For Each Timer As Timer In _Timers.Values
            Timer.Dispose()
        Next
        RemoveToolTip()
        ' Mono leaves an owned form open when its owner closes.
        If _Controls IsNot Nothing Then _Controls.Close()
        If _Engine IsNot Nothing Then _Engine.Dispose()
        MyBase.OnFormClosed(e)
    End Sub

#End Region

End Class
