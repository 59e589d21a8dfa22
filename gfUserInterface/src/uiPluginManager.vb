' Models plug-in tools that servers describe in XML and files them in a dockable toolbox.
' uiPlugInClass is built from an action or trigger node. It decodes an optional base64 image,
' collects the node's param, event and Value children, and records for each server the pack and
' versions that server reports. uiMissingPlugInClass stands in for a plugin that no server
' defines. uiPlugInManager keeps one uiPlugInClass per name across all servers and one pane per
' group, building controls through Invoke on the toolbox's thread, while AddingPlugins and
' FinishedAddingPlugins bracket bulk loads. uiRemotingEventHandler relays remoting messages as a
' .NET event.
Imports gfInterface.gfComInterface
Imports gfInterface

Imports System.Xml
Imports Toolbox
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System
Public Class uiPlugInClass
    Implements Toolbox.iToolBoxItem

#Region "Member Vars   ***********************************************************************"

    Private msName As String
    Private msDescription As String
    Private moType As PlugInType
    Private msGroup As String
    ''' <summary>
    ''' These lists keep load order, and lookups pass them to UnsortedSearch with the wanted name.
    ''' </summary>
    Private malEvents As ArrayList
    Private malValues As ArrayList
    Private malParameters As ArrayList
    ''' <summary>
    ''' Keyed by server name, each entry is a uiPlugInClassServer holding the pack, version and
    ''' required engine version for that server.
    ''' </summary>
    Private malServers As Hashtable
    ''' <summary>
    ''' moImage is the toolbox icon, scaled to toolbox size with white made transparent, while
    ''' moNonTransparentImage keeps the decoded image as sent; either is generated lazily when the
    ''' XML carried none.
    ''' </summary>
    Private moImage As Image
    Private moNonTransparentImage As Image
    ''' <summary>
    ''' True only when the defining node is named action; any other node name makes the plugin a
    ''' trigger.
    ''' </summary>
    Private mbAction As Boolean


    ''' <summary>
    ''' Set by uiPlugInManager.AddPlugin when the plugin is first registered.
    ''' </summary>
    Private moGroupPane As frmDocToolboxPane
#End Region

#Region "New & Load Functions   **************************************************************"


    Enum PlugInType
        trigger
        action
    End Enum

    ''' <summary>
    ''' Builds a placeholder for a plugin with no server definition. Its empty group becomes
    ''' "NORROFEN" in new_shared, and since no image is set, the icon is generated on first use.
    ''' </summary>
    Friend Sub New(ByVal sName As String)
        msName = sName
        msDescription = "This plugin is not available on the server.  Please check the server installation."
        msGroup = ""
        new_shared()
    End Sub

    ''' <summary>
    ''' new_shared must run before the child loop, because it creates the lists that the Add methods
    ''' fill.
    ''' </summary>
    Public Sub New(ByRef oNode As xml.XmlNode)

        msName = getAttribute(oNode, "name")
        msDescription = getAttribute(oNode, "description")
        ' The group is tidied here, but the name is kept raw and is only tidied for Caption.
        msGroup = TidyString(getAttribute(oNode, "group"))

        mbAction = oNode.Name = "action"

        Dim oChildNode As Xml.XmlNode

        Dim oImg As System.Drawing.Bitmap

        Dim sbase64 As String
        Dim oImage As Image

        Dim oImageNode As XmlNode = oNode.SelectSingleNode("image")
        If Not oImageNode Is Nothing Then
            sbase64 = oImageNode.InnerText
            ' Missing or empty image text leaves both images as Nothing, so the Image getters
            ' generate one later.
            If Not sbase64 Is Nothing AndAlso sbase64.Length > 0 Then
                oImage = ConvertBase64ToImage(sbase64)
                moNonTransparentImage = oImage
                ' The scaled copy is a new Bitmap, so making white transparent changes only the
                ' toolbox icon and leaves moNonTransparentImage as decoded.
                oImg = New Bitmap(oImage, New Size(ui.ToolboxIconWidth, ui.ToolboxIconHeight))
                oImg.MakeTransparent(Color.White)
                moImage = oImg
            End If
        End If

        new_shared()

        For Each oChildNode In oNode.ChildNodes
            ' Child names match case-sensitively, with Value capitalised but param and event
            ' lower-case; any other child, such as image, is ignored here.
            Select Case oChildNode.Name
                Case "param"

                    AddParameter(oChildNode)

                Case "event"
                    AddEvent(oChildNode)
                Case "Value"
                    AddValue(oChildNode)
            End Select
        Next

    End Sub

    Private Sub new_shared()

        ' An empty group or "Default" is filed under "NORROFEN", so every plugin lands in a
        ' named toolbox group.
        If msGroup.Length = 0 OrElse msGroup = "Default" Then msGroup = "NORROFEN"

        malParameters = New ArrayList(10)
        malEvents = New ArrayList(10)
        malValues = New ArrayList(10)
        malServers = New Hashtable(10)


    End Sub

    Public Property ToolBoxPane() As frmDocToolboxPane
        Get
            Return moGroupPane
        End Get
        Set(ByVal Value As frmDocToolboxPane)
            moGroupPane = Value
        End Set

    End Property

    ''' <summary>
    ''' Reads the pack, version and engine_version attributes from the plugin node as that server
    ''' sent it.
    ''' </summary>
    Public Sub AddServer(ByRef oServer As uiServer, ByRef oChildNode As XmlNode)
        AddServer(oServer, getAttribute(oChildNode, "pack"), getAttribute(oChildNode, "version"), getAttribute(oChildNode, "engine_version"))

    End Sub


    Public Sub AddServer(ByRef oServer As uiServer,
                         ByVal sPack As String,
                         ByVal sVersion As String,
                         ByVal sEngineVersionRequired As String)

        ' Removing first lets a re-registered server overwrite its entry, since Hashtable.Add
        ' throws on a duplicate key.
        If malServers.Contains(oServer.Name) Then
            malServers.Remove(oServer.Name)
        End If

        Dim oPlugInServer As New uiPlugInClassServer(oServer, sPack, sVersion, sEngineVersionRequired)
        malServers.Add(oServer.Name, oPlugInServer)
    End Sub

    Public Sub RemoveServer(ByRef oServer As uiServer)

        If malServers.Contains(oServer.Name) Then
            malServers.Remove(oServer.Name)

        End If


    End Sub

    ''' <summary>
    ''' The ID is the lower-cased name attribute, whereas Name and the manager's key keep the
    ''' original case.
    ''' </summary>
    Public Shared Function GetPluginIDFromNode(ByRef oNode As Xml.XmlNode)
        GetPluginIDFromNode = getAttribute(oNode, "name").ToLower
    End Function


#End Region

#Region "Properties   ************************************************************************"

    Public ReadOnly Property Name() As String
        Get
            Name = msName
        End Get
    End Property


    ''' <summary>
    ''' The toolbox shows the tidied name, while the raw Name stays the registry key.
    ''' </summary>
    Public ReadOnly Property Caption() As String Implements iToolBoxItem.Caption
        Get
            Return TidyString(msName)
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Description = msDescription
        End Get
    End Property

    Public ReadOnly Property Group() As String Implements iToolBoxItem.Group
        Get
            Group = msGroup
        End Get
    End Property

    Public ReadOnly Property IsAction() As Boolean
        Get
            IsAction = mbAction
        End Get
    End Property

    Public ReadOnly Property IsTrigger() As Boolean
        Get
            IsTrigger = Not mbAction
        End Get
    End Property


    Public ReadOnly Property Parameters() As ArrayList
        Get
            Parameters = malParameters
        End Get
    End Property

    Public ReadOnly Property Events() As ArrayList
        Get
            Events = malEvents
        End Get
    End Property

    Public ReadOnly Property Values() As ArrayList
        Get
            Values = malValues
        End Get
    End Property


    ''' <summary>
    ''' When there is no image, one is generated from the caption and cached, so later calls return
    ''' the same object.
    ''' </summary>
    Public Overridable ReadOnly Property Image() As System.Drawing.Image Implements iToolBoxItem.Image
        Get
            If moImage Is Nothing AndAlso moImage Is Nothing Then

                moImage = getDefaultToolIcon(Caption)

            End If
            Return moImage
        End Get

    End Property


    ''' <summary>
    ''' This fallback is generated from the raw Name rather than from Caption.
    ''' </summary>
    Public ReadOnly Property NonTransparentImage() As System.Drawing.Image
        Get
            If moNonTransparentImage Is Nothing Then
                moNonTransparentImage = getDefaultToolIcon(Name)

            End If
            Return moNonTransparentImage
        End Get

    End Property

#End Region

#Region "Lookup Functions   ******************************************************************"


    ''' <summary>
    ''' Each lookup throws when nothing matches, so HasEvent is the way to test for an event without
    ''' catching.
    ''' </summary>
    Public Function GetParameter(ByVal sName As String) As uiParameterClass
        GetParameter = UnsortedSearch(malParameters, sName)
        If GetParameter Is Nothing Then Throw New Exception("Cannot find Parameter " & sName)
    End Function

    Public Overridable Function GetEvent(ByVal sName As String) As uiEventClass

        GetEvent = UnsortedSearch(malEvents, sName)
        If GetEvent Is Nothing Then Throw New Exception("Cannot find  Event  " & sName)
    End Function

    Public Function GetValue(ByVal sName As String) As uiValueClass
        GetValue = UnsortedSearch(malValues, sName)
        If GetValue Is Nothing Then Throw New Exception("Cannot find Value " & sName)

    End Function


    Public Function HasEvent(ByVal sName As String) As Boolean

        Return UnsortedSearch(malEvents, sName) IsNot Nothing

    End Function

#End Region

#Region "Load Plugin Info.  (Functions  for loading info. from XML)"



    Private Sub AddParameter(ByRef oChildNode As XmlNode)
        Dim oParameter As uiParameterClass
        oParameter = New uiParameterClass(oChildNode)
        Parameters.Add(oParameter)
    End Sub

    Private Sub AddEvent(ByRef oChildNode As XmlNode)
        Dim oEvent As uiEventClass
        oEvent = New uiEventClass(oChildNode)
        malEvents.Add(oEvent)

    End Sub


    Private Sub AddValue(ByRef oChildNode As XmlNode)
        Dim oValue As uiValueClass
        oValue = New uiValueClass(oChildNode)
        malValues.Add(oValue)


    End Sub


    ''' <summary>
    ''' uiMissingPlugInClass uses this to fill parameters, because its placeholder constructor never
    ''' reads child nodes.
    ''' </summary>
    Friend Sub AddParameterFromTool(ByRef oChildNode As XmlNode)

        Dim oParameter As New uiParameterClass(oChildNode)
        Parameters.Add(oParameter)
    End Sub

#End Region 'Functions to load the plugin info from the XML file


    ''' <summary>
    ''' Every defined value is wrapped with the caller's tool and level and appended; nothing is
    ''' cleared first, so repeated calls add repeats.
    ''' </summary>
    Public Sub AppendAllowedValues(ByRef alAllowedValues As ArrayList, oParentTool As uiTool, ByRef iLevel As Integer)

        Dim oVal As uiValueClass
        For Each oVal In malValues
            alAllowedValues.Add(New uiValueHandler(oVal, oParentTool, iLevel))
        Next
    End Sub

    Public ReadOnly Property Tooltip As Object Implements iToolBoxItem.Tooltip

        Get

            Dim sTooltip As String
            Dim oValue As uiValueClass
            ' The tooltip is built as caption plus " Action" or " Trigger", then the description
            ' if it is non-empty, then one "{name}  - description" line per value, then the server
            ' details.
            sTooltip = Caption & IIf(IsAction, " Action", " Trigger")
            If Description.Length > 0 Then sTooltip &= vbCrLf & Description

            If malValues.Count > 0 Then
                sTooltip &= vbCrLf & "Values Defined:"
                For Each oValue In malValues
                    sTooltip &= vbCrLf & " {" & oValue.Name & "}  - " & oValue.Description
                Next
            End If

            ' With no server selected, the server lines are left out entirely.
            Dim sCurrentServer As String = ui.getCurrentlySelectedServer

            If sCurrentServer IsNot Nothing Then
                Dim oPlugInServer As uiPlugInClassServer
                ' The Hashtable indexer yields Nothing for an unknown key, which is how a tool
                ' missing from this server is detected.
                oPlugInServer = malServers(sCurrentServer)
                If oPlugInServer IsNot Nothing Then
                    ' The text PlugIns is stripped from the pack name for display.
                    sTooltip &= vbCrLf & "Pack: " & oPlugInServer.Pack.Replace("PlugIns", "")
                    If oPlugInServer.Version.Length > 0 Then sTooltip &= " v." & oPlugInServer.Version
                    If oPlugInServer.EngineRequired.Length > 0 Then sTooltip &= " req. NORROFEN " & oPlugInServer.EngineRequired

                Else
                    sTooltip &= vbCrLf & "WARNING: This tool is not installed on this server!"
                End If

            End If


            Return sTooltip
        End Get
    End Property

End Class

''' <summary>
''' A placeholder for a tool that no connected server defines: it always shows the missing-tool icon
''' and accepts any event name.
''' </summary>
Public Class uiMissingPlugInClass
    Inherits uiPlugInClass

    Public Sub New(ByVal sName As String)
        MyBase.New(sName)
    End Sub
    Public Sub LoadParameters(ByRef oNode As XmlNode)

        Dim oChildNode As Xml.XmlNode
        ' A param that throws while loading is skipped, so the remaining params still load.
        For Each oChildNode In oNode.SelectNodes("param")
            Try
                AddParameterFromTool(oChildNode)
            Catch ex As Exception


            End Try

        Next

    End Sub

    Public Overrides ReadOnly Property Image() As System.Drawing.Image


        Get

            Return ui.ToolIcon_Missing
        End Get

    End Property

    ''' <summary>
    ''' A fresh event is made for any name, so callers never get the not-found exception that the
    ''' base class throws.
    ''' </summary>
    Public Overrides Function GetEvent(ByVal sName As String) As uiEventClass

        Return New uiEventClass(sName)
    End Function

End Class

Partial Public NotInheritable Class uiPlugInManager

#Region "Member Vars   ***********************************************************************"
    ''' <summary>
    ''' mhtGroups maps a group name to its pane, and mhtPlugins maps a plugin Name to the shared
    ''' uiPlugInClass; in this class both are written only inside AddPlugin's lock.
    ''' </summary>
    Private moToolBoxForm As frmDocToolbox
    Private mhtGroups As New Hashtable
    Private mhtPlugins As New Hashtable
    ''' <summary>
    ''' Counts open AddingPlugins calls against FinishedAddingPlugins.
    ''' </summary>
    Private miPluginsAddingCount As Object = 0

#End Region


#Region "New & Initialization Functions   ****************************************************"

    ''' <summary>
    ''' The toolbox docks at the right and is hidden rather than disposed on close, then the saved
    ''' display_toolbox setting is applied.
    ''' </summary>
    Public Sub New(ByRef dckPanel As WeifenLuo.WinFormsUI.DockPanel)

        moToolBoxForm = New frmDocToolbox
        moToolBoxForm.ShowHint = WeifenLuo.WinFormsUI.DockState.DockRight
        moToolBoxForm.HideOnClose = True
        moToolBoxForm.Show(dckPanel)
        moToolBoxForm.Pane.Width = 1000
        Show(ui.display_toolbox)

    End Sub

#End Region

#Region "Overloaded Methods   ****************************************************************"

    ''' <summary>
    ''' Hiding switches the toolbox to auto-hide rather than closing it, and the stored setting, the
    ''' View menu check and the toolbar follow bShow.
    ''' </summary>
    Public Function Show(ByVal bShow As Boolean) As Boolean

        moToolBoxForm.DockState = CType(IIf(bShow, WeifenLuo.WinFormsUI.DockState.DockRight, WeifenLuo.WinFormsUI.DockState.DockRightAutoHide), WeifenLuo.WinFormsUI.DockState)
        ui.display_toolbox = bShow
        ui.mainForm.mnuViewToolbox.Checked = bShow
        ui.mainForm.updateToolbarFromMenu()
        Return bShow
    End Function

    ''' <summary>
    ''' Locking on the manager's type serialises concurrent server loads, so each name is registered
    ''' once and each pane is made once. For a name already known, the new node is parsed but
    ''' discarded and only its server details are kept. On error the exception goes to uiMessenger
    ''' and the function returns Nothing.
    ''' </summary>
    Public Function AddPlugin(ByRef oChildNode As XmlNode, ByRef oServer As uiServer) As uiPlugInClass

        Dim oPlugin As uiPlugInClass


        Try
            SyncLock GetType(uiPlugInManager)

                oPlugin = New uiPlugInClass(oChildNode)

                If mhtPlugins.Contains(oPlugin.Name) Then

                    oPlugin = mhtPlugins(oPlugin.Name)
                Else

                    mhtPlugins.Add(oPlugin.Name, oPlugin)

                    Dim oPane As frmDocToolboxPane = GetGroupPane(oPlugin.Group)
                    oPlugin.ToolBoxPane = oPane
                    Dim args() As Object = {oPlugin}

                    ' The pane is a control, so the plugin is added on the pane's thread through
                    ' Invoke, which waits until AddPane finishes.
                    oPane.Invoke(New delgtAddPlugin(AddressOf oPane.AddPlugin), args)

                End If

                ' This runs for new and existing plugins alike, so every server that reports the
                ' plugin is recorded.
                oPlugin.AddServer(oServer, oChildNode)

            End SyncLock

            AddPlugin = oPlugin

        Catch ex As Exception

            uiMessenger.RaiseError(ex)

        End Try

    End Function


    ''' <summary>
    ''' One toolbox pane per plug-in group, made on the toolbox's GUI thread the first time the
    ''' group is met.
    ''' </summary>
    Private Function GetGroupPane(ByVal sGroup As String) As frmDocToolboxPane
        If Not mhtGroups.Contains(sGroup) Then
            ' The value that Invoke returns from AddPane on the toolbox thread is what gets stored
            ' for the group.
            mhtGroups.Add(sGroup, moToolBoxForm.Invoke(New delgtAddPane(AddressOf moToolBoxForm.AddPane), New Object() {sGroup}))
        End If
        Return mhtGroups(sGroup)
    End Function

    ''' <summary>
    ''' Call before a batch of AddPlugin calls and pair it with FinishedAddingPlugins, so layout is
    ''' suspended while panes and tools are added.
    ''' </summary>
    Public Sub AddingPlugins()

        moToolBoxForm.SuspendLayout()
        moToolBoxForm.toolsdockPanel.SuspendLayout()
        miPluginsAddingCount += 1
    End Sub

    Public Sub FinishedAddingPlugins()
        miPluginsAddingCount -= 1
        ' Layout resumes in reverse order of suspension, inner panel first, and the pending layout
        ' is performed.
        moToolBoxForm.toolsdockPanel.ResumeLayout(True)
        moToolBoxForm.ResumeLayout(True)
    End Sub


#End Region

#Region "Properties   ************************************************************************"

    Public ReadOnly Property ToolboxForm() As frmDocToolbox
        Get
            Return moToolBoxForm
        End Get
    End Property


#End Region

End Class


<Serializable()>
Public Class uiRemotingEventHandler
    Inherits RemotingEventsClient

    Public Event MessageReceived(ByVal message As String, ByVal guidID As Guid, ByVal eMessageCode As egfMessageCodes)

    ''' <summary>
    ''' Runs on the remoting listener thread, which is named here, so MessageReceived handlers also
    ''' run there and not on the GUI thread. Any exception from a handler is written to the trace
    ''' and kept inside this call.
    ''' </summary>
    Public Overrides Function ReceiveMessage(ByVal message As String, ByVal guidID As Guid, ByVal eMessageCode As egfMessageCodes) As Object

        Try
            SetThreadName("EventsListener")

            RaiseEvent MessageReceived(message, guidID, eMessageCode)

        Catch ex As Exception

            Trace.WriteLine(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Name is inherited from RemotingEventsClient.
    ''' </summary>
    Public Sub New(ByVal sName As String)
        Name = sName
    End Sub

End Class
