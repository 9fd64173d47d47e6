' Hosts a dockable console of DebugTab panes, each addressed by its index in dockPanel.Contents.
' The constructor creates a fixed first tab, and the other tabs are added, written to, hidden or
' closed through index-based calls. Closing the window only hides it, so the tabs survive until
' the next Show.
Imports WeifenLuo.WinFormsUI
Imports Microsoft.VisualBasic

Public Class DebugConsole

    Private _KapsTab As DebugTab 'Evrevo

    Public MainForm As Object

    Public Tabs As DockContentCollection

    Public TempItemText As String
    Public TempScriptFilename As String
    ''' <summary>
    ''' Set TempItemText and TempScriptFilename before calling the parameterless AddTab, then read
    ''' the new tab's index here.
    ''' </summary>
    Public TempAddTabResult As Integer

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        _KapsTab = New DebugTab(dockPanel, "Evrevo Debug", "", False)

        Tabs = dockPanel.Contents
    End Sub

    Public Overloads Sub Show()
        MyBase.Show()
        _KapsTab.Activate()
        _KapsTab.Focus()
        Activate()
    End Sub

    Public Sub HideEval(ByVal TabIndex As Integer)
        If dockPanel Is Nothing Then
            Exit Sub
        End If

        ' Indexes past the last tab are ignored rather than throwing.
        If TabIndex > dockPanel.Contents.Count - 1 Then Exit Sub

        DirectCast(dockPanel.Contents(TabIndex), DebugTab).HideEval()
    End Sub

    Private Sub DebugConsole_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        dockPanel.Size = ClientSize
    End Sub

    Private Sub DebugConsole_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _KapsTab.Select()
    End Sub

    Public Function AddTab() As Object
        Dim newTab As DebugTab = New DebugTab(dockPanel, TempItemText, TempScriptFilename, True)
        ' The new tab is taken to be last in Contents, so its index is Count - 1.
        TempAddTabResult = dockPanel.Contents.Count - 1
    End Function
    Public Function AddTab(ByVal Text As String, ByVal ScriptFilename As String) As Integer
        Dim newTab As DebugTab = New DebugTab(dockPanel, Text, ScriptFilename, True)
        Return dockPanel.Contents.Count - 1
    End Function
    Public Sub RemoveTab(ByVal Index As Integer)
        Try
            ' Any exception, such as one from an out-of-range index, is swallowed, so removing a
            ' missing tab does nothing.
            dockPanel.Contents(Index).Close()
        Catch ex As System.Exception

        End Try
    End Sub
    Public Sub AddLine(ByVal TabIndex As Integer, ByVal Text As String, ByVal Color As System.Drawing.Color)
        DirectCast(dockPanel.Contents(TabIndex), DebugTab).Add(Text, Color)
    End Sub


    'Form independancy
    Private Sub DebugConsole_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancelling the close keeps the form and its tabs for the next Show.
        Hide()
        e.Cancel = True
    End Sub

    Private Sub dockPanel_ActiveContentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dockPanel.ActiveContentChanged
        If dockPanel.ActiveContent Is Nothing Then Exit Sub
        ' Each docked content is expected to be a DebugTab, so focus moves straight to the active
        ' tab's text area.
        Dim activeTab As DebugTab = dockPanel.ActiveContent
        activeTab.FocusTextArea()
    End Sub
End Class
