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
        AppSettings.SetNodeValue("evrevo/global/widgetdir", Path.Combine(TestFolder, "widgets"))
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
    ''' Opens a widget of the test folder through CEvrevo and waits for its window.
    ''' </summary>
    Public Function OpenTestWidget(ByVal Name As String) As frmWidget
        StartProgram()
        Dim Evrevo As New CEvrevo
        Evrevo.OpenWidget(Path.Combine(TestFolder, "widgets", Name & ".widget", Name & ".kap"))
        WaitFor(Function() OpenWidgetDict(Name) IsNot Nothing AndAlso CType(OpenWidgetDict(Name), frmWidget).Visible)
        Return OpenWidgetDict(Name)
    End Function

End Module
