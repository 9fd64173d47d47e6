Imports System.Text

''' <summary>
''' Each public field holds one piece of interface text and starts with its English value. LoadFile
''' replaces the fields it knows with text from a language XML file, and LoadDefaults writes the
''' English values back. Callers set LanguageName, call LoadFile, then read the fields.
''' </summary>
Public Class CLanguage
    ''' <summary>
    ''' Replaced on every LoadFile call; it stays Nothing while the language is English.
    ''' </summary>
    Private _File As CSettings 'language file.

    'Tab names...
    Public listGeneral As String = "General"
    ''' <summary>
    ''' Only these initializers set the list fields, and the tag fields below work the same way.
    ''' Neither LoadFile nor LoadDefaults touches them, so they keep this English text whatever
    ''' language is loaded.
    ''' </summary>
    Public listWidgets As String = "Widgets"
    Public listHotkeys As String = "Hotkeys"
    Public listForeplay As String = "Foreplay"
    Public listUpdates As String = "Updates"
    Public listAdvanced As String = "Advanced"
    Public listDebugConsole As String = "Debug Console"

    Public tagGeneral As String = "General Evrevo Settings"
    Public tagWidgets As String = "Settings for all Widgets"
    Public tagHotkeys As String = "Evrevo Hotkey Settings"
    Public tagForeplay As String = "Foreplay Settings"
    Public tagUpdates As String = "Settings for Automatic Update Notification"
    Public tagAdvanced As String = "Advanced Settings, for advanced users"

    'Function Prompt.
    Public kapsSelectWidgetDirectory As String = "Select your Widget Directory"

    ' Language.
    Public LanguageName As String = "English"

    ' Tray Menu.
    Public trayAboutEvrevo As String = "&About Evrevo"
    Public trayWidgetArchives As String = "&Widget Forge..."
    Public trayAddWidget As String = "A&dd Widget..."
    Public trayOpenWidget As String = "&Open Widget"
    Public trayAvailableWidgets As String = "Available Widgets"
    Public trayConfigureEvrevo As String = "&Configure Evrevo"
    Public trayUpdateEvrevo As String = "Update Evrevo"
    Public trayQuitEvrevo As String = "&Quit Evrevo"

    ' Widget Menu.
    Public wmWidgetSettings As String = "Widget &Settings..."
    Public wmWidgetWindow As String = "Widget &Window..."
    Public wmAbout As String = "&About"
    Public wmClose As String = "&Close"
    Public wmClone As String = "Clo&ne"

    ' Widget Window
    Public wwDialogTitle As String = "Widget Window Settings"
    Public wwWindowLevel As String = "Window Level"
    Public wwAlwaysOnTop As String = "Always on Top"
    Public wwRegularLevel As String = "Regular Level"
    Public wwSendToBack As String = "Always on Bottom"
    Public wwHide As String = "Hidden (Foreplay)"
    Public wwTransparency As String = "Transparency"
    Public wwPercent As String = "Percent"
    Public wwTransLabel As String = "Sets the transparency level for the widget window."
    Public wwLevelLabel As String = "Sets the level of the widget window as it will appear and behave on your desktop."
    Public wwLockPosition As String = "Lock Window Position"
    Public wwClickThrough As String = "Enable Click Through"


    ' General Window Buttons (Widget Settings, Lock etc)
    Public wsOk As String = "Ok"
    ''' <summary>
    ''' wsOk and wsCancel are read from WidgetSettings nodes, while the identical wwOk and wwCancel
    ''' below come from WidgetWindow nodes, so a translation can word the two sets of buttons
    ''' differently.
    ''' </summary>
    Public wsCancel As String = "Cancel"

    ' Widget Window
    Public wwOk As String = "Ok"
    Public wwCancel As String = "Cancel"

    ' Widget Errors
    Public alertsEvrevoError As String = "Evrevo Error!"
    Public alertsWidgetError As String = "Widget Error!"
    ''' <summary>
    ''' alertsOk is a third separate "Ok", read from Alerts/Ok, and cdOK from ConfigDialog/Ok is a
    ''' fourth; each must be translated on its own.
    ''' </summary>
    Public alertsOk As String = "Ok"
    Public alertsMoreInformation As String = "More Information"
    Public alertsLessInformation As String = "Less Information"

    ' Config Dialog (Custom).
    Public cdOK As String = "Ok"
    Public cdCancel As String = "Cancel"


    ' General Settings
    Public cgGeneralButton As String = "General"
    Public cgGeneralSettings As String = "General Settings"
    Public cgGlobalWidgetSettings As String = "Global Widget Settings"
    Public cgAlwaysOnVDesks As String = "Always On Virtual Desktops"
    Public cgSnapToScreen As String = "Snap to Screen Edges"
    Public cgSnapDistance As String = "Snap Distance (pixels)"
    Public cgRunStartup As String = "Run Evrevo on Startup"
    Public cgSelectLauguage As String = "Select a Language"

    'Dialogs Settings
    Public dialogDialogsButton As String = "Dialogs"
    Public dialogAboutDialogs As String = "About Dialogs"
    Public dialogAlerts As String = "Alerts"
    Public dialogTitleFontSize As String = "Title Font Size"
    Public dialogTextFontSize As String = "Text Font Size"
    Public dialogFontColor As String = "Font Color"
    Public dialogAlertPosition As String = "Alert Position"
    Public dialogAlertEffect As String = "Alert Effect"
    Public dialogEffectInterval As String = "Effect Interval"
    Public dialogEffectIncrement As String = "Effect Increment"

    ''' <summary>
    ''' szFile is a path prefix and no separator is added: "lang\" with LanguageName "German" gives
    ''' "lang\German.xml". LanguageName must be set before this is called.
    ''' </summary>
    Public Function LoadFile(ByVal szFile As String)

        ' The previous language's settings object is dropped first. After an English load _File is
        ' therefore Nothing again, which is why GetString is only called from the non-English
        ' branch below.
        If Not _File Is Nothing Then
            _File = Nothing
        End If
        ' Any LanguageName other than English is treated as a file name. Nothing here checks it
        ' against a list of known languages, so an unknown name simply builds a path that may not
        ' exist.
        If Not LanguageName = "English" Then
            'Load the file.
            Dim strSettingsPath As New StringBuilder
            strSettingsPath.Append(szFile) : strSettingsPath.Append(LanguageName) : strSettingsPath.Append(".xml")
            ' A missing or malformed file does not throw here; every lookup then returns "" and
            ' all strings keep their current values.
            _File = New CSettings(strSettingsPath.ToString)
            strSettingsPath = Nothing
            ' Tray Menu.
            GetString("TrayMenu/AboutEvrevo", trayAboutEvrevo)
            ' The node name does not match the displayed text: this key fills the "&Widget
            ' Forge..." entry.
            GetString("TrayMenu/WidgetArchives", trayWidgetArchives)
            GetString("TrayMenu/AddWidget", trayAddWidget)
            ' The ampersand in these values marks the keyboard access letter in Windows Forms menu
            ' text, so "&Open Widget" underlines the O. A translated string needs its own & to
            ' keep a shortcut.
            GetString("TrayMenu/OpenWidget", trayOpenWidget)
            GetString("TrayMenu/AvailableWidgets", trayAvailableWidgets)
            GetString("TrayMenu/ConfigureEvrevo", trayConfigureEvrevo)
            GetString("TrayMenu/UpdateEvrevo", trayUpdateEvrevo)
            GetString("TrayMenu/QuitEvrevo", trayQuitEvrevo)

            ' Widget Menu.
            GetString("WidgetMenu/WidgetSettings", wmWidgetSettings)
            GetString("WidgetMenu/WidgetWindow", wmWidgetWindow)
            GetString("WidgetMenu/About", wmAbout)
            GetString("WidgetMenu/Close", wmClose)
            GetString("WidgetMenu/Clone", wmClone)

            ' Widget Window
            GetString("WidgetWindow/DialogTitle", wwDialogTitle)
            GetString("WidgetWindow/WindowLevel", wwWindowLevel)
            GetString("WidgetWindow/AlwaysOnTop", wwAlwaysOnTop)
            GetString("WidgetWindow/RegularLevel", wwRegularLevel)
            GetString("WidgetWindow/SendToBack", wwSendToBack)
            GetString("WidgetWindow/Hide", wwHide)
            GetString("WidgetWindow/Transparency", wwTransparency)
            GetString("WidgetWindow/Percent", wwPercent)
            GetString("WidgetWindow/TransLabel", wwTransLabel)
            GetString("WidgetWindow/LevelLabel", wwLevelLabel)
            GetString("WidgetWindow/LockPosition", wwLockPosition)
            GetString("WidgetWindow/ClickThrough", wwClickThrough)
            ' The Ok and Cancel of the widget window come from the WidgetWindow section, even
            ' though their fields are declared in a separate block above.
            GetString("WidgetWindow/Ok", wwOk)
            GetString("WidgetWindow/Cancel", wwCancel)

            ' General Window Buttons (Widget Settings, Lock etc)
            GetString("WidgetSettings/Ok", wsOk)
            GetString("WidgetSettings/Cancel", wsCancel)

            ' Widget Errors
            GetString("Alerts/EvrevoError", alertsEvrevoError)
            GetString("Alerts/WidgetError", alertsWidgetError)
            GetString("Alerts/Ok", alertsOk)

            GetString("Alerts/MoreInformation", alertsMoreInformation)
            GetString("Alerts/LessInformation", alertsLessInformation)

            ' Config Dialog (Custom).
            GetString("ConfigDialog/Ok", cdOK)
            GetString("ConfigDialog/Cancel", cdCancel)

            ' General Settings
            GetString("ConfigDialog/General/GeneralTab", cgGeneralButton)
            GetString("ConfigDialog/General/GeneralSettings", cgGeneralSettings)
            GetString("ConfigDialog/General/GlobalWidgetSettings", cgGlobalWidgetSettings)
            GetString("ConfigDialog/General/AlwaysOnVDesks", cgAlwaysOnVDesks)
            GetString("ConfigDialog/General/SnapToScreen", cgSnapToScreen)
            GetString("ConfigDialog/General/SnapDistance", cgSnapDistance)
            GetString("ConfigDialog/General/RunStartup", cgRunStartup)
            ' The language file must spell this node exactly as SelectLauguage, matching the field
            ' name, or this string stays unchanged.
            GetString("ConfigDialog/General/SelectLauguage", cgSelectLauguage)

            'Dialogs Settings
            GetString("ConfigDialog/Dialogs/DialogsTab", dialogDialogsButton)
            GetString("ConfigDialog/Dialogs/AboutDialogs", dialogAboutDialogs)
            GetString("ConfigDialog/Dialogs/Alerts", dialogAlerts)
            GetString("ConfigDialog/Dialogs/TitleFontSize", dialogTitleFontSize)
            GetString("ConfigDialog/Dialogs/TextFontSize", dialogTextFontSize)
            GetString("ConfigDialog/Dialogs/FontColor", dialogFontColor)
            GetString("ConfigDialog/Dialogs/AlertPosition", dialogAlertPosition)
            GetString("ConfigDialog/Dialogs/AlertEffect", dialogAlertEffect)
            GetString("ConfigDialog/Dialogs/EffectInterval", dialogEffectInterval)
            ' This is the last lookup. Fields not listed in this branch are never read from the
            ' file; these include the tab names, the tag lines, kapsSelectWidgetDirectory and
            ' LanguageName.
            GetString("ConfigDialog/Dialogs/EffectIncrement", dialogEffectIncrement)

        Else
            ' Restores the built-in English text over any language loaded earlier, and reads no
            ' file.
            LoadDefaults()
        End If

    End Function

    ''' <summary>
    ''' Only valid after LoadFile has created _File. The root element must be &lt;language&gt;, so
    ''' "TrayMenu/AboutEvrevo" is looked up as "language/TrayMenu/AboutEvrevo". Because ""
    ''' counts as missing, a translation cannot set a string to empty text.
    ''' </summary>
    Private Sub GetString(ByVal szNode As String, ByRef szValue As String)
        ' A new builder is made per call. The path is the fixed prefix language/ followed by
        ' szNode exactly as given, so a szNode starting with a slash would produce a double
        ' separator.
        Dim strPath As New StringBuilder
        strPath.Append("language/") : strPath.Append(szNode)
        Dim szText As String = _File.GetSettingNode(strPath.ToString())
        strPath = Nothing
        ' In Visual Basic a Nothing string compares equal to "". A lookup returning either Nothing
        ' or empty text therefore leaves szValue untouched.
        If Not szText = "" Then
            szValue = szText
        End If
    End Sub

    ' Load default strings.
    Private Sub LoadDefaults()
        ' Tray Menu.
        trayAboutEvrevo = "&About Evrevo"
        ' These assignments repeat the field initializers value for value. Adding or rewording a
        ' string means changing three places: the initializer, the matching GetString call in
        ' LoadFile, and the line here. Otherwise switching back to English shows different text
        ' than at startup.
        trayWidgetArchives = "&Widget Forge..."
        trayAddWidget = "A&dd Widget..."
        trayOpenWidget = "&Open Widget"
        trayAvailableWidgets = "Available Widgets"
        trayConfigureEvrevo = "&Configure Evrevo"
        trayUpdateEvrevo = "Update Evrevo"
        trayQuitEvrevo = "&Quit Evrevo"

        ' Widget Menu.
        wmWidgetSettings = "Widget &Settings..."
        wmWidgetWindow = "Widget &Window..."
        wmAbout = "&About"
        wmClose = "&Close"
        wmClone = "Clo&ne"

        ' Widget Window
        wwDialogTitle = "Widget Window Settings"
        wwWindowLevel = "Window Level"
        wwAlwaysOnTop = "Always on Top"
        wwRegularLevel = "Regular Level"
        wwSendToBack = "Always on Bottom"
        wwHide = "Hidden (Foreplay)"
        wwTransparency = "Transparency"
        wwPercent = "Percent"
        wwTransLabel = "Sets the transparency level for the widget window."
        wwLevelLabel = "Sets the level of the widget window as it will appear and behave on your desktop."
        wwLockPosition = "Lock Window Position"
        wwClickThrough = "Enable Click Through"

        ' General Window Buttons (Widget Settings, Lock etc)
        wsOk = "Ok"
        wsCancel = "Cancel"

        ' Widget Window
        wwOk = "Ok"
        wwCancel = "Cancel"

        ' Widget Errors
        alertsEvrevoError = "Evrevo Error!"
        alertsWidgetError = "Widget Error!"
        alertsOk = "Ok"
        alertsMoreInformation = "More Information"
        alertsLessInformation = "Less Information"

        ' Config Dialog (Custom).
        cdOK = "Ok"
        cdCancel = "Cancel"

        ' General Settings
        cgGeneralButton = "General"
        cgGeneralSettings = "General Settings"
        cgGlobalWidgetSettings = "Global Widget Settings"
        cgAlwaysOnVDesks = "Always On Virtual Desktops"
        cgSnapToScreen = "Snap to Screen Edges"
        cgSnapDistance = "Snap Distance (pixels)"
        cgRunStartup = "Run Evrevo on Startup"
        cgSelectLauguage = "Select a Language"

        'Dialogs Settings
        dialogDialogsButton = "Dialogs"
        dialogAboutDialogs = "About Dialogs"
        dialogAlerts = "Alerts"
        dialogTitleFontSize = "Title Font Size"
        dialogTextFontSize = "Text Font Size"
        dialogFontColor = "Font Color"
        dialogAlertPosition = "Alert Position"
        dialogAlertEffect = "Alert Effect"
        dialogEffectInterval = "Effect Interval"
        ' Like LoadFile, this leaves the list and tag fields, kapsSelectWidgetDirectory and
        ' LanguageName as they are.
        dialogEffectIncrement = "Effect Increment"

    End Sub

End Class
