Imports System.IO

''' <summary>
''' The program's globals, and Sub Main, which reads the settings and starts the main form.
''' </summary>
Public Module modMain

#Region "Globals"

    ''' <summary>
    ''' Settings holds the parsed values that LoadSettings copies out of AppSettings. AppSettings is
    ''' the settings file itself and stays Nothing until LoadSettings has run.
    ''' </summary>
    Public Settings As New CAppSettings
    Public AppSettings As CSettings
    Public Language As New CLanguage
    ''' <summary>
    ''' StartupForm's window handle receives the hotkeys, so it must exist before RegisterHotkeys or
    ''' UnregisterHotkeys is called.
    ''' </summary>
    Public StartupForm As frmMain
    ''' <summary>
    ''' Start creates DebugConsole, so ShowDebugConsole must not run before Start.
    ''' </summary>
    Public DebugConsole As Carbon.DebugConsole

    ''' <summary>
    ''' The open widgets by name. Each widget thread adds and removes its own entry, so it is
    ''' synchronized; Item gives Nothing for a name that is not open.
    ''' </summary>
    Public OpenWidgetDict As Hashtable = Hashtable.Synchronized(New Hashtable)

    ''' <summary>
    ''' The folder that holds the settings and resources\, with no trailing separator.
    ''' </summary>
    Public AppDataPath As String
    Public ConfigSavedPoint As Point

    ''' <summary>
    ''' frmKapConf's options, from evrevo/global/aboutboxen/* and alerts/*. The alert position and
    ''' effect are list indexes, 0 to 2 (-1 for none).
    ''' </summary>
    Public AboutFontColor As String
    Public AboutFontSize As Integer
    Public AboutTitleSize As Integer
    Public mbPosition As Integer
    Public mbEffect As Integer
    Public mbInterval As Integer
    Public mbIncrement As Integer

#End Region

    ''' <summary>
    ''' user32's RegisterHotKey posts a WM_HOTKEY carrying the given id to the window whenever the
    ''' key and modifier mask are pressed. Registering the same window and id again keeps the old
    ''' combination alongside the new one until UnregisterHotKey is called.
    ''' </summary>
    Private Declare Function RegisterHotKey Lib "user32" (ByVal hwnd As Integer, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Integer
    Private Declare Function UnregisterHotKey Lib "user32" (ByVal hwnd As Integer, ByVal id As Integer) As Integer

    Public Sub Main()
        ' GetDirectoryName returns no trailing separator, so the file name below begins with its
        ' own backslash.
        AppDataPath = Path.GetDirectoryName(Application.ExecutablePath)
        Start(AppDataPath & "\settings.xml")
        ' Application.Run without a form runs the message loop with no main form, so closing
        ' frmMain does not end it; the loop ends only through Application.Exit or ExitThread.
        Application.Run()
    End Sub

    ''' <summary>
    ''' Everything the program does before its message loop runs.
    ''' </summary>
    Public Sub Start(ByVal szSettingsFile As String)

        ' Runs first, so the patch is in place before any form is created or any widget thread can
        ' scroll a control.
        HoldXlibLockWhileScrolling()
        ' Settings must be loaded before the rest of Start: Language.LanguageName is set here
        ' before LoadLanguage runs, and RegisterHotkeys and the tray lines below read Settings.
        LoadSettings(szSettingsFile)

        StartupForm = New frmMain
        StartupForm.LoadLanguage()

        DebugConsole = New Carbon.DebugConsole
        DebugConsole.MainForm = StartupForm
        ' Show followed by Hide creates the console's window on this thread without leaving it on
        ' screen. ShowDebugConsole later only needs to show it again.
        DebugConsole.Show()
        DebugConsole.Hide()

        ' Comes after StartupForm is created, because every registration goes to that form's
        ' handle.
        RegisterHotkeys()

        ' With the tray icon hidden the main window carries the menu instead.
        StartupForm.trayIcon.Visible = Settings.ShowTrayIcon
        ' Both lines read the same flag, so exactly one of the tray icon and the main window is
        ' visible.
        StartupForm.Visible = Not Settings.ShowTrayIcon

        ' Runs last, after the forms, the hotkeys and the language are ready for the widgets it
        ' opens.
        OpenStartupWidgets()

    End Sub

    ''' <summary>
    ''' Reads the settings file into AppSettings and its values into Settings.
    ''' </summary>
    Public Sub LoadSettings(ByVal szFile As String)

        AppSettings = New CSettings(szFile)

        With Settings
            .StartOnStartup = ReadFlag("winstartup")
            .ShowOnAllDesktops = ReadFlag("onalldesks")
            ' The file stores "hidetray", so the value is inverted: "1" hides the icon, and any
            ' other value shows it.
            .ShowTrayIcon = Not ReadFlag("hidetray")
            .AutoUpdate = ReadFlag("autoupdate")
            .UpdateIncludeBetas = ReadFlag("updatebeta")
            .ShowDonateBalloon = ReadFlag("donatereminder")

            .SnapToScreenEdges = ReadFlag("widgets/snaptoscreen")
            ' CInt converts the node's text. A value that is not a number, such as an empty
            ' string, throws InvalidCastException and ends LoadSettings at that line.
            .SnapToScreenDistance = CInt(AppSettings.GetSettingNode("evrevo/global/widgets/snapdistance"))
            .InputCloneName = ReadFlag("widgets/inputclone")
            .GamesMode = ReadFlag("widgets/gamesmode")

            ' An "ontop" flag of "1" selects RegularWindowLevel; any other value selects Standard.
            .ForeplayAlwaysOnTop = If(ReadFlag("foreplay/ontop"), CAppSettings.KapsposeBehavior.RegularWindowLevel, CAppSettings.KapsposeBehavior.Standard)
            .ForeplayBgColor = ReadFlag("foreplay/bgcolor")
            .ForeplayColor = AppSettings.GetSettingNode("evrevo/global/foreplay/color")
            .ForeplayImage = AppSettings.GetSettingNode("evrevo/global/foreplay/image")
            .ForeplayUseBackground = ReadFlag("foreplay/usebg")
            .ForeplayUseLogo = ReadFlag("foreplay/uselogo")
            .ForeplayOpacity = CInt(AppSettings.GetSettingNode("evrevo/global/foreplay/trans"))

            .ForeplayKey = AppSettings.GetSettingNode("evrevo/global/hotkeys/foreplay/key")
            ' Each *Mod value is passed unchanged to RegisterHotKey as its modifier mask. Each
            ' *Key value is a key name that GetKeyValue turns into a virtual-key code.
            .ForeplayMod = CInt(AppSettings.GetSettingNode("evrevo/global/hotkeys/foreplay/mod"))
            .WidgetFocusKey = AppSettings.GetSettingNode("evrevo/global/hotkeys/focuswidgets/key")
            .WidgetFocusMod = CInt(AppSettings.GetSettingNode("evrevo/global/hotkeys/focuswidgets/mod"))
            .TrayMenuKey = AppSettings.GetSettingNode("evrevo/global/hotkeys/traymenu/key")
            .TrayMenuMod = CInt(AppSettings.GetSettingNode("evrevo/global/hotkeys/traymenu/mod"))
        End With

        AboutFontColor = AppSettings.GetSettingNode("evrevo/global/aboutboxen/fontcolor")
        AboutFontSize = CInt(AppSettings.GetSettingNode("evrevo/global/aboutboxen/aboutsize"))
        AboutTitleSize = CInt(AppSettings.GetSettingNode("evrevo/global/aboutboxen/titlesize"))
        mbPosition = CInt(AppSettings.GetSettingNode("evrevo/global/alerts/position"))
        mbEffect = CInt(AppSettings.GetSettingNode("evrevo/global/alerts/effect"))
        mbInterval = CInt(AppSettings.GetSettingNode("evrevo/global/alerts/interval"))
        mbIncrement = CInt(AppSettings.GetSettingNode("evrevo/global/alerts/increment"))

        ' Sets only the name here; StartupForm.LoadLanguage is called after LoadSettings in Start.
        Language.LanguageName = AppSettings.GetSettingNode("evrevo/global/language")

    End Sub

    Private Function ReadFlag(ByVal szNode As String) As Boolean
        ' Adds the evrevo/global/ prefix and is True only for the exact text "1". "true", "01", an
        ' empty string and Nothing all give False, because Visual Basic's = treats Nothing as "".
        Return AppSettings.GetSettingNode("evrevo/global/" & szNode) = "1"
    End Function

    ''' <summary>
    ''' Registers the three hotkeys on the main form, with the ids its WndProc answers.
    ''' </summary>
    Public Sub RegisterHotkeys()
        ' The return values are discarded, so a combination that another program already holds
        ' simply never fires. To change a hotkey, call UnregisterHotkeys first; otherwise the old
        ' combination stays active too.
        RegisterHotKey(StartupForm.Handle.ToInt32, 100001, Settings.WidgetFocusMod, GetKeyValue(Settings.WidgetFocusKey))
        RegisterHotKey(StartupForm.Handle.ToInt32, 100002, Settings.ForeplayMod, GetKeyValue(Settings.ForeplayKey))
        RegisterHotKey(StartupForm.Handle.ToInt32, 100003, Settings.TrayMenuMod, GetKeyValue(Settings.TrayMenuKey))
    End Sub

    Public Sub UnregisterHotkeys()
        ' These ids must match those in RegisterHotkeys; an id that was never registered is just
        ' not found.
        UnregisterHotKey(StartupForm.Handle.ToInt32, 100001)
        UnregisterHotKey(StartupForm.Handle.ToInt32, 100002)
        UnregisterHotKey(StartupForm.Handle.ToInt32, 100003)
    End Sub

    ''' <summary>
    ''' Reopens the widgets of the startup list, the .kap files that CWidgetThread added there.
    ''' </summary>
    Private Sub OpenStartupWidgets()
        ' Opens each path in the order of the nodes; an empty startup list opens nothing.
        Dim Evrevo As New CEvrevo
        Dim Node As Xml.XmlNode
        For Each Node In AppSettings.GetNodeList("evrevo/startup/widget")
            Evrevo.OpenWidget(Node.InnerText)
        Next
    End Sub

    Public Sub ShowDebugConsole()
        DebugConsole.Show()
    End Sub

    ''' <summary>
    ''' A text box, list or console that scrolls makes Mono's X11 driver wait for an event of the X
    ''' server that the message loop of any other widget's thread can take first, and then it waits
    ''' for ever. The driver's ScrollWindow is patched (Lib.Harmony) to run holding XlibLock, the lock
    ''' the driver takes to read those events; with any other driver nothing is patched.
    ''' </summary>
    Private Sub HoldXlibLockWhileScrolling()
        ' GetType gives Nothing when the loaded Windows Forms assembly has no such type, as with
        ' .NET Framework's, and then nothing is patched.
        Dim Driver As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        If Driver Is Nothing Then Return
        ' The exact parameter list selects the ScrollWindow(IntPtr, Rectangle, Integer, Integer,
        ' Boolean) overload among the driver's instance methods.
        Dim ScrollWindow As Reflection.MethodInfo = Driver.GetMethod("ScrollWindow", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(IntPtr), GetType(Rectangle), GetType(Integer), GetType(Integer), GetType(Boolean)}, Nothing)
        Dim Harmony As New HarmonyLib.Harmony("Evrevo")
        ' Harmony runs the prefix before the original method and the finalizer after it, even when
        ' the original throws. Every Enter is therefore matched by an Exit, and the lock is not
        ' left held after an exception.
        Harmony.Patch(ScrollWindow, prefix:=New HarmonyLib.HarmonyMethod(GetType(modMain), "EnterXlibLock"), finalizer:=New HarmonyLib.HarmonyMethod(GetType(modMain), "LeaveXlibLock"))
    End Sub

    ''' <summary>
    ''' Harmony hands in the driver's static field XlibLock by the parameter's name.
    ''' </summary>
    Private Sub EnterXlibLock(ByVal ___XlibLock As Object)
        ' Monitor is reentrant, so when ScrollWindow itself locks XlibLock it succeeds on this
        ' thread. Other threads that read X events wait until LeaveXlibLock.
        Threading.Monitor.Enter(___XlibLock)
    End Sub

    Private Sub LeaveXlibLock(ByVal ___XlibLock As Object)
        ' Releases the one Enter made by the prefix on the same thread; Monitor.Exit requires that
        ' this thread holds the lock.
        Threading.Monitor.Exit(___XlibLock)
    End Sub

    ''' <summary>
    ''' Drop shadows everywhere but on Windows 2000, as Carbon's dialogs do.
    ''' </summary>
    Public Function ShowShadow() As Boolean
        Dim osv As OperatingSystem = Environment.OSVersion
        ' Windows 2000 reports Win32NT 5.0 and gets False. XP reports 5.1 and gets True, and Mono
        ' on Linux reports Unix and also gets True.
        Return Not (osv.Platform = PlatformID.Win32NT AndAlso osv.Version.Major = 5 AndAlso osv.Version.Minor = 0)
    End Function

    ''' <summary>
    ''' The exact inverse of frmConfigure.MaskHotkey: a key name it writes gives back the key code,
    ''' and any other single character gives its character code.
    ''' </summary>
    Public Function GetKeyValue(ByVal KeyName As String) As Integer
        ' Matches are case-sensitive under the default Option Compare Binary. For example, "a"
        ' falls to Case Else and gives Asc("a") = 97, which is the code of Keys.NumPad1, not
        ' Keys.A.
        Select Case KeyName
            Case "BACK"
                ' Keys values equal the Win32 virtual-key codes, which is what RegisterHotKey's vk
                ' argument expects.
                Return Keys.Back
            Case "TAB"
                Return Keys.Tab
            Case "CLEAR"
                Return Keys.Clear
            Case "RETURN"
                Return Keys.Enter
            Case "SHIFT"
                Return Keys.ShiftKey
            Case "CONTROL"
                Return Keys.ControlKey
            ' These cases use the Win32 VK_ names: MENU is Alt, PRIOR and NEXT are Page Up and
            ' Page Down, and SNAPSHOT is Print Screen.
            Case "MENU"
                Return Keys.Menu
            Case "PAUSE"
                Return Keys.Pause
            Case "CAPITAL"
                Return Keys.CapsLock
            Case "KANA"
                Return Keys.KanaMode
            Case "JUNJA"
                Return Keys.JunjaMode
            Case "FINAL"
                Return Keys.FinalMode
            Case "HANJA"
                Return Keys.HanjaMode
            Case "ESCAPE"
                Return Keys.Escape
            Case "CONVERT"
                Return Keys.IMEConvert
            Case "NONCONVERT"
                Return Keys.IMENonconvert
            Case "ACCEPT"
                Return Keys.IMEAccept
            Case "MODECHANGE"
                Return Keys.IMEModeChange
            Case "SPACE"
                Return Keys.Space
            Case "PRIOR"
                Return Keys.PageUp
            Case "NEXT"
                Return Keys.PageDown
            Case "END"
                Return Keys.End
            Case "HOME"
                Return Keys.Home
            Case "LEFT"
                Return Keys.Left
            Case "UP"
                Return Keys.Up
            Case "RIGHT"
                Return Keys.Right
            Case "DOWN"
                Return Keys.Down
            Case "SELECT"
                Return Keys.Select
            Case "PRINT"
                Return Keys.Print
            Case "EXECUTE"
                Return Keys.Execute
            Case "SNAPSHOT"
                Return Keys.PrintScreen
            Case "INSERT"
                Return Keys.Insert
            Case "DELETE"
                Return Keys.Delete
            Case "HELP"
                Return Keys.Help
            Case "0"
                ' The digit and letter cases return their character codes, for example Keys.D0 =
                ' 48 = Asc("0") and Keys.A = 65 = Asc("A"), so they agree with Case Else.
                Return Keys.D0
            Case "1"
                Return Keys.D1
            Case "2"
                Return Keys.D2
            Case "3"
                Return Keys.D3
            Case "4"
                Return Keys.D4
            Case "5"
                Return Keys.D5
            Case "6"
                Return Keys.D6
            Case "7"
                Return Keys.D7
            Case "8"
                Return Keys.D8
            Case "9"
                Return Keys.D9
            Case "A"
                Return Keys.A
            Case "B"
                Return Keys.B
            Case "C"
                Return Keys.C
            Case "D"
                Return Keys.D
            Case "E"
                Return Keys.E
            Case "F"
                Return Keys.F
            Case "G"
                Return Keys.G
            Case "H"
                Return Keys.H
            Case "I"
                Return Keys.I
            Case "J"
                Return Keys.J
            Case "K"
                Return Keys.K
            Case "L"
                Return Keys.L
            Case "M"
                Return Keys.M
            Case "N"
                Return Keys.N
            Case "O"
                Return Keys.O
            Case "P"
                Return Keys.P
            Case "Q"
                Return Keys.Q
            Case "R"
                Return Keys.R
            Case "S"
                Return Keys.S
            Case "T"
                Return Keys.T
            Case "U"
                Return Keys.U
            Case "V"
                Return Keys.V
            Case "W"
                Return Keys.W
            Case "X"
                Return Keys.X
            Case "Y"
                Return Keys.Y
            Case "Z"
                Return Keys.Z
            Case "LWIN"
                Return Keys.LWin
            Case "RWIN"
                Return Keys.RWin
            Case "APPS"
                Return Keys.Apps
            Case "SLEEP"
                Return Keys.Sleep
            Case "NUMPAD0"
                Return Keys.NumPad0
            Case "NUMPAD1"
                Return Keys.NumPad1
            Case "NUMPAD2"
                Return Keys.NumPad2
            Case "NUMPAD3"
                Return Keys.NumPad3
            Case "NUMPAD4"
                Return Keys.NumPad4
            Case "NUMPAD5"
                Return Keys.NumPad5
            Case "NUMPAD6"
                Return Keys.NumPad6
            Case "NUMPAD7"
                Return Keys.NumPad7
            Case "NUMPAD8"
                Return Keys.NumPad8
            Case "NUMPAD9"
                Return Keys.NumPad9
            Case "MULTIPLY"
                Return Keys.Multiply
            Case "ADD"
                Return Keys.Add
            Case "SEPARATOR"
                Return Keys.Separator
            Case "SUBTRACT"
                Return Keys.Subtract
            Case "DECIMAL"
                Return Keys.Decimal
            Case "DIVIDE"
                Return Keys.Divide
            Case "F1"
                Return Keys.F1
            Case "F2"
                Return Keys.F2
            Case "F3"
                Return Keys.F3
            Case "F4"
                Return Keys.F4
            Case "F5"
                Return Keys.F5
            Case "F6"
                Return Keys.F6
            Case "F7"
                Return Keys.F7
            Case "F8"
                Return Keys.F8
            Case "F9"
                Return Keys.F9
            Case "F10"
                Return Keys.F10
            Case "F11"
                Return Keys.F11
            Case "F12"
                Return Keys.F12
            Case "F13"
                Return Keys.F13
            Case "F14"
                Return Keys.F14
            Case "F15"
                Return Keys.F15
            Case "F16"
                Return Keys.F16
            Case "F17"
                Return Keys.F17
            Case "F18"
                Return Keys.F18
            Case "F19"
                Return Keys.F19
            Case "F20"
                Return Keys.F20
            Case "F21"
                Return Keys.F21
            Case "F22"
                Return Keys.F22
            Case "F23"
                Return Keys.F23
            Case "F24"
                Return Keys.F24
            Case "NUMLOCK"
                Return Keys.NumLock
            Case "SCROLL"
                Return Keys.Scroll
            Case "LSHIFT"
                Return Keys.LShiftKey
            Case "RSHIFT"
                Return Keys.RShiftKey
            Case "LCONTROL"
                Return Keys.LControlKey
            Case "RCONTROL"
                Return Keys.RControlKey
            Case "LMENU"
                Return Keys.LMenu
            Case "RMENU"
                Return Keys.RMenu
            Case "BROWSER_BACK"
                Return Keys.BrowserBack
            Case "BROWSER_FORWARD"
                Return Keys.BrowserForward
            Case "BROWSER_REFRESH"
                Return Keys.BrowserRefresh
            Case "BROWSER_STOP"
                Return Keys.BrowserStop
            Case "BROWSER_SEARCH"
                Return Keys.BrowserSearch
            Case "BROWSER_FAVORITES"
                Return Keys.BrowserFavorites
            Case "BROWSER_HOME"
                Return Keys.BrowserHome
            Case "VOLUME_MUTE"
                Return Keys.VolumeMute
            Case "VOLUME_DOWN"
                Return Keys.VolumeDown
            Case "VOLUME_UP"
                Return Keys.VolumeUp
            Case "MEDIA_NEXT_TRACK"
                Return Keys.MediaNextTrack
            Case "MEDIA_PREV_TRACK"
                Return Keys.MediaPreviousTrack
            Case "MEDIA_STOP"
                Return Keys.MediaStop
            Case "MEDIA_PLAY_PAUSE"
                Return Keys.MediaPlayPause
            Case "LAUNCH_MAIL"
                Return Keys.LaunchMail
            Case "LAUNCH_MEDIA_SELECT"
                Return Keys.SelectMedia
            Case "LAUNCH_APP1"
                Return Keys.LaunchApplication1
            Case "LAUNCH_APP2"
                Return Keys.LaunchApplication2
            Case "OEM_1"
                Return Keys.Oem1
            Case "OEM_PLUS"
                Return Keys.Oemplus
            Case "OEM_COMMA"
                Return Keys.Oemcomma
            Case "OEM_MINUS"
                Return Keys.OemMinus
            Case "OEM_PERIOD"
                Return Keys.OemPeriod
            Case "OEM_2"
                Return Keys.Oem2
            Case "OEM_3"
                Return Keys.Oem3
            Case "OEM_4"
                Return Keys.Oem4
            Case "OEM_5"
                Return Keys.Oem5
            Case "OEM_6"
                Return Keys.Oem6
            Case "OEM_7"
                Return Keys.Oem7
            Case "OEM_8"
                Return Keys.Oem8
            Case "OEM_102"
                Return Keys.Oem102
            Case "PROCESSKEY"
                Return Keys.ProcessKey
            Case "PACKET"
                Return Keys.Packet
            Case "ATTN"
                Return Keys.Attn
            Case "CRSEL"
                Return Keys.Crsel
            Case "EXSEL"
                Return Keys.Exsel
            Case "EREOF"
                Return Keys.EraseEof
            Case "PLAY"
                Return Keys.Play
            Case "ZOOM"
                Return Keys.Zoom
            Case "NONAME"
                Return Keys.NoName
            Case "PA1"
                Return Keys.Pa1
            Case "OEM_CLEAR"
                Return Keys.OemClear
            Case Else
                ' Asc reads only the first character, so an unknown longer name such as "F25"
                ' gives Asc("F") = 70, which is Keys.F. An empty string makes Asc throw
                ' ArgumentException.
                Return Asc(KeyName)
        End Select
    End Function

End Module
