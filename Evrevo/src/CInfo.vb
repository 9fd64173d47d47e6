Public Class CInfo

    ' private variables
    Private szWidgetPath As String
    Private szWinfabPath As String

    '''<summary>Creates a new instance of the widget object</summary>
    Sub New(ByVal szDir As String)
        szWidgetPath = frmWidget.WidgetDirectory() & "/" & szDir & ".widget/"
    End Sub

    '''<summary>Returns the path to the local widget directory (/widgets/widgetname.widget/)</summary>
    Public Function WidgetPath() As String
        Return szWidgetPath
    End Function

    '''<summary>Returns the path to Evrevo</summary>
    Public Function EvrevoPath() As String
        Return Application.ExecutablePath.Replace("Evrevo.exe", "")
    End Function

    '''<summary>Returns the number of widgets currently loaded</summary>
    Public ReadOnly Property WidgetCount()
        Get
            Return OpenWidgetDict.Count
        End Get
    End Property

    '''<summary>Returns the version of Evrevo</summary>
    Public Function EvrevoVersion() As String
        Return Application.ProductVersion
    End Function

End Class
