Imports System.IO
Imports Evrevo

Public Class WidgetTests

    <Fact>
    Public Sub StartReadsShippedSettings()
        StartProgram()
        Assert.True(Settings.ShowTrayIcon)
        Assert.Equal(10, Settings.SnapToScreenDistance)
        Assert.Equal("F12", Settings.ForeplayKey)
        Assert.Equal(30, Settings.ForeplayOpacity)
        Assert.Equal("English", Language.LanguageName)
        Assert.Equal("1", AppSettings.GetSettingNode("evrevo/global/widgets/inputclone"))
    End Sub

    <Fact>
    Public Sub OpenWidgetRunsScriptAndDraws()
        Dim Widget As frmWidget = OpenTestWidget("Example")
        Assert.NotNull(Widget)
        Assert.Equal(220, Widget.Width)
        Dim Shot As New Bitmap(Widget.Width, Widget.Height)
        Widget.Invoke(Sub() Widget.DrawToBitmap(Shot, New Rectangle(0, 0, Shot.Width, Shot.Height)))
        Dim Dark As Integer = 0
        For x As Integer = 0 To Shot.Width - 1
            For y As Integer = 0 To Shot.Height - 1
                If Shot.GetPixel(x, y).GetBrightness < 0.3 Then Dark += 1
            Next
        Next
        Assert.True(Dark > 20, "the script's text is drawn")
        Assert.NotNull(AppSettings.SelectNode("evrevo/startup/widget[.='" & Widget.ScriptFile & "']"))
    End Sub

End Class
