' Models an event handler: an event class attached to a parent tool, with an ordered chain of
' actions that run one after another. Every constructor ends in eh_shared_new, which creates the
' action list and the default label. The handler is built from an on_event XML element or from a
' plug-in, a fragment or an existing list. Context-menu commands reach DoCommand, which hands off
' to the insert, replace and remove methods, and those mark the element dirty. CalculatePositions
' must run before painting and hit-testing, because it sets the arrow points and rectEvent that
' those methods read.
Option Strict Off
Option Explicit On

Imports gfInterface.Utils

Public NotInheritable Class uiEventHandler
    Inherits uiElement

    ''' <summary>
    ''' Looked up by name on the plug-in in the XML constructor, or passed in directly by the other
    ''' constructors; its AllowMultiple flag decides whether the value joins the label.
    ''' </summary>
    Private moEventClass As uiEventClass
    ''' <summary>
    ''' Ordered chain: index 0 is the action the arrow from the tool points at, and each later
    ''' action follows the one before it, joined by a "Then" arrow.
    ''' </summary>
    Private malActions As ArrayList
    Private moParentTool As uiTool

    ''' <summary>
    ''' Written back as the value attribute and appended to the default label when the event class
    ''' allows multiple handlers.
    ''' </summary>
    Private msValue As String
    Private muSelectionMode As uiSelectionMode

    ' Arrows from event handler to task...
    Private rectEvent As RectangleF
    ''' <summary>
    ''' Both points are set only in CalculatePositions. arrow_start is shifted left of the tool's
    ''' exit point and arrow_finish right of the first action's entry point by the same centring
    ''' offset. rectEvent bounds this arrow and is the handler's own hit area.
    ''' </summary>
    Private arrow_start As PointF
    Private arrow_finish As PointF

    ''' <summary>
    ''' Set by Delete; every paint method tests it together with a non-empty action list before
    ''' drawing.
    ''' </summary>
    Private mbDeleted As Boolean

    ''' <summary>
    ''' Common tail of all constructors. It must run before any action is added, because it creates
    ''' the empty list. It also builds a label only when the base constructor left it empty.
    ''' </summary>
    Private Sub eh_shared_new(ByVal sValue As String, ByRef oEventClass As uiEventClass, ByRef oParentTool As uiTool)
        msValue = sValue
        moEventClass = oEventClass
        moParentTool = oParentTool
        malActions = New ArrayList

        ' The plug-in, fragment and list constructors pass an empty label to the base, so they
        ' always take this branch.
        If Label.Length = 0 Then
            Label = gfInterface.Utils.TidyString(Name())
            ' Several handlers of one event class on a tool are told apart by the value: label L
            ' with value V becomes "L V".
            If moEventClass.AllowMultiple Then
                Label = Label & " " & msValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' A handler read from its on_event element, with the actions inside it.
    ''' </summary>
    Public Sub New(ByRef oNode As Xml.XmlNode, ByRef oParentTool As uiTool, ByRef oUiPlugIn As uiPlugInClass)
        ' Name, label, comment and guid come from the element's attributes, and the base element
        ' belongs to the tool's parent task.
        MyBase.New(oParentTool.ParentTask, getAttribute(oNode, "name"), getAttribute(oNode, "label"), getAttribute(oNode, "comment"), getAttribute(oNode, "guid"))
        ' With no plug-in, GetEvent returns Nothing for the event class.
        eh_shared_new(getAttribute(oNode, "value"), GetEvent(oUiPlugIn, Name), oParentTool)
        Dim oActionNode As Xml.XmlNode
        ' Each action child becomes a uiAction in document order, which fixes the chain order that
        ' WriteClassXML later writes back.
        For Each oActionNode In oNode.SelectNodes("action")
            malActions.Add(NewAction(oActionNode))
        Next
    End Sub

    ''' <summary>
    ''' Starts a chain of one new action built from a plug-in; the handler takes the event class's
    ''' name.
    ''' </summary>
    Public Sub New(ByRef oParentTool As uiTool, ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef oNewActionPlugIn As uiPlugInClass)
        MyBase.New(oParentTool.ParentTask, oEventClass.Name, "", "", "")
        eh_shared_new(sValue, oEventClass, oParentTool)
        malActions.Add(NewAction(oNewActionPlugIn))
    End Sub

    ''' <summary>
    ''' Starts a chain of one action read from an XML fragment.
    ''' </summary>
    Public Sub New(ByRef oParentTool As uiTool, ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef oFragment As Xml.XmlNode)
        MyBase.New(oParentTool.ParentTask, oEventClass.Name, "", "", "")
        eh_shared_new(sValue, oEventClass, oParentTool)
        malActions.Add(NewAction(oFragment))
    End Sub

    ''' <summary>
    ''' The items of the given list are copied into this handler's own list; the list object passed
    ''' in is not kept.
    ''' </summary>
    Public Sub New(ByRef oParentTool As uiTool, ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef oExistingActions As ArrayList)
        MyBase.New(oParentTool.ParentTask, oEventClass.Name, "", "", "")
        eh_shared_new(sValue, oEventClass, oParentTool)
        malActions.AddRange(oExistingActions)
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of calling through when no plug-in is supplied.
    ''' </summary>
    Private Shared Function GetEvent(ByRef oUiPlugIn As uiPlugInClass, ByVal sName As String) As uiEventClass
        If oUiPlugIn Is Nothing Then Return Nothing
        Return oUiPlugIn.GetEvent(sName)
    End Function

    ''' <summary>
    ''' When the list is empty the function falls through without a Return, so the caller gets
    ''' Nothing.
    ''' </summary>
    Public Function GetFirstAction() As uiAction
        If (Not (malActions) Is Nothing) AndAlso (malActions.Count > 0) Then
            Return CType(malActions(0), uiAction)
        End If
    End Function

    ''' <summary>
    ''' Hands out the live list rather than a copy; changes made through it skip MarkAsDirty and the
    ''' deletion of removed actions.
    ''' </summary>
    Public Function ActionList() As ArrayList
        Return malActions
    End Function

    ''' <summary>
    ''' A single action defers to its own CheckForChildren. Two or more actions always count as
    ''' children, and an empty handler has none.
    ''' </summary>
    Public Overrides Function CheckForChildren() As Boolean
        If malActions.Count() = 1 Then
            Return CType(malActions(0), uiAction).CheckForChildren
        Else
            Return (malActions.Count() > 1)
        End If
    End Function

    ''' <summary>
    ''' Deletes each action's element and empties the list. Unlike RemoveAction, it neither detaches
    ''' the handler from its tool nor marks it dirty.
    ''' </summary>
    Public Sub Delete()
        Dim objAction As uiAction

        mbDeleted = True
        ' Remove all the actions from the event handler
        For Each objAction In malActions
            objAction.DeleteElement()
        Next
        malActions.Clear()
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return msValue
        End Get
    End Property

    Public ReadOnly Property EventClass() As uiEventClass
        Get
            Return moEventClass
        End Get
    End Property
    Public ReadOnly Property ParentTool() As uiTool
        Get
            Return moParentTool
        End Get
    End Property

    ' ---------------------------------------------------------------
    '  COMMAND MENU code
    ' ---------------------------------------------------------------
    Public Overrides Function CreateContextMenu(ByRef oMenu As uiContextMenu) As Boolean
        Dim omnuHeader As MenuItem

        ' Replace is added enabled under the header; Remove is enabled only when the menu is not
        ' being shown for a drop.
        omnuHeader = oMenu.AddMenuItem("Event Handler", True)

        oMenu.AddMenuItem(omnuHeader, eUiMenuCommand.Replace, True)
        oMenu.AddMenuItem(omnuHeader, eUiMenuCommand.Remove, Not oMenu.IsBeingDropped)

        Return True ' Draw a menu
    End Function
    ''' <summary>
    ''' Runs the chosen command and then repaints through the server in every case, including when
    ''' the user declines removal.
    ''' </summary>
    Public Overrides Sub DoCommand(ByRef oMenuItem As uiMenuItem)
        ' Passed to DoReplace and read only for non-plug-in sources; the first child of its root
        ' element is taken as the action fragment.
        Dim pEventDOM As xml.XMLDocument    ' To hold the new event (to be replaced)

        Select Case oMenuItem.Mode
            Case eUiMenuCommand.Replace
                ' A False result from DoReplace leaves the current actions untouched.
                If Me.DoReplace(oMenuItem, pEventDOM, "Action", False, False) Then
                    If oMenuItem.FromPlugin Then
                        ' The replacement is a plugin
                        Me.ReplaceAllActions(oMenuItem.PlugIn)
                    Else
                        ' The replacement is from the clipboard or from a file...
                        Me.ReplaceAllActions(pEventDOM.DocumentElement().FirstChild)
                    End If
                End If
            Case eUiMenuCommand.Insert_Before, eUiMenuCommand.Insert_After
                ' No current action: before puts the new one first, after appends it to the chain.
                If Me.DoReplace(oMenuItem, pEventDOM, "Action", True, False) Then
                    If oMenuItem.FromPlugin Then
                        ' Passing Nothing as the current action makes InsertAction pick the start
                        ' or end of the chain.
                        Me.InsertAction(Nothing, oMenuItem.PlugIn, oMenuItem.Mode = eUiMenuCommand.Insert_Before)
                    Else
                        Me.InsertAction(Nothing, pEventDOM.DocumentElement().FirstChild, oMenuItem.Mode = eUiMenuCommand.Insert_Before)
                    End If
                End If
            Case eUiMenuCommand.Remove
                ' After confirmation, the parent tool is asked to remove this handler.
                If MessageBox.Show("Are you sure that you want to remove this Event Handler?", "Remove Event Handler " & Name, MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ParentTool.RemoveEventHandler(Me)
                End If
        End Select

        ParentServer.RepaintElement()

    End Sub

    ' Insert Actions

    Private Function NewAction(ByRef oNewActionPlugIn As uiPlugInClass) As uiAction
        ' Each new action is owned by this handler; the plug-in form passes empty strings for the
        ' remaining two arguments.
        Return New uiAction(Me, oNewActionPlugIn, "", "")
    End Function
    Private Function NewAction(ByRef oXMLNode As xml.XMLNode) As uiAction
        Return New uiAction(Me, oXMLNode)
    End Function

    Public Sub InsertAction(ByRef oCurrentAction As uiAction, ByRef oNewActionPlugIn As uiPlugInClass, ByVal bInsertBefore As Boolean)
        InsertAction(oCurrentAction, NewAction(oNewActionPlugIn), bInsertBefore)
    End Sub

    Public Sub InsertAction(ByRef oCurrentAction As uiAction, ByRef oXMLNode As xml.XMLNode, ByVal bInsertBefore As Boolean)
        InsertAction(oCurrentAction, NewAction(oXMLNode), bInsertBefore)
    End Sub

    ''' <summary>
    ''' The position is relative to oCurrentAction. Nothing means the start or end of the chain;
    ''' otherwise the new action goes just before or after it. Example: with A,B,C and current B,
    ''' "before" gives index 1 (A,new,B,C) and "after" gives 2 (A,B,new,C); with Nothing and
    ''' "after", index 3 appends.
    ''' </summary>
    Public Sub InsertAction(ByRef oCurrentAction As uiAction, ByRef oNewAction As uiAction, ByVal bInsertBefore As Boolean)
        Dim iIndex As Integer

        If oCurrentAction Is Nothing Then
            ' Beginning or end of event
            If bInsertBefore Then
                iIndex = 0
            Else
                iIndex = malActions.Count
            End If
        Else
            iIndex = malActions.IndexOf(oCurrentAction)
            If Not bInsertBefore Then iIndex = iIndex + 1
        End If


        ' Inserting at an index equal to Count is allowed and appends to the end.
        malActions.Insert(iIndex, oNewAction)

        MarkAsDirty()

    End Sub

    ' Replace Actions

    Public Sub ReplaceAction(ByRef oCurrentAction As uiAction, ByRef oNewActionPlugIn As uiPlugInClass)
        ReplaceAction(oCurrentAction, NewAction(oNewActionPlugIn))
    End Sub

    Public Sub ReplaceAction(ByRef oCurrentAction As uiAction, ByRef oFragment As xml.XMLNode)
        ReplaceAction(oCurrentAction, NewAction(oFragment))
    End Sub

    ''' <summary>
    ''' Swaps the action in place so the chain order is kept, then deletes the old action's element
    ''' so its children leave the graph. oCurrentAction must be in the list for IndexOf to find a
    ''' valid slot.
    ''' </summary>
    Public Sub ReplaceAction(ByRef oCurrentAction As uiAction, ByRef oNewAction As uiAction)
        Dim index As Integer

        index = malActions.IndexOf(oCurrentAction)

        ' Remember to delete old children from the graph
        malActions.Item(index) = oNewAction
        oCurrentAction.DeleteElement()

        MarkAsDirty()
    End Sub

    Public Sub RemoveAction(ByRef oCurrentAction As uiAction)

        ' Remove the selected action from the collection
        malActions.Remove(oCurrentAction)

        ' Removing the last action also takes the whole handler off its tool, so this path never
        ' leaves an empty handler attached.
        If malActions.Count = 0 Then ParentTool.RemoveEventHandler(Me)

        oCurrentAction.DeleteElement()

        MarkAsDirty()

    End Sub

    ''' <summary>
    ''' The new action is built before the old ones are deleted, and it becomes the only action in
    ''' the chain.
    ''' </summary>
    Public Sub ReplaceAllActions(ByRef oNewActionPlugin As uiPlugInClass)
        ReplaceAllActions(NewAction(oNewActionPlugin))
    End Sub

    Public Sub ReplaceAllActions(ByRef oFragment As xml.XMLNode)
        ReplaceAllActions(NewAction(oFragment))
    End Sub

    ''' <summary>
    ''' DeleteAllActions marks the handler dirty, so this replacement needs no separate MarkAsDirty.
    ''' </summary>
    Public Sub ReplaceAllActions(ByRef oNewAction As uiAction)

        ' Remove all the actions from the event handler
        DeleteAllActions()

        ' Add the new replacement action to the event handler
        malActions.Add(oNewAction)

    End Sub

    ''' <summary>
    ''' MarkAsDirty runs first, so the handler is marked dirty even when the list was already empty.
    ''' </summary>
    Private Sub DeleteAllActions()
        Dim objAction As uiAction

        MarkAsDirty()
        ' Remove all the actions from the event handler
        For Each objAction In malActions
            objAction.DeleteElement()
        Next
        malActions.Clear()
    End Sub

    ' ---------------------------------------------------------------

    Public Overrides Sub PaintBackground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        ' Action backgrounds are drawn first, then the handler's own arrow background is drawn
        ' over them.
        Me.PaintChildBackground(oCanvas, rectClip, oSelected, oHovered)
        Me.PaintElementBackground(oCanvas, rectClip, oSelected, oHovered)
    End Sub

    Public Overrides Sub PaintElementBackground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        Dim eStatus As DrawStatus = Me.getDrawStatus(oSelected, oHovered)

        If Not mbDeleted And malActions.Count() > 0 Then CurrentTheme.OnPaintEventHandlerBackground(oCanvas, eStatus, arrow_start, arrow_finish, New PointF, tagWidth, draw_eventhandlers)

    End Sub

    ''' <summary>
    ''' Draws each action's background and a connector from one action's exit point to an entry
    ''' point further along the chain, passing ptLast to the theme each time.
    ''' </summary>
    Public Overrides Sub PaintChildBackground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        Dim objAction As uiAction
        Dim n As Integer
        Dim ptLast As PointF

        If Not mbDeleted And malActions.count() > 0 Then
            n = 0
            ' Starting n at -1 shifts which entry point each exit is paired with by one, and lets
            ' the last action also pass the n < Count - 1 test.
            If draw_eventhandlers Then n = -1

            ' ptLast is the horizontal midpoint between the handler's arrow start and finish, at
            ' the finish height. Example: start X 40 and finish X 100 give X 70.
            ptLast = New PointF(CInt((arrow_finish.X - arrow_start.X) / 2) + arrow_start.X, arrow_finish.Y)
            For Each objAction In malActions
                objAction.PaintBackground(oCanvas, rectClip, oSelected, oHovered)
                If n < malActions.Count - 1 Then CurrentTheme.OnPaintEventHandlerBackground(oCanvas, Me.getDrawStatus(Nothing, Nothing), objAction.NextArrowExitPoint, CType(malActions(n + 1), uiAction).NextArrowEntryPoint, ptLast, tagWidth, draw_eventhandlers)
                n = n + 1
            Next
        End If
    End Sub

    ' ---------------------------------------------------------------

    Public Overrides Sub PaintForeground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        ' Actions are painted before the handler's labelled arrow, so the label lands on top.
        PaintChildForeground(oCanvas, rectClip, oSelected, oHovered)
        PaintElementForeground(oCanvas, rectClip, oSelected, oHovered)
    End Sub

    ''' <summary>
    ''' Here n always starts at 0, so every action except the last gets a "Then" arrow to its
    ''' successor. The draw status comes from this handler's selection or hover state, not from the
    ''' action's.
    ''' </summary>
    Public Overrides Sub PaintChildForeground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        Dim objAction As uiAction
        Dim n As Integer

        Dim eStatus As DrawStatus

        If Not mbDeleted And malActions.count() > 0 Then
            n = 0
            For Each objAction In malActions
                ' Paint the action
                objAction.PaintForeground(oCanvas, rectClip, oSelected, oHovered)

                ' Paint the arrow to the next action 
                eStatus = getDrawStatus(oSelected, oHovered)

                If n < malActions.Count - 1 Then CurrentTheme.OnPaintEventHandlerForeground(oCanvas, eStatus, objAction.NextArrowExitPoint, CType(malActions(n + 1), uiAction).NextArrowEntryPoint, "Then", tagWidth, draw_eventhandlers)
                n = n + 1
            Next

        End If
    End Sub

    Public Overrides Sub PaintElementForeground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        Dim eStatus As DrawStatus

        If Not mbDeleted And malActions.Count() > 0 Then
            ' Paint the arrow to the event handler
            eStatus = getDrawStatus(oSelected, oHovered)
            ' The arrow from the tool to the first action carries the handler's label.
            CurrentTheme.OnPaintEventHandlerForeground(oCanvas, eStatus, arrow_start, arrow_finish, Me.Label, tagWidth, draw_eventhandlers)
        End If

    End Sub

    ' ---------------------------------------------------------------

    Public Overrides Sub DeleteChildren()
        Dim objAction As uiAction

        ' Deletes each action's element but, unlike Delete, keeps the actions in the list and
        ' leaves mbDeleted unset.
        For Each objAction In malActions
            objAction.DeleteElement()
        Next
    End Sub

  ''' <summary>
  ''' Lays the actions out top to bottom from ptOffset, then builds the arrow from the tool to the
  ''' first action and returns the union of everything. With no actions it returns an empty
  ''' rectangle and leaves the arrow fields unchanged.
  ''' </summary>
  Public Overrides Function CalculatePositions(ByVal ptOffset As Point) As RectangleF
    Dim objAction As uiAction

    Dim rectEventhandler As RectangleF
    Dim startY As Integer

    If malActions.count() > 0 Then
      rectEventhandler = New RectangleF(0, 0, 0, 0)

      ' Calculate the widths and positions of the actions
      For Each objAction In malActions
        ' A height of 0 means nothing has been measured yet, so the first action's rectangle seeds
        ' the union.
        If rectEventhandler.Height = 0 Then
          rectEventhandler = objAction.CalculatePositions(ptOffset)
        Else
          rectEventhandler = RectangleF.Union(rectEventhandler, objAction.CalculatePositions(ptOffset))
        End If
        ' ptOffset is a ByVal copy, so the caller's point is not moved. Example: a union bottom of
        ' 120 with spacing 10 starts the next action at Y 130.
        ptOffset.Y = rectEventhandler.Bottom + elementSpacingY
      Next

      'ARROWS...

      arrow_start = moParentTool.ArrowExitPoint
      ' Half the element width left over after the icon plus 10. Example: elementWidth 100 and
      ' iconWidth 30 give (100 - 40) / 2 = 30, so the start moves 30 left and the finish 30 right.
      Dim ArrowCentralise As Integer = ((elementWidth - (iconWidth + 10)) / 2)
      arrow_start.X = arrow_start.X - ArrowCentralise
      arrow_finish = CType(malActions(0), uiAction).ArrowEntryPoint
      arrow_finish.X = arrow_finish.X + ArrowCentralise

      ' The box top is 20 above the arrow start, and rectEvent pads the span by 5 on each side.
      ' Example: start (50,100) and finish (150,200) give startY 80 and a rectangle at (45,75) of
      ' size 110x130.
      startY = arrow_start.Y - 20

      rectEvent = New RectangleF(arrow_start.X - 5, startY - 5, (arrow_finish.X - arrow_start.X) + 10, (arrow_finish.Y - startY) + 10)
      ' Integer-rounded copy of the arrow box, kept in the base element's touched area.
      rectTouched = Rectangle.Round(rectEvent)

      rectEventhandler = RectangleF.Union(rectEvent, rectEventhandler)

    End If

    Return rectEventhandler

  End Function

    ' ---------------------------------------------------------------

    Public Overrides Sub WriteClassXML(ByRef xmlWriter As xml.XMLTextWriter)
        Dim objAction As uiAction

        WriteAttributeIfNotNull(xmlWriter, "value", msValue)

        ' Actions are written in chain order, which the XML constructor reads back in the same
        ' order.
        For Each objAction In malActions
            objAction.writeXML(xmlWriter, True)
        Next

    End Sub


    ''' <summary>
    ''' The handler's own arrow box takes priority over its actions. Otherwise the first action that
    ''' reports a hit is returned, else Nothing; an empty handler never reports a hit.
    ''' </summary>
    Public Overrides Function IsOver(ByRef ptPosition As PointF, ByRef oDrawOptions As uiDrawOptions) As uiElement
        Dim n As Integer
        Dim objAction As uiAction
        Dim oElement As uiElement

        With oDrawOptions

            If malActions.Count > 0 Then

                If .IsPointInside(ptPosition, rectEvent) Then
                    Return Me
                Else
                    n = 0
                    For Each objAction In malActions
                        oElement = objAction.IsOver(ptPosition, oDrawOptions)
                        If Not oElement Is Nothing Then
                            Return oElement
                        End If
                    Next
                End If

                Return oElement

            End If


        End With

    End Function

    ''' <summary>
    ''' Accepts a drop only when the dragged item is an action.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal bAction As Boolean) As Boolean
        ' You can only drop actions onto an empty event
        Return bAction
    End Function

    ' Gets all the possible values that this task can have
    ' oChildSub ... Action being added. Id a value of Nothing is passed then
    '               it is assumed that all children are to be considered
    Public Sub GetAllowedValues(ByRef asAllowedValues As ArrayList, ByRef oChildAction As uiAction, ByRef iLevel As Integer)
        Dim objAction As uiAction

        If Not moParentTool Is Nothing Then moParentTool.GetAllowedValues(asAllowedValues, Me, Nothing, iLevel)

        ' Return the values from this tool up to the child action specified
        For Each objAction In malActions
            If objAction Is oChildAction Then Exit Sub
            objAction.PlugInClass.AppendAllowedValues(asAllowedValues, objAction, iLevel)
        Next

    End Sub


    Public Overrides Sub AppendAllSettings(ByRef oParameters As ArrayList)
        Dim objAction As uiAction

        ' Each action appends its settings in chain order.
        For Each objAction In malActions
            objAction.AppendAllSettings(oParameters)
        Next

    End Sub

    Public Overrides Function LogCaption() As String
        ' Example: server "S1", task 4 and label "On Start" give "S1 Task 4: On Start".
        Return ParentServer.Name & " Task " & ParentTask.TaskId & ": " & Label
    End Function

    Public Overrides Sub SelectElement()
        ParentServer.SelectElement(Me)
    End Sub
End Class
