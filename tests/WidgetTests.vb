Imports System.IO
Imports Evrevo

''' <summary>
''' Every test here works against one program and one settings store shared with the other test
''' classes, so widgets opened here stay visible to later tests until they are closed.
''' </summary>
Public Class WidgetTests

    <Fact>
    Public Sub StartReadsShippedSettings()
        ' Each assertion reads a value taken from the settings at start; the inputclone node is
        ' compared with the string "1" because GetSettingNode returns the node's text, not a
        ' Boolean.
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
        ' DrawToBitmap runs through Invoke so that it executes on the widget form's own thread
        ' rather than the test thread.
        Dim Shot As New Bitmap(Widget.Width, Widget.Height)
        Widget.Invoke(Sub() Widget.DrawToBitmap(Shot, New Rectangle(0, 0, Shot.Width, Shot.Height)))
        Dim Dark As Integer = 0
        ' This counts every pixel with brightness under 0.3, and more than 20 is taken as proof
        ' that text was painted, so a blank or light surface alone fails.
        For x As Integer = 0 To Shot.Width - 1
            For y As Integer = 0 To Shot.Height - 1
                If Shot.GetPixel(x, y).GetBrightness < 0.3 Then Dark += 1
            Next
        Next
        Assert.True(Dark > 20, "the script's text is drawn")
        ' Opening a widget records its script path under evrevo/startup, and this XPath finds that
        ' node by exact text equality.
        Assert.NotNull(AppSettings.SelectNode("evrevo/startup/widget[.='" & Widget.ScriptFile & "']"))
    End Sub

    <Fact>
    Public Sub FileOutsideWidgetFolderIsRefused()
        StartProgram()
        ' The file sits in widgets/Loose, not a folder ending in .widget like Broken.widget below.
        ' OpenWidget must answer it with a message box and must never register it under the name
        ' Loose.
        Directory.CreateDirectory(Path.Combine(TestFolder, "widgets", "Loose"))
        Dim Bad As String = Path.Combine(TestFolder, "widgets", "Loose", "Loose.kap")
        File.WriteAllText(Bad, "")
        Dim Evrevo As New CEvrevo
        Dim Box As Carbon.MessageBox = RunAndCloseDialog(Of Carbon.MessageBox)(Sub() Evrevo.OpenWidget(Bad))
        Assert.Equal("Load Widget Error", Box.Text)
        Assert.Null(OpenWidgetDict("Loose"))
    End Sub

    <Fact>
    Public Sub TimerRunsItsProcedure()
        ' OnLoad starts a 50 ms timer named Tick. Tick stops its own timer first so it runs once,
        ' then sets Left to 7 as the marker the test polls for.
        WriteTestWidget("Ticker", "Module WidgetScript" & vbCrLf & _
            "Sub OnLoad()" & vbCrLf & "Widget.AddTimer(""Tick"", 50, True)" & vbCrLf & "End Sub" & vbCrLf & _
            "Sub Tick()" & vbCrLf & "Widget.StopTimer(""Tick"")" & vbCrLf & "Widget.Left = 7" & vbCrLf & "End Sub" & vbCrLf & _
            "End Module")
        Dim Widget As frmWidget = OpenTestWidget("Ticker")
        Assert.True(WaitFor(Function() Widget.Left = 7, 10))
        ' Close is marshalled to the widget's thread, and closing must also remove the widget from
        ' OpenWidgetDict, which is polled next.
        Widget.Invoke(New MethodInvoker(AddressOf Widget.Close))
        Assert.True(WaitFor(Function() OpenWidgetDict("Ticker") Is Nothing))
    End Sub

    <Fact>
    Public Sub ToolTipSetTwiceRemovedAndSetAgainThenWidgetCloses()
        ' The tooltip is set twice, removed and set again. Left = 11 comes last, so reaching it
        ' shows that all four tooltip calls ran without error.
        WriteTestWidget("Tips", "Module WidgetScript" & vbCrLf & "Sub OnLoad()" & vbCrLf & _
            "Widget.SetToolTip(""a"")" & vbCrLf & "Widget.SetToolTip(""b"")" & vbCrLf & "Widget.RemoveToolTip()" & vbCrLf & _
            "Widget.SetToolTip(""c"")" & vbCrLf & "Widget.Left = 11" & vbCrLf & "End Sub" & vbCrLf & "End Module")
        Dim Widget As frmWidget = OpenTestWidget("Tips")
        Assert.True(WaitFor(Function() Widget.Left = 11, 10))
        ' Closing takes the last tooltip away too.
        Widget.Invoke(New MethodInvoker(AddressOf Widget.Close))
        Assert.True(WaitFor(Function() OpenWidgetDict("Tips") Is Nothing, 10))
    End Sub

    <Fact>
    Public Sub PositionSetInOnLoadStands()
        WriteTestWidget("Placed", "Module WidgetScript" & vbCrLf & "Sub OnLoad()" & vbCrLf & _
            "Widget.Left = 100" & vbCrLf & "Widget.Top = 200" & vbCrLf & "End Sub" & vbCrLf & "End Module")
        Dim Widget As frmWidget = OpenTestWidget("Placed")
        ' The location is checked as soon as OpenTestWidget returns, with no wait, so the position
        ' set in OnLoad must already hold and must not be overwritten by later placement.
        Assert.Equal(New Point(100, 200), Widget.Location)
        Widget.Invoke(New MethodInvoker(AddressOf Widget.Close))
    End Sub

    <Fact>
    Public Sub ScriptHidesAnotherWidgetByName()
        Dim Other As frmWidget = OpenTestWidget("Example")
        WriteTestWidget("Hider", "Module WidgetScript" & vbCrLf & "Sub OnLoad()" & vbCrLf & _
            "Evrevo.WindowLevel(""Example"", 3)" & vbCrLf & "Widget.Left = 9" & vbCrLf & "End Sub" & vbCrLf & "End Module")
        Dim Widget As frmWidget = OpenTestWidget("Hider")
        Assert.True(WaitFor(Function() Widget.Left = 9, 10))
        Assert.False(Other.Visible)
        Dim Evrevo As New CEvrevo
        Evrevo.WindowLevel("Example", 1)
        Assert.True(Other.Visible)
        Widget.Invoke(New MethodInvoker(AddressOf Widget.Close))
    End Sub

    <Fact>
    Public Sub ScriptSettingsCallsOnMissingAttributeOrNodeGiveEmptyOrFalse()
        ' Every added term must be zero. Both attribute calls on the missing attribute "none" must
        ' return empty strings (Len 0). CreateNode under the missing widgetroot/none and
        ' DeleteNode on that path must both return False. So Left = 20 + 0 + 0 + 0 + 0 = 20, and
        ' any non-empty or True result pushes it past 20 and fails the wait.
        WriteTestWidget("Missing", "Module WidgetScript" & vbCrLf & "Sub OnLoad()" & vbCrLf & _
            "Widget.Left = 20 + Len(Settings.GetSettingAttribute(""widgetroot/kapinfo/name"", ""none"")) + " & _
            "Len(Settings.SetAttributeValue(""widgetroot/kapinfo/name"", ""none"", ""x"")) + " & _
            "If(Settings.CreateNode(""a"", ""widgetroot/none""), 1, 0) + If(Settings.DeleteNode(""widgetroot/none""), 1, 0)" & vbCrLf & _
            "End Sub" & vbCrLf & "End Module")
        Dim Widget As frmWidget = OpenTestWidget("Missing")
        Assert.True(WaitFor(Function() Widget.Left = 20, 10))
        Widget.Invoke(New MethodInvoker(AddressOf Widget.Close))
        Assert.True(WaitFor(Function() OpenWidgetDict("Missing") Is Nothing, 10))
    End Sub

    <Fact>
    Public Sub ScriptErrorAlertsInsteadOfWindow()
        ' "Dim x As = 1" does not compile. OpenWidget must then raise a CAlert with the widget
        ' error text, leave no OpenWidgetDict entry and write no startup node containing Broken.
        WriteTestWidget("Broken", "Module WidgetScript" & vbCrLf & "Sub OnLoad()" & vbCrLf & "Dim x As = 1" & vbCrLf & "End Sub" & vbCrLf & "End Module")
        Dim Evrevo As New CEvrevo
        Dim Alert As CAlert = RunAndCloseDialog(Of CAlert)(Sub() Evrevo.OpenWidget(Path.Combine(TestFolder, "widgets", "Broken.widget", "Broken.kap")))
        Assert.Equal(Language.alertsWidgetError, Alert.Text)
        Assert.True(WaitFor(Function() OpenWidgetDict("Broken") Is Nothing))
        Assert.Null(AppSettings.SelectNode("evrevo/startup/widget[contains(.,'Broken')]"))
    End Sub

    ' A script's Graphics (CGraphics on its bitmap) and Settings (CSettings on its config).

    <Fact>
    Public Sub GraphicsClearRectClearsTheArea()
        ' ClearRect makes the 10 by 10 area starting at (10,10) fully transparent. Pixel (15,15)
        ' inside it has alpha 0, while (5,5) outside keeps the white fill's alpha of 255.
        Dim Bmp As New Bitmap(40, 30)
        Dim Graphics As New CGraphics(Bmp)
        Graphics.oGraphics.Clear(Color.White)
        Graphics.ClearRect(10, 10, 10, 10)
        Assert.Equal(0, CInt(Bmp.GetPixel(15, 15).A))
        Assert.Equal(255, CInt(Bmp.GetPixel(5, 5).A))
    End Sub

    <Fact>
    Public Sub GraphicsShadowedTextWithHaloIsDrawn()
        Dim Bmp As New Bitmap(120, 30)
        Dim Graphics As New CGraphics(Bmp)
        Graphics.StringShadow = True
        Graphics.StringHalo = True
        ' The bitmap starts fully transparent. The check below walks all 3600 pixels row by row (x
        ' = i Mod 120, y = i \ 120) for one with alpha above 200.
        Graphics.DrawString("WWW", 0, 0)
        ' the shadow is at most 120 opaque, the black text itself fully
        Assert.Contains(Enumerable.Range(0, 120 * 30), Function(i) Bmp.GetPixel(i Mod 120, i \ 120).A > 200)
    End Sub

    <Fact>
    Public Sub GraphicsEndRotateEndsRotationAfterShadowedText()
        Dim Graphics As New CGraphics(New Bitmap(50, 50))
        ' This rotates 90 degrees about (25,25). The shadowed DrawString in between must leave no
        ' transform of its own behind, so that EndRotate restores the identity matrix.
        Graphics.BeginRotate(90, 25, 25)
        Graphics.StringShadow = True
        Graphics.DrawString("a", 0, 0)
        Graphics.EndRotate()
        Assert.True(Graphics.oGraphics.Transform.IsIdentity)
    End Sub

    <Fact>
    Public Sub GraphicsLoadImageReadsAFileOpenElsewhere()
        Dim Png As String = Path.Combine(Path.GetTempPath(), "evrevo-" & Guid.NewGuid.ToString("N") & ".png")
        Dim Bmp As New Bitmap(4, 3)
        Bmp.Save(Png, Imaging.ImageFormat.Png)
        ' The stream, opened with FileShare.Read, keeps the file held open by another reader.
        ' LoadImage must still open it and report the saved width of 4.
        Using Holder As New FileStream(Png, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.Equal(4, New CGraphics(New Bitmap(1, 1)).LoadImage(Png).Width)
        End Using
        File.Delete(Png)
    End Sub

    <Fact>
    Public Sub GraphicsLoadWebImageManyTimes()
        ' Port 0 lets the system choose a free port. The port is read, then released so that
        ' HttpListener can bind the same number.
        Dim Free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Free.Start()
        Dim Url As String = "http://127.0.0.1:" & CType(Free.LocalEndpoint, Net.IPEndPoint).Port & "/"
        Free.Stop()
        Dim Png As New MemoryStream
        Dim Bmp As New Bitmap(4, 3)
        Bmp.Save(Png, Imaging.ImageFormat.Png)
        Dim Server As New Net.HttpListener
        Server.Prefixes.Add(Url)
        Server.Start()
        ' The server answers every request with the same 4 by 3 PNG until Server.Close makes
        ' GetContext throw. The empty Catch turns that into the end of the thread.
        Dim Serve As New Threading.Thread(Sub()
                                              Try
                                                  Do
                                                      Dim Context As Net.HttpListenerContext = Server.GetContext()
                                                      Context.Response.ContentLength64 = Png.Length
                                                      Context.Response.OutputStream.Write(Png.ToArray(), 0, CInt(Png.Length))
                                                      Context.Response.Close()
                                                  Loop
                                              Catch ex As Exception
                                              End Try
                                          End Sub)
        Serve.IsBackground = True
        Serve.Start()
        ' more than the two connections a host gets at once
        Dim Loaded As Integer = 0
        ' The four loads run one after another on a background thread, so Join can bound them to
        ' 20000 ms. A load that leaves its connection open would block later ones and fail the
        ' Join.
        Dim Client As New Threading.Thread(Sub()
                                               For i As Integer = 1 To 4
                                                   If New CGraphics(New Bitmap(1, 1)).LoadWebImage(Url & "a.png") IsNot Nothing Then Loaded += 1
                                               Next
                                           End Sub)
        Client.IsBackground = True
        Client.Start()
        Assert.True(Client.Join(20000), "the loads end")
        ' Loaded is written only by the client thread and is read here only after Join has
        ' returned True.
        Assert.Equal(4, Loaded)
        Server.Close()
    End Sub

    ''' <summary>
    ''' Each call writes a new uniquely named temp config holding just widgetroot/kapinfo/name =
    ''' Test, so tests using it share no state.
    ''' </summary>
    Private Function TestConfig() As CSettings
        Dim Config As String = Path.Combine(Path.GetTempPath(), "evrevo-" & Guid.NewGuid.ToString("N") & ".config")
        File.WriteAllText(Config, "<widgetroot><kapinfo><name>Test</name></kapinfo></widgetroot>")
        Return New CSettings(Config)
    End Function

    <Fact>
    Public Sub SettingsNodeExistsCreatesOnlyWhenAsked()
        Dim Settings As CSettings = TestConfig()
        ' NodeExists must return False for a missing node, both with False and with the default
        ' second argument.
        Assert.False(Settings.NodeExists("widgetroot/missing", False))
        Assert.False(Settings.NodeExists("widgetroot/missing"))
    End Sub

    <Fact>
    Public Sub SettingsNodeExistsCreatesANodeNamedLikeTheStartOfItsParent()
        Dim Settings As CSettings = TestConfig()
        ' The name "kap" begins the same way as its parent "kapinfo". NodeExists still reports the
        ' node as missing (False) while creating it with the value v, and GetSettingNode then
        ' reads that value back.
        Assert.False(Settings.NodeExists("widgetroot/kapinfo/kap", True, "v"))
        Assert.Equal("v", Settings.GetSettingNode("widgetroot/kapinfo/kap"))
    End Sub

End Class
