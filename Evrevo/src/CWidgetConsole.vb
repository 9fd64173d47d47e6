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
        DebugConsole.BeginInvoke(New Action(Of Integer, String, Color)(AddressOf DebugConsole.AddLine), TabIndex, Text, PriorityColor)

    End Sub

    Public Sub Show()

        ShowDebugConsole()

    End Sub

End Class
