Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Drawing

Public Class NORROFENEngineService
	Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

	'REQUIRED by the Component Designer
	Private components As System.ComponentModel.IContainer

	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		If Not EventLog.SourceExists("NORROFENEngineSource") Then
			EventLog.CreateEventSource("NORROFENEngineSource", "NORROFENEngine")
		End If

		GFeventLog.Source = "NORROFENEngineSource"
		GFeventLog.Log = "NORROFENEngine"
	End Sub

	'UserService overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents GFeventLog As System.Diagnostics.EventLog

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
	'using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.GFeventLog = New System.Diagnostics.EventLog
		CType(Me.GFeventLog, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'GFeventLog
		'
		Me.GFeventLog.Log = "Application"
		'
		'NORROFENEngineService
		'
		Me.ServiceName = "NORROFENEngineService"
		CType(Me.GFeventLog, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

#End Region

	Private moEngine As NORROFENEngine

	Protected Overrides Sub OnStart(ByVal args() As String)
		Try
			GFeventLog.WriteEntry("Attempting to start NORROFEN Engine Service")
			moEngine = New NORROFENEngine
			moEngine.StartEngine()
			GFeventLog.WriteEntry("NORROFEN Engine Service started OK")
		Catch ex As Exception
			GFeventLog.WriteEntry("NORROFEN Engine Service could not be started because " + FormatError(ex))
		End Try

	End Sub

	Protected Overrides Sub OnStop()
		GFeventLog.WriteEntry("Attempting to stop NORROFEN Engine Service")
		Try
			moEngine.Close()
			moEngine = Nothing
			GFeventLog.WriteEntry("NORROFEN Engine Service stopped OK")
		Catch ex As Exception
			GFeventLog.WriteEntry("NORROFEN Engine Service could not be stopped because " + FormatError(ex))
		End Try
	End Sub
End Class
