Imports System.Windows.Forms
Imports gfUserInterface

' Editing the workload of DesignerFixture's embedded server with the menus a right click (or a
' drop from the toolbox) opens on the canvas, built as frmDocServer.ShowContextMenu builds them.
' Each edit is looked for in the XML that Save Tasks sends and in the engine's workload file
' after Save Tasks. Every test leaves the fixture's one task behind, saved.
<Collection("Engine")>
Public Class EditingTests
    Implements IClassFixture(Of DesignerFixture)
    Implements IDisposable

    ''' <summary>
    ''' Shared by every test in the class; every call that touches the designer or the server goes
    ''' through its OnGui or Modal so it runs on the GUI thread.
    ''' </summary>
    Private ReadOnly F As DesignerFixture
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own name for its output
    ''' file, library file and exported images, and Dispose deletes only that test's files.
    ''' </summary>
    Private ReadOnly msName As String = "editing-" & Guid.NewGuid().ToString("N")
    ''' <summary>
    ''' The file the pasted task's action appends to; the SaveTasks test waits for lines in it to
    ''' show that the engine ran the upload.
    ''' </summary>
    Private ReadOnly msOut As String = Path.Combine(Path.GetTempPath(), msName & ".txt")

    Public Sub New(ByVal oFixture As DesignerFixture)
        F = oFixture
    End Sub

    ''' <summary>
    ''' Puts the server back to one saved task. RevertToServerWorkload first drops edits that were
    ''' never saved. Tasks a test did save are still in the reverted workload, so every task after
    ''' the first is removed and the result uploaded. Then the test's files are deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        F.OnGui(Sub()
                    F.Server.RevertToServerWorkload()
                    ' position() > 1 keeps the first trigger, the fixture's own task; each other
                    ' trigger's guid is mapped back to its element and then to the task that owns
                    ' it.
                    For Each oGuid As Xml.XmlNode In Sent().SelectNodes("norrofen/trigger[position() > 1]/@guid")
                        F.Server.RemoveTask(ui.ServerManager.FindElementFromId(New Guid(oGuid.Value)).ParentTask)
                    Next
                    ' Uploads only when a removal changed something, so a test that left nothing
                    ' behind causes no extra save.
                    If F.Server.IsDirty Then F.Server.UpdateServer()
                End Sub)
        File.Delete(msOut)
        File.Delete(Path.Combine(ui.GetLibraryDirectory(), msName & ".xml"))
        ' The library directory is removed only when empty, so files other code placed there
        ' survive.
        If Directory.GetFileSystemEntries(ui.GetLibraryDirectory()).Length = 0 Then Directory.Delete(ui.GetLibraryDirectory())
        For Each sImage As String In New String() {".png", "_large.png"}
            File.Delete(Path.Combine(Path.GetTempPath(), "NORROFEN_Task_Images", msName & sImage))
        Next
    End Sub

    ' The menu for a right click on oElement, or for oPlugIn dropped on it, near oNearest.
    Private Function Menu(ByVal oElement As uiElement, Optional ByVal oPlugIn As String = Nothing, Optional ByVal oNearest As uiTask = Nothing) As uiContextMenu
        ' A plain right click passes no plug-in; a drop passes the plug-in looked up by its name.
        ' oNearest decides where a new task goes: the paste in the first test passes the first
        ' task and lands second.
        Return New uiContextMenu(oElement, If(oPlugIn Is Nothing, Nothing, F.Server.PlugIns.GetPlugIn(oPlugIn)), oElement.ParentServer, Nothing, oNearest)
    End Function

    Private Shared Sub Pick(ByVal oMenu As Menu, ByVal ParamArray asPath() As String)
        ' asPath is the chain of captions from the top menu down to the item, written exactly as
        ' the menu shows them, ampersands and trailing spaces included.
        DesignerFixture.Item(oMenu, asPath).PerformClick()
    End Sub

    ' Answers a message box, or types into an input box or a file dialog and presses its OK.
    Private Shared Function Answer(ByVal oWindow As Form, ByVal eAnswer As DialogResult, Optional ByVal sText As String = Nothing) As String
        ' The window's text is read before answering, so callers can check what question was
        ' asked.
        Dim sShown As String = DesignerFixture.AllText(oWindow)
        If sText Is Nothing Then
            oWindow.DialogResult = eAnswer
        Else
            ' Walks the whole control tree depth-first with a stack, because text boxes in dialogs
            ' may sit inside panels. Every TextBox and every editable ComboBox gets sText.
            ' Drop-down-list combos are skipped because their text cannot be typed.
            Dim oControls As New Stack(Of Control)(oWindow.Controls.Cast(Of Control)())
            Do While oControls.Count > 0
                Dim oControl As Control = oControls.Pop()
                If TypeOf oControl Is TextBox OrElse (TypeOf oControl Is ComboBox AndAlso CType(oControl, ComboBox).DropDownStyle = ComboBoxStyle.DropDown) Then oControl.Text = sText
                For Each oChild As Control In oControl.Controls
                    oControls.Push(oChild)
                Next
            Loop
            ' When there is an accept button, clicking it runs the dialog's own OK handling.
            ' Otherwise setting DialogResult alone closes the modal form with that answer.
            If oWindow.AcceptButton Is Nothing Then oWindow.DialogResult = eAnswer Else CType(oWindow.AcceptButton, Button).PerformClick()
        End If
        Return sShown
    End Function

    ' A step that opens a modal window, answered; returns once the step is over.
    Private Function Answered(ByVal aStep As Action, ByVal eAnswer As DialogResult, Optional ByVal sText As String = Nothing) As String
        ' Set only after aStep returns, that is, after the dialog is closed and the rest of the
        ' menu command has run.
        Dim bDone As Boolean
        Dim sShown As String = F.Modal(Sub()
                                           aStep()
                                           bDone = True
                                       End Sub, Function(w) Answer(w, eAnswer, sText))
        ' Modal may come back as soon as the window is answered; waiting for bDone ensures the
        ' command's effects are in place before the caller asserts on them.
        Assert.True(DesignerFixture.WaitFor(Function() bDone))
        Return sShown
    End Function

    ' What Save Tasks sends.
    Private Function Sent() As Xml.XmlDocument
        Dim oDoc As New Xml.XmlDocument
        ' getXML is read on the GUI thread and parsed, so tests can query unsaved edits with
        ' XPath.
        oDoc.LoadXml(F.OnGui(Function() F.Server.getXML()))
        Return oDoc
    End Function

    ' Save Tasks on the server's menu, then the engine's workload file.
    Private Function Saved() As Xml.XmlDocument
        ' Picking Save Tasks uploads the workload; reading F.Workload afterwards shows what the
        ' engine got, not what the designer holds.
        F.OnGui(Sub() Pick(Menu(F.Server), "Save Tasks"))
        Dim oDoc As New Xml.XmlDocument
        oDoc.Load(F.Workload)
        Return oDoc
    End Function

    Private Function Last(ByVal sXPath As String) As uiElement
        ' The parentheses make [last()] apply to the whole node set in document order. Without
        ' them, "//action[last()]" would match the last action under each parent.
        Return F.Element("(" & sXPath & ")[last()]/@guid")
    End Function

    ' A task that appends to msOut every second, as a copy puts it on the clipboard.
    Private Function Fragment() As String
        ' The trigger fires every second and its one action appends a line to msOut, so a saved
        ' copy leaves visible traces on disk.
        Return "<norrofen_fragment type=""Task""><trigger name=""dummy_trigger""><param name=""schedule"">EVERY 1s</param><on_event name=""on_timer""><action name=""append_line""><param name=""file"">" & msOut & "</param></action></on_event></trigger></norrofen_fragment>"
    End Function

    <Fact>
    Public Sub NewTask_FromADrop_TheServersMenu_AndTheClipboard_GoesAfterTheNearestTask()
        ' The fixture's single task, which the clipboard copy and the nearest-task paste below are
        ' made from.
        Dim oFirst As uiTask = F.Element("norrofen/trigger/@guid").ParentTask
        Dim sFirst As String = Sent().SelectSingleNode("norrofen/trigger/@guid").Value
        F.OnGui(Sub()
                    ' Building the menu for a dropped trigger adds a task by itself, with no item
                    ' picked. The count of four below rests on that: one original, this drop, the
                    ' New Task item and the paste.
                    Menu(F.Server, "dummy_trigger")
                    Pick(Menu(F.Server), "New Task", "Basic", "Dummy Trigger")
                    Pick(Menu(oFirst.Trigger), "Trigger", "Copy")
                    ' With oFirst as the nearest task, the pasted copy is placed right after it,
                    ' as trigger 2.
                    Pick(Menu(F.Server, Nothing, oFirst), "New Task", "&Paste from Clipboard")
                End Sub)
        For Each oDoc As Xml.XmlDocument In New Xml.XmlDocument() {Sent(), Saved()}
            Assert.Equal(4, oDoc.SelectNodes("norrofen/trigger").Count)
            ' The copy comes second, with the first task's schedule and an id of its own.
            Assert.Equal("EVERY 1s", oDoc.SelectSingleNode("norrofen/trigger[2]/param[@name='schedule']").InnerText)
            Assert.Equal(sFirst, oDoc.SelectSingleNode("norrofen/trigger[1]/@guid").Value)
            Assert.NotEqual(sFirst, oDoc.SelectSingleNode("norrofen/trigger[2]/@guid").Value)
            ' The drop and the New Task item each add a bare dummy trigger with no params; the
            ' copy has the schedule param, so exactly two match.
            Assert.Equal(2, oDoc.SelectNodes("norrofen/trigger[@name='dummy_trigger'][not(param)]").Count)
        Next

        ' A trigger dropped on the canvas beyond the server's drawing (zoomed out to 50%, which
        ' shows space beyond it), where DragOver accepts it, is a new task too.
        Dim oDocument As frmDocServer = F.Document()
        Dim oCanvas As Control = F.OnGui(Function() DesignerFixture.Find(oDocument, "panFlowchart"))
        Dim oZoom As NumericUpDown = F.OnGui(Function()
                                                 oDocument.Activate()
                                                 Return CType(DesignerFixture.Find(DesignerFixture.Find(ui.mainForm, "panTools"), "nudZoom"), NumericUpDown)
                                             End Function)
        ' At 50% zoom the canvas shows empty space past the server's drawing, where a drop is
        ' accepted.
        F.OnGui(Sub() oZoom.Value = 50)
        Dim oDrop As DragEventArgs = F.OnGui(Function()
                                                 ' Five pixels inside the bottom-right corner of the
                                                 ' canvas, turned into screen coordinates because
                                                 ' DragEventArgs carries screen positions.
                                                 Dim pt As Drawing.Point = oCanvas.PointToScreen(New Drawing.Point(oCanvas.ClientSize.Width - 5, oCanvas.ClientSize.Height - 5))
                                                 Return New DragEventArgs(New DataObject(New Toolbox.ToolBoxEventArgs("dummy_trigger", 0, F.Server.PlugIns.GetPlugIn("dummy_trigger"))), 0, pt.X, pt.Y, DragDropEffects.All, DragDropEffects.All)
                                             End Function)
        ' BeginInvoke queues the drop on the GUI thread without blocking the test; Raise calls the
        ' protected OnDragDrop, and the wait below polls until a fifth task appears.
        ui.mainForm.BeginInvoke(New Action(Sub() DesignerFixture.Raise(oCanvas, "OnDragDrop", oDrop)))
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() F.Server.TaskCount) = 5))
        ' Zoom goes back to 100% because the fixture, and the document it shows, is shared with
        ' the other tests.
        F.OnGui(Sub() oZoom.Value = 100)
    End Sub

    <Fact>
    Public Sub EventHandlers_AndActionsInsertedBeforeAfter_Appended_Replaced()
        F.OnGui(Sub() Pick(Menu(F.Server), "New Task", "Basic", "Dummy Trigger"))
        F.OnGui(Sub() Pick(Menu(Last("//trigger")), "On Timer", "New Event Handler", "Basic", "Append Line"))
        Dim oAction As uiElement = Last("//action")
        F.OnGui(Sub()
                    Pick(Menu(oAction), "Action", "Insert Action After", "Basic", "Append Line")
                    ' The drop menu of an Append Line plug-in on oAction inserts before it. On
                    ' Timer now holds three actions: this one, oAction, and the one inserted
                    ' after.
                    Pick(Menu(oAction, "append_line"), "Action", "Insert Before")
                End Sub)
        ' Adding an On Error handler asks for an error number; typing 42 into that input box makes
        ' the handler that the next line's "   (42)" entry finds.
        Assert.Contains("Error Number", Answered(Sub() Pick(Menu(oAction), "On Error", "New Event Handler", "Basic", "Append Line"), DialogResult.OK, "42"))
        F.OnGui(Sub() Pick(Menu(oAction), "   (42)", "Insert Action After", "Basic", "Append Line"))
        ' The action inserted before oAction, now first in the handler.
        Dim sBefore As String = Sent().SelectSingleNode("norrofen/trigger[last()]/on_event/action[1]/@guid").Value
        ' Replacing asks first; answering Yes puts a new action in its place, so the count stays
        ' three while the first guid changes.
        Assert.Contains("replace this Action", Answered(Sub() Pick(Menu(F.Element("//action[@guid='" & sBefore & "']/@guid")), "Action", "Replace With", "Basic", "Append Line"), DialogResult.Yes))
        For Each oDoc As Xml.XmlDocument In New Xml.XmlDocument() {Sent(), Saved()}
            Dim oTimer As Xml.XmlNode = oDoc.SelectSingleNode("norrofen/trigger[last()]/on_event[@name='on_timer']")
            Assert.Equal(3, oTimer.SelectNodes("action").Count)
            Assert.NotEqual(sBefore, oTimer.SelectSingleNode("action[1]/@guid").Value)
            ' oAction is second, and its error-42 handler holds the action it was created with
            ' plus the one inserted after.
            Assert.Equal(2, oTimer.SelectNodes("action[2]/on_event[@name='on_error'][@value='42']/action").Count)
        Next
    End Sub

    <Fact>
    Public Sub Remove_AnAction_AHandler_ATrigger_AndATask_EachAfterItsQuestion()
        F.OnGui(Sub()
                    Clipboard.SetDataObject(Fragment(), True)
                    ' The two pastes become triggers 2 and 3 and the dummy task becomes trigger 4;
                    ' the dummy has no actions, so Last("//action") picks trigger 3's action.
                    Pick(Menu(F.Server), "New Task", "&Paste from Clipboard")
                    Pick(Menu(F.Server), "New Task", "&Paste from Clipboard")
                    Pick(Menu(F.Server), "New Task", "Basic", "Dummy Trigger")
                End Sub)
        F.OnGui(Sub() Pick(Menu(Last("//action")), "Action", "Insert Action After", "Basic", "Append Line"))
        Assert.Contains("remove this Action", Answered(Sub() Pick(Menu(Last("//action")), "Action", "Remove"), DialogResult.Yes))
        Assert.Equal(1, Sent().SelectNodes("norrofen/trigger[3]/on_event/action").Count)
        Assert.Contains("remove this Event Handler", Answered(Sub() Pick(Menu(Last("//on_event")), "Event Handler", "Remove"), DialogResult.Yes))
        Assert.Empty(Sent().SelectNodes("norrofen/trigger[3]/on_event"))
        ' Removing the trigger takes its task with it. Together with the dummy task removed next,
        ' this leaves the two triggers the loop expects.
        Assert.Contains("remove this Trigger", Answered(Sub() Pick(Menu(F.Element("norrofen/trigger[3]/@guid")), "Trigger", "Remove"), DialogResult.Yes))
        Assert.Contains("remove this Task", Answered(Sub() Pick(Menu(Last("//trigger").ParentTask), "Remove"), DialogResult.Yes))
        For Each oDoc As Xml.XmlDocument In New Xml.XmlDocument() {Sent(), Saved()}
            Assert.Equal(2, oDoc.SelectNodes("norrofen/trigger").Count)
            Assert.Equal(msOut, oDoc.SelectSingleNode("norrofen/trigger[2]//param[@name='file']").InnerText)
        Next
    End Sub

    <Fact>
    Public Sub CutCopyPaste_OfTasksAndActions()
        F.OnGui(Sub()
                    Clipboard.SetDataObject(Fragment(), True)
                    Pick(Menu(F.Server), "New Task", "&Paste from Clipboard")
                    Pick(Menu(F.Server), "New Task", "Basic", "Dummy Trigger")
                End Sub)
        ' The first pasted task is cut and pasted after the other.
        Dim sCut As String = Sent().SelectSingleNode("norrofen/trigger[2]/@guid").Value
        ' Cutting asks first. Answering Yes moves the task to the clipboard, so the paste below
        ' appends it as trigger 3 with a new guid, which is why sCut is no longer found.
        Assert.Contains("cut this Trigger", Answered(Sub() Pick(Menu(F.Element("norrofen/trigger[2]/@guid")), "Trigger", "Cut"), DialogResult.Yes))
        F.OnGui(Sub() Pick(Menu(F.Server), "New Task", "&Paste from Clipboard"))
        ' Its action is copied after itself, and cut to a new handler of the other task.
        F.OnGui(Sub()
                    Pick(Menu(Last("//action")), "Action", "Copy")
                    ' Copying the pasted task's action and pasting it after itself gives that
                    ' handler two actions; the cut below leaves it one again and puts the cut
                    ' action on the clipboard.
                    Pick(Menu(Last("//action")), "Action", "Insert Action After", "&Paste from Clipboard")
                End Sub)
        Assert.Contains("cut this Action", Answered(Sub() Pick(Menu(Last("//action")), "Action", "Cut"), DialogResult.Yes))
        ' The dummy task, now trigger 2, gets a new On Stop handler holding the cut action.
        F.OnGui(Sub() Pick(Menu(F.Element("norrofen/trigger[2]/@guid")), "On Stop", "New Event Handler", "&Paste from Clipboard"))
        For Each oDoc As Xml.XmlDocument In New Xml.XmlDocument() {Sent(), Saved()}
            Assert.Equal(3, oDoc.SelectNodes("norrofen/trigger").Count)
            Assert.Null(oDoc.SelectSingleNode("//trigger[@guid='" & sCut & "']"))
            Assert.Equal(msOut, oDoc.SelectSingleNode("norrofen/trigger[2]/on_event[@name='on_stop']/action/param[@name='file']").InnerText)
            Assert.Equal(msOut, oDoc.SelectSingleNode("norrofen/trigger[3]/on_event[@name='on_timer']/action/param[@name='file']").InnerText)
            Assert.Equal(1, oDoc.SelectNodes("norrofen/trigger[3]//action").Count)
        Next
    End Sub

    <Fact>
    Public Sub TaskSavedToTheLibrary_LoadsBackAsANewTask_AndExportsToAnImage()
        Dim oFirst As uiTask = F.Element("norrofen/trigger/@guid").ParentTask
        Dim sFile As String = Path.Combine(ui.GetLibraryDirectory(), msName & ".xml")
        ' The file dialog is answered with sFile, so the task is written into the library under
        ' this test's name.
        Answered(Sub() Pick(Menu(oFirst), "Save"), DialogResult.OK, sFile)
        Assert.Equal("Task", New Xml.XPath.XPathDocument(sFile).CreateNavigator().SelectSingleNode("norrofen_fragment/@type").Value)
        Answered(Sub() Pick(Menu(F.Server), "New Task", "&Load from File"), DialogResult.OK, sFile)
        For Each oDoc As Xml.XmlDocument In New Xml.XmlDocument() {Sent(), Saved()}
            Assert.Equal(2, oDoc.SelectNodes("norrofen/trigger").Count)
            ' Loading makes a second task whose file param matches the first's, since both come
            ' from the same saved fragment.
            Assert.Equal(oDoc.SelectSingleNode("norrofen/trigger[1]//param[@name='file']").InnerText, oDoc.SelectSingleNode("norrofen/trigger[2]//param[@name='file']").InnerText)
        Next
        Dim oLoaded As uiTask = Last("//trigger").ParentTask
        F.OnGui(Sub()
                    ' The label names the exported image, so the file checked below and deleted in
                    ' Dispose uses this test's name.
                    oLoaded.Label = msName
                    Pick(Menu(oLoaded), "Export To Image")
                End Sub)
        Using oImage As New Drawing.Bitmap(Path.Combine(Path.GetTempPath(), "NORROFEN_Task_Images", msName & ".png"))
            ' The exported width is the task's touched area plus five pixels.
            Assert.Equal(oLoaded.TouchedArea.Width + 5, oImage.Width)
        End Using
    End Sub

    <Fact>
    Public Sub SaveTasks_UploadsTheEdit_TheEngineRunsIt_RevertBringsBackTheEnginesWorkload()
        F.OnGui(Sub()
                    Clipboard.SetDataObject(Fragment(), True)
                    Pick(Menu(F.Server), "New Task", "&Paste from Clipboard")
                End Sub)
        ' Save Tasks is enabled only while the workload has unsaved edits; the next assertion
        ' finds it disabled again after saving.
        Assert.True(F.OnGui(Function() DesignerFixture.Item(Menu(F.Server), "Save Tasks").Enabled))
        Assert.Equal(msOut, Saved().SelectSingleNode("norrofen/trigger[2]//param[@name='file']").InnerText)
        Assert.False(F.OnGui(Function() DesignerFixture.Item(Menu(F.Server), "Save Tasks").Enabled))
        ' The uploaded task appends a line every second, so two lines in msOut show that the
        ' engine is running it.
        Assert.True(DesignerFixture.WaitFor(Function() File.Exists(msOut) AndAlso File.ReadAllLines(msOut).Length >= 2))

        F.OnGui(Sub() Pick(Menu(F.Server), "New Task", "Basic", "Dummy Trigger"))
        Assert.Equal(3, Sent().SelectNodes("norrofen/trigger").Count)
        ' Revert drops the unsaved dummy task and clears the dirty flag.
        F.OnGui(Sub() Pick(Menu(F.Server), "Revert Tasks"))
        Assert.Equal(2, Sent().SelectNodes("norrofen/trigger").Count)
        Assert.False(F.OnGui(Function() F.Server.IsDirty))
    End Sub

    <Fact>
    Public Sub StopStartRestart_AskToSaveChangedTasks_CancelKeepsThem()
        F.OnGui(Sub() Pick(Menu(F.Server), "Stop "))
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() Not F.Server.IsRunning)))
        F.OnGui(Sub() Pick(Menu(F.Server), "New Task", "Basic", "Dummy Trigger"))
        ' Starting with unsaved tasks asks whether to save them. Cancel leaves the server stopped
        ' and keeps the edit, which is still in the sent XML.
        Assert.Contains("Some tasks have changed", Answered(Sub() Pick(Menu(F.Server), "Start "), DialogResult.Cancel))
        Assert.Equal(2, Sent().SelectNodes("norrofen/trigger").Count)
        Assert.Equal("Stopped", F.OnGui(Function() F.Server.Status))

        ' Yes saves and starts, so the engine's workload now holds the two tasks.
        Answered(Sub() Pick(Menu(F.Server), "Start "), DialogResult.Yes)
        Assert.True(DesignerFixture.WaitFor(Function() F.OnGui(Function() F.Server.IsRunning)))
        Dim oWorkload As New Xml.XmlDocument
        oWorkload.Load(F.Workload)
        Assert.Equal(2, oWorkload.SelectNodes("norrofen/trigger").Count)

        F.OnGui(Sub() Pick(Menu(F.Server), "New Task", "Basic", "Dummy Trigger"))
        ' Answering No restarts without saving, so the workload file still holds two triggers;
        ' Dispose reverts the unsaved one.
        Answered(Sub() Pick(Menu(F.Server), "Restart "), DialogResult.No)
        oWorkload.Load(F.Workload)
        Assert.Equal(2, oWorkload.SelectNodes("norrofen/trigger").Count)
    End Sub

    <Fact>
    Public Sub PrintPreview_DrawsTheWorkloadOnOnePage_AndLeavesThePrintingToThePrinter()
        Dim oDocument As frmDocServer = F.Document()
        Dim iPages As Integer
        ' The form's non-public docPrintServer property is read by reflection to count its pages
        ' and to check its controller afterwards.
        Dim oPrint As Drawing.Printing.PrintDocument = CType(oDocument.GetType().GetProperty("docPrintServer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oDocument), Drawing.Printing.PrintDocument)
        Dim oController As Drawing.Printing.PrintController = oPrint.PrintController
        F.OnGui(Sub()
                    oDocument.Activate()
                    AddHandler oPrint.PrintPage, Sub(s, e) iPages += 1
                End Sub)
        Dim sPreview As String = F.Modal(Sub() DesignerFixture.Item(ui.mainForm.Menu, "&File", "Print Pre&view ...").PerformClick(),
                                         Function(w)
                                             ' Events are pumped before the preview is closed so
                                             ' that it can render the page and PrintPage can run.
                                             Application.DoEvents()
                                             w.Close()
                                             Return w.GetType().Name
                                         End Function)
        Assert.Equal("PrintPreviewDialog", sPreview)
        Assert.Equal(1, iPages)
        ' File > Print sends the next job through the controller the preview found.
        Assert.True(DesignerFixture.WaitFor(Function() oPrint.PrintController Is oController))
    End Sub

End Class
