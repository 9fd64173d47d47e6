' Operates on running widgets and a few global settings: it opens a widget file on its own thread,
' triggers a widget's clone, settings and window menus, and changes its position lock,
' click-through, transparency and window level. Each per-widget call looks the window up by
' display name in OpenWidgetDict, which CWidgetThread fills as each widget loads. Click-through is
' changed by editing the window's extended style through the user32 functions declared here.
Imports System.Runtime.InteropServices


Public Class CEvrevo

#Region "Vars"

    ''' <summary>
    ''' Index of the extended style word for GetWindowLong and SetWindowLong; WS_EX_TRANSPARENT lets
    ''' mouse input pass through to windows below.
    ''' </summary>
    Private Const GWL_EXSTYLE As Integer = -20
    Private Const WS_EX_TRANSPARENT As Integer = &H20

    ''' <summary>
    ''' Handles are passed as 32-bit integers, so callers use Handle.ToInt32.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowLongA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function GetWindowLong(ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowLongA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SetWindowLong(ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    End Function

#End Region 'Vars

#Region "Public Routines 'Kapsposè'"

    Public Sub Config()

        ' The flag is cleared before the dialog opens, so the dialog shows once and later calls do
        ' nothing.
        If Settings.ShowConfig = True Then

            Settings.ShowConfig = False
            Dim ConfigForm As New frmConfigure
            With ConfigForm
                ._Settings = AppSettings
                .Icon = StartupForm.Icon
                .ShowDialog()
            End With

        End If


    End Sub

    ''' <summary>
    ''' Returns True only when a widget thread was started; an empty name or a file outside a
    ''' "widgets" folder returns False with no message.
    ''' </summary>
    Public Function OpenWidget(ByVal fileName As String) As Boolean

        If fileName.Length Then

            '-- Widget Information
            Dim KapFile As New IO.FileInfo(fileName)

            '-- Widget File Entry Name
            Dim szWidgetFile As String = KapFile.Name

            ''-- Widget Options Name
            Dim szWidgetOptions = KapFile.DirectoryName & "/widget.options"

            '-- Widget Directory Name
            Dim szWidgetDir = KapFile.Directory.Name.Replace(".widget", "")

            '-- Check to see if this widget file resides in a widget directory
            If KapFile.Directory.Parent.Name = "widgets" Then

                '-- Make sure the user is not doing anything Stupid
                If KapFile.Directory.Extension = ".widget" Then

                    ' Example: widgets/KapWeather.widget/KapWeather.kap gives szKapName and
                    ' szWidgetDir both "KapWeather" and reads KapWeather.widget/KapWeather.config.
                    Dim Entry As frmMain.SWidgetEntry
                    Entry.szKapName = szWidgetFile.Replace(".kap", "") '-- No extension --
                    Entry.szWidgetDir = szWidgetDir

                    '-- Config File --
                    Dim Config As New CSettings(KapFile.Directory.FullName & "/" & Entry.szKapName & ".config")
                    ' CWidgetThread uses this display name as the key in OpenWidgetDict and as the
                    ' debug tab text.
                    Entry.szWidgetName = Config.GetSettingNode("widgetroot/kapinfo/name")
                    Config = Nothing

                    ' Load the widget
                    Dim NewWidgetThread As New CWidgetThread
                    ' Makes the loader add the widget to the startup list once its script starts.
                    NewWidgetThread.NewNode = True
                    NewWidgetThread.WidgetEntry = Entry
                    Dim tNewWidget As New Threading.Thread(AddressOf NewWidgetThread.Load)
                    ' Load runs the widget's message loop on this new thread, so OpenWidget
                    ' returns without waiting for the widget to appear.
                    tNewWidget.Start()
                    Entry = Nothing
                    OpenWidget = True

                Else
                    ' Error out
                    Dim bad As New Carbon.MessageBox(Carbon.DialogBase.MessageStyle.Critical, _
                    "Sorry, but the Widget you chose to load is not in a '*.widget' directory!" & vbCrLf & _
                    "Widget directories must be labeled with a '.widget' extension!" & vbCrLf & vbCrLf & _
                    "Example : KapWeather.widget", "Load Widget Error", String.Empty)
                    bad.ShowShadow = ShowShadow()
                    bad.ShowDialog()
                End If

            End If

        End If

    End Function

    '-- Widget Controls --
    Public Function CloneWidget(ByVal Widgetname As String) As Boolean
        ' The three menu calls share this shape: find the window by name, run its menu handler
        ' directly with no sender or arguments, and return True when a window was found.
        Dim CurWidget As frmWidget = CType(OpenWidgetDict.Item(Widgetname), frmWidget)

        If CurWidget IsNot Nothing Then

            CurWidget.ItemClone_Click(Nothing, Nothing)
            CloneWidget = True

        Else
            CloneWidget = False
        End If
        CurWidget = Nothing
    End Function

    Public Function WidgetSettings(ByVal Widgetname As String) As Boolean
        Dim CurWidget As frmWidget = CType(OpenWidgetDict.Item(Widgetname), frmWidget)

        If CurWidget IsNot Nothing Then

            CurWidget.ItemSettings_Click(Nothing, Nothing)
            WidgetSettings = True

        Else
            WidgetSettings = False
        End If
        CurWidget = Nothing
    End Function

    Public Function WidgetWindow(ByVal Widgetname As String) As Boolean
        Dim CurWidget As frmWidget = CType(OpenWidgetDict.Item(Widgetname), frmWidget)

        If CurWidget IsNot Nothing Then

            CurWidget.ItemWindowSettings_Click(Nothing, Nothing)
            WidgetWindow = True

        Else
            WidgetWindow = False
        End If
        CurWidget = Nothing
    End Function

    '-- Widget Properties --
    Public Sub LockPosition(ByVal widgetname As String, ByVal onoff As Boolean)

        Dim CurWidget As frmWidget = CType(OpenWidgetDict.Item(widgetname), frmWidget)
        CurWidget.LockPosition = onoff
        CurWidget = Nothing

    End Sub

    Public Sub EnableClickThru(ByVal widgetname As String, ByVal onoff As Boolean)

        Dim CurWidget As frmWidget = CType(OpenWidgetDict.Item(widgetname), frmWidget)
        Dim oldstyle As Integer
        Dim newstyle As Integer

        If onoff = True Then

            ' Only the transparent bit changes; other extended styles stay. Example: style &H80
            ' becomes &HA0 when on and returns to &H80 when off.
            oldstyle = GetWindowLong(CurWidget.Handle.ToInt32, GWL_EXSTYLE)
            SetWindowLong(CurWidget.Handle.ToInt32, GWL_EXSTYLE, oldstyle Or WS_EX_TRANSPARENT)
        Else
            newstyle = GetWindowLong(CurWidget.Handle.ToInt32, GWL_EXSTYLE)
            SetWindowLong(CurWidget.Handle.ToInt32, GWL_EXSTYLE, (newstyle And Not WS_EX_TRANSPARENT))

        End If
        CurWidget = Nothing

    End Sub

    Public Sub SetTransparency(ByVal widgetname As String, ByVal value As Integer)

        Dim CurWidget As frmWidget = CType(OpenWidgetDict.Item(widgetname), frmWidget)

        ' Clamped to 0–255, so 300 becomes 255 and -5 becomes 0.
        If value < 0 Then

            value = 0
        End If

        If value > 255 Then

            value = 255
        End If

        CurWidget.WidgetTransLevel = value
        ' The new transparency shows only after UpdateLayers runs.
        CurWidget.UpdateLayers()
        CurWidget = Nothing

    End Sub

    Public Sub WindowLevel(ByVal widgetname As String, ByVal value As Integer)

        Dim CurWidget As frmWidget = CType(OpenWidgetDict.Item(widgetname), frmWidget)

        ' The saved level is written too, so it matches the level now applied.
        CurWidget.SavedWindowLevel = value
        CurWidget.WidgetWindowLevel = value
        CurWidget.UpdateWindowLevel()
        CurWidget = Nothing

    End Sub

    '-- Global --
    Public Sub EnableAlwaysOnDesktops(ByVal onoff As Boolean)

        ' Only the setting changes here; no open widget is updated by this call.
        Settings.ShowOnAllDesktops = onoff

    End Sub

    Public Sub SnapToEdges(ByVal onoff As Boolean, ByVal distance As Integer)

        ' The distance is stored even when snapping is turned off.
        Settings.SnapToScreenEdges = onoff
        Settings.SnapToScreenDistance = distance

    End Sub


#End Region 'Public Routines

End Class 'CEvrevo
