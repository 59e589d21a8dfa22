' Hosts the engine behind a hidden window: it takes the shared instance from
' Engine.NORROFEN_Engine and shows its server messages in a log box, newest first. Messages can
' come from other threads, so they are passed to the window's own thread with BeginInvoke. Menu
' items switch autostart through the current user's Run registry key, reinstall the program as a
' service, or open the config dialog. Closing shuts the engine down before ending this thread's
' message loop.
Option Explicit On 
Option Strict On
Imports Microsoft.Win32


Public Class NORROFENEngineWindow

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
        ' The window is hidden at start: its handle is made now, so messages from other threads can
        ' be handed to its thread from the first one on.
        CreateHandle()

        ' Because the field is WithEvents, this assignment attaches moEngine_ServerMessage to the
        ' engine's ServerMessage event.
        moEngine = Engine.NORROFEN_Engine
		'Add any initialization after the InitializeComponent() call
	End Sub

    Private Sub NORROFENEngineWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mnuAutoStart.Checked = getAutoStart()
    End Sub

    Private WithEvents moEngine As NORROFENEngine
    Public Sub moEngine_ServerMessage(ByVal sMessage As String) Handles moEngine.ServerMessage
        Try
            ' Task and remoting threads raise messages too; the text box is touched on its own thread.
            If InvokeRequired Then
                BeginInvoke(New NORROFENEngine.ServerMessageEventHandler(AddressOf moEngine_ServerMessage), sMessage)
                Return
            End If
            With Me.txtLog
                ' Putting each message first and then cutting at 5000 characters drops the oldest
                ' text. For example, a 4990-character log plus a 20-character message makes 5012
                ' characters, which are cut back to 5000.
                .Text = sMessage & vbCrLf & .Text
                If .Text.Length > 5000 Then
                    .Text = .Text.Substring(0, 5000)
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' The engine is closed before the reference is cleared, and the message loop ends only
        ' after that.
        moEngine.Close()
        moEngine = Nothing
        Application.ExitThread()
    End Sub

    Private Const EngineAutostartKey As String = "NORROFENEngine"
    Private Sub mnuAutoStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAutoStart.Click
        ' The menu check is set from the result rather than toggled, so it shows the registry's
        ' state even when the write fails.
        mnuAutoStart.Checked = setAutoStart(Not mnuAutoStart.Checked)
    End Sub
    Private Function setAutoStart(ByVal bAutostart As Boolean) As Boolean
        Try


            Dim regKey As Microsoft.Win32.RegistryKey
            Dim rootKey As Microsoft.Win32.RegistryKey

            rootKey = Registry.CurrentUser
            ' CreateSubKey opens the Run key for writing and creates it if it is absent.
            regKey = rootKey.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
            If bAutostart Then
                regKey.SetValue(EngineAutostartKey, Application.ExecutablePath)
            Else
                regKey.DeleteValue(EngineAutostartKey)
            End If
            regKey.Close()
            rootKey.Close()
        Catch ex As Exception
            bAutostart = Not bAutostart 'toggle the current value of bAutoStart so we display the current state correctly
        End Try
        Return bAutostart
    End Function

    Private Function getAutoStart() As Boolean
        Dim retValue As Boolean
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim rootKey As Microsoft.Win32.RegistryKey

        rootKey = Registry.CurrentUser
        regKey = rootKey.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")

        ' Autostart counts as on when any value with this name exists, whatever path it holds.
        retValue = (Not (regKey.GetValue(EngineAutostartKey) Is Nothing))


        regKey.Close()
        rootKey.Close()
        Return retValue
    End Function

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' Exiting from the menu takes the same shutdown path as the close button.
        cmdClose_Click(sender, Nothing)
    End Sub

    Private Sub mnuRunAsService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRunAsService.Click
        If MsgBox("This will restart the NORROFEN Engine as a Windows Service.  Actions and Triggers that interact with desktop software may stop working." & vbCrLf & "Are you sure you want to continue?", MsgBoxStyle.YesNo, "Run as service") = MsgBoxResult.Yes Then
            ' This executable is installed as the service assembly, and its ProjectInstaller class
            ' sets the service up.
            ServiceUtils.InstallService(Application.ExecutablePath, True)
        End If
    End Sub

    Private Sub cmdCloseWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCloseWindow.Click
        ' This only hides the window; the engine keeps running and its messages still reach the
        ' log.
        Me.Hide()
    End Sub

    Private Sub mnuConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConfig.Click
        Dim oFrm As New frmConfigureEngine
        oFrm.ShowDialog(Me)
    End Sub
End Class
