' Stand-in for AxSHDocVw.AxWebBrowser, the ActiveX web browser, which cannot be had here (no COM
' under Mono). It is a plain read-only text box that shows the text of the file Navigate2 names;
' only the members that frmHelp uses are here.

Imports System.ComponentModel
Imports System.Windows.Forms

Namespace AxSHDocVw

    Public Class AxWebBrowser
        Inherits TextBox
        Implements ISupportInitialize

        ''' <summary>
        ''' Kept only because the designer sets it; nothing reads it.
        ''' </summary>
        Public OcxState As AxHost.State

        Public Sub New()
            Me.Multiline = True
            Me.ReadOnly = True
            Me.ScrollBars = Windows.Forms.ScrollBars.Vertical
        End Sub

        Public Sub Navigate2(ByVal URL As String)
            Text = IO.File.ReadAllText(URL)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
