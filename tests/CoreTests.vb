Imports gfCore
Imports gfInterface

' Workloads run through gfTaskManager as the engine runs them, with the plug-ins of bin/plugins/.
' One class, so that these tests (which share gfSharedResourceManager) run one after another.
Public Class CoreTests
    Implements IDisposable

    ''' <summary>
    ''' The folder the test assembly runs from; Run writes the workload here under the server's
    ''' name, and Dispose deletes every file starting with that name, the backups an update leaves
    ''' included.
    ''' </summary>
    Private ReadOnly msBin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' A new GUID in its 32-hex-digit "N" form; xunit makes an instance for each test, so every
    ''' test gets its own workload and output file names and cannot read another test's leftovers as
    ''' its own.
    ''' </summary>
    Private ReadOnly msServer As String = "test-" & Guid.NewGuid().ToString("N")
    Private ReadOnly msOut As String = Path.Combine(Path.GetTempPath(), msServer & ".txt")
    Private moTM As gfTaskManager

    ''' <summary>
    ''' Builds one task as XML: a dummy_trigger with the given schedule whose on_timer handler holds
    ''' a single append_line action writing sText to sFile. sMore lands inside that action after its
    ''' params, which is where ActionError_RunsTheOnErrorHandler puts its on_error handler. The
    ''' values are inserted as they are, so each must already be valid XML text.
    ''' </summary>
    Private Function Task(ByVal sSchedule As String, ByVal sFile As String, ByVal sText As String, Optional ByVal sMore As String = "") As String
        Return String.Format("<trigger name=""dummy_trigger""><param name=""schedule"">{0}</param><on_event name=""on_timer""><action name=""append_line""><param name=""file"">{1}</param><param name=""text"">{2}</param>{3}</action></on_event></trigger>", sSchedule, sFile, sText, sMore)
    End Function

    ''' <summary>
    ''' Writes the tasks under a norrofen root as "&lt;server&gt;-workload.xml", the name
    ''' Start(msServer) reads, then starts the server. A client is subscribed before StartServer so
    ''' it also gets the messages sent while the tasks start, which the subscriber test checks for
    ''' Server_started_message.
    ''' </summary>
    Private Sub Run(ByVal sTasks As String, Optional ByVal oClient As gfComInterface.IClient = Nothing)
        File.WriteAllText(Path.Combine(msBin, msServer & "-workload.xml"), "<norrofen>" & sTasks & "</norrofen>")
        moTM = New gfTaskManager
        moTM.Start(msServer)
        If oClient IsNot Nothing Then Assert.True(moTM.SubscribeForEvents(oClient, egfMessageCodes.action_completion))
        Assert.True(moTM.StartServer())
    End Sub

    ''' <summary>
    ''' Polls every 100 ms for up to 15 seconds until the output file holds at least iCount lines,
    ''' then returns all its lines. On timeout it returns whatever is there, so callers check count
    ''' or content themselves; if the file was never written, the last ReadAllLines throws
    ''' FileNotFoundException.
    ''' </summary>
    Private Function WaitForLines(ByVal iCount As Integer) As String()
        Dim dEnd As Date = Now.AddSeconds(15)
        Do While (Not File.Exists(msOut) OrElse File.ReadAllLines(msOut).Length < iCount) AndAlso Now < dEnd
            Threading.Thread.Sleep(100)
        Loop
        Return File.ReadAllLines(msOut)
    End Function

    ''' <summary>
    ''' Stops the server before deleting, so no task is still appending to the output file;
    ''' File.Delete does not throw for a missing file, so a test that wrote nothing still cleans up.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If moTM IsNot Nothing Then moTM.StopServer()
        For Each sFile As String In Directory.GetFiles(msBin, msServer & "-workload.xml*")
            File.Delete(sFile)
        Next
        File.Delete(msOut)
    End Sub

    <Fact>
    Public Sub Workload_RunsOnSchedule_WithTheTriggersValue()
        ' {run_time} is a value of the trigger, substituted into the action's text on each run;
        ' every line must carry a timestamp shaped yyyy-MM-dd HH:mm:ss.
        Run(Task("EVERY 1s", msOut, "run at {run_time}"))
        Dim asLines() As String = WaitForLines(2)
        Assert.True(asLines.Length >= 2)
        For Each sLine As String In asLines
            Assert.Matches("^run at \d{4}-\d\d-\d\d \d\d:\d\d:\d\d$", sLine)
        Next
    End Sub

    <Fact>
    Public Sub StopServer_StopsASleepingTaskWithinSeconds()
        ' A month away: the trigger waits for it though that is more milliseconds than an Integer holds.
        Run(Task("EVERY 1m", msOut, "run").Replace("</trigger>", "<on_event name=""on_stop""><action name=""append_line""><param name=""file"">" & msOut & "</param><param name=""text"">stopped</param></action></on_event></trigger>"))
        ' The first "run" line comes as the tasks start; after it the trigger sleeps until its
        ' next time, so the stop below must interrupt that wait rather than wait it out.
        WaitForLines(1)
        Dim oWatch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Assert.True(moTM.StopServer())
        Assert.InRange(oWatch.Elapsed.TotalSeconds, 0, 5)
        Assert.Equal(eServerStatus.Stopped, moTM.GetStatus())
        ' Exactly two lines: the one run, then the on_stop handler's line, which is already
        ' written when StopServer returns.
        Assert.Equal({"run", "stopped"}, File.ReadAllLines(msOut))
        ' A stop asked for as the tasks start is not lost either.
        Assert.True(moTM.StartServer())
        oWatch = Diagnostics.Stopwatch.StartNew()
        Assert.True(moTM.StopServer())
        Assert.InRange(oWatch.Elapsed.TotalSeconds, 0, 5)
    End Sub

    ' AT with no day that it knows has no run due either, once the first start has run it.
    <Theory>
    <InlineData("STARTUP")>
    <InlineData("AT 09:00 thu")>
    Public Sub Startup_RunsOnceWhenTheTasksStart(ByVal sSchedule As String)
        Run(Task(sSchedule, msOut, "once"))
        WaitForLines(1)
        ' Two more seconds with still one line shows that the first start's run is not followed by
        ' another.
        Threading.Thread.Sleep(2000)
        Assert.Equal({"once"}, File.ReadAllLines(msOut))
    End Sub

    <Fact>
    Public Sub UpdateWorkloadXML_WhileRunning_BacksUpSavesAndRestarts()
        Run(Task("EVERY 1h", msOut, "first"))
        WaitForLines(1)
        ' Updating while running saves the new XML, keeps one backup of the old, and restarts, so
        ' the new task writes "second" at once as it starts.
        Assert.True(moTM.UpdateWorkloadXML("<norrofen>" & Task("EVERY 1h", msOut, "second") & "</norrofen>"))
        Assert.Equal(eServerStatus.Running, moTM.GetStatus())
        Assert.Single(Directory.GetFiles(msBin, msServer & "-workload.xml.backup*"))
        Assert.Contains(">second<", File.ReadAllText(Path.Combine(msBin, msServer & "-workload.xml")))
        ' Exactly first then second: the old task is gone after the restart and the new one has
        ' run just once.
        Assert.Equal({"first", "second"}, WaitForLines(2))
        ' XML that cannot be read leaves the server running with its workload.
        Assert.ThrowsAny(Of XmlException)(Function() moTM.UpdateWorkloadXML("<norrofen>"))
        Assert.Equal(eServerStatus.Running, moTM.GetStatus())
        Assert.Contains(">second<", moTM.GetWorkloadXML())
    End Sub

    <Fact>
    Public Sub StartServer_ATaskThatCannotBeMade_LeavesTheServerStopped()
        ' The second trigger names no plug-in; the workload is written without Run because
        ' StartServer is expected to fail here.
        File.WriteAllText(Path.Combine(msBin, msServer & "-workload.xml"), "<norrofen>" & Task("EVERY 1h", msOut, "run") & "<trigger name=""no_such_trigger""/></norrofen>")
        moTM = New gfTaskManager
        moTM.Start(msServer)
        ' One task that cannot be made makes StartServer return False and leaves the status
        ' Stopped, though the first task is valid.
        Assert.False(moTM.StartServer())
        Assert.Equal(eServerStatus.Stopped, moTM.GetStatus())
    End Sub

    ''' <summary>
    ''' Records every message it is sent; Gate lets a test hold a delivery inside ReceiveMessage,
    ''' and Busy and MostBusy show whether two deliveries were ever in progress at once.
    ''' </summary>
    Private Class TestClient
        Implements gfComInterface.IClient
        Public Codes As New ArrayList
        Public Messages As New ArrayList
        Public Gate As New Threading.ManualResetEvent(True)
        Public Busy, MostBusy As Integer
        Public ReadOnly Property Name() As String Implements gfComInterface.IClient.Name
            Get
                Return "test client"
            End Get
        End Property
        Public Function ReceiveMessage(ByVal message As String, ByVal guidID As Guid, ByVal eMessageCode As egfMessageCodes) As Object Implements gfComInterface.IClient.ReceiveMessage
            ' Interlocked.Increment returns the new count, so MostBusy reaches 2 if a second
            ' delivery enters while one waits at the gate.
            MostBusy = Math.Max(MostBusy, Threading.Interlocked.Increment(Busy))
            Gate.WaitOne()
            SyncLock Codes
                Codes.Add(eMessageCode)
                Messages.Add(message)
            End SyncLock
            Threading.Interlocked.Decrement(Busy)
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub Subscriber_ReceivesMessagesAtOrAboveItsLevelOnly()
        Dim oClient As New TestClient
        Run(Task("EVERY 1h", msOut, "run"), oClient)
        WaitForLines(1)
        Threading.Thread.Sleep(1000)
        Dim aCodes As ArrayList = oClient.Codes
        Assert.Contains(egfMessageCodes.action_completion, aCodes.ToArray())
        Assert.All(aCodes.ToArray(), Sub(o) Assert.True(CType(o, egfMessageCodes) >= egfMessageCodes.action_completion))
        Assert.DoesNotContain(egfMessageCodes.Information, aCodes.ToArray())
        ' The designer follows the engine's state by these, at any level.
        Assert.Contains(egfMessageCodes.Server_started_message, aCodes.ToArray())
    End Sub

    <Fact>
    Public Sub Subscribers_GetTheirMessagesInOrder_OneAtATime_UntilDisconnected()
        ' Three clients subscribe at Debug with no server started; Raise_Message is called on the
        ' manager directly.
        Dim aoClients() As TestClient = {New TestClient, New TestClient, New TestClient}
        moTM = New gfTaskManager
        For Each oClient As TestClient In aoClients
            Assert.True(moTM.SubscribeForEvents(oClient, egfMessageCodes.Debug))
        Next
        ' Client 0 will block inside its first delivery until the gate is set again.
        aoClients(0).Gate.Reset()
        For i As Integer = 1 To 5
            moTM.Raise_Message("m" & i, egfMessageCodes.Information)
        Next
        Threading.Thread.Sleep(500)
        aoClients(0).Gate.Set()
        ' Client 2 is disconnected before "after" is raised; its sixth message is the removal
        ' notice instead.
        Assert.True(moTM.Disconnect(aoClients(2)))
        moTM.Raise_Message("after", egfMessageCodes.Information)
        ' Each client must reach six messages: the five, then "after" for clients 0 and 1 and
        ' "Engine Watcher removed." for client 2.
        Assert.True(DesignerFixture.WaitFor(Function() aoClients(0).Messages.Count = 6 AndAlso aoClients(1).Messages.Count = 6 AndAlso aoClients(2).Messages.Count = 6))
        Assert.Equal(New Object() {"m1", "m2", "m3", "m4", "m5", "after"}, aoClients(0).Messages.ToArray())
        ' 1 means client 0 never had two deliveries in progress, even with five messages waiting
        ' behind the gate.
        Assert.Equal(1, aoClients(0).MostBusy)
        Assert.Equal("Engine Watcher removed.", aoClients(2).Messages(5))
    End Sub

    <Fact>
    Public Sub ActionError_RunsTheOnErrorHandler()
        ' The folder does not exist, so the append fails and the on_error handler nested in the
        ' action runs.
        Dim sBadFile As String = Path.Combine(msBin, "no-such-folder", "x.txt")
        Run(Task("EVERY 1h", sBadFile, "run", "<on_event name=""on_error""><action name=""append_line""><param name=""file"">" & msOut & "</param><param name=""text"">could not write</param></action></on_event>"))
        Assert.Equal({"could not write"}, WaitForLines(1))
    End Sub

    <Fact>
    Public Sub PluginManager_DescribesThePlugins()
        Dim oDoc As New XmlDocument
        ' GetXML(True) describes the plug-ins as XML; the checks read the trigger's group,
        ' description, image, schedule param, events and run_time value, then the action's params.
        oDoc.LoadXml(New gfPluginManager().GetXML(True))
        Dim oTrigger As XmlNode = oDoc.SelectSingleNode("/plugins/trigger[@name='dummy_trigger']")
        Assert.Equal("Basic", oTrigger.Attributes("group").Value)
        Assert.NotEmpty(oTrigger.Attributes("description").Value)
        Assert.NotNull(Utils.ConvertBase64ToImage(oTrigger.SelectSingleNode("image").InnerText))
        Assert.NotNull(oTrigger.SelectSingleNode("param[@name='schedule' and @type='System.String' and @optional='True' and @default='EVERY 10s' and @handler='client-when']"))
        Assert.NotNull(oTrigger.SelectSingleNode("event[@name='on_timer']"))
        Assert.NotNull(oTrigger.SelectSingleNode("event[@name='on_error' and @allow_multiple='True']"))
        Assert.NotNull(oTrigger.SelectSingleNode("Value[@name='run_time' and @description]"))
        Dim oAction As XmlNode = oDoc.SelectSingleNode("/plugins/action[@name='append_line' and @group='Basic' and @pack='BasicPluginsPack']")
        Assert.NotNull(oAction.SelectSingleNode("param[@name='file' and @optional='False']"))
        Assert.NotNull(oAction.SelectSingleNode("param[@name='text' and @optional='True' and @description]"))
        Assert.NotEmpty(oAction.SelectSingleNode("image").InnerText)
    End Sub

    <Fact>
    Public Sub PluginManager_TestsOneTool()
        Dim sPack As String = Path.Combine(msBin, "plugins", "BasicPluginsPack.dll")
        Dim bIsTrigger As Boolean
        ' Loads one type from the pack by full name; bIsTrigger is passed ByRef and set by the
        ' constructor.
        Dim oManager As New gfPluginManager(sPack, "BasicPluginsPack.dummy_trigger", bIsTrigger)
        Assert.True(bIsTrigger)
        Assert.IsAssignableFrom(Of gfTrigger)(oManager.CreateTool("dummy_trigger"))
        ' A manager loaded for the trigger makes only that tool through CreateTool; asking it for
        ' the action gives Nothing.
        Assert.Null(oManager.CreateTool("append_line"))
        oManager = New gfPluginManager(sPack, "BasicPluginsPack.append_line", bIsTrigger)
        Assert.False(bIsTrigger)
        Assert.NotNull(oManager.CreateAction("append_line"))
        ' Loaded for the action, CreateAction and CreateTrigger still make both tools.
        Assert.NotNull(oManager.CreateTrigger("dummy_trigger"))
    End Sub

    <Fact>
    Public Sub GetPathFromNode_OfAnAttributeSelectsIt()
        Dim oDoc As New XmlDocument
        ' The second b carries a plain attribute and one in namespace urn:p, so each path must
        ' tell the two b elements apart and use the namespace prefix the manager below maps.
        oDoc.LoadXml("<a xmlns:p=""urn:p""><b/><b x=""1"" p:y=""2""/></a>")
        Dim oNames As New XmlNamespaceManager(oDoc.NameTable)
        oNames.AddNamespace("p", "urn:p")
        For Each oAttribute As XmlAttribute In oDoc.DocumentElement.LastChild.Attributes
            Assert.Same(oAttribute, oDoc.SelectSingleNode(gfHelper.GetPathFromNode(oAttribute), oNames))
        Next
    End Sub

    ''' <summary>
    ''' An action defined in the test assembly: each Execute records its text in Texts and sets
    ''' LineCount to the number of texts so far; Texts is Shared, so the test reads what every
    ''' instance was given.
    ''' </summary>
    Public Class count_line
        Inherits gfAction
        Public LineCount As New gfValueClass("LineCount")
        Public Shared Texts As New ArrayList
        Public Function Execute(Optional ByVal text As String = "") As eReturnCode
            Texts.Add(text)
            ' After the first action LineCount is 1, so the second action's "after {LineCount}"
            ' reaches Execute as "after 1".
            Raise_SetValue(LineCount, Texts.Count)
            Return eReturnCode.Return_KeepProcessing
        End Function
    End Class

    <Fact>
    Public Sub Value_NamedWithCapitals_IsSubstituted()
        Dim bIsTrigger As Boolean
        Dim oManager As New gfPluginManager(GetType(count_line).Assembly.Location, GetType(count_line).FullName, bIsTrigger)
        Dim oDoc As New XmlDocument
        oDoc.LoadXml("<trigger name=""dummy_trigger""><param name=""schedule"">EVERY 1h</param><on_event name=""on_timer""><action name=""count_line""><param name=""text"">first</param></action><action name=""count_line""><param name=""text"">after {LineCount}</param></action></on_event></trigger>")
        Dim oTrigger As gfTrigger = oManager.CreateTrigger("dummy_trigger")
        ' The trigger runs on its own with a fresh task manager, with no server and no workload
        ' file.
        oTrigger.Initialise(oDoc.DocumentElement, Now, oManager, New gfTaskManager)
        oTrigger.StartThread()
        DesignerFixture.WaitFor(Function() count_line.Texts.Count >= 2)
        oTrigger.RequestStop()
        Assert.Equal(New Object() {"first", "after 1"}, count_line.Texts.ToArray())
    End Sub

    ''' <summary>
    ''' A shared application without a real one: CreateNewApplication returns a plain object and
    ''' counts its calls in Shared Created, the checks always succeed and watching does nothing.
    ''' </summary>
    Private Class TestExternalApp
        Inherits gfExternalApp
        Public Shared Created As Integer
        Protected Overrides Function CreateNewApplication() As Object
            Created += 1
            Return New Object
        End Function
        Protected Overrides Function ClearUnmanagedInstances() As Boolean
            Return True
        End Function
        Protected Overrides Function CheckExistingInstances() As Boolean
            Return True
        End Function
        Public Overrides Sub WatchApplication()
        End Sub
    End Class

    <Fact>
    Public Sub SharedResource_OneApplicationTakenInTurn()
        ' Created is Shared and other tests also create applications, so the count is taken
        ' relative to this point.
        Dim iCreated As Integer = TestExternalApp.Created
        Dim oResource As gfExternalApp = gfSharedResourceManager.getSharedResource(GetType(TestExternalApp))
        Try
            Assert.Same(oResource, gfSharedResourceManager.getSharedResource(GetType(TestExternalApp)))
            Dim oApp As Object = oResource.GetInstance()
            ' A non-null start value, so Assert.Null proves GetInstance(1) ran and returned
            ' Nothing.
            Dim oOther As Object = "not asked"
            ' While this thread holds the application, GetInstance(1) on another thread gets
            ' Nothing.
            Dim oThread As New Threading.Thread(Sub() oOther = oResource.GetInstance(1))
            oThread.Start()
            oThread.Join()
            Assert.Null(oOther)
            ' After the release the other thread gets the same application object, and releases it
            ' again itself.
            gfSharedResourceManager.releaseSharedResource(oResource)
            oThread = New Threading.Thread(Sub()
                                               oOther = oResource.GetInstance(1)
                                               oResource.ReleaseInstance()
                                           End Sub)
            oThread.Start()
            oThread.Join()
            Assert.Same(oApp, oOther)
            Assert.Equal(iCreated + 1, TestExternalApp.Created)
        Finally
            ' Closed in Finally so the next test asks for new resources whatever failed here.
            gfSharedResourceManager.CloseSharedResources()
        End Try
    End Sub

    Private Class OtherExternalApp
        Inherits TestExternalApp
        ''' <summary>
        ''' Set when WatchApplication is called, so a test can wait for the watching to begin.
        ''' </summary>
        Public Watched As New Threading.ManualResetEvent(False)
        Public Overrides Sub WatchApplication()
            Watched.Set()
        End Sub
    End Class

    Private Class GoneExternalApp
        Inherits TestExternalApp
        ''' <summary>
        ''' While True, CheckExistingInstances reports False, as for an application that has gone
        ''' away.
        ''' </summary>
        Public Gone As Boolean
        Protected Overrides Function CheckExistingInstances() As Boolean
            Return Not Gone
        End Function
    End Class

    <Fact>
    Public Sub SharedResource_AnApplicationGoneIsNotLeftHeld()
        Try
            Dim oResource As GoneExternalApp = gfSharedResourceManager.getSharedResource(GetType(GoneExternalApp))
            Dim oApp As Object = oResource.GetInstance()
            oResource.ReleaseInstance()
            oResource.Gone = True
            Assert.Null(oResource.GetInstance())
            oResource.Gone = False
            Dim oOther As Object = Nothing
            Dim oThread As New Threading.Thread(Sub()
                                                   oOther = oResource.GetInstance(1)
                                                   If oOther IsNot Nothing Then oResource.ReleaseInstance()
                                               End Sub)
            oThread.Start()
            oThread.Join()
            ' The failed GetInstance above left nothing held: another thread gets the same
            ' application again.
            Assert.Same(oApp, oOther)
        Finally
            gfSharedResourceManager.CloseSharedResources()
        End Try
    End Sub

    <Fact>
    Public Sub SharedResource_EachApplicationItsOwn_MadeAndWatchedAgainAfterClose()
        Try
            Dim oFirst As Object = gfSharedResourceManager.getSharedResource(GetType(TestExternalApp)).GetInstance()
            Dim oResource As OtherExternalApp = gfSharedResourceManager.getSharedResource(GetType(OtherExternalApp))
            Dim oOther As Object = oResource.GetInstance()
            ' OtherExternalApp derives from TestExternalApp, yet its type gets its own resource
            ' and its own application.
            Assert.NotSame(oFirst, oOther)
            gfSharedResourceManager.CloseSharedResources()
            oResource = gfSharedResourceManager.getSharedResource(GetType(OtherExternalApp))
            ' After CloseSharedResources the same type gives a new application, and watching of it
            ' begins within five seconds.
            Assert.NotSame(oOther, oResource.GetInstance())
            Assert.True(oResource.Watched.WaitOne(5000))
        Finally
            gfSharedResourceManager.CloseSharedResources()
        End Try
    End Sub

End Class
