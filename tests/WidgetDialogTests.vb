Imports System.IO
Imports System.Reflection
Imports Evrevo

''' <summary>
''' The widget menu's dialogs on a widget opened through CEvrevo.OpenWidget: Widget Settings with one row of each type,
''' Widget Window, Clone and About, each driven on the widget's own thread through its menu handlers.
''' </summary>
Public Class WidgetDialogTests
    Implements IDisposable

    ''' <summary>
    ''' Eleven row types in all. ChangeSettings types text into the first six, while the rest each
    ''' need their own control. Values and Changed follow this order.
    ''' </summary>
    Private Shared ReadOnly Types() As String = {"text", "password", "textarea", "mltext", "file", "directory", "font", "color", "select", "checkbox", "list"}
    Private ReadOnly _Widgets As String
    Private ReadOnly _Config As String
    Private ReadOnly _Widget As frmWidget

    ' The script shows what it reads from its Settings on a settings change in the widget's Left.
    Private Const Script As String = "Module WidgetScript" & vbCrLf & "Sub OnSettingsChange()" & vbCrLf &
        "Widget.Left = 100 + Len(Settings.GetSettingNode(""widgetroot/text""))" & vbCrLf & "End Sub" & vbCrLf & "End Module"

    Public Sub New()
        WriteTestWidget("DialogTest", Script)
        _Widgets = Path.Combine(TestFolder, "widgets")
        _Config = Path.Combine(_Widgets, "DialogTest.widget", "DialogTest.config")
        ' Builds one widgetdialog row per type, with type, name and path all equal to it; for text
        ' that is <text><type>text</type><name>text</name><path>text</path></text>. The color row
        ' keeps its value in the attribute value, select gets two options, and list reads its item
        ' elements.
        Dim Rows As String = String.Concat(Types.Select(Function(t) "<" & t & "><type>" & t & "</type><name>" & t & "</name><path>" & t & "</path>" &
            If(t = "color", "<nodetype>attribute</nodetype><nodename>value</nodename>", "") &
            If(t = "select", "<option>one</option><option>two</option>", "") & If(t = "list", "<nodename>item</nodename>", "") & "</" & t & ">"))
        File.WriteAllText(Path.Combine(_Widgets, "DialogTest.widget", "about.txt"), "About DialogTest")
        ' The data nodes start with values that each row can change: text hi, color #FF0000,
        ' select one, and two list items, red and blue. The about node names the file written just
        ' above.
        File.WriteAllText(_Config, "<widgetroot><kapinfo><name>DialogTest</name><language>vb.net</language><about>about.txt</about></kapinfo>" &
            "<text>hi</text><password>pw</password><textarea>a</textarea><mltext>b</mltext><file>/tmp/a.txt</file><directory>/tmp</directory>" &
            "<font name=""DejaVu Sans"" size=""10"" italic=""0"" bold=""0"" strikethrough=""0"" underline=""0"" /><color value=""#FF0000"" />" &
            "<select>one</select><checkbox>True</checkbox><list><item color=""red"" /><item color=""blue"" /></list>" &
            "<widgetdialog>" & Rows & "</widgetdialog></widgetroot>")

        ' Opened only after the config is written. Dispose closes the widget, so each test opens
        ' it fresh on these starting values.
        _Widget = OpenTestWidget("DialogTest")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Name As String In {"DialogTest", "DialogCopy"}
            Dim Widget As frmWidget = OpenWidgetDict(Name)
            ' Closed on the widget's own thread without waiting, and the wait then lasts until the
            ' widget leaves OpenWidgetDict. DialogCopy exists only after the clone test.
            If Widget IsNot Nothing Then Widget.BeginInvoke(New Action(AddressOf Widget.Close))
            WaitFor(Function() OpenWidgetDict(Name) Is Nothing)
        Next
        If Directory.Exists(Path.Combine(_Widgets, "DialogCopy.widget")) Then Directory.Delete(Path.Combine(_Widgets, "DialogCopy.widget"), True)
    End Sub

#Region "Helpers"

    Private Shared Function OpenForm(Of T As Form)(Optional ByVal Text As String = Nothing) As T
        Dim Found As T = Nothing
        Assert.True(WaitFor(Function()
                    ' Only a visible form with a window handle counts, optionally matched by
                    ' title. WaitFor pumps messages while it polls, and a timeout fails with the
                    ' type's name.
                    Found = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible AndAlso f.IsHandleCreated AndAlso (Text Is Nothing OrElse f.Text = Text))
                    Return Found IsNot Nothing
                End Function), GetType(T).Name & " opens")
        Return Found
    End Function

    ''' <summary>
    ''' A designer field of a form of the program (Friend, so reached by reflection).
    ''' </summary>
    Private Shared Function Field(Of T)(ByVal Form As Form, ByVal Name As String) As T
        ' Read as a non-public instance property of the form's own type. A name that is not such a
        ' property makes GetProperty return Nothing, and the call then throws.
        Return CType(Form.GetType().GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), T)
    End Function

    Private Shared Sub OnThread(ByVal Form As Form, ByVal Action As Action)
        ' Runs the action synchronously on the thread that owns the form. An exception inside it,
        ' failed asserts included, comes back to the test thread.
        Form.Invoke(Action)
    End Sub

    ''' <summary>
    ''' The config's data nodes of the rows, as the file holds them now.
    ''' </summary>
    Private Function Values() As String()
        Dim Config As New CSettings(_Config)
        ' Gives each row's data node as raw XML in Types order, so a whole array can be compared
        ' against Changed or an earlier snapshot.
        Return Types.Select(Function(t) Config.SelectNode("widgetroot/" & t).OuterXml).ToArray()
    End Function

    ''' <summary>
    ''' What ChangeSettings leaves after OK or Apply: a bold font is stored as -1, green from
    ''' Color.FromArgb(0, 255, 0) as #00FF00, the unticked checkbox as 0, and the second list item
    ''' as green.
    ''' </summary>
    Private Shared ReadOnly Changed() As String = {"<text>new text</text>", "<password>new password</password>", "<textarea>new textarea</textarea>",
        "<mltext>new mltext</mltext>", "<file>new file</file>", "<directory>new directory</directory>",
        "<font name=""DejaVu Sans"" size=""12"" italic=""0"" bold=""-1"" strikethrough=""0"" underline=""0"" />", "<color value=""#00FF00"" />",
        "<select>two</select>", "<checkbox>0</checkbox>", "<list><item color=""red"" /><item color=""green"" /></list>"}

    ''' <summary>
    ''' Opens Widget Settings from the widget's menu and gives every row a new value, as a user would.
    ''' </summary>
    Private Function ChangeSettings() As frmSettings
        ' The menu handler runs on the widget's thread, and the dialog it shows is then found
        ' through OpenForm.
        OnThread(_Widget, Sub() _Widget.ItemSettings_Click(Nothing, Nothing))
        Dim Dialog As frmSettings = OpenForm(Of frmSettings)()
        OnThread(Dialog, Sub()
                             Dim Row As Control.ControlCollection = Field(Of Panel)(Dialog, "pnlMain").Controls
                             For Each t As String In Types.Take(6)
                                 Row(t).Text = "new " & t
                             Next
                             CType(Row("font"), Carbon.FontButton).DialogFont = New Font("DejaVu Sans", 12, FontStyle.Bold)
                             CType(Row("color"), Carbon.ColorButton).DialogColor = Color.FromArgb(0, 255, 0)
                             CType(Row("select"), ComboBox).SelectedItem = "two"
                             CType(Row("checkbox"), CheckBox).Checked = False
                             ' The list row's grid shows an entry per element and edits it through the PropertyBag.
                             Dim Grid As PropertyGrid = Row("list")
                             Dim Root As GridItem = Grid.SelectedGridItem
                             Do While Root.Parent IsNot Nothing
                                 Root = Root.Parent
                             Loop
                             ' item 1 is the second list element, blue in the starting config.
                             ' Setting it through its descriptor writes green into the grid's
                             ' selected object.
                             Dim Second As GridItem = Root.GridItems("item 1").GridItems("color")
                             Assert.Equal("blue", Second.Value)
                             Second.PropertyDescriptor.SetValue(Grid.SelectedObject, "green")
                         End Sub)
        Return Dialog
    End Function

    Private Sub Click(ByVal Dialog As Form, ByVal Button As String)
        OnThread(Dialog, Sub() Field(Of Button)(Dialog, Button).PerformClick())
    End Sub

#End Region

    <Fact>
    Public Sub SettingsOkWritesEveryRowTypeAndTellsScript()
        Click(ChangeSettings(), "cmdOk")

        Assert.Equal(Changed, Values())
        ' The script's OnSettingsChange sets Left to 100 plus the length of the text node, so new
        ' text gives 100 + 8 = 108.
        Assert.Equal(100 + "new text".Length, _Widget.Left)
        Assert.True(_Widget.Enabled)
    End Sub

    <Fact>
    Public Sub SettingsCancelAfterApplyRestores()
        Dim Before() As String = Values()
        Dim Dialog As frmSettings = ChangeSettings()
        Click(Dialog, "cmdApply")
        Assert.Equal(Changed, Values())

        ' Cancel after Apply must write the snapshot back and tell the script again, so Left
        ' becomes 100 + 2 = 102 for hi.
        Click(Dialog, "cmdCancel")
        Assert.Equal(Before, Values())
        Assert.Equal(100 + "hi".Length, _Widget.Left)
    End Sub

    <Fact>
    Public Sub SettingsApplyKeepsModalDialogOpen()
        ' BeginInvoke rather than Invoke: ShowDialog would block the widget's thread, and the test
        ' thread must stay free to drive the dialog.
        _Widget.BeginInvoke(New Action(Sub()
                                           Using Modal As New frmSettings(New CSettings(_Config), _Widget)
                                               Modal.ShowDialog()
                                           End Using
                                       End Sub))
        Dim Dialog As frmSettings = OpenForm(Of frmSettings)()
        Click(Dialog, "cmdApply")
        ' Apply must not close a modal dialog. The wait expects it to stay visible for the whole
        ' second and so returns False.
        Assert.False(WaitFor(Function() Not Dialog.Visible, 1), "the dialog stays open")
        Click(Dialog, "cmdOk")
        ' The widget closes only after its thread has left the modal loop.
        Assert.True(WaitFor(Function() Dialog.IsDisposed))
    End Sub

    <Fact>
    Public Sub HelpOnBrowseButtonIsAnswered()
        OnThread(_Widget, Sub() _Widget.ItemSettings_Click(Nothing, Nothing))
        Dim Dialog As frmSettings = OpenForm(Of frmSettings)()
        OnThread(Dialog, Sub()
                             Dim Row As Control.ControlCollection = Field(Of Panel)(Dialog, "pnlMain").Controls
                             ' The Browse button is found by its Tag, which refers to the file
                             ' row's control.
                             Dim Browse As Control = Row.Cast(Of Control)().First(Function(c) c.Tag Is Row("file"))
                             ' WM_HELP, as F1 on the button sends it: a HELPINFO naming the button's window.
                             Dim Info As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(28)
                             ' cbSize holds the structure's size, 28 bytes, the same amount that
                             ' was allocated.
                             Runtime.InteropServices.Marshal.WriteInt32(Info, 0, 28)
                             ' hItemHandle sits at offset 12, after cbSize, iContextType and
                             ' iCtrlId, and it names the Browse button.
                             Runtime.InteropServices.Marshal.WriteInt32(Info, 12, Browse.Handle.ToInt32())
                             Dim Help As Message = Message.Create(Dialog.Handle, &H53, IntPtr.Zero, Info)
                             ' WndProc is protected, so the message goes straight into it by
                             ' reflection; the test passes if handling WM_HELP throws nothing.
                             GetType(frmSettings).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Dialog, New Object() {Help})
                             Runtime.InteropServices.Marshal.FreeHGlobal(Info)
                         End Sub)
        Click(Dialog, "cmdCancel")
    End Sub

    <Fact>
    Public Sub WindowDialogValuesReachWidget()
        _Widget.BeginInvoke(New Action(Sub() _Widget.ItemWindowSettings_Click(Nothing, Nothing)))
        Dim Dialog As frmWidgetWindow = OpenForm(Of frmWidgetWindow)()
        OnThread(Dialog, Sub()
                             Field(Of RadioButton)(Dialog, "radTop").Checked = True
                             ' A value of 40 here is expected to become an Opacity of 0.6 and a
                             ' WidgetTransLevel of 153, which is 255 × 0.6.
                             Field(Of NumericUpDown)(Dialog, "numTrans").Value = 40
                             Field(Of CheckBox)(Dialog, "chkLock").Checked = True
                             Field(Of CheckBox)(Dialog, "chkClickThru").Checked = True
                         End Sub)
        Click(Dialog, "cmdOk")

        OnThread(_Widget, Sub()
                              Assert.Equal(frmWidget.LEVEL_TOP, _Widget.SavedWindowLevel)
                              Assert.True(_Widget.TopMost)
                              Assert.Equal(153, _Widget.WidgetTransLevel)
                              Assert.Equal(0.6, _Widget.Opacity, 2)
                              Assert.True(_Widget.LockPosition)
                              Assert.True(_Widget.ClickThrough)
                          End Sub)
    End Sub

    <Fact>
    Public Sub CloneRefusesForbiddenNameAndOpensCopy()
        ' With this setting, cloning asks for the new name in a frmInput, which the test waits
        ' for.
        Settings.InputCloneName = True
        _Widget.BeginInvoke(New Action(Sub() _Widget.ItemClone_Click(Nothing, Nothing)))
        Dim Input As frmInput = OpenForm(Of frmInput)()

        OnThread(Input, Sub() Field(Of TextBox)(Input, "txtInput").Text = "Bad:Name")
        ' Clicked with BeginInvoke so that the test thread is not held while the refusal box is
        ' up.
        Input.BeginInvoke(New Action(Sub() Field(Of Button)(Input, "cmdOk").PerformClick()))
        Dim Refusal As Form = OpenForm(Of Form)("Evrevo Input Validation")
        OnThread(Refusal, AddressOf Refusal.Close)
        ' After the refusal, the name box stays open for another try, and no folder is made for
        ' the name with a colon.
        Assert.False(WaitFor(Function() Not Input.Visible, 1), "the input stays open")
        Assert.False(Directory.Exists(Path.Combine(_Widgets, "Bad:Name.widget")))

        OnThread(Input, Sub() Field(Of TextBox)(Input, "txtInput").Text = "DialogCopy")
        Click(Input, "cmdOk")
        Assert.True(WaitFor(Function() OpenWidgetDict("DialogCopy") IsNot Nothing AndAlso CType(OpenWidgetDict("DialogCopy"), frmWidget).Visible), "the copy opens")
        Dim Copy As frmWidget = OpenWidgetDict("DialogCopy")

        Assert.Equal(Path.Combine(_Widgets, "DialogCopy.widget", "DialogCopy.kap"), Path.GetFullPath(Copy.ScriptFile))
        Assert.True(File.Exists(Path.Combine(_Widgets, "DialogCopy.widget", "DialogCopy.config")))
    End Sub

    <Fact>
    Public Sub NumericInputRefusesNumberBeyondLong()
        Dim Done As Boolean = False
        _Widget.BeginInvoke(New Action(Sub()
                                           ' Numeric validation on a modal input; Done turns True
                                           ' only once ShowDialog returns.
                                           Call New frmInput("Number:", "Number", Validation:=frmInput.SInputValidation.Numeric).ShowDialog()
                                           Done = True
                                       End Sub))
        Dim Input As frmInput = OpenForm(Of frmInput)("Number")
        ' Twenty nines, which is above Long's largest value, 9223372036854775807, a number of 19
        ' digits.
        OnThread(Input, Sub() Field(Of TextBox)(Input, "txtInput").Text = "99999999999999999999")
        Input.BeginInvoke(New Action(Sub() Field(Of Button)(Input, "cmdOk").PerformClick()))
        Dim Refusal As Form = OpenForm(Of Form)("Evrevo Input Validation")
        OnThread(Refusal, AddressOf Refusal.Close)
        Assert.True(Input.Visible, "the input stays open")
        Click(Input, "cmdCancel")
        Assert.True(WaitFor(Function() Done), "the input closes")
    End Sub

    <Fact>
    Public Sub AboutShowsWidgetsAboutPage()
        ' ItemAbout_Click is not public, so it is found by reflection and called on the widget's
        ' thread.
        Dim About As MethodInfo = GetType(frmWidget).GetMethod("ItemAbout_Click", BindingFlags.NonPublic Or BindingFlags.Instance)
        OnThread(_Widget, Sub() About.Invoke(_Widget, New Object() {Nothing, Nothing}))
        Dim Help As frmHelp = OpenForm(Of frmHelp)()
        ' The help window's wbHelp field must show the text of about.txt, the file named by the
        ' config's about node.
        OnThread(Help, Sub() Assert.Equal("About DialogTest", GetType(frmHelp).GetField("wbHelp", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Help).Text))
        Click(Help, "cmdClose")
        Assert.True(_Widget.Enabled)
    End Sub

End Class
