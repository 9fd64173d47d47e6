Public Class CWidgetConsole
    Public Enum LINE_PRIORITY As Integer
        Black = 0
        Red = 1
        Green = 2
        Blue = 3
        Orange = 4
    End Enum

    Public TabIndex As Integer

    Public Sub Write(ByVal Text As String, Optional ByVal Priority As LINE_PRIORITY = LINE_PRIORITY.Black)

        ' A TabIndex below 1 means no console tab, so the line is dropped.
        If TabIndex < 1 Then Return
        ' The enum name is read as an HTML color name, so every member must be a valid color name.
        Dim PriorityColor As Color = ColorTranslator.FromHtml(Priority.ToString)
        ' Handed to the debug console's own thread: the widget's thread may not touch its window.
        DebugConsole.BeginInvoke(New Action(Of Integer, String, Color)(AddressOf AddLine), TabIndex, Text, PriorityColor)

    End Sub

    ''' <summary>
    ''' A line that scrolls the tab makes Mono's X11 driver wait for an event of the X server that
    ''' the message loop of any other widget's thread can take first, and it waits for ever. Under
    ''' Mono the line is added while it holds the lock that the driver takes to read those events.
    ''' </summary>
    Private Shared Sub AddLine(ByVal TabIndex As Integer, ByVal Text As String, ByVal Color As Color)
        Dim Driver As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim XlibLock As Object = If(Driver Is Nothing, Nothing, Driver.GetField("XlibLock", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
        SyncLock If(XlibLock, New Object)
            DebugConsole.AddLine(TabIndex, Text, Color)
        End SyncLock
    End Sub

    Public Sub Show()

        ShowDebugConsole()

    End Sub

End Class
