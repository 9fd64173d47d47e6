Imports System.IO
Imports Evrevo

''' <summary>
''' Starts the program once for the tests, as Sub Main does, on a copy of the shipped settings
''' and widgets in a folder of its own.
''' </summary>
Public Module ProgramStart

    Public TestFolder As String

    Public Sub StartProgram()
        If StartupForm IsNot Nothing Then Return
        TestFolder = Path.Combine(Path.GetTempPath(), "evrevo-tests-" & Guid.NewGuid.ToString("N"))
        My.Computer.FileSystem.CopyDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "widgets"), Path.Combine(TestFolder, "widgets"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "settings.xml"), Path.Combine(TestFolder, "settings.xml"))
        AppDataPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
        modMain.Start(Path.Combine(TestFolder, "settings.xml"))
        ' A tray icon left for the finalizer crashes Mono's X11 driver at exit.
        StartupForm.trayIcon.Visible = False
        AppSettings.SetNodeValue("evrevo/global/widgetdir", Path.Combine(TestFolder, "widgets"))
        AppSettings.Save()
    End Sub

    ''' <summary>
    ''' Pumps the main thread's messages until the condition holds, for at most the given time.
    ''' </summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 30) As Boolean
        Dim Until As Date = Now.AddSeconds(Seconds)
        Do Until Condition() OrElse Now > Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return Condition()
    End Function

    ''' <summary>
    ''' Runs the action and closes the first dialog of type T that shows, on whatever thread, and
    ''' gives that dialog.
    ''' </summary>
    Public Function RunAndCloseDialog(Of T As Form)(ByVal Action As Action) As T
        Dim Found As T = Nothing
        Dim Closer As New Timer
        Closer.Interval = 100
        AddHandler Closer.Tick, Sub()
                                    Found = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                    If Found Is Nothing Then Return
                                    Closer.Stop()
                                    Found.BeginInvoke(New MethodInvoker(AddressOf Found.Close))
                                End Sub
        Closer.Start()
        Action()
        WaitFor(Function() Found IsNot Nothing)
        Closer.Dispose()
        Return Found
    End Function

    ''' <summary>
    ''' Writes a widget into the test folder.
    ''' </summary>
    Public Sub WriteTestWidget(ByVal Name As String, ByVal Script As String)
        StartProgram()
        Dim Dir As String = Path.Combine(TestFolder, "widgets", Name & ".widget")
        Directory.CreateDirectory(Dir)
        File.WriteAllText(Path.Combine(Dir, Name & ".kap"), Script)
        File.WriteAllText(Path.Combine(Dir, Name & ".config"), "<widgetroot><kapinfo><name>" & Name & "</name><language>vb.net</language></kapinfo></widgetroot>")
    End Sub

    ''' <summary>
    ''' Opens a widget of the test folder through CEvrevo and waits for its window; one that is
    ''' open already is given as it is.
    ''' </summary>
    Public Function OpenTestWidget(ByVal Name As String) As frmWidget
        StartProgram()
        If OpenWidgetDict(Name) IsNot Nothing Then Return OpenWidgetDict(Name)
        Dim Evrevo As New CEvrevo
        Evrevo.OpenWidget(Path.Combine(TestFolder, "widgets", Name & ".widget", Name & ".kap"))
        WaitFor(Function() OpenWidgetDict(Name) IsNot Nothing AndAlso CType(OpenWidgetDict(Name), frmWidget).Visible)
        Return OpenWidgetDict(Name)
    End Function

End Module
