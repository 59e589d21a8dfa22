Imports System.Runtime.Remoting
Imports gfCore


Public Class NORROFENEngine

	Public Event ServerMessage(ByVal sMessage As String)
	Private WithEvents moTaskManager As gfCore.gfTaskManager

	Private moChannel As Object

	Public Sub StartEngine()

		Try

			System.Threading.Thread.CurrentThread.Name = "NORROFEN Engine"

			'****************************************************************************
			'Added because of Version 2 changes to remoting
			Call setCustomErrors()

			moChannel = RegisterRemotingChannel()


			moTaskManager = New gfCore.gfTaskManager()

			RaiseEvent ServerMessage("Enabling remoting.")

			RemotingServices.Marshal(moTaskManager, "NORROFENEngine")

			RaiseEvent ServerMessage("Starting server....")

			moTaskManager.Start(Nothing)

		Catch ex As Exception

			Call ProcessError(ex)
			' The caller learns that the engine is not running (the service's OnStart logs it).
			Throw

		End Try

	End Sub

	Public ReadOnly Property TaskManager() As gfCore.gfTaskManager
		Get
			TaskManager = moTaskManager
		End Get
	End Property

	Public Sub RaiseError(ByVal sMessage As String)

		RaiseEvent ServerMessage(sMessage)


	End Sub

	Private Sub ProcessError(ByVal ex As Exception)


		RaiseEvent ServerMessage("ERROR: " & FormatError(ex))

	End Sub


	Private Function RegisterRemotingChannel()

		Runtime.Remoting.RemotingConfiguration.ApplicationName = "NORROFENEngine"

		Dim channel As Runtime.Remoting.Channels.Http.HttpChannel


		'****************************************************************************
		'Added because of Version 2 changes to remoting
		Dim serverFormatter As New Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider()

		Dim clientFormatter As New Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider()
		clientFormatter.Next = New gfInterface.gfComInterface.ReplyClosingSinkProvider()
		' Full, as SubscribeForEvents and Disconnect take the client's callback object (an ObjRef), which Low refuses.
		serverFormatter.TypeFilterLevel = Runtime.Serialization.Formatters.TypeFilterLevel.Full

		Dim properties As New Collections.Hashtable()
		properties.Add("port", 59153)
		properties.Add("name", "NORROFENEngine")
		channel = New Runtime.Remoting.Channels.Http.HttpChannel(properties, clientFormatter, serverFormatter)
		'End of changes

		Call Runtime.Remoting.Channels.ChannelServices.RegisterChannel(channel)

		Return channel

	End Function

	Private Function setCustomErrors()

		'This is code needed to get .NET v1.1 remoting mechanism to display actual error messages on remoting errors.

		RemotingConfiguration.CustomErrorsMode = CustomErrorsModes.Off

	End Function

	Public Function Close()

		Try

			If Not moTaskManager Is Nothing Then

				moTaskManager.StopServer()
				moTaskManager.CloseServer()
				' Frees the name NORROFENEngine for an engine started again in this process.
				RemotingServices.Disconnect(moTaskManager)

			End If

			If Not moChannel Is Nothing Then

				System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(CType(moChannel, System.Runtime.Remoting.Channels.IChannel))

			End If

		Catch ex As Exception


			Call ProcessError(ex)

		End Try

	End Function

	Private Sub moTaskManager_ConsoleMessage(ByVal sMessage As String) Handles moTaskManager.ConsoleMessage

		RaiseEvent ServerMessage(sMessage)

	End Sub

End Class
