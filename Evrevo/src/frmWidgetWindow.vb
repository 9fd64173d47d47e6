''' <summary>
''' Widget Window: the window level, transparency, lock position and click-through of one widget.
''' OK applies them through CEvrevo, as a script would.
''' </summary>
Public Class frmWidgetWindow
    Inherits Carbon.DialogBase

    Private _Widget As frmWidget
    Private _Levels() As RadioButton

    Public Sub New(ByVal Widget As frmWidget)
        MyBase.New()
        InitializeComponent()

        _Widget = Widget
        HeaderStartColor = "#4897CF"
        HeaderEndColor = "#D7E8F4"
        ShowShadow = modMain.ShowShadow()
        PaintCustom = True
        ' Keeps this dialog above other windows while Settings.ForeplayActive is set.
        If Settings.ForeplayActive Then Me.TopMost = True

        Me.Text = Language.wwDialogTitle
        grpLevel.Text = Language.wwWindowLevel
        lblLevel.Text = Language.wwLevelLabel
        radTop.Text = Language.wwAlwaysOnTop
        radRegular.Text = Language.wwRegularLevel
        radBottom.Text = Language.wwSendToBack
        radHide.Text = Language.wwHide
        grpTrans.Text = Language.wwTransparency
        lblTrans.Text = Language.wwTransLabel
        lblPercent.Text = Language.wwPercent
        chkLock.Text = Language.wwLockPosition
        chkClickThru.Text = Language.wwClickThrough
        cmdOk.Text = Language.wwOk
        cmdCancel.Text = Language.wwCancel

        ' The radio buttons stand in the order of the LEVEL_ values.
        _Levels = New RadioButton() {radTop, radRegular, radBottom, radHide}
        ' SavedWindowLevel is used directly as the array index, so it must lie in 0 to 3: for
        ' example 2 checks radBottom, and any other value throws IndexOutOfRangeException.
        _Levels(_Widget.SavedWindowLevel).Checked = True
        ' Turns the widget's alpha (0 to 255) into a percent of transparency: 255 gives 0, and 128
        ' gives 100 - 50.2 = 49.8, which CInt rounds to 50.
        numTrans.Value = CInt(100 - _Widget.WidgetTransLevel / 255 * 100)
        chkLock.Checked = _Widget.LockPosition
        chkClickThru.Checked = _Widget.ClickThrough
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
        Dim Evrevo As New CEvrevo
        Evrevo.WindowLevel(_Widget.WidgetName, Array.FindIndex(_Levels, Function(r) r.Checked))
        ' Inverts the constructor's conversion: 50 gives 255 - 127.5, which CInt rounds to even as
        ' 128, so an alpha of 128 comes back unchanged when OK is pressed without edits.
        Evrevo.SetTransparency(_Widget.WidgetName, CInt(255 - numTrans.Value / 100 * 255))
        Evrevo.LockPosition(_Widget.WidgetName, chkLock.Checked)
        Evrevo.EnableClickThru(_Widget.WidgetName, chkClickThru.Checked)
        _Widget.ClickThrough = chkClickThru.Checked
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
