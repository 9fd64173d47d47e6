Option Strict On

Public Class CDropFiles

    Private szFiles() As String

    Sub New(ByVal files() As String)
        szFiles = files
    End Sub

    '''<summary>Gets the number of files dropped onto the widget</summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return szFiles.GetUpperBound(0) + 1
        End Get
    End Property

    '''<summary>Gets the file path at index specified from the list of dropped files</summary>
    Default Public ReadOnly Property File(ByVal i As Integer) As String
        Get
            Return szFiles(i)
        End Get
    End Property
End Class
