''' <summary>
''' Message codes, from the least to the most severe: a subscriber receives the codes at or above
''' the logging level it asked for. The designer follows the engine's state by the messages that
''' rank above CriticalError, which a subscriber at any level receives.
''' </summary>
Public Enum egfMessageCodes
    Debug = 0
    Information
    action_completion
    gfWarning
    Failure
    Error_
    CriticalError
    Clean_Workflow_message
    Server_started_message
    Server_stopped_message
    Server_disconnected_message
End Enum

''' <summary>
''' The state of an engine as it answers Connect and GetStatus (the latter as number text).
''' Disconnected, value 0, is also what a failed or timed-out call leaves.
''' </summary>
Public Enum eServerStatus
    Disconnected = 0
    Stopped
    Starting
    Running
    Stopping
    Unregistered
    Invalid_User
    eInErrorState
End Enum

Namespace gfComInterface

    Public Enum eConnectionProtocols
        http
        tcp
    End Enum

    Public Class gfRemotingSettings
        ''' <summary>
        ''' The URL of the task manager that an engine serves as NORROFENEngine on port 59153.
        ''' </summary>
        Public Shared Function getClientToEngineConnectionString(ByVal sServer As String, ByVal eProtocol As eConnectionProtocols) As String
            Return eProtocol.ToString() & "://" & sServer & ":59153/NORROFENEngine"
        End Function
    End Class

    ''' <summary>
    ''' What a client of an engine may call, and what the engine serves to every caller.
    ''' </summary>
    Public Interface IServer
        Function Connect(ByVal sUser As String, ByVal sHash As String) As eServerStatus
        Function Disconnect(ByVal client As IClient) As Boolean
        Sub FireEvent(ByVal message As String, ByVal guidID As Guid, ByVal eMessageCode As egfMessageCodes)
        Function SubscribeForEvents(ByRef client As IClient, ByVal eLoggingLevel As egfMessageCodes) As Boolean
        Function GetAutoStart() As Boolean
        Sub SetAutoStart(ByVal bAutoStart As Boolean)
        Function GetLicenceStatus() As String
        Function SetReleaseCode(ByVal sReleaseCode As String) As Boolean
    End Interface

    ''' <summary>
    ''' The engine's remote interface: the task manager, whether embedded in the designer or
    ''' served by an engine over remoting.
    ''' </summary>
    Public Interface igfServerInterface
        Inherits IServer
        Sub Start(Optional ByVal sServer As String = Nothing)
        Function StartServer() As Boolean
        Function StopServer() As Boolean
        Function RestartServer() As Boolean
        Function GetStatus() As String
        Function GetPluginsXML(ByVal bWriteImages As Boolean) As String
        Function GetWorkloadXML() As String
        Function UpdateWorkloadXML(ByVal sXML As String) As Boolean
        Function GetSettingsGroupHTML(ByVal sToolName As String, ByRef oMessages As SettingsGroupMessage, ByRef oBuffer() As Object, ByRef bValid As Boolean) As String
        Function GetConfig() As String
        Sub ClientDisconnecting()
        Function GetRegistrationNumber() As String
    End Interface

    ''' <summary>
    ''' A subscriber to an engine's messages.
    ''' </summary>
    Public Interface IClient
        ReadOnly Property Name() As String
        Function ReceiveMessage(ByVal message As String, ByVal guidID As Guid, ByVal eMessageCode As egfMessageCodes) As Object
    End Interface

    ''' <summary>
    ''' Base of a client's message sink. It stays in the client and the engine calls it back by
    ''' reference, for as long as the client runs.
    ''' </summary>
    Public MustInherit Class RemotingEventsClient
        Inherits MarshalByRefObject
        Implements IClient

        Private msName As String

        Public Property Name() As String Implements IClient.Name
            Get
                Return msName
            End Get
            Set(ByVal Value As String)
                msName = Value
            End Set
        End Property

        Public MustOverride Function ReceiveMessage(ByVal message As String, ByVal guidID As Guid, ByVal eMessageCode As egfMessageCodes) As Object Implements IClient.ReceiveMessage

        Public Overrides Function InitializeLifetimeService() As Object
            Return Utils.EndlessLease(CType(MyBase.InitializeLifetimeService(), System.Runtime.Remoting.Lifetime.ILease))
        End Function
    End Class

    ''' <summary>
    ''' The values of one settings group of a tool, as a settings page posts them: each control's
    ''' id and value, and whether the page is being built ("init"), changed or submitted.
    ''' </summary>
    <Serializable()> _
    Public Class SettingsGroupMessage
        Public ToolId As String
        Public GroupId As String
        Public Request As String
        Public malMessages As New ArrayList

        Public Sub New(ByVal sToolId As String, ByVal sGroupId As String, ByVal sControlId As String, ByVal oValue As Object, ByVal sRequest As String)
            ToolId = sToolId
            GroupId = sGroupId
            Request = sRequest
            If sControlId <> "" Then malMessages.Add(New SettingsControlMessage(sControlId, CStr(oValue)))
        End Sub

        Public ReadOnly Property HandlerGroup() As String
            Get
                Return ToolId & "_" & GroupId
            End Get
        End Property

        ''' <summary>
        ''' Adds another message's controls; a control posted again (checkboxes of one name) gets
        ''' the values comma separated, as "mon,tue".
        ''' </summary>
        Public Sub Add(ByVal oMessage As SettingsGroupMessage)
            For Each oControl As SettingsControlMessage In oMessage.malMessages
                Dim bFound As Boolean = False
                For Each oMine As SettingsControlMessage In malMessages
                    If oMine.ControlId = oControl.ControlId Then
                        oMine.Value &= "," & oControl.Value
                        bFound = True
                    End If
                Next
                If Not bFound Then malMessages.Add(oControl)
            Next
        End Sub
    End Class

    <Serializable()> _
    Public Class SettingsControlMessage
        Public ControlId As String
        Public Value As String

        Public Sub New(ByVal sControlId As String, ByVal sValue As String)
            ControlId = sControlId
            Value = sValue
        End Sub
    End Class

End Namespace
