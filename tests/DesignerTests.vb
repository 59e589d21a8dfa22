Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports gfInterface
Imports gfUserInterface

' The designer as its Sub Main runs it, on a GUI thread of its own, with the server list of
' <host>-config.xml set to one embedded server whose workload is written beforehand. Every step
' runs on that thread; the one in bin is put back afterwards.
Public Class DesignerFixture
    Implements IDisposable

    ''' <summary>
    ''' Named after the local machine, in the bin folder; the constructor keeps its old text and
    ''' Dispose puts that back, or deletes the file if there was none.
    ''' </summary>
    Public ReadOnly Config As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ui.LocalMachineName & "-config.xml")
    ''' <summary>
    ''' The workload of the server DesignerTest, named "&lt;server&gt;-workload.xml" as the engine
    ''' tests name theirs.
    ''' </summary>
    Public ReadOnly Workload As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DesignerTest-workload.xml")
    ''' <summary>
    ''' The fake xdg-open appends each call's arguments to this file as one line; tests read it to
    ''' see which link or file the designer opened.
    ''' </summary>
    Public ReadOnly Opened As String = Path.Combine(Path.GetTempPath(), "designer-test-opened.txt")
    ''' <summary>
    ''' The hash put in the config for the server's user; the settings test checks that a save keeps
    ''' it only in encrypted form.
    ''' </summary>
    Public ReadOnly Hash As String = security.getPasswordHash("designer-test", "designer-pw")
    ''' <summary>
    ''' The designer's object for the embedded server, found by name once its one task is listed.
    ''' </summary>
    Public Server As uiServer
    Private ReadOnly msOldConfig As String
    Private ReadOnly msOldPath As String = Environment.GetEnvironmentVariable("PATH")
    ''' <summary>
    ''' The registry's user and hash values before the test, Nothing where a value was missing;
    ''' Dispose writes them back or deletes them.
    ''' </summary>
    Private ReadOnly moOldUser As Object()
    ''' <summary>
    ''' Runs the designer's own Main, so it starts as it would as a program.
    ''' </summary>
    Private ReadOnly moThread As New Thread(AddressOf NorrofenVisualDesigner.Main)

    Public Sub New()
        If File.Exists(Config) Then msOldConfig = File.ReadAllText(Config)
        File.WriteAllText(Config, "<norrofen><server name=""DesignerTest"" logging_level=""Information"" local=""True"" user=""designer-test"" hash=""" & Hash & """ /></norrofen>")
        ' auto_start and an every-second task with no text param, so the engine keeps appending to
        ' designer-test.txt; the reconnect test counts those lines.
        File.WriteAllText(Workload, "<norrofen auto_start=""True""><trigger name=""dummy_trigger""><param name=""schedule"">EVERY 1s</param><on_event name=""on_timer""><action name=""append_line""><param name=""file"">" & Path.Combine(Path.GetTempPath(), "designer-test.txt") & "</param></action></on_event></trigger></norrofen>")
        ' Outside the designer's own exe the engine checks its user, as for a remote client.
        Dim oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\NORROFEN\Engine User")
        ' Read before SetAsDefault below, so Dispose can restore what was there.
        moOldUser = New Object() {oKey.GetValue("user"), oKey.GetValue("hash")}
        Dim oUser As New gfUser("designer-test")
        oUser.SetPassword("designer-pw")
        oUser.SetAsDefault()
        ' An xdg-open that notes what it is handed.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "designer-test-bin")
        Directory.CreateDirectory(sDir)
        ' A shell script that echoes its arguments on one line and appends that to Opened, so
        ' every link handed to xdg-open leaves a line there.
        File.WriteAllText(Path.Combine(sDir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" >> " & Opened & vbLf)
        ' Made executable and waited for, so PATH never points at a script that cannot yet run.
        Process.Start("chmod", "+x " & Path.Combine(sDir, "xdg-open")).WaitForExit()
        ' Lines left from an earlier run would satisfy the WaitFor checks on Opened, so the file
        ' starts absent.
        File.Delete(Opened)
        ' The script's folder goes first on the ':'-separated PATH, ahead of any real xdg-open.
        Environment.SetEnvironmentVariable("PATH", sDir & ":" & msOldPath)

        ' A background thread does not keep the test process alive if the designer hangs; Windows
        ' Forms needs a single-threaded apartment for the clipboard and drag and drop used below.
        moThread.IsBackground = True
        moThread.SetApartmentState(ApartmentState.STA)
        moThread.Start()
        Try
            ' BeginInvoke and OnGui need the main form's handle, so nothing is sent to the GUI
            ' thread before it exists.
            Assert.True(WaitFor(Function() ui.mainForm IsNot Nothing AndAlso ui.mainForm.IsHandleCreated))
            ' The server manager is read on the GUI thread; the check passes once the server is
            ' listed with the workload's one task, that is once the workload has been read.
            Assert.True(WaitFor(Function() OnGui(Function() ui.ServerManager IsNot Nothing AndAlso ui.ServerManager.GetServerByName("DesignerTest") IsNot Nothing AndAlso ui.ServerManager.GetServerByName("DesignerTest").TaskCount = 1)))
            Server = OnGui(Function() ui.ServerManager.GetServerByName("DesignerTest"))
        Catch
            ' xunit does not dispose a fixture that failed to start.
            Try
                Dispose()
            Catch
            End Try
            Throw
        End Try
    End Sub

    ' File > Exit, answering No to a question on the way out; the list it saves still holds the server.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' BeginInvoke rather than OnGui: Exit can open a question box, and this thread must stay
        ' free to answer it in the loop below.
        If ui.mainForm IsNot Nothing AndAlso ui.mainForm.IsHandleCreated Then
            ui.mainForm.BeginInvoke(New Action(Sub() Item(ui.mainForm.Menu, "&File", "E&xit").PerformClick()))
        End If
        Dim dUntil As Date = Now.AddSeconds(30)
        ' Join(500) waits half a second at a time for the designer's Main to return, up to 30
        ' seconds in all.
        While Not moThread.Join(500) AndAlso Now < dUntil
            ' Mono may handle the main window's destruction before the quit message that the window
            ' posts as it goes, and then drops that message, so its loop waits on with no window:
            ' the main window closed and let go of counts as the exit.
            If ui.mainForm IsNot Nothing AndAlso ui.mainForm.IsDisposed AndAlso dUntil > Now.AddSeconds(5) Then dUntil = Now.AddSeconds(5)
            ' Each turn answers No to every open modal window; OpenForms is copied first because
            ' closing windows changes it. Errors are ignored, as the GUI thread may already be
            ' gone.
            Try
                OnGui(Sub()
                          For Each oWindow As Form In New ArrayList(Application.OpenForms)
                              If oWindow.Modal Then oWindow.DialogResult = DialogResult.No
                          Next
                      End Sub)
            Catch ex As Exception
            End Try
        End While
        ' Taken before the cleanup and asserted only at the end, so the cleanup runs whether or
        ' not the designer exited.
        Dim bExited As Boolean = Not moThread.IsAlive OrElse (ui.mainForm IsNot Nothing AndAlso ui.mainForm.IsDisposed)
        ' Done before the shared fields are cleared below.
        If ui.ServerManager IsNot Nothing Then ui.ServerManager.UnregisterRemotingEventsChannels()
        ' The designer keeps its windows, managers and its messenger's listeners in shared fields:
        ' they are cleared for a designer started next in this process.
        For Each oField As FieldInfo In GetType(ui).GetFields(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static)
            ' Only fields whose type comes from the designer's own assembly are set to Nothing;
            ' fields of framework types, such as strings and numbers, keep their values.
            If oField.FieldType.Assembly Is GetType(ui).Assembly Then oField.SetValue(Nothing, Nothing)
        Next
        For Each oField As FieldInfo In GetType(uiMessenger).GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
            ' Delegate-typed instance fields of the global messenger hold its event listeners;
            ' setting them to Nothing drops all its handlers.
            If GetType([Delegate]).IsAssignableFrom(oField.FieldType) Then oField.SetValue(uiMessenger.getGlobalMessenger(), Nothing)
        Next
        ui.IsInitialising = True
        ' Read before the old config is put back, so the last assertion checks what the designer
        ' saved on exit.
        Dim sSaved As String = File.ReadAllText(Config)
        If msOldConfig Is Nothing Then File.Delete(Config) Else File.WriteAllText(Config, msOldConfig)
        For Each sFile As String In Directory.GetFiles(Path.GetDirectoryName(Workload), "DesignerTest-workload.xml*")
            File.Delete(sFile)
        Next
        Environment.SetEnvironmentVariable("PATH", msOldPath)
        Dim oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\NORROFEN\Engine User")
        ' DeleteValue with False does not throw when the value is already missing.
        If moOldUser(0) Is Nothing Then oKey.DeleteValue("user", False) Else oKey.SetValue("user", moOldUser(0))
        If moOldUser(1) Is Nothing Then oKey.DeleteValue("hash", False) Else oKey.SetValue("hash", moOldUser(1))
        ' Asserted after every restore step, so a failed exit does not leave the config, PATH or
        ' registry changed.
        Assert.True(bExited)
        Assert.Contains("<server name=""DesignerTest""", sSaved)
    End Sub

    ' A step on the designer's GUI thread, given a minute.
    Public Function OnGui(Of T)(ByVal f As Func(Of T)) As T
        ' Already on the GUI thread, the step runs directly; invoking and waiting there would wait
        ' on itself.
        If Not ui.mainForm.InvokeRequired Then Return f()
        Dim oCall As IAsyncResult = ui.mainForm.BeginInvoke(f)
        ' EndInvoke returns the step's result, and rethrows on the test thread an exception the
        ' step threw.
        If Not oCall.AsyncWaitHandle.WaitOne(60000) Then Throw New TimeoutException("The designer's GUI thread does not answer.")
        Return CType(ui.mainForm.EndInvoke(oCall), T)
    End Function

    Public Sub OnGui(ByVal a As Action)
        ' Wraps the action in a function returning True to reuse the generic overload.
        OnGui(Function()
                  a()
                  Return True
              End Function)
    End Sub

    ''' <summary>
    ''' Polls f every 100 ms for up to 30 seconds and returns False on timeout, leaving the
    ''' assertion to the caller. f runs on the calling thread, so callers wrap control access in
    ''' OnGui.
    ''' </summary>
    Public Shared Function WaitFor(ByVal f As Func(Of Boolean)) As Boolean
        Dim dUntil As Date = Now.AddSeconds(30)
        While Not f()
            If Now > dUntil Then Return False
            Thread.Sleep(100)
        End While
        Return True
    End Function

    ' Runs a step that opens a modal window, and hands that window to fOnWindow (by default: read
    ' its text and close it); returns what fOnWindow gives back.
    Public Function Modal(ByVal aStep As Action, Optional ByVal fOnWindow As Func(Of Form, String) = Nothing) As String
        If fOnWindow Is Nothing Then fOnWindow = Function(oWindow)
                                                     Dim sText As String = AllText(oWindow)
                                                     oWindow.Close()
                                                     Return sText
                                                 End Function
        ' Snapshot of the windows open before the step, taken on the GUI thread.
        Dim oOpen As ArrayList = OnGui(Function() New ArrayList(Application.OpenForms))
        Dim oNew As Form = Nothing
        ' BeginInvoke with no wait: the step shows a modal window, and ShowDialog does not return
        ' until that window closes.
        ui.mainForm.BeginInvoke(aStep)
        Assert.True(WaitFor(Function() OnGui(Function()
                                                 ' A visible form missing from the snapshot is the
                                                 ' new window; if several appear, the last one in
                                                 ' OpenForms is taken.
                                                 For Each oForm As Form In Application.OpenForms
                                                     If Not oOpen.Contains(oForm) AndAlso oForm.Visible Then oNew = oForm
                                                 Next
                                                 Return oNew IsNot Nothing
                                             End Function)))
        ' The handler runs on the GUI thread through the modal window's own message loop, which
        ' still processes invoked calls.
        Return OnGui(Function() fOnWindow(oNew))
    End Function

    ' A window's text with its controls' texts (and a message box's message).
    Public Shared Function AllText(ByVal oControl As Control) As String
        ' A control's text, then each child's text recursively, separated by line feeds in the
        ' order of the Controls collections.
        Dim sText As String = oControl.Text
        ' Read only when the control's type has a private field msgbox_text, which holds a message
        ' box's message.
        Dim oMessage As FieldInfo = oControl.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If oMessage IsNot Nothing Then sText &= vbLf & CStr(oMessage.GetValue(oControl))
        For Each oChild As Control In oControl.Controls
            sText &= vbLf & AllText(oChild)
        Next
        Return sText
    End Function

    Public Shared Function Find(ByVal oControl As Control, ByVal sName As String) As Control
        ' Searches all descendants by name; (0) throws IndexOutOfRangeException when none matches,
        ' failing the test at once.
        Return oControl.Controls.Find(sName, True)(0)
    End Function

    Public Shared Function Docking(ByVal oControl As Control, ByVal sName As String) As WeifenLuo.WinFormsUI.DockPanel
        Return CType(Find(oControl, sName), WeifenLuo.WinFormsUI.DockPanel)
    End Function

    ''' <summary>
    ''' Walks down by exact item text, mnemonic ampersands included, e.g. Item(menu, "&amp;File",
    ''' "E&amp;xit"); First throws when a level has no such item.
    ''' </summary>
    Public Shared Function Item(ByVal oMenu As Menu, ByVal ParamArray asPath() As String) As MenuItem
        For Each sText As String In asPath
            oMenu = oMenu.MenuItems.Cast(Of MenuItem)().First(Function(m) m.Text = sText)
        Next
        Return CType(oMenu, MenuItem)
    End Function

    Public Shared Sub Raise(ByVal oControl As Control, ByVal sMethod As String, ByVal e As EventArgs)
        ' Calls the control's non-public instance method by name with e, as the control would on
        ' the user's action, e.g. "OnLinkClicked" or "OnDoubleClick".
        oControl.GetType().GetMethod(sMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oControl, New Object() {e})
    End Sub

    Public Function Element(ByVal sXPath As String) As uiElement
        Dim oDoc As New Xml.XmlDocument
        ' The server's XML is read on the GUI thread; the XPath must select an attribute holding a
        ' GUID, e.g. "norrofen/trigger/@guid", which the server manager maps back to the drawn
        ' element.
        oDoc.LoadXml(OnGui(Function() Server.getXML()))
        Return OnGui(Function() ui.ServerManager.FindElementFromId(New Guid(oDoc.SelectSingleNode(sXPath).Value)))
    End Function

    Public Function Document() As frmDocServer
        ' The test server's document is the one titled DesignerTest among the dock panel's server
        ' documents.
        Return OnGui(Function() DesignerFixture.Docking(ui.mainForm, "dckPanel").Documents.OfType(Of frmDocServer)().First(Function(d) d.Text = "DesignerTest"))
    End Function

End Class

' With the engine tests: one at a time, alone, as they share the registry's engine user.
<Collection("Engine")>
Public Class DesignerTests
    Implements IClassFixture(Of DesignerFixture)

    ''' <summary>
    ''' The one fixture xunit creates for this class and hands to each test instance, so all tests
    ''' share one running designer and its state.
    ''' </summary>
    Private ReadOnly F As DesignerFixture

    Public Sub New(ByVal oFixture As DesignerFixture)
        F = oFixture
    End Sub

    <Fact>
    Public Sub Splash_ShowsTheTrial_RefusesEarlyCloseAndAReleaseCode_MailsTheSerial()
        Dim oSplash As frmAbout = Nothing
        ' DisplayAsSplash returns the registration state it found; it must agree with a direct
        ' query, both reporting the trial.
        Dim eState As Registration.eRegistrationState = F.OnGui(Function()
                                                                      oSplash = New frmAbout
                                                                      Return oSplash.DisplayAsSplash(ui.mainForm)
                                                                  End Function)
        Dim dExpires As Date
        Assert.Equal(Registration.eRegistrationState.regDemo, Registration.getRegistrationState(Registration.GetDefaultProductName(), dExpires))
        Assert.Equal(Registration.eRegistrationState.regDemo, eState)
        ' The label shows the day count DateDiff gives from now to the expiry.
        Assert.Equal(CStr(DateDiff(DateInterval.Day, Now, dExpires)), F.OnGui(Function() DesignerFixture.Find(oSplash, "lblDaysRemaining").Text))
        ' Close is refused at first with a message box, which Modal reads and closes; the splash
        ' stays open.
        Assert.Contains("cannot be closed for 10 seconds", F.Modal(Sub() CType(DesignerFixture.Find(oSplash, "cmdClose"), Button).PerformClick()))
        Assert.True(F.OnGui(Function() oSplash.Visible))

        ' The registration code itself, wrapped in '#', is entered as a release code and must be
        ' refused.
        F.OnGui(Sub() DesignerFixture.Find(oSplash, "txtReleaseCode").Text = "#" & Registration.GetRegistrationCode(Nothing) & "#")
        Dim oRegister As LinkLabel = F.OnGui(Function() CType(DesignerFixture.Find(oSplash, "lnkRegister"), LinkLabel))
        Assert.Contains("Release Code is invalid", F.Modal(Sub() DesignerFixture.Raise(oRegister, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(oRegister.Links(0)))))
        Dim oEmail As LinkLabel = F.OnGui(Function() CType(DesignerFixture.Find(oSplash, "lnkSendEmail"), LinkLabel))
        ' The email link opens a box that Modal closes, and also hands a mailto link holding the
        ' registration code to xdg-open.
        F.Modal(Sub() DesignerFixture.Raise(oEmail, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(oEmail.Links(0))))
        Assert.True(DesignerFixture.WaitFor(Function() File.Exists(F.Opened) AndAlso File.ReadAllText(F.Opened).Contains("Mailto:registration@contoso.example")))
        Assert.Contains(Registration.GetRegistrationCode(Nothing), File.ReadAllText(F.Opened))
        F.OnGui(Sub() oSplash.Close())
    End Sub

    <Fact>
    Public Sub Splash_ClosesAtTheEndOfItsCountdown_WhileNewConnectionIsOpen()
        Dim oSplash As frmAbout = F.OnGui(Function()
                                              Dim oNew As New frmAbout
                                              oNew.DisplayAsSplash(ui.mainForm)
                                              Return oNew
                                          End Function)
        Dim oDialog As Form = Nothing
        ' New Connection's dialog is left open, as the handler returns without closing it, so the
        ' splash's countdown must end and close it while a modal dialog runs.
        F.Modal(Sub() DesignerFixture.Item(ui.mainForm.Menu, "Server", "New &Connection").PerformClick(), Function(w)
                                                                                                          oDialog = w
                                                                                                          Return w.Text
                                                                                                      End Function)
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() oSplash.IsDisposed)))
        ' Closed last so later tests start without a modal window.
        F.OnGui(Sub() oDialog.Close())
    End Sub

    <Fact>
    Public Sub MainWindow_TilesAndTabsTwoDocuments_ToolbarFollowsTheMenus_HelpGoesToXdgOpen()
        Dim oOther As WeifenLuo.WinFormsUI.DockContent = Nothing
        Dim oMain As frmMain = ui.mainForm
        Dim bTiled As Boolean = F.OnGui(Function()
                                            ' A second document, so tiling and tabbing have two
                                            ' panes to compare.
                                            oOther = New WeifenLuo.WinFormsUI.DockContent With {.Text = "Other", .ShowHint = WeifenLuo.WinFormsUI.DockState.Document}
                                            oOther.Show(DesignerFixture.Docking(oMain, "dckPanel"))
                                            DesignerFixture.Item(oMain.Menu, "&Window", "Tile &Horizontally").PerformClick()
                                            ' Tiled, the two documents sit in different panes; Tab
                                            ' View puts them back in one.
                                            Return DesignerFixture.Docking(oMain, "dckPanel").Documents(0).Pane IsNot DesignerFixture.Docking(oMain, "dckPanel").Documents(1).Pane
                                        End Function)
        Assert.True(bTiled)
        Assert.True(F.OnGui(Function()
                                DesignerFixture.Item(oMain.Menu, "&Window", "&Tab View").PerformClick()
                                Return DesignerFixture.Docking(oMain, "dckPanel").Documents(0).Pane Is DesignerFixture.Docking(oMain, "dckPanel").Documents(1).Pane
                            End Function))
        ' The toolbar button that stands for Tile Horizontally is enabled as its menu item is.
        Assert.True(F.OnGui(Function()
                                ' The toolbar button is found by its Tag, which refers to the menu
                                ' item it stands for; Single fails unless exactly one button has
                                ' it.
                                Dim oTile As MenuItem = DesignerFixture.Item(oMain.Menu, "&Window", "Tile &Horizontally")
                                Return oMain.Controls.Find("tbView", True).Cast(Of ToolBar)().SelectMany(Function(t) t.Buttons.Cast(Of ToolBarButton)()).Single(Function(b) b.Tag Is oTile).Enabled
                            End Function))
        F.OnGui(Sub() oOther.Close())

        F.OnGui(Sub() DesignerFixture.Item(oMain.Menu, "&Help", "Online &Solutions Directory").PerformClick())
        ' The help link reaches the fake xdg-open; Manual and About then open message boxes that
        ' Modal reads and closes.
        Assert.True(DesignerFixture.WaitFor(Function() File.Exists(F.Opened) AndAlso File.ReadAllText(F.Opened).Contains("http://www.belvetia.com/Solutions.htm")))
        Assert.Contains("Cannot find the NORROFEN manual", F.Modal(Sub() DesignerFixture.Item(oMain.Menu, "&Help", "NORROFEN &Manual").PerformClick()))
        Assert.Contains("Version:" & ui.Version, F.Modal(Sub() DesignerFixture.Item(oMain.Menu, "&Help", "&About").PerformClick()))
    End Sub

    <Fact>
    Public Sub Start_ConnectsTheEmbeddedServer_DrawsItsWorkload_ListsItsPlugins_BlinksOnItsMessages()
        ' Both elements are found through the guid attributes of the server's XML.
        Dim oTrigger As uiElement = F.Element("norrofen/trigger/@guid")
        Dim oAction As uiElement = F.Element("//action/@guid")
        Assert.IsType(Of uiTrigger)(oTrigger)
        Assert.IsType(Of uiAction)(oAction)
        Assert.Contains("<on_event name=""on_timer""", F.OnGui(Function() F.Server.getXML()))
        ' Laid out in the document: the task holds its trigger, the handler leads right to the action.
        Assert.True(F.OnGui(Function() oTrigger.ParentTask.TouchedArea.Contains(oTrigger.TouchedArea) AndAlso oAction.TouchedArea.Left > oTrigger.TouchedArea.Right))
        ' Blinking follows the server's messages, which the every-second task keeps sending.
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() oTrigger.IsBlinked)))

        Dim asTools As String() = F.OnGui(Function()
                                              ' The toolbox pane titled Basic, the group the
                                              ' plug-in description gives both tools.
                                              Dim oPane As frmDocToolboxPane = DesignerFixture.Docking(ui.pluginManager.ToolboxForm, "toolsdockPanel").Documents.OfType(Of frmDocToolboxPane)().Single(Function(p) p.Text = "Basic")
                                              ' Each item as "Caption: Tooltip", for matching by
                                              ' prefix and contained text.
                                              Return CType(DesignerFixture.Find(oPane, "ToolboxPane"), Toolbox.ToolboxPane).Items.Select(Function(i) i.Caption & ": " & CStr(CType(i.ObjectReference, Toolbox.iToolBoxItem).Tooltip)).ToArray()
                                          End Function)
        Assert.Contains(asTools, Function(s) s.StartsWith("Dummy Trigger: Dummy Trigger Trigger") AndAlso s.Contains("Runs its task on a schedule"))
        Assert.Contains(asTools, Function(s) s.StartsWith("Append Line: Append Line Action"))

        Dim oDocument As frmDocServer = F.Document()
        ' Each pair is a zoom menu item and the scale it must leave: in from 1 to 1.1, out to 1,
        ' out to 0.9, actual size back to 1. The document is activated first so the menu acts on
        ' it.
        For Each asStep As String() In New String()() {New String() {"Zoom &In", "1.1"}, New String() {"Zoom &Out", "1"}, New String() {"Zoom &Out", "0.9"}, New String() {"&Actual Size", "1"}}
            F.OnGui(Sub()
                        oDocument.Activate()
                        DesignerFixture.Item(ui.mainForm.Menu, "&View", "&Zoom", asStep(0)).PerformClick()
                    End Sub)
            ' Compared to three decimal places, as the scale is a Single.
            Assert.Equal(CSng(asStep(1)), F.OnGui(Function() oDocument.moDrawOptions.ScaleFactor), 3)
        Next
        Dim bShown As Boolean = F.OnGui(Function() ui.draw_eventhandlers)
        F.OnGui(Sub() DesignerFixture.Item(ui.mainForm.Menu, "&View", "&Show Event Handlers").PerformClick())
        Assert.Equal(Not bShown, F.OnGui(Function() ui.draw_eventhandlers))
        ' A second click restores the drawing setting for later tests.
        F.OnGui(Sub() DesignerFixture.Item(ui.mainForm.Menu, "&View", "&Show Event Handlers").PerformClick())
    End Sub

    <Fact>
    Public Sub ShowEventHandlers_CheckMarkFollowsTheDrawingBetweenDocuments_ItsClickTogglesIt()
        ' The opposite of the current setting, so the check mark must change to match it.
        Dim bDrawn As Boolean = Not ui.draw_eventhandlers
        Dim oOther As New WeifenLuo.WinFormsUI.DockContent With {.Text = "Other", .ShowHint = WeifenLuo.WinFormsUI.DockState.Document}
        ' Drawn as another document's click, or the settings read at start, left it.
        F.OnGui(Sub()
                    oOther.Show(DesignerFixture.Docking(ui.mainForm, "dckPanel"))
                    ' The setting changes while the other document is active; activating the
                    ' server document must then bring the check mark in line with it.
                    ui.draw_eventhandlers = bDrawn
                    F.Document().Activate()
                End Sub)
        Dim oItem As MenuItem = F.OnGui(Function() DesignerFixture.Item(ui.mainForm.Menu, "&View", "&Show Event Handlers"))
        Assert.Equal(bDrawn, F.OnGui(Function() oItem.Checked))
        F.OnGui(Sub() oItem.PerformClick())
        ' One click flips both the drawing setting and the check mark.
        Assert.Equal(Not bDrawn, ui.draw_eventhandlers)
        Assert.Equal(Not bDrawn, F.OnGui(Function() oItem.Checked))
        F.OnGui(Sub() oOther.Close())
    End Sub

    <Fact>
    Public Sub Toolbar_ShowsTheZoomBox_ItsValueZoomsTheCanvas()
        ' The server document is made active before the zoom box is read.
        Dim oZoom As NumericUpDown = F.OnGui(Function()
                                                 F.Document().Activate()
                                                 Return CType(DesignerFixture.Find(DesignerFixture.Find(ui.mainForm, "panTools"), "nudZoom"), NumericUpDown)
                                             End Function)
        Assert.True(F.OnGui(Function() oZoom.Visible))
        ' 150 in the box gives a scale of 1.5; 100 puts it back.
        F.OnGui(Sub() oZoom.Value = 150)
        Assert.Equal(1.5F, F.OnGui(Function() F.Document().moDrawOptions.ScaleFactor), 3)
        F.OnGui(Sub() oZoom.Value = 100)
    End Sub

    <Fact>
    Public Sub EmailWorkload_MailsTheWorkloadAsItIs()
        F.OnGui(Sub()
                    F.Document().Activate()
                    DesignerFixture.Item(ui.mainForm.Menu, "&Help", "Email &Workload to Support").PerformClick()
                End Sub)
        Assert.True(DesignerFixture.WaitFor(Function() File.Exists(F.Opened) AndAlso File.ReadAllText(F.Opened).Contains("Mailto:support@")))
        ' The last support mailto line, as earlier tests may have appended other lines.
        Dim sMail As String = File.ReadAllLines(F.Opened).Last(Function(s) s.StartsWith("Mailto:support@"))
        ' Unescaped, the mail ends with the server name, a colon and the server's XML unchanged.
        Assert.EndsWith("DesignerTest:" & F.OnGui(Function() F.Server.getXML()), Uri.UnescapeDataString(sMail))
    End Sub

    <Fact>
    Public Sub Canvas_TextDraggedOver_IsRefusedWithoutAWarning()
        Dim oList As ListBox = F.OnGui(Function() CType(DesignerFixture.Find(ui.mainForm, "lstInfo"), ListBox))
        ' Plain text that is no toolbox tool, with every effect allowed.
        Dim oDrag As New DragEventArgs(New DataObject(DataFormats.Text, "not a tool"), 0, 0, 0, DragDropEffects.All, DragDropEffects.All)
        F.OnGui(Sub()
                    DesignerFixture.Raise(DesignerFixture.Find(F.Document(), "panFlowchart"), "OnDragOver", oDrag)
                    ' A marker message raised after the drag; once it reaches the log, no line
                    ' about DragOver may be there.
                    uiMessenger.RaiseMessage("designer test drag over", egfMessageCodes.Information)
                End Sub)
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() oList.Items.Cast(Of LogItem)().Any(Function(l) l.Text.Contains("designer test drag over")))))
        ' None means the canvas refused the drop.
        Assert.Equal(DragDropEffects.None, oDrag.Effect)
        Assert.False(F.OnGui(Function() oList.Items.Cast(Of LogItem)().Any(Function(l) l.Text.Contains("DragOver"))))
    End Sub

    <Fact>
    Public Sub Reconnect_OfTheRunningEmbeddedServer_StopStopsItsTasks()
        ' The file the fixture's workload task appends to every second.
        Dim sOut As String = Path.Combine(Path.GetTempPath(), "designer-test.txt")
        F.OnGui(Sub()
                    F.Document().Activate()
                    DesignerFixture.Item(ui.mainForm.Menu, "Server", "Re&connect").PerformClick()
                End Sub)
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() F.Server.IsConnectionValid AndAlso F.Server.IsRunning)))
        F.OnGui(Sub() DesignerFixture.Item(ui.mainForm.Menu, "Server", "S&top").PerformClick())
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() Not F.Server.IsRunning)))
        ' Two and a half seconds covers at least two runs of the every-second schedule, so an
        ' unchanged count shows the tasks stopped.
        Dim iLines As Integer = File.ReadAllLines(sOut).Length
        Thread.Sleep(2500)
        Assert.Equal(iLines, File.ReadAllLines(sOut).Length)
        ' Started again so later tests find the server running.
        F.OnGui(Sub() DesignerFixture.Item(ui.mainForm.Menu, "Server", "&Start").PerformClick())
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() F.Server.IsRunning)))
    End Sub

    <Fact>
    Public Sub LogWindow_AnErrorLineOpensAsAnError()
        Dim oList As ListBox = F.OnGui(Function() CType(DesignerFixture.Find(ui.mainForm, "lstInfo"), ListBox))
        uiMessenger.RaiseMessage("designer test error", egfMessageCodes.Error_)
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() oList.Items.Cast(Of LogItem)().Any(Function(l) l.Text.Contains("designer test error")))))
        ' The line is put under the cursor in the step that double-clicks, before another comes in.
        Dim sHelp As String = F.Modal(Sub()
                                          ' Scrolled into view so the line's rectangle lies within
                                          ' the list and the cursor can be put over it, at its
                                          ' middle, five pixels from the left.
                                          Dim iLine As Integer = oList.Items.Cast(Of LogItem)().ToList().FindIndex(Function(l) l.Text.Contains("designer test error"))
                                          oList.TopIndex = iLine
                                          Dim oAt As Drawing.Rectangle = oList.GetItemRectangle(iLine)
                                          Cursor.Position = oList.PointToScreen(New Drawing.Point(oAt.Left + 5, oAt.Top + oAt.Height \ 2))
                                          DesignerFixture.Raise(oList, "OnDoubleClick", EventArgs.Empty)
                                      End Sub, Function(oMessage)
                                                   Dim sText As String = DesignerFixture.Find(oMessage, "lblError").Text & vbLf & DesignerFixture.Find(oMessage, "lblHelp").Text
                                                   oMessage.Close()
                                                   Return sText
                                               End Function)
        Assert.Contains("designer test error", sHelp)
        ' The error dialog shows the line and a help text for errors.
        Assert.Contains("This is an error", sHelp)
    End Sub

    <Fact>
    Public Sub LogWindow_ClickSelectsTheElement_DoubleClickOpensTheMessageWithPreviousAndNext()
        Dim oTrigger As uiElement = F.Element("norrofen/trigger/@guid")
        Dim oList As ListBox = F.OnGui(Function() CType(DesignerFixture.Find(ui.mainForm, "lstInfo"), ListBox))
        ' The handlers take the line under the cursor: it is put on a line about the trigger.
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function()
                                                                   ' FindIndex from 1 skips the first line; until a
                                                                   ' matching line exists the result is -1 and WaitFor
                                                                   ' polls again.
                                                                   Dim iLine As Integer = oList.Items.Cast(Of LogItem)().ToList().FindIndex(1, Function(l) l.Text.Contains("Task 1: Dummy Trigger"))
                                                                   If iLine < 1 Then Return False
                                                                   Dim oAt As Drawing.Rectangle = oList.GetItemRectangle(iLine)
                                                                   Cursor.Position = oList.PointToScreen(New Drawing.Point(oAt.Left + 5, oAt.Top + oAt.Height \ 2))
                                                                   DesignerFixture.Raise(oList, "OnClick", EventArgs.Empty)
                                                                   Return True
                                                               End Function)))
        ' Clicking a log line about the trigger selects that trigger in the document.
        Assert.Same(oTrigger, F.OnGui(Function() F.Document().moCurrSelected))

        Dim aiShown As New List(Of Integer)
        Dim sOpened As String = F.Modal(Sub() DesignerFixture.Raise(oList, "OnDoubleClick", EventArgs.Empty),
                                        Function(oMessage)
                                            Dim sText As String = DesignerFixture.Find(oMessage, "lblError").Text
                                            For Each sButton As String In New String() {"cmdNext", "cmdPrevious"}
                                                CType(DesignerFixture.Find(oMessage, sButton), Button).PerformClick()
                                                ' The line shown is the one selected in the log.
                                                If DesignerFixture.Find(oMessage, "lblError").Text = CType(oList.SelectedItem, LogItem).Text Then aiShown.Add(oList.SelectedIndex)
                                            Next
                                            oMessage.Close()
                                            Return sText
                                        End Function)
        Assert.Contains("Task 1: Dummy Trigger", sOpened)
        Assert.Equal(2, aiShown.Count)
        ' Both buttons kept the dialog in step with the log, and Previous moved back one line.
        Assert.Equal(aiShown(0) - 1, aiShown(1))
    End Sub

    <Fact>
    Public Sub Preferences_ApplyToTheDrawing_AndAreKeptForTheNextStart()
        Dim oAction As uiElement = F.Element("//action/@guid")
        Dim iSpacing As Integer = ui.elementSpacingX
        Dim iLeft As Integer = F.OnGui(Function() oAction.TouchedArea.Left)
        F.OnGui(Sub()
                    Dim oPreferences As New frmConfig With {.moParent = ui.mainForm}
                    oPreferences.Show()
                    ' 100 more pixels between elements and another theme, applied by OK.
                    DesignerFixture.Find(oPreferences, "txtElementXSpacing").Text = CStr(iSpacing + 100)
                    DesignerFixture.Find(oPreferences, "cboTheme").Text = "Ruby Tuesday"
                    CType(DesignerFixture.Find(oPreferences, "cmdOK"), Button).PerformClick()
                End Sub)
        ' The action is one spacing to the right of its trigger, so it moves by exactly the 100
        ' added.
        Assert.Equal(iLeft + 100, F.OnGui(Function() oAction.TouchedArea.Left))
        Assert.IsType(Of gfThemes.theme_ruby_tuesday)(ui.CurrentTheme)

        ' Saved as at closing, read back as at the next start.
        F.OnGui(Sub()
                    ' Saving, changing the values in memory and loading again must bring back the
                    ' saved ones.
                    ui.SaveSettings()
                    ui.elementSpacingX = iSpacing
                    ui.setTheme("blue monday")
                    ui.LoadSettings()
                End Sub)
        Assert.Equal(iSpacing + 100, ui.elementSpacingX)
        Assert.IsType(Of gfThemes.theme_ruby_tuesday)(ui.CurrentTheme)
        ' Spacing and theme are set to the starting spacing and blue monday and saved, so the
        ' settings file is not left with the test's values.
        F.OnGui(Sub()
                    ui.elementSpacingX = iSpacing
                    ui.setTheme("blue monday")
                    ui.SaveSettings()
                End Sub)

        ' A font size of 0 is refused with an error, and the drawing keeps its font.
        Dim oFont As Drawing.Font = ui.drawFont
        ' Made on the GUI thread, as the designer's windows are.
        Dim oSized As frmConfig = F.OnGui(Function() New frmConfig With {.moParent = ui.mainForm})
        F.OnGui(Sub()
                    oSized.Show()
                    DesignerFixture.Find(oSized, "txtSize").Text = "0"
                End Sub)
        ' Apply with size 0 shows an error box, which Modal closes.
        F.Modal(Sub() CType(DesignerFixture.Find(oSized, "cmdApply"), Button).PerformClick())
        Assert.Same(oFont, ui.drawFont)
        F.OnGui(Sub() oSized.Close())
    End Sub

    <Fact>
    Public Sub ErrorDialog_ShowsTheDetails_CopiesThem_AndOpensTheReport()
        Dim sDetails As String = F.Modal(Sub() ui.PresentError(New ApplicationException("designer test failure")),
                                         Function(oDialog)
                                             CType(DesignerFixture.Find(oDialog, "cmdDetails"), Button).PerformClick()
                                             CType(DesignerFixture.Find(oDialog, "cmdCopy"), Button).PerformClick()
                                             CType(DesignerFixture.Find(oDialog, "cmdViewReport"), Button).PerformClick()
                                             Dim sText As String = DesignerFixture.Find(oDialog, "txtDetails").Text & vbLf & Clipboard.GetText()
                                             oDialog.Close()
                                             Return sText
                                         End Function)
        ' Splitting on the message gives one more piece than it has occurrences: two occurrences,
        ' in the details box and in the copied text, give three pieces.
        Assert.Equal(2, sDetails.Split(New String() {"designer test failure"}, StringSplitOptions.None).Length - 1)
        ' View Report hands the report file's path to xdg-open.
        Assert.True(DesignerFixture.WaitFor(Function() File.Exists(F.Opened) AndAlso File.ReadAllText(F.Opened).Contains(ExtendedErrorHandler.DefaultReportFile)))
        Dim sReport As String = File.ReadAllText(ExtendedErrorHandler.DefaultReportFile)
        Assert.Contains("designer test failure", sReport)
        Assert.Contains("WMI information", sReport)
        Assert.Contains("DesignerTest", sReport)
    End Sub

    <Fact>
    Public Sub SaveVisualDesignerSettings_WritesTheServersAsTheyWereReadAtStart()
        ' The config on disk is emptied, so everything read back comes from the designer's memory
        ' of the servers.
        File.WriteAllText(F.Config, "<norrofen/>")
        F.OnGui(Sub() DesignerFixture.Item(ui.mainForm.Menu, "&File", "&Save", "Visual Designer &Settings").PerformClick())
        Dim oConfig As New Xml.XmlDocument
        oConfig.Load(F.Config)
        Dim oServer As Xml.XmlNode = oConfig.SelectSingleNode("/norrofen/server[@name='DesignerTest']")
        Assert.Equal("Information", oServer.Attributes("logging_level").Value)
        Assert.Equal("True", oServer.Attributes("local").Value)
        Assert.Equal("designer-test", oServer.Attributes("user").Value)
        ' The hash that logs in is kept encrypted for the user, and reads back as the server's.
        Assert.NotEqual(F.Hash, oServer.Attributes("hash").Value)
        ' The saved hash is base64 of data protected for the current user with no extra entropy;
        ' unprotected and read as UTF-8, it is the fixture's hash.
        Assert.Equal(F.Hash, Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(oServer.Attributes("hash").Value), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)))
        ' The document's zoom is saved with the server too.
        Assert.NotNull(oServer.Attributes("zoom_x"))
    End Sub

End Class
