' Shows a vertical, scrollable list of ToolBoxItem controls inside _GroupPanel, with at most one
' item selected and at most one highlighted at a time. Item clicks, double-clicks and drags are
' turned into ItemSelected events, ItemActivate events and Copy drag operations, each carrying a
' ToolBoxEventArgs with the item's Id, Index and ObjectReference. AddItem places each new item
' below the last one, hooks its events to the pane's handlers, selects it and rechecks whether the
' scroll buttons should be enabled. Pressing a scroll button scrolls one step at once. The shared
' _timer then repeats the step until mouse up calls EndAllMovements. An item's position in _items
' is its Index, so RemoveItem renumbers the remaining items and lays them out again.
Imports gfThemes

<System.ComponentModel.ToolboxItem(True)> Partial Public Class ToolboxPane

#Region " Private Declarations "
    'event
    Event ItemSelected As ToolboxEventHandler
    Event ItemDrag As EventHandler
    ''' <summary>
    ''' Raised with the item as sender by OnItemDoubleClick, but with the pane as sender through
    ''' ActivateItem, so handlers should not rely on the sender's type.
    ''' </summary>
    Event ItemActivate As ToolboxEventHandler

    'theme
    Private _buttonColor As System.Drawing.Color = SystemColors.Control
    ''' <summary>
    ''' When BackColor or ForeColor changes, OnChangeBackColor and OnChangeForeColor replace this
    ''' brush and _textBrush with new brushes in the new colors.
    ''' </summary>
    Private _backgroundBrush As New SolidBrush(SystemColors.Control)
    Private _selectionBrush As New SolidBrush(SystemColors.ControlLight)
    Private _textBrush As New SolidBrush(SystemColors.ControlText)
    Private _itemHooverBrush As New SolidBrush(SystemColors.Control)
    ''' <summary>
    ''' The hover and selection border styles are exposed through ItemHoverBorder and
    ''' ItemSelectionBorder, whose setters repaint the whole pane and its children.
    ''' </summary>
    Private _itemHoverBorder As Border3DStyle = Border3DStyle.Raised
    Private _itemSelectionBorder As Border3DStyle = Border3DStyle.SunkenInner

    'layout
    Private _vOffset As Integer = 2
    ''' <summary>
    ''' Each item starts at this left inset, and its width is the panel's client width minus twice
    ''' this value: a 200-pixel panel gives 196. _vOffset is both the vertical gap between items and
    ''' the step passed to each item's ScrollUp and ScrollDown.
    ''' </summary>
    Private _hOffset As Integer = 2
    Private Const _hMargin As Integer = 2
    Private Const _vMargin As Integer = 2
    Private _allowSelection As Boolean = True
    Private _allowItemDrop As Boolean = True

    'scrolling
    Private _scrollDelayInterval As Integer = 300
    ''' <summary>
    ''' After a button press the timer first waits _scrollDelayInterval (300 ms). _timer_Tick then
    ''' switches it to this 50 ms repeat, so holding a button gives one step, a pause, and then
    ''' about twenty steps a second.
    ''' </summary>
    Private _scrollTickInterval As Integer = 50
    Private _moveTickInterval As Integer = 20
    Private _moveStep As Integer = 16
    Private _scrollButtonWidth As Integer = 20
    Private _scrollButtonOffset As Integer = 2
    Private _selectedTabIndex As Integer = -1

    'scrollbuttons
    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    Private _scrollUpButtonMouseDown As Boolean = False
    ''' <summary>
    ''' _timer_Tick reads these flags, and the up flag wins if both are set. Only EndAllMovements
    ''' clears them.
    ''' </summary>
    Private _scrollDownButtonMouseDown As Boolean = False
    Private _moveTabDown As Boolean = False
    Private _moveTabUp As Boolean = False
    'private members
    Private _font As Font = New System.Drawing.Font("Microsoft Sans Serif", 7, System.Drawing.FontStyle.Regular)
    ''' <summary>
    ''' The order of this list sets each item's Index. Every entry is also a child control of
    ''' _GroupPanel.
    ''' </summary>
    Private _items As ArrayList = New ArrayList()

    Private moTheme As gfThemes.gfTheme
    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
#End Region

    ''' <summary>
    ''' InitializeComponent runs here, so members that reach _GroupPanel, the scroll buttons, _timer
    ''' or _ToolTip rely on the constructor having finished.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region " Public Properties "

    '------=------=------=------=------=------=------=------=------=------=------=------=------=------------
    ' Name:         Theme    Protocol added: ?
    ' Description:  Define the "Look and feel" of the taskpane
    '------=------=------=------=------=------=------=------=------=------=------=------=------=------------
    Public Property Theme() As gfTheme
        Get
            Return moTheme
        End Get
        Set(ByVal Value As gfTheme)
            moTheme = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the brush and copies its color to _GroupPanel.BackColor. Unlike the color setters it
    ''' does not invalidate the control.
    ''' </summary>
    Public WriteOnly Property BackgroundBrush() As System.Drawing.SolidBrush
        Set(ByVal Value As System.Drawing.SolidBrush)
            _backgroundBrush = Value
            _GroupPanel.BackColor = Value.Color
        End Set
    End Property

    Public Property SelectionBrush() As System.Drawing.SolidBrush
        Get
            Return _selectionBrush
        End Get
        Set(ByVal Value As System.Drawing.SolidBrush)
            _selectionBrush = Value
        End Set
    End Property

    ''' <summary>
    ''' These brush setters swap the brush without invalidating, so the new brush shows only at the
    ''' next repaint. ItemHooverColor and SelectionColor do invalidate.
    ''' </summary>
    Public Property ItemHooverBrush() As System.Drawing.SolidBrush
        Get
            Return _itemHooverBrush
        End Get
        Set(ByVal Value As System.Drawing.SolidBrush)
            _itemHooverBrush = Value
        End Set
    End Property

    Public Property TextBrush() As System.Drawing.SolidBrush
        Get
            Return _textBrush
        End Get
        Set(ByVal Value As System.Drawing.SolidBrush)
            _textBrush = Value
        End Set
    End Property

    Private ReadOnly Property VisibleListHeight() As Integer
        Get
            Return _GroupPanel.ClientRectangle.Height - 4
        End Get
    End Property

    ''' <summary>
    ''' When False, SelectItem neither changes selection nor raises ItemSelected, so clicks, drags
    ''' and AddItem leave every item's Selected flag as it is.
    ''' </summary>
    Public Property AllowSelection() As Boolean
        Get
            Return _allowSelection
        End Get
        Set(ByVal Value As Boolean)
            _allowSelection = Value
        End Set
    End Property
    ''' <summary>
    ''' Checked only in OnItemDrag. When False, dragging an item neither selects it nor starts a
    ''' drag.
    ''' </summary>
    Public Property AllowItemDrop() As Boolean
        Get
            Return _allowItemDrop
        End Get
        Set(ByVal Value As Boolean)
            _allowItemDrop = Value
        End Set
    End Property
    ''' <summary>
    ''' Passes straight through to _ToolTip.Active, which turns tooltips on and off for the whole
    ''' ToolTip component.
    ''' </summary>
    Public Property ActivateToolTip() As Boolean
        Get
            Return _ToolTip.Active
        End Get
        Set(ByVal Value As Boolean)
            _ToolTip.Active = Value
        End Set
    End Property

    Public Property ItemHoverBorder() As Border3DStyle
        Get
            Return _itemHoverBorder
        End Get
        Set(ByVal Value As Border3DStyle)
            _itemHoverBorder = Value
            Me.Invalidate(True)
        End Set
    End Property
    Public Property ItemSelectionBorder() As Border3DStyle
        Get
            Return _itemSelectionBorder
        End Get
        Set(ByVal Value As Border3DStyle)
            _itemSelectionBorder = Value
            Me.Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the color of whatever brush is current, so it also reflects a brush set
    ''' through SelectionBrush. The setter always builds a new brush.
    ''' </summary>
    Public Property SelectionColor() As Color
        Get
            Return _selectionBrush.Color
        End Get
        Set(ByVal Value As Color)
            _selectionBrush = New SolidBrush(Value)
            Me.Invalidate(True)
        End Set
    End Property

    Public Property ItemHooverColor() As Color
        Get
            Return _itemHooverBrush.Color
        End Get
        Set(ByVal Value As Color)
            _itemHooverBrush = New SolidBrush(Value)
            Me.Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' The color is copied to both scroll buttons as well as stored.
    ''' </summary>
    Public Property ButtonColor() As Color
        Get
            Return _buttonColor
        End Get
        Set(ByVal Value As Color)
            _buttonColor = Value
            btnScrollDown.BackColor = Value
            btnScrollUp.BackColor = Value
            Me.Invalidate(True)
        End Set
    End Property

    Public Property MovementTickInterval() As Integer
        Get
            Return _moveTickInterval
        End Get
        Set(ByVal Value As Integer)
            _moveTickInterval = Value
        End Set
    End Property

    Public Property BorderStyle() As BorderStyle
        Get
            Return _GroupPanel.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            _GroupPanel.BorderStyle = Value
        End Set
    End Property

    Private Shared _captionFormat As StringFormat

    ''' <summary>
    ''' Created on first use and shared by every pane: text is aligned to the near edge horizontally
    ''' and centered vertically. Because the same object is returned each time, any change a caller
    ''' makes to it affects all panes.
    ''' </summary>
    Public Shared ReadOnly Property CaptionAlignment() As StringFormat
        Get
            If _captionFormat Is Nothing Then
                _captionFormat = New StringFormat()
                _captionFormat.Alignment = StringAlignment.Near
                _captionFormat.LineAlignment = StringAlignment.Center
            End If
            Return _captionFormat
        End Get
    End Property
    ''' <summary>
    ''' Returns the Id of the first item flagged Selected. It returns an empty string when none is
    ''' selected.
    ''' </summary>
    Public ReadOnly Property SelectedItemId() As String
        Get
            If _allowSelection Then
                For Each item As ToolBoxItem In _items
                    If item.Selected Then
                        Return item.Id
                    End If
                Next
                Return ""
            End If
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Runs on either button's mouse up. It stops the timer, shows both buttons and clears all
    ''' movement flags, so a tick that is already queued finds no flag and stops the timer.
    ''' </summary>
    Private Sub EndAllMovements()
        StopTimer()
        btnScrollUp.Visible = True
        btnScrollDown.Visible = True
        _scrollUpButtonMouseDown = False
        _scrollDownButtonMouseDown = False
        _moveTabDown = False
        _moveTabUp = False
    End Sub

    ''' <summary>
    ''' The interval is set before Start, so the first tick of a press waits the full delay.
    ''' </summary>
    Private Sub StartTimer(ByVal interval As Integer)
        _timer.Interval = interval
        _timer.Start()
    End Sub

    Private Sub StopTimer()
        _timer.Stop()
    End Sub

    ''' <summary>
    ''' The sender must be a ToolBoxItem: CType throws InvalidCastException for any other type and
    ''' lets Nothing through, and Nothing is then ignored.
    ''' </summary>
    Public Sub ActivateItem(ByVal sender As Object, ByVal e As EventArgs)
        OnItemActivate(sender, e)
    End Sub

    ''' <summary>
    ''' Raises ItemActivate with the pane, not the item, as sender.
    ''' </summary>
    Private Sub OnItemActivate(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolBoxItem = CType(sender, ToolBoxItem)
        If Not item Is Nothing Then
            Dim args As New ToolBoxEventArgs(item.Id, item.Index, item.ObjectReference)
            RaiseEvent ItemActivate(Me, args)
        End If
    End Sub
    ''' <summary>
    ''' Selects the item first, so ItemSelected fires before the drag begins. The drag data is a
    ''' ToolBoxEventArgs, which drop targets must ask for by that type, and only the Copy effect is
    ''' offered.
    ''' </summary>
    Private Sub OnItemDrag(ByVal sender As Object, ByVal e As EventArgs)
        If _allowItemDrop Then
            Dim item As ToolBoxItem = CType(sender, ToolBoxItem)
            If Not item Is Nothing Then
                SelectItem(item)
                Dim args As New ToolBoxEventArgs(item.Id, item.Index, item.ObjectReference)
                item.DoDragDrop(args, DragDropEffects.Copy)
            End If
        End If
    End Sub

    Private Sub OnSelectItem(ByVal sender As Object, ByVal e As EventArgs)

        Dim item As ToolBoxItem = CType(sender, ToolBoxItem)
        If Not item Is Nothing Then
            Dim args As New ToolBoxEventArgs(item.Id, item.Index, item.ObjectReference)
            RaiseEvent ItemSelected(Me, args)
        End If
    End Sub
    ''' <summary>
    ''' Keeps _GroupPanel and _backgroundBrush in line with the pane's BackColor. OnChangeForeColor
    ''' does the same for the text color.
    ''' </summary>
    Private Sub OnChangeBackColor(ByVal sender As Object, ByVal e As EventArgs)
        _GroupPanel.BackColor = Me.BackColor
        _backgroundBrush = New SolidBrush(Me.BackColor)
        Me.Invalidate(True)
    End Sub
    Private Sub OnChangeForeColor(ByVal sender As Object, ByVal e As EventArgs)
        _GroupPanel.ForeColor = Me.ForeColor
        _textBrush = New SolidBrush(Me.ForeColor)
        Me.Invalidate(True)
    End Sub

    Public ReadOnly Property ItemsCount() As Integer
        Get
            Return _items.Count
        End Get
    End Property


    ''' <summary>
    ''' ToArray builds a new array on every call, so code such as Me.Items(index) copies the whole
    ''' list just to reach one item.
    ''' </summary>
    Public ReadOnly Property Items() As ToolBoxItem()
        Get
            Return _items.ToArray(GetType(ToolBoxItem))
        End Get
    End Property


    ''' <summary>
    ''' oImage is passed ByRef straight to the ToolBoxItem constructor. The return value is the new
    ''' item's Index, which is its position in _items.
    ''' </summary>
    Public Function AddItem(ByVal caption As String, ByVal id As String, ByVal descr As String, ByRef oImage As System.Drawing.Image, ByVal reference_object As Object, ByVal bIconRight As Boolean) As Integer
        Dim item As ToolBoxItem
        Dim i As Integer

        item = New ToolBoxItem(caption, id, descr, oImage, Me, reference_object, bIconRight, ToolTip)
        i = _vOffset
        If _items.Count > 0 Then
            ' The new item sits _vOffset below the previous item's current Bottom. For example, a
            ' previous Bottom of 40 gives a Top of 42. Because the current position is used, items
            ' added after scrolling follow on from the scrolled layout.
            i += Me.Items(_items.Count - 1).Bottom
        End If
        item.Left = _hOffset
        item.Top = i
        item.Width = _GroupPanel.ClientRectangle.Width - 2 * _hOffset
        AddHandler item.ItemDrag, AddressOf Me.OnItemDrag
        AddHandler item.ItemClick, AddressOf Me.OnItemClick
        AddHandler item.ItemDoubleClick, AddressOf Me.OnItemDoubleClick
        AddHandler item.ItemHighlighted, AddressOf Me.OnItemHighlighted
        AddHandler item.ItemUnHighlighted, AddressOf Me.OnItemUnHighlighted
        ' ArrayList.Add returns the position of the new entry, which becomes the item's Index and
        ' matches the numbering that RenumberItems keeps.
        Dim index As Integer = _items.Add(item)
        item.Index = index
        item.Visible = True
        _GroupPanel.Controls.Add(item)
        ' Each new item becomes the selected one, and ItemSelected fires when selection is
        ' allowed.
        SelectItem(item)
        UpdateButtonsEnable()
        Return index
    End Function
    ''' <summary>
    ''' A linear scan by Id. AddItem does not check Ids, so two items can share one.
    ''' </summary>
    Public Function ContainsItem(ByVal id As String) As Boolean
        For Each item As ToolBoxItem In _items
            If item.Id = id Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Passes _vOffset to every item's ScrollUp, then rechecks the buttons. When canScrollUp is
    ''' False it returns False and changes nothing, so a held button keeps ticking harmlessly until
    ''' mouse up.
    ''' </summary>
    Public Function ScrollUpItems() As Boolean
        Dim item As ToolBoxItem
        If canScrollUp() Then
            For Each item In _items
                item.ScrollUp(_vOffset)
            Next
            UpdateButtonsEnable()
            _GroupPanel.Invalidate()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Mirrors ScrollUpItems, guarded by canScrollDown and calling each item's ScrollDown with
    ''' _vOffset.
    ''' </summary>
    Public Function ScrollDownItems() As Boolean
        Dim item As ToolBoxItem
        If canScrollDown() Then
            For Each item In _items
                item.ScrollDown(_vOffset)
            Next
            UpdateButtonsEnable()
            _GroupPanel.Invalidate()
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Stacks the items again from the top, with each Top at the previous Top plus Height plus
    ''' _vOffset. Heights of 30 and 30 give Tops of 2 and 34. Any scroll offset is therefore
    ''' discarded.
    ''' </summary>
    Public Sub LayoutItems()
        Dim i As Integer
        Dim y As Integer = _vOffset
        Dim items As ToolBoxItem() = Me.Items
        For i = 0 To items.Length - 1
            items(i).Top = y
            y += items(i).Height + _vOffset
        Next
    End Sub

    ''' <summary>
    ''' Out-of-range indexes are ignored. The item's own Remove runs before it leaves _items.
    ''' Renumbering comes before layout, so Index values already match list positions when items are
    ''' moved.
    ''' </summary>
    Public Sub RemoveItem(ByVal index As Integer)
        If index >= 0 And index < _items.Count() Then
            Dim item As ToolBoxItem = Me.Items(index)
            item.Remove()
            _items.Remove(item)
            RenumberItems()
            LayoutItems()
        End If
    End Sub


#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Makes Index equal list position again after a removal. With three items, removing index 1
    ''' turns the old index 2 into 1.
    ''' </summary>
    Private Sub RenumberItems()
        Dim i As Integer
        Dim item As ToolBoxItem
        For i = 0 To _items.Count - 1
            item = _items.Item(i)
            item.Index = i
        Next
    End Sub

    Private Function GetItemAt(ByVal y As Integer) As ToolBoxItem
        Dim i As Integer
        Dim item As ToolBoxItem
        Dim index As Integer = -1
        For i = 0 To _items.Count - 1
            item = CType(_items.Item(i), ToolBoxItem)
            If item.Top < y And item.Bottom > y Then
                index = i
            End If
        Next
        If index >= 0 Then
            item = CType(_items.Item(index), ToolBoxItem)
            Return item
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Counts an item only if its whole Bounds lie inside the panel's client area, so a partly
    ''' hidden item does not count. It returns -1 when no item is fully shown.
    ''' </summary>
    Private Function GetFirstVisibleItem() As Integer
        Dim i As Integer
        Dim items As ToolBoxItem()
        Dim visibleArea As Rectangle
        Dim firstVisible As Integer = -1
        items = Me.Items
        visibleArea = _GroupPanel.ClientRectangle
        For i = 0 To items.Length - 1
            If visibleArea.Contains(items(i).Bounds) Then
                firstVisible = i
                Exit For
            End If
        Next
        Return firstVisible
    End Function

    ''' <summary>
    ''' Same full-containment test as GetFirstVisibleItem, scanning from the end of the list to find
    ''' the last fully shown item.
    ''' </summary>
    Private Function GetLastVisibleItem() As Integer
        Dim i As Integer
        Dim items As ToolBoxItem()
        Dim visibleArea As Rectangle
        Dim lastVisible As Integer = -1
        items = Me.Items
        visibleArea = _GroupPanel.ClientRectangle
        For i = items.Length - 1 To 0 Step -1
            If visibleArea.Contains(items(i).Bounds) Then
                lastVisible = i
                Exit For
            End If
        Next
        Return lastVisible
    End Function

    ''' <summary>
    ''' Sums the item heights plus a fixed 2 pixels between neighbours. Three items of 30 give 30*3
    ''' + 2*2 = 94.
    ''' </summary>
    Private Function getItemsHeight() As Integer
        Dim i As Integer
        Dim height As Integer
        Dim items As ToolBoxItem() = Me.Items
        height = 0
        For i = items.Length - 1 To 0 Step -1
            height += items(i).Height
            If i > 0 Then
                height += 2
            End If
        Next
        Return height
    End Function


    ''' <summary>
    ''' Passing Nothing clears every highlight. Only the bounds of items whose state changes are
    ''' invalidated, although the target item is repainted even if it was already highlighted.
    ''' </summary>
    Private Sub HighLightItem(ByVal item As ToolBoxItem)
        For Each o As ToolBoxItem In _items
            If item Is o Then
                o.Highlighted = True
                _GroupPanel.Invalidate(o.Bounds)
            Else
                If o.Highlighted Then
                    o.Highlighted = False
                    _GroupPanel.Invalidate(o.Bounds)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps at most one item selected and repaints only the items that change. Passing Nothing
    ''' clears the selection and raises no event. Selecting the item that is already selected still
    ''' raises ItemSelected.
    ''' </summary>
    Private Sub SelectItem(ByVal item As ToolBoxItem)
        If _allowSelection Then
            For Each o As ToolBoxItem In _items
                If item Is o Then
                    o.Selected = True
                    _GroupPanel.Invalidate(o.Bounds)
                Else
                    If o.Selected Then
                        o.Selected = False
                        _GroupPanel.Invalidate(o.Bounds)
                    End If
                End If
            Next
            If Not item Is Nothing Then
                ' The sender here is the item itself, not the pane.
                RaiseEvent ItemSelected(item, New ToolBoxEventArgs(item.Id, item.Index, item.ObjectReference))
            End If
        End If
    End Sub

    Private Sub OnItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolBoxItem = CType(sender, ToolBoxItem)
        If Not item Is Nothing Then
            SelectItem(item)
        End If
    End Sub

    ''' <summary>
    ''' Raises ItemActivate with the double-clicked item as sender. It does not change the
    ''' selection.
    ''' </summary>
    Private Sub OnItemDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolBoxItem = CType(sender, ToolBoxItem)
        RaiseEvent ItemActivate(item, New ToolBoxEventArgs(item.Id, item.Index, item.ObjectReference))
    End Sub

    ''' <summary>
    ''' Hover on one item moves the single highlight to it. Leaving an item clears the highlight
    ''' from all items.
    ''' </summary>
    Private Sub OnItemHighlighted(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolBoxItem = CType(sender, ToolBoxItem)
        If Not item Is Nothing Then
            HighLightItem(item)
        End If
    End Sub
    Private Sub OnItemUnHighlighted(ByVal sender As Object, ByVal e As EventArgs)
        HighLightItem(Nothing)
    End Sub

    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    ' Name:         btnScrollUp_MouseDown     Protocol added: 2002 Feb 22
    '               btnScrollUp_MouseUp        Protocol added: 2002 Feb 22
    '               btnScrollDown_MouseDown     Protocol added: 2002 Feb 22
    '               btnScrollDown_MouseUp      Protocol added: 2002 Feb 22
    ' Description:      Implement the handling of button up and down events to manage scrolling 
    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    Private Sub btnScrollUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScrollUp.MouseDown
        ' One step happens at once on press. The timer then repeats the step after
        ' _scrollDelayInterval while the flag stays set.
        _scrollUpButtonMouseDown = True
        ScrollUpItems()
        StartTimer(_scrollDelayInterval)
    End Sub

    Private Sub btnScrollUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScrollUp.MouseUp
        EndAllMovements()
    End Sub

    Private Sub btnScrollDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScrollDown.MouseDown
        _scrollDownButtonMouseDown = True
        ScrollDownItems()
        StartTimer(_scrollDelayInterval)
    End Sub

    Private Sub btnScrollDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScrollDown.MouseUp
        EndAllMovements()
    End Sub

    ''' <summary>
    ''' Scrolling down is possible while the last item's Bottom lies below the panel's client
    ''' height. The Else branch covers an empty list.
    ''' </summary>
    Private Function canScrollDown()
        Dim items As ToolBoxItem()
        items = Me.Items
        If _items.Count > 0 Then
            ' Downward scrolling needs the last item's bottom to be below the group panel's bottom
            ' edge.
            Return items(_items.Count - 1).Bottom > _GroupPanel.ClientRectangle.Height And (GetLastVisibleItem() <= _items.Count - 1)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Scrolling up needs the first item's Top to be above btnScrollUp.Bottom and the first fully
    ''' visible item not to be index 0.
    ''' </summary>
    Private Function canScrollUp()
        Dim items As ToolBoxItem()
        items = Me.Items
        If _items.Count > 0 Then
            Return items(0).Top < btnScrollUp.Bottom And (GetFirstVisibleItem() <> 0)
        Else
            Return False
        End If
    End Function

    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    ' Name:         UpdateButtonsEnable     Protocol added: 2002 Feb
    ' Description:  Update the button enable status based on scrolling 'room' remaining
    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    Private Sub UpdateButtonsEnable()
        Dim bEnableScroll As Boolean
        ' Scrolling is worth enabling only when both button heights plus the item heights exceed
        ' the pane's height. For example, 20 + 20 + 94 = 134 against a 120-pixel pane enables it,
        ' and each button then also needs room in its own direction.
        Dim nScrollHeight As Integer = btnScrollUp.Height + btnScrollDown.Height + getItemsHeight()
        bEnableScroll = nScrollHeight > Me.ClientRectangle.Height

        btnScrollUp.Enabled = bEnableScroll And canScrollUp()
        btnScrollDown.Enabled = bEnableScroll And canScrollDown()
    End Sub

    ''' <summary>
    ''' The first tick arrives after the press delay and switches the timer to _scrollTickInterval
    ''' for later repeats. With no button flag set, the timer stops itself.
    ''' </summary>
    Private Sub _timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _timer.Tick
        If _scrollUpButtonMouseDown Then
            _timer.Interval = _scrollTickInterval
            ScrollUpItems()
        ElseIf _scrollDownButtonMouseDown Then
            _timer.Interval = _scrollTickInterval
            ScrollDownItems()
        Else
            _timer.Stop()
        End If
    End Sub

#End Region



    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    ' Name:         paintArrow     Protocol added: 2002 Feb 22
    ' Description:  Draw the triangle which drives the button logic.
    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    Private Sub paintArrow(ByRef ctl As Control, ByVal e As PaintEventArgs, ByVal bEnabled As Boolean)
        ' Draws a centered triangle sized from the control. On a 20x20 button cx = 10, cy = 10, dx
        ' = min(5, 50) = 5 and dy = 5, so the up arrow has points (10,5), (15,15) and (5,15). The
        ' shape is filled when enabled and outlined when disabled.
        With e.Graphics
            Dim ptList(2) As Point
            ' The division yields a Double that is rounded to even when assigned to an Integer, so
            ' a width of 15 gives a cx of 8.
            Dim cx As Integer = ctl.ClientRectangle.Width / 2
            Dim cy As Integer = ctl.ClientRectangle.Height / 2
            Dim dx As Integer = Math.Min(cx / 2, 50)
            Dim dy As Integer = cy / 2
            .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' The test is by reference: any control other than btnScrollUp gets the downward
            ' triangle.
            If ctl Is btnScrollUp Then
                ptList(0) = New Point(cx, dy)
                ptList(1) = New Point(cx + dx, cy + dy)
                ptList(2) = New Point(cx - dx, cy + dy)
            Else
                ptList(0) = New Point(cx, cy + dy)
                ptList(1) = New Point(cx + dx, dy)
                ptList(2) = New Point(cx - dx, dy)
            End If
            .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            If bEnabled Then
                .FillPolygon(Brushes.Black, ptList)
            Else
                .DrawPolygon(Pens.Black, ptList)
            End If
        End With
    End Sub

    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    ' Name:         btnScrollDown_Paint   Protocol added: 2002 Feb
    '               btnScrollUp_Paint     Protocol added: 2002 Feb
    ' Description:  Trigger a painting of the arrow triangle.
    '------=------=------=------=------=------=------=------=------=------=------=------=------=------=------
    Private Sub btnScrollDown_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnScrollDown.Paint
        paintArrow(btnScrollDown, e, btnScrollDown.Enabled)
    End Sub
    Private Sub btnScrollUp_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnScrollUp.Paint
        paintArrow(btnScrollUp, e, btnScrollUp.Enabled)
    End Sub

    ''' <summary>
    ''' Keeps item widths in step with the panel, using the same rule as AddItem.
    ''' </summary>
    Private Sub _GroupPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles _GroupPanel.Resize
        Dim item As ToolBoxItem
        For Each item In _items
            item.Width = _GroupPanel.ClientRectangle.Width - 2 * _hOffset
            item.Invalidate()
        Next
        _GroupPanel.Invalidate()
    End Sub

    ''' <summary>
    ''' Repaints on resize so paintArrow recomputes the triangle for the new size.
    ''' </summary>
    Private Sub btnScrollUp_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnScrollUp.Resize
        btnScrollUp.Invalidate()

    End Sub

    Private Sub btnScrollDown_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnScrollDown.Resize
        btnScrollDown.Invalidate()

    End Sub

    ''' <summary>
    ''' The pane's height is part of the test in UpdateButtonsEnable, so a resize can turn scrolling
    ''' on or off.
    ''' </summary>
    Private Sub ToolboxPane_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        UpdateButtonsEnable()
    End Sub

    ''' <summary>
    ''' Signature shared by ItemSelected and ItemActivate. The sender may be the pane or the item,
    ''' depending on which path raised the event.
    ''' </summary>
    Public Delegate Sub ToolboxEventHandler(ByVal sender As Object, ByVal e As ToolBoxEventArgs)
End Class
