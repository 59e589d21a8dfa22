' Runs the main window: on load it disables itself, shows the about form as a registration splash
' and, only for a registered or demo state, builds the plug-in and server managers on the docking
' panel and connects the servers. The shared ui.ServerManager stays Nothing until then, so the
' timer, Report, CloseDown and several menu handlers check it first. Toolbar buttons do no work of
' their own: each carries a menu item in its Tag, clicks are forwarded to that item, and
' updateToolbarFromMenu copies the menu's enabled, checked and text state back onto the buttons.
' Closing the window always passes through CloseDown, which can cancel it.
Imports System.ComponentModel
Imports RebarDotNet
Imports Toolbox
Imports WeifenLuo.WinFormsUI
Imports gfUserInterface.ui
Imports gfInterface
Imports Skybound.VisualStyles

Public Class frmMain

    ''' <summary>
    ''' InitialiseDocking must run after InitializeComponent, because the designer code creates
    ''' dckPanel.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitialiseDocking()
    End Sub

#Region " PANEL CODE "

    ''' <summary>
    ''' Holds the splash created by DisplaySplash; each call replaces it with a new frmAbout.
    ''' </summary>
    Private mfrmSplash As frmAbout

    ''' <summary>
    ''' Declared WithEvents so the two moMessenger handlers below attach once Load assigns the
    ''' global messenger; no messenger events reach this form before then.
    ''' </summary>
    Public WithEvents moMessenger As uiMessenger

#End Region

#Region " Startup "

    Private Sub InitialiseDocking()
        ' initialise the DockingPanel component :

        Me.SuspendLayout()
        ' Re-parenting and bringing the panel to the top of the z-order keeps it above the form's
        ' other child controls.
        With dckPanel
            .Parent = Me
            .BringToFront()
        End With

        Me.ResumeLayout(True)
        ' Lets pending window messages run so the new layout is processed before Load continues.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Load leaves the window visible but disabled until StartNORROFEN finishes. If the
    ''' registration state is neither registered nor demo, it stays disabled with only the cursor
    ''' reset.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A thread's name can be set only once, so a second assignment would throw and end in
            ' the Catch below.
            System.Threading.Thread.CurrentThread.Name = "NORROFEN Visual Designer"
            Me.Cursor = Cursors.AppStarting
            Me.Enabled = False

            ' Taken before any startup step so status and error messages raised from here on have
            ' a listener.
            moMessenger = uiMessenger.getGlobalMessenger()

            SetStatus("Verifying registration details.")
            ' The window is shown and painted first so the splash has a visible owner to sit over.
            Me.Show()
            System.Windows.Forms.Application.DoEvents()
            Dim eSplashRes As Registration.eRegistrationState = DisplaySplash()
            ' Any other registration state skips startup entirely, so no server manager is ever
            ' created.
            If eSplashRes = Registration.eRegistrationState.regRegistered Or _
               eSplashRes = Registration.eRegistrationState.regDemo Then
                StartNORROFEN()
            End If

        Catch e1 As Exception
            ' Any startup failure closes the window, which runs CloseDown through the Closing
            ' event.
            ui.PresentError(e1, "An error while starting that prevents NORROFEN from running.", "Please check that NORROFEN is installed correctly, and that the work and config files are not corrupt.")
            Me.Close()
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' The state returned by the splash decides in Load whether the servers are started.
    ''' </summary>
    Public Function DisplaySplash() As Registration.eRegistrationState

        mfrmSplash = New frmAbout

        Return mfrmSplash.DisplayAsSplash(Me)

    End Function

    ''' <summary>
    ''' Close still raises Closing, so CloseDown can refuse it.
    ''' </summary>
    Public Sub CloseNORROFEN()

        ' Load left the form disabled, and Mono ignores Close on a disabled form.
        Me.Enabled = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Order matters: tags are mapped before the toolbar is refreshed, settings are loaded before
    ''' the server manager exists, and the plug-in manager and server manager are both built on
    ''' dckPanel before the form is re-enabled.
    ''' </summary>
    Private Sub StartNORROFEN()

        Me.mapToolbarToMenu()

        LoadSettings()
        ShowSettings()

        SetStatus("Try to establish connections to servers.")

        ' Start the NORROFEN communication component:

        ui.pluginManager = New uiPlugInManager(Me.dckPanel)
        ' From here on ui.ServerManager is set, which the timer and CloseDown test for.
        ui.CreateServerManager(Me.dckPanel)
        ui.ServerManager.ConnectAllServers()

        ' ConnectAllServers has returned by this point; the status only says that replies are
        ' still awaited.
        SetStatus("Waiting for servers to respond.")

        'Re-enable the form.
        Me.Enabled = True

        ' Runs after re-enabling so the buttons take the final enabled state of the menus.
        updateToolbarFromMenu()
        Me.BringToFront()

    End Sub

    ''' <summary>
    ''' Setting Cancel keeps the window open whenever CloseDown returns False.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If Not CloseDown() Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the window may close. Settings, loaded by StartNORROFEN just before it
    ''' makes the server manager, are saved only where it exists, before the dirty prompt, so
    ''' Cancel still keeps them. Yes updates the servers, No disconnects without updating, and
    ''' Cancel returns False. After an exception the error is shown and False is returned, unless
    ''' the server manager was already missing.
    ''' </summary>
    Private Function CloseDown() As Boolean
        Dim resMessageBox As DialogResult
        Dim bClosing As Boolean = False

        Try
            SetStatus("Saving settings")

            If Not ui.ServerManager Is Nothing Then
                SaveSettings()
                ui.ServerManager.SaveConfig()
            End If

            SetStatus("Closing")


            If ui.ServerManager Is Nothing Then
                bClosing = True
            Else
                ' When nothing has changed the prompt is skipped and the servers are disconnected
                ' directly.
                If ui.ServerManager.IsDirty Then
                    ' Alert the user that some work has changed.
                    resMessageBox = _
                        MessageBox.Show( _
                        "Some tasks have changed.  Would you like to update the server(s) before closing?", _
                        "Tasks Changed", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                    ' No falls through to the disconnect below without updating the servers.
                    If resMessageBox = DialogResult.Yes Then
                        ui.ServerManager.UpdateAllServers()
                    ElseIf resMessageBox = DialogResult.Cancel Then
                        SetStatus("")
                        ' Clears the status set above so "Closing" does not stay shown after the
                        ' close is cancelled.
                        Return False
                    End If
                End If

                SetStatus("Disconnecting Servers.... please wait")

                ' On a failed disconnect, Yes ends the process at once with End; No leaves
                ' bClosing False, so the close is cancelled.
                If ui.ServerManager.DisconnectAllServers() Then
                    bClosing = True
                Else
                    If MsgBox("There was a problem disconnecting one, or more, NORROFEN Engines.  Would you like to close anyway?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        End
                    End If
                End If

                SetStatus("Servers disconnected - closing Visual Designer.")
            End If

        Catch e As Exception
            ui.PresentError(e, "An error occured while closing.", "")

        End Try

        Return bClosing

    End Function

    ''' <summary>
    ''' Writes into the caller's builder: the server manager's own report, or a note when startup
    ''' has not created it.
    ''' </summary>
    Public Function Report(ByRef sbReport As System.Text.StringBuilder) As String

        If Not ui.ServerManager Is Nothing Then
            ui.ServerManager.Report(sbReport)
        Else
            sbReport.Append("Server Manager was nothing")
        End If

    End Function

#End Region

#Region " Menus and toolbars - updates and details "

    Private Sub SetStatus(ByVal sText As String)

        ' Writes to the first status bar panel, so the status bar needs at least one panel.
        StatusBar.Panels(0).Text = sText

    End Sub

    ''' <summary>
    ''' Shows a new about form modally, owned by this window; unlike DisplaySplash it keeps no
    ''' reference and reads no registration state.
    ''' </summary>
    Private Sub ShowAbout(ByVal bAsSplash As Boolean)

        Try

            Dim frmSplash As New frmAbout

            frmSplash.ShowDialog(Me)

        Catch e As Exception
            ui.PresentError(e, "", "")

        End Try
    End Sub
    Private Sub mnuEditPreferences_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditPreferences.Click
        Try

            Dim frmConfig As New frmConfig
            ' Gives the preferences dialog a reference back to this form before showing it
            ' modally.
            frmConfig.moParent = Me
            frmConfig.ShowDialog()

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try

    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        Try

            ' Sends local task changes to every server; any error is shown in a dialog.
            ui.ServerManager.UpdateAllServers()

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try
    End Sub

    Private Sub mnuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            ui.ServerManager.StopAllServers()

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' When the workload is dirty: Yes updates the servers and then starts them, No discards local
    ''' changes by reverting to the servers' workload and then starts them, and Cancel starts
    ''' nothing.
    ''' </summary>
    Private Sub mnuStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            If ui.ServerManager.IsDirty Then
                ' Alert the user that some work has changed.
                Select Case _
                    MessageBox.Show("The workflow has changed.  Would you like to update the server before starting?", _
                    "Workflow Changed", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Case DialogResult.Yes
                        ui.ServerManager.UpdateAllServers()
                    Case DialogResult.No
                        ui.ServerManager.RevertToServerWorkload()
                    Case DialogResult.Cancel
                        Exit Sub
                End Select

            End If

            ui.ServerManager.StartAllServers()

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try

    End Sub

    Private Sub mnuHelpToolbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpToolbox.Click
        Try

        Catch ex As Exception
            Me.Cursor = Cursors.Default

            ui.PresentError(ex, "", "")

        End Try

    End Sub

    Private Sub mnuHelpManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpManual.Click
        Try

            ' The manual is looked for in a documentation folder beside the executable, so a moved
            ' install gives the message below.
            Dim sManualPath As String = _
                IO.Path.GetFullPath(IO.Path.GetDirectoryName(Application.ExecutablePath)) & "\documentation\NorroFen3_UserGuide.pdf"

            If IO.File.Exists(sManualPath) Then
                ' ShellOpen receives a full path only once the file is known to exist.
                ShellOpen(sManualPath)
            Else
                MsgBox("Cannot find the NORROFEN manual (" & sManualPath & ").  Please re-install the software.")
            End If

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try
    End Sub

    Private Sub mnuHelpSolutions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpSolutions.Click
        Try

            ' Hands a fixed web address to ShellOpen; any failure is shown through PresentError.
            ShellOpen("http://www.belvetia.com/Solutions.htm")

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try
    End Sub

    Private Sub mnuHelpSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpSupport.Click
        Try

            ' Hands a mail address to ShellOpen, with the same error handling as the other help
            ' items.
            ShellOpen("mailto:helpdesk@BelveTia.com")

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try
    End Sub

    Private Sub mnuHelpWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpWebsite.Click
        Try

            ShellOpen("http://www.BelveTia.com")

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try
    End Sub

    Private Sub mnuHelpEnhancements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpEnhancements.Click
        Try

            ShellOpen("http://www.belvetia.com/Enhancements.htm")

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try
    End Sub


    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Try

            ' Opens the about form as an ordinary modal dialog rather than the registration
            ' splash.
            ShowAbout(False)

        Catch e1 As Exception
            ui.PresentError(e1, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' The timer runs every 50 ms from creation, so it fires before StartNORROFEN has created the
    ''' server manager. Errors go through the messenger instead of a modal dialog, which would
    ''' otherwise reappear on every tick.
    ''' </summary>
    Private Sub timBlinker_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timBlinker.Tick
        Try

            If Not ui.ServerManager Is Nothing Then
                ' Called about every 50 ms, so anything Blink does runs on the UI thread at that
                ' rate.
                ui.ServerManager.Blink()
            End If

        Catch ex As Exception
            uiMessenger.RaiseError(ex)
        End Try
    End Sub

    Private Sub moMessenger_gfStatusMessage(ByVal oElementGUID As System.Guid, ByVal sText As String) Handles moMessenger.gfStatusMessage
        ' Status text from any element goes straight to the status bar; the element GUID is
        ' ignored.
        SetStatus(sText)
    End Sub

    Private Sub moMessenger_gfMessage(ByVal oElementGUID As System.Guid, ByVal sText As String, ByVal eMessageCode As egfMessageCodes) Handles moMessenger.gfMessage
        Try
            ' Log to file if required:
            LogMessage(oElementGUID, sText, eMessageCode)

        Catch e As Exception
            ui.PresentError(e, "", "")

        End Try
    End Sub

    Private Sub mnuSaveDesigner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveDesigner.Click
        Try

            ' Saves only the designer configuration and does not update the servers, unlike
            ' mnuSave. Errors go back through the messenger rather than a dialog.
            If Not ui.ServerManager Is Nothing Then
                ui.ServerManager.SaveConfig()
            End If

        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.Error_)
        End Try

    End Sub


#End Region

#Region " Menus and Toolbars - Actions "

    ''' <summary>
    ''' Me.Close raises Closing, which runs CloseDown.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Wired to the horizontal tile item, so it stacks the documents vertically.
    ''' </summary>
    Private Sub mnuTile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTileH.Click
        Tile(True)
    End Sub

    ''' <summary>
    ''' Splits the first document's pane once for every other document. For three documents,
    ''' nPortion starts at 1/3, so the second document takes a third of the first pane. nPortion
    ''' then becomes 1/(3-1) = 1/2, so the third takes half of the remaining two thirds, leaving a
    ''' third each. nIndex never passes Length-1, so the divisor never reaches zero.
    ''' </summary>
    Private Sub Tile(ByVal bHorizontal As Boolean)
        Dim oTo As WeifenLuo.WinFormsUI.DockContent
        Dim dAlignment As DockAlignment
        Dim bFirst As Boolean = True
        Dim nPortion As Double = 1.0
        Dim oFirst As WeifenLuo.WinFormsUI.DockContent
        Dim oFirstPane As WeifenLuo.WinFormsUI.DockPane
        Dim nIndex As Int32 = 0

        ' Horizontal tiling docks each extra document below the first pane; vertical docks it to
        ' the right.
        If bHorizontal Then
            dAlignment = DockAlignment.Bottom
        Else
            dAlignment = DockAlignment.Right
        End If

        ' With no documents the loop does nothing and nPortion keeps 1.0.
        If dckPanel.Documents.Length > 0 Then
            nPortion = 1 / dckPanel.Documents.Length
        End If

        For Each oTo In dckPanel.Documents
            If bFirst Then
                oFirst = oTo
                oFirstPane = oTo.Pane
                bFirst = False
            Else
                oTo.Show(oFirstPane, dAlignment, nPortion)
                ' Each split takes a share of what is left of the first pane, so all get the same.
                nIndex += 1
                nPortion = 1 / (dckPanel.Documents.Length - nIndex)
            End If
        Next
    End Sub

    Private Sub mnuTileV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTileV.Click
        Tile(False)
    End Sub

    Private Sub mnuCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCascade.Click
        ' Do nothing
    End Sub

    Private Sub mnuArrange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArrange.Click
        ' Do nothing
    End Sub

    ''' <summary>
    ''' Moves every document into the first document's pane as tabs. nIndex counts the first
    ''' document as well, so the second goes to tab index 1, the third to 2, and so on; the last one
    ''' activated ends up in front.
    ''' </summary>
    Private Sub mnuTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTab.Click
        Dim oTo As WeifenLuo.WinFormsUI.DockContent
        Dim bFirst As Boolean = True
        Dim nPortion As Double = 1.0
        Dim oFirst As WeifenLuo.WinFormsUI.DockContent
        Dim oFirstPane As WeifenLuo.WinFormsUI.DockPane
        Dim nIndex As Int32 = 0

        If dckPanel.Documents.Length > 0 Then
            nPortion = 1 / dckPanel.Documents.Length
        End If

        For Each oTo In dckPanel.Documents
            If bFirst Then
                oFirst = oTo
                oFirstPane = oTo.Pane
                bFirst = False
            Else
                oTo.Pane = oFirstPane
                oFirstPane.SetContentIndex(oTo, nIndex)
                oTo.Activate()
            End If

            nIndex += 1
        Next
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConnect.Click

        ui.ServerManager.DoCommand(Nothing)

    End Sub

#End Region

#Region " Toolbar Updates "

    ''' <summary>
    ''' Refreshes the toolbar in four steps: reset the button tags, let an active server document
    ''' add its own mappings, set the tile and tab menus from the document count, then copy the menu
    ''' state onto every toolbar control. Errors go to the messenger, and Finally resumes the rebar
    ''' layout even after an error.
    ''' </summary>
    Public Sub updateToolbarFromMenu()
        Try
            rbRebar.SuspendLayout()

            ' Resets the tags on every refresh, so buttons mapped to Nothing stay disabled unless
            ' the active document maps them again below.
            mapToolbarToMenu()

            'Do this just in case it's cleared all the 
            'checked menu items when the toolbarwas populated.
            Dim oActiveForm As System.Windows.Forms.Form = _
                dckPanel.ActiveDocument

            If Not oActiveForm Is Nothing Then
                ' Only server documents add mappings of their own; any other active document
                ' leaves the base mapping as it is.
                If TypeOf oActiveForm Is frmDocServer Then
                    CType(oActiveForm, frmDocServer).mapToolbarToMenu(True)
                End If
            End If

            ' Menu states must be final before they are copied to the toolbar in the next call.
            updateMenuItemsFromLayout()
            updateToolbarItemsFromMenu(Me.rbRebar)

        Catch ex As Exception
            uiMessenger.RaiseMessage(gfInterface.Utils_Errors.FormatError(ex), egfMessageCodes.Error_)

        Finally
            rbRebar.ResumeLayout(False)

        End Try
    End Sub

    Private Sub updateMenuItemsFromLayout()
        ' Tiling and tabbing need at least two documents, so these items are disabled for zero or
        ' one.
        mnuTileH.Enabled = dckPanel.Documents.Length > 1
        mnuTileV.Enabled = dckPanel.Documents.Length > 1
        mnuTab.Enabled = dckPanel.Documents.Length > 1

    End Sub

    ''' <summary>
    ''' Walks the control tree recursively. A control tagged with a menu item is enabled only when
    ''' that item is both enabled and visible. A NumericUpDown is enabled only when its Tag holds an
    ''' enabled NumericUpDown, so a Nothing tag disables it.
    ''' </summary>
    Private Sub updateToolbarItemsFromMenu(ByRef oMainControl As System.Windows.Forms.Control)
        Dim oControl As System.Windows.Forms.Control
        Dim oItem As System.Windows.Forms.MenuItem
        Dim oNUD As System.Windows.Forms.NumericUpDown
        Dim oButton As System.Windows.Forms.ToolBarButton
        Dim oButtonMenu As System.Windows.Forms.MenuItem

        'Set toolbar items to the same state as the menu items:
        For Each oControl In oMainControl.Controls
            If TypeOf oControl.Tag Is MenuItem Then
                oItem = CType(oControl.Tag, MenuItem)
                oControl.Enabled = (oItem.Enabled And oItem.Visible)
            ElseIf TypeOf oControl Is NumericUpDown Then
                oNUD = CType(oControl.Tag, NumericUpDown)
                oControl.Enabled = (Not (oNUD Is Nothing) AndAlso oNUD.Enabled)
            End If

            ' Recursing into children reaches toolbars nested inside the rebar's bands.
            Me.updateToolbarItemsFromMenu(oControl)
        Next

        If TypeOf oMainControl Is ToolBar Then
            For Each oButton In CType(oMainControl, ToolBar).Buttons
                If TypeOf oButton.Tag Is MenuItem Then
                    oButtonMenu = CType(oButton.Tag, MenuItem)
                    oButton.Enabled = (oButtonMenu.Enabled And oButtonMenu.Visible)
                    ' Toggle buttons mirror the menu's check mark, and every mapped button takes
                    ' the menu text as its tooltip.
                    If oButton.Style = ToolBarButtonStyle.ToggleButton Then
                        oButton.Pushed = oButtonMenu.Checked
                    End If
                    oButton.ToolTipText = oButtonMenu.Text
                Else
                    ' Buttons with no menu item in their Tag are always disabled here.
                    oButton.Enabled = False

                End If
            Next
        End If

    End Sub

#End Region

#Region " Toolbar Handling "

    ''' <summary>
    ''' Toolbar clicks run the tagged menu item's click handler, so each action lives only in the
    ''' menu code; untagged buttons do nothing.
    ''' </summary>
    Private Sub ToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim oItem As System.Windows.Forms.MenuItem
        If TypeOf e.Button.Tag Is System.Windows.Forms.MenuItem Then
            oItem = CType(e.Button.Tag, System.Windows.Forms.MenuItem)
            oItem.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Copies the toolbar value onto the NumericUpDown stored in its Tag; with no such tag the
    ''' change goes nowhere.
    ''' </summary>
    Private Sub ToolBar_ValueChanged(ByRef nudZoom As NumericUpDown)
        If TypeOf nudZoom.Tag Is NumericUpDown Then
            Dim oItem As NumericUpDown = CType(nudZoom.Tag, NumericUpDown)
            oItem.Value = nudZoom.Value
        End If
    End Sub


    Private Sub tbServers_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbServers.ButtonClick
        ToolBar_ButtonClick(sender, e)
    End Sub

    Private Sub tbView_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbView.ButtonClick
        ToolBar_ButtonClick(sender, e)
    End Sub

    Private Sub tbZoom_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbZoom.ButtonClick
        ToolBar_ButtonClick(sender, e)
    End Sub

    Private Sub nudZoom_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudZoom.ValueChanged
        ToolBar_ValueChanged(nudZoom)
    End Sub

    ''' <summary>
    ''' Each button points at the menu item that does its work; buttons set to Nothing are disabled
    ''' by updateToolbarItemsFromMenu.
    ''' </summary>
    Private Sub mapToolbarToMenu()
        tbbConnectServer.Tag = mnuConnect
        tbbDisconnectServer.Tag = Nothing
        tbbHelp.Tag = mnuHelpManual
        tbbProperties.Tag = Nothing
        tbbRemoveServer.Tag = Nothing
        tbbRestartServer.Tag = Nothing
        tbbStopServer.Tag = Nothing
        tbbStartServer.Tag = Nothing
        tbbTileHoriz.Tag = mnuTileH
        tbbTileTabbed.Tag = mnuTab
        tbbTileVert.Tag = mnuTileV
        tbbZoom11.Tag = Nothing
        tbbZoomIn.Tag = Nothing
        tbbZoomOut.Tag = Nothing
        nudZoom.Tag = Nothing
        tbbViewLogWindow.Tag = mnuViewLogWindow
        tbbViewPreferences.Tag = mnuEditPreferences
        tbbViewToolbox.Tag = mnuViewToolbox
        tbbServerSave.Tag = Nothing
        tbbRevert.Tag = Nothing
    End Sub

#End Region

#Region " mnuView "

    Private Sub mnuViewLogWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewLogWindow.Click
        ' Passes the opposite of the current check state, so each click toggles the log window.
        ShowLog(Not mnuViewLogWindow.Checked, False)
    End Sub

    Private Sub mnuViewToolbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewToolbox.Click
        ' Relies on the plug-in manager created in StartNORROFEN; before startup this call has
        ' nothing to act on.
        ui.pluginManager.Show(Not mnuViewToolbox.Checked)
    End Sub

#End Region

#Region " Docking Methods "

    ''' <summary>
    ''' Re-runs the full toolbar refresh so the tile and tab items, and any server-document
    ''' mappings, follow the active document.
    ''' </summary>
    Private Sub dckPanel_ActiveDocumentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dckPanel.ActiveDocumentChanged
        updateToolbarFromMenu()
    End Sub

    Private Sub dckPanel_ContentRemoved(ByVal sender As Object, ByVal e As DockContentEventArgs) Handles dckPanel.ContentRemoved

        ' A removed document can drop the count below two, which disables tiling and tabbing.
        updateToolbarFromMenu()

    End Sub

#End Region

End Class
