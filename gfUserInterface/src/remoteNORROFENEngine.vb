' Wraps an engine object behind igfServerInterface so the user interface can call it either
' in-process or through .NET Remoting. Most calls run on a worker thread through a delegate's
' BeginInvoke. The UI thread then waits in WaitForRemoteCallToComplete, which keeps processing
' window messages and gives up after 15 or 30 seconds. When the call completes, the result comes
' from EndInvoke; on a timeout the method returns its type's default value while the worker call
' runs on. Disconnect does not wait at all and reports completion through the Disconnected event,
' while ClientDisconnecting, Connect, GetSettingsGroupHTML and Start block the caller directly.
Imports gfInterface.gfComInterface

Friend Class remoteNORROFENEngine
	Implements gfInterface.gfComInterface.igfServerInterface

	''' <summary>
	''' Raised by Disconnect_async_callback on the worker thread that ran the disconnect, not on the
	''' UI thread, so handlers that touch controls must marshal back themselves.
	''' </summary>
	Public Event Disconnected()

	''' <summary>
	''' Set once in the constructor, either to an in-process engine instance or to a remoting proxy;
	''' every member forwards to it, from the calling thread or from a worker thread.
	''' </summary>
	Private moRemoteServer As gfInterface.gfComInterface.igfServerInterface

#Region " Custom Functions "
	''' <summary>
	''' Polls oAsyncResult until it completes or iTimeout seconds pass, calling DoEvents on each
	''' pass so the window stays responsive. For example, with the default of 15, a call started at
	''' time t is waited on until t plus 15 seconds. If it is still running then, the wait handle is
	''' closed and False is returned, but the underlying call is not cancelled and keeps running on
	''' its thread.
	''' </summary>
	Private Function WaitForRemoteCallToComplete(ByRef oAsyncResult As System.IAsyncResult, Optional ByVal iTimeout As Integer = 15) As Boolean
		Dim bCallComplete As Boolean = False
		Dim dtUntilWhen As Date = Now.AddSeconds(iTimeout)

		' Because DoEvents dispatches pending messages, other UI handlers, including ones that
		' call back into this class, can run while this loop waits; the loop spins without
		' sleeping between passes.
		While oAsyncResult.IsCompleted = False And Now <= dtUntilWhen
			System.Windows.Forms.Application.DoEvents()
		End While
		If oAsyncResult.IsCompleted = False Then
			'Time-out
			oAsyncResult.AsyncWaitHandle.Close()
		Else
			'Complete
			bCallComplete = True
		End If

		Return bCallComplete
	End Function
#End Region

	''' <summary>
	''' bLocalServer chooses between loading the engine into this appdomain and reaching one through
	''' remoting; sName is passed to Start in the local case and used to build the remoting address
	''' otherwise.
	''' </summary>
	Public Sub New(ByVal bLocalServer As Boolean, ByVal sName As String, ByVal eConnectionProtocol As gfInterface.gfComInterface.eConnectionProtocols)
		If bLocalServer = True Then
			'needs to run in this appdomain for debugging
			moRemoteServer = CType(Activator.CreateInstance("gfCore", "gfCore.gfTaskManager").Unwrap(), gfInterface.gfComInterface.igfServerInterface)
			' Only the in-process engine is started here; no Start call is made on the remote
			' proxy.
			moRemoteServer.Start(sName)
		Else
			' GetObject only builds a proxy for the address from
			' getClientToEngineConnectionString; nothing is contacted until the first call through
			' it, so an unreachable engine shows up then, not here.
			moRemoteServer = CType(Activator.GetObject(GetType(gfInterface.gfComInterface.igfServerInterface), gfInterface.gfComInterface.gfRemotingSettings.getClientToEngineConnectionString(sName, eConnectionProtocol)), gfInterface.gfComInterface.igfServerInterface)
		End If
	End Sub

#Region " Implementation of igfServerInterface "
	''' <summary>
	''' Runs directly on the caller's thread with no timeout, as do Connect, GetSettingsGroupHTML
	''' and Start.
	''' </summary>
	Public Sub ClientDisconnecting() Implements gfInterface.gfComInterface.igfServerInterface.ClientDisconnecting
		moRemoteServer.ClientDisconnecting()
	End Sub

	Public Function Connect(ByVal sUser As String, ByVal sHash As String) As gfInterface.eServerStatus Implements gfInterface.gfComInterface.igfServerInterface.Connect
		Return moRemoteServer.Connect(sUser, sHash)
	End Function

	''' <summary>
	''' Returns Nothing, which for Boolean is False, at once without waiting for the engine; the
	''' engine's own Disconnect result is not kept, and completion is known only from the
	''' Disconnected event.
	''' </summary>
	Public Function Disconnect(ByVal client As gfInterface.gfComInterface.IClient) As Boolean Implements gfInterface.gfComInterface.igfServerInterface.Disconnect
		Dim oDisconnectDlgt As New delgtDisconnect(AddressOf Disconnect_async)
		oDisconnectDlgt.BeginInvoke(client, AddressOf Disconnect_async_callback, Nothing)
		Return Nothing
	End Function
	Private Sub Disconnect_async(ByRef client As gfInterface.gfComInterface.IClient)
		ui.SetThreadName("Disconnecting")
		moRemoteServer.Disconnect(client)
	End Sub
	''' <summary>
	''' Raises Disconnected without calling EndInvoke on ar, so the event fires whether or not the
	''' engine call threw.
	''' </summary>
	Private Sub Disconnect_async_callback(ByVal ar As System.IAsyncResult)
		RaiseEvent Disconnected()
	End Sub

	''' <summary>
	''' Returns the engine's own result, or False when the call does not complete within 15
	''' seconds; EndInvoke passes on an exception the call threw.
	''' </summary>
	Public Function StartServer() As Boolean Implements gfInterface.gfComInterface.igfServerInterface.StartServer
		Dim oRemoteCall As New delgtRemoteCall_ret_bool(AddressOf StartServer_async)
		Dim oAsyncResult As System.IAsyncResult = oRemoteCall.BeginInvoke(Nothing, Nothing)

		' EndInvoke is called only once the call has completed, since calling it earlier would
		' block the UI thread until the engine answered.
		If WaitForRemoteCallToComplete(oAsyncResult) Then Return oRemoteCall.EndInvoke(oAsyncResult)
	End Function
	Private Function StartServer_async() As Boolean
		ui.SetThreadName("Starting")
		Return moRemoteServer.StartServer()
	End Function

	''' <summary>
	''' As with StartServer, the engine's own result, or False on a timeout.
	''' </summary>
	Public Function StopServer() As Boolean Implements gfInterface.gfComInterface.igfServerInterface.StopServer
		Dim oRemoteCall As New delgtRemoteCall_ret_bool(AddressOf StopServer_async)
		Dim oAsyncResult As System.IAsyncResult = oRemoteCall.BeginInvoke(Nothing, Nothing)

		If WaitForRemoteCallToComplete(oAsyncResult) Then Return oRemoteCall.EndInvoke(oAsyncResult)
	End Function
	Private Function StopServer_async() As Boolean
		ui.SetThreadName("Stopping")
		Return moRemoteServer.StopServer()
	End Function

	''' <summary>
	''' As with StartServer, the engine's own result, or False on a timeout.
	''' </summary>
	Public Function RestartServer() As Boolean Implements gfInterface.gfComInterface.igfServerInterface.RestartServer
		Dim oRemoteCall As New delgtRemoteCall_ret_bool(AddressOf RestartServer_async)
		Dim oAsyncResult As System.IAsyncResult = oRemoteCall.BeginInvoke(Nothing, Nothing)
		' Wait up to 15 seconds for the call to come back...
		If WaitForRemoteCallToComplete(oAsyncResult) Then Return oRemoteCall.EndInvoke(oAsyncResult)
	End Function
	Private Function RestartServer_async() As Boolean
		ui.SetThreadName("Restarting")
		Return moRemoteServer.RestartServer()
	End Function

	''' <summary>
	''' Has an empty body, so events fired on this wrapper do not reach the engine.
	''' </summary>
	Public Sub FireEvent(ByVal message As String, ByVal guidID As System.Guid, ByVal eMessageCode As gfInterface.egfMessageCodes) Implements gfInterface.gfComInterface.igfServerInterface.FireEvent
	End Sub

	Public Function GetAutoStart() As Boolean Implements gfInterface.gfComInterface.igfServerInterface.GetAutoStart
		Dim oCall As New delgtRemoteCall_ret_bool(AddressOf GetAutoStart_async)
		Dim oAsynchResult As System.IAsyncResult = oCall.BeginInvoke(Nothing, Nothing)

		' On a timeout the function reaches its end without a Return and so yields False, the
		' Boolean default.
		If WaitForRemoteCallToComplete(oAsynchResult) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Private Function GetAutoStart_async() As Boolean
		ui.SetThreadName("Getting AutoStart")
		Return moRemoteServer.GetAutoStart()
	End Function
	Public Function GetConfig() As String Implements gfInterface.gfComInterface.igfServerInterface.GetConfig
		Dim oCall As New delgtRemoteCall_ret_string(AddressOf GetConfig_async)
		Dim oAsynchResult As System.IAsyncResult = oCall.BeginInvoke(Nothing, Nothing)

		' On a timeout the String result falls back to Nothing; the same holds for
		' GetLicenceStatus, GetRegistrationNumber, GetStatus, GetPluginsXML and GetWorkloadXML.
		If WaitForRemoteCallToComplete(oAsynchResult) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Private Function GetConfig_async() As String
		ui.SetThreadName("Getting GetConfig")
		Return moRemoteServer.GetConfig()
	End Function


	Public Function GetLicenceStatus() As String Implements gfInterface.gfComInterface.igfServerInterface.GetLicenceStatus
		Dim oCall As New delgtRemoteCall_ret_string(AddressOf GetLicenceStatus_async)
		Dim oAsynchResult As System.IAsyncResult = oCall.BeginInvoke(Nothing, Nothing)

		If WaitForRemoteCallToComplete(oAsynchResult) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Private Function GetLicenceStatus_async() As String
		ui.SetThreadName("Getting LicenceStatus")
		Return moRemoteServer.GetLicenceStatus()
	End Function

	Public Function GetRegistrationNumber() As String Implements gfInterface.gfComInterface.igfServerInterface.GetRegistrationNumber
		Dim oCall As New delgtRemoteCall_ret_string(AddressOf GetRegistrationNumber_async)
		Dim oAsynchResult As System.IAsyncResult = oCall.BeginInvoke(Nothing, Nothing)

		If WaitForRemoteCallToComplete(oAsynchResult) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Private Function GetRegistrationNumber_async() As String
		ui.SetThreadName("Getting GetRegistrationNumber")
		Return moRemoteServer.GetRegistrationNumber()
	End Function

	Public Function GetPluginsXML(ByVal bWriteImages As Boolean) As String Implements gfInterface.gfComInterface.igfServerInterface.GetPluginsXML
		Dim oCall As New delgtRemoteCall_bool_ret_string(AddressOf GetPluginsXML_async)
		Dim oAsynchResult As System.IAsyncResult = oCall.BeginInvoke(bWriteImages, Nothing, Nothing)

		' Waits 30 seconds instead of the default 15, as GetWorkloadXML and SubscribeForEvents
		' also do.
		If WaitForRemoteCallToComplete(oAsynchResult, 30) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Private Function GetPluginsXML_async(ByVal bWriteImages As Boolean) As String
		ui.SetThreadName("Getting GetPluginsXML")
		Return moRemoteServer.GetPluginsXML(bWriteImages)
	End Function

	''' <summary>
	''' Passes the three ByRef arguments straight through, so whatever the engine assigns to them
	''' reaches the caller.
	''' </summary>
	Public Function GetSettingsGroupHTML(ByVal sToolName As String, ByRef oMessages As gfInterface.gfComInterface.SettingsGroupMessage, ByRef oBuffer() As Object, ByRef bValid As Boolean) As String Implements gfInterface.gfComInterface.igfServerInterface.GetSettingsGroupHTML
		Return moRemoteServer.GetSettingsGroupHTML(sToolName, oMessages, oBuffer, bValid)
	End Function

	Public Function GetStatus() As String Implements gfInterface.gfComInterface.igfServerInterface.GetStatus
		Dim oCall As New delgtRemoteCall_ret_string(AddressOf GetStatus_async)
		Dim oAsynchResult As System.IAsyncResult = oCall.BeginInvoke(Nothing, Nothing)

		If WaitForRemoteCallToComplete(oAsynchResult) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Private Function GetStatus_async() As String
		ui.SetThreadName("Getting GetStatus")
		Return moRemoteServer.GetStatus()
	End Function

	Public Function GetWorkloadXML() As String Implements gfInterface.gfComInterface.igfServerInterface.GetWorkloadXML
		Dim oCall As New delgtRemoteCall_ret_string(AddressOf GetWorkloadXML_async)
		Dim oAsynchResult As System.IAsyncResult

		oAsynchResult = oCall.BeginInvoke(Nothing, Nothing)

		If WaitForRemoteCallToComplete(oAsynchResult, 30) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Private Function GetWorkloadXML_async() As String
		ui.SetThreadName("GettingWorkload")
		Return moRemoteServer.GetWorkloadXML()
	End Function

	Public Sub SetAutoStart(ByVal bAutoStart As Boolean) Implements gfInterface.gfComInterface.igfServerInterface.SetAutoStart
		Dim oCall As New delgtRemoteCall_bool(AddressOf SetAutoStart_async)
		Dim oAsynchResult As System.IAsyncResult

		oAsynchResult = oCall.BeginInvoke(bAutoStart, Nothing, Nothing)
		' EndInvoke here has no value to return; it completes the call and surfaces any exception.
		' On a timeout the caller gets no sign that the setting may not have been applied.
		If WaitForRemoteCallToComplete(oAsynchResult) Then
			'Success
			oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Sub
	''' <summary>
	''' Public, so a direct call bypasses the worker thread and the timeout; the same holds for
	''' SetReleaseCode_async, UpdateWorkloadXML_async and SubscribeForEvents_async.
	''' </summary>
	Public Sub SetAutoStart_async(ByVal bAutoStart As Boolean)
		ui.SetThreadName("Setting AutoStart")
		moRemoteServer.SetAutoStart(bAutoStart)
	End Sub

	Public Function SetReleaseCode(ByVal sReleaseCode As String) As Boolean Implements gfInterface.gfComInterface.igfServerInterface.SetReleaseCode
		Dim oCall As New delgtRemoteCall_string_ret_bool(AddressOf SetReleaseCode_async)
		Dim oAsynchResult As System.IAsyncResult

		oAsynchResult = oCall.BeginInvoke(sReleaseCode, Nothing, Nothing)
		If WaitForRemoteCallToComplete(oAsynchResult) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Public Function SetReleaseCode_async(ByVal sReleaseCode As String) As Boolean
		ui.SetThreadName("Setting ReleaseCode")
		Return moRemoteServer.SetReleaseCode(sReleaseCode)
	End Function

	''' <summary>
	''' Returns the engine's result, or False when the update takes longer than 15 seconds.
	''' </summary>
	Public Function UpdateWorkloadXML(ByVal sXML As String) As Boolean Implements gfInterface.gfComInterface.igfServerInterface.UpdateWorkloadXML
		Dim oCall As New delgtRemoteCall_string_ret_bool(AddressOf UpdateWorkloadXML_async)
		Dim oAsynchResult As System.IAsyncResult

		oAsynchResult = oCall.BeginInvoke(sXML, Nothing, Nothing)
		If WaitForRemoteCallToComplete(oAsynchResult) Then
			'Success
			Return oCall.EndInvoke(oAsynchResult)
		Else
			'Time-out
		End If
	End Function
	Public Function UpdateWorkloadXML_async(ByVal sXML As String) As Boolean
		ui.SetThreadName("UpdateWorkloadXML")
		Return moRemoteServer.UpdateWorkloadXML(sXML)
	End Function

	''' <summary>
	''' Declared here because client is ByRef, which makes the delegate's EndInvoke take client back
	''' as an extra argument.
	''' </summary>
	Delegate Function delgtRemoteCall_client_ret_bool(ByRef client As gfInterface.gfComInterface.IClient, ByVal eLoggingLevel As gfInterface.egfMessageCodes) As Boolean
	Public Function SubscribeForEvents(ByRef client As gfInterface.gfComInterface.IClient, ByVal eLoggingLevel As gfInterface.egfMessageCodes) As Boolean Implements gfInterface.gfComInterface.igfServerInterface.SubscribeForEvents
		Dim oCall As New delgtRemoteCall_client_ret_bool(AddressOf SubscribeForEvents_async)
		Dim oAsynchResult As IAsyncResult

		oAsynchResult = oCall.BeginInvoke(client, eLoggingLevel, Nothing, Nothing)
		If WaitForRemoteCallToComplete(oAsynchResult, 30) Then
			' Passing client to EndInvoke copies back any value the engine assigned to the ByRef
			' parameter, so the caller's variable is updated only when the call completes within
			' 30 seconds.
			Return oCall.EndInvoke(client, oAsynchResult)
		Else
			Return Nothing ' time-out
		End If
	End Function

	Public Function SubscribeForEvents_async(ByRef client As gfInterface.gfComInterface.IClient, ByVal eLoggingLevel As gfInterface.egfMessageCodes) As Boolean
		ui.SetThreadName("Setting ReleaseCode")
		Return moRemoteServer.SubscribeForEvents(client, eLoggingLevel)
	End Function
	''' <summary>
	''' sServer defaults to Nothing and is passed on unchanged, synchronously and with no timeout.
	''' </summary>
	Public Sub Start(Optional ByVal sServer As String = Nothing) Implements gfInterface.gfComInterface.igfServerInterface.Start
		moRemoteServer.Start(sServer)
	End Sub

#End Region

End Class
