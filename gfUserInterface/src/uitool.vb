' A uiTool is a diagram node backed by a plug-in. It holds parameter handlers and event handlers,
' and each event handler is a child element drawn to its right. Both constructors go through
' Shared_New and leave both lists empty, so InitParametersAndEvents must run before the tool has
' any parameters or events. CalculatePositions must run before painting, hit testing or reading
' the arrow points, because it sets the rectangles they all use. Settings dialogs work on a copy:
' CreateSettingsBuffer fills moSettingsBuffer, ProcessSettingsMessage edits it, and
' UpdateSettingsFromBuffer writes it back to the parameters.
Imports System.Drawing
Imports System.Data
Imports System.Xml
Imports System.Windows.Forms
Imports gfInterface
Imports Microsoft.win32

Public MustInherit Class uiTool
    Inherits uiElement

    ''' <summary>
    ''' Rectangle of the tool's own icon, set by CalculatePositions; painting, the arrow points and
    ''' the inner hit test read it.
    ''' </summary>
    Private mrectfElement As RectangleF
    ''' <summary>
    ''' Union of the icon rectangle and every event handler's non-empty rectangle, so one test can
    ''' reject points outside the whole tool and its children.
    ''' </summary>
    Private mrectfHitTest As RectangleF

    ''' <summary>
    ''' Parameter handlers in the plug-in's parameter order; their positions are the settings buffer
    ''' indexes and the ToolId numbers used by ProcessSettingsMessage.
    ''' </summary>
    Private malParameters As ArrayList
    Private malEvents As ArrayList

    Private moPlugIn As uiPlugInClass
    Private moParentEventHandler As uiEventHandler

    ''' <summary>
    ''' Settings copy with one slot per parameter plus one spare slot, indexed the same way as
    ''' malParameters.
    ''' </summary>
    Private moSettingsBuffer() As Object

    ''' <summary>
    ''' False for a missing plug-in placeholder; DoCommand checks it before cut, copy, save and
    ''' properties.
    ''' </summary>
    Private mbIsEditable As Boolean

    ''' <summary>
    ''' GetPlugInName turns a Nothing plug-in into an empty name instead of failing.
    ''' </summary>
    Public Sub New(ByRef oTask As uiTask, ByRef oParentEventHandler As uiEventHandler, ByRef oPlugIn As uiPlugInClass, ByVal sLabel As String, ByVal sComment As String, ByVal sID As String)
        MyBase.New(oTask, GetPlugInName(oPlugIn), sLabel, sComment, sID)
        Shared_New(oPlugIn, oParentEventHandler)

    End Sub

    ''' <summary>
    ''' The plug-in is looked up on the task's parent server by the node's name attribute. Events
    ''' and parameters in the node are not read here.
    ''' </summary>
    Public Sub New(ByRef oTask As uiTask, ByRef oParentEventHandler As uiEventHandler, ByRef oNode As XmlNode)
        MyBase.New(oTask, Utils.getAttribute(oNode, "name"), Utils.getAttribute(oNode, "label"), Utils.getAttribute(oNode, "comment"), Utils.getAttribute(oNode, "guid"))
        Shared_New(GetPlugIn(oTask.ParentServer, Utils.getAttribute(oNode, "name")), oParentEventHandler)

    End Sub

    Private Sub Shared_New(ByRef oPlugin As uiPlugInClass, ByRef oParentEventHandler As uiEventHandler)
        'Creates a tool directly from the plugin object
        If Me.Label.Length = 0 Then Me.Label = Utils.TidyString(Me.Name)

        ' The lists are created here, so InitParametersAndEvents can clear and fill them
        ' afterwards.
        malParameters = New ArrayList
        malEvents = New ArrayList
        moParentEventHandler = oParentEventHandler
        moPlugIn = oPlugin
        ' A Nothing plug-in is not of this type, so it leaves the tool editable.
        If TypeOf moPlugIn Is uiMissingPlugInClass Then
            mbIsEditable = False
        Else
            mbIsEditable = True
        End If
    End Sub

    Public ReadOnly Property Events() As ArrayList
        Get
            Return malEvents
        End Get
    End Property

    ''' <summary>
    ''' Only event handlers count as children; parameters never do.
    ''' </summary>
    Public Overrides Function CheckForChildren() As Boolean
        Return (malEvents.Count > 0)
    End Function

    ''' <summary>
    ''' oNode may be Nothing for a new tool; then no events load and every parameter gets a default
    ''' handler. Parameters follow the plug-in's own list, not the XML, so a param node whose name
    ''' matches no plug-in parameter is ignored.
    ''' </summary>
    Friend Sub InitParametersAndEvents(ByRef oNode As XmlNode)
        'ParentServer may not be initiated yet. 
        If Not oNode Is Nothing Then
            Dim oEvent As XmlNode
            For Each oEvent In oNode.SelectNodes("on_event")

                ' An event that fails to build is reported through RaiseError and skipped, so the
                ' remaining events still load.
                Try
                    'create event
                    Dim oEventHandler As New uiEventHandler(oEvent, Me, moPlugIn)

                    malEvents.Add(oEventHandler)
                Catch ex As Exception
                    RaiseError(ex, Nothing)
                End Try
            Next
        End If

        ' Cleared first so that a repeated call rebuilds the parameters rather than adding a
        ' second set.
        malParameters.Clear()
        If PlugInClass Is Nothing Then
            'Test tool has "Load Bookmark" and "Save Bookmark" PlugIns that are not normally compiled.
        ElseIf TypeOf PlugInClass Is uiMissingPlugInClass Then
            ' A missing plug-in keeps the raw parameter XML itself, so malParameters stays empty
            ' and the settings buffer holds only its spare slot.
            DirectCast(PlugInClass, uiMissingPlugInClass).LoadParameters(oNode)
        Else
            Dim oParam As uiParameterClass
            For Each oParam In PlugInClass.Parameters
                Dim oParamNode As XmlNode
                If oNode Is Nothing Then
                    oParamNode = Nothing
                Else
                    oParamNode = oNode.SelectSingleNode("param[@name='" & oParam.Name & "']")
                End If
                Dim oParameterHandler As uiParameterHandler
                If oParamNode Is Nothing Then
                    ' Built from the plug-in's definition with empty strings. The last flag is
                    ' True only when the whole tool has no XML, not when just this parameter is
                    ' absent.
                    oParameterHandler = New uiParameterHandler(oParam, Nothing, "", "", moPlugIn, Me, oNode Is Nothing)
                Else
                    oParameterHandler = New uiParameterHandler(oParamNode, moPlugIn, Me)
                End If
                malParameters.Add(oParameterHandler)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Any exception from reading Name is rethrown as a plain Exception whose message starts with
    ''' "A PlugIn could not be loaded because".
    ''' </summary>
    Private Shared Function GetPlugInName(ByRef oPlugIn As uiPlugInClass) As String
        Try
            If oPlugIn Is Nothing Then Return ""
            Return oPlugIn.Name
        Catch ex As Exception
            Throw New Exception("A PlugIn could not be loaded because " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Needs the task's ParentServer to be set already.
    ''' </summary>
    Private Shared Function GetPlugIn(ByRef oServer As uiServer, ByVal sPlugInName As String) As uiPlugInClass
        Return oServer.PlugIns.GetPlugIn(sPlugInName)
    End Function

    Public ReadOnly Property PlugInClass() As uiPlugInClass
        Get
            Return moPlugIn
        End Get
    End Property

    Public ReadOnly Property ParentEventHandler() As uiEventHandler
        Get
            Return moParentEventHandler
        End Get
    End Property

    Public ReadOnly Property IsTrigger() As Boolean
        Get
            ' Decided by the runtime type, so only uiTrigger instances and their subclasses count.
            Return (TypeOf Me Is uiTrigger)
        End Get
    End Property

    ''' <summary>
    ''' Exit at right middle and entry at left middle. For a rectangle at (10,20) sized 40 by 30,
    ''' ArrowExitPoint is (50,35) and ArrowEntryPoint is (10,35).
    ''' </summary>
    Public ReadOnly Property ArrowExitPoint() As PointF
        Get
            Return New PointF(mrectfElement.Right, mrectfElement.Top + (mrectfElement.Height / 2))
        End Get
    End Property

    Public ReadOnly Property ArrowEntryPoint() As PointF
        Get
            Return New PointF(mrectfElement.Left, mrectfElement.Top + (mrectfElement.Height / 2))
        End Get
    End Property

    ''' <summary>
    ''' The Next arrows run vertically: for the same (10,20,40,30) rectangle the exit is bottom
    ''' centre (30,50) and the entry is top centre (30,20).
    ''' </summary>
    Public ReadOnly Property NextArrowExitPoint() As PointF
        Get
            Return New PointF(mrectfElement.Left + (mrectfElement.Width / 2), mrectfElement.Bottom)
        End Get
    End Property

    Public ReadOnly Property NextArrowEntryPoint() As PointF
        Get
            Return New PointF(mrectfElement.Left + (mrectfElement.Width / 2), mrectfElement.Top)
        End Get
    End Property

    ''' <summary>
    ''' Default property, so tool("Path") reads a parameter value as a string. It is found in
    ''' malParameters by Utils.UnsortedSearch. A handler whose value is Nothing yields "{Path}". An
    ''' unknown name reaches End Get without a Return and yields Nothing.
    ''' </summary>
    Default Public ReadOnly Property GetParameterValue(ByVal sParameter As String) As String
        Get
            Dim oHandler As uiParameterHandler = CType(Utils.UnsortedSearch(malParameters, sParameter), uiParameterHandler)
            If Not oHandler Is Nothing Then
                If oHandler.Value Is Nothing Then
                    Return "{" & sParameter & "}"
                Else
                    Return CStr(oHandler.Value)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property IsEditable() As Boolean
        Get
            Return mbIsEditable
        End Get
    End Property

    ''' <summary>
    ''' Routes on GroupId. Empty means the common settings group. "client-" means a parameter-driven
    ''' group: ToolId is read as an index into malParameters and the text after the seven-character
    ''' prefix picks the handler. Anything else goes to the parent server under the tool's name. The
    ''' handlers receive moSettingsBuffer, so CreateSettingsBuffer must run first.
    ''' </summary>
    Public Function ProcessSettingsMessage(ByRef oMessage As gfInterface.gfComInterface.SettingsGroupMessage, ByRef oClientSettings As ClientSettingsHandler, ByRef bValid As Boolean) As String
        Dim sGroupId As String = oMessage.GroupId
        Try
            ' Reset first so that every path, including errors, reports invalid unless a handler
            ' sets it.
            bValid = False
            If sGroupId = "" Then
                'Common parameters - for all tools
                Return oClientSettings.GetSettingsGroupHTML_Default(oMessage, moSettingsBuffer, bValid) 'if the tool implements its own dialog, it should pass the call onto this default version

            ElseIf sGroupId.StartsWith("client-") Then
                ' For example, ToolId "2" with GroupId "client-when" selects the third parameter
                ' and "WHEN". A non-numeric or out-of-range ToolId throws, and the Catch below
                ' turns that into an error row.
                Dim oParam As uiParameterHandler = CType(malParameters(CInt(oMessage.ToolId)), uiParameterHandler)
                Dim iBufferIndex As Integer = oParam.BufferIndex

                Select Case sGroupId.Substring(7).ToUpper 'all the rest are driven by the parameters and their identifiers
                    Case "WHEN"
                        Return StandardClientHandlers.HandleSettingsGroup_WHEN(oParam.PrettyName, oParam.Description, oMessage, moSettingsBuffer, iBufferIndex, bValid)

                    ' Other client groups leave the Select and reach End Function without a
                    ' Return, so the result is Nothing.
                    Case Else 'handled via the parameters

                End Select
            Else
                'Another message for the server that the tool is based on via plugin.
                Return ParentServer.GetSettingsGroupHTML(Name, oMessage, moSettingsBuffer, bValid)
            End If

        Catch ex As Exception
            ' Errors come back as a red HTML table row rather than as an exception, so the dialog
            ' shows them in place.
            Return "<TR><TD colspan=2><font color=red>Settings Handler " & sGroupId & " returned the following error : " & ex.Message & "</font></TD></TR>"
        End Try

    End Function

    Public Sub CreateSettingsBuffer()
        ' ReDim takes an upper bound, so three parameters give slots 0 to 3: slots 0 to 2 hold the
        ' parameters and slot 3 is spare.
        ReDim moSettingsBuffer(malParameters.Count) 'save one element to use in this buffer
        Dim iIndex As Integer = 0

        Dim oParam As uiParameterHandler
        For Each oParam In malParameters
            moSettingsBuffer(iIndex) = oParam.Value
            ' The index is stored on the parameter so that the settings handlers can find its
            ' slot.
            oParam.BufferIndex = iIndex

            iIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Copies back by position, so malParameters must keep the same members and order as when the
    ''' buffer was created.
    ''' </summary>
    Public Sub UpdateSettingsFromBuffer()
        Dim iIndex As Integer = 0

        Dim oParam As uiParameterHandler
        For Each oParam In malParameters
            oParam.Value = moSettingsBuffer(iIndex)

            iIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Builds the list of values available to oTargetTool. A non-trigger first asks its parent
    ''' event handler, passing the same list and level. A trigger starts the count at level 1. This
    ''' tool's plug-in values are appended only when it is not the target itself, and the level then
    ''' goes up by one. A trigger that is not the target appends at level 1 and leaves iLevel at 2.
    ''' </summary>
    Public Sub GetAllowedValues(ByRef asAllowedValues As ArrayList, ByRef oEventHandler As uiEventHandler, ByRef oTargetTool As uiTool, ByRef iLevel As Integer)

        If asAllowedValues Is Nothing Then
            asAllowedValues = New ArrayList()
        End If

        If IsTrigger Then
            iLevel = 1
        Else
            moParentEventHandler.GetAllowedValues(asAllowedValues, Me, iLevel)
        End If

        If oTargetTool IsNot Me Then
            moPlugIn.AppendAllowedValues(asAllowedValues, Me, iLevel)
        End If

        iLevel += 1

    End Sub

    ''' <summary>
    ''' Adds the parameter handler objects themselves to the end of the list. The list is created
    ''' when Nothing is passed, and the caller sees it through ByRef.
    ''' </summary>
    Public Overrides Sub AppendSettings(ByRef oParameters As System.Collections.ArrayList)
        If oParameters Is Nothing Then
            oParameters = New ArrayList
        End If
        oParameters.InsertRange(oParameters.Count, malParameters)
    End Sub

    ''' <summary>
    ''' Order: this tool's parameters first, then each event handler's settings in event order.
    ''' </summary>
    Public Overrides Sub AppendAllSettings(ByRef oParameters As System.Collections.ArrayList)
        AppendSettings(oParameters)

        Dim oEvent As uiEventHandler
        For Each oEvent In malEvents
            oEvent.AppendAllSettings(oParameters)
        Next
    End Sub

    Public Structure update_param
        Dim sName As String
        Dim sComment As String
        Dim oValue As Object
    End Structure

    Public Overrides Sub PaintElementBackground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        ' Skips tools outside the clip rectangle. Without a plug-in, the missing-tool icon is
        ' drawn.
        If needsPainting(rectClip) Then
            Dim oImage As Image
            If moPlugIn Is Nothing Then
                oImage = ui.ToolIcon_Missing
            Else
                oImage = moPlugIn.Image
            End If

            ui.CurrentTheme.OnPaintTool(oCanvas, mrectfElement, getDrawStatus(oSelected, oHovered), oImage, Me.Label, Color.FromKnownColor(KnownColor.Window), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The hovered and selected handlers are held back and drawn last through Paint, so they sit on
    ''' top of their siblings. A handler that is both hovered and selected takes the hover branch.
    ''' Selected is drawn after hovered, so it ends on top.
    ''' </summary>
    Public Overrides Sub PaintChildBackground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        Dim bDoHover As Boolean
        Dim bDoSelect As Boolean
        Dim oEvent As uiEventHandler
        For Each oEvent In malEvents
            If oEvent Is oHovered Then
                bDoHover = True
            ElseIf oEvent Is oSelected Then
                bDoSelect = True
            Else
                oEvent.PaintBackground(oCanvas, rectClip, oSelected, oHovered)
            End If
        Next

        'paint hover and selected stuff on top so they show up.
        If bDoHover And Not oHovered Is Nothing Then
            oHovered.Paint(oCanvas, rectClip, oSelected, oHovered)
        End If

        If bDoSelect Then
            oSelected.Paint(oCanvas, rectClip, oSelected, oHovered)
        End If

    End Sub

    ''' <summary>
    ''' Foreground is drawn in plain list order, with no special case for hover or selection.
    ''' </summary>
    Public Overrides Sub PaintChildForeground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        Dim oEvent As uiEventHandler
        For Each oEvent In malEvents
            oEvent.PaintForeground(oCanvas, rectClip, oSelected, oHovered)
        Next

    End Sub

    ''' <summary>
    ''' Each handler deletes itself before the list is emptied.
    ''' </summary>
    Public Overrides Sub DeleteChildren()

        Dim oEvent As uiEventHandler
        For Each oEvent In malEvents
            oEvent.DeleteElement()
        Next
        malEvents.Clear()
    End Sub

    ''' <summary>
    ''' For each event class of the plug-in, every existing handler of that class gets a submenu of
    ''' replace, insert and remove commands. A class that allows several handlers also gets one "new
    ''' handler" entry, added with its first handler. A class with no handler gets only a "new
    ''' handler" entry. Always returns True.
    ''' </summary>
    Public Overrides Function CreateContextMenu(ByRef oMenu As uiContextMenu) As Boolean

        'show or hide changed status
        Dim bMenuItemEnabled As Boolean = True
        ' Dropping onto a trigger greys out the top-level items.
        If oMenu.IsBeingDropped And oMenu.IsDroppedTrigger Then bMenuItemEnabled = False 'hide the insert selections when we're dropping something over a trigger

        'add commands for deleting handler and replacing tool
        If Not moPlugIn Is Nothing Then
            Dim oMenuItem As MenuItem

            Dim oEventClass As uiEventClass
            Dim oEventHandler As uiEventHandler
            For Each oEventClass In moPlugIn.Events
                Dim bAdd As Boolean = True

                For Each oEventHandler In malEvents
                    If oEventHandler.EventClass Is oEventClass Then

                        Dim sCaption As String
                        If oEventClass.AllowMultiple Then
                            If bAdd Then
                                oMenuItem = oMenu.AddMenuItem(oEventHandler.Name, bMenuItemEnabled)
                                oMenu.AddMenuItem(oMenuItem, oEventClass, Nothing, eUiMenuCommand.New_Event_Handler, False, True)
                            End If

                            ' Multiple handlers are told apart by value: "" shows as "  <Any
                            ' Value>" and "42" shows as "   (42)".
                            If oEventHandler.Value.Length = 0 Then
                                sCaption = "  <Any Value>"
                            Else
                                sCaption = "   (" & oEventHandler.Value & ")"
                            End If
                        ElseIf oEventHandler.Name = oEventHandler.Label OrElse oEventHandler.Name = Utils.TidyString(oEventHandler.Label) Then
                            sCaption = oEventHandler.Name
                        Else
                            sCaption = oEventHandler.Name & " - " & oEventHandler.Label
                        End If
                        oMenuItem = oMenu.AddMenuItem(sCaption, bMenuItemEnabled)


                        'add commands to handler to replace / remove / insert before / insert after 
                        'Disable these when we are over trigger tool
                        oMenu.AddMenuItem(oMenuItem, oEventClass, oEventHandler, eUiMenuCommand.Replace, False, True)
                        ' Insert before and insert after are left out when the menu is over a
                        ' trigger.
                        If Not oMenu.IsTrigger Then
                            oMenu.AddMenuItem(oMenuItem, oEventClass, oEventHandler, eUiMenuCommand.Insert_Before, False, True)
                            oMenu.AddMenuItem(oMenuItem, oEventClass, oEventHandler, eUiMenuCommand.Insert_After, False, True)
                        End If
                        ' Remove is hidden while something is being dropped.
                        oMenu.AddMenuItem(oMenuItem, oEventClass, oEventHandler, eUiMenuCommand.Remove, False, Not oMenu.IsBeingDropped)

                        ' Marks the class as handled, so neither its group entry nor the fallback
                        ' entry below is added again.
                        bAdd = False
                    End If
                Next

                If bAdd Then
                    oMenuItem = oMenu.AddMenuItem(Utils.TidyString(oEventClass.Name), bMenuItemEnabled)
                    oMenu.AddMenuItem(oMenuItem, oEventClass, Nothing, eUiMenuCommand.New_Event_Handler, False, True)
                End If

            Next


        End If

        Return True
    End Function

    ''' <summary>
    ''' Top-level items act on the tool itself. Cut, copy, save and properties need IsEditable, but
    ''' replace and remove do not. Nested items either create a handler or go to the handler stored
    ''' on the item. A repaint follows every command, even one that did nothing.
    ''' </summary>
    Public Overrides Sub DoCommand(ByRef oMenuItem As uiMenuItem)
        'Do immediate command thing here...
        If oMenuItem.TopLevel Then
            Select Case oMenuItem.Mode
                Case eUiMenuCommand.Replace
                    Me.DoReplace(oMenuItem, Nothing, TypeName, False, False)

                Case eUiMenuCommand.Remove
                    Me.DoRemove(False)

                Case eUiMenuCommand.Cut
                    If IsEditable Then Me.DoCut()

                Case eUiMenuCommand.Copy
                    If IsEditable Then Me.DoCopy()

                Case eUiMenuCommand.Save
                    If IsEditable Then ui.SaveElement(Me)
                Case eUiMenuCommand.Properties
                    If IsEditable Then ParentServer.ShowProperties(Me)

            End Select
        Else
            If oMenuItem.Mode = eUiMenuCommand.New_Event_Handler Then
                Me.DoNewEventHandler(oMenuItem)
            Else
                oMenuItem.EventHandler.DoCommand(oMenuItem)
            End If
        End If
        Me.ParentServer.RepaintElement()
    End Sub

    ''' <summary>
    ''' Goes ahead only if the base DoReplace returns True. For a class that allows several
    ''' handlers, the user types the selecting value; with no ValueHint the prompt says "the value".
    ''' A cancelled InputBox returns "", which the menu shows as "&lt;Any Value&gt;". A plug-in item
    ''' builds the handler from the plug-in; otherwise it is built from the first child of the
    ''' fragment's root.
    ''' </summary>
    Public Function DoNewEventHandler(ByRef oMenuItem As uiMenuItem)
        Dim oPlugIn As uiPlugInClass = oMenuItem.PlugIn

        Dim oEventClass As uiEventClass = oMenuItem.EventClass
        Dim oFragment As XmlDocument


        Dim sInitialValue As String = ""
        If MyBase.DoReplace(oMenuItem, oFragment, "Action", True, False) Then

            If oEventClass.AllowMultiple Then
                Dim sMsg As String = "Please enter the "
                Dim sCaption As String = oEventClass.ValueHint(Me)
                If sCaption.Length > 0 Then sMsg += sCaption Else sMsg += "value"
                sMsg += " used to select this event handler."

                sInitialValue = InputBox(sMsg, "Enter Multiple Value", "")
            End If

            If oMenuItem.FromPlugin Then
                Me.AddEventHandler(oEventClass, sInitialValue, oPlugIn)
            Else
                Me.AddEventHandler(oEventClass, sInitialValue, oFragment.DocumentElement.FirstChild)
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns only what ConfirmOperation reports for the given flag.
    ''' </summary>
    Public Overridable Function DoRemove(Optional ByVal bConfirmed As Boolean = False) As Boolean
        Return MyBase.ConfirmOperation("Remove", bConfirmed)
    End Function

    ''' <summary>
    ''' Asks once, copies while the tool still exists, then passes True to DoRemove so the user is
    ''' not asked a second time.
    ''' </summary>
    Public Sub DoCut()
        If MyBase.ConfirmOperation("Cut", False) Then
            Me.CopyFragmentToClipboard()
            Me.DoRemove(True)
        End If
    End Sub

    Public Sub DoCopy()
        Me.CopyFragmentToClipboard()
    End Sub

    Friend Sub CopyFragmentToClipboard()
        ' Passing True keeps the XML on the clipboard after the application exits.
        Clipboard.SetDataObject(Me.getXML, True)
    End Sub

    ''' <summary>
    ''' Each mapping row names an old event and value, plus the new handler and value. A row mapped
    ''' to "Delete Child Actions" is skipped, so its actions are not carried over. For other rows,
    ''' the old handler's action list moves into a new handler on this tool's plug-in. A row whose
    ''' old handler is not found is skipped. safeCString reads the cells as strings.
    ''' </summary>
    Public Sub RemapEvents(ByRef oOldTool As uiTool, ByRef oMappings As DataTable)
        Dim sHandler As String
        Dim sHandlerValue As String
        Dim sEvent As String
        Dim sEventValue As String

        Dim oRow As DataRow
        For Each oRow In oMappings.Rows
            sEvent = gfInterface.Utils.safeCString(oRow("OldEvent"))
            sEventValue = gfInterface.Utils.safeCString(oRow("OldEventValue"))
            sHandler = gfInterface.Utils.safeCString(oRow("NewHandler"))
            sHandlerValue = gfInterface.Utils.safeCString(oRow("NewHandlerValue"))

            If sHandler <> "Delete Child Actions" Then
                Dim oOldHandler As uiEventHandler = oOldTool.FindEventHandler(sEvent, sEventValue)
                If Not oOldHandler Is Nothing Then
                    Dim oLooseList As ArrayList = oOldHandler.ActionList()
                    Me.AddEventHandler(moPlugIn.GetEvent(sHandler), sHandlerValue, oLooseList)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' A tool with events asks the user through the replace dialog; a tool without events counts as
    ''' Ignore. Cancel returns this tool unchanged and marks nothing dirty. Ignore deletes this tool
    ''' with painting. OK remaps the events onto the new tool, then deletes this tool without
    ''' painting. The caller receives the tool that should now stand in this place.
    ''' </summary>
    Public Function replaceMeWith(ByRef oNewTool As uiTool) As uiTool
        Dim dlg As New frmReplaceTool
        Dim eDialogResult As DialogResult
        Dim hashParameterMaps As Hashtable
        If Me.Events.Count > 0 Then
            eDialogResult = dlg.ShowReplaceTool(Me, oNewTool, hashParameterMaps)
        Else
            eDialogResult = CType(vbIgnore, DialogResult)
        End If

        Select Case eDialogResult
            Case vbCancel
                Return Me 'Abort!
            Case vbIgnore
                'just delete the tool and carry on
                MyBase.DeleteElement(True) 'paint while doing this
            Case vbOK
                'remap events
                oNewTool.RemapEvents(Me, dlg.Mappings)
                MyBase.DeleteElement(False)

        End Select

        MyBase.MarkAsDirty()

        Return oNewTool

    End Function

    ''' <summary>
    ''' Places the icon at the offset, sized by the theme. The handlers go one column to the right,
    ''' one under another. For example, if a handler at Y 0 reaches down to Y 80 and elementSpacingY
    ''' is 10, the next handler starts at Y 90. ptOffset is a value copy, so the caller's point is
    ''' unchanged. Returns the union for the parent's layout, while rectTouched covers only the
    ''' icon.
    ''' </summary>
    Public Overrides Function CalculatePositions(ByVal ptOffset As System.Drawing.Point) As System.Drawing.RectangleF
        Dim sizeTool As SizeF = ui.CurrentTheme.getToolTouchRect(If(moPlugIn Is Nothing, ui.ToolIcon_Missing, moPlugIn.Image))
        mrectfElement = New RectangleF(ptOffset.X, ptOffset.Y, sizeTool.Width, sizeTool.Height)

        ptOffset.X += ui.elementSpacingX

        Dim rectTool As RectangleF = mrectfElement
        Dim oEvent As uiEventHandler
        For Each oEvent In malEvents
            Dim rect As RectangleF = oEvent.CalculatePositions(ptOffset)
            ' Empty rectangles are left out of the union, so they do not stretch it towards the
            ' origin.
            If Not rect.IsEmpty Then
                rectTool = RectangleF.Union(rectTool, rect)
            End If
            ' CInt rounds, so each handler starts on a whole pixel.
            ptOffset.Y = CInt(rectTool.Bottom + ui.elementSpacingY)
        Next
        mrectfHitTest = rectTool

        MyBase.rectTouched = Rectangle.Round(mrectfElement)
        Return rectTool

    End Function

    ''' <summary>
    ''' The NewEventHandler overloads only build a handler; AddEventHandler attaches it to the tool.
    ''' </summary>
    Public Function NewEventHandler(ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef oNewActionPlugIn As uiPlugInClass) As uiEventHandler
        Return New uiEventHandler(Me, oEventClass, sValue, oNewActionPlugIn)
    End Function

    Public Function NewEventHandler(ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef oFragment As XmlNode) As uiEventHandler
        Return New uiEventHandler(Me, oEventClass, sValue, oFragment)
    End Function

    Public Function NewEventHandler(ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef oExistingActions As ArrayList) As uiEventHandler
        Return New uiEventHandler(Me, oEventClass, sValue, oExistingActions)
    End Function

    Public Function AddEventHandler(ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef oNewActionPlugIn As uiPlugInClass) As uiAction
        Return AddEventHandler(NewEventHandler(oEventClass, sValue, oNewActionPlugIn))
    End Function

    Public Function AddEventHandler(ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef oFragment As XmlNode) As uiAction
        Return AddEventHandler(NewEventHandler(oEventClass, sValue, oFragment))
    End Function

    ''' <summary>
    ''' Appended last, so the new handler is laid out, painted and saved after the existing ones.
    ''' Its first action is returned for the caller to use, and the tool is marked dirty.
    ''' </summary>
    Public Function AddEventHandler(ByRef oUiEventHandler As uiEventHandler) As uiAction

        Dim oNewAction As uiAction
        Me.malEvents.Add(oUiEventHandler)

        oNewAction = oUiEventHandler.GetFirstAction

        MarkAsDirty()

        Return oNewAction

    End Function

    Public Function AddEventHandler(ByRef oEventClass As uiEventClass, ByVal sValue As String, ByRef alActions As ArrayList) As uiAction
        Return AddEventHandler(NewEventHandler(oEventClass, sValue, alActions))
    End Function

    ''' <summary>
    ''' Taken out of the list before Delete, then the tool is marked dirty.
    ''' </summary>
    Public Sub RemoveEventHandler(ByRef oEventHandler As uiEventHandler)
        Me.malEvents.Remove(oEventHandler)
        oEventHandler.Delete()
        MyBase.MarkAsDirty()
    End Sub

    ''' <summary>
    ''' Has no early exit, so when several handlers share the event name the last one decides the
    ''' result. Returns Nothing when none match.
    ''' </summary>
    Public Function GetFirstAction(ByVal sEvent As String) As uiAction
        Dim oEventHandler As uiEventHandler
        For Each oEventHandler In malEvents
            If oEventHandler.EventClass.Name = sEvent Then
                GetFirstAction = oEventHandler.GetFirstAction
            End If
        Next

    End Function

    ''' <summary>
    ''' A class that allows one handler matches by name alone and ignores sValue. A class that
    ''' allows several also needs an exact value match. Returns Nothing when none match.
    ''' </summary>
    Public Function FindEventHandler(ByVal sEvent As String, ByVal sValue As String) As uiEventHandler
        Dim oEventHandler As uiEventHandler
        For Each oEventHandler In malEvents
            If oEventHandler.EventClass.Name = sEvent Then
                If Not oEventHandler.EventClass.AllowMultiple Then
                    Return oEventHandler
                ElseIf oEventHandler.Value = sValue Then
                    Return oEventHandler
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Parameters are written before events. With malParameters empty, as for a missing plug-in, no
    ''' parameter XML is written from here.
    ''' </summary>
    Public Overrides Sub WriteClassXML(ByRef xmlWriter As System.Xml.XmlTextWriter)
        'Loop and build parameter fragments and events
        Dim oParam As uiParameterHandler
        For Each oParam In malParameters
            oParam.writeXML(xmlWriter)
        Next

        Dim oEventHandler As uiEventHandler
        For Each oEventHandler In malEvents
            oEventHandler.writeXML(xmlWriter, True)
        Next
    End Sub

    ''' <summary>
    ''' The outer rectangle rejects points outside the whole subtree cheaply. Inside the icon the
    ''' tool itself wins. Otherwise the first handler in list order that claims the point is
    ''' returned, else Nothing.
    ''' </summary>
    Public Overrides Function IsOver(ByRef ptPosition As System.Drawing.PointF, ByRef oDrawOptions As uiDrawOptions) As uiElement
        'Test mrectsHitTest and then mrectfElement
        Dim oElement As uiElement = Nothing

        If oDrawOptions.IsPointInside(ptPosition, mrectfHitTest) Then 'if inside the hit test rect then
            If oDrawOptions.IsPointInside(ptPosition, mrectfElement) Then 'if inside the element rect then
                Return Me
            Else ', check each event handler.
                Dim oEventHandler As uiEventHandler
                For Each oEventHandler In malEvents
                    oElement = oEventHandler.IsOver(ptPosition, oDrawOptions)
                    If Not oElement Is Nothing Then Return oElement
                Next
            End If
        End If

        Return oElement
    End Function

    ''' <summary>
    ''' Uses the whole hit-test rectangle, so a point over a child handler also counts.
    ''' </summary>
    Public Function IsOverTigger(ByRef ptPosition As System.Drawing.PointF, ByRef oDrawOptions As uiDrawOptions) As Boolean
        Return oDrawOptions.IsPointInside(ptPosition, mrectfHitTest)
    End Function

    Public Overrides Function CanDrop(ByVal bAction As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' Writes the group start, the HTML for an "init" message, then the group end, in that order.
    ''' The literal False passed to the ByRef flag is a temporary, so the validity result is
    ''' dropped.
    ''' </summary>
    Public Sub WriteGroupHandler(ByVal sToolId As String, ByVal sGroupId As String, ByRef oClientSettingsHandler As ClientSettingsHandler)
        Dim sHTML As String
        oClientSettingsHandler.WriteGroupStart(sToolId, sGroupId)
        sHTML = Me.ProcessSettingsMessage(New gfInterface.gfComInterface.SettingsGroupMessage(sToolId, sGroupId, "", Nothing, "init"), oClientSettingsHandler, False)
        oClientSettingsHandler.Append(sHTML)
        oClientSettingsHandler.WriteGroupEnd()

    End Sub

    ''' <summary>
    ''' Task label "Import" and tool label "Read File" give "Import-Read File". An empty tool label
    ''' gives just "Import".
    ''' </summary>
    Public Overrides ReadOnly Property SaveName() As String
        Get
            Dim sSaveName As String = ParentTask.Label
            If Me.Label.Length > 0 Then sSaveName &= "-" & Label
            Return sSaveName
        End Get
    End Property

    ''' <summary>
    ''' Server "Main", task 3 and label "Copy" give "Main Task 3: Copy".
    ''' </summary>
    Public Overrides Function LogCaption() As String
        Return ParentServer.Name & " Task " & ParentTask.TaskId & ": " & Me.Label
    End Function

    ''' <summary>
    ''' Selection is handled by the parent server, not by the tool.
    ''' </summary>
    Public Overrides Sub SelectElement()
        ParentServer.SelectElement(Me)
    End Sub

End Class
