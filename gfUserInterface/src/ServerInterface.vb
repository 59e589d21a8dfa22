' Declares the server connection states and Friend delegate types whose signatures fit remote
' server calls and UI callbacks; nothing here invokes them. The delgtRemoteCall names spell out
' their shape: argument types after the prefix, the return type after "ret".
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Http
Imports System.Windows.Forms
Imports gfInterface.gfComInterface
Imports gfInterface.Utils
Imports gfInterface


''' <summary>
''' Mixes connection states, run states and a tasks_changed notice in one enum.
''' </summary>
Public Enum server_states
    connection_returned
    connected
    disconnected
    stopped
    started
    tasks_changed
End Enum

Friend Delegate Function delgtAddPane(ByVal sGroup As String) As frmDocToolboxPane
Friend Delegate Sub delgtAddPlugin(ByRef oPlugin As uiPlugInClass)
Friend Delegate Function delgtConnect() As Boolean
Friend Delegate Sub delgtConnectFinish()
Friend Delegate Sub delgtDisconnect(ByRef client As IClient)
Friend Delegate Sub delgtParamlessRemoteCall()
''' <summary>
''' The message, state and status delegates name the element concerned by its Guid.
''' </summary>
Friend Delegate Sub delgtRaiseMessage(ByVal oElementGUID As Guid, ByVal sMessage As String, ByVal eMessageCode As egfMessageCodes)
Friend Delegate Sub delgtRaiseStateChanged(ByVal oElementGUID As Guid, ByVal eNewState As server_states)
Friend Delegate Sub delgtRaiseStatusMessage(ByVal oElementGUID As Guid, ByVal sMessage As String)
Friend Delegate Sub delgtRemoteCall_bool(ByVal bFlag As Boolean)
Friend Delegate Function delgtRemoteCall_bool_ret_string(ByVal b As Boolean) As String
Friend Delegate Function delgtRemoteCall_ret_bool() As Boolean
Friend Delegate Function delgtRemoteCall_ret_string() As String
Friend Delegate Sub delgtRemoteCall_string(ByVal sString As String)
Friend Delegate Function delgtRemoteCall_string_ret_bool(ByVal sString As String) As Boolean
Friend Delegate Sub delgtRepaintElement(ByVal oElementGUID As Guid)
