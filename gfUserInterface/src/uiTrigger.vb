' Represents a trigger as a tool whose removal and replacement act on the server. Both
' constructors go through trigger_shared_new, which marks the trigger as standard and sets up
' parameters and events from the node. DoRemove and DoReplace call ParentServer only after the
' base tool succeeds. The context menu builds its Trigger submenu before passing the menu to the
' base class.
Option Strict On
Option Explicit On
Imports System.Xml
Imports System.Windows.Forms
Imports gfInterface.Utils

Public NotInheritable Class uiTrigger
    Inherits uiTool


    Private Enum trigger_type
        standard
        template
        based_on_template
    End Enum

    Private meTriggerType As trigger_type

#Region " Initialisation "
    Public Sub New(ByRef oTask As uiTask, ByRef oPlugIn As uiPlugInClass)
        MyBase.New(oTask, Nothing, oPlugIn, "", "", "")
        ' No XML node exists here, so Nothing goes to InitParametersAndEvents.
        trigger_shared_new(Nothing, oTask)
    End Sub

    Public Sub New(ByRef oTask As uiTask, ByRef oNode As XmlNode)
        MyBase.New(oTask, Nothing, oNode)
        trigger_shared_new(oNode, oTask)
    End Sub

    Private Sub trigger_shared_new(ByRef oNode As XmlNode, ByRef oTask As uiTask)

        'Constructor
        meTriggerType = trigger_type.standard
        InitParametersAndEvents(oNode)

    End Sub

#End Region

#Region " TriggerType "
    Private Property TriggerType() As trigger_type
        Get
            Return meTriggerType
        End Get

        Set(ByVal Value As trigger_type)
            meTriggerType = Value
        End Set
    End Property
#End Region

#Region " Context Menu "
    Public Overrides Function CreateContextMenu(ByRef oMenu As uiContextMenu) As Boolean
        Dim oMainMenuItem As MenuItem

        'Generate Menu
        oMainMenuItem = oMenu.AddMenuItem("Trigger", Not (oMenu.IsDroppedTrigger = False AndAlso oMenu.IsBeingDropped = True))
        ' Help, like the Trigger entry itself, stays enabled except while something other than a
        ' trigger is being dropped.
        oMenu.AddMenuItem(oMainMenuItem, eUiMenuCommand.Help, Not (oMenu.IsDroppedTrigger = False AndAlso oMenu.IsBeingDropped = True))
        ' Replace is enabled outside a drop, or when the dropped item is itself a trigger.
        oMenu.AddMenuItem(oMainMenuItem, eUiMenuCommand.Replace, Not oMenu.IsBeingDropped Or oMenu.IsDroppedTrigger)

        oMenu.AddMenuItem(oMainMenuItem, eUiMenuCommand.Remove, Not oMenu.IsBeingDropped)
        ' Cut, Copy, Save and Properties need an editable trigger and no drop in progress.
        oMenu.AddMenuItem(oMainMenuItem, eUiMenuCommand.Cut, Not oMenu.IsBeingDropped And Me.IsEditable)
        oMenu.AddMenuItem(oMainMenuItem, eUiMenuCommand.Copy, Not oMenu.IsBeingDropped And Me.IsEditable)
        oMenu.AddMenuItem(oMainMenuItem, eUiMenuCommand.Save, Not oMenu.IsBeingDropped And Me.IsEditable)

        oMainMenuItem.MenuItems.Add("-")

        oMenu.AddMenuItem(oMainMenuItem, eUiMenuCommand.Properties, Not oMenu.IsBeingDropped And Me.IsEditable)

        ' Top-level separator between the Trigger submenu and the entries the base class adds.
        oMenu.AddMenuItem("-", True)

        'delegate to parent
        Return MyBase.CreateContextMenu(oMenu)

    End Function

#End Region

    ''' <summary>
    ''' Removing a trigger removes its whole parent task from the server. If the base removal fails,
    ''' the function reaches its end without Return and gives False.
    ''' </summary>
    Public Overrides Function DoRemove(Optional ByVal bConfirmed As Boolean = False) As Boolean

        'Call tool function to manage standard removal functionality
        If MyBase.DoRemove(bConfirmed) Then

            'Remove from server
            ParentServer.RemoveTask(ParentTask)
            Return True
        End If
    End Function

    Public Overrides Function DoReplace(ByRef oMenuItem As uiMenuItem, _
                                        ByRef oFragment As XmlDocument, _
                                        ByVal sDestinationType As String, _
                                        ByVal bConfirmed As Boolean, _
                                        ByRef bShowComments As Boolean) As Boolean

        If MyBase.DoReplace(oMenuItem, oFragment, sDestinationType, bConfirmed, bShowComments) Then
            ' A plug-in menu item replaces the trigger from the plug-in. Otherwise the new trigger
            ' is the first child of the fragment's root element.
            If oMenuItem.FromPlugin Then
                ParentServer.ReplaceTrigger(Me, oMenuItem.PlugIn)
            Else
                ParentServer.ReplaceTrigger(Me, oFragment.DocumentElement.FirstChild)
            End If
            Return True
        End If

    End Function

    ''' <summary>
    ''' Accepts drops whatever bAction says.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal bAction As Boolean) As Boolean
        Return True
    End Function

End Class
