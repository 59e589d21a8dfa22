Imports System.Windows.Forms
Imports gfUserInterface

''' <summary>
''' The tool properties and Replace Tool dialogs on a designer model made as the designer makes
''' it: a server with the engine's plug-ins and a dummy_trigger task whose on_timer handler runs
''' append_line. Page fields are changed as the browser stand-in's rows change them. In the
''' Engine collection, as it sets the designer's shared ui members too.
''' </summary>
<Collection("Engine")>
Public Class SettingsTests
    Implements IDisposable
    ' The toolbox and documents need windows: a shown form holds their dock panel.
    Private Shared moHost As Form
    Private Shared moDock As WeifenLuo.WinFormsUI.DockPanel
    Private Shared moPlugIns As uiPlugInManager
    Private moServer As uiServer
    Private moTask As uiTask
    Private moAction As uiAction

    ''' <summary>
    ''' Builds a fresh designer model for each test, in an order the later steps rely on. The main
    ''' form and plug-in manager are set before the server is made. The plug-ins are loaded before
    ''' GetPlugIn looks them up. The task's trigger exists before a handler is added to it. The
    ''' schedule starts as "EVERY 10s", which the refusal test expects to find unchanged.
    ''' </summary>
    Public Sub New()
        ' A missing or disposed main form is replaced. Dispose leaves it in place, so later tests
        ' reuse it.
        If ui.mainForm Is Nothing OrElse ui.mainForm.IsDisposed Then ui.mainForm = New frmMain
        ' The host form, dock panel and plug-in manager are made only once and shared by every
        ' test instance. Dispose only hides the host, so later constructors just show it again.
        If moHost Is Nothing Then
            moHost = New Form
            moDock = New WeifenLuo.WinFormsUI.DockPanel
            moHost.Controls.Add(moDock)
            moHost.Show()
            moPlugIns = New uiPlugInManager(moDock)
        End If
        moHost.Show()
        ui.pluginManager = moPlugIns
        moServer = New uiServer(Nothing, "SettingsTests", gfInterface.egfMessageCodes.Debug, moDock, gfInterface.gfComInterface.eConnectionProtocols.http, True, "", "")
        ' Appends the plug-in XML that gfCore's manager produces, so "dummy_trigger",
        ' "append_line" and their events resolve on this server.
        moServer.PlugIns.AppendPlugIns(New gfCore.gfPluginManager().GetXML(True))
        moTask = moServer.InsertTask(Nothing, moServer.PlugIns.GetPlugIn("dummy_trigger"), False)
        ' Adds an "on_timer" handler with an empty value that runs append_line. The ReplaceTool
        ' tests check where this handler ends up in the server XML.
        moAction = moTask.Trigger.AddEventHandler(moTask.Trigger.PlugInClass.GetEvent("on_timer"), "", moServer.PlugIns.GetPlugIn("append_line"))
        ' Values are set through the same parameter handlers the dialog edits, so the model starts
        ' in a known state.
        SetValue(moTask.Trigger, "schedule", "EVERY 10s")
        SetValue(moAction, "file", "/tmp/settings.txt")
    End Sub

    ''' <summary>
    ''' Property dialogs are hidden, not closed. The loop runs over a copy of OpenForms, so any
    ''' change to that collection while forms are hidden does not break it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oForm As Form In New ArrayList(Application.OpenForms)
            If TypeOf oForm Is frmToolProperties Then oForm.Hide()
        Next
        moHost.Hide()
    End Sub

    ''' <summary>
    ''' Collects the tool's settings as parameter handlers and finds the one named sName with
    ''' UnsortedSearch. A name the tool lacks leaves Nothing, and setting Value then throws.
    ''' </summary>
    Private Shared Sub SetValue(ByVal oTool As uiTool, ByVal sName As String, ByVal sValue As String)
        Dim alParameters As New ArrayList
        oTool.AppendSettings(alParameters)
        CType(gfInterface.Utils.UnsortedSearch(alParameters, sName), uiParameterHandler).Value = sValue
    End Sub

    ''' <summary>
    ''' Shows the element's properties through ui.ShowProperties, then returns the first
    ''' frmToolProperties among the open forms, or Nothing if there is none.
    ''' </summary>
    Private Shared Function Dialog(ByVal oElement As uiElement) As Form
        ui.ShowProperties(oElement)
        For Each oForm As Form In Application.OpenForms
            If TypeOf oForm Is frmToolProperties Then Return oForm
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The page's field of that name (and value, for radios and checkboxes), from the editors
    ''' the browser shows for it.
    ''' </summary>
    Private Shared Function Field(ByVal oDialog As Form, ByVal sName As String, Optional ByVal sValue As String = Nothing) As mshtml.HTMLInputElement
        ' Pending messages are handled first, so the editor controls the browser holds for the
        ' page exist before the search starts.
        Application.DoEvents()
        Dim alControls As New ArrayList(oDialog.Controls)
        ' Breadth-first walk of the control tree: the head of the queue is taken off and its
        ' children are queued. A control whose Tag is an HTMLInputElement stands for a page field.
        While alControls.Count > 0
            Dim oControl As Control = CType(alControls(0), Control)
            alControls.RemoveAt(0)
            alControls.AddRange(oControl.Controls)
            Dim oField As mshtml.HTMLInputElement = TryCast(oControl.Tag, mshtml.HTMLInputElement)
            ' Radios and checkboxes share one name, so the value picks one of them. For example,
            ' "type|0|client-WHEN|UP" with "AT" or with "EVERY".
            If oField IsNot Nothing AndAlso oField.name = sName AndAlso (sValue Is Nothing OrElse oField.value = sValue) Then Return oField
        End While
        Throw New Exception("No field " & sName)
    End Function

    Private Shared Sub Click(ByVal oForm As Form, ByVal sButton As String)
        ' Find searches every child control. A missing button leaves an empty array, and indexing
        ' it throws.
        CType(oForm.Controls.Find(sButton, True)(0), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Runs oAction; the first modal dialog it opens is handed to oAnswer. Returns its caption.
    ''' </summary>
    Private Shared Function Answering(ByVal oAnswer As Action(Of Form), ByVal oAction As Action) As String
        ' Stays Nothing if no modal dialog shows up while oAction runs.
        Dim sCaption As String = Nothing
        ' A Windows Forms timer ticks on the UI thread. While oAction waits inside a modal
        ' dialog's message loop, the ticks still arrive and can answer that dialog.
        Dim oTimer As New Timer
        oTimer.Interval = 100
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms
                                        If oForm.Modal AndAlso oForm.Visible Then
                                            ' The timer is stopped before oAnswer runs, so a later
                                            ' tick cannot answer a second time.
                                            oTimer.Stop()
                                            sCaption = oForm.Text
                                            oAnswer(oForm)
                                            Exit For
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        oAction()
        ' Disposed once oAction has returned, so a dialog that never appeared leaves no timer
        ' running.
        oTimer.Dispose()
        Return sCaption
    End Function

    <Fact>
    Public Sub Dialog_StoresAPageValueInTheParameterAndTheXml()
        Dim oDialog As Form = Dialog(moAction)
        Field(oDialog, "text|0||UP").value = "tock {run_time}"
        Click(oDialog, "cmdOK")
        Assert.Equal("tock {run_time}", moAction("text"))
        Assert.Contains("<param name=""text"">tock {run_time}</param>", moServer.getXML())
    End Sub

    <Fact>
    Public Sub WhenGroup_BuildsTheScheduleFromItsFields()
        Dim oDialog As Form = Dialog(moTask.Trigger)
        ' Chooses the AT schedule at 9:30 on Monday and Sunday. Apply stores it and keeps the
        ' dialog open for the second pass.
        Field(oDialog, "type|0|client-WHEN|UP", "AT").checked = True
        Field(oDialog, "timehours|0|client-WHEN|UP").value = "9"
        Field(oDialog, "timemins|0|client-WHEN|UP").value = "30"
        Field(oDialog, "day|0|client-WHEN|UP", "mon").checked = True
        Field(oDialog, "day|0|client-WHEN|UP", "sun").checked = True
        ' Saturday and Sunday wrap onto a second line of the day row, which grows for them.
        Dim oSunday As CheckBox = oDialog.Controls.OfType(Of AxSHDocVw.AxWebBrowser)().Single().Controls(0).Controls.OfType(Of FlowLayoutPanel)().SelectMany(Function(r) r.Controls.OfType(Of CheckBox)()).Single(Function(c) c.Text = "Sunday")
        Assert.True(oSunday.Bottom <= oSunday.Parent.Height)
        Click(oDialog, "cmdApply")
        Assert.Equal("AT 9:30 mon,sun", moTask.Trigger("schedule"))

        ' Switching the radio to EVERY makes the same dialog build "EVERY 5n" from its interval
        ' and interval type.
        Field(oDialog, "type|0|client-WHEN|UP", "EVERY").checked = True
        Field(oDialog, "interval|0|client-WHEN|UP").value = "5"
        Field(oDialog, "intervaltype|0|client-WHEN|UP").value = "n"
        Click(oDialog, "cmdOK")
        Assert.Equal("EVERY 5n", moTask.Trigger("schedule"))
    End Sub

    <Fact>
    Public Sub Dialog_RefusesAnInvalidValueWithItsQuestion()
        Dim oDialog As Form = Dialog(moTask.Trigger)
        ' "ten" is not a valid interval, so OK raises a question instead of saving.
        Field(oDialog, "interval|0|client-WHEN|UP").value = "ten"
        ' Answering No keeps the dialog open and leaves the schedule at the constructor's "EVERY
        ' 10s".
        Dim sAsked As String = Answering(Sub(oQuestion) oQuestion.DialogResult = DialogResult.No, Sub() Click(oDialog, "cmdOK"))
        Assert.Equal("NORROFEN Settings", sAsked)
        Assert.True(oDialog.Visible)
        Assert.Equal("EVERY 10s", moTask.Trigger("schedule"))
    End Sub

    <Fact>
    Public Sub Dialog_SavedAnyWay_StoresTheValidValues()
        ' The task's dialog holds the trigger's interval field and the action's text field
        ' together.
        Dim oDialog As Form = Dialog(moTask)
        Field(oDialog, "interval|0|client-WHEN|UP").value = "ten"
        Field(oDialog, "text|1||UP").value = "tock"
        ' Answering Yes to the same question closes the dialog. The valid text is still stored in
        ' the action, even though the interval was refused.
        Assert.Equal("NORROFEN Settings", Answering(Sub(oQuestion) oQuestion.DialogResult = DialogResult.Yes, Sub() Click(oDialog, "cmdOK")))
        Assert.False(oDialog.Visible)
        Assert.Equal("tock", moAction("text"))
    End Sub

    <Fact>
    Public Sub ReplaceTool_MapsAHandlerToTheChosenEvent()
        ' ReplaceTrigger opens the mapping dialog modally. The answer makes row 0, column 2
        ' current, sets that column's combo box to "on_start", and confirms with OK.
        Answering(Sub(oReplace)
                      Dim oGrid As DataGrid = CType(oReplace.Controls.Find("dgMapping", True)(0), DataGrid)
                      oGrid.CurrentCell = New DataGridCell(0, 2)
                      CType(oGrid.TableStyles(0).GridColumnStyles(2), DataGridComboBoxColumn).ComboBox.SelectedValue = "on_start"
                      Click(oReplace, "cmdOK")
                  End Sub, Sub() moTask.ReplaceTrigger(moServer.PlugIns.GetPlugIn("dummy_trigger")))
        Dim sXML As String = moServer.getXML()
        ' The append_line handler now sits under "on_start", and "on_timer" is gone from the XML.
        Assert.Matches("<on_event name=""on_start""[^>]*>\s*<action name=""append_line""", sXML)
        Assert.DoesNotContain("on_timer", sXML)
    End Sub

    <Fact>
    Public Sub ReplaceTool_KeepsEachHandlerOfAnEventWithValues()
        For Each sValue As String In New String() {"42", "43"}
            ' Two "on_error" handlers are added, with the values "42" and "43". The mapping is
            ' then confirmed without any change.
            moTask.Trigger.AddEventHandler(moTask.Trigger.PlugInClass.GetEvent("on_error"), sValue, moServer.PlugIns.GetPlugIn("append_line"))
        Next
        Answering(Sub(oReplace) Click(oReplace, "cmdOK"), Sub() moTask.ReplaceTrigger(moServer.PlugIns.GetPlugIn("dummy_trigger")))
        ' The handler with the value "43" must still be present and still run append_line.
        Assert.Matches("<on_event name=""on_error""[^>]* value=""43""[^>]*>\s*<action name=""append_line""", moServer.getXML())
    End Sub

End Class
