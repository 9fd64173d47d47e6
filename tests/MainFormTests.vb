Imports Evrevo

''' <summary>
''' The main form's hotkeys and Foreplay, with real key presses and clicks on the test display.
''' </summary>
Public Class MainFormTests

    Private Sub XDoTool(ByVal Arguments As String)
        ' Runs xdotool with the given arguments, which sends real input on the test display, and
        ' waits for it to exit before the test polls.
        Diagnostics.Process.Start("xdotool", Arguments).WaitForExit()
    End Sub

    Private Function ScreenColor(ByVal x As Integer, ByVal y As Integer) As Integer
        Using Shot As New Bitmap(1, 1)
            Using g As Graphics = Graphics.FromImage(Shot)
                ' Copies the single screen pixel at x,y into the 1×1 bitmap; its colour is
                ' returned as ARGB so it can be compared with Color.Red.ToArgb.
                g.CopyFromScreen(x, y, 0, 0, Shot.Size)
            End Using
            Return Shot.GetPixel(0, 0).ToArgb
        End Using
    End Function

    <Fact>
    Public Sub ForeplayKeyShowsItAndItsClickEndsIt()
        StartProgram()
        ' A red background is what makes the point 5,5 turn Color.Red while Foreplay is up, and
        ' the colour waits below look for that.
        Settings.ForeplayBgColor = True
        Settings.ForeplayColor = "#FF0000"
        XDoTool("key " & Settings.ForeplayKey)
        Assert.True(WaitFor(Function() Settings.ForeplayActive, 10))
        Assert.True(WaitFor(Function() ScreenColor(5, 5) = Color.Red.ToArgb, 10), "the overlay shows in its colour")

        ' frmForeplay tells the main form on a mouse release.
        XDoTool("mousemove 5 5 click 1")
        ' ForeplayActive must clear and the red must leave the screen, and each wait allows up to
        ' 10 seconds.
        Assert.True(WaitFor(Function() Not Settings.ForeplayActive, 10))
        Assert.True(WaitFor(Function() ScreenColor(5, 5) <> Color.Red.ToArgb, 10), "the overlay is gone")
    End Sub

    <Fact>
    Public Sub ForeplayShowsWithItsLogoReadOnly()
        StartProgram()
        Settings.ForeplayBgColor = True
        Settings.ForeplayColor = "#FF0000"
        Settings.ForeplayUseLogo = True
        ' Held open for reading only, as a file that may not be written to.
        Using Logo As New IO.FileStream(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "resources", "foreplay.logo.png"), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            XDoTool("key " & Settings.ForeplayKey)
            Assert.True(WaitFor(Function() ScreenColor(5, 5) = Color.Red.ToArgb, 10), "the overlay shows")
            XDoTool("mousemove 5 5 click 1")
            Assert.True(WaitFor(Function() Not Settings.ForeplayActive, 10))
        End Using
    End Sub

    <Fact>
    Public Sub ForeplayDisposesBeforeShowAndTwice()
        ' Dispose is called before any Show and then called again; the test passes if neither call
        ' throws.
        Dim Overlay As New frmForeplay
        Overlay.Dispose()
        Overlay.Dispose()
    End Sub

End Class
