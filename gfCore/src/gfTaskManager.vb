Imports System.Runtime.Remoting
Imports System.Threading
Imports System.Xml
Imports System.IO
Imports System.Collections
Imports System.Runtime.Remoting.Lifetime
Imports gfInterface
Imports gfInterface.gfComInterface

''' <summary>
''' The server engine reached over remoting. It holds the workload XML, builds one gfTrigger per
''' enabled trigger node, starts and stops them as a group, and passes every message to the console
''' event and to each subscribed client.
''' </summary>
Public Class gfTaskManager
    Inherits MarshalByRefObject
    Implements igfServerInterface

    ''' <summary>
    ''' Subscribed clients. FireEvent walks this list from the end and removes any client that
    ''' reports too many failures, and Disconnect removes a client on request.
    ''' </summary>
    Private m_Clients As New ArrayList(5)
    ''' <summary>
    ''' Triggers built by CreateTaskList in workload order. StartServer expects it to be empty: a
    ''' successful StopServer or RequestStop leaves it that way, and a failed StopServer leaves the
    ''' status at running, so StartServer refuses to run.
    ''' </summary>
    Private moTaskList As New ArrayList(10)
    Private moWorkloadXML As XmlDocument
    ''' <summary>
    ''' Handed to each trigger's Initialise. It holds the file's last write time after a load, or
    ''' the current time when the workload is created empty or replaced.
    ''' </summary>
    Private mdWorkloadLastModified As DateTime
    Private msServerName As String
    Private muStatus As eServerStatus = eServerStatus.stopped
    Private moPluginManager As gfPluginManager
    Private mbTestBed As Boolean
    ''' <summary>
    ''' Read from the root's auto_start attribute by LoadWorkload and written back by
    ''' BackupAndSaveWorkflow. Start calls StartServer when it is set.
    ''' </summary>
    Private mbAutoStart As Boolean

    Public Event ConsoleMessage(ByVal sMessage As String)

    ''' <summary>
    ''' Raises the priority of the thread that builds this object, not of the whole process.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        'keep the process priority of Norrofen high otherwise it tends to slow down
        System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Highest

    End Sub

    ''' <summary>
    ''' The server name is set first because WorkloadFilename is built from it; with no argument,
    ''' the machine's host name is used.
    ''' </summary>
    Public Sub Start(Optional sServer As String = Nothing) Implements igfServerInterface.Start

        If sServer Is Nothing Then
            msServerName = System.Net.Dns.GetHostName()
        Else
            msServerName = sServer
        End If

        Me.Raise_Message("Server  " & msServerName & " version:" & gfInterface.Utils.Version() & " starting " & Now(), egfMessageCodes.Information)
        Me.Raise_Message("Server " & msServerName & " loading plugins", egfMessageCodes.Information)
        moPluginManager = New gfPluginManager()

        Me.Raise_Message("Server " & msServerName & " loading workload", egfMessageCodes.Information)
        ' Must follow the naming step, since the file read is named after the server, and must
        ' precede the auto-start check, which reads a flag taken from that file.
        LoadWorkload()
        If mbAutoStart Then StartServer()


    End Sub


    ''' <summary>
    ''' Creates a plugin manager on demand when Start has not yet made one.
    ''' </summary>
    Private ReadOnly Property PlugInManager() As gfPluginManager
        Get
            If moPluginManager Is Nothing Then
                moPluginManager = New gfPluginManager()
            End If
            Return moPluginManager
        End Get
    End Property

    Private ReadOnly Property Workload() As XmlDocument
        Get
            If moWorkloadXML Is Nothing Then LoadWorkload()
            Return moWorkloadXML
        End Get
    End Property


    ''' <summary>
    ''' Because the status is already stopping, disposeTaskThread reports every trigger as done, so
    ''' DisposeTaskList empties the list on its first pass without waiting; the status ends at
    ''' stopped whatever that call returns.
    ''' </summary>
    Private Sub RequestStop()

        ' ask nicely for the tasks, threads and objects to stop what they're doing and exit
        muStatus = eServerStatus.stopping
        DisposeTaskList()
        muStatus = eServerStatus.stopped

    End Sub


    Public Function GetWorkloadXML() As String
        GetWorkloadXML = Workload.OuterXml
    End Function

    Public Function GetPluginsXML(ByVal bWriteImages As Boolean) As String

        Return PlugInManager.GetXML(bWriteImages)

    End Function


    ''' <summary>
    ''' Asks every trigger to stop, then polls the list until it is empty or the timeout passes.
    ''' With the default of 30 the deadline is the current time plus 30 seconds. The result is True
    ''' only when every trigger has been removed, and False on timeout or on any exception. DoEvents
    ''' keeps the Windows message queue moving while it waits.
    ''' </summary>
    Public Function DisposeTaskList(Optional ByVal lTimeOutSec As Long = 30) As Boolean

        Dim oTaskThread As gfTrigger
        Dim dTimeOut As Date
        Dim iPos As Integer

        Try
            DisposeTaskList = False

            'check the tasks have all been killed
            For Each oTaskThread In moTaskList
                oTaskThread.RequestStop()
                System.Windows.Forms.Application.DoEvents()
            Next

            dTimeOut = Now.AddSeconds(lTimeOutSec)

            ' give all the threads a little while longer to exit nicely
            Do
                ' Walking from the end means a Remove only shifts items that were already visited.
                For iPos = moTaskList.Count - 1 To 0 Step -1
                    oTaskThread = CType(moTaskList.Item(iPos), gfTrigger)
                    System.Windows.Forms.Application.DoEvents()

                    ' While the server is running, a trigger is removed only once it reports
                    ' IsStopped; in any other status it is removed at once.
                    If disposeTaskThread(oTaskThread) Then
                        moTaskList.Remove(oTaskThread)
                        oTaskThread = Nothing
                    End If
                    System.Windows.Forms.Application.DoEvents()

                Next

            Loop Until moTaskList.Count = 0 Or Now > dTimeOut

            DisposeTaskList = (moTaskList.Count = 0)

        Catch ex As Exception
            Raise_Message(Utils_Errors.FormatError(ex), egfMessageCodes.CriticalError)
        End Try

    End Function

    Public Function GetStatus() As eServerStatus

        Return muStatus

    End Function


    ''' <summary>
    ''' The new XML is parsed before anything else changes. An unreadable string makes LoadXml throw
    ''' to the caller, and a running server that will not stop makes the call return False; in both
    ''' cases the old workload and status stay as they were.
    ''' </summary>
    Public Function UpdateWorkloadXML(ByVal sXML As String) As Boolean

        Dim ePrevStatus As eServerStatus
        Dim bOK As Boolean = False

        ' Taken before the stop, so that a server that was running is started again on the new
        ' workload.
        ePrevStatus = muStatus

        ' Read first: XML that cannot be read leaves the server and its workload as they were.
        Dim oNewWorkloadXML As New XmlDocument
        oNewWorkloadXML.LoadXml(sXML)

        If muStatus = eServerStatus.running Then
            If Not StopServer() Then Return False
        End If

        moWorkloadXML = oNewWorkloadXML

        ' The current auto-start flag is written onto the new document, so any auto_start value in
        ' the incoming XML is replaced.
        BackupAndSaveWorkflow(mbAutoStart)


        ' Newly built triggers receive this time in place of the file's write time.
        mdWorkloadLastModified = Now()

        If ePrevStatus <> eServerStatus.stopped Then
            StartServer()
        End If

        bOK = True

        Return bOK

    End Function

    ''' <summary>
    ''' Sets auto_start on the /norrofen root from mbAutoStart and, unless mbTestBed is set, saves
    ''' the workload. An existing file is first renamed to a backup whose name adds .backup and a
    ''' timestamp of day, short month name, four-digit year and a 12-hour clock time; any older
    ''' backup with that name is deleted first.
    ''' </summary>
    Private Function BackupAndSaveWorkflow(ByVal bAutoStart As Boolean)

        Dim xoRoot As XmlNode = moWorkloadXML.SelectSingleNode("/norrofen")
        gfInterface.Utils.addAttribute(xoRoot, "auto_start", CStr(mbAutoStart))

        If Not mbTestBed Then
            If File.Exists(WorkloadFilename) Then
                'back up the workload
                Dim sBackupFile As String = WorkloadFilename & ".backup" & Now.ToString("dd-MMM-yyyy_hh-mm-ss")
                If File.Exists(sBackupFile) Then File.Delete(sBackupFile)
                File.Move(WorkloadFilename, sBackupFile)
            End If
            moWorkloadXML.Save(WorkloadFilename)
        End If
    End Function

    ''' <summary>
    ''' Acts only while the status is running. If every trigger stops within DisposeTaskList's
    ''' default 30 seconds, the status becomes stopped, shared resources are closed and True is
    ''' returned. On a timeout the status stays running and the result is False. A server that is
    ''' not running also returns True, after a Failure message.
    ''' </summary>
    Public Function StopServer() As Boolean

        Dim bOK As Boolean = False

        Try

            If muStatus = eServerStatus.running Then

                If DisposeTaskList() Then
                    'singals every task to kill itself
                    muStatus = eServerStatus.stopped

                    'close any shared DLLs so the next run values restart at zero
                    gfSharedResourceManager.CloseSharedResources()

                    bOK = True
                    Me.Raise_Message("Server " & msServerName & " stopped.", egfMessageCodes.Server_stopped_message)
                End If

            Else
                Raise_Message("StopServer: Server is not running", egfMessageCodes.Failure)
                bOK = True

            End If

        Catch ex As Exception
            Raise_Message("StopServer: " & Utils_Errors.FormatError(ex), egfMessageCodes.CriticalError)

        End Try

        Return bOK

    End Function

    ''' <summary>
    ''' Refuses to start when registration fails, which sets the status to Unregistered, or when the
    ''' server is already running. Otherwise it builds and starts the triggers. The status becomes
    ''' running only inside StartTaskList, and any failure ends with RequestStop, which empties the
    ''' list.
    ''' </summary>
    Public Function StartServer() As Boolean

        Dim bOK As Boolean = False
        If Not isServerRunnable() Then
            muStatus = eServerStatus.Unregistered
            Me.Raise_Message("Server " & msServerName & " cannot start because: Server is not registered.", egfMessageCodes.Information)
        ElseIf muStatus = eServerStatus.running Then
            Me.Raise_Message("Server " & msServerName & " cannot start because: Server is already running", egfMessageCodes.Information)
        Else
            muStatus = eServerStatus.starting
            Me.Raise_Message("Server " & msServerName & " starting tasks.", egfMessageCodes.Information)
            If CreateTaskList() Then
                bOK = StartTaskList()
                If bOK Then Me.Raise_Message("Server " & msServerName & " tasks started OK.", egfMessageCodes.Server_started_message)
            End If
            ' Tasks that could not all be made or started are let go: the server is stopped.
            If Not bOK Then RequestStop()
        End If

        Return bOK

    End Function


    ''' <summary>
    ''' The entry assembly's simple name is the key used for every registration lookup.
    ''' </summary>
    Private Function getRegistryName() As String

        getRegistryName = System.Reflection.Assembly.GetEntryAssembly.GetName().Name

    End Function

    ''' <summary>
    ''' The embedded designer host is always allowed to run. Any other host needs a registration
    ''' state of demo or registered, and the date returned with that state is not used here.
    ''' </summary>
    Private Function isServerRunnable() As Boolean

        Dim dDate As Date
        Dim eRegistration As gfInterface.Registration.eRegistrationState
        Dim sRegName As String

        If IsEmbeddedServer() Then Return True

        sRegName = getRegistryName()

        eRegistration = gfInterface.Registration.getRegistrationState(sRegName, dDate)

        Return (eRegistration = gfInterface.Registration.eRegistrationState.regDemo Or eRegistration = gfInterface.Registration.eRegistrationState.regRegistered)

    End Function

    Public Function GetRegistrationNumber() As String Implements igfServerInterface.GetRegistrationNumber

        Return gfInterface.Registration.GetRegistrationCode(getRegistryName)

    End Function


    ''' <summary>
    ''' The result of StopServer is ignored. If the stop times out, the status is still running, so
    ''' StartServer reports that the server is already running and returns False.
    ''' </summary>
    Public Function RestartServer() As Boolean

        StopServer()
        Return StartServer()

    End Function


    ''' <summary>
    ''' Builds the named tool through the plugin manager and returns whatever HTML it produces for
    ''' the settings group. An unknown tool name yields a plain message string in its place.
    ''' </summary>
    Public Function GetSettingsGroupHTML(ByVal sToolName As String, ByRef oMessages As SettingsGroupMessage, ByRef oBuffer() As Object, ByRef bValid As Boolean) As String Implements gfInterface.gfComInterface.igfServerInterface.GetSettingsGroupHTML
        Dim oTool As gfTool
        oTool = moPluginManager.CreateTool(sToolName)
        If Not oTool Is Nothing Then
            Return oTool.HandleSettingsGroup(oMessages, oBuffer, bValid)
        End If
        Return "Could not find tool " & sToolName
    End Function

    Public Function UpdateToolbox() As Boolean

        ' Nothing converts to False here.
        Return Nothing

    End Function


    ''' <summary>
    ''' Replaces the document on every call. When the file is missing, an empty norrofen root is
    ''' used, the time is set to now and the auto-start flag keeps its current value; a missing
    ''' auto_start attribute in a file reads as False.
    ''' </summary>
    Private Sub LoadWorkload()

        Dim sLocalWorkloadFilename As String

        sLocalWorkloadFilename = WorkloadFilename

        moWorkloadXML = New XmlDocument

        If File.Exists(sLocalWorkloadFilename) Then
            moWorkloadXML.Load(sLocalWorkloadFilename)
            mdWorkloadLastModified = File.GetLastWriteTime(sLocalWorkloadFilename)
            mbAutoStart = gfInterface.Utils.safeGetBoolAttribute(moWorkloadXML.SelectSingleNode("/norrofen"), "auto_start", False)
        Else
            moWorkloadXML.LoadXml("<norrofen/>")
            mdWorkloadLastModified = Now()
        End If

    End Sub

    ''' <summary>
    ''' Builds a trigger for each /norrofen/trigger node, numbering only the enabled ones. For
    ''' example, with three nodes where the second is disabled, the triggers get ids 1 and 2. A
    ''' failed creation makes the result False, but the loop still goes on to the remaining nodes,
    ''' and any exception is logged as critical.
    ''' </summary>
    Private Function CreateTaskList() As Boolean
        Dim xoTasks As XmlNodeList
        Dim xoTask As XmlNode
        Dim oTask As gfTrigger
        Dim iTaskId As Integer
        Dim oWorkload As XmlDocument
        Dim oPlugInManager As gfPluginManager

        oWorkload = Workload
        oPlugInManager = PlugInManager

        Try

            CreateTaskList = True

            xoTasks = oWorkload.SelectNodes("/norrofen/trigger")

            iTaskId = 1

            For Each xoTask In xoTasks
                ' Only a status attribute equal to exactly disabled skips a node.
                If gfInterface.Utils.safeGetStrAttribute(xoTask, "status") <> "disabled" Then
                    oTask = CreateTask(iTaskId, xoTask, mdWorkloadLastModified, oPlugInManager)
                    If Not oTask Is Nothing Then
                        ' On an empty list where every earlier creation has succeeded, index
                        ' iTaskId - 1 is the end of the list, so the order follows the document.
                        moTaskList.Insert(iTaskId - 1, oTask)
                    Else
                        CreateTaskList = False
                    End If
                    iTaskId = iTaskId + 1
                End If
            Next

        Catch ex As Exception
            Raise_Message(Utils_Errors.FormatError(ex), egfMessageCodes.CriticalError)
            CreateTaskList = False

        End Try

    End Function

    ''' <summary>
    ''' The trigger type is chosen by the node's name attribute. The trigger is then given its node,
    ''' the workload time, the plugin manager and this server. Any exception from either step is
    ''' logged and gives Nothing, which CreateTaskList counts as a failure.
    ''' </summary>
    Private Function CreateTask(ByVal TaskId As Integer, ByRef oTask As XmlNode, ByVal dWorkloadLastModified As DateTime, ByRef oPlugInManager As gfPluginManager) As gfTrigger

        Dim oGFTrigger As gfTrigger
        Try
            oGFTrigger = oPlugInManager.CreateTrigger(gfInterface.Utils.safeGetStrAttribute(oTask, "name"))
            oGFTrigger.Initialise(oTask, dWorkloadLastModified, oPlugInManager, Me)
            CreateTask = oGFTrigger

        Catch ex As Exception
            Raise_Message(Utils_Errors.FormatError(ex), egfMessageCodes.CriticalError)
            CreateTask = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Starts the triggers in list order. If one throws, those before it are already running, the
    ''' result is False and the status is not set to running, so StartServer falls back to
    ''' RequestStop.
    ''' </summary>
    Private Function StartTaskList() As Boolean

        Dim oTrigger As gfTrigger

        Try
            StartTaskList = False
            For Each oTrigger In moTaskList
                oTrigger.StartThread()
            Next
            muStatus = eServerStatus.running
            StartTaskList = True
        Catch ex As Exception
            Raise_Message(Utils_Errors.FormatError(ex), egfMessageCodes.CriticalError)
        End Try

    End Function


    ''' <summary>
    ''' Gives False whenever the trigger cannot be checked, because the exception is logged and the
    ''' initial False is kept.
    ''' </summary>
    Private Function disposeTaskThread(ByVal oTaskThread As gfTrigger) As Boolean

        ' checks that the task is stopped

        Try

            disposeTaskThread = False

            If muStatus <> eServerStatus.running OrElse oTaskThread.IsStopped Then disposeTaskThread = True

        Catch ex As Exception
            Raise_Message(Utils_Errors.FormatError(ex), egfMessageCodes.CriticalError)

        End Try

    End Function

#Region "Remoting functions"

    ' flags that the process is closing and disposes all tasks
    Public Function rem_StopServer() As Boolean Implements igfServerInterface.StopServer

        ' The rem_ members map the remoting interface onto the local methods of the same purpose.
        Return Me.StopServer()

    End Function

    Public Function rem_StartServer() As Boolean Implements igfServerInterface.StartServer

        Return Me.StartServer()

    End Function
    Public Function rem_RestartServer() As Boolean Implements igfServerInterface.RestartServer

        Return Me.RestartServer()

    End Function

    Public Function rem_GetStatus() As String Implements igfServerInterface.GetStatus

        ' CStr on the enum gives its numeric value as text, not its name.
        Return CStr(GetStatus())

    End Function

    Public Function GetConfig() As String Implements igfServerInterface.GetConfig

    End Function

    Public Sub ClientDisconnecting() Implements igfServerInterface.ClientDisconnecting

    End Sub

    Public Function rem_GetPluginsXML(ByVal bWriteImages As Boolean) As String Implements igfServerInterface.GetPluginsXML
        Try

            Return GetPluginsXML(bWriteImages)


        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Public Function rem_GetWorkloadXML() As String Implements igfServerInterface.GetWorkloadXML

        Return GetWorkloadXML()

    End Function

    Public Function rem_UpdateWorkloadXML(ByVal sXML As String) As Boolean Implements igfServerInterface.UpdateWorkloadXML

        Return UpdateWorkloadXML(sXML)

    End Function


    'Overrides the lease for this MarshalByRefObject when the server is
    ' first created
    Public Overrides Function InitializeLifetimeService() As Object
        ' Returns a lease with the initial lease time
        Dim oLease As ILease = CType(MyBase.InitializeLifetimeService(), ILease)
        ' The base lease is passed through gfInterface.Utils.EndlessLease, and remoting uses its
        ' result as this object's lifetime.
        Return gfInterface.Utils.EndlessLease(oLease)
    End Function
#End Region

    ''' <summary>
    ''' An exact, case-sensitive match on the entry assembly's name. When it matches, the
    ''' registration check and the user check are both skipped.
    ''' </summary>
    Public Function IsEmbeddedServer() As Boolean
        Dim sName As String = System.Reflection.Assembly.GetEntryAssembly.GetName().Name

        Return (sName = "norrofenVisualDesigner")
    End Function


    ''' <summary>
    ''' Returns the server status to a valid or embedded caller, and Invalid_User otherwise. An
    ''' exception is written to the event log, and the function then returns the enum's default
    ''' value.
    ''' </summary>
    Public Function Connect(ByVal sUser As String, ByVal sHash As String) As eServerStatus Implements gfInterface.gfComInterface.IServer.Connect

        Dim oUser As gfInterface.gfUser

        Try
            oUser = New gfInterface.gfUser
            If IsEmbeddedServer() Then
                Connect = muStatus
            ElseIf oUser.IsUserValid(sUser, sHash) Then
                Connect = muStatus
            Else
                Connect = eServerStatus.Invalid_User
            End If

        Catch ex As Exception
            EventLog.WriteEntry("Remote Server", ex.Message)
        End Try

    End Function


    ' called when the client disconnects frmo the server
    Public Function Disconnect(ByVal client As IClient) As Boolean Implements gfInterface.gfComInterface.IServer.Disconnect

        Dim iPos As Integer
        Dim oClient As clientConnection

        ' The clients are in no order: each is compared in turn.
        For iPos = m_Clients.Count - 1 To 0 Step -1
            If CType(m_Clients.Item(iPos), clientConnection).CompareTo(client) = 0 Then Exit For
        Next

        If iPos >= 0 Then
            oClient = CType(m_Clients.Item(iPos), clientConnection)
            oClient.FireEventClient("Engine Watcher removed.", Nothing, egfMessageCodes.Debug)
            m_Clients.Remove(oClient)
        End If
        Return True

    End Function

    ''' <summary>
    ''' For a server named ALPHA this is the entry assembly's folder followed by
    ''' \ALPHA-workload.xml.
    ''' </summary>
    Private ReadOnly Property WorkloadFilename() As String

        Get
            ' Beside the program's assembly, also under a service host.
            Return Path.GetFullPath(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)) & "\" & msServerName & "-workload.xml"
        End Get

    End Property

    ''' <summary>
    ''' The console event is raised first, then each client in turn. The walk runs from the end, so
    ''' removing a failing client does not skip the next one.
    ''' </summary>
    Public Sub FireEvent(ByVal message As String, ByVal guidID As System.Guid, ByVal eMessageCode As gfInterface.egfMessageCodes) Implements gfInterface.gfComInterface.IServer.FireEvent

        Dim iPos As Integer
        Dim oClient As clientConnection

        Try


            RaiseEvent ConsoleMessage(message)

            For iPos = m_Clients.Count - 1 To 0 Step -1
                oClient = CType(m_Clients.Item(iPos), clientConnection)
                If Not oClient.FireEventClient(message, guidID, eMessageCode) Then
                    RaiseEvent ConsoleMessage("Fire Event ERROR to client " & oClient.Name & " - the client will be ignored.")
                    m_Clients.Remove(oClient)
                    oClient = Nothing
                End If
            Next

        Catch ex As Exception
            EventLog.WriteEntry("Remote Server", ex.Message)
            RaiseEvent ConsoleMessage("Fire Event ERROR:" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Duplicates are not checked: a client that subscribes twice is held twice and receives each
    ''' message twice. On an exception the error is logged and the result is False.
    ''' </summary>
    Public Function SubscribeForEvents(ByRef client As IClient, ByVal eLoggingLevel As egfMessageCodes) As Boolean Implements gfInterface.gfComInterface.IServer.SubscribeForEvents

        Try
            m_Clients.Add(New clientConnection(client, eLoggingLevel))
            RaiseEvent ConsoleMessage("New client registered " & client.Name)
            Return True

        Catch ex As Exception
            EventLog.WriteEntry("Remote Server", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only broadcasts the shutdown message; the triggers and the status are left as they are.
    ''' </summary>
    Public Sub CloseServer()
        Me.Raise_Message("Server " & msServerName & " shutting down.", egfMessageCodes.Server_disconnected_message)
    End Sub

    Public Function GetAutoStart() As Boolean Implements gfInterface.gfComInterface.IServer.GetAutoStart
        Return mbAutoStart
    End Function

    Public Overloads Sub Raise_Message(ByVal message As String, ByVal guidID As System.Guid, Optional ByVal eSeverity As egfMessageCodes = egfMessageCodes.Debug)
        FireEvent(message, guidID, eSeverity)
    End Sub

    Public Overloads Sub Raise_Message(ByVal message As String, ByVal eSeverity As egfMessageCodes)
        ' Messages sent without a caller's Guid pass Nothing for it.
        Raise_Message(message, Nothing, eSeverity)
    End Sub

    ''' <summary>
    ''' Saved at once through BackupAndSaveWorkflow, so the flag also applies the next time the
    ''' workload is loaded.
    ''' </summary>
    Public Sub SetAutoStart(ByVal bAutoStart As Boolean) Implements gfInterface.gfComInterface.IServer.SetAutoStart
        mbAutoStart = bAutoStart
        BackupAndSaveWorkflow(mbAutoStart)
    End Sub


    Public Function GetLicenceStatus() As String Implements gfInterface.gfComInterface.IServer.GetLicenceStatus
        Dim dDate As Date
        Dim eRegistration As gfInterface.Registration.eRegistrationState
        Dim sRegName As String
        sRegName = getRegistryName()
        eRegistration = gfInterface.Registration.getRegistrationState(sRegName, dDate)
        ' Returns the enum member's name, not its number.
        Return gfInterface.Utils.GetEnumName(eRegistration)
    End Function

    Public Function SetReleaseCode(ByVal sReleaseCode As String) As Boolean Implements gfInterface.gfComInterface.IServer.SetReleaseCode
        Return gfInterface.Registration.setReleaseCode(sReleaseCode, getRegistryName())
    End Function
End Class



''' <summary>
''' Wraps one subscribed client with its logging level, a message queue and a count of failures.
''' </summary>
Public Class clientConnection
    Implements IComparable

    Private moClient As gfComInterface.IClient
    Private miCountUnsuccessfulMessages As Integer = 0
    Private miLogginLevel As egfMessageCodes
    Private msName As String
    ''' <summary>
    ''' Set back to 0 by each successful delivery and raised by each failed one. After six failures
    ''' in a row FireEventClient returns False, and FireEvent then drops the client.
    ''' </summary>
    Private miFailCount As Integer = 0
    Private moQueue As New Queue
    ''' <summary>
    ''' Read and written only under the moQueue lock, and True while a sender thread exists.
    ''' </summary>
    Private mbSending As Boolean

    Public Sub New(ByRef oClient As gfComInterface.IClient, ByVal iLogginLevel As egfMessageCodes)
        moClient = oClient
        miLogginLevel = iLogginLevel
        msName = moClient.Name
    End Sub

    ' The messages are queued and sent in order by one thread of this client's own, started when
    ' there are messages to send: a slow client holds no thread of the engine's pool. The status
    ' messages, ranked above CriticalError, reach a client at any level.
    Public Function FireEventClient(ByVal message As String, ByVal guidID As System.Guid, ByVal eMessageCode As egfMessageCodes) As Boolean
        Try

            If eMessageCode >= miLogginLevel OrElse eMessageCode > egfMessageCodes.CriticalError Then
                SyncLock moQueue
                    moQueue.Enqueue(New Object() {message, guidID, eMessageCode})
                    ' At most one sender exists at a time, so messages reach the client in the
                    ' order they were queued.
                    If Not mbSending Then
                        mbSending = True
                        Dim oSender As New Threading.Thread(AddressOf SendMessages)
                        oSender.IsBackground = True
                        oSender.Start()
                    End If
                End SyncLock
            End If

        Catch ex As Exception
            miFailCount += 1
        End Try
        ' Reflects failures of earlier deliveries, because this message may not have been sent
        ' yet.
        Return miFailCount < 6

    End Function


    ''' <summary>
    ''' Clears mbSending inside the same lock that found the queue empty. A message queued in
    ''' between is therefore either taken by this thread or starts a new one. The client call runs
    ''' outside the lock, so a slow client does not block FireEventClient.
    ''' </summary>
    Private Sub SendMessages()
        Dim aMessage() As Object
        Do
            SyncLock moQueue
                If moQueue.Count = 0 Then
                    mbSending = False
                    Exit Sub
                End If
                aMessage = CType(moQueue.Dequeue(), Object())
            End SyncLock
            asyncFireEventClient(CStr(aMessage(0)), CType(aMessage(1), Guid), CType(aMessage(2), egfMessageCodes))
        Loop
    End Sub

    Private Sub asyncFireEventClient(ByVal message As String, ByVal guidID As System.Guid, ByVal eMessageCode As egfMessageCodes)
        Try
            moClient.ReceiveMessage(message, guidID, eMessageCode)
            miFailCount = 0
        Catch ex As Exception
            miFailCount += 1

        End Try
    End Sub


    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    ''' <summary>
    ''' Serves only as an equality test for Disconnect: 0 means the argument is the wrapped IClient
    ''' object itself, and anything else, including another clientConnection, gives 1.
    ''' </summary>
    Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is gfInterface.gfComInterface.IClient AndAlso obj Is moClient Then
            Return 0
        Else
            Return 1
        End If

    End Function
End Class
