Imports System.ComponentModel
Imports System.Configuration.Install

''' <summary>
''' RunInstaller(True) lets AssemblyInstaller find this class. It installs "NORROFENEngineService" to
''' run as LocalSystem and start automatically.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call
	End Sub

	'Installer overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Component Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
	Friend WithEvents NORROFENEngineInstaller As System.ServiceProcess.ServiceInstaller
    'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
	'using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller
		Me.NORROFENEngineInstaller = New System.ServiceProcess.ServiceInstaller
		'
		'ServiceProcessInstaller1
		'
		Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
		Me.ServiceProcessInstaller1.Password = Nothing
		Me.ServiceProcessInstaller1.Username = Nothing
		'
		'NORROFENEngineInstaller
		'
		Me.NORROFENEngineInstaller.DisplayName = "NORROFEN Engine"
		Me.NORROFENEngineInstaller.ServiceName = "NORROFENEngineService"
		Me.NORROFENEngineInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic
		'
		'ProjectInstaller
		'
		Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.NORROFENEngineInstaller})

	End Sub

#End Region

End Class
