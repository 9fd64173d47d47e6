Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' frmKapConf, the older settings screen, on a temp copy of the shipped settings.
''' </summary>
Public Class KapConfTests
    Implements IDisposable

    ''' <summary>
    ''' GetTempFileName creates the empty file at once; the constructor fills it and Dispose deletes
    ''' it. TestMain makes a new instance for every test, so each test starts from a fresh copy.
    ''' </summary>
    Private ReadOnly tmpFile As String = Path.GetTempFileName()
    Private ReadOnly form As New Evrevo.frmKapConf

    Public Sub New()
        Dim xml As String = IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "settings.xml"))
        ' Each Replace takes effect only where the shipped file holds exactly that text.
        ' LoadsNodesIntoControls reads the new values back: onalldesks 1 ticks chkVirtualDesks,
        ' snapdistance 25 fills txtSnap, and position 2 selects index 2.
        xml = xml.Replace("<onalldesks>0<", "<onalldesks>1<").Replace("<snapdistance>10<", "<snapdistance>25<").Replace("<position>0<", "<position>2<")
        IO.File.WriteAllText(tmpFile, xml)
        Evrevo.modMain.LoadSettings(tmpFile)
        ' The settings must be loaded before the form gets them, so that the form works on the
        ' altered copy.
        form.oSettings = Evrevo.modMain.AppSettings
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        IO.File.Delete(tmpFile)
        ' The program started for the other tests gets its settings back.
        If TestFolder IsNot Nothing Then Evrevo.modMain.LoadSettings(Path.Combine(TestFolder, "settings.xml"))
    End Sub

    Private Function Find(ByVal name As String) As Control
        ' Searches nested controls too and takes the first match; a name that is not found fails
        ' the test on the empty array's index.
        Return form.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub LoadsNodesIntoControls()
        Assert.True(CType(Find("chkVirtualDesks"), CheckBox).Checked)
        Assert.False(CType(Find("chkSnap"), CheckBox).Checked)
        Assert.Equal("25", Find("txtSnap").Text)
        Assert.Equal("#000000", Find("txtAboutFontColor").Text)
        Assert.Equal("12", Find("txtAboutTitleSize").Text)
        Assert.Equal(2, CType(Find("cmbAlertPosition"), ComboBox).SelectedIndex)
        Assert.Equal("10", Find("txtEffectInt").Text)
    End Sub

    <Fact>
    Public Sub OkWritesNodesAndSettings()
        ' Ticking chkWinStartup must put the program's path under this HKEY_LOCAL_MACHINE key. The
        ' Finally removes the value again, passing False so that a value that was never written
        ' does not throw.
        Const runKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
        Try
            CType(Find("chkSnap"), CheckBox).Checked = True
            CType(Find("chkWinStartup"), CheckBox).Checked = True
            Find("txtSnap").Text = "15"
            Find("txtAboutTextSize").Text = "9"
            CType(Find("cmbAlertEffect"), ComboBox).SelectedIndex = 2
            Find("txtEffectInt").Text = "20"
            Find("txtEffectInc").Text = "5"
            ' OK must write the temp file and also update modMain's live settings; both are
            ' checked below.
            CType(Find("cmdOk"), Button).PerformClick()

            ' Reopened, the dialog shows the new interval and increment, and its OK keeps them.
            Using second As New Evrevo.frmKapConf
                second.oSettings = Evrevo.modMain.AppSettings
                second.Show()
                Assert.Equal("20", second.Controls.Find("txtEffectInt", True)(0).Text)
                Assert.Equal("5", second.Controls.Find("txtEffectInc", True)(0).Text)
                CType(second.Controls.Find("cmdOk", True)(0), Button).PerformClick()
            End Using

            ' A new CSettings is read straight from the temp file, so these checks see what
            ' reached the disk.
            Dim saved As New Evrevo.CSettings(tmpFile)
            Assert.Equal("1", saved.GetSettingNode("evrevo/global/widgets/snaptoscreen"))
            Assert.Equal("15", saved.GetSettingNode("evrevo/global/widgets/snapdistance"))
            Assert.Equal("9", saved.GetSettingNode("evrevo/global/aboutboxen/aboutsize"))
            Assert.Equal("2", saved.GetSettingNode("evrevo/global/alerts/effect"))
            Assert.Equal("20", saved.GetSettingNode("evrevo/global/alerts/interval"))
            Assert.Equal("5", saved.GetSettingNode("evrevo/global/alerts/increment"))
            Assert.Equal("1", saved.GetSettingNode("evrevo/global/winstartup"))
            Assert.True(Evrevo.modMain.Settings.SnapToScreenEdges)
            Assert.Equal(15, Evrevo.modMain.Settings.SnapToScreenDistance)
            Assert.True(Evrevo.modMain.Settings.StartOnStartup)
            Assert.Equal(9, Evrevo.modMain.AboutFontSize)
            Assert.Equal(2, Evrevo.modMain.mbEffect)
            Assert.Equal(Application.ExecutablePath, Registry.LocalMachine.OpenSubKey(runKey).GetValue("Evrevo"))
        Finally
            Registry.LocalMachine.CreateSubKey(runKey).DeleteValue("Evrevo", False)
        End Try
    End Sub

    <Fact>
    Public Sub OkWithNumberBoxesClearedSavesZero()
        For Each name As String In New String() {"txtSnap", "txtAboutTextSize", "txtEffectInt"}
            Find(name).Text = ""
        Next
        CType(Find("cmdOk"), Button).PerformClick()
        ' OK still closes the form with the number boxes empty, and each empty box is saved as 0.
        Assert.False(form.Visible)
        Dim saved As New Evrevo.CSettings(tmpFile)
        Assert.Equal("0", saved.GetSettingNode("evrevo/global/widgets/snapdistance"))
        Assert.Equal("0", saved.GetSettingNode("evrevo/global/aboutboxen/aboutsize"))
        Assert.Equal("0", saved.GetSettingNode("evrevo/global/alerts/interval"))
        Assert.Equal(0, Evrevo.modMain.Settings.SnapToScreenDistance)
    End Sub

    <Fact>
    Public Sub BarItemReplacedThroughIndexerCanBeSelected()
        Dim bar As Evrevo.ButtonListBar = CType(Find("barMain"), Evrevo.ButtonListBar)
        ' The item is replaced through the indexer, not added. The new item must still share the
        ' bar's single selection, so selecting it clears item 0.
        bar.Items(1) = New Evrevo.ButtonListBarItem("Misc", "", "", True)
        bar.Items(1).Selected = True
        Assert.True(bar.Items(1).Selected)
        Assert.False(bar.Items(0).Selected)
    End Sub

    <Fact>
    Public Sub BarItemClickSwitchesPanel()
        Dim bar As Evrevo.ButtonListBar = CType(Find("barMain"), Evrevo.ButtonListBar)
        ' The second button, Dialogs, lies between one and two button heights down.
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, 30, 100, 0)
        For Each name As String In New String() {"OnMouseDown", "OnMouseUp"}
            ' OnMouseDown and OnMouseUp are protected on Control, so they are called by
            ' reflection, down before up as a real click raises them. Invoke reaches the bar's own
            ' overrides.
            GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, New Object() {e})
        Next
        Assert.True(bar.Items(1).Selected)
        Assert.False(bar.Items(0).Selected)
        ' Selecting Dialogs must also swap which panel is shown.
        Assert.True(Find("pnlDialogs").Visible)
        Assert.False(Find("pnlGeneral").Visible)
    End Sub

End Class
