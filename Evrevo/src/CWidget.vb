Public Class CWidget
    ' Purpose: Allows the scripter access to certain
    ' widget values

    ' Enumerations
    Enum NotifyType
        Critical
        Alert
        Info
        Evrevo
        Widget
    End Enum

    ' Private Variables
    Private oWidget As frmWidget

    Sub New(ByRef oWid As frmWidget)
        ' create this instance of cWidget
        oWidget = oWid

    End Sub

    '''<summary>Get/Set the left location of the widget</summary>
    Public Property Left() As Integer
        Get
            Return oWidget.Left
        End Get
        Set(ByVal Value As Integer)
            oWidget.Left = Value
        End Set
    End Property

    '''<summary>Get/Set the top location of the widget</summary>
    Public Property Top() As Integer
        Get
            Return oWidget.Top
        End Get
        Set(ByVal Value As Integer)
            oWidget.Top = Value
        End Set
    End Property

    '''<summary>Updates the widget layers</summary>
    Public Function UpdateWidget()
        oWidget.UpdateLayers()
    End Function

    '''<summary>Set/Get the Width of the widget</summary>
    Public Property GWidth() As Integer
        Get
            Return Width
        End Get
        Set(ByVal Value As Integer)
            Width = Value
        End Set
    End Property

    '''<summary>Set/Get the Height the widget</summary>
    Public Property GHeight() As Integer
        Get
            Return Height
        End Get
        Set(ByVal Value As Integer)
            Height = Value
        End Set
    End Property

    '''<summary>Set/Get the Width of the widget</summary>
    Public Property Width() As Integer
        Get
            Return oWidget.Width
        End Get
        Set(ByVal Value As Integer)
            oWidget.ResetBmpWidth(Value)
            oWidget.Width = Value
        End Set
    End Property

    '''<summary>Set/Get the Height the widget</summary>
    Public Property Height() As Integer
        Get
            Return oWidget.Height
        End Get
        Set(ByVal Value As Integer)
            oWidget.ResetBmpheight(Value)
            oWidget.Height = Value
        End Set
    End Property

    '''<summary>Set/Get the widget transparency</summary>
    ' I broke my skull on this function
    Public Property Transparency() As Integer
        Get
            Return CInt(100 - ((oWidget.WidgetTransLevel / 255) * 100))
        End Get
        Set(ByVal Value As Integer)
            If Value > 100 Then
                Value = 100
            End If

            If Value < 0 Then
                Value = 0
            End If

            oWidget.WidgetTransLevel = CInt(255 - ((Value / 100) * 255))
            oWidget.UpdateLayers()
        End Set
    End Property

    '''<summary>Registers an ActiveX object based on the path specified.
    '''Typically used to register a com object located in /lib</summary>
    Public Function RegisterObject(ByVal szPath As String) As Boolean
        ' register the function with widget
        Shell("regsvr32.exe /s """ & Replace(szPath, """", "") & """", AppWinStyle.Hide, True)
        RegisterObject = True

    End Function

    '''<summary>Pauses the script for i interval</summary>
    Public Function Sleep(ByVal interval As Integer)
        oWidget.Sleep(interval)
    End Function

    '''<summary>Alerts the user with Evrevo</summary>
    Public Function Alert(ByVal Title As String, ByVal Message As String, Optional ByVal More As String = "", Optional ByVal Type As CWidget.NotifyType = CWidget.NotifyType.Evrevo, Optional ByVal File As String = "")
        oWidget.Alert(Title, Message, More, CType(Type, CAppSettings.NotifyType), File)
    End Function

    '''<summary>Creates a new timer</summary>
    Public Function AddTimer(ByVal szName As String, ByVal interval As Integer, Optional ByVal enable As Boolean = False)
        oWidget.AddTimer(szName, interval, enable)
    End Function

    '''<summary>Deletes a timer</summary>
    Public Function DeleteTimer(ByVal szName As String)
        oWidget.DeleteTimer(szName)
    End Function

    '''<summary>Stops a timer</summary>
    Public Function StopTimer(ByVal szName As String)
        oWidget.StopTimer(szName)
    End Function

    '''<summary>Starts a timer</summary>
    Public Function StartTimer(ByVal szName As String, ByVal iInterval As Integer)
        oWidget.StartTimer(szName, iInterval)
    End Function

    '''<summary>Changes the time interval for a timer</summary>
    Public Function ResetTimer(ByVal szName As String, ByVal iNewTime As Integer)
        oWidget.ResetTimer(szName, iNewTime)
    End Function

    '''<summary>Enables/changes the tooltip message</summary>
    Public Function SetToolTip(ByVal szText As String)
        oWidget.SetToolTip(szText)
    End Function

    '''<summary>Disables the tooltip on the widget</summary>
    Public Function RemoveToolTip()
        oWidget.RemoveToolTip()
    End Function
End Class
