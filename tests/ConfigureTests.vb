Imports System.IO
Imports System.Reflection
Imports Evrevo

''' <summary>
''' Configure Evrevo (frmConfigure) on a temp copy of the shipped settings: OK writes and applies
''' the settings, and the dialog opened again shows them.
''' </summary>
Public Class ConfigureTests
    Implements IDisposable

    ''' <summary>
    ''' Shared so that only the first test builds a main window and every later test instance reuses
    ''' it, since xUnit makes a new class instance for each test.
    ''' </summary>
    Private Shared _Main As frmMain
    ''' <summary>
    ''' GetTempFileName already creates the empty file, so the copy in New must overwrite it, and
    ''' Dispose deletes it.
    ''' </summary>
    Private _File As String = Path.GetTempFileName()
    ''' <summary>
    ''' These initializers run before the body of New replaces the globals, so they hold the values
    ''' Dispose puts back.
    ''' </summary>
    Private _StartupForm As frmMain = StartupForm
    Private _Settings As CAppSettings = Settings
    Private _AppSettings As CSettings = AppSettings
    Private _Language As CLanguage = Language

    ''' <summary>
    ''' A main window of the tests' own and the test's settings in the globals, which Dispose
    ''' gives back as they were.
    ''' </summary>
    Public Sub New()
        ' Point the app's data folder at the test assembly's folder, where settings.xml and
        ' resources/lang are read; ChosenLanguageRelabelsTheMenu writes its language file there
        ' too.
        AppDataPath = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
        File.Copy(AppDataPath & "/settings.xml", _File, True)
        ' Fresh Settings and Language objects first, so that LoadSettings fills them from the
        ' test's own copy and not from what an earlier test left behind.
        Settings = New CAppSettings
        Language = New CLanguage
        LoadSettings(_File)
        If _Main Is Nothing Then _Main = New frmMain
        StartupForm = _Main
    End Sub

    ''' <summary>
    ''' OK shows the tray icon or the main window: both go again (a tray icon left shown fails in its
    ''' finalizer at exit).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(_File)
        _Main.Visible = False
        ' trayIcon is a non-public property, so it is reached by reflection to hide it.
        CType(GetType(frmMain).GetProperty("trayIcon", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_Main), NotifyIcon).Visible = False
        StartupForm = _StartupForm
        Settings = _Settings
        AppSettings = _AppSettings
        Language = _Language
    End Sub

    ''' <summary>
    ''' Each call makes a new dialog that is given the current AppSettings through its _Settings
    ''' field before it is shown.
    ''' </summary>
    Private Shared Function Open() As frmConfigure
        Dim Dialog As New frmConfigure
        Dialog._Settings = AppSettings
        Dialog.Show()
        Return Dialog
    End Function

    ''' <summary>
    ''' Returning Object lets callers use .Checked, .Text or .DialogColor late-bound; Find searches
    ''' nested containers too, and a wrong name fails on the (0) index.
    ''' </summary>
    Private Shared Function Ctl(ByVal Dialog As Form, ByVal Name As String) As Object
        Return Dialog.Controls.Find(Name, True)(0)
    End Function

    ''' <summary>
    ''' A new CSettings is read from the temp file on each call, so the value is what OK wrote to
    ''' disk; Node("hidetray") reads evrevo/global/hidetray.
    ''' </summary>
    Private Function Node(ByVal Name As String) As String
        Return New CSettings(_File).GetSettingNode("evrevo/global/" & Name)
    End Function

    ''' <summary>
    ''' Each Boxes row names the control, its node under evrevo/global, and the node value when
    ''' checked and when unchecked. The row for chkKapspose is inverted ("0" when checked), and the
    ''' hotkey modifier boxes write 2, 4 or 8.
    ''' </summary>
    <Fact>
    Public Sub OkWritesEveryNodeAndReopeningShowsIt()
        ' box, its node, the node's value when checked and when not; each box is flipped
        Dim Boxes As String(,) = {{"chkSnap", "widgets/snaptoscreen", "1", "0"}, {"chkGamesMode", "widgets/gamesmode", "1", "0"},
            {"chkInputClone", "widgets/inputclone", "1", "0"}, {"chkShowDonateBalloon", "donatereminder", "1", "0"},
            {"chkVirtualDesks", "onalldesks", "1", "0"}, {"chkHideTray", "hidetray", "1", "0"}, {"chkAutoUpdate", "autoupdate", "1", "0"},
            {"chkUpdateBetas", "updatebeta", "1", "0"}, {"chkKapspose", "foreplay/ontop", "0", "1"}, {"radBgImage", "foreplay/bgcolor", "0", "1"},
            {"chkForeplayBg", "foreplay/usebg", "1", "0"}, {"chkKapLogo", "foreplay/uselogo", "1", "0"},
            {"chkForeplayCTL", "hotkeys/foreplay/mod", "2", "0"}, {"chkFocusSHIFT", "hotkeys/focuswidgets/mod", "4", "0"}, {"chkTrayWIN", "hotkeys/traymenu/mod", "8", "0"}}
        Dim Texts As String(,) = {{"txtSnap", "widgets/snapdistance", "25"}, {"txtBgImage", "foreplay/image", "/tmp/bg.png"},
            {"txtWidgetDir", "widgetdir", "/tmp/widgets"}, {"txtForeplayKey", "hotkeys/foreplay/key", "F5"},
            {"txtFocusKey", "hotkeys/focuswidgets/key", "Q"}, {"txtTrayMenuKey", "hotkeys/traymenu/key", "NUMPAD7"}}
        ' One flag per Boxes row (15), recording the state each box is left in.
        Dim Checked(Boxes.GetLength(0) - 1) As Boolean

        Dim Dialog As frmConfigure = Open()
        For i As Integer = 0 To Boxes.GetLength(0) - 1
            ' Flip each box from whatever it shows, so every node changes whatever the shipped
            ' settings hold.
            Checked(i) = Not Ctl(Dialog, Boxes(i, 0)).Checked
            Ctl(Dialog, Boxes(i, 0)).Checked = Checked(i)
        Next
        For i As Integer = 0 To Texts.GetLength(0) - 1
            Ctl(Dialog, Texts(i, 0)).Text = Texts(i, 2)
        Next
        Ctl(Dialog, "trkTrans").Value = 50
        Ctl(Dialog, "cmdFpColor").DialogColor = Color.FromArgb(255, 0, 0)
        Ctl(Dialog, "cmdOk").PerformClick()

        For i As Integer = 0 To Boxes.GetLength(0) - 1
            ' The node path is put on both sides so that a failure names the node, e.g.
            ' "hidetray=1" against "hidetray=0".
            Assert.Equal(Boxes(i, 1) & "=" & If(Checked(i), Boxes(i, 2), Boxes(i, 3)), Boxes(i, 1) & "=" & Node(Boxes(i, 1)))
        Next
        For i As Integer = 0 To Texts.GetLength(0) - 1
            Assert.Equal(Texts(i, 2), Node(Texts(i, 1)))
        Next
        Assert.Equal("50", Node("foreplay/trans"))
        Assert.Equal("#FF0000", Node("foreplay/color"))
        ' The tray icon hidden, the main window carries the menu.
        Assert.True(StartupForm.Visible)

        ' Settings holds what the saved file gives.
        Dim Applied As CAppSettings = Settings
        ' Reload the saved file into a new CAppSettings and compare each public field, as text,
        ' with what OK applied.
        Settings = New CAppSettings
        LoadSettings(_File)
        For Each Field As FieldInfo In GetType(CAppSettings).GetFields()
            Assert.Equal(Field.Name & "=" & CStr(Field.GetValue(Settings)), Field.Name & "=" & CStr(Field.GetValue(Applied)))
        Next

        ' A second dialog must show every flipped box, the texts, the 50 transparency and the red
        ' colour read back from the settings.
        Dialog = Open()
        For i As Integer = 0 To Boxes.GetLength(0) - 1
            Assert.True(Ctl(Dialog, Boxes(i, 0)).Checked = Checked(i), Boxes(i, 0))
        Next
        For i As Integer = 0 To Texts.GetLength(0) - 1
            Assert.Equal(Texts(i, 2), Ctl(Dialog, Texts(i, 0)).Text)
        Next
        Assert.Equal(50, Ctl(Dialog, "trkTrans").Value)
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), Ctl(Dialog, "cmdFpColor").DialogColor.ToArgb())
        Dialog.Close()
    End Sub

    <Fact>
    Public Sub OkWithSnapDistanceClearedSavesZeroAndCloses()
        Dim Dialog As frmConfigure = Open()
        ' An empty snap distance is saved as "0", and the dialog still closes.
        Ctl(Dialog, "txtSnap").Text = ""
        Ctl(Dialog, "cmdOk").PerformClick()
        Assert.False(Dialog.Visible)
        Assert.Equal("0", Node("widgets/snapdistance"))
        Assert.Equal(0, Settings.SnapToScreenDistance)
    End Sub

    <Fact>
    Public Sub RunOnStartupMakesTheShortcutAndUncheckingRemovesIt()
        ' Mono has no Startup folder: the shortcut goes to the desktop's autostart folder.
        Dim Config As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' The shortcut goes under $XDG_CONFIG_HOME/autostart; pointing that at a random temp
        ' folder keeps the user's own folder untouched. The Finally block clears the variable and
        ' removes the folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Config)
        Try
            Dim Dialog As frmConfigure = Open()
            Ctl(Dialog, "chkWinStartup").Checked = True
            Ctl(Dialog, "cmdOk").PerformClick()
            ' The shortcut is plain text written by WshShortcut.Save, so its TargetPath line can
            ' be found in it.
            Assert.Contains("TargetPath=" & Application.ExecutablePath, File.ReadAllText(Config & "/autostart/Evrevo.lnk"))
            Assert.Equal("1", Node("winstartup"))

            Dialog = Open()
            Assert.True(Ctl(Dialog, "chkWinStartup").Checked)
            Ctl(Dialog, "chkWinStartup").Checked = False
            Ctl(Dialog, "cmdOk").PerformClick()
            Assert.False(File.Exists(Config & "/autostart/Evrevo.lnk"))
            Assert.Equal("0", Node("winstartup"))
        Finally
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
            If Directory.Exists(Config) Then Directory.Delete(Config, True)
        End Try
    End Sub

    <Fact>
    Public Sub ChosenLanguageRelabelsTheMenu()
        Dim LangFile As String = AppDataPath & "/resources/lang/Testish.xml"
        ' &amp; in the XML becomes a single &, giving the menu text "&Konfigurieren" that the
        ' assert looks for.
        File.WriteAllText(LangFile, "<language><TrayMenu><ConfigureEvrevo>&amp;Konfigurieren</ConfigureEvrevo></TrayMenu></language>")
        Try
            Dim Dialog As frmConfigure = Open()
            Ctl(Dialog, "cmbLanguage").SelectedItem = "Testish"
            Ctl(Dialog, "cmdOk").PerformClick()
            Assert.Equal("Testish", Node("language"))
            ' MenuItems(0) is the main menu's first top item, and the new label must appear among
            ' its sub-items.
            Assert.Contains("&Konfigurieren", StartupForm.Menu.MenuItems(0).MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
        Finally
            File.Delete(LangFile)
        End Try
    End Sub

    <Fact>
    Public Sub GetKeyValueGivesBackTheKeyOfEachHotkeyName()
        ' The dialog is not shown; its controls can still be found, and it is disposed at the end.
        Dim Dialog As New frmConfigure
        Dim Box As TextBox = Ctl(Dialog, "txtForeplayKey")
        Dim OnKeyUp As MethodInfo = GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Every defined key code from 1 to 255 is typed into the box, which shows the key's name;
        ' GetKeyValue must map that name back to the same code. Aliases that share a code are
        ' checked twice.
        For Each Key As Keys In [Enum].GetValues(GetType(Keys))
            If Key > Keys.None AndAlso Key < 256 Then
                OnKeyUp.Invoke(Box, New Object() {New KeyEventArgs(Key)})
                Assert.Equal(Box.Text & "=" & CInt(Key), Box.Text & "=" & GetKeyValue(Box.Text))
            End If
        Next
        Dialog.Dispose()
    End Sub

End Class
