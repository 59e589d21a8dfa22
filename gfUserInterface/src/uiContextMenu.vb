' Builds the right-click menu for a flowchart element. The constructor stores the selection, any
' plugin being dropped, the server, the panel and the nearest task, then passes itself to the
' selected element's CreateContextMenu. The element adds its own items through the AddMenuItem
' overloads. For each command these add either a plain command item or a submenu of triggers or
' actions, filled from the server's plugin list. The read-only properties expose the stored state
' so elements can tailor their items, and On_Click sends a chosen item back to the selected
' element's DoCommand.
Imports System.Windows.Forms
Imports gfInterface
''' <summary>
''' '''  Basic class for creating menus for any selected item.
''' '''  It also provides a method to add menu items for a trigger for the
''' '''  Server to use.
''' </summary>
''' <remarks></remarks>
Public Class uiContextMenu
    Inherits ContextMenu

    Public Event ShowProperties(ByVal oSelected As uiElement)
    Dim moSelectedElement As uiElement
    Dim moNearestTask As uiTask
    Dim moDroppedPlugin As uiPlugInClass
    Dim moServer As uiServer
    Dim moPanFlowchart As Panel
    Dim mbMainMenu As Boolean
    ''' <summary>
    ''' All state is stored before CreateContextMenu runs, because the element reads IsTrigger,
    ''' IsBeingDropped, IsDroppedTrigger and the other properties while it adds items. A Nothing
    ''' selection leaves the menu empty.
    ''' </summary>
    Public Sub New(ByRef oSelectedElement As uiElement, ByRef oDroppedPlugin As uiPlugInClass, ByRef oServer As uiServer, ByRef oPanFlowchart As Panel, ByRef oNearestTask As uiTask, Optional ByVal bMainMenu As Boolean = False)
        MyBase.New()
        'check for valid selection
        moSelectedElement = oSelectedElement
        moDroppedPlugin = oDroppedPlugin
        moServer = oServer
        moPanFlowchart = oPanFlowchart
        mbMainMenu = bMainMenu
        moNearestTask = oNearestTask

        If oSelectedElement IsNot Nothing Then
            ' When the element returns False, any items it had already added are removed, so the
            ' menu shows nothing rather than a partial list.
            If Not oSelectedElement.CreateContextMenu(Me) Then
                MenuItems.Clear()
            End If
        End If


    End Sub
    Public ReadOnly Property IsTrigger() As Boolean
        Get
            If TypeOf moSelectedElement Is uiTrigger Then Return True Else Return False
        End Get
    End Property
    Public ReadOnly Property NearestTask() As uiTask
        Get
            Return moNearestTask
        End Get
    End Property
    ''' <summary>
    ''' With a plugin being dropped, the answer follows the plugin, and anything that is not an
    ''' action counts as a trigger. Without one, only a selected uiServer yields True.
    ''' </summary>
    Public ReadOnly Property IsDroppedTrigger() As Boolean
        Get
            If moDroppedPlugin IsNot Nothing Then
                Return Not moDroppedPlugin.IsAction
            Else
                If TypeOf moSelectedElement Is uiServer Then
                    Return True
                Else
                    Return False
                End If

            End If
        End Get
    End Property
    Public ReadOnly Property IsBeingDropped() As Boolean
        'Used to check if the new menu item under creation is for an add operation.
        Get
            Return Not moDroppedPlugin Is Nothing
        End Get
    End Property
    Public ReadOnly Property DroppedPlugIn() As uiPlugInClass
        Get
            Return moDroppedPlugin
        End Get
    End Property
    Public ReadOnly Property IsMainMenu() As Boolean
        Get
            Return mbMainMenu
        End Get
    End Property
#Region "CreatingSubMenus"
    Public Sub AddToolTip(ByRef oMenuItem As MenuItem, ByVal sTooltip As String)
    End Sub
    Public Function CreateTriggersMenu(ByRef oContextMenu As ContextMenu, ByRef oEventClass As uiEventClass, ByVal oEventHandler As uiEventHandler, ByVal eUiMenuCommand As eUiMenuCommand, ByVal bTopLevel As Boolean) As uiMenuItem
        Dim oTopMenuItem As uiMenuItem
        ' The top item has no event class or handler. It is only a container that
        ' InitializeTriggersMenu fills with trigger entries for the given command, and it needs
        ' moServer to be set.
        oTopMenuItem = New uiMenuItem(Me, Nothing, Nothing, eUiMenuCommand, eCommandSource.plugin, bTopLevel, , "")
        'Adding Plugins menus
        moServer.PlugIns.InitializeTriggersMenu(oContextMenu, oTopMenuItem, oEventClass, oEventHandler, eUiMenuCommand, bTopLevel)
        Return oTopMenuItem
    End Function
    Public Function CreateActionsMenu(ByRef oContextMenu As ContextMenu, ByRef oEventClass As uiEventClass, ByVal oEventHandler As uiEventHandler, ByVal eUiMenuCommand As eUiMenuCommand, ByVal bTopLevel As Boolean) As uiMenuItem
        Dim oTopMenuItem As uiMenuItem
        oTopMenuItem = New uiMenuItem(Me, Nothing, Nothing, eUiMenuCommand, eCommandSource.plugin, bTopLevel, , "")
        ' Only these three commands get a caption here; any other command keeps whatever text the
        ' uiMenuItem constructor gave it.
        Select Case eUiMenuCommand
            Case eUiMenuCommand.Replace
                oTopMenuItem.Text = "Replace With"
            Case eUiMenuCommand.Insert_After
                oTopMenuItem.Text = "Insert Action After"
            Case eUiMenuCommand.Insert_Before
                oTopMenuItem.Text = "Insert Action Before"
        End Select

        ' A top-level command on a selected trigger lists triggers instead of actions, so Replace
        ' With on a trigger offers other triggers.
        If Me.IsTrigger And bTopLevel Then
            moServer.PlugIns.InitializeTriggersMenu(oContextMenu, oTopMenuItem, oEventClass, oEventHandler, eUiMenuCommand, bTopLevel)
        Else
            moServer.PlugIns.InitializeActionsMenu(oContextMenu, oTopMenuItem, oEventClass, oEventHandler, eUiMenuCommand, bTopLevel)
        End If
        Return oTopMenuItem
    End Function
#End Region


#Region "AddingMenuItems"
    ''' <summary>
    ''' Shortcut overloads: without an explicit event class, the item is top level (bTopLevel True)
    ''' and has no event class or handler.
    ''' </summary>
    Public Function AddMenuItem(ByVal eUiMenuCommand As eUiMenuCommand, ByVal bEnabled As Boolean) As uiMenuItem
        Return AddMenuItem(Nothing, Nothing, Nothing, eUiMenuCommand, True, bEnabled)
    End Function
    Public Function AddMenuItem(ByRef oParentMenuItem As MenuItem, ByVal eUiMenuCommand As eUiMenuCommand, ByVal bEnabled As Boolean) As uiMenuItem
        Return AddMenuItem(oParentMenuItem, Nothing, Nothing, eUiMenuCommand, True, bEnabled)
    End Function
    ''' <summary>
    ''' Adds simple menuitem to the context menu without specific functionality of uiMenuItem.
    ''' </summary>
    ''' <param name="sCaption"></param>
    ''' <param name="bEnabled"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddMenuItem(ByVal sCaption As String, ByVal bEnabled As Boolean) As MenuItem
        ' Unlike the other overloads, this returns a plain MenuItem. Only its caption and enabled
        ' state are set, and it gets no command and no plugin submenu.
        Dim oMenuItem As MenuItem

        oMenuItem = New MenuItem(sCaption)
        oMenuItem.Enabled = bEnabled
        MenuItems.Add(oMenuItem)
        Return oMenuItem
    End Function
    Public Function AddMenuItem(ByRef oEventClass As uiEventClass, ByVal oEventHandler As uiEventHandler, ByVal eUiMenuCommand As eUiMenuCommand, ByVal bTopLevel As Boolean, ByVal bEnabled As Boolean) As uiMenuItem
        Return AddMenuItem(Nothing, oEventClass, oEventHandler, eUiMenuCommand, bTopLevel, bEnabled)
    End Function
    Public Function AddMenuItem(ByRef oParentMenuItem As MenuItem, ByRef oEventClass As uiEventClass, ByVal oEventHandler As uiEventHandler, ByVal eUiMenuCommand As eUiMenuCommand, ByVal bTopLevel As Boolean, ByVal bEnabled As Boolean) As uiMenuItem

        ' A freshly declared local is Nothing, so the first branch runs and this menu itself
        ' supplies IsBeingDropped and IsDroppedTrigger below.
        Dim oContextMenu As uiContextMenu
        If oContextMenu Is Nothing Then
            oContextMenu = Me
        Else
            oParentMenuItem.GetContextMenu()
        End If

        Dim oNewMenuItem As uiMenuItem
        ' A drop, or a command for which iMenu.OptionHasList is False, gets a single command item.
        ' Otherwise the item becomes a plugin submenu: triggers when IsDroppedTrigger holds,
        ' actions when it does not.
        If oContextMenu.IsBeingDropped OrElse Not iMenu.OptionHasList(eUiMenuCommand) Then
            oNewMenuItem = New uiMenuItem(Me, oEventClass, oEventHandler, eUiMenuCommand, eCommandSource.plugin, bTopLevel, , "")
        Else
            If oContextMenu.IsDroppedTrigger Then
                oNewMenuItem = oContextMenu.CreateTriggersMenu(oContextMenu, oEventClass, oEventHandler, eUiMenuCommand, bTopLevel)
            Else
                oNewMenuItem = oContextMenu.CreateActionsMenu(oContextMenu, oEventClass, oEventHandler, eUiMenuCommand, bTopLevel)
            End If
        End If
        ' With no parent, the item goes at the top of this menu; otherwise it nests under the
        ' given item. Enabled is set after both paths, so either kind of item honours bEnabled.
        If oParentMenuItem Is Nothing Then

            MenuItems.Add(oNewMenuItem)
        Else

            oParentMenuItem.MenuItems.Add(oNewMenuItem)
        End If
        oNewMenuItem.Enabled = bEnabled
        Return oNewMenuItem

    End Function
#End Region

    Public Sub On_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' DoEvents lets pending window messages, such as the menu closing and repaints, be
            ' handled before the command runs.
            Application.DoEvents()
            ' The sender is taken as a uiMenuItem and passed whole to the selected element, which
            ' reads the command from it. Any exception, including one from this conversion, goes
            ' to PresentError instead of leaving the click handler.
            Dim oMenuItem As uiMenuItem = sender
            moSelectedElement.DoCommand(oMenuItem)

        Catch ex As Exception
            PresentError(ex, "An error occurred processing a menu command.", "Please report this error to the helpdesk.")
        End Try
    End Sub

End Class
