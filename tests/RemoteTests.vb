Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports gfInterface
Imports gfUserInterface

' The designer of DesignerFixture with an engine served in this process on 59153 as the service
' serves it, reached as a remote server by the name localhost with the fixture's engine user.
<Collection("Engine")>
Public Class RemoteTests
    Implements IClassFixture(Of DesignerFixture)
    Implements IDisposable

    ''' <summary>
    ''' The fixture shared by every test of the class. xUnit builds a new instance of this class for
    ''' each test, so the other fields are new for each test.
    ''' </summary>
    Private ReadOnly F As DesignerFixture
    Private ReadOnly moEngine As New EngineTests.TestService
    ''' <summary>
    ''' The workload file this host's engine loads from the base directory. The tests read it to
    ''' check what the engine saved.
    ''' </summary>
    Private ReadOnly msWorkload As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Net.Dns.GetHostName() & "-workload.xml")
    ''' <summary>
    ''' The file that the workload's one task appends a line to on each run.
    ''' </summary>
    Private ReadOnly msRuns As String = Path.Combine(Path.GetTempPath(), "remote-test.txt")

    Public Sub New(ByVal oFixture As DesignerFixture)
        F = oFixture
        ' Gives every test the same workload: one trigger every second that appends to msRuns,
        ' with the engine not starting its tasks on its own. The runs file is deleted so a test
        ' can tell when the task has run.
        File.WriteAllText(msWorkload, "<norrofen auto_start=""False""><trigger name=""dummy_trigger""><param name=""schedule"">EVERY 1s</param><on_event name=""on_timer""><action name=""append_line""><param name=""file"">" & msRuns & "</param></action></on_event></trigger></norrofen>")
        File.Delete(msRuns)
        Serve()
    End Sub

    ' On a thread of its own, as a service host starts it: the engine names the thread it starts on.
    Private Sub Serve()
        ' The join holds the test until StartService has returned.
        Dim oThread As New Thread(AddressOf moEngine.StartService)
        oThread.Start()
        oThread.Join()
    End Sub

    ''' <summary>
    ''' Excludes any server that a test may have added under one of these names, including this
    ''' machine's name. It then stops the engine and deletes the workload file and every file whose
    ''' name begins with it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each sName As String In New String() {"localhost", "nosuchhost", "RemoteTestEmbedded", ui.LocalMachineName}
            ' Server lookups and commands run on the designer's GUI thread through OnGui.
            Dim oServer As uiServer = F.OnGui(Function() ui.ServerManager.GetServerByName(sName))
            If oServer IsNot Nothing Then Exclude(oServer)
        Next
        moEngine.StopService()
        For Each sFile As String In Directory.GetFiles(Path.GetDirectoryName(msWorkload), Path.GetFileName(msWorkload) & "*")
            File.Delete(sFile)
        Next
    End Sub

    ' Server > New Connection, filled in and confirmed as a user does.
    Private Function Connect(ByVal sName As String, Optional ByVal sPassword As String = "designer-pw", Optional ByVal sLevel As String = "Debug", Optional ByVal bEmbedded As Boolean = False) As uiServer
        ' The first action opens the New Connection dialog; the function gets that dialog, fills
        ' it in and clicks OK.
        F.Modal(Sub() ui.ServerManager.DoCommand(Nothing), Function(oDialog)
                                                              DesignerFixture.Find(oDialog, "txtServer").Text = sName
                                                              CType(DesignerFixture.Find(oDialog, "chkLocal"), CheckBox).Checked = bEmbedded
                                                              DesignerFixture.Find(oDialog, "cboProtocol").Text = "HTTP"
                                                              DesignerFixture.Find(oDialog, "txtUser").Text = "designer-test"
                                                              DesignerFixture.Find(oDialog, "txtPassword").Text = sPassword
                                                              DesignerFixture.Find(oDialog, "cboLoggingLevel").Text = sLevel
                                                              CType(DesignerFixture.Find(oDialog, "cmdOK"), Button).PerformClick()
                                                              Return ""
                                                          End Function)
        Dim oServer As uiServer = Nothing
        ' The wait ends once the server exists and its connection attempt has returned, which also
        ' happens for a refused or failed connection. Callers check IsConnectionValid themselves.
        Assert.True(DesignerFixture.WaitFor(Function()
                                                oServer = F.OnGui(Function() ui.ServerManager.GetServerByName(sName))
                                                Return oServer IsNot Nothing AndAlso oServer.ConnectionReturned
                                            End Function))
        Return oServer
    End Function

    ' A command of the server's context menu.
    Private Sub Command(ByVal oServer As uiServer, ByVal sItem As String)
        ' Builds a fresh context menu for the server and clicks the item whose trimmed text
        ' matches. First throws if no item matches.
        F.OnGui(Sub() Call New uiContextMenu(oServer, Nothing, oServer, Nothing, Nothing).MenuItems.Cast(Of MenuItem)().First(Function(m) m.Text.Trim() = sItem).PerformClick())
    End Sub

    Private Sub Exclude(ByVal oServer As uiServer)
        Command(oServer, "Exclude")
    End Sub

    ''' <summary>
    ''' Reads the guid of the first trigger in the server's XML and returns the task that holds that
    ''' element.
    ''' </summary>
    Private Function FirstTask(ByVal oServer As uiServer) As uiTask
        Dim oDoc As New Xml.XmlDocument
        oDoc.LoadXml(F.OnGui(Function() oServer.getXML()))
        Return F.OnGui(Function() ui.ServerManager.FindElementFromId(New Guid(oDoc.SelectSingleNode("norrofen/trigger/@guid").Value)).ParentTask)
    End Function

    ' Server > Properties, once its first look at the server has enabled OK.
    Private Function Properties(ByVal oServer As uiServer) As Form
        Dim oDialog As Form = Nothing
        ' Uses BeginInvoke because ShowProperties blocks in its modal loop; calling it directly
        ' would block the test thread as well.
        ui.mainForm.BeginInvoke(New Action(Sub() ui.ShowProperties(oServer)))
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function()
                                                                   ' Only a visible dialog whose OK button is already
                                                                   ' enabled counts.
                                                                   oDialog = Application.OpenForms.OfType(Of frmServerProperties)().FirstOrDefault(Function(o) o.Visible AndAlso DesignerFixture.Find(o, "cmdOK").Enabled)
                                                                   Return oDialog IsNot Nothing
                                                               End Function)))
        Return oDialog
    End Function

    ' Reads a message box and closes it. Mono lets go of the box's owner only when the box is
    ' finalized, which after the owner's end fails and fails the run; it is let go of here.
    Private Function Answer(ByVal oBox As Form) As String
        ' Takes the box's text before it is closed.
        Dim sText As String = DesignerFixture.AllText(oBox)
        oBox.Owner = Nothing
        oBox.Close()
        Return sText
    End Function

    Private Function Log(ByVal sPart As String) As String()
        ' Collects the text of each entry in the designer's info list that contains sPart.
        Return F.OnGui(Function() CType(DesignerFixture.Find(ui.mainForm, "lstInfo"), ListBox).Items.Cast(Of LogItem)().Select(Function(l) l.Text).Where(Function(s) s.Contains(sPart)).ToArray())
    End Function

    <Fact>
    Public Sub NewConnection_RemoteServer_ShowsItsWorkloadAndTools_LogsOnlyItsLevel()
        ' Connects with the level action_completion; the test expects this to hide the timer
        ' "Started" lines while the "Finished" lines show.
        Dim oServer As uiServer = Connect("localhost", sLevel:="action_completion")
        Assert.True(oServer.IsConnectionValid, oServer.ConnectionStatus)
        Assert.False(oServer.Local)
        ' The one trigger of the workload shows as one task.
        Assert.Equal(1, oServer.TaskCount)
        Assert.Contains("dummy_trigger", F.OnGui(Function() oServer.getXML()))
        ' The remote engine's tool list must include the "append_line" action the workload uses.
        Assert.NotNull(oServer.PlugIns.GetPlugIn("append_line"))
        Command(oServer, "Start")
        ' Waits for more than one "Finished" line, so at least two runs were logged before the
        ' "Started" lines are checked to be absent.
        Assert.True(DesignerFixture.WaitFor(Function() Log("localhost Task 1: Dummy Trigger Task Timer Finished").Length > 1))
        Assert.Empty(Log("localhost Task 1: Dummy Trigger Task Timer Started"))
    End Sub

    <Fact>
    Public Sub NewConnection_WrongPassword_IsRefused()
        Dim oServer As uiServer = Connect("localhost", "not-the-password")
        Assert.False(oServer.IsConnectionValid)
        ' The wrong password is reported as Invalid User, not as a time-out.
        Assert.NotEmpty(Log("localhost Couldn't connect because Invalid User"))
        Assert.Empty(Log("Timed-out connecting to localhost"))
    End Sub

    <Fact>
    Public Sub NewConnection_Embedded_RunsTheEngineInTheDesigner()
        ' The engine runs inside the designer's process, so the server counts as local and holds
        ' none of the test workload's tasks.
        Dim oServer As uiServer = Connect("RemoteTestEmbedded", bEmbedded:=True)
        Assert.True(oServer.Local)
        Assert.True(oServer.IsConnectionValid)
        Assert.Equal(0, oServer.TaskCount)
    End Sub

    <Fact>
    Public Sub RemoteServer_Commands_AndTheConnectionKeptForTheNextStart()
        Dim oServer As uiServer = Connect("localhost")
        Command(oServer, "Start")
        Assert.True(oServer.IsRunning)
        ' The runs file appears only once the started task has run.
        Assert.True(DesignerFixture.WaitFor(Function() File.Exists(msRuns)))
        Command(oServer, "Stop")
        Assert.Equal("Stopped", F.OnGui(Function() oServer.Status))
        ' Counts the task's log lines before the restart, so only lines logged after it can pass
        ' the wait below.
        Dim iLines As Integer = Log("localhost Task 1").Length
        Command(oServer, "Restart")
        Assert.Equal("Running", F.OnGui(Function() oServer.Status))
        ' The restarted tasks' messages are still tied to the drawing.
        Assert.True(DesignerFixture.WaitFor(Function() Log("localhost Task 1").Length > iLines + 4))

        ' Removes the task in the designer only; "Revert Tasks" reloads the engine's copy, which
        ' still has the task.
        Dim oTask As uiTask = FirstTask(oServer)
        F.OnGui(Sub() oServer.RemoveTask(oTask))
        Command(oServer, "Revert Tasks")
        Assert.Equal(1, oServer.TaskCount)
        ' Removes it again, then "Save Tasks" writes the empty task list to the engine, whose
        ' workload file loses its trigger.
        oTask = FirstTask(oServer)
        F.OnGui(Sub() oServer.RemoveTask(oTask))
        Command(oServer, "Save Tasks")
        Assert.Equal(0, oServer.TaskCount)
        Assert.DoesNotContain("<trigger", File.ReadAllText(msWorkload))

        ' Disconnect and Reconnect act on the same server object, which must become valid again.
        Command(oServer, "Disconnect")
        Assert.True(DesignerFixture.WaitFor(Function() oServer.ConnectionStatus = "disconnected"))
        Command(oServer, "Reconnect")
        Assert.True(DesignerFixture.WaitFor(Function() oServer.IsConnectionValid))

        Dim oSaved As New Xml.XmlDocument
        oSaved.Load(F.Config)
        ' The designer's configuration file keeps the connection with its name, its remote flag
        ' and its user.
        Dim oNode As Xml.XmlNode = oSaved.SelectSingleNode("/norrofen/server[@name='localhost' and @local='False' and @user='designer-test']")
        Assert.NotNull(oNode)
        ' Exclude removes the server from the manager, its document from the docking panel and its
        ' node from the configuration file.
        Exclude(oServer)
        Assert.Null(F.OnGui(Function() ui.ServerManager.GetServerByName("localhost")))
        Assert.False(F.OnGui(Function() DesignerFixture.Docking(ui.mainForm, "dckPanel").Documents.OfType(Of frmDocServer)().Any(Function(d) d.Text = "localhost")))
        Assert.DoesNotContain("localhost", File.ReadAllText(F.Config))
        ' At the next start the saved node connects again.
        oServer = F.OnGui(Function() New uiServer(ui.ServerManager, DesignerFixture.Docking(ui.mainForm, "dckPanel"), oNode))
        F.OnGui(Function() oServer.Connect())
        Assert.True(DesignerFixture.WaitFor(Function() oServer.IsConnectionValid))
        ' Closes the document that the rebuilt server opened, because Dispose excludes servers by
        ' name through the manager.
        F.OnGui(Sub() DesignerFixture.Docking(ui.mainForm, "dckPanel").Documents.OfType(Of frmDocServer)().First(Function(d) d.Text = "localhost").Close())
    End Sub

    <Fact>
    Public Sub ServerProperties_AutoStart_Level_User_Registration()
        Dim oServer As uiServer = Connect("localhost")
        ' Kept so the test can check that OK with no new password leaves the hash unchanged.
        Dim sHash As String = oServer.PasswordHash
        Dim oDialog As Form = Properties(oServer)
        ' Under the trial the server is not registered: its status alone, and the registration shown.
        Assert.Equal("Stopped", F.OnGui(Function() DesignerFixture.Find(oDialog, "txtStatus").Text))
        Assert.True(F.OnGui(Function() DesignerFixture.Find(oDialog, "txtReleaseCode").Visible))
        F.OnGui(Sub()
                    ' Turns on auto start, sets the level to gfWarning and confirms the dialog.
                    CType(DesignerFixture.Find(oDialog, "chkAutoStart"), CheckBox).Checked = True
                    DesignerFixture.Find(oDialog, "cboLoggingLevel").Text = "gfWarning"
                    CType(DesignerFixture.Find(oDialog, "cmdOK"), Button).PerformClick()
                End Sub)
        ' Auto start is saved in the engine's workload file, and the level is saved in the
        ' designer's configuration file.
        Assert.Contains("auto_start=""True""", File.ReadAllText(msWorkload))
        Assert.Equal(egfMessageCodes.gfWarning, oServer.LoggingLevel)
        Assert.Equal(sHash, oServer.PasswordHash)
        Assert.Contains("gfWarning", File.ReadAllText(F.Config))
        ' The dialog has closed once it is no longer modal, and only then is it opened again.
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() Not oDialog.Modal)))

        oDialog = Properties(oServer)
        ' The level list offers 11 entries.
        Assert.Equal(11, F.OnGui(Function() CType(DesignerFixture.Find(oDialog, "cboLoggingLevel"), ComboBox).Items.Count))
        Dim oLink As LinkLabel = F.OnGui(Function() CType(DesignerFixture.Find(oDialog, "lnkSendEmail"), LinkLabel))
        ' Clicking the link raises a message box, which Answer closes. The text handed on by the
        ' link must hold the registration code between "#" signs.
        F.Modal(Sub() DesignerFixture.Raise(oLink, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(oLink.Links(0))), AddressOf Answer)
        Assert.True(DesignerFixture.WaitFor(Function() File.Exists(F.Opened) AndAlso File.ReadAllText(F.Opened).Contains("#" & Registration.GetRegistrationCode(Nothing) & "#")))
        ' A new user and password plus a release code that the test expects to be refused.
        F.OnGui(Sub()
                    DesignerFixture.Find(oDialog, "txtUser").Text = "someone-else"
                    DesignerFixture.Find(oDialog, "txtPassword").Text = "other-pw"
                    DesignerFixture.Find(oDialog, "txtReleaseCode").Text = "#" & Registration.GetRegistrationCode(Nothing) & "#"
                End Sub)
        ' The refused code shows a box, but the new credentials are still applied, as the wait on
        ' the hash below checks.
        Assert.Contains("could not be registered", F.Modal(Sub() CType(DesignerFixture.Find(oDialog, "cmdOK"), Button).PerformClick(), AddressOf Answer))
        Assert.True(DesignerFixture.WaitFor(Function() oServer.PasswordHash = security.getPasswordHash("someone-else", "other-pw")))
    End Sub

    <Fact>
    Public Sub ServerProperties_ExpiredTrial_IsNotShownRegistered()
        ' Saves the real first-use value, then moves first use back 40 days so the trial has
        ' expired. The Finally block restores the old value, or deletes it if there was none.
        Dim oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\NORROFEN\Registration\" & Registration.GetDefaultProductName())
        Dim sFirstUse As Object = oKey.GetValue("first_use")
        oKey.SetValue("first_use", CStr(Now.AddDays(-40).Ticks))
        Try
            Dim oServer As uiServer = Connect("localhost")
            Command(oServer, "Start")
            ' The engine refuses to start: the designer says so, for a restart too.
            Command(oServer, "Restart")
            ' Both the start and the restart must each be reported as failing.
            Assert.True(DesignerFixture.WaitFor(Function() Log("Could not start server").Length > 0 AndAlso Log("Could not restart server").Length > 0))
            Dim oDialog As Form = Properties(oServer)
            Assert.Equal("Unregistered", F.OnGui(Function() DesignerFixture.Find(oDialog, "txtStatus").Text))
            Assert.True(F.OnGui(Function() DesignerFixture.Find(oDialog, "txtReleaseCode").Visible))
            F.OnGui(Sub() CType(DesignerFixture.Find(oDialog, "cmdCancel"), Button).PerformClick())
        Finally
            oKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\NORROFEN\Registration\" & Registration.GetDefaultProductName())
            If sFirstUse Is Nothing Then oKey.DeleteValue("first_use") Else oKey.SetValue("first_use", sFirstUse)
        End Try
    End Sub

    <Fact>
    Public Sub EngineNotRunning_ConnectingToThisMachineOffersToStartIt()
        Assert.False(F.OnGui(Function() ui.IsEngineRunning()))
        ' Connecting to this machine's own name shows the "not running" box, which Answer reads
        ' and closes.
        Assert.Contains("not running on this machine", F.Modal(Sub() ui.ServerManager.ConnectServer(ui.LocalMachineName, egfMessageCodes.Debug, gfComInterface.eConnectionProtocols.http, False, "designer-test", "designer-pw"), AddressOf Answer))
        ' Stops the in-process engine so the engine that the designer starts can take the port.
        moEngine.StopService()
        Assert.True(F.OnGui(Function() ui.StartEngine()))
        Try
            Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() ui.IsEngineRunning())))
        Finally
            ' The engine it started: a child of this process.
            For Each oProcess As Process In Process.GetProcesses().Where(Function(p) p.ProcessName.StartsWith("mono") AndAlso File.ReadAllText("/proc/" & p.Id & "/stat").Split(" "c)(3) = CStr(Process.GetCurrentProcess().Id))
                oProcess.Kill()
                oProcess.WaitForExit()
            Next
            ' Serves again so that Dispose and the later tests find an engine running.
            Serve()
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionThatCannotBeMade_IsReportedAndMarked_TheOthersGoOn()
        Dim oGood As uiServer = Connect("localhost")
        ' The unknown host fails to connect, is marked "could_not_connect" and is logged, while
        ' the good connection stays valid.
        Dim oBad As uiServer = Connect("nosuchhost")
        Assert.False(oBad.IsConnectionValid)
        Assert.StartsWith("could_not_connect", oBad.ConnectionStatus)
        Assert.NotEmpty(Log("nosuchhost Couldn't connect to server"))
        Assert.True(oGood.IsConnectionValid)
        ' The status bar's first panel reports that some servers could not be connected.
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() CType(DesignerFixture.Find(ui.mainForm, "StatusBar"), StatusBar).Panels(0).Text).Contains("some couldn't be connected")))
    End Sub

    <Fact>
    Public Sub ErrorDialog_SendReport_MailsTheReport_OrSaysWhereItIs()
        ' A mail server on loopback port 25 that takes one message on a background thread.
        Dim oSmtp As New TcpListener(Net.IPAddress.Loopback, 25)
        Dim sMail As String = Nothing
        oSmtp.Start()
        Dim oMailer As New Thread(Sub() sMail = Smtp(oSmtp)) With {.IsBackground = True}
        oMailer.Start()
        ' The first report is mailed. Stopping the listener makes the second send fail, so that
        ' report is saved to the default report file instead.
        Assert.Contains("sent via e-mail", SendReport())
        oSmtp.Stop()
        Assert.True(oMailer.Join(10000))
        ' The recipient, the attachment name and the body are checked in the mail text the server
        ' recorded.
        Assert.Contains("RCPT TO: <" & ui.helpdesk_email & ">", sMail)
        Assert.Contains("filename=""error_report.txt""", sMail)
        Assert.Contains("Please find attached details of the error.", sMail)
        Assert.Contains("saved to " & ExtendedErrorHandler.DefaultReportFile, SendReport())
    End Sub

    Private Function SendReport() As String
        Dim oDialog As Form = Nothing
        ' The error dialog is only captured here; its handler returns "" without closing it.
        F.Modal(Sub() ui.PresentError(New ApplicationException("remote test failure")), Function(o)
                                                                                           oDialog = o
                                                                                           Return ""
                                                                                       End Function)
        ' Clicks Send Report and returns the text of the box that follows.
        Return F.Modal(Sub() CType(DesignerFixture.Find(oDialog, "cmdSendReport"), Button).PerformClick(), AddressOf Answer)
    End Function

    ' A mail server that takes one message and gives back what it was told.
    Private Shared Function Smtp(ByVal oListener As TcpListener) As String
        ' Records every line the client sends, each ending with a line feed.
        Dim sTold As String = ""
        Using oClient As TcpClient = oListener.AcceptTcpClient()
            Dim oIn As New StreamReader(oClient.GetStream())
            ' AutoFlush sends each reply at once, and the CRLF line ends are what SMTP expects.
            Dim oOut As New StreamWriter(oClient.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            oOut.WriteLine("220 test")
            Dim sLine As String = oIn.ReadLine()
            ' Ends on QUIT or when the client closes the connection.
            While sLine IsNot Nothing AndAlso sLine <> "QUIT"
                sTold &= sLine & vbLf
                ' After DATA, the reply 354 is sent and lines are read up to the lone "." that
                ' ends the message, so the message text is recorded too.
                If sLine = "DATA" Then
                    oOut.WriteLine("354 go on")
                    While sLine <> "."
                        sLine = oIn.ReadLine()
                        sTold &= sLine & vbLf
                    End While
                End If
                ' Every command gets "250 ok", and so does the end of the message.
                oOut.WriteLine("250 ok")
                sLine = oIn.ReadLine()
            End While
            oOut.WriteLine("221 bye")
        End Using
        Return sTold
    End Function

End Class
