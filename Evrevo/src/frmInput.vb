' A modal prompt shows a message and a text box and checks the entry on OK against one of four
' modes: none, numeric, regular expression or file-name characters. A caller builds it with the
' message, title, optional starting text and mode, shows it, and reads Value after an OK result.
' cmdOk_Click shows a message box and keeps the form open when the check fails, and sets
' DialogResult.OK and closes only on success. Cancel closes with DialogResult.Cancel, and the
' Closing handler can veto one close through _AllowClose.
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class frmInput

    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Pattern applies only in RegExp mode, and PatternMask is the readable form shown when that
    ''' pattern fails. Setting CancelButton lets Escape act as cmdCancel.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal Title As String, Optional ByVal InitText As Object = "", Optional ByVal Validation As SInputValidation = SInputValidation.None, Optional ByVal Pattern As String = "", Optional ByVal PatternMask As String = "")
        Me.New()
        _Message = Message
        _Title = Title
        _Validate = Validation
        _Pattern = Pattern
        _PatternMask = PatternMask
        _InitText = CType(InitText, String)
        Me.CancelButton = cmdCancel
    End Sub

#Region " Vars "
    Private _Message As String = ""
    Private _Title As String = ""
    Private _Validate As SInputValidation
    Private _Pattern As String = ""
    Private _PatternMask As String = ""

    Private _InitText As String = ""
    ''' <summary>
    ''' Holds a Long after a numeric OK and a String otherwise; after a failed check it is reset to
    ''' 0 or an empty string.
    ''' </summary>
    Private _ReturnValue As Object
#End Region

#Region " Enums "
    Public Enum SInputValidation
        None
        Numeric
        RegExp
        File
    End Enum
#End Region

#Region " Event Handlers "
    Private Sub frmInput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = _Title
        Me.lblMessage.Text = _Message
        ' Empty starting text leaves the text box as the designer set it.
        If _InitText.Length > 0 Then
            Me.txtInput.Text = _InitText
        End If
    End Sub

    Private _AllowClose As Boolean = True

    ''' <summary>
    ''' The form closes only when the check passes. cmdOk carries no DialogResult: Mono raises a
    ''' modal form's closing events as soon as its DialogResult is set, before this handler runs.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' A DialogResult used only as a flag: None keeps the form open and OK closes it.
        Dim DoClose As Windows.Forms.DialogResult = Windows.Forms.DialogResult.None
        If (_Validate <> SInputValidation.None) Then
            Select Case _Validate
                Case SInputValidation.File
                    Dim t As String = txtInput.Text
                    ' Rejects nine characters not allowed in Windows file names, so "a/b" or "c:x"
                    ' fails; an empty entry passes.
                    If (t.IndexOf("\") >= 0) Or (t.IndexOf("|") >= 0) Or (t.IndexOf("/") >= 0) Or (t.IndexOf(":") >= 0) Or (t.IndexOf("*") >= 0) Or (t.IndexOf("?") >= 0) Or (t.IndexOf("""") >= 0) Or (t.IndexOf("<") >= 0) Or (t.IndexOf(">") >= 0) Then
                        MsgBox("A file or directory name cannot contain any of the following charaters:" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "\ / : * ? "" < > |", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Evrevo Input Validation")
                        'Bounce back here because we need to validate before exiting
                    Else
                        DoClose = DialogResult.OK
                        _ReturnValue = txtInput.Text
                    End If
                Case SInputValidation.Numeric
                    ' IsNumeric accepts decimals, and CLng rounds to even, so "2.5" becomes 2.
                    ' Text beyond the Long range is refused like text that is not a number.
                    If Not IsNumeric(txtInput.Text) Then
                        MsgBox("The value you have input is not a numeric value. Please try again.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Evrevo Input Validation")
                        'Bounce back here because we need to validate before exiting
                    Else
                        Try
                            _ReturnValue = CLng(txtInput.Text)
                            DoClose = DialogResult.OK
                        Catch ex As OverflowException
                            MsgBox("The value you have input is out of range. Please try again.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Evrevo Input Validation")
                        End Try
                    End If
                Case SInputValidation.RegExp
                    If _Pattern.Length > 0 Then
                        ' Regex.IsMatch succeeds on a match anywhere in the text, so the pattern
                        ' needs ^ and $ to cover the whole entry; for example \d accepts "a1b".
                        If Not Regex.IsMatch(txtInput.Text, _Pattern) Then
                            ' The value you have input does not match the correct pattern. Please try again.
                            Dim sb As New StringBuilder
                            sb.Append("The value you have input does not match the correct pattern. Please try again.")
                            If _PatternMask.Length > 0 Then
                                sb.Append(Chr(13) & Chr(10))
                                sb.Append(Chr(13) & Chr(10))
                                sb.Append("Accepted Pattern : ")
                                sb.Append(_PatternMask)
                            End If
                            MsgBox(sb.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Evrevo Input Validation")
                            'Bounce back here because we need to validate before exiting
                            sb = Nothing
                        Else
                            DoClose = DialogResult.OK
                            _ReturnValue = txtInput.Text
                        End If
                    Else
                        ' With no pattern supplied, RegExp mode accepts any text.
                        DoClose = DialogResult.OK
                        _ReturnValue = txtInput.Text
                    End If
            End Select
        Else
            _ReturnValue = txtInput.Text
            DoClose = DialogResult.OK
        End If
        ' Only a successful check closes the form; on failure it stays open for another try.
        If (DoClose = DialogResult.OK) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            ' After a failed check the value is reset to the mode's empty value: 0 for Numeric and
            ' an empty string for the others.
            If (_Validate = SInputValidation.Numeric) Then
                _ReturnValue = 0
            Else
                _ReturnValue = String.Empty
            End If
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Value is left untouched, so it may still hold Nothing or a value reset by a failed OK;
        ' callers should check for Cancel before reading it.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Typed as Object because it holds a Long or a String depending on the validation mode.
    ''' </summary>
    Public ReadOnly Property Value() As Object
        Get
            Return _ReturnValue
        End Get
    End Property

#End Region

    ''' <summary>
    ''' While _AllowClose is False, this cancels exactly one close attempt and then sets it back to
    ''' True so the next close goes through.
    ''' </summary>
    Private Sub frmInput_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not _AllowClose Then
            e.Cancel = True
            _AllowClose = True
        End If
    End Sub

End Class
