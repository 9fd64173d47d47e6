' Wraps Windows Forms controls behind script-friendly properties and keeps them, each under a
' unique name, for a borderless, see-through form that follows a widget object.
' CControls.AddControl builds the control for a KControlType, wires its mouse and click events
' (and key events for text boxes only), wraps it in an EvrevoControl and stores it in a name-keyed
' Hashtable. Callers then style the control through the wrapper, which turns HTML colour strings,
' cursor names and font flags into Control settings. Each event goes to the owner's
' ControlsMessage through late binding as a message named after the control, such as
' "txtUser_OnClick". The form takes its size and position from the owner at construction, on load
' and on each show, and empties the table when it closes.
Imports System.Text

#Region " EvrevoControl "
''' <summary>
''' Adapts one control to values a script can pass: colours as HTML strings, cursors as names and
''' font style as separate flags. Every property except Multiline reads and writes the wrapped
''' control directly, so changes made on the control itself show up here too.
''' </summary>
Public Class EvrevoControl
  ''' <summary>
  ''' CControls reads this field directly when it removes controls on close, so it must stay the
  ''' same object the form holds.
  ''' </summary>
  Public _Control As System.Windows.Forms.Control
  ''' <summary>
  ''' Decides which setters apply: Text skips IMAGE and DROPDOWN, Multiline needs TEXT, and
  ''' BackColor picks how to clear by this type.
  ''' </summary>
  Public _Type As KControlType
  ''' <summary>
  ''' Changes only through Multiline's setter on a TEXT control, so for any other type it stays
  ''' False.
  ''' </summary>
  Private _Multiline As Boolean

#Region " EvrevoControl ( Constructor ) "
  ''' <summary>
  ''' Type is stored as given. Multiline's TextBox casts rely on it matching the concrete control,
  ''' as AddControl ensures.
  ''' </summary>
  Public Sub New(ByRef TheControl As Control, ByVal Type As KControlType)
    _Control = TheControl
    _Type = Type
  End Sub
#End Region

  Public ReadOnly Property UIControl() As Control
    Get
      UIControl = _Control
    End Get
  End Property

  Public Property Width() As Integer
    Get
      Width = _Control.Width
    End Get
    Set(ByVal Value As Integer)
      _Control.Width = Value
    End Set
  End Property
  Public Property Height() As Integer
    Get
      Height = _Control.Height
    End Get
    Set(ByVal Value As Integer)
      _Control.Height = Value
    End Set
  End Property
  Public Property Top() As Integer
    Get
      Top = _Control.Top
    End Get
    Set(ByVal Value As Integer)
      _Control.Top = Value
    End Set
  End Property
  Public Property Left() As Integer
    Get
      Left = _Control.Left
    End Get
    Set(ByVal Value As Integer)
      _Control.Left = Value
    End Set
  End Property

#Region " General Properties "
  Public Property Text() As String
    Get
      Text = _Control.Text
    End Get
    Set(ByVal Value As String)
      ' Writes to a picture box or combo box are silently dropped, while reading still returns the
      ' control's Text.
      If _Type = KControlType.IMAGE Or _Type = KControlType.DROPDOWN Then Exit Property
      _Control.Text = Value
    End Set
  End Property
  Public Property BackColor() As String
    Get
      ' ToHtml gives a colour name where one exists, otherwise #RRGGBB, and drops alpha, so after
      ' an empty-string clear this returns the old RGB, and setting that back makes the colour
      ' opaque.
      BackColor = ColorTranslator.ToHtml(_Control.BackColor)
    End Get
    Set(ByVal Value As String)
      ' An empty string keeps the current RGB and sets alpha to 0. For example, #336699 becomes
      ' alpha 0 with the same 33/66/99 channels. A text box or drop-down takes no transparent
      ' colour, so it takes its form's key colour instead, which the form shows through.
      If Value = String.Empty Then
        If _Type = KControlType.TEXT Or _Type = KControlType.DROPDOWN Then
          ' AddControl places TEXT and DROPDOWN controls on the CControls form, whose key the
          ' owner constructor set to its own back colour, so this colour vanishes along with the
          ' form background.
          _Control.BackColor = _Control.FindForm().TransparencyKey
        Else
          _Control.BackColor = Color.FromArgb(0, _Control.BackColor)
        End If
        Exit Property
      End If
      ' An unparsable string such as "notacolour" gives black rather than keeping the old colour.
      Try
        _Control.BackColor = ColorTranslator.FromHtml(Value)
      Catch
        _Control.BackColor = Color.Black
      End Try
    End Set
  End Property
  Public Property ForeColor() As String
    Get
      ForeColor = ColorTranslator.ToHtml(_Control.ForeColor)
    End Get
    Set(ByVal Value As String)
      ' Same fallback as BackColor. An empty string parses to Color.Empty, which makes the control
      ' take its parent's fore colour again.
      Try
        _Control.ForeColor = ColorTranslator.FromHtml(Value)
      Catch
        _Control.ForeColor = Color.Black
      End Try
    End Set
  End Property
  Public Property Enabled() As Boolean
    Get
      Enabled = _Control.Enabled
    End Get
    Set(ByVal Value As Boolean)
      _Control.Enabled = Value
    End Set
  End Property
  Public Property Visible() As Boolean
    Get
      Visible = _Control.Visible
    End Get
    Set(ByVal Value As Boolean)
      _Control.Visible = Value
    End Set
  End Property
  Public Property FontName() As String
    Get
      FontName = _Control.Font.Name
    End Get
    Set(ByVal Value As String)
      ' Rebuilds the font with the same size and style. Only the family changes.
      Dim _Size As Single = _Control.Font.Size
      Dim _Style As FontStyle = _Control.Font.Style
      _Control.Font = New Font(Value, _Size, _Style)
    End Set
  End Property
  Public Property FontSize() As Integer
    Get
      ' CInt rounds half to even: 8.25 gives 8, 10.5 gives 10 and 11.5 gives 12.
      FontSize = CInt(_Control.Font.Size)
    End Get
    Set(ByVal Value As Integer)
      Dim _Name As String = _Control.Font.Name
      Dim _Style As FontStyle = _Control.Font.Style
      ' The three-argument Font constructor measures Value in points.
      _Control.Font = New Font(_Name, Value, _Style)
    End Set
  End Property
  Public Property Bold() As Boolean
    Get
      Bold = _Control.Font.Bold
    End Get
    Set(ByVal Value As Boolean)
      Dim font As Font = _Control.Font
      ' Styles are bit flags. With Bold|Italic (3), clearing Bold gives 3 And Not 1 = 2, leaving
      ' Italic set.
      If Value Then
        _Control.Font = New Font(font, font.Style Or FontStyle.Bold)
      Else
        _Control.Font = New Font(font, font.Style And Not FontStyle.Bold)
      End If
      ' Runs after the control already holds the new font, so the disposed font is no longer the
      ' one the control uses. A font it inherited (its form's, or the default one off the form) is
      ' still the form's and the other controls', so only a font of its own is disposed.
      If Not font Is If(_Control.Parent Is Nothing, Control.DefaultFont, _Control.Parent.Font) Then font.Dispose()
      font = Nothing
    End Set
  End Property
  Public Property Italic() As Boolean
    Get
      Italic = _Control.Font.Italic
    End Get
    Set(ByVal Value As Boolean)
      ' Same replace-then-dispose order as Bold, using the Italic flag.
      Dim font As Font = _Control.Font
      If Value Then
        _Control.Font = New Font(font, font.Style Or FontStyle.Italic)
      Else
        _Control.Font = New Font(font, font.Style And Not FontStyle.Italic)
      End If
      If Not font Is If(_Control.Parent Is Nothing, Control.DefaultFont, _Control.Parent.Font) Then font.Dispose()
      font = Nothing
    End Set
  End Property
  Public Property Underline() As Boolean
    Get
      Underline = _Control.Font.Underline
    End Get
    Set(ByVal Value As Boolean)
      ' Same replace-then-dispose order as Bold, using the Underline flag.
      Dim font As Font = _Control.Font
      If Value Then
        _Control.Font = New Font(font, font.Style Or FontStyle.Underline)
      Else
        _Control.Font = New Font(font, font.Style And Not FontStyle.Underline)
      End If
      If Not font Is If(_Control.Parent Is Nothing, Control.DefaultFont, _Control.Parent.Font) Then font.Dispose()
      font = Nothing
    End Set
  End Property
  Public Property StrikeOut() As Boolean
    Get
      StrikeOut = _Control.Font.Strikeout
    End Get
    Set(ByVal Value As Boolean)
      ' Same replace-then-dispose order as Bold, using the Strikeout flag.
      Dim font As Font = _Control.Font
      If Value Then
        _Control.Font = New Font(font, font.Style Or FontStyle.Strikeout)
      Else
        _Control.Font = New Font(font, font.Style And Not FontStyle.Strikeout)
      End If
      If Not font Is If(_Control.Parent Is Nothing, Control.DefaultFont, _Control.Parent.Font) Then font.Dispose()
      font = Nothing
    End Set
  End Property
#End Region

#Region " Text Properties "
  Public Property Multiline() As Boolean
    Get
      Return _Multiline
    End Get
    Set(ByVal Value As Boolean)
      ' Other types return here, so the DirectCast calls below only ever meet a TextBox.
      If _Type <> KControlType.TEXT Then Exit Property
      _Multiline = Value
      DirectCast(_Control, System.Windows.Forms.TextBox).Multiline = Value
      ' When on, the box gets a vertical scroll bar, keeps Enter and Tab as typed input instead of
      ' passing them to the form, and wraps lines. Turning it off undoes all four.
      If Value Then
        DirectCast(_Control, System.Windows.Forms.TextBox).ScrollBars = ScrollBars.Vertical
        DirectCast(_Control, System.Windows.Forms.TextBox).AcceptsReturn = True
        DirectCast(_Control, System.Windows.Forms.TextBox).AcceptsTab = True
        DirectCast(_Control, System.Windows.Forms.TextBox).WordWrap = True
      Else
        DirectCast(_Control, System.Windows.Forms.TextBox).ScrollBars = ScrollBars.None
        DirectCast(_Control, System.Windows.Forms.TextBox).AcceptsReturn = False
        DirectCast(_Control, System.Windows.Forms.TextBox).AcceptsTab = False
        DirectCast(_Control, System.Windows.Forms.TextBox).WordWrap = False
      End If
    End Set
  End Property
#End Region

#Region " Mouse Pointers "
  Public Property Pointer() As String
    Get
      ' Returns the cursor's ToString text, not one of the lowercase names the setter matches.
      Pointer = _Control.Cursor.ToString()
    End Get
    Set(ByVal Value As String)
      ' Matching ignores case, so "Hand" and "HAND" both give Cursors.Hand. An unlisted name
      ' leaves the cursor unchanged, and Nothing throws on ToLower.
      Select Case Value.ToLower()
        Case "appstarting"
          _Control.Cursor = System.Windows.Forms.Cursors.AppStarting
        Case "arrow"
          _Control.Cursor = System.Windows.Forms.Cursors.Arrow
        Case "cross"
          _Control.Cursor = System.Windows.Forms.Cursors.Cross
        Case "hand"
          _Control.Cursor = System.Windows.Forms.Cursors.Hand
        Case "help"
          _Control.Cursor = System.Windows.Forms.Cursors.Help
        Case "hsplit"
          _Control.Cursor = System.Windows.Forms.Cursors.HSplit
        Case "ibeam"
          _Control.Cursor = System.Windows.Forms.Cursors.IBeam
        Case "no"
          _Control.Cursor = System.Windows.Forms.Cursors.No
        Case "nomove2d"
          _Control.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Case "nomovehoriz"
          _Control.Cursor = System.Windows.Forms.Cursors.NoMoveHoriz
        Case "nomovevert"
          _Control.Cursor = System.Windows.Forms.Cursors.NoMoveVert
        Case "paneast"
          _Control.Cursor = System.Windows.Forms.Cursors.PanEast
        Case "panne"
          _Control.Cursor = System.Windows.Forms.Cursors.PanNE
        Case "pannorth"
          _Control.Cursor = System.Windows.Forms.Cursors.PanNorth
        Case "pannw"
          _Control.Cursor = System.Windows.Forms.Cursors.PanNW
        Case "panse"
          _Control.Cursor = System.Windows.Forms.Cursors.PanSE
        Case "pansouth"
          _Control.Cursor = System.Windows.Forms.Cursors.PanSouth
        Case "pansw"
          _Control.Cursor = System.Windows.Forms.Cursors.PanSW
        Case "panwest"
          _Control.Cursor = System.Windows.Forms.Cursors.PanWest
        Case "sizeall"
          _Control.Cursor = System.Windows.Forms.Cursors.SizeAll
        Case "sizenesw"
          _Control.Cursor = System.Windows.Forms.Cursors.SizeNESW
        Case "sizens"
          _Control.Cursor = System.Windows.Forms.Cursors.SizeNS
        Case "sizenwse"
          _Control.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Case "sizewe"
          _Control.Cursor = System.Windows.Forms.Cursors.SizeWE
        Case "uparrow"
          _Control.Cursor = System.Windows.Forms.Cursors.UpArrow
        Case "vsplit"
          _Control.Cursor = System.Windows.Forms.Cursors.VSplit
        Case "waitcursor"
          _Control.Cursor = System.Windows.Forms.Cursors.WaitCursor
      End Select
    End Set
  End Property
#End Region
End Class
#End Region

#Region " CControls "
''' <summary>
''' A borderless form that owns the named controls and relays their events to the owning widget. The
''' widget is late bound and must expose width, height, top, left and ControlsMessage.
''' </summary>
Public Class CControls

#Region " CControls ( Private Members ) "
  Private _Owner As Object
  ''' <summary>
  ''' Maps each name to its EvrevoControl. Keys compare case-sensitively, and AddControl keeps each
  ''' name unique.
  ''' </summary>
  Private _Controls As New Hashtable()
#End Region

#Region " CControls( Constructor ) "
  ''' <summary>
  ''' _Owner stays Nothing here, so OnLoad, VisibleChanged and ScriptMessage leave it alone: the
  ''' form keeps its designer place and size, and its controls' events reach no script.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  Public Sub New(ByRef WidgetOwner As Object)
    MyBase.New()

    _Owner = WidgetOwner
    ' Form.Owner takes a Form, so under late binding a widget that is not a Form fails here with a
    ' cast error.
    Owner = WidgetOwner
    ' Makes the form's own background invisible, so only the controls show over whatever lies
    ' beneath.
    TransparencyKey = Me.BackColor
    FormBorderStyle = Windows.Forms.FormBorderStyle.None
    ShowInTaskbar = False
    ControlBox = False
    MinimizeBox = False
    MaximizeBox = False
    Me.Width = WidgetOwner.width
    Me.Height = WidgetOwner.height
    ' Parks the form far above the screen until OnLoad and VisibleChanged move it to the owner's
    ' top.
    Me.Top = -500000
    Me.Left = WidgetOwner.left

  End Sub
#End Region

#Region " AddControl("
  Public Function AddControl(ByVal Type As KControlType, ByVal szName As String) As EvrevoControl
    Dim Control As System.Windows.Forms.Control
    ' A duplicate name throws before any control is made, so a failed call leaves the table and
    ' form unchanged.
    If _Controls.Contains(szName) Then
      Dim Err As New System.Text.StringBuilder
      Err.Append("Evrevo Controls : A control by the name; ")
      Err.Append(szName)
      Err.Append(", has already been added to the widget. Please choose another.")
      Throw New Exception(Err.ToString)
    End If

    ' A Type outside these five leaves Control as Nothing, so AddMouseHandlers then throws before
    ' anything is stored.
    Select Case Type
      Case KControlType.TEXT
        Control = New System.Windows.Forms.TextBox
        DirectCast(Control, System.Windows.Forms.TextBox).BorderStyle = BorderStyle.None
        Type = KControlType.TEXT
        ' Only text boxes get key handlers, so only they send OnKeyDown, OnKeyUp and OnKeyPress
        ' messages.
        AddKeyHandlers(Control)
      Case KControlType.LABEL
        Control = New System.Windows.Forms.Label
      Case KControlType.IMAGE
        Control = New System.Windows.Forms.PictureBox
      Case KControlType.DROPDOWN
        Control = New System.Windows.Forms.ComboBox
      Case KControlType.CHECKBOX
        Control = New System.Windows.Forms.CheckBox
    End Select

    AddMouseHandlers(Control)
    AddGenericHandlers(Control)
    ' Every handler uses this name as its message prefix: a control named "txtUser" sends
    ' "txtUser_OnClick".
    Control.Name = szName

    Dim kControl As New EvrevoControl(Control, Type)

    'Add Control To It's Container 
    If Type <> KControlType.IMAGE Then Me.Controls.Add(Control)
    ' A picture box skips the form's Controls collection above and is kept only in this table.
    _Controls.Add(szName, kControl)

    Return kControl

  End Function
#End Region

#Region " RemoveControl( )"
  Public Function RemoveControl(ByVal szName As String) As Object
    ' Item yields Nothing for an unknown key, so a missing name returns False. A successful
    ' removal returns Nothing, because no value follows it.
    Dim kControl As EvrevoControl = DirectCast(_Controls.Item(szName), EvrevoControl)
    If kControl Is Nothing Then
      Return False
    End If
    Controls.Remove(kControl.UIControl)
    _Controls.Remove(szName)

    ' Repaints the form so the area the removed control used is redrawn.
    Me.Refresh()
  End Function
#End Region

#Region " AddGenericHandlers "
  ''' <summary>
  ''' Click and DoubleClick are wired for every control type.
  ''' </summary>
  Public Sub AddGenericHandlers(ByRef _Control As Control)
    ' General : Click, DoubleClick 
    AddHandler _Control.Click, AddressOf ClickHandler
    AddHandler _Control.DoubleClick, AddressOf DoubleClickHandler
  End Sub
#End Region

#Region " AddKeyHandlers "
  Public Sub AddKeyHandlers(ByRef _Control As Control)
    AddHandler _Control.KeyDown, AddressOf KeyDownHandler
    AddHandler _Control.KeyUp, AddressOf KeyUpHandler
    AddHandler _Control.KeyPress, AddressOf KeyPressHandler
  End Sub
#End Region

#Region " AddMouseHandlers "
  Public Sub AddMouseHandlers(ByRef _Control As Control)
    AddHandler _Control.MouseDown, AddressOf MouseDownHandler
    AddHandler _Control.MouseUp, AddressOf MouseUpHandler
    AddHandler _Control.MouseEnter, AddressOf MouseEnterHandler
    AddHandler _Control.MouseLeave, AddressOf MouseLeaveHandler
    AddHandler _Control.MouseMove, AddressOf MouseMoveHandler
    AddHandler _Control.MouseWheel, AddressOf MouseWheelHandler

  End Sub
#End Region

#Region " ScriptMessage( "
  ''' <summary>
  ''' Params reaches ControlsMessage as one array argument. With no owner the message is dropped,
  ''' and the function returns Nothing either way.
  ''' </summary>
  Public Function ScriptMessage(ByVal szProc As String, _
                                ByVal ParamArray Params As Object()) As Object
    If Not _Owner Is Nothing Then _Owner.ControlsMessage(szProc, Params)
  End Function
#End Region

#Region " All Event Handers For Mouse/ Keys / Etc "
  Private Overloads Sub ClickHandler(ByVal sender As Object, ByVal e As EventArgs)
    Dim Handler As New StringBuilder
    ' sender is the control that raised the event, and its Name is read through late binding.
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnClick")
    Me.ScriptMessage(Handler.ToString)
  End Sub
  Private Overloads Sub DoubleClickHandler(ByVal sender As Object, ByVal e As EventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    ' The message name is built exactly as "OnDoubeClick", so the script procedure must use that
    ' spelling.
    Handler.Append("OnDoubeClick")
    Me.ScriptMessage(Handler.ToString)
  End Sub

  Private Overloads Sub MouseDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnMouseDown")
    ' Button is a MouseButtons value, and X and Y are in the control's own client coordinates.
    Me.ScriptMessage(Handler.ToString, e.Button, e.X, e.Y)
  End Sub
  Private Overloads Sub MouseUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnMouseUp")
    Me.ScriptMessage(Handler.ToString, e.Button, e.X, e.Y)
  End Sub
  Private Overloads Sub MouseEnterHandler(ByVal sender As Object, ByVal e As EventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnMouseEnter")
    Me.ScriptMessage(Handler.ToString)
  End Sub
  Private Overloads Sub MouseLeaveHandler(ByVal sender As Object, ByVal e As EventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnMouseLeave")
    Me.ScriptMessage(Handler.ToString)
  End Sub
  Private Overloads Sub MouseMoveHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnMouseMove")
    Me.ScriptMessage(Handler.ToString, e.Button, e.X, e.Y)
  End Sub
  Private Overloads Sub MouseWheelHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnMouseWheel")
    ' Delta is signed: positive when the wheel turns away from the user, usually in steps of 120
    ' per notch.
    Me.ScriptMessage(Handler.ToString, e.Button, e.X, e.Y, e.Delta)
  End Sub

  Private Overloads Sub KeyUpHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnKeyUp")
    ' KeyValue is the key code as an integer, and the three flags tell which modifier keys were
    ' held.
    Me.ScriptMessage(Handler.ToString, e.KeyValue, e.Shift, e.Control, e.Alt)
  End Sub
  Private Overloads Sub KeyDownHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnKeyDown")
    Me.ScriptMessage(Handler.ToString, e.KeyValue, e.Shift, e.Control, e.Alt)
  End Sub
  Private Overloads Sub KeyPressHandler(ByVal sender As Object, ByVal e As KeyPressEventArgs)
    Dim Handler As New StringBuilder
    Handler.Append(sender.Name)
    Handler.Append("_")
    Handler.Append("OnKeyPress")
    ' KeyChar is the typed character after the keyboard layout and Shift have been applied.
    Me.ScriptMessage(Handler.ToString, e.KeyChar)

  End Sub
#End Region

#Region " OnLoad (  Form Override function  "
  ''' <summary>
  ''' With an owner, the form matches the owner's size and position once it loads, replacing the
  ''' off-screen Top set by the constructor.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    If _Owner Is Nothing Then Exit Sub
    Me.Width = _Owner.width
    Me.Height = _Owner.height
    Me.Top = _Owner.top
    Me.Left = _Owner.left

  End Sub
#End Region

#Region " CControls_VisibleChanged( Move around with the widget ) "
  Private Sub CControls_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
    ' Only Top is re-read on each show, so Left keeps whatever value it last had.
    If Visible AndAlso Not _Owner Is Nothing Then Me.Top = _Owner.Top
  End Sub
#End Region

#Region " Cleanup "
  Private Sub CControls_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    Dim kControl As EvrevoControl
    Dim i As DictionaryEntry
    Dim iEnumerator As IDictionaryEnumerator = _Controls.GetEnumerator

    ' The table is cleared only after the loop, because changing a Hashtable while enumerating it
    ' makes MoveNext throw.
    While iEnumerator.MoveNext
      i = iEnumerator.Current
      kControl = i.Value
      ' An image control was never put in Me.Controls, and removing a control the collection does
      ' not hold does nothing.
      Me.Controls.Remove(kControl._Control)
    End While

    _Controls.Clear()

  End Sub
#End Region

#Region " ControlFocus "
  Public Sub ControlFocus()
    ' Activates the form itself, not any one of its controls.
    Me.Focus()
  End Sub
#End Region
End Class
#End Region
