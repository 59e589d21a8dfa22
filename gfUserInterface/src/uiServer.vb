' Represents one engine server in the workflow designer, holding its connection state and
' credentials and the ordered list of tasks drawn in its document window. Construction runs
' server_shared_new, and Connect then runs Connect_async on a worker thread.
' Connect_async_callback loads plugins and the workload on that thread, and ConnectComplete_async
' raises the connected state on the GUI thread. After connecting, engine messages arrive through
' moEventHandlerClient: they update the cached server status and queue elements for blinking. Task
' edits mark the server dirty, and UpdateServer sends getXML to the engine and reloads the result.
' SaveConfig writes the settings that the XmlNode constructor reads back.
#Region " -- Imports -- "
Imports gfInterface
Imports gfInterface.gfComInterface
Imports System.ComponentModel
Imports System.Runtime.Remoting
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Net
Imports System.Drawing.Drawing2D
Imports System.Management
Imports System.Windows.Forms
Imports System.Threading
Imports System.Drawing
Imports RebarDotNet
Imports gfInterface.Utils
Imports gfInterface.Utils_Errors
Imports gfInterface.security
Imports Microsoft
Imports Toolbox
Imports WeifenLuo.WinFormsUI
#End Region

''' <summary>
''' This is the root element of one server's drawing; its children are the uiTask objects in
''' malTasks, which it lays out, paints, hit-tests and serialises in list order.
''' </summary>
Public NotInheritable Class uiServer
    Inherits uiElement
#Region " -- Constituent classes -- "
#Region " uiRemotingEventHandler "
    ''' <summary>
    ''' A new handler is made on each successful connection. Its MessageReceived event goes to
    ''' Handle_gfMessageEvent, and setting the field to Nothing unhooks that handler.
    ''' </summary>
    Dim WithEvents moEventHandlerClient As uiRemotingEventHandler
    Private Delegate Sub delHandle_gfMessageEvent(ByVal message As String, ByVal guidID As System.Guid, ByVal eMessageCode As egfMessageCodes)
#End Region
#Region " remoteNORROFENEngine "
    ''' <summary>
    ''' All engine calls go through this object; only Connect assigns it, and its Disconnected event
    ''' is handled by moRemoteServer_Disconnected.
    ''' </summary>
    Dim WithEvents moRemoteServer As remoteNORROFENEngine
#End Region
#End Region

#Region " References from MV "
    ''' <summary>
    ''' The manager is used to look up elements by id for blinking, to control the single embedded
    ''' server, and to remove this server.
    ''' </summary>
    Private moParentServerManager As uiServerConnectionManager
#End Region
#Region " Constructors "
    ''' <summary>
    ''' A new connection, from the New Connection dialog.
    ''' </summary>
    Public Sub New(ByRef oManager As uiServerConnectionManager, ByVal sName As String, ByVal eLoggingLevel As egfMessageCodes, ByRef dckPanel As DockPanel, ByVal eConnectionProtocol As eConnectionProtocols, ByVal bLocalServer As Boolean, ByVal sUser As String, ByVal sPassword As String)
        MyBase.New(sName, "", "", "", oManager)
        ' Shared setup has to run before the lines below, because it is what creates
        ' mfrmServerForm.
        server_shared_new(oManager, dckPanel, eLoggingLevel, eConnectionProtocol, bLocalServer)
        ' Only the user name and a hash of the password are kept; the plain password is not stored
        ' in any field.
        setConnectionDetails(sUser, sPassword)
        mfrmServerForm.ShowForm()
    End Sub

    ''' <summary>
    ''' A server of the config file, read back from what SaveConfig writes.
    ''' </summary>
    Public Sub New(ByRef oManager As uiServerConnectionManager, ByRef dckPanel As DockPanel, ByRef oServerConfig As XmlNode)
        MyBase.New(getAttribute(oServerConfig, "name"), "", "", "", oManager)
        ' A logging level that cannot be read falls back to Debug; the protocol is always http
        ' here because SaveConfig writes no protocol attribute.
        server_shared_new(oManager, dckPanel, getEnumFromName(getAttribute(oServerConfig, "logging_level"), egfMessageCodes.Debug), eConnectionProtocols.http, safeCBoolean(getAttribute(oServerConfig, "local"), False))
        msUser = getAttribute(oServerConfig, "user")
        ' The stored hash is decrypted for the current Windows user, or taken as written if it
        ' cannot be decrypted.
        msHash = UnprotectHash(getAttribute(oServerConfig, "hash"))
        msSalt = getAttribute(oServerConfig, "salt")
        mfrmServerForm.ShowForm()
        ' The form reads back the child settings that its own SaveConfig wrote inside this server
        ' element.
        mfrmServerForm.LoadConfig(oServerConfig)
    End Sub

    ''' <summary>
    ''' Sets up the state that every other member expects: the task list, the blink list, the plugin
    ''' registry and the document form.
    ''' </summary>
    Private Sub server_shared_new(ByRef oManager As uiServerConnectionManager, ByRef dckPanel As DockPanel, ByVal eLoggingLevel As egfMessageCodes, ByVal eConnectionProtocol As eConnectionProtocols, ByVal bLocalServer As Boolean)
        moParentServerManager = oManager
        mdckPanel = dckPanel
        meLoggingLevel = eLoggingLevel
        meConnectionProtocol = eConnectionProtocol
        mbLocalServer = bLocalServer
        malTasks = New ArrayList
        malBlinkElements = New ArrayList
        moServerPlugins = New uiServerPlugins(Me)
        mfrmServerForm = New frmDocServer(Me, dckPanel)
    End Sub

    ''' <summary>
    ''' Returns the size from the last CalculatePositions call, which is an empty size before the
    ''' first layout.
    ''' </summary>
    Public Function getSize() As Drawing.SizeF
        Return mrectServer.Size
    End Function
#End Region
#Region " Private objects "
    ''' <summary>
    ''' The delegate and its async result track the connection call that is currently pending,
    ''' started by BeginInvoke in Connect.
    ''' </summary>
    Private moDelegate As delgtConnect
    Private moAsyncResult As System.IAsyncResult
    ''' <summary>
    ''' Any error from the connection attempt or from the timeout is kept here; IsConnectionValid
    ''' and ConnectionStatus both read it.
    ''' </summary>
    Private mexConnectionErr As Exception
    ''' <summary>
    ''' This deadline is checked lazily by ConnectionReturned and is not enforced by a timer.
    ''' </summary>
    Private mdConnectionTimesOut As DateTime
    Private mbConnectionReturned As Boolean 'to indicate that an error may be trapped even though disabel errors was selected.
    ''' <summary>
    ''' Set only after Connect_async has subscribed for events; Connect_async_callback goes on to
    ''' load plugins and the workload only when this is True.
    ''' </summary>
    Private mbConnectionValid As Boolean
    Private mbTimedOut As Boolean

    Private meConnectionProtocol As eConnectionProtocols
    ''' <summary>
    ''' Tasks in drawing order, top to bottom; the same order is used for layout, hit testing,
    ''' painting and the XML sent to the engine.
    ''' </summary>
    Private malTasks As ArrayList
    ''' <summary>
    ''' Elements named by incoming engine messages, kept here until their own Blink reports that it
    ''' has finished.
    ''' </summary>
    Private malBlinkElements As ArrayList
    Private mdckPanel As DockPanel
    Private mfrmServerForm As frmDocServer
    ''' <summary>
    ''' Cleared whenever the workload is reloaded from the engine and set by SetDirty; it drives the
    ''' "*" in the header and enables the Save and Revert menu items.
    ''' </summary>
    Private mbIsDirty As Boolean
    Private mdStarted_Debug As DateTime

    ''' <summary>
    ''' Connect sets connecting, Connect_async sets connected or could_not_connect, and disconnect
    ''' events set disconnected.
    ''' </summary>
    Public Enum eConnectionStatus As Integer
        initialised = 0
        connecting = 1
        connected = 2
        could_not_connect = 3
        disconnected = 4
    End Enum
#End Region
#Region " ShowMyForm "
    Public Delegate Sub dlgtShowForm()
#End Region
#Region " Save/Load "
    ''' <summary>
    ''' Writes one server element whose attributes match what the XmlNode constructor reads; the
    ''' hash is encrypted before it is written.
    ''' </summary>
    Public Sub SaveConfig(ByRef xmlWriter As XmlTextWriter)
        xmlWriter.WriteStartElement("server")
        xmlWriter.WriteAttributeString("name", Name)
        xmlWriter.WriteAttributeString("logging_level", GetEnumName(LoggingLevel))
        xmlWriter.WriteAttributeString("local", Local)
        xmlWriter.WriteAttributeString("user", User)
        xmlWriter.WriteAttributeString("hash", ProtectHash(PasswordHash))
        xmlWriter.WriteAttributeString("salt", PasswordSalt)
        mfrmServerForm.SaveConfig(xmlWriter)
        xmlWriter.WriteEndElement()
    End Sub
#End Region

#Region " Connection Protocol "

    ReadOnly Property ConnectionManager() As uiServerConnectionManager
        Get
            Return moParentServerManager
        End Get
    End Property

    Property ConnectionProtocol() As String
        Get
            Return GetEnumName(meConnectionProtocol)
        End Get
        Set(ByVal Value As String)
            ' Any case of "tcp" selects tcp, and every other value selects http.
            meConnectionProtocol = IIf(Value.ToLower = "tcp", eConnectionProtocols.tcp, eConnectionProtocols.http)
        End Set
    End Property

#End Region
    ReadOnly Property User() As String
        Get
            Return msUser
        End Get
    End Property

    ReadOnly Property PasswordHash() As String
        Get
            Return msHash
        End Get
    End Property
    ReadOnly Property PasswordSalt() As String
        Get
            Return msSalt
        End Get
    End Property

    Private msUser As String
    Private msHash As String
    Private msSalt As String
    ''' <summary>
    ''' Only the user and hash change here; msSalt keeps whatever value was loaded from the config.
    ''' </summary>
    Public Sub setConnectionDetails(ByVal sUser As String, ByVal sPassword As String)
        msUser = sUser
        msHash = getPasswordHash(sUser, sPassword)
    End Sub

    ' The hash is the credential the engine takes, so the config file holds it encrypted for this
    ' user (DPAPI); a file written before holds it plain, and that is read as it is.
    Private Shared Function ProtectHash(ByVal sHash As String) As String
        If sHash = "" Then Return ""
        ' CurrentUser scope means only the same Windows account can decrypt the value, and Base64
        ' lets the encrypted bytes sit in an XML attribute.
        Return Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(sHash), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
    End Function

    Private Shared Function UnprotectHash(ByVal sStored As String) As String
        Try
            ' Any failure, whether the text is not Base64 or was protected by another account,
            ' falls to the Catch block and the stored text is returned unchanged.
            Return System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(sStored), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch ex As Exception
            Return sStored
        End Try
    End Function

#Region " ConnectionReturned "
    ''' <summary>
    ''' Callers poll this property; it turns an expired deadline into a timeout error only once,
    ''' because after that mbConnectionReturned is True and the early return applies. Example:
    ''' Connect at 10:00:00 sets the deadline to 10:00:20, so a poll at 10:00:21 with the status
    ''' still connecting records the error and raises the warning.
    ''' </summary>
    Public ReadOnly Property ConnectionReturned() As Boolean
        Get
            'Check whether connection was returned.
            If mbConnectionReturned Then Return True
            'To return an appropriate message, check if the delegate signals a timeout..
            If Now > mdConnectionTimesOut AndAlso meConnectionStatus <> eConnectionStatus.connected Then
                mexConnectionErr = New Exception("Unable to connect to the server in a reasonable ammount of time.  Please check NORROFEN is running on this server.")
                mbTimedOut = True
                mbConnectionReturned = True
                RaiseMessage("Timed-out connecting to " & Name, egfMessageCodes.gfWarning)
            End If
            Return mbConnectionReturned
        End Get
    End Property
#End Region
#Region " ConnectionValid "
    Public ReadOnly Property IsConnectionValid() As Boolean
        Get
            ' Reading this property can itself trigger the timeout, because ConnectionReturned is
            ' evaluated first.
            Return ConnectionReturned AndAlso mexConnectionErr Is Nothing AndAlso meConnectionStatus = eConnectionStatus.connected
        End Get
    End Property

    ReadOnly Property ConnectionError() As Exception
        Get
            Return mexConnectionErr
        End Get
    End Property
#End Region
#Region " ConnectToServer "
    ''' <summary>
    ''' Returns True as soon as the attempt has started, not once it has connected; callers learn
    ''' the outcome through ConnectionReturned and IsConnectionValid. If starting the attempt
    ''' throws, the function returns False.
    ''' </summary>
    Public Function Connect() As Boolean
        Try
            ' Clearing these flags lets a reconnect begin without the error or timeout left from
            ' an earlier attempt.
            mexConnectionErr = Nothing
            mbConnectionReturned = False
            mbConnectionValid = False
            mbTimedOut = False

            meConnectionStatus = eConnectionStatus.connecting
            ' The connection monitor gives up after ten 2-second polls.
            mdConnectionTimesOut = Now.AddSeconds(20)

            ' A new engine object replaces the old one on every Connect, except an embedded engine,
            ' which runs in this process: Reconnect keeps the one already made, as a second would
            ' leave the first running. Because the field is WithEvents, its Disconnected event is
            ' rewired to moRemoteServer_Disconnected.
            If Not mbLocalServer OrElse moRemoteServer Is Nothing Then moRemoteServer = New remoteNORROFENEngine(mbLocalServer, Name, meConnectionProtocol)
            moDelegate = AddressOf Me.Connect_async
            ' Connect_async runs on a thread-pool thread, and the callback runs after it returns;
            ' neither of them runs on the GUI thread.
            moAsyncResult = moDelegate.BeginInvoke(AddressOf Connect_async_callback, Nothing)
            Return True
        Catch ex As Exception
            mexConnectionErr = ex
            mbConnectionReturned = True
            RaiseError(ex, "Could not connect to Server " & Name)
        End Try
    End Function
    ''' <summary>
    ''' Returns True whether or not the engine accepted the user; a refusal is reported only through
    ''' the status fields and the messages raised.
    ''' </summary>
    Private Function Connect_async() As Boolean
        Try
            Connect_async = False

            ui.SetThreadName("Connecting " & Name)

            RaiseMessage("Attempting connection", egfMessageCodes.Information)

            ' The stored hash, not a password, is the credential sent to the engine.
            meLastKnowServerStatus = moRemoteServer.Connect(msUser, msHash)

            ' Only Invalid_User and Disconnected count as a refusal, so any other status,
            ' including Unregistered, goes on to connect. On this path mbConnectionReturned is set
            ' at once, while on success it stays False until the callback finishes loading.
            If meLastKnowServerStatus = eServerStatus.Invalid_User Or meLastKnowServerStatus = eServerStatus.Disconnected Then
                meConnectionStatus = eConnectionStatus.could_not_connect
                mbConnectionReturned = True
                RaiseMessage("Couldn't connect because " & GetEnumName(meLastKnowServerStatus).Replace("_", " "), egfMessageCodes.gfWarning)
                RaiseStateChanged(server_states.disconnected)
            Else
                If meLastKnowServerStatus = eServerStatus.Unregistered Then
                    RaiseMessage("is running an unregistered copy of NORROFEN Engine.  You will not be able to run tasks on it.", egfMessageCodes.gfWarning)
                End If
                meConnectionStatus = eConnectionStatus.connected
                RaiseMessage("Responded", egfMessageCodes.Information)
                ' The handler is identified by this machine's host name.
                moEventHandlerClient = New uiRemotingEventHandler(System.Net.Dns.GetHostName)
                RaiseMessage("Subscribing to messages", egfMessageCodes.Information)
                ' The logging level goes to the engine with the subscription; after this call
                ' Handle_gfMessageEvent can start receiving messages.
                moRemoteServer.SubscribeForEvents(moEventHandlerClient, meLoggingLevel)
                mbConnectionValid = True
            End If
            Return True

        Catch ex As Exception
            mexConnectionErr = ex
            mbConnectionReturned = True
            meConnectionStatus = eConnectionStatus.could_not_connect

            ' Matching on the message text sorts an unreachable server into a warning, while every
            ' other failure is raised as an error.
            If ex.Message.IndexOf("The underlying connection was closed") > -1 Then
                RaiseMessage("The remote server is not running or cannot be contacted over the network." & vbNewLine & FormatError(ex), egfMessageCodes.gfWarning)
            Else
                RaiseError(ex, "Couldn't connect to server")
            End If
            RaiseStateChanged(server_states.disconnected)
        End Try
    End Function

    Private Sub Connect_async_callback(ByVal ar As IAsyncResult)
        Try

            'Two ways there can be an error.  when async_works (exception thrown in thread) or when the function returns a disabled errors message.
            If mexConnectionErr Is Nothing And mbConnectionValid Then
                RaiseMessage("Requesting server tools", egfMessageCodes.Information)
                InitialisePlugins()
                RaiseMessage("Requesting workload", egfMessageCodes.Information)
                InitialiseUIWorkload()
                ' This is set only after plugins and tasks are loaded, so pollers never see a
                ' returned, valid connection before the task list exists.
                mbConnectionReturned = True
                Dim oDel As System.Delegate = New delgtConnectFinish(AddressOf ConnectComplete_async)
                ' The final step is marshalled to the GUI thread, because listeners of the
                ' connected state may update controls.
                uiMessenger.CallDeligateOnGUIThread(oDel)
            End If
        Catch ex As Exception
            mexConnectionErr = ex
            mbConnectionReturned = True
            meConnectionStatus = eConnectionStatus.could_not_connect
            RaiseError(ex, "Could not be connected")
            RaiseStateChanged(server_states.disconnected)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the GUI thread through uiMessenger; raising connected here is the last step of a
    ''' successful connection.
    ''' </summary>
    Private Sub ConnectComplete_async()
        Try
            RaiseMessage("Updating toolbox", egfMessageCodes.Information)
            RaiseMessage("Updating workload", egfMessageCodes.Information)
            RaiseStateChanged(server_states.connected)
        Catch ex As Exception
            mexConnectionErr = ex
            mbConnectionReturned = True
            meConnectionStatus = eConnectionStatus.could_not_connect
            RaiseError(ex, "Couldn't complete connection")
            RaiseStateChanged(server_states.disconnected)
        End Try
    End Sub
#End Region

#Region " Disconnect and Abort "
    Public Function Disconnect(ByVal bHideError As Boolean) As Boolean
        Try
            ' The engine is called only for a connection that is valid; otherwise there is only a
            ' warning, which bHideError can suppress.
            If IsConnectionValid Then
                moRemoteServer.Disconnect(moEventHandlerClient)
            ElseIf Not bHideError Then
                RaiseMessage("Cannot disconnect because it is not connected.", egfMessageCodes.gfWarning)
            End If
            ' Clearing the WithEvents field unhooks MessageReceived, so no more engine messages
            ' reach this server, even when no engine call was made.
            moEventHandlerClient = Nothing
            Return True
        Catch ex As Exception
            PresentError(ex, "Unable to disconnect", "")
        End Try
    End Function

    ''' <summary>
    ''' Raised by the engine object; moving to disconnected makes IsConnectionValid False and makes
    ''' Status show the connection text instead of asking the engine.
    ''' </summary>
    Private Sub moRemoteServer_Disconnected() Handles moRemoteServer.Disconnected
        Try
            RaiseMessage("Disconnected", egfMessageCodes.Information)
            meConnectionStatus = eConnectionStatus.disconnected
            RaiseStateChanged(server_states.disconnected)
        Catch ex As Exception
            PresentError(ex, "Unable to disconnect", "")
        End Try
    End Sub
    Public Sub AbortOperation()
        moAsyncResult.AsyncWaitHandle.Close()
    End Sub
#End Region

#Region " handle remoting events from server "
    ''' <summary>
    ''' The three server control codes update the cached status and raise the matching state, and
    ''' all other codes leave the status alone. A message with a non-empty id also starts its
    ''' element blinking; the same element can be queued more than once.
    ''' </summary>
    Private Sub Handle_gfMessageEvent(ByVal message As String, ByVal guidID As System.Guid, ByVal eMessageCode As egfMessageCodes) Handles moEventHandlerClient.MessageReceived
        Try

            If eMessageCode = egfMessageCodes.Server_disconnected_message Then
                meConnectionStatus = eConnectionStatus.disconnected
                meLastKnowServerStatus = eServerStatus.Disconnected
                RaiseStateChanged(server_states.disconnected)
            ElseIf eMessageCode = egfMessageCodes.Server_started_message Then
                meLastKnowServerStatus = eServerStatus.Running
                RaiseStateChanged(server_states.started)
            ElseIf eMessageCode = egfMessageCodes.Server_stopped_message Then
                meLastKnowServerStatus = eServerStatus.Stopped
                RaiseStateChanged(server_states.stopped)
            End If
            'Find the element referenced and blink it towards the GUI...

            If guidID.Equals(Guid.Empty) = False Then
                Dim oRefElement As uiElement = moParentServerManager.FindElementFromId(guidID)
                If Not oRefElement Is Nothing Then
                    oRefElement.StartBlink()
                    malBlinkElements.Add(oRefElement)
                End If
            End If

            ' Clean_Workflow messages still drive status and blinking but are not passed on to the
            ' message log.
            If Not eMessageCode = egfMessageCodes.Clean_Workflow_message Then
                uiMessenger.RaiseMessage(guidID, message, eMessageCode)
            End If
        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try
    End Sub
#End Region

#Region " IsDirty "
    ''' <summary>
    ''' Declared without a type, so it returns Object; callers use it as a Boolean.
    ''' </summary>
    ReadOnly Property IsDirty
        Get
            Return mbIsDirty
        End Get
    End Property
#End Region
#Region " IsLocal / Remote "
    Private mbLocalServer As Boolean
    Public ReadOnly Property Local() As Boolean
        Get
            Return mbLocalServer
        End Get
    End Property
#End Region
#Region " Logging Level "
    Dim meLoggingLevel As egfMessageCodes
    Public Property LoggingLevel() As egfMessageCodes
        Get
            Return meLoggingLevel
        End Get
        Set(ByVal Value As egfMessageCodes)
            meLoggingLevel = Value
        End Set
    End Property
#End Region
#Region " GetSettingsGroupHTML "
    Function GetSettingsGroupHTML(ByVal sToolName As String, ByRef oMessages As SettingsGroupMessage, ByRef oBuffer() As Object, ByRef bValid As Boolean) As String
        ' Passes through to the engine, which fills the ByRef messages, buffer and validity flag.
        Return moRemoteServer.GetSettingsGroupHTML(sToolName, oMessages, oBuffer, bValid)
    End Function

#End Region
#Region " Get/Set Status "

    ''' <summary>
    ''' Example: a failed attempt reads "could_not_connect-" followed by the full text of the
    ''' exception.
    ''' </summary>
    ReadOnly Property ConnectionStatus() As String
        Get
            ConnectionStatus = GetEnumName(meConnectionStatus)
            If mexConnectionErr IsNot Nothing Then
                ConnectionStatus &= "-" & mexConnectionErr.ToString
            End If
        End Get
    End Property
    Private meConnectionStatus As eConnectionStatus
    Private meLastKnowServerStatus As eServerStatus

    Public ReadOnly Property Status() As String
        Get
            If meConnectionStatus = eConnectionStatus.connected Then
                ' When connected, each read asks the engine for its status and refreshes the cache
                ' that StatusCode and IsRunning use.
                meLastKnowServerStatus = CInt(moRemoteServer.GetStatus())
                Return LastKnowServerStatus
            Else
                Return ConnectionStatus
            End If
        End Get
    End Property
    Public ReadOnly Property StatusCode() As eServerStatus
        Get
            ' Returns the cached value without calling the engine, and Disconnected whenever the
            ' connection is not in the connected state.
            If meConnectionStatus = eConnectionStatus.connected Then
                Return meLastKnowServerStatus
            Else
                Return eServerStatus.Disconnected
            End If
        End Get
    End Property
#End Region
#Region " Has Licence "
    Public ReadOnly Property GetRegistrationNumber() As String
        Get
            If meConnectionStatus = eConnectionStatus.connected Then
                Return moRemoteServer.GetRegistrationNumber()
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property LicenceStatus() As String
        Get
            ' Unlike GetRegistrationNumber, this calls the engine without checking the connection
            ' state; AutoStart below does the same.
            Return moRemoteServer.GetLicenceStatus()
        End Get
    End Property
#End Region
#Region " IsRunning "
    Public ReadOnly Property IsRunning() As Boolean
        Get
            ' Uses the cached status, which Status, Connect_async and the server control messages
            ' keep up to date.
            Return meLastKnowServerStatus = eServerStatus.Running
        End Get
    End Property
#End Region
#Region " Get/Set AutoStart "
    Public Property AutoStart() As Boolean
        Get
            Return moRemoteServer.GetAutoStart()
        End Get
        Set(ByVal Value As Boolean)
            moRemoteServer.SetAutoStart(Value)
        End Set
    End Property
#End Region
#Region " Plugins "
    Private moServerPlugins As uiServerPlugins

    ReadOnly Property LastKnowServerStatus() As String
        Get
            ' Example: Invalid_User is shown as "Invalid User".
            Return GetEnumName(meLastKnowServerStatus).Replace("_", " ")
        End Get
    End Property
#End Region

    Private Sub InitialisePlugins()
        RaiseStatusMessage("Loading Plugins")
        ' The plugin XML is added to this server's registry; this runs on the worker thread during
        ' connection.
        Dim sPlugInXML As String = moRemoteServer.GetPluginsXML(True)
        moServerPlugins.AppendPlugIns(sPlugInXML)
    End Sub

    'Called by constructor.  Should not be called by the user.
    Private Sub InitialiseUIWorkload()
        Dim oDoc As XmlDocument
        RaiseStatusMessage("Loading Workload")
        Dim objWorkload As Object = moRemoteServer.GetWorkloadXML
        ' An empty workload leaves oDoc as Nothing, and the overload then just clears the task
        ' list.
        If Not objWorkload = "" Then
            oDoc = New XmlDocument
            oDoc.LoadXml(objWorkload)
        End If
        InitialiseUIWorkload(oDoc)
        RaiseStateChanged(server_states.tasks_changed)
    End Sub

    ''' <summary>
    ''' Rebuilds the task list from the trigger elements, numbering ids from 1 in document order. A
    ''' trigger that fails to load is reported and skipped without using up an id, so with three
    ''' triggers and the second failing, the ids are 1 and 2.
    ''' </summary>
    Private Sub InitialiseUIWorkload(ByRef oDoc As XmlDocument)
        Dim iIndex As Integer = 1

        malTasks.Clear()

        'One task per trigger...
        If Not oDoc Is Nothing Then
            Dim oTriggerNode As XmlNode
            Dim otskUItask As uiTask
            For Each oTriggerNode In oDoc.SelectNodes("norrofen/trigger")
                Try
                    otskUItask = New uiTask(Me, oTriggerNode, iIndex, False)
                    malTasks.Add(otskUItask)
                    iIndex += 1
                Catch ex As Exception
                    RaiseError(ex, Nothing)
                End Try
            Next
        End If
        ' The list now matches the engine, so it is no longer dirty.
        mbIsDirty = False
    End Sub

    Public Function AppendTask(ByVal oFragmentNode As XmlNode, ByVal bInsert_Before As Boolean) As uiTask

        ' The new task always goes at the end of the list, with an id one above the highest id in
        ' use.
        Dim iTaskID As Integer = GetNextTaskID()

        Dim otskUITask As New uiTask(Me, oFragmentNode, iTaskID, False)

        malTasks.Add(otskUITask)

        MarkAsDirty()

        Return otskUITask

    End Function

    'Inserts a task only.
    Public Function InsertTask(ByRef oSelectedTask As uiTask, ByRef oDroppedPlugin As uiPlugInClass, ByVal bInsert_Before As Boolean) As uiTask

        Dim otskUItask As New uiTask(Me, oDroppedPlugin, GetNextTaskID)
        ' The position comes from GetInsertTaskIndex, so it goes before or after the selected
        ' task, or at the end when none is selected.
        malTasks.Insert(GetInsertTaskIndex(oSelectedTask, bInsert_Before), otskUItask)
        MarkAsDirty()
        Return otskUItask

    End Function

    ''' <summary>
    ''' Uses the highest id plus one rather than the count plus one, so ids stay unique after
    ''' removals. Example: ids 1, 2 and 5 give 6, and an empty list gives 1.
    ''' </summary>
    Private Function GetNextTaskID()
        Dim iMaxID As Integer = 0
        Dim oUiTask As uiTask
        For Each oUiTask In malTasks
            If oUiTask.TaskId > iMaxID Then iMaxID = oUiTask.TaskId
        Next
        Return iMaxID + 1
    End Function

    'Workout where to insert a task.
    Private Function GetInsertTaskIndex(ByRef oSelectedTask As uiTask, ByVal bInsert_Before As Boolean) As Integer

        ' Example: with tasks A, B and C and B selected, inserting before gives index 1 and
        ' inserting after gives 2; with nothing selected the result is 3, the end of the list.
        If oSelectedTask Is Nothing Then
            'Demand the highest index...
            Return malTasks.Count()
        Else
            Dim iIndex As Integer = malTasks.IndexOf(oSelectedTask)
            'Add one if this is not to be inserted before...
            If Not bInsert_Before Then iIndex += 1
            Return iIndex
        End If

    End Function


    Public Sub RemoveTask(ByRef oSelectedTask As uiTask)
        ' The task leaves the list before its own delete runs, so it is no longer laid out or
        ' serialised.
        malTasks.Remove(oSelectedTask)
        oSelectedTask.DeleteElement()
        MarkAsDirty()
    End Sub

    Public Sub ReplaceTrigger(ByRef oSelectedTrigger As uiTrigger, ByRef oDroppedPlugin As uiPlugInClass)
        ' The owning task does the replacement; the server only records that there is an unsaved
        ' change.
        oSelectedTrigger.ParentTask.ReplaceTrigger(oDroppedPlugin)
        MarkAsDirty()
    End Sub

    Public Sub ReplaceTrigger(ByRef oSelectedTrigger As uiTrigger, ByRef oXMLNode As XmlNode)
        oSelectedTrigger.ParentTask.ReplaceTrigger(oXMLNode)
        MarkAsDirty()
    End Sub

    Public ReadOnly Property PlugIns() As uiServerPlugins
        Get
            Return moServerPlugins
        End Get
    End Property
    Public ReadOnly Property TaskCount() As Integer
        Get
            Return malTasks.Count
        End Get
    End Property

#Region " Position & Size "
    Private mrectServer As RectangleF

    Public Overloads Function CalculatePositions() As RectangleF
        ' Lays out from the model origin.
        Return CalculatePositions(New Point(0, 0))
    End Function

    ''' <summary>
    ''' The server rectangle starts as the flowchart panel's size placed at the offset. Tasks are
    ''' then stacked down from a point inset by server_margin, each placed server_task_margin below
    ''' the bottom of the one before. Each union grows the rectangle to cover a task, and a final
    ''' inflate adds a margin on every side. Example: if the first task ends at y = 100, the second
    ''' starts at y = 100 + server_task_margin.
    ''' </summary>
    Public Overrides Function CalculatePositions(ByVal ptOffset As Point) As RectangleF
        'Background rectangle starts at the offset.
        With mfrmServerForm.panFlowchart
            mrectServer = New RectangleF(ptOffset.X, ptOffset.Y, .Width, .Height)
        End With


        'Apply server margin and then start laying out tasks...
        ptOffset.Offset(server_margin, server_margin)
        Dim oTask As uiTask
        Dim rectTask As RectangleF
        Dim ptnext As Point
        Dim iTaskTopToTop As Int32

        For Each oTask In malTasks
            'Lay out the task...
            rectTask = oTask.CalculatePositions(ptOffset)
            'Offset for the next task...
            ptnext = New Point(ptOffset.X, CInt(rectTask.Bottom + server_task_margin))
            'Add things together.
            ptOffset = ptnext
            mrectServer = RectangleF.Union(rectTask, mrectServer)
        Next
        'Now inflate by the margin to all sides.
        mrectServer.Inflate(server_task_margin, server_task_margin)
        ' The touched area is what needsPainting and Print use; clearing mmemGraphics drops any
        ' buffer from the last paint.
        rectTouched = Rectangle.Round(mrectServer)
        mmemGraphics = Nothing

        Return mrectServer
    End Function
#End Region


#Region " getXML "
    ''' <summary>
    ''' Writes one norrofen root holding every task's XML in list order; UpdateServer sends this
    ''' text to the engine.
    ''' </summary>
    Public Overrides Function getXML() As String
        getXML = ""
        Dim oElement As uiTask
        Dim oTextWriter As XmlTextWriter = GetInMemoryXMLWriter()
        oTextWriter.WriteStartElement("norrofen")

        For Each oElement In malTasks
            oElement.writeXML(oTextWriter, True)
        Next
        oTextWriter.WriteEndElement()
        Return ConvertXmlTextWriterToString(oTextWriter)
    End Function
#End Region

#Region " moHitTest "
    ''' <summary>
    ''' Returns the first task element in list order that claims the point, this server if the point
    ''' is inside it but on no task, and Nothing if it is outside.
    ''' </summary>
    Public Overrides Function IsOver(ByRef ptPosition As PointF, ByRef oDrawOptions As uiDrawOptions) As uiElement
        'Find a task within the server if this point is inside the bounds...
        If oDrawOptions.IsPointInside(ptPosition, mrectServer) Then
            'On one of my tasks?
            Dim oTask As uiTask
            'Returns the first task that is below the point.
            For Each oTask In malTasks
                'Find out if the task thinks it is over it.
                Dim oRelevantElement As uiElement = oTask.IsOver(ptPosition, oDrawOptions)
                If Not oRelevantElement Is Nothing Then Return oRelevantElement
            Next
            'Nope, just this one...
            Return Me
        End If
    End Function
    Public Function IsOverServer(ByVal ptPosition As PointF, ByRef oDrawOptions As uiDrawOptions) As Boolean
        Return oDrawOptions.IsPointInside(ptPosition, mrectServer)
    End Function

    Public Function GetNearestTask(ByVal ptPosition As PointF, ByRef oDrawOptions As uiDrawOptions) As uiTask
        ' Starting at the largest Int32 lets any task win the first comparison; with no tasks the
        ' result is Nothing.
        Dim iMinDistance As Integer = Int32.MaxValue
        Dim oNearestTask As uiTask = Nothing
        FindNearestTask(ptPosition, oDrawOptions, iMinDistance, oNearestTask)
        Return oNearestTask
    End Function
    ''' <summary>
    ''' The minimum is passed ByRef so a caller can carry it across several calls and keep the
    ''' overall nearest; on equal distances the earlier task is kept.
    ''' </summary>
    Public Sub FindNearestTask(ByVal ptPosition As PointF, ByRef oDrawOptions As uiDrawOptions, ByRef iMinDistance As Int32, ByRef oNearestTask As uiTask)
        Dim oTask As uiTask
        Dim iDistance As Int32
        For Each oTask In malTasks
            iDistance = oTask.DistanceToMe(ptPosition, oDrawOptions)
            If iDistance < iMinDistance Then
                iMinDistance = iDistance
                oNearestTask = oTask
            End If
        Next
        ' After the loop oTask holds the last task in the list, or Nothing when the list is empty.
        ' A pointer after the last task clears the result, and AddTask then appends the new task
        ' at the end.
        If Not oTask Is Nothing AndAlso oTask.IsPointerAfter(ptPosition, oDrawOptions) Then
            oNearestTask = Nothing
        End If
    End Sub
#End Region

#Region " Blink "
    Public Overrides Function Blink() As Boolean
        Try
            'Removes elements as long as the element tells us that it has timed out.
            For i As Integer = malBlinkElements.Count - 1 To 0 Step -1
                Dim oElement As uiElement
                oElement = malBlinkElements.Item(i)
                If Not oElement.Blink Then
                    malBlinkElements.Remove(oElement)
                End If
            Next
        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try
    End Function
#End Region

#Region " Workload Tasks "
    Public Sub UpdateServer()
        Dim strXMLWorkLoad As String = getXML()
        ' Only a successful update reloads from the engine; on failure the local edits and the
        ' dirty flag stay as they are.
        If moRemoteServer.UpdateWorkloadXML(strXMLWorkLoad) Then
            'If successful, update ui with what we have sent.
            RevertToServerWorkload()
        End If
    End Sub

    Public Sub RevertToServerWorkload()
        InitialiseUIWorkload()
    End Sub

#End Region

    ''' <summary>
    ''' Returns False only for Cancel. Yes sends the edits first, and No goes on with the operation,
    ''' whose reload then drops the edits.
    ''' </summary>
    Private Function IfDirtyPromptForSave(ByVal sOperation As String) As Boolean
        IfDirtyPromptForSave = True
        If IsDirty Then

            Select Case MsgBox("Some tasks have changed.  Do you want to update the server before continuing?  (Otherwise your changes will be lost.)", vbQuestion + vbYesNoCancel, sOperation)
                Case MsgBoxResult.Yes
                    UpdateServer()
                Case MsgBoxResult.No
                    'do nothing.
                Case MsgBoxResult.Cancel
                    Return False
            End Select

        End If
    End Function

    Function SetReleaseCode(ByVal sReleaseCode As String) As Boolean
        Return moRemoteServer.SetReleaseCode(sReleaseCode)
    End Function

    Public Sub StartServer()
        If mbLocalServer Then
            Dim sRunningServer As String
            ' The manager fills sRunningServer with the name of the embedded server that is
            ' already running. Declining to stop it leaves this server unstarted.
            If moParentServerManager.isVirtualServerRunning(sRunningServer) Then
                If MsgBox("You can only run one embedded server at a time." & vbNewLine & _
                    "Do you want to stop '" & sRunningServer & "' ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, _
                    "Another Embedded Server is Running") = MsgBoxResult.Yes Then
                    moParentServerManager.stopVirtualServer(sRunningServer)
                Else
                    'Do not start if more than one Embedded server is running.
                    Exit Sub
                End If
            End If

        End If

        ' The prompt comes after the embedded-server check, so cancelling it leaves any server
        ' that was just stopped still stopped.
        If Not IfDirtyPromptForSave("Start Server") Then Exit Sub

        ' A successful start reloads the workload from the engine.
        If moRemoteServer.StartServer() Then
            RevertToServerWorkload()
        Else
            RaiseMessage("Could not start server", egfMessageCodes.Error_)
        End If
    End Sub
    Public Sub RestartServer()

        If Not IfDirtyPromptForSave("Restart Server") Then Exit Sub

        If moRemoteServer.RestartServer() Then
            ' The restarted tasks carry new ids; reloading them ties the engine's messages to the drawing.
            RevertToServerWorkload()
            RaiseStateChanged(server_states.started)
        Else
            RaiseMessage("Could not restart server", egfMessageCodes.Error_)
        End If
    End Sub

    Public Sub StopServer()
        ' Stopping does not reload the workload or change the dirty flag.
        If Not moRemoteServer.StopServer() Then RaiseMessage("Could not stop server", egfMessageCodes.Error_)
    End Sub
    Public Sub ExcludeServer()
        ' Removes this server from the manager's collection.
        moParentServerManager.RemoveServer(Me)
    End Sub

    Public Sub SetDirty()
        mbIsDirty = True
        ' Raising tasks_changed lets the view redraw, including the "*" in the header.
        RaiseStateChanged(server_states.tasks_changed)
    End Sub

    Public Overrides Function CanDrop(ByVal bAction As Boolean) As Boolean
        Return Not bAction 'Do not drop - everything "action" is accepted.
    End Function
    Public Overrides Function CheckForChildren() As Boolean
        Return False
    End Function

#Region " CreateContextMenu "

    Public Overrides Function CreateContextMenu(ByRef oMenu As uiContextMenu) As Boolean
        ' Returns True except when a plugin is dropped on the server; in that case the New Task
        ' command runs at once through DoAddTrigger.
        Dim bCancel As Boolean = True

        If oMenu.IsMainMenu Then
            oMenu.AddMenuItem(eUiMenuCommand.New_Task, True)
        ElseIf oMenu.IsBeingDropped Then
            Dim oMenuItem As uiMenuItem = oMenu.AddMenuItem(eUiMenuCommand.New_Task, True)
            DoAddTrigger(oMenuItem)
            bCancel = False
        Else
            oMenu.AddMenuItem(eUiMenuCommand.Stop_, True)
            oMenu.AddMenuItem(eUiMenuCommand.Start_, True)
            oMenu.AddMenuItem(eUiMenuCommand.Restart_, True)
            oMenu.AddMenuItem("-", True)
            ' Reconnect is enabled only when the server is not connected and Disconnect only when
            ' it is; Save and Revert below need unsaved changes.
            oMenu.AddMenuItem(eUiMenuCommand.Reconnect, meConnectionStatus <> eConnectionStatus.connected)
            oMenu.AddMenuItem(eUiMenuCommand.Disconnect, meConnectionStatus = eConnectionStatus.connected)
            oMenu.AddMenuItem(eUiMenuCommand.Exclude, True)
            oMenu.AddMenuItem("-", True)
            oMenu.AddMenuItem(eUiMenuCommand.Save_Tasks, IsDirty)
            oMenu.AddMenuItem(eUiMenuCommand.Revert_Tasks, IsDirty)
            oMenu.AddMenuItem("-", True)
            oMenu.AddMenuItem(eUiMenuCommand.New_Task, True)
            oMenu.AddMenuItem("-", True)
            oMenu.AddMenuItem(eUiMenuCommand.Properties, True)
        End If
        Return bCancel
    End Function

    Public Overrides Sub DoCommand(ByRef oMenuItem As uiMenuItem)
        Select Case oMenuItem.Mode
            Case eUiMenuCommand.Stop_
                StopServer()
            Case eUiMenuCommand.Start_
                StartServer()
            Case eUiMenuCommand.Restart_
                RestartServer()
            Case eUiMenuCommand.Reconnect
                ' Connect returns as soon as the attempt starts; the result shows later in the
                ' header and in the messages.
                Connect()
            Case eUiMenuCommand.Disconnect
                Disconnect(False)
            Case eUiMenuCommand.Exclude
                ' Closing the document excludes the server.
                mfrmServerForm.Close()
            Case eUiMenuCommand.Save_Tasks
                UpdateServer()
            Case eUiMenuCommand.Revert_Tasks
                RevertToServerWorkload()
            Case eUiMenuCommand.New_Task
                DoAddTrigger(oMenuItem)
            Case eUiMenuCommand.Properties
                Me.ParentServer.ShowProperties(Me)
        End Select
    End Sub

#End Region


#Region " Add Trigger "

    'New trigger onto the end of the list of tasks.
    Public Sub DoAddTrigger(ByRef oMenuItem As uiMenuItem)
        ' DoReplace in the base class fills oDoc and bShowComments by reference and returns True
        ' when a task should be added.
        Dim bShowComments As Boolean = False
        Dim oDoc As XmlDocument
        If MyBase.DoReplace(oMenuItem, oDoc, "Task", True, bShowComments) Then
            Dim oTask As uiTask
            'Insert into diagram as well.
            If oMenuItem.FromPlugin Then
                ' A dropped plugin builds its task from the plugin; any other source uses the
                ' first child of the returned document element as the task XML.
                oTask = AddTask(oMenuItem.PlugIn, oMenuItem.NearestTask)
            Else
                oTask = AddTask(oDoc.DocumentElement.FirstChild, oMenuItem.NearestTask, bShowComments)
            End If
            RaiseStateChanged(server_states.tasks_changed)
        End If
    End Sub

#Region " AddTrigger - From Dragged NodeItem "

    ''' <summary>
    ''' Builds a task with the next free id, then places it through the uiTask overload.
    ''' </summary>
    Public Function AddTask(ByRef oFragmentNode As XmlNode, ByRef oNearestTask As uiTask, ByVal bShowComments As Boolean) As uiTask
        Return AddTask(New uiTask(Me, oFragmentNode, GetNextTaskID, bShowComments), oNearestTask)
    End Function

    Public Function AddTask(ByRef oPlugin As uiPlugInClass, ByRef oNearestTask As uiTask) As uiTask

        ' A plugin that is not a trigger adds nothing, and the function returns Nothing.
        If oPlugin.IsTrigger Then
            Return AddTask(New uiTask(Me, oPlugin, GetNextTaskID), oNearestTask)
        End If
    End Function

    Public Function AddTask(ByRef oTask As uiTask, ByRef oNearestTask As uiTask) As uiTask
        ' Nothing is added unless the connection is valid, and the caller gets Nothing back.
        If Not IsConnectionValid Then
            Exit Function
        End If

        ' Example: with A, B and C and B nearest on this server, the new task is inserted at index
        ' 2; a nearest task that is Nothing or on another server means appending.
        If Not oNearestTask Is Nothing AndAlso oNearestTask.ParentServer Is oTask.ParentServer Then
            'Same server as current, insert after nearest task.
            malTasks.Insert(malTasks.LastIndexOf(oNearestTask) + 1, oTask)
        Else
            'Different server to current, append add to end (for now...)
            malTasks.Add(oTask)
        End If

        MarkAsDirty()
        Return oTask
    End Function

#End Region

#End Region

#Region " Open/Close Forms "

    Public Sub ShowProperties(ByRef oElement As uiElement)
        ' Forwards to the shared ui.ShowProperties.
        ui.ShowProperties(oElement)
    End Sub
#End Region

#Region " Paint Item "
    Public Overrides Sub PaintElementContainer(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        'sub-tasks drawn in another method.

        If Not needsPainting(rectClip) Then
            Exit Sub
        End If

        If mrectServer.Equals(RectangleF.Empty) Then Exit Sub

    End Sub

    ''' <summary>
    ''' Children are painted in three passes, background, container and foreground, and each pass is
    ''' skipped before the first layout while the rectangle is still empty.
    ''' </summary>
    Public Overrides Sub PaintChildBackground(ByRef oCanvas As Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        If mrectServer.Equals(RectangleF.Empty) Then Exit Sub

        Dim uoTask As uiTask

        For Each uoTask In malTasks
            uoTask.PaintBackground(oCanvas, rectClip, oSelected, oHovered)
        Next
    End Sub

    Public Overrides Sub PaintChildContainer(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)

        If mrectServer.Equals(RectangleF.Empty) Then Exit Sub

        Dim uoTask As uiTask

        'Required for embedded objects and links.
        'Paint tasks regardless of clip - m need to ensure that the links are painted.
        'We must paint any containers of elements so they cover the link in the case of overlapping.
        For Each uoTask In malTasks
            uoTask.PaintElementContainer(oCanvas, rectClip, oSelected, oHovered)
        Next
    End Sub


    Public Overrides Sub PaintChildForeground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)

        If mrectServer.Equals(RectangleF.Empty) Then Exit Sub

        Dim uoTask As uiTask

        'Required for embedded objects and links.
        'Paint tasks regardless of clip - m need to ensure that the links are painted.
        'We must paint any containers of elements so they cover the link in the case of overlapping.
        For Each uoTask In malTasks
            uoTask.PaintForeground(oCanvas, rectClip, oSelected, oHovered)
        Next
    End Sub
    Public Overrides Sub PaintElementForeground(ByRef oCanvas As Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        If Not needsPainting(rectClip) OrElse mrectServer.Equals(RectangleF.Empty) Then Exit Sub

        Dim oPen As Pen

        Select Case GetSelectedMode(Me, oSelected, oHovered)
            Case uiSelectionMode.none
                oPen = New Pen(Color.FromKnownColor(KnownColor.InactiveBorder))
            Case uiSelectionMode.selected
                oPen = New Pen(selected_text_color)
            Case uiSelectionMode.hovering
                oPen = New Pen(hovered_text_color)
                oPen.DashStyle = Drawing2D.DashStyle.Dash
            Case Else
                Exit Sub
        End Select

    End Sub

    Public Overrides Sub PaintElementBackground(ByRef oCanvas As Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        If Not needsPainting(rectClip) Then Exit Sub
        Dim sDisplay As String
        ' Example: a local server named Alpha that is connected and running with unsaved edits
        ' reads " Embedded Server: Alpha [Connected - Running] *".
        If mbLocalServer Then
            sDisplay &= " Embedded"
        End If
        sDisplay &= " Server: " & Name
        Select Case meConnectionStatus
            Case eConnectionStatus.connecting
                sDisplay &= " [Connecting]"
            Case eConnectionStatus.could_not_connect
                sDisplay &= " [Not Available]"
            Case eConnectionStatus.disconnected
                sDisplay &= " [Disconnected]"
            Case eConnectionStatus.connected
                sDisplay &= " [Connected - " & LastKnowServerStatus & "]"
        End Select
        If IsDirty Then sDisplay &= " *"
        ' The header is drawn inside the server rectangle, inset by the task margin.
        oCanvas.DrawString(sDisplay, drawFont, SystemBrushes.GrayText, mrectServer.X + server_task_margin, mrectServer.Y + server_task_margin)

    End Sub
#End Region

#Region " Override Delete "
    Public Overrides Sub DeleteChildren()
        Dim oTask As uiTask
        Try

            ' An exception from any task ends the loop and is reported; tasks after it in the list
            ' are not deleted.
            For Each oTask In malTasks
                oTask.DeleteElement()
            Next
        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try

    End Sub
#End Region

#Region " Begin/Paint/EndInvoke "
    Private mmemGraphics As DBGraphics
    ''' <summary>
    ''' Paints into an off-screen buffer when one can be made, and otherwise straight onto the
    ''' client canvas with its state saved. The clip is converted to model coordinates for Paint and
    ''' is also used to copy the buffer back to the screen.
    ''' </summary>
    Public Sub DBPaint(ByRef oClientCanvas As Graphics, ByRef oWindowClient As Rectangle, ByRef rectClientClip As Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement, ByRef oDrawOptions As uiDrawOptions)
        'Start by stating that we are starting a double buffer painting action
        mmemGraphics = New DBGraphics
        mmemGraphics.CreateDoubleBuffer(oClientCanvas, oWindowClient.Width, oWindowClient.Height)
        Dim iSaveState As Drawing2D.GraphicsState
        Dim oPaintCanvas As Graphics
        'Work out which graphics surface to use.
        If mmemGraphics.CanDoubleBuffer Then
            oPaintCanvas = mmemGraphics.g
        Else
            oPaintCanvas = oClientCanvas
            'Save the graphics state
            iSaveState = oPaintCanvas.Save
        End If


        'Erase the background.
        oPaintCanvas.FillRectangle(SystemBrushes.Window, rectClientClip)
        'Set up the transformated graphics.
        Paint(oDrawOptions.TransformGraphics(oPaintCanvas), oDrawOptions.WindowToModel(rectClientClip), oSelected, oHovered)

        'Render the double buffer if it is valid.

        'Restore the graphics state
        If mmemGraphics.CanDoubleBuffer Then
            mmemGraphics.Render(oClientCanvas, rectClientClip, rectClientClip)
            ' The buffer is destroyed after each render, so a new one is made on every paint.
            mmemGraphics.Destroy()
        Else
            oPaintCanvas.Restore(iSaveState)
        End If
    End Sub
#End Region

#Region " Print "
    ''' <summary>
    ''' Scales the touched area to fit the page while keeping its aspect ratio. Example: a 1000 by
    ''' 500 area on an 800 by 1000 page gives scales 0.8 and 2, so 0.8 is used. The translation puts
    ''' the area's top-left corner at the page origin.
    ''' </summary>
    Public Sub Print(ByRef oCanvas As Graphics, ByVal oPaperBounds As Rectangle)
        'Use zoom factor to reproduce the same output ratio as the screen above.

        ' Use orthogonal scalings.
        Dim fScaleX As Single = oPaperBounds.Width / TouchedArea.Width
        Dim fScaleY As Single = oPaperBounds.Height / TouchedArea.Height
        ' Use the smaller scaling.
        Dim fScale As Single = System.Math.Min(fScaleX, fScaleY)
        ' Scale drawing command by this single factor.
        oCanvas.ScaleTransform(fScale, fScale)
        ' Now translate to origin 
        oCanvas.TranslateTransform(-TouchedArea.X, -TouchedArea.Y)

        Paint(oCanvas, Nothing, Nothing, Nothing)

        ' The title is drawn after the transforms have been set, so it is scaled and moved along
        ' with the drawing.
        oCanvas.DrawString("NORROFEN Workflow for server " & Name & " " & Now.ToString("hh:mm dd-MMM-yyyy "), drawFont, Brushes.Black, 10, 0)

    End Sub
#End Region

#Region " GetLogCaption "

    Public Overrides Function LogCaption() As String
        ' Log entries for this element are captioned with the server name.
        LogCaption = Name
    End Function

#End Region

    Public Overrides Sub SelectElement()
        ' Selecting the server brings its document window to the front; the overload below also
        ' selects a given element inside that window.
        mfrmServerForm.Activate()
    End Sub

    Public Overloads Sub SelectElement(ByVal oElement As uiElement)
        SelectElement()
        mfrmServerForm.SelectElement(oElement)
    End Sub

End Class
