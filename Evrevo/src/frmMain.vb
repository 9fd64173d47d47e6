Imports System.IO

''' <summary>
''' The startup form: the tray icon and its menu, the hotkeys, Foreplay and the debug console's
''' Eval. It stays hidden unless the tray icon is hidden; then it shows the same menu itself.
''' </summary>
Public Class frmMain

#Region "Types"

    ''' <summary>
    ''' One widget on disk: KapWeather.widget\KapWeather.kap gives szKapName and szWidgetDir
    ''' "KapWeather"; szWidgetName is the name its config gives.
    ''' </summary>
    Public Structure SWidgetEntry
        Public szKapName As String
        Public szWidgetDir As String
        Public szWidgetName As String
    End Structure

#End Region

#Region "Vars"

    Private Const WM_HOTKEY As Integer = &H312

    Private Evrevo As New CEvrevo
    Private Foreplay As frmForeplay
    Private _ForeplayShown As Boolean

    Private mnuAbout As New MenuItem
    Private mnuOpen As New MenuItem
    Private mnuAvailable As New MenuItem
    Private mnuConfigure As New MenuItem
    Private mnuQuit As New MenuItem

#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        Me.Icon = New Icon(GetType(frmMain).Assembly.GetManifestResourceStream("Evrevo.evrevo.ico"))
        trayIcon.Icon = Me.Icon

        AddHandler mnuAbout.Click, AddressOf mnuAbout_Click
        AddHandler mnuOpen.Click, AddressOf mnuOpen_Click
        AddHandler mnuConfigure.Click, AddressOf mnuConfigure_Click
        AddHandler mnuQuit.Click, AddressOf mnuQuit_Click
        ' One placeholder keeps the submenu arrow until the list is read on Popup.
        mnuAvailable.MenuItems.Add("-")
        AddHandler mnuAvailable.Popup, AddressOf mnuAvailable_Popup
        trayMenu.MenuItems.AddRange(New MenuItem() {mnuAbout, New MenuItem("-"), mnuOpen, mnuAvailable, New MenuItem("-"), mnuConfigure, New MenuItem("-"), mnuQuit})

        ' The form's own menu holds copies of the tray menu's items.
        mnuMain.MenuItems.Add("&Evrevo").MergeMenu(trayMenu)

        Foreplay = New frmForeplay
        CreateHandle()
    End Sub

#Region "Language"

    ''' <summary>
    ''' Loads resources\lang\LanguageName.xml and relabels the menus.
    ''' </summary>
    Public Sub LoadLanguage()
        Language.LoadFile(Path.GetDirectoryName(Application.ExecutablePath) & "\resources\lang\")

        mnuAbout.Text = Language.trayAboutEvrevo
        mnuOpen.Text = Language.trayOpenWidget
        mnuAvailable.Text = Language.trayAvailableWidgets
        mnuConfigure.Text = Language.trayConfigureEvrevo
        mnuQuit.Text = Language.trayQuitEvrevo

        mnuMain.MenuItems(0).MenuItems.Clear()
        mnuMain.MenuItems(0).MergeMenu(trayMenu)
    End Sub

#End Region

#Region "Menu"

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim About As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Ok, "Evrevo " & Application.ProductVersion, _
            Language.trayAboutEvrevo.Replace("&", ""), String.Empty)
        About.ShowShadow = ShowShadow()
        About.ShowDialog()
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlg As New OpenFileDialog
        dlg.InitialDirectory = frmWidget.WidgetDirectory()
        dlg.Filter = "Widgets (*.kap)|*.kap"
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Evrevo.OpenWidget(dlg.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Lists the widgets of the widget folder, sorted by the names their configs give.
    ''' </summary>
    Private Sub mnuAvailable_Popup(ByVal sender As Object, ByVal e As EventArgs)
        Dim Menu As MenuItem = CType(sender, MenuItem)
        Dim Entries As New ArrayList
        Dim Dir As DirectoryInfo

        For Each Dir In New DirectoryInfo(frmWidget.WidgetDirectory()).GetDirectories("*.widget")
            Dim Entry As SWidgetEntry
            Entry.szWidgetDir = Dir.Name.Replace(".widget", "")
            Entry.szKapName = Entry.szWidgetDir
            Dim Config As New CSettings(Dir.FullName & "/" & Entry.szKapName & ".config")
            Entry.szWidgetName = Config.GetSettingNode("widgetroot/kapinfo/name")
            Entries.Add(Entry)
        Next
        Entries.Sort(New WidgetEntryComparer)

        Menu.MenuItems.Clear()
        For Each Entry As SWidgetEntry In Entries
            Dim KapFile As String = frmWidget.WidgetDirectory() & "/" & Entry.szWidgetDir & ".widget/" & Entry.szKapName & ".kap"
            Menu.MenuItems.Add(Entry.szWidgetName, Sub() Evrevo.OpenWidget(KapFile))
        Next
    End Sub

    Private Sub mnuConfigure_Click(ByVal sender As Object, ByVal e As EventArgs)
        Evrevo.Config()
    End Sub

    Private Sub mnuQuit_Click(ByVal sender As Object, ByVal e As EventArgs)
        UnregisterHotkeys()
        For Each Widget As frmWidget In New ArrayList(OpenWidgetDict.Values)
            Widget.Invoke(New MethodInvoker(AddressOf Widget.Close))
        Next
        ' frmForeplay can close only what it has built. Under Mono, NativeWindow.DestroyHandle
        ' throws for a window that is not a control's; the window goes with the program anyway.
        If _ForeplayShown Then
            Try
                Foreplay.Close()
            Catch ex As InvalidCastException
            End Try
        End If
        trayIcon.Visible = False
        AppSettings.Save()
        ' Not Application.Exit: the debug console cancels every close (it only hides), and that
        ' would cancel the exit too.
        Application.ExitThread()
    End Sub

#End Region

    Public Sub Alert(ByVal Title As String, ByVal Message As String, ByVal More As String, ByVal Type As CAppSettings.NotifyType, ByVal File As String)
        Dim Box As New CAlert(Carbon.DialogBase.MessageStyle.Ok, Message, Title, More, Me)
        Box.ShowShadow = ShowShadow()
        Box.ShowDialog()
    End Sub

#Region "Hotkeys and Foreplay"

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_HOTKEY Then
            Select Case m.WParam.ToInt32
                Case 100001
                    For Each Widget As frmWidget In New ArrayList(OpenWidgetDict.Values)
                        Widget.BeginInvoke(New MethodInvoker(AddressOf Widget.Activate))
                    Next
                Case 100002
                    If Settings.ForeplayActive Then
                        HideForeplay()
                    Else
                        ShowForeplay()
                    End If
                Case 100003
                    trayMenu.Show(Me, PointToClient(Cursor.Position))
                Case 99998
                    HideForeplay()
            End Select
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub ShowForeplay()
        ' frmForeplay builds its picture once; Dispose makes it build again from the settings as
        ' they are now.
        If _ForeplayShown Then Foreplay.Dispose()
        With Foreplay
            .ForeplayImage = Settings.ForeplayImage
            .ForeplayBgColor = CStr(Settings.ForeplayBgColor)
            .ForeplayColor = Settings.ForeplayColor
            .ForeplayOpacity = Settings.ForeplayOpacity
            .ForeplayUseLogo = Settings.ForeplayUseLogo
            .MainHwnd = Handle.ToInt32
            .Show()
        End With
        _ForeplayShown = True
        Settings.ForeplayActive = True

        ' Widgets hidden for Foreplay come up above it, and with the standard behaviour all do.
        For Each Widget As frmWidget In New ArrayList(OpenWidgetDict.Values)
            If Settings.ForeplayAlwaysOnTop = CAppSettings.KapsposeBehavior.Standard Or Widget.SavedWindowLevel = frmWidget.LEVEL_HIDE Then
                Widget.WidgetWindowLevel = frmWidget.LEVEL_TOP
                Widget.BeginInvoke(New MethodInvoker(AddressOf Widget.UpdateWindowLevel))
            End If
        Next
    End Sub

    Private Sub HideForeplay()
        Foreplay.Hide()
        Settings.ForeplayActive = False
        For Each Widget As frmWidget In New ArrayList(OpenWidgetDict.Values)
            Widget.WidgetWindowLevel = Widget.SavedWindowLevel
            Widget.BeginInvoke(New MethodInvoker(AddressOf Widget.UpdateWindowLevel))
        Next
    End Sub

#End Region

    ''' <summary>
    ''' The debug console's Eval and Exec boxes: runs the code in the script context of the widget
    ''' whose script file it names.
    ''' </summary>
    Public Sub Eval(ByVal Code As String, ByVal ScriptFile As String, Optional ByVal Exec As Boolean = False)
        For Each Widget As frmWidget In New ArrayList(OpenWidgetDict.Values)
            If Widget.ScriptFile = ScriptFile Then
                Widget.BeginInvoke(New frmWidget.EvalHandler(AddressOf Widget.Eval), Code, Exec)
            End If
        Next
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The window stands in for the tray icon; closing it quits as the menu does.
        If e.CloseReason = CloseReason.UserClosing Then mnuQuit_Click(Nothing, Nothing)
    End Sub

End Class
