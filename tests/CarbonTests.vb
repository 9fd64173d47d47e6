Imports System.Reflection
Imports Carbon

''' <summary>
''' Carbon's colour conversion, the colour dialog's bar and the MessageBox styles (issue 11).
''' </summary>
Public Class CarbonTests

    <Fact>
    Public Sub ColorConverterRoundTripsHsvAndRgb()
        ' Pure green is hue 120 degrees, 85 on Carbon's 0..255 scale.
        Assert.Equal("(85, 255, 255)", ColorConverter.RGBtoHSV(New ColorConverter.RGB(0, 255, 0)).ToString())
        For Each c As Color In {Color.FromArgb(0, 255, 0), Color.FromArgb(255, 0, 255), Color.FromArgb(128, 128, 128), Color.FromArgb(30, 144, 255)}
            Dim back As Color = ColorConverter.HSVtoColor(ColorConverter.RGBtoHSV(New ColorConverter.RGB(c.R, c.G, c.B)))
            ' Hue is kept in 256 steps, so a mixed colour may come back a step or two off.
            Assert.InRange(Math.Abs(CInt(back.R) - c.R) + Math.Abs(CInt(back.G) - c.G) + Math.Abs(CInt(back.B) - c.B), 0, 3)
        Next
    End Sub

    <Fact>
    Public Sub PickOnColorBarSetsDialogColor()
        Using dlg As New CarbonColorDialog()
            dlg.Color = Color.FromArgb(30, 144, 255)
            dlg.Show()
            Application.DoEvents()
            Dim bar As ColorBar = CType(dlg.Controls.Find("cbColor", True)(0), ColorBar)
            ' A drag with the left button held picks the pixel under the pointer.
            GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, {New MouseEventArgs(MouseButtons.Left, 0, 50, 8, 0)})

            ' The dialog's bar shows what ColorBar draws, and the pick takes that pixel.
            Using drawn As New ColorBar()
                Assert.Equal(CType(drawn.Image, Bitmap).GetPixel(50, 8).ToArgb(), dlg.Color.ToArgb())
            End Using
            Assert.NotEqual(Cursors.Default, bar.Cursor)

            ' The fields follow ColorConverter's HSV of the picked colour, to the sliders' 1 % steps.
            Dim hsv As ColorConverter.HSV = ColorConverter.RGBtoHSV(New ColorConverter.RGB(dlg.Color.R, dlg.Color.G, dlg.Color.B))
            Assert.InRange(CInt(dlg.Controls.Find("HText", True)(0).Text), hsv.Hue * 360 \ 255 - 4, hsv.Hue * 360 \ 255 + 4)
            Assert.InRange(CInt(dlg.Controls.Find("SText", True)(0).Text), hsv.Saturation * 100 \ 255 - 1, hsv.Saturation * 100 \ 255 + 1)
            Assert.InRange(CInt(dlg.Controls.Find("LText", True)(0).Text), hsv.Value * 100 \ 255 - 1, hsv.Value * 100 \ 255 + 1)
        End Using
    End Sub

    <Fact>
    Public Sub MessageBoxShowsButtonsPerStyleAndReturnsResult()
        Dim cases As New List(Of Object()) From {
            New Object() {DialogBase.MessageStyle.Ok, "cmdOK", DialogResult.OK},
            New Object() {DialogBase.MessageStyle.Critical, "cmdOK", DialogResult.OK},
            New Object() {DialogBase.MessageStyle.OkCancel, "cmdOK cmdCancel", DialogResult.Cancel},
            New Object() {DialogBase.MessageStyle.YesNo, "cmdYes cmdNo", DialogResult.No},
            New Object() {DialogBase.MessageStyle.YesNoCancel, "cmdYes cmdNo cmdCancel", DialogResult.Yes}}
        Dim names() As String = {"cmdYes", "cmdNo", "cmdOK", "cmdCancel"}
        For Each c As Object() In cases
            Using box As New Carbon.MessageBox(CType(c(0), DialogBase.MessageStyle), "Line one" & vbCrLf & "Line two", "Title", "Details")
                box.Show()
                Application.DoEvents()
                ' The style's buttons, side by side from the right edge, before and after More
                ' shows the details and grows the dialog.
                Dim height As Integer = box.Height
                For Each more As Boolean In {False, True}
                    If more Then CType(box.Controls("cmdMore"), Button).PerformClick()
                    Dim row As List(Of Control) = (From n In names Where box.Controls(n).Visible Select box.Controls(n)).ToList()
                    Assert.Equal(String.Join(" ", From n In names Where CStr(c(1)).Contains(n)), String.Join(" ", From b In row Select b.Name))
                    For i As Integer = 0 To row.Count - 1
                        Assert.Equal(box.ClientSize.Width - 10 - (row.Count - 1 - i) * 69, row(i).Right)
                    Next
                Next
                Assert.True(box.Controls("txtMore").Visible)
                Assert.True(box.Height > height)

                CType(box.Controls(If(CType(c(2), DialogResult) = DialogResult.Yes, "cmdYes", CStr(c(1)).Split(" "c).Last())), Button).PerformClick()
                Assert.Equal(CType(c(2), DialogResult), box.DialogResult)
            End Using
        Next

        ' The dialog is sized to its message.
        Using one As New Carbon.MessageBox(DialogBase.MessageStyle.Ok, "One", "Title", ""), four As New Carbon.MessageBox(DialogBase.MessageStyle.Ok, "1" & vbCrLf & "2" & vbCrLf & "3" & vbCrLf & "4", "Title", "")
            Assert.True(four.Height > one.Height)
        End Using
    End Sub

    <Fact>
    Public Sub SliderReportsFractionWhenXIsSet()
        Using slider As New CarbonSlider()
            slider.Width = 109
            Dim reported As Single = -1
            AddHandler slider.ValueChanged, Sub(v As Single) reported = v
            ' The tip at 54 puts the arrow at 50 of the 100 usable pixels.
            slider.X = 54
            Assert.Equal(0.5F, reported)
        End Using
    End Sub

    <Fact>
    Public Sub DialogsRunTheirPaintHandlers()
        For Each custom As Boolean In {False, True}
            Using plain As New DialogBase(), box As New Carbon.MessageBox(DialogBase.MessageStyle.Ok, "Message", "Title", "")
                plain.PaintCustom = custom
                For Each dlg As Form In {plain, box}
                    Dim painted As Boolean = False
                    AddHandler dlg.Paint, Sub(sender As Object, e As PaintEventArgs) painted = True
                    dlg.Show()
                    dlg.Refresh()
                    Assert.True(painted, dlg.GetType().Name & " with PaintCustom " & custom)
                Next
            End Using
        Next
    End Sub

End Class
