Imports System.Reflection
Imports Evrevo

''' <summary>
''' EvrevoControls from a widget's script: the shipped Controls widget, with a CControls text box (txtName) and
''' KapControls' white label "Hello!" at 8,52 and button at 140,50 (52x22); and KapControls and
''' CControls' form on their own.
''' </summary>
Public Class ControlsTests

    ' Opened once for the three tests: Mono keeps one caret for all threads, and a widget closing
    ' while another thread paints can race on it.
    Private ReadOnly _Widget As frmWidget = OpenTestWidget("Controls")

    ''' <summary>
    ''' A left click at x,y as the control's window gets it: button down and up through its WndProc.
    ''' </summary>
    Private Sub Click(ByVal Target As Control, ByVal x As Integer, ByVal y As Integer)
        ' WndProc is protected on Control, hence the reflection; invoking this MethodInfo still
        ' dispatches to the target's own override.
        Dim WndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Runs on the thread that owns the control and returns only after both messages are
        ' handled, so callers can assert right away.
        Target.Invoke(Sub()
                          For Each Msg As Integer In {&H201, &H202}
                              ' wParam 1 marks the left button as held. lParam packs y into the
                              ' high word and x into the low word, so 5,5 gives 5 << 16 Or 5 =
                              ' 327685.
                              WndProc.Invoke(Target, New Object() {Message.Create(Target.Handle, Msg, New IntPtr(1), New IntPtr(y << 16 Or x))})
                          Next
                      End Sub)
    End Sub

    Private ReadOnly Property NameBox() As Control
        Get
            ' The widget's first owned form, which is the CControls form holding txtName that the
            ' Controls widget shows.
            Return _Widget.OwnedForms(0).Controls("txtName")
        End Get
    End Property

    <Fact>
    Public Sub ClickOnCControlsTextBoxRunsScriptOnClick()
        Assert.Equal("Your name", NameBox.Text)
        ' The script's OnClick answers a click on the box by clearing it, so the text goes from
        ' its default to empty.
        Click(NameBox, 5, 5)
        Assert.Equal("", NameBox.Text)
    End Sub

    <Fact>
    Public Sub ScriptAddsEveryControlTypeAndCheckBoxClickReachesIt()
        ' Adds controls of types 0 to 4, named c0 to c4 and stacked 20 pixels apart. It also hooks
        ' c4's click to move the widget.
        WriteTestWidget("AllTypes", "Module WidgetScript" & vbCrLf & "Sub OnLoad()" & vbCrLf & _
            "For i As Integer = 0 To 4" & vbCrLf & "Controls.AddControl(i, ""c"" & i).Top = i * 20" & vbCrLf & "Next" & vbCrLf & _
            "Controls.Show()" & vbCrLf & "End Sub" & vbCrLf & _
            "Sub c4_OnClick()" & vbCrLf & "Widget.Left = 44" & vbCrLf & "End Sub" & vbCrLf & "End Module")
        Dim Widget As frmWidget = OpenTestWidget("AllTypes")
        Dim Form As Form = Widget.OwnedForms(0)
        ' The image is kept off the form.
        Assert.Equal({"c0", "c1", "c3", "c4"}, Form.Controls.Cast(Of Control).Select(Function(c) c.Name).ToArray)
        Assert.IsType(Of CheckBox)(Form.Controls("c4"))
        ' c4 is a CheckBox, and its click must reach the script's c4_OnClick, which sets Left to
        ' 44.
        Click(Form.Controls("c4"), 5, 5)
        Assert.True(WaitFor(Function() Widget.Left = 44, 10))
        Widget.Invoke(New MethodInvoker(AddressOf Widget.Close))
    End Sub

    <Fact>
    Public Sub KapControlsLabelIsPaintedIntoWidget()
        Dim Shot As New Bitmap(_Widget.Width, _Widget.Height)
        _Widget.Invoke(Sub() _Widget.DrawToBitmap(Shot, New Rectangle(0, 0, Shot.Width, Shot.Height)))
        Dim White As Integer = 0
        ' The area x 8 to 60, y 52 to 70 covers the start of the white label at 8,52. It is 53 by
        ' 19, or 1007 pixels, and more than 20 of them must have a brightness above 0.8.
        For x As Integer = 8 To 60
            For y As Integer = 52 To 70
                If Shot.GetPixel(x, y).GetBrightness > 0.8 Then White += 1
            Next
        Next
        Assert.True(White > 20, White & " white pixels of the label's text")
    End Sub

    <Fact>
    Public Sub KapControlsButtonClickReachesScript()
        _Widget.Invoke(Sub() NameBox.Text = "Ada")
        ' 10,60 lies on the label, left of the button's 140 to 192 span, so the text must stay.
        Click(_Widget, 10, 60)
        Assert.Equal("Ada", NameBox.Text)
        ' 160,60 lies inside the button, which spans 140 to 192 across and 50 to 72 down, so the
        ' script clears the box.
        Click(_Widget, 160, 60)
        Assert.Equal("", NameBox.Text)
    End Sub

    <Fact>
    Public Sub TextBoxScrollsToItsEndWhileAnotherWidgetRuns()
        OpenTestWidget("Example")
        Dim Box As TextBox = NameBox
        ' A scroll that waits for ever never ends the call; the time limit fails the test instead.
        Dim Scrolled As IAsyncResult = Box.BeginInvoke(Sub()
                                                           ' Eighty characters give the box text to scroll over
                                                           ' in both directions, and ten round trips from start
                                                           ' to end repeat the scroll.
                                                           Box.Text = New String("W"c, 80)
                                                           For i As Integer = 1 To 10
                                                               Box.SelectionStart = 0
                                                               Box.ScrollToCaret()
                                                               Box.SelectionStart = Box.TextLength
                                                               Box.ScrollToCaret()
                                                           Next
                                                       End Sub)
        Assert.True(Scrolled.AsyncWaitHandle.WaitOne(10000), "the text box scrolled")
        Box.EndInvoke(Scrolled)
    End Sub

    <Fact>
    Public Sub StyleSetOnInheritedFontLeavesTheFormsFontWhole()
        Dim Form As CControls = _Widget.OwnedForms(0)
        Form.Invoke(Sub()
                        ' Each style is set on a new control that starts with the inherited form
                        ' font, and then all four controls are removed again.
                        Form.AddControl(KControlType.TEXT, "txtBold").Bold = True
                        Form.AddControl(KControlType.TEXT, "txtItalic").Italic = True
                        Form.AddControl(KControlType.LABEL, "lblUnderline").Underline = True
                        Form.AddControl(KControlType.CHECKBOX, "chkStrikeOut").StrikeOut = True
                        For Each Name As String In {"txtBold", "txtItalic", "lblUnderline", "chkStrikeOut"}
                            Form.RemoveControl(Name)
                        Next
                    End Sub)
        ' The name box inherits the form's font: a disposed one has no height.
        Assert.True(NameBox.Font.GetHeight() > 0)
    End Sub

    <Fact>
    Public Sub EmptyBackColourOnTextBoxTakesTheFormsKeyColour()
        Dim Form As CControls = _Widget.OwnedForms(0)
        Form.Invoke(Sub()
                        ' An empty colour string is expected to map to the form's TransparencyKey.
                        ' The assert runs inside Invoke, and a failure there comes back to the
                        ' test thread.
                        Form.AddControl(KControlType.TEXT, "txtClear").BackColor = ""
                        Assert.Equal(Form.TransparencyKey, Form.Controls("txtClear").BackColor)
                        Form.RemoveControl("txtClear")
                    End Sub)
    End Sub

    <Fact>
    Public Sub FormMadeWithoutOwnerShows()
        ' Mono hands an exception of the form's Load or VisibleChanged to Application.ThreadException.
        Dim Thrown As Exception = Nothing
        ' Records the exception instead of letting it escape, and the handler is removed again
        ' before the assert.
        Dim Catcher As New Threading.ThreadExceptionEventHandler(Sub(o, e) Thrown = e.Exception)
        AddHandler Application.ThreadException, Catcher
        Using Form As New CControls
            Form.Show()
        End Using
        RemoveHandler Application.ThreadException, Catcher
        Assert.Null(Thrown)
    End Sub

    <Fact>
    Public Sub KapControlsImageHiddenOrUnreadableLeavesNothingDrawn()
        Dim Shot As New Bitmap(40, 40)
        ' TestFolder is already set, because the _Widget field's OpenTestWidget started the
        ' program before this body runs.
        Dim File As String = Path.Combine(TestFolder, "red.png")
        Using Red As New Bitmap(40, 40), g As Graphics = Graphics.FromImage(Red)
            g.Clear(Color.Red)
            Red.Save(File, Imaging.ImageFormat.Png)
        End Using
        Using Host As New Form
            ' The manager paints its controls into Shot rather than onto Host, so pixels can be
            ' read from it.
            Dim Manager As New KapControls.KControlManager(Host, Shot)
            Dim Pic As KapControls.Image = Manager.CreateControl("image", "imgPic")
            Pic.Width = 40 : Pic.Height = 40 : Pic.Source = File
            Manager.PaintControls()
            Assert.Equal(Color.Red.ToArgb, Shot.GetPixel(20, 20).ToArgb)
            Pic.Visible = False
            Manager.PaintControls()
            ' A zero ARGB value is fully transparent: once the image is hidden, the repaint leaves
            ' nothing where the red was.
            Assert.Equal(0, Shot.GetPixel(20, 20).ToArgb)
            ' Uncached, a file that isn't there is read at each paint.
            Pic.Visible = True : Pic.CacheImages = False : Pic.Source = File & ".gone"
            Manager.PaintControls()
            Assert.Equal(0, Shot.GetPixel(20, 20).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub KapControlsLabelKeepsBoldWhenItsFontIsNamed()
        Dim Shot As New Bitmap(100, 60)
        Dim Ink(1) As Integer
        Using Host As New Form
            Dim Manager As New KapControls.KControlManager(Host, Shot)
            For i As Integer = 0 To 1
                Dim Label As KapControls.Label = Manager.CreateControl("label", "lbl" & i)
                ' Label 0 fills rows 0 to 29 and label 1 fills rows 30 to 59, and both are bold
                ' with the same text.
                Label.Y = i * 30 : Label.Width = 100 : Label.Height = 30
                Label.Text = "Bold" : Label.Bold = True
                If i = 1 Then Label.FontName = Label.FontName
            Next
            Manager.PaintControls()
        End Using
        For x As Integer = 0 To 99
            For y As Integer = 0 To 59
                ' y \ 30 sends rows 0 to 29 to Ink(0) and rows 30 to 59 to Ink(1). The summed
                ' alpha stands for how much text was drawn, so equal totals mean the second label
                ' stayed bold.
                Ink(y \ 30) += Shot.GetPixel(x, y).A
            Next
        Next
        Assert.Equal(Ink(0), Ink(1))
    End Sub

    <Fact>
    Public Sub KapControlsCircleHitAreaHitsItsMiddleOnly()
        Dim Button As New KapControls.Button
        Button.Width = 20 : Button.Height = 20
        Button.HitAreaType = "Circle"
        ' With a circle of radius 10 inside the 20 by 20 box, 10,10 is its centre, while 1,1 lies
        ' about 12.7 from the centre and so falls outside.
        Assert.True(Button.HitTest(10, 10))
        Assert.False(Button.HitTest(1, 1))
    End Sub

    <Fact>
    Public Sub ConvolutionFiltersFilterWholeImageOfAnySize()
        For Each Size As Size In {New Size(8, 6), New Size(80, 60)}
            Dim Plain As New Bitmap(Size.Width, Size.Height)
            Using g As Graphics = Graphics.FromImage(Plain)
                g.Clear(Color.SteelBlue)
            End Using
            For Each Filtered As Bitmap In {KapControls.ConvolutionFilter.Smooth(Plain), KapControls.ConvolutionFilter.GaussianBlur(Plain)}
                Assert.Equal(Size, Filtered.Size)
                ' The pixel near the far corner, 6,4 or 78,58, shows that the filter covered the
                ' whole image and kept its size.
                Assert.Equal(Color.SteelBlue.ToArgb, Filtered.GetPixel(Size.Width - 2, Size.Height - 2).ToArgb)
            Next
        Next
    End Sub

End Class
