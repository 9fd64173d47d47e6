''' <summary>
''' Holds the program's options as public fields with their defaults: run and update options,
''' desktop and tray behaviour, edge snapping, games mode, hot keys and the look of the Foreplay
''' screen. It also defines the enums for notification types, effects and positions, and for the
''' Foreplay window level.
''' </summary>
Public Class CAppSettings
    Public RunNumber As Integer
    Public DebuggingMode As Boolean
    Public AutoUpdate As Boolean = True
    Public UpdateIncludeBetas As Boolean

    ''' <summary>
    ''' CEvrevo.Config clears this flag after the first time it shows the settings dialog.
    ''' </summary>
    Public ShowConfig As Boolean = True
    Public InputCloneName As Boolean

    Public ShowOnAllDesktops As Boolean

    Public StartOnStartup As Boolean

    Public ShowTrayIcon As Boolean = True

    Public SnapToScreenEdges As Boolean
    Public SnapToScreenDistance As Integer = 10

    Public GamesMode As Boolean

    Public Enum KapsposeBehavior
        Standard = 0
        RegularWindowLevel = 1
    End Enum

    Public ForeplayAlwaysOnTop As KapsposeBehavior = KapsposeBehavior.Standard

    ' -- Hot keys
    Public TrayMenuKey As String
    Public WidgetFocusKey As String
    Public ForeplayKey As String

    ''' <summary>
    ''' Modifier value paired with the key string of the same name above, so each hot key is a key
    ''' plus a modifier.
    ''' </summary>
    Public TrayMenuMod As Integer
    Public WidgetFocusMod As Integer
    Public ForeplayMod As Integer

    ''' <summary>
    ''' The explicit numbers keep each value's meaning fixed even if members are reordered.
    ''' </summary>
    Public Enum NotifyType As Integer
        Critical = 0
        Alert = 1
        Info = 2
        Evrevo = 3
        Widget = 4
    End Enum

    Public Enum NotifyEffect As Integer
        None = 0
        [Slide] = 1
        Fade = 2
    End Enum

    Public Enum NotifyPosition As Integer
        PositionCenter = 0
        PositionTop = 1
        PositionBottom = 2
    End Enum

    Public ForeplayUseBackground As Boolean
    Public ForeplayUseLogo As Boolean
    Public ForeplayBgColor As Boolean
    Public ForeplayColor As String
    Public ForeplayImage As String
    Public ForeplayOpacity As Integer

    Public ForeplayActive As Boolean

    Public ShowDonateBalloon As Boolean = True
End Class
