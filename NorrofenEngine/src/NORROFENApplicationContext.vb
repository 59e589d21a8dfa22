Imports System.Windows.Forms

Public Class NORROFENApplicationContext
	Inherits ApplicationContext

	Private WithEvents timStartEngine As Timer


#Region "Constructor and Destructor"
	''' <summary>
	''' Creates a new NORROFENApplicationContext, initializes it and
	''' starts the timer that starts the Engine
	''' </summary>
	Public Sub New()
		MyBase.new()

		'Initialize the context
		InitializeContext()

		'Start the Engine
		timStartEngine = New Timer(components)
		timStartEngine.Interval = 100
		timStartEngine.Start()

	End Sub
#End Region

#Region "Context Menu and Exit code"
	Private NORROFENNotifyIcon As NotifyIcon
	Private NORROFENNotifyIconContextMenu As ContextMenu
	Private exitContextMenuItem As MenuItem
	Private showContextMenuItem As MenuItem
	Private showConfigMenuItem As MenuItem
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Initializes the contextMenu and
	''' the notifyIcon's events and properties
	''' </summary>
	Private Sub InitializeContext()

		Me.components = New System.ComponentModel.Container
		Me.NORROFENNotifyIcon = New System.Windows.Forms.NotifyIcon(components)
		' Mono's NotifyIcon(container) leaves it out of the container, so Dispose would miss it.
		Me.components.Add(Me.NORROFENNotifyIcon)
		Me.NORROFENNotifyIconContextMenu = New System.Windows.Forms.ContextMenu
		Me.showContextMenuItem = New System.Windows.Forms.MenuItem
		Me.exitContextMenuItem = New System.Windows.Forms.MenuItem
		Me.showConfigMenuItem = New System.Windows.Forms.MenuItem

		'
		'NORROFENNotifyIcon
		'
		Me.NORROFENNotifyIcon.ContextMenu = Me.NORROFENNotifyIconContextMenu
		AddHandler Me.NORROFENNotifyIcon.DoubleClick, AddressOf NORROFENNotifyIcon_DoubleClick
		Me.NORROFENNotifyIcon.Icon = New System.Drawing.Icon(GetType(NORROFENApplicationContext), "norrofen.ico")
		Me.NORROFENNotifyIcon.Text = "NORROFEN Engine is loaded"
		Me.NORROFENNotifyIcon.Visible = True

		'
		'NORROFENNotifyIconContextMenu
		'
		Me.NORROFENNotifyIconContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.showContextMenuItem, Me.showConfigMenuItem, Me.exitContextMenuItem})

		'
		'showContextMenuItem
		'
		Me.showContextMenuItem.Index = 0
		Me.showContextMenuItem.Text = "&NORROFEN Engine Window"
		Me.showContextMenuItem.DefaultItem = True
		AddHandler Me.showContextMenuItem.Click, AddressOf showContextMenuItem_Click

		'
		'showConfigMenuItem
		'
		Me.showConfigMenuItem.Index = 1
		Me.showConfigMenuItem.Text = "&Configure NORROFEN"
		Me.showConfigMenuItem.DefaultItem = False
		AddHandler Me.showConfigMenuItem.Click, AddressOf showConfigMenuItem_Click

		'
		'exitContextMenuItem
		'
		Me.exitContextMenuItem.Index = 2
		Me.exitContextMenuItem.Text = "&Exit"
		AddHandler Me.exitContextMenuItem.Click, AddressOf exitContextMenuItem_Click

	End Sub


	''' <summary>
	''' Disposes the components of the context when it is disposed.
	''' </summary>
	''' <param name="disposing">False if the class is being disposed of by the
	''' garbage collector; that is, it is going out of scope without having
	'''  explicitly called Dispose() or Close(). Otherwise it is true.</param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (Me.components Is Nothing) Then
				Me.components.Dispose()
			End If
		End If
	End Sub


	''' <summary>
	''' When the show context menu item is selected, unless the AppMainForm
	''' is visible and the active form, set it to WindowState.Normal and show it.
	''' </summary>
	''' <param name="sender">The owner of the event.</param>
	''' <param name="e">The arguments of the event.</param>
	Private Sub showContextMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
		ShowForm()
	End Sub

	Private Sub showConfigMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
		Try
			Me.showConfigMenuItem.Enabled = False
			Dim frmEngineConfig As New frmConfigureEngine
			Call frmEngineConfig.ShowDialog()
			frmEngineConfig.Dispose()
		Catch ex As Exception
			Utils_Errors.MsgBoxWithEventLog("The configuration could not be shown: " & ex.Message, "NORROFEN Engine", ex)
		Finally
			Me.showConfigMenuItem.Enabled = True
		End Try
	End Sub


	''' <summary>
	''' Handles the Exit menu item and calls ExitThread().
	''' </summary>
	''' <param name="sender">The owner of the event.</param>
	''' <param name="e">The arguments of the event.</param>
	Private Sub exitContextMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
		'Note that we do not verify if there are pending updates that are unsaved since 
		'there will be no real unsaved updates in the configuration dialog. 
		'This is because cancel undoes all changes
		ExitThread()
	End Sub


	''' <summary>
	''' Handles when the user double clicks on the notifyIcon. It calls 
	''' ShowForm()
	''' </summary>
	''' <param name="sender">The owner of the event.</param>
	''' <param name="e">The arguments of the event.</param>
	Private Sub NORROFENNotifyIcon_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
		ShowForm()
	End Sub


	''' <summary>
	''' Brings the Engine window to the foreground.
	''' </summary>
	Private Sub ShowForm()
		If Not AppMainForm.Visible Or AppMainForm.WindowState = FormWindowState.Minimized Then
			AppMainForm.WindowState = FormWindowState.Normal
			AppMainForm.Show()
		Else
			AppMainForm.Activate()
		End If
	End Sub


#End Region

#Region "MainForm"
	''' <summary>
	''' Rather than create the form when the application launches create it when needed. 
	''' If the form is needed and is not referenced then create a new instance of it 
	''' and set it as the mainForm. Because each instance of System.Windows.Form.Form 
	''' fires a Closed event when it is closed, we can check for the Closed event 
	''' and set MainForm to Nothing. As the mainForm is Readonly, any call to this 
	''' property will check whether a reference is held to the form. If not then 
	''' it will create a new instance of it.
	''' </summary>
	Private ReadOnly Property AppMainForm() As NORROFENEngineWindow
		Get
			If MainForm Is Nothing Then
				MainForm = New NORROFENEngineWindow
				MainForm.Hide()
				AddHandler MainForm.Closed, AddressOf mainForm_Closed
			End If
			Return CType(MainForm, NORROFENEngineWindow)
		End Get
	End Property


	''' <summary>
	''' Clears the MainForm member when the form is closed.
	''' </summary>
	''' <param name="sender">A System.Object.</param>
	''' <param name="e">A  System.EventArgs containing the arguments.</param>
	Private Sub mainForm_Closed(ByVal sender As Object, ByVal e As EventArgs)
		MainForm = Nothing
	End Sub
#End Region
	''' <summary>
	''' Closes the Engine window before the thread exits.
	''' </summary>
	''' <remarks>This is called when Application.Exit is called or when 
	''' ApplicationContext.ExitThread is called. In this case, we are checking to see 
	''' if the form has been instantiated and if so closing it. </remarks>
	Protected Overrides Sub ExitThreadCore()

		'The ApplicationContext never closes the forms that it knows about. 
		'it just sends messages to them, telling them that the application wants 
		'to shut down, and the Forms can cancel that process. We want to close all 
		'forms that we may have instantiated before Exiting the Thread.

		If Not AppMainForm Is Nothing Then
			AppMainForm.Close()
			' A window never shown closes without raising Closed; Mono would post the quit to it.
			MainForm = Nothing
		End If

		'Calling this last fires the Application.ThreadExit event.
		MyBase.ExitThreadCore()
	End Sub

	Private Sub timStartEngine_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timStartEngine.Tick
		If Not Me.AppMainForm Is Nothing Then
			timStartEngine.Stop()
			Engine.StartEngine()
		Else
			Call System.Windows.Forms.Application.DoEvents()
			timStartEngine.Start()
		End If
	End Sub
End Class
