Imports System.Windows.Forms
Imports gfInterface
Imports gfInterface.gfComInterface
Imports NorrofenEngine

' The toolbox tests drive windows under X while the core tests' task threads pump messages (each
' trigger calls DoEvents); Mono's X11 driver once crashed with both at once, so the test classes
' run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The engine tests share port 59153 and the registry's engine user, so they run alone.
<CollectionDefinition("Engine", DisableParallelization:=True)>
Public Class EngineCollection
End Class

''' <summary>
''' Tests for the engine service, the bare engine, the engine's tray window and its configuration
''' form. All of them run in the test process. Each test sets up the users and registry values it
''' needs before it starts anything.
''' </summary>
<Collection("Engine")>
Public Class EngineTests

    ''' <summary>
    ''' Opens the protected OnStart and OnStop so a test can start and stop the service in its own
    ''' process without a service host. OnStart gets Nothing for its arguments.
    ''' </summary>
    Friend Class TestService
        Inherits NORROFENEngineService
        Public Sub StartService()
            OnStart(Nothing)
        End Sub
        Public Sub StopService()
            OnStop()
        End Sub
    End Class

    ''' <summary>
    ''' Event client handed to the engine. Every message reaches ReceiveMessage, but only one whose
    ''' text contains "tasks started OK" signals the test. It returns Nothing for every message.
    ''' </summary>
    Private Class MessageSink
        Inherits RemotingEventsClient
        ''' <summary>
        ''' Starts unset and is never reset, so once a matching message arrives, every later wait on
        ''' it passes at once.
        ''' </summary>
        Public Received As New Threading.ManualResetEvent(False)
        Public Overrides Function ReceiveMessage(ByVal message As String, ByVal guidID As Guid, ByVal eMessageCode As egfMessageCodes) As Object
            If message.Contains("tasks started OK") Then Received.Set()
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub Service_ServesRemoteClientOn59153_UntilStopped()
        ' Stores this user and password as the default user, which is the account the started
        ' service checks Connect calls against.
        Dim oUser As New gfUser("engine-user")
        oUser.SetPassword("password1")
        oUser.SetAsDefault()
        Dim oService As New TestService
        oService.StartService()
        Try
            ' Builds a .NET remoting proxy over HTTP for this host's name. The proxy does not
            ' reach the engine until its first method call.
            Dim oEngine As igfServerInterface = CType(Activator.GetObject(GetType(igfServerInterface), gfRemotingSettings.getClientToEngineConnectionString(Net.Dns.GetHostName(), eConnectionProtocols.http)), igfServerInterface)
            ' Both hashes come from the same getPasswordHash the user was stored with. The right
            ' password may give any status except Invalid_User, while the wrong one must give
            ' Invalid_User.
            Assert.NotEqual(eServerStatus.Invalid_User, oEngine.Connect("engine-user", security.getPasswordHash("engine-user", "password1")))
            Assert.Equal(eServerStatus.Invalid_User, oEngine.Connect("engine-user", security.getPasswordHash("engine-user", "password2")))
            Assert.Contains("<plugins", oEngine.GetPluginsXML(False))
            Assert.StartsWith("<norrofen", oEngine.GetWorkloadXML())

            Dim oSink As New MessageSink
            oSink.Name = "test client"
            ' The subscription is made before the stop and start, so the "tasks started OK"
            ' message raised by StartServer is sure to reach the sink; the test waits up to 10
            ' seconds for it.
            Assert.True(oEngine.SubscribeForEvents(CType(oSink, IClient), egfMessageCodes.Debug))
            Assert.True(oEngine.StopServer())
            Assert.True(oEngine.StartServer())
            Assert.True(oSink.Received.WaitOne(10000))
            ' GetStatus returns the enum's integer value as text, so the expected value is
            ' converted through CInt and then CStr.
            Assert.Equal(CStr(CInt(eServerStatus.Running)), oEngine.GetStatus())
            Assert.Equal(Registration.GetRegistrationCode(Registration.GetDefaultProductName()), oEngine.GetRegistrationNumber())
            ' The registration number itself must not be accepted as a release code.
            Assert.False(oEngine.SetReleaseCode(oEngine.GetRegistrationNumber()))
        Finally
            ' Runs even when an assertion fails, so the port and the engine user are freed for the
            ' next test in the collection.
            oService.StopService()
        End Try
        ' Binding the port again proves the stopped service let go of it; if the service still
        ' held it, Start would throw a SocketException and fail the test.
        Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Any, 59153)
        oPort.Start()
        oPort.Stop()
    End Sub

    ' The service logs that the engine started only where StartEngine came back without an error.
    <Fact>
    Public Sub Engine_PortInUse_StartFailsToItsCaller()
        ' Taking the port first makes the engine's own bind fail.
        Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Any, 59153)
        oPort.Start()
        Dim oError As Exception = Nothing
        ' The error is captured in the closure. If StartEngine returned normally, oError stays
        ' Nothing and IsAssignableFrom fails.
        Dim oThread As New Threading.Thread(Sub()
                                                Try
                                                    Call New NorrofenEngine.NORROFENEngine().StartEngine()
                                                Catch ex As Exception
                                                    oError = ex
                                                End Try
                                            End Sub)
        oThread.Start()
        oThread.Join()
        ' The port is freed before the assertion, so a failing assertion does not leave it held
        ' for later tests.
        oPort.Stop()
        Assert.IsAssignableFrom(Of System.Net.Sockets.SocketException)(oError)
    End Sub

    <Fact>
    Public Sub Window_ShowsMessagesNewestFirst_CutAt5000()
        Dim oWindow As New NORROFENEngineWindow
        ' Searches the nested controls by name; indexing the result throws if no control has that
        ' name.
        Dim txtLog As Control = oWindow.Controls.Find("txtLog", True)(0)
        ' A message raised on a task's thread is shown by the window's own thread.
        Dim iShownOn As Integer
        AddHandler txtLog.TextChanged, Sub() iShownOn = Threading.Thread.CurrentThread.ManagedThreadId
        ' Raises the message from a thread other than the window's. The handler above records
        ' which thread then changes the text.
        Dim oTask As New Threading.Thread(Sub() oWindow.moEngine_ServerMessage("first"))
        oTask.Start()
        oTask.Join()
        ' The marshalled update runs only when this thread pumps its queue, so the loop pumps for
        ' up to 10 seconds until text appears.
        Dim dEnd As Date = Now.AddSeconds(10)
        Do While txtLog.Text = "" AndAlso Now < dEnd
            Application.DoEvents()
        Loop
        Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, iShownOn)
        ' Called on the window's thread, so the text changes at once without pumping.
        oWindow.moEngine_ServerMessage("second")
        Assert.StartsWith("second" & vbCrLf & "first", txtLog.Text)
        ' A 6000-character message pushes the log past its cap, and the whole text is expected to
        ' be cut to 5000 characters.
        oWindow.moEngine_ServerMessage(New String("x"c, 6000))
        Assert.Equal(5000, txtLog.Text.Length)
        oWindow.Dispose()
    End Sub

    <Fact>
    Public Sub Window_LoadOnStartUp_SetsAndClearsRunValue()
        Dim oWindow As New NORROFENEngineWindow
        Const sRun As String = "Software\Microsoft\Windows\CurrentVersion\Run"
        ' The second item of the tray menu toggles the option. The first click writes the
        ' executable's path under the user's Run key, and the second click removes that value.
        oWindow.ContextMenu.MenuItems(1).PerformClick()
        ' CreateSubKey opens the key if it exists and creates it otherwise, so the read does not
        ' fail on a machine where the key is absent.
        Assert.Equal(Application.ExecutablePath, Microsoft.Win32.Registry.CurrentUser.CreateSubKey(sRun).GetValue("NORROFENEngine"))
        oWindow.ContextMenu.MenuItems(1).PerformClick()
        Assert.Null(Microsoft.Win32.Registry.CurrentUser.CreateSubKey(sRun).GetValue("NORROFENEngine"))
        oWindow.Dispose()
    End Sub

    <Fact>
    Public Sub Configure_SavesUserOnlyAfterItsChecks()
        ' Another account is made the default first, so "tester" cannot already be valid from an
        ' earlier test.
        Dim oOther As New gfUser("someone-else")
        oOther.SetPassword("password1")
        oOther.SetAsDefault()
        Dim oForm As New frmConfigureEngine
        ' The four rejected entries are an empty user, an empty password, the password "short",
        ' and a confirmation that differs. Each leaves the form's DialogResult at None.
        For Each asEntry As String() In New String()() {New String() {"", "password1", "password1"}, New String() {"tester", "", ""}, New String() {"tester", "short", "short"}, New String() {"tester", "password1", "password2"}}
            ClickOk(oForm, asEntry)
            Assert.Equal(DialogResult.None, oForm.DialogResult)
        Next
        ' None of the rejected entries stored "tester".
        Assert.False(New gfUser().IsUserValid("tester", security.getPasswordHash("tester", "password1")))
        ' Only the complete entry closes the form with OK and stores the user with that password.
        ClickOk(oForm, New String() {"tester", "password1", "password1"})
        Assert.Equal(DialogResult.OK, oForm.DialogResult)
        Assert.True(New gfUser().IsUserValid("tester", security.getPasswordHash("tester", "password1")))
        oForm.Dispose()
    End Sub

    ' A failed check shows a message box; the timer closes it from within the box's own loop.
    Private Shared Sub ClickOk(ByVal oForm As Form, ByVal asEntry As String())
        ' Fills the user, password and confirmation boxes from the three entries of asEntry, in
        ' that order.
        oForm.Controls.Find("txtUser", True)(0).Text = asEntry(0)
        oForm.Controls.Find("txtPassword", True)(0).Text = asEntry(1)
        oForm.Controls.Find("txtPasswordConfirm", True)(0).Text = asEntry(2)
        ' A Windows Forms timer ticks on the UI thread, so its Tick runs inside the message box's
        ' modal loop and can close the box.
        Dim oTimer As New Timer
        oTimer.Interval = 200
        AddHandler oTimer.Tick, Sub()
                                    ' Works from a copy of OpenForms because closing a form
                                    ' changes that collection during the loop. Every open form
                                    ' except oForm is closed.
                                    For Each oBox As Form In New ArrayList(Application.OpenForms)
                                        If oBox IsNot oForm Then oBox.Close()
                                    Next
                                End Sub
        oTimer.Start()
        ' PerformClick does nothing on a form that is not shown, and showing it would run its Load.
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm.Controls.Find("cmdOk", True)(0), New Object() {EventArgs.Empty})
        ' Disposing the timer stops it, so it cannot close forms that later steps open.
        oTimer.Dispose()
    End Sub

End Class
