Imports Evrevo

Namespace KapControls
''' <summary>
''' Owns the named controls of one widget form. It forwards the form's events to the controls
''' registered for each event and repaints every control into the shared CGraphics when any of them
''' reports Changed. A name keys both _controls and the event lists, so it must be unique within one
''' manager.
''' </summary>
Public Class KControlManager
    Implements IDisposable

    Private Const WM_USER As Integer = &H400
    ''' <summary>
    ''' Custom window message sent to the widget after each full repaint. The host window's
    ''' procedure is what reacts to it.
    ''' </summary>
    Private KM_UPDATEWIDGET As Integer = &H2B4F

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private _widget As System.Windows.Forms.Form
    ''' <summary>
    ''' Maps control name to KapControl. Hashtable enumeration does not follow insertion order, so
    ''' creation order does not set the drawing order in PaintControls or which control lands on top
    ''' where controls overlap.
    ''' </summary>
    Private _controls As New Hashtable
    Private oGraphics As CGraphics = Nothing
    Private _painting As Boolean

    ''' <summary>
    ''' Maps event name to an ArrayList of control names. A name appears in a list only if
    ''' CreateControl registered that control type for that event.
    ''' </summary>
    Private _events As New Hashtable

    ''' <summary>
    ''' An instance built here has no widget, graphics or event lists. PaintControls, CreateControl
    ''' with a known type, and direct calls to the On handlers all throw NullReferenceException on
    ''' it.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal widgetForm As System.Windows.Forms.Form, _
                   ByVal controlBitmap As System.Drawing.Bitmap)

        ' Store the widget
        _widget = widgetForm

        ' Create the control manager graphics object
        oGraphics = New CGraphics(controlBitmap)

        ' Connect up the events of the form to the control manager
        ' When an event occurs, this control managers handler will
        ' pick it up and delegate it accordingly to the child-controls
        With _widget
            ' Handlers are attached once per manager. A second manager built on the same form also
            ' receives every event.
            AddHandler .Paint, AddressOf OnPaint
            AddHandler .Click, AddressOf OnClick
            AddHandler .DoubleClick, AddressOf OnDoubleClick
            AddHandler .MouseDown, AddressOf OnMouseDown
            AddHandler .MouseUp, AddressOf OnMouseUp
            AddHandler .MouseMove, AddressOf OnMouseMove
            AddHandler .MouseWheel, AddressOf OnMouseWheel
            AddHandler .KeyDown, AddressOf OnKeyDown
            AddHandler .KeyUp, AddressOf OnKeyUp
            AddHandler .KeyPress, AddressOf OnKeyPress
        End With


        ' The manager distributes events to the controls
        ' based on what type of event they are handling.
        ' Therefore, the control manager maintains a list
        ' of controls for each event.
        _events.Add("OnPaint", New ArrayList)
        _events.Add("OnClick", New ArrayList)
        _events.Add("OnDoubleClick", New ArrayList)
        _events.Add("OnMouseDown", New ArrayList)
        _events.Add("OnMouseUp", New ArrayList)
        _events.Add("OnMouseMove", New ArrayList)
        _events.Add("OnMouseWheel", New ArrayList)
        _events.Add("OnKeyDown", New ArrayList)
        _events.Add("OnKeyUp", New ArrayList)
        _events.Add("OnKeyPress", New ArrayList)

    End Sub

    ''' <summary>
    ''' An empty skip list, so every control is painted.
    ''' </summary>
    Public Function PaintControls() As Boolean
        Return PaintControls(New ArrayList)
    End Function

    ''' <summary>
    ''' names lists the controls to skip in this pass, and an empty list paints all.
    ''' ArrayList.Contains compares the names case-sensitively.
    ''' </summary>
    Public Function PaintControls(ByVal names As ArrayList) As Boolean

        ' Clear the manager graphics object
        oGraphics.Clear()

        'Loop through each control, get it to paint it's
        'own image into the manager buffer
        Dim n As DictionaryEntry
        Dim c As KapControl

        For Each n In _controls

            c = n.Value
            If Not names.Contains(c.Name) Then
                c.PaintControl(False)
                ' Changed is reset only after painting. PaintControl redraws the control's own
                ' buffer only while Changed is True, and the dispatchers read Changed to decide
                ' whether a full repaint is needed.
                c.Changed = False
            End If
        Next


        Dim hWnd As IntPtr
        'Once the buffer is updated we have to update the form

#Disable Warning BC42016
        ' Reading Handle creates the window handle if the form has none yet.
        hWnd = _widget.Handle
#Enable Warning BC42016

        ' SendMessage is synchronous. It returns only after the widget's window procedure has
        ' handled the message.
        SendMessage(hWnd.ToInt32, KM_UPDATEWIDGET, 0, 0)

    End Function

    ''' <summary>
    ''' Each registered control first copies its buffer into the shared graphics. If any control is
    ''' still marked Changed after that, one PaintControls pass redraws every control.
    ''' </summary>
    Public Overridable Sub OnPaint(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim names As ArrayList = _events.Item("OnPaint")
        Dim paint As Boolean

        Dim i As Integer = 0
        ' Count is read again on every pass, so a control created by a handler while this loop
        ' runs is also dispatched in the same round. The other dispatchers below share this loop.
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnPaint(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                ' One repaint runs after all controls have handled the event, however many of them
                ' changed.
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    ''' <summary>
    ''' Image, label and button controls are all registered for click. The base KapControl.OnClick
    ''' does nothing, and Image does not override it.
    ''' </summary>
    Public Overridable Sub OnClick(ByVal sender As Object, _
                                    ByVal e As EventArgs)

        Dim names As ArrayList = _events.Item("OnClick")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnClick(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    Public Overridable Sub OnDoubleClick(ByVal sender As Object, _
                                    ByVal e As EventArgs)

        Dim names As ArrayList = _events.Item("OnDoubleClick")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnDoubleClick(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    Public Overridable Sub OnMouseDown(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim names As ArrayList = _events.Item("OnMouseDown")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnMouseDown(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    Public Overridable Sub OnMouseUp(ByVal sender As Object, _
                                     ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim names As ArrayList = _events.Item("OnMouseUp")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnMouseUp(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    ''' <summary>
    ''' Only button controls are registered for mouse move in CreateControl.
    ''' </summary>
    Public Overridable Sub OnMouseMove(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim names As ArrayList = _events.Item("OnMouseMove")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnMouseMove(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    Public Overridable Sub OnMouseWheel(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim names As ArrayList = _events.Item("OnMouseWheel")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnMouseWheel(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    ''' <summary>
    ''' Only buttons are registered for key events. The base control reacts to a key only when its
    ''' last mouse down, up or wheel hit it, so keyboard input follows the last mouse hit.
    ''' </summary>
    Public Overridable Sub OnKeyDown(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim names As ArrayList = _events.Item("OnKeyDown")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnKeyDown(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    Public Overridable Sub OnKeyUp(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim names As ArrayList = _events.Item("OnKeyUp")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnKeyUp(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    Public Overridable Sub OnKeyPress(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim names As ArrayList = _events.Item("OnKeyPress")
        Dim paint As Boolean

        Dim i As Integer = 0
        While i < names.Count

            ' Get the reference to the control
            Dim c As KapControl
            c = _controls.Item(names.Item(i))
            ' Let it do it's stuff
            c.OnKeyPress(sender, e)

            ' If the controol has changes and
            ' needs to be painted then paint
            ' everything in the manager
            If c.Changed Then
                paint = True
            End If

            ' Increment the counter
            i += 1

        End While

        If paint Then
            PaintControls()
        End If

    End Sub

    ''' <summary>
    ''' controlType is matched case-insensitively against image, label and button. An unknown type
    ''' or an existing name returns Nothing and changes nothing. A Nothing controlType or
    ''' controlName throws.
    ''' </summary>
    Public Function CreateControl(ByVal controlType As String, _
                                  ByVal controlName As String) As KapControl

        If Not _controls.Contains(controlName) Then

            Dim c As KapControl = Nothing
            Select Case controlType.ToLower
                Case "image"
                    c = New Image
                    ' Add the new control to the specific control events
                    CType(_events.Item("OnPaint"), ArrayList).Add(controlName)
                    CType(_events.Item("OnClick"), ArrayList).Add(controlName)
                    CType(_events.Item("OnDoubleClick"), ArrayList).Add(controlName)
                    CType(_events.Item("OnMouseDown"), ArrayList).Add(controlName)
                    CType(_events.Item("OnMouseUp"), ArrayList).Add(controlName)

                Case "label"
                    c = New Label
                    ' Add the new control to the specific control events
                    CType(_events.Item("OnPaint"), ArrayList).Add(controlName)
                    CType(_events.Item("OnClick"), ArrayList).Add(controlName)
                    CType(_events.Item("OnDoubleClick"), ArrayList).Add(controlName)
                    CType(_events.Item("OnMouseDown"), ArrayList).Add(controlName)
                    CType(_events.Item("OnMouseUp"), ArrayList).Add(controlName)

                Case "button"
                    c = New Button
                    ' Add the new control to the specific control events
                    CType(_events.Item("OnPaint"), ArrayList).Add(controlName)
                    CType(_events.Item("OnClick"), ArrayList).Add(controlName)
                    CType(_events.Item("OnDoubleClick"), ArrayList).Add(controlName)
                    CType(_events.Item("OnMouseDown"), ArrayList).Add(controlName)
                    CType(_events.Item("OnMouseUp"), ArrayList).Add(controlName)
                    CType(_events.Item("OnMouseMove"), ArrayList).Add(controlName)
                    CType(_events.Item("OnKeyDown"), ArrayList).Add(controlName)
                    CType(_events.Item("OnKeyUp"), ArrayList).Add(controlName)
                    CType(_events.Item("OnKeyPress"), ArrayList).Add(controlName)

            End Select

            ' Enabled and Visible default to False on a new control, so setting both True here
            ' marks it Changed, and the PaintControls call below draws it into its buffer for the
            ' first time.
            If Not c Is Nothing Then
                c.Name = controlName
                c.Manager = Me
                c.Widget = _widget
                c.WidgetGraphics = oGraphics
                c.Enabled = True
                c.Visible = True
                _controls.Add(controlName, c)
                ' Every successful creation triggers a full repaint and one update message to the
                ' widget.
                PaintControls()
                Return c

            Else

                Return Nothing

            End If

        Else

            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' Controls hold this same CGraphics object through WidgetGraphics, so none of them needs
    ''' updating here.
    ''' </summary>
    Public Sub ReInit(ByVal newControlBitmap As Drawing.Bitmap)

        oGraphics.ReInit(newControlBitmap)

    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose

        Dim n As DictionaryEntry

        Dim c As KapControl
        For Each n In _controls

            c = n.Value
            c.Dispose()

        Next

    End Sub

End Class

''' <summary>
''' Base painted control. Each control draws into its own bitmap buffer, and OutputBuffer copies
''' that buffer into the manager's shared CGraphics at X, Y. Changed marks the buffer for redraw,
''' and the manager clears the flag after each full paint.
''' </summary>
Public Class KapControl

    'Form Variables
    Private _name As String = "EvrevoControl"
    Protected _manager As KControlManager = Nothing
    Protected _widget As System.Windows.Forms.Form = Nothing
    Protected _wgfx As CGraphics = Nothing
    Protected _active As Boolean
    Protected _enabled As Boolean
    Protected _changed As Boolean

    Private _pointer As String = "Arrow"
    Private _x As Integer
    Private _y As Integer
    ''' <summary>
    ''' Width and Height start at 1 because the constructor creates a bitmap of this size, and a
    ''' Bitmap with a zero dimension throws ArgumentException.
    ''' </summary>
    Private _width As Integer = 1
    Private _height As Integer = 1
    Private _visible As Boolean
    Private _alpha As Integer = 255
    Private _cacheImages As Boolean = True
    Private _stretchImages As Boolean = True

    Protected _images As New Hashtable
    Protected _imageFileNames As New Hashtable
    Protected _colours As New Hashtable

    Private _shadowX As Integer
    Private _shadowY As Integer
    Private _shadowStyle As String = "None"

    Private _hitAreaType As String = "Rect"
    ''' <summary>
    ''' Kept equal to X, Y, Width and Height while _hitAreaAutoSize is True. SetHitArea fixes it and
    ''' stops the position and size setters from moving it until ResetHitArea is called.
    ''' </summary>
    Private _hitArea As New Rectangle
    Private _hitAreaAutoSize As Boolean = True

    'Internal Legacy Graphics Variables
    Protected _buffer As Bitmap = Nothing
    Protected _graphics As Graphics = Nothing
    Protected _gfxChanged As Boolean


#Region " Standard Control Properties "

    Public Property Name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal Value As String)
            Me._name = Value
        End Set
    End Property

    Public Property Manager() As KControlManager
        Get
            Return Me._manager
        End Get
        Set(ByVal Value As KControlManager)
            Me._manager = Value
        End Set
    End Property

    Public Property Widget() As System.Windows.Forms.Form
        Get
            Return Me._widget
        End Get
        Set(ByVal Value As System.Windows.Forms.Form)
            Me._widget = Value
        End Set
    End Property

    'Temporary - This has to be used because legacy
    '          - won't be supported after upgrade to 1.1?
    Public Property WidgetGraphics() As CGraphics
        Get
            Return Me._wgfx
        End Get
        Set(ByVal Value As CGraphics)
            Me._wgfx = Value
        End Set
    End Property

    Public Overridable Property Enabled() As Boolean
        Get
            Return Me._enabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> Me._enabled Then
                Me.Changed = True
            End If
            Me._enabled = Value
        End Set
    End Property

    Public Overridable Property Changed() As Boolean
        Get
            Return Me._changed
        End Get
        Set(ByVal Value As Boolean)
            Me._changed = Value
        End Set
    End Property

    Public Property X() As Integer 'As Field
        Get
            Return Me._x
        End Get
        Set(ByVal Value As Integer)
            If Value <> Me._x Then
                Me.Changed = True
            End If
            Me._x = Value
            If Me._hitAreaAutoSize Then
                Me._hitArea.X = Me._x
            End If
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return Me._y
        End Get
        Set(ByVal Value As Integer)
            If Value <> Me._y Then
                Me.Changed = True
            End If
            Me._y = Value
            If Me._hitAreaAutoSize Then
                Me._hitArea.Y = Me._y
            End If
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return Me._width
        End Get
        Set(ByVal Value As Integer)
            If Value <> Me._width Then
                Me.Changed = True
            End If
            Me._width = Value
            If Me._hitAreaAutoSize Then
                Me._hitArea.Width = Me._width
            End If
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return Me._height
        End Get
        Set(ByVal Value As Integer)
            If Value <> Me._height Then
                Me.Changed = True
            End If
            Me._height = Value
            If Me._hitAreaAutoSize Then
                Me._hitArea.Height = Me._height
            End If
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return Me._visible
        End Get
        Set(ByVal Value As Boolean)
            If Value <> Me._visible Then
                Me.Changed = True
            End If
            Me._visible = Value
        End Set
    End Property

    Public Property Alpha() As Integer
        Get
            Return Me._alpha
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 AndAlso Value <= 255 Then
                Me._alpha = Value
            ElseIf Value < 0 Then
                Me._alpha = 0
            ElseIf Value > 255 Then
                Me._alpha = 255
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting this to either value discards all cached bitmaps. Turning caching on reloads with
    ''' Image.FromFile only, so an http path added through SetImage is not cached again, and a
    ''' failed load leaves that name without a bitmap. Changed is not set here.
    ''' </summary>
    Public Property CacheImages() As Boolean
        Get
            Return Me._cacheImages
        End Get
        Set(ByVal Value As Boolean)
            ' Changed via ".CacheImages = bCacheImages"
            Me._cacheImages = Value
            ' Break any already-cached images
            Me._images.Clear()
            If Value Then
                ' Load image-data
                Dim n As DictionaryEntry
                Dim image As System.Drawing.Bitmap

                For Each n In Me._imageFileNames
                    Try
                        image = System.Drawing.Image.FromFile(n.Value)
                        Me._images.Add(n.Key, image)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End Set
    End Property

    Public Property StretchImages() As Boolean
        Get
            Return Me._stretchImages
        End Get
        Set(ByVal Value As Boolean)
            If Value <> Me._stretchImages Then
                Me.Changed = True
            End If
            Me._stretchImages = Value
        End Set
    End Property

#End Region

#Region " Standard Control Image Properties "

    ''' <summary>
    ''' Returns a Bitmap when CacheImages is True and the path string otherwise, so callers must
    ''' check which one they got. Unlike Image.Source, setting it does not mark the control Changed.
    ''' </summary>
    Public Property Image() As Object
        Get
            If Me.CacheImages Then
                Return Me.GetImage("Image")
            Else
                Return Me.GetImageFileName("Image")
            End If
        End Get
        Set(ByVal Value As Object)
            Me.SetImage("Image", CType(Value, String))

            ' Set up default image draw colour
            If Not Me._colours.Contains("Image") Then
                Me._colours.Add("Image", New Color(255, 0, 0, 0))
            End If
        End Set
    End Property

    Public ReadOnly Property ImageColor() As Color ' As Field
        Get
            If Me._colours.Contains("Image") Then
                Return Me._colours.Item("Image")
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region " Hit Testing & Mouse Tracking "

    ''' <summary>
    ''' Matching is case-sensitive. Any value other than Rect, Circle or Ellipse, including Nothing,
    ''' is stored as Rect.
    ''' </summary>
    Public Property HitAreaType() As String ' As Field
        Get
            Return Me._hitAreaType
        End Get
        Set(ByVal Value As String)
            Select Case Value
                Case "Rect"
                    Me._hitAreaType = Value
                Case "Circle"
                    Me._hitAreaType = Value
                Case "Ellipse"
                    Me._hitAreaType = Value
                Case Else
                    Me._hitAreaType = "Rect"
            End Select
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Runs before any property is set, so the hit area and buffer start at 0, 0 with the 1 by 1
    ''' default size. CheckBuffer resizes the buffer once Width or Height change.
    ''' </summary>
    Public Sub New()


        Me.ResetHitArea()

        'Legacy
        Me._buffer = New Bitmap(Me.Width, Me.Height)
        Me._graphics = System.Drawing.Graphics.FromImage(Me._buffer)
        Me._graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

    End Sub


    Public Sub Dispose()
    End Sub

#Region " Image Functions "

    ''' <summary>
    ''' The path is stored even when loading fails. A bitmap already cached under the same name is
    ''' kept if the new one fails to load. Returns False only when caching is on and nothing loaded.
    ''' With caching off it returns True without touching the file.
    ''' </summary>
    Public Function SetImage(ByVal imageName As String, _
                             ByVal imageFilePath As String) As Boolean

        ' Add or update filename array
        If Not Me._imageFileNames.Contains(imageName) Then
            Me._imageFileNames.Add(imageName, imageFilePath)
        Else
            Me._imageFileNames.Item(imageName) = imageFilePath
        End If

        ' Avoid caching image in memory if CacheImages is set to false
        If Me.CacheImages Then

            Dim image As Bitmap = Nothing

            ' Find location of image data
            Dim protocol As String = imageFilePath.Split(":")(0)
            Dim location As String = IIf(protocol = "http", "remote", "local")

            Select Case location

                Case "local" 'Loading from a local file

                    Try
                        ' Image.FromFile keeps the file locked until the bitmap is disposed.
                        image = System.Drawing.Image.FromFile(imageFilePath)
                    Catch ex As Exception
                    End Try

                Case "remote" ' Loading from web

                    Try
                        ' WebRequest.Create throws on a string that is not a valid URI. That
                        ' error, and any download or decode error, ends in the empty Catch with
                        ' image still Nothing.
                        ' The response is closed once read, so the connection is free again; the
                        ' bitmap is a copy, as an image read from a stream needs that stream open.
                        Dim request As Net.WebRequest = System.Net.WebRequest.Create(imageFilePath)
                        Using response As Net.WebResponse = request.GetResponse(), downloaded As System.Drawing.Image = System.Drawing.Image.FromStream(response.GetResponseStream)
                            image = New Bitmap(downloaded)
                        End Using
                    Catch ex As Exception
                    End Try

            End Select

            If image Is Nothing Then
                ' Image registered but not loaded 
                ' into memory   (PLACEHOLDERIMAGE)
                Return False
            Else
                If Not Me._images.Contains(imageName) Then
                    Me._images.Add(imageName, image)
                Else
                    Me._images.Item(imageName) = image
                End If
                Return True
            End If

        Else
            ' Don't do anything.  Return true - 
            ' assume image will load, or not.

            Return True '(If the file doesn't exist, 
            '         PLACEHOLDERIMAGE should be drawn in it's place)

        End If

    End Function

    ''' <summary>
    ''' With caching off, the file is read again on every call. A missing or unreadable file gives
    ''' Nothing, as the cached path does for an unknown name, so the caller draws no image.
    ''' </summary>
    Public Function GetImage(ByVal imageName As String) As System.Drawing.Bitmap
        If Me.CacheImages Then
            ' Return the cached image data.
            If Me._images.Contains(imageName) Then
                Return Me._images.Item(imageName)
            Else
                Return Nothing
            End If
        Else
            ' Retrieve the filename and load in the image
            Dim fileName As String = Me.GetImageFileName(imageName)
            If Not fileName Is Nothing Then
                Dim image As System.Drawing.Bitmap = Nothing
                Try
                    image = System.Drawing.Image.FromFile(fileName)
                Catch ex As Exception
                End Try
                If Not image Is Nothing Then
                    Return image
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End If

    End Function

    Public Function GetImageFileName(ByVal imageName As String) As String
        If Me._imageFileNames.Contains(imageName) Then
            Return Me._imageFileNames.Item(imageName)
        End If
        Return Nothing
    End Function

#End Region

#Region " Hit Testing & Mouse-Tracking Functions "

    ''' <summary>
    ''' Both edges count as hits. With a hit area at X 10 and Width 20, x from 10 to 30 is accepted,
    ''' which is 21 columns. Coordinates are in the same space as X and Y.
    ''' </summary>
    Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As Boolean

        ' Variables for hit areas
        Dim intRX1 As Integer
        Dim intRX2 As Integer
        Dim intRY1 As Integer
        Dim intRY2 As Integer

        Select Case Me._hitAreaType

            Case "Rect"

                ' Update rect variables
                intRX1 = Me._hitArea.X
                intRX2 = Me._hitArea.X + Me._hitArea.Width
                intRY1 = Me._hitArea.Y
                intRY2 = Me._hitArea.Y + Me._hitArea.Height

                ' Check hit
                If (x >= intRX1) And (x <= intRX2) Then
                    If (y >= intRY1) And (y <= intRY2) Then
                        Return True
                    End If
                End If

                Return False

            Case "Circle", "Ellipse"

                ' Inside the ellipse that fills the hit area (a circle when the area is square)
                Dim rx As Double = Me._hitArea.Width / 2
                Dim ry As Double = Me._hitArea.Height / 2
                Return ((x - Me._hitArea.X - rx) / rx) ^ 2 + ((y - Me._hitArea.Y - ry) / ry) ^ 2 <= 1

        End Select

    End Function

    Public Sub ResetHitArea()
        ' Change to autosize
        '  and set the hit area to the bounds of the control
        Me._hitAreaAutoSize = True
        Me._hitArea = New Rectangle(Me.X, Me.Y, Me.Width, Me.Height)
    End Sub

    Public Sub SetHitArea(ByVal x As Integer, _
                          ByVal y As Integer, _
                          ByVal w As Integer, _
                          ByVal h As Integer)

        ' Set to false, stops the default hit-area
        ' from being overwritten
        Me._hitAreaAutoSize = False
        Me._hitArea = New Rectangle(x, y, w, h)

    End Sub

#End Region

#Region " Legacy Graphics Functions "

    ''' <summary>
    ''' Draws at the buffer origin at the image's own pixel size, because intDestX and intDestY stay
    ''' 0. StretchImages is not consulted, and anything beyond the buffer's Width and Height is cut
    ''' off.
    ''' </summary>
    Protected Function DrawImage(ByVal image As System.Drawing.Bitmap, _
                                 ByVal g As System.Drawing.Graphics, _
                                 ByVal name As String) As Boolean

        Dim intDestX As Integer

        Dim intDestY As Integer

        If Not image Is Nothing Then

            Try
                g.DrawImage(image, _
                             New Rectangle(intDestX, intDestY, image.Width, image.Height), _
                             0, 0, _
                             image.Width, _
                             image.Height, _
                             GraphicsUnit.Pixel)
            Catch ex As Exception
            End Try

            'Return True if image was drawn
            Return True

        Else
            ' Return False if image wasn't drawn
            'PLACEHOLDERIMAGE code START 
            Return False 'PLACEHOLDERIMAGE code STOP 
        End If

    End Function

    ' Legacy Code  (gfx-buffer)*
    Protected Sub OutputBuffer()

        ' Copies the whole buffer, including pixels left transparent by CheckBuffer's clear, to
        ' the control's position in the shared graphics.
        Me._wgfx.DrawImage(Me._buffer, _
                           Me.X, _
                           Me.Y)

    End Sub

    ' Legacy Code  (gfx-buffer)
    Protected Sub CheckBuffer()

        'Current dimensions
        Dim intW As Integer = Me.Width
        ' The bitmap is reallocated only when the size changed. Otherwise the same bitmap is
        ' reused and cleared to fully transparent black.
        Dim intH As Integer = Me.Height

        'Reinit if dimensions have been changed
        If _
          Me._buffer.Width <> intW Or _
          Me._buffer.Height <> intH Then

            'Reinit buffer
            Me._buffer = New Bitmap(intW, intH)
            ' A new Graphics is needed because the old one still draws into the replaced bitmap.
            Me._graphics = System.Drawing.Graphics.FromImage(Me._buffer)

        End If

        'Clear buffer
        Me._graphics.Clear(System.Drawing.Color.FromArgb(0, 0, 0, 0))

    End Sub

    ' Legacy Code  (gfx-buffer)
    Protected Sub BufferImages(ByVal ParamArray images() As String)

        Dim i As String

        For Each i In images

            Me.DrawImage(Me.GetImage(i), Me._graphics, i)

        Next

    End Sub

#End Region

#Region " Default Control Events "

    ''' <summary>
    ''' The buffer is redrawn only while Changed is True. Otherwise the last drawing is copied out
    ''' again unchanged.
    ''' </summary>
    Public Overridable Sub PaintControl(ByVal NOPAINT As Boolean)

        If Me.Changed Then
            ' Check that the buffer is valid.
            Me.CheckBuffer()
            ' Draw the default image into the buffer.
            Me.BufferImages(New String() {"Image"})
        End If
        ' Draw the buffer on the screen.
        ' (on NOPAINT it really draws the buffer into the widget's 
        '           buffer ready for a forece repaint)
        Me.OutputBuffer()

    End Sub

    Public Overridable Sub OnPaint(ByVal sender As Object, _
                                   ByVal e As PaintEventArgs)

        Me.PaintControl(False)

    End Sub

    Public Overridable Sub OnClick(ByVal sender As Object, _
                                   ByVal e As EventArgs)

    End Sub

    Public Overridable Sub OnDoubleClick(ByVal sender As Object, _
                                         ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' _active follows the latest press or release. A press outside followed by a release inside
    ''' still ends active.
    ''' </summary>
    Public Overridable Sub OnMouseDown(ByVal sender As Object, _
                                       ByVal e As MouseEventArgs)

        If Me.HitTest(e.X, e.Y) Then
            Me._active = True
        Else
            Me._active = False
        End If

    End Sub

    Public Overridable Sub OnMouseUp(ByVal sender As Object, _
                                     ByVal e As MouseEventArgs)

        If Me.HitTest(e.X, e.Y) Then
            Me._active = True
        Else
            Me._active = False
        End If

    End Sub

    Public Overridable Sub OnMouseEnter(ByVal sender As Object, _
                                        ByVal e As EventArgs)

    End Sub

    Public Overridable Sub OnMouseLeave(ByVal sender As Object, _
                                        ByVal e As EventArgs)

    End Sub

    Public Overridable Sub OnMouseMove(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Public Overridable Sub OnMouseHover(ByVal sender As Object, _
                                        ByVal e As EventArgs)

    End Sub

    Public Overridable Sub OnMouseWheel(ByVal sender As Object, _
                                        ByVal e As MouseEventArgs)

        If Me.HitTest(e.X, e.Y) Then
            Me._active = True
            Me._widget.Invalidate(New Rectangle(Me.X, Me.Y, Me.Width, Me.Height))
            Me._widget.Update()
        Else
            Me._active = False
        End If

    End Sub

    Public Overridable Sub OnKeyDown(ByVal sender As Object, _
                                     ByVal e As Windows.Forms.KeyEventArgs)
        If Me._active Then
            ' Update paints the invalidated area at once. That raises the form's Paint event,
            ' which re-enters the manager's OnPaint while the key dispatch is still running.
            Me._widget.Invalidate(New Rectangle(Me.X, Me.Y, Me.Width, Me.Height))
            Me._widget.Update()
        End If
    End Sub

    Public Overridable Sub OnKeyUp(ByVal sender As Object, _
                                   ByVal e As Windows.Forms.KeyEventArgs)
        If Me._active Then
            Me._widget.Invalidate(New Rectangle(Me.X, Me.Y, Me.Width, Me.Height))
            Me._widget.Update()
        End If

    End Sub

    Public Overridable Sub OnKeyPress(ByVal sender As Object, _
                                      ByVal e As Windows.Forms.KeyPressEventArgs)
        If Me._active Then
            Me._widget.Invalidate(New Rectangle(Me.X, Me.Y, Me.Width, Me.Height))
            Me._widget.Update()
        End If
    End Sub

#End Region

End Class

''' <summary>
''' Control that shows the single image registered under the name Image.
''' </summary>
Public Class Image
    Inherits KapControl

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns a Bitmap when caching is on and the path string when it is off. Changed is set only
    ''' when the path differs from the stored one, so assigning the same path again does not redraw,
    ''' even if the file's contents changed.
    ''' </summary>
    Public Property Source() As Object
        Get
            If Me.CacheImages Then
                Return Me.GetImage("Image")
            Else
                Return Me.GetImageFileName("Image")
            End If
        End Get
        Set(ByVal Value As Object)

            If Not Me.GetImageFileName("Image") = Value Then
                Me.Changed = True
            End If

            Me.SetImage("Image", CType(Value, String))


            ' Set up default image draw colour
            If Not Me._colours.Contains("Image") Then
                Me._colours.Add("Image", New Color(255, 0, 0, 0))
            End If
        End Set
    End Property

    Public Overrides Sub PaintControl(ByVal NOPAINT As Boolean)

        ' Skips the redraw when there is no source or the control is hidden. With caching on,
        ' Source goes through GetImage, so a path that failed to load counts as no source.
        ' A hidden control's buffer isn't drawn on the screen either.
        If Me.Changed AndAlso Not Me.Source Is Nothing AndAlso Me.Visible Then
            ' Check that the buffer is valid.
            Me.CheckBuffer()
            ' Draw the default image into the buffer.
            Me.BufferImages(New String() {"Image"})
        End If
        ' Draw the buffer on the screen.
        ' (on NOPAINT it really draws the buffer into the widget's 
        '           buffer ready for a forece repaint)
        If Me.Visible Then Me.OutputBuffer()

    End Sub

    Public Overrides Sub OnPaint(ByVal sender As Object, _
                                   ByVal e As PaintEventArgs)

        Me.PaintControl(False)

    End Sub

End Class

End Namespace
