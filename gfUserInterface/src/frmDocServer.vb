' Shows one server's workflow chart in a docked document window and passes mouse, drag-and-drop,
' menu, zoom and print actions on to the uiServer held in moServer. Painting, hit tests, layout
' and context menus all read moDrawOptions, which UpdateDrawOptions refreshes from the panel's
' scroll offset before each use, so client-area mouse points line up with the scrolled chart.
' Hover and selection live in moCurrHovered and moCurrSelected; changing either only invalidates
' the panel, and the next Paint draws both through DBPaint. While this window is active, the main
' form's toolbar buttons and zoom box are linked to this window's menu items through their Tag,
' and deactivation clears those links. Server state changes arrive from the global messenger,
' which is taken on Load and released when the window closes.
Imports System.Drawing.Drawing2D
Imports gfInterface.Utils
Imports System.Drawing.Printing
Imports gfInterface
Imports System.Windows.Forms
Imports Toolbox

Public Class frmDocServer

    ''' <summary>
    ''' Stores the server and the dock panel; ShowForm needs both, so it has to be called after
    ''' construction.
    ''' </summary>
    Public Sub New(ByVal oServer As uiServer, ByRef dckPanel As WeifenLuo.WinFormsUI.DockPanel)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        moServer = oServer
        moDockPanel = dckPanel

    End Sub

    ''' <summary>
    ''' Element under the mouse from the last hit test in HighlightMouseHover, or Nothing over empty
    ''' space.
    ''' </summary>
    Public moCurrHovered As uiElement
    ''' <summary>
    ''' Changed only through SelectElement; the context menu, the Tool menu state and the
    ''' highlighting all read it.
    ''' </summary>
    Public moCurrSelected As uiElement
    Public meLastMouseMoveArgs As MouseEventArgs
    ''' <summary>
    ''' Set in MouseDown, because Click only receives plain EventArgs with no button; Click reads it
    ''' to choose between a context menu and the properties panel.
    ''' </summary>
    Public meButtonClicked As MouseButtons
    ''' <summary>
    ''' Last point given to HighlightMouseHover, in panel client coordinates.
    ''' </summary>
    Private moMousePos As System.Drawing.PointF
    ''' <summary>
    ''' Created with the form and holds the scale factor and scroll offset used by paint, hit tests
    ''' and layout; SaveConfig and LoadConfig persist it.
    ''' </summary>
    Public moDrawOptions As New uiDrawOptions
    ''' <summary>
    ''' Replaced with a new menu on every ShowContextMenu call.
    ''' </summary>
    Private moContextMenu As uiContextMenu
    Private WithEvents moContextMenuItem As MenuItem
    Private moServer As uiServer
    Private moDockPanel As WeifenLuo.WinFormsUI.DockPanel
    ''' <summary>
    ''' Declared WithEvents, so its handlers run only after Load assigns the global messenger and
    ''' stop once CloseServerDoc sets it to Nothing.
    ''' </summary>
    Private WithEvents moMessenger As uiMessenger

#Region "Public interface"
    ''' <summary>
    ''' Docks the window as a tabbed document in the stored dock panel, uses the server name as its
    ''' caption and gives it focus.
    ''' </summary>
    Public Sub ShowForm()
        ShowHint = Global.WeifenLuo.WinFormsUI.DockState.Document
        Me.Text = moServer.Name
        Show(moDockPanel)
        Me.Focus()
    End Sub
#End Region

    ''' <summary>
    ''' Does nothing until a server is attached, and refreshes the scroll offset first so drawing
    ''' matches the current scroll position.
    ''' </summary>
    Private Sub panFlowchart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles panFlowchart.Paint
        Try

            If moServer Is Nothing Then
                Return
            End If
            UpdateDrawOptions()

            ' The clip rectangle and the current selection and hover are passed on, so
            ' highlighting is drawn here and not in UpdateHighlights.
            moServer.DBPaint(e.Graphics, panFlowchart.ClientRectangle, e.ClipRectangle, moCurrSelected, moCurrHovered, moDrawOptions)

        Catch ex As Exception
            ' Paint failures become warning messages instead of error dialogs.
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try

    End Sub

    Private Sub panFlowchart_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles panFlowchart.MouseMove
        Try

            ' Every move runs a hit test, which updates the hover highlight and the tooltip.
            HighlightMouseHover(e.X, e.Y)

        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try

    End Sub

    ''' <summary>
    ''' Click has no coordinates, so the cursor's screen position is converted to panel client
    ''' coordinates.
    ''' </summary>
    Private Sub panFlowchart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles panFlowchart.Click
        Dim oElement As uiElement
        Dim oPoint As System.Drawing.PointF

        Try

            With panFlowchart
                oPoint = Utils.PointToPointF(.PointToClient(MousePosition))
            End With

            UpdateDrawOptions()

            oElement = moServer.IsOver(oPoint, moDrawOptions)

            ' A miss selects Nothing, so a right-click on empty space clears the selection, and
            ' ShowContextMenu then shows no menu.
            SelectElement(oElement)

            If meButtonClicked = MouseButtons.Right Then

                ShowContextMenu(moCurrSelected, moServer.GetNearestTask(oPoint, moDrawOptions))

            Else
                ' A left-click refreshes the properties panel only while it is visible, and never
                ' for connection-manager elements.
                If (TypeOf oElement Is uiServerConnectionManager) = False AndAlso ui.isToolSettingsVisible Then
                    ui.ShowProperties(oElement)
                End If

            End If

        Catch ex As Exception
            ui.PresentError(ex)
        End Try

    End Sub

    Private Sub panFlowchart_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles panFlowchart.MouseDown
        Try
            ' MouseDown fires before Click, so meButtonClicked already holds this button when
            ' Click reads it.
            meButtonClicked = e.Button()
        Catch ex As Exception
            ui.PresentError(ex)
        End Try
    End Sub

    Private Sub panFlowchart_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles panFlowchart.DragEnter
        Try
            ' Only toolbox payloads are accepted at entry; DragOver then narrows the effect
            ' according to what lies under the cursor.
            If e.Data.GetDataPresent(GetType(Toolbox.ToolBoxEventArgs)) Then
                e.Effect = DragDropEffects.All
            End If

        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try
    End Sub

    Private Sub panFlowchart_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles panFlowchart.DragOver
        Dim oGraphicObject As uiElement
        Dim oData As ToolBoxEventArgs
        Dim oClientPoint As System.Drawing.Point
        Dim oPlugIn As uiPlugInClass

        Try

            With Me.panFlowchart
                ' Drag event coordinates are in screen space and must be converted before hit
                ' testing.
                oClientPoint = .PointToClient(New Point(e.X, e.Y))
            End With

            oData = e.Data.GetData(GetType(ToolBoxEventArgs))

            ' Cleared first so every case that is not accepted below shows the no-drop cursor.
            e.Effect = DragDropEffects.None

            ' Data that is not a toolbox item (a file or text) has no ToolBoxEventArgs.
            If Not oData Is Nothing AndAlso oData.ObjectReference Is Nothing = False AndAlso TypeOf oData.ObjectReference Is uiPlugInClass Then
                oPlugIn = oData.ObjectReference

                ' The hover highlight follows the drag, so the target under the cursor is drawn
                ' highlighted.
                oGraphicObject = HighlightMouseHover(oClientPoint.X, oClientPoint.Y)

                If oGraphicObject Is Nothing Then
                    ' Empty space accepts only triggers; over an element, the element decides
                    ' through CanDrop with the plug-in's IsAction flag.
                    If oPlugIn.IsTrigger = True Then
                        e.Effect = DragDropEffects.All
                    End If
                Else
                    If oGraphicObject.CanDrop(oPlugIn.IsAction) Then
                        e.Effect = DragDropEffects.All
                    End If
                End If
            End If

        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try

    End Sub

    Private Sub panFlowchart_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles panFlowchart.DragDrop
        Dim oGraphicObject As uiElement
        Dim oData As ToolBoxEventArgs
        Dim oPlugIn As uiPlugInClass
        Dim oPoint As System.Drawing.PointF

        Try

            With Me.panFlowchart
                oPoint = Utils.PointToPointF(.PointToClient(New Point(e.X, e.Y)))
            End With

            ' WinForms raises DragDrop only when DragOver left a non-None effect, which happens
            ' only for toolbox payloads.
            oData = e.Data.GetData(GetType(ToolBoxEventArgs))

            If oData.ObjectReference Is Nothing = False AndAlso TypeOf oData.ObjectReference Is uiPlugInClass Then
                oPlugIn = oData.ObjectReference
                oGraphicObject = HighlightMouseHover(oPoint.X, oPoint.Y)
                ' Empty space outside the server takes a trigger, as DragOver accepts it there.
                If oGraphicObject Is Nothing AndAlso oPlugIn.IsTrigger Then oGraphicObject = moServer
                If oGraphicObject IsNot Nothing Then
                    ' The drop target becomes the selection, so the context menu below is built
                    ' for it.
                    SelectElement(oGraphicObject)

                    If oGraphicObject.CanDrop(oPlugIn.IsAction) Then
                        ' The plug-in and the task nearest the drop point go to the context menu,
                        ' which works out what to do with the dropped item.
                        ShowContextMenu(moCurrSelected, moServer.GetNearestTask(oPoint, moDrawOptions), oPlugIn)
                    End If
                End If
            End If

        Catch ex As Exception
            ui.PresentError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Works like Click, except that empty space does nothing and the properties open whether or
    ''' not the panel is visible.
    ''' </summary>
    Private Sub panFlowchart_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles panFlowchart.DoubleClick
        Dim oElement As uiElement
        Dim oPoint As System.Drawing.PointF

        Try

            With panFlowchart
                oPoint = Utils.PointToPointF(.PointToClient(MousePosition))
            End With

            UpdateDrawOptions()

            oElement = moServer.IsOver(oPoint, moDrawOptions)

            If oElement Is Nothing = False Then
                SelectElement(oElement)

                If (TypeOf oElement Is uiServerConnectionManager) = False Then
                    ui.ShowProperties(oElement)
                End If

            End If

        Catch ex As Exception
            ui.PresentError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each main toolbar button's Tag is pointed at this window's matching menu item when bMap is
    ''' True, and cleared when it is False.
    ''' </summary>
    Public Sub mapToolbarToMenu(ByVal bMap As Boolean)
        ui.mainForm.tbbDisconnectServer.Tag = IIf(bMap, mnuServerDisconnect, Nothing)
        ui.mainForm.tbbRemoveServer.Tag = IIf(bMap, mnuServerExclude, Nothing)
        ui.mainForm.tbbStartServer.Tag = IIf(bMap, mnuServerStart, Nothing)
        ui.mainForm.tbbStopServer.Tag = IIf(bMap, mnuServerStop, Nothing)
        ui.mainForm.tbbRestartServer.Tag = IIf(bMap, mnuServerRestart, Nothing)
        ui.mainForm.tbbServerSave.Tag = IIf(bMap, mnuServerUpdate, Nothing)
        ui.mainForm.tbbRevert.Tag = IIf(bMap, mnuServerRevert, Nothing)

        ' The Tag is cleared while the range and value are copied and set again afterwards, so the
        ' copies happen while the main zoom box is linked to no window.
        ui.mainForm.nudZoom.Tag = Nothing
        ' Minimum and Maximum are copied before Value because NumericUpDown throws
        ' ArgumentOutOfRangeException for an out-of-range Value; for example, copying 200 into a
        ' box whose maximum is still 100 would fail.
        ui.mainForm.nudZoom.Minimum = nudZoom.Minimum
        ui.mainForm.nudZoom.Maximum = nudZoom.Maximum
        ui.mainForm.nudZoom.Value = nudZoom.Value
        ui.mainForm.nudZoom.Tag = IIf(bMap, nudZoom, Nothing)

        ui.mainForm.tbbZoomIn.Tag = IIf(bMap, mnuZoomIn, Nothing)
        ui.mainForm.tbbZoomOut.Tag = IIf(bMap, mnuZoomOut, Nothing)
        ui.mainForm.tbbZoom11.Tag = IIf(bMap, mnuZoomActual, Nothing)
    End Sub

    ''' <summary>
    ''' AutoScrollPosition is zero or negative once the panel is scrolled, and moDrawOptions uses it
    ''' to turn client points into chart points.
    ''' </summary>
    Public Sub UpdateDrawOptions()

        If moDrawOptions Is Nothing = False Then
            moDrawOptions.UpdateFromAutoscroll(panFlowchart.AutoScrollPosition)
        End If

    End Sub

    ''' <summary>
    ''' Returns the element under the client point, or Nothing over empty space or when no server is
    ''' attached.
    ''' </summary>
    Public Function HighlightMouseHover(ByVal xPos As Integer, ByVal yPos As Integer) As uiElement
        Dim oCurrHovered As uiElement

        Me.moMousePos = New System.Drawing.PointF(xPos, yPos)

        UpdateDrawOptions()

        If moServer Is Nothing = False Then
            oCurrHovered = moServer.IsOver(moMousePos, moDrawOptions)

            ' Only a change of hovered element does work, so moving within one element does not
            ' reset the tooltip on every mouse move.
            If Me.moCurrHovered Is oCurrHovered = False Then
                'Cancel any tooltips already visible
                ui.SetToolTip(panFlowchart, "")
                'Don't highlight the hover role if it is the same (or something else is selected) 
                If ((Me.moCurrHovered Is oCurrHovered = False) AndAlso (oCurrHovered Is Me.moCurrSelected And oCurrHovered IsNot Nothing) = False) Then

                    If moCurrHovered Is Nothing = False AndAlso Me.moCurrHovered Is Me.moCurrSelected = False Then
                        UpdateHighlights(moCurrHovered, moCurrSelected, Nothing)
                    End If

                    Me.moCurrHovered = oCurrHovered

                    If oCurrHovered Is Nothing = False Then
                        Dim sToolTip As String
                        UpdateHighlights(oCurrHovered, Me.moCurrSelected, Me.moCurrHovered)
                        sToolTip = Me.moCurrHovered.Label
                        ' The element's Comment must not be Nothing; a non-empty comment goes on a
                        ' second tooltip line under the label.
                        If oCurrHovered.Comment.Length > 0 Then
                            sToolTip &= vbCrLf & moCurrHovered.Comment
                        End If
                        ui.SetToolTip(panFlowchart, sToolTip)
                    End If
                End If
            End If

            Return oCurrHovered
        End If
    End Function

    ''' <summary>
    ''' Invalidates the whole panel; Paint then draws the highlights from moCurrSelected and
    ''' moCurrHovered.
    ''' </summary>
    Public Sub UpdateHighlights(ByRef oBaseElement As uiElement, ByVal oSelected As uiElement, ByVal oHovered As uiElement)
        Me.panFlowchart.Invalidate()
    End Sub

    ''' <summary>
    ''' Passing Nothing clears the selection and leaves the menus as they are; a non-null element
    ''' enables the menus and repaints.
    ''' </summary>
    Public Function SelectElement(ByRef oNewSelection As uiElement)
        If moCurrSelected Is Nothing = False Then
            UpdateHighlights(moCurrSelected, Nothing, moCurrHovered)
        End If
        moCurrSelected = oNewSelection

        If moCurrSelected Is Nothing = False Then
            ShowMenuOptions()
            UpdateHighlights(moCurrSelected, Me.moCurrSelected, Me.moCurrHovered)
        End If
    End Function

    Private Sub mnuShowEventHandlers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShowEventHandlers.Click
        Try

            ' Toggles the drawing; the setting is global and not held per document, so each
            ' document's check mark is set from it as the document's menu is shown.
            ui.draw_eventhandlers = Not ui.draw_eventhandlers
            mnuShowEventHandlers.Checked = ui.draw_eventhandlers
            panFlowchart.Invalidate()

        Catch ex As Exception
            ui.PresentError(ex)
        End Try
    End Sub

    Private Sub mnuZoomIN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuZoomIn.Click
        Try
            ' Acts on the main form's shared zoom box and skips the step if it would go past the
            ' limit; for example, with value 190, increment 20 and maximum 200, the value stays at
            ' 190 and is not clamped.
            With ui.mainForm.nudZoom
                If .Value + .Increment <= .Maximum Then .Value = .Value + .Increment
            End With
        Catch ex As Exception
            ui.PresentError(ex)
        End Try
    End Sub

    Private Sub mnuZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuZoomOut.Click
        Try
            With ui.mainForm.nudZoom
                If .Value - .Increment >= .Minimum Then .Value = .Value - .Increment
            End With
        Catch ex As Exception
            ui.PresentError(ex)
        End Try
    End Sub

    Private Sub mnuZoomActual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuZoomActual.Click
        Try
            ' 100 gives a scale factor of 1, because nudZoom_ValueChanged divides the box value by
            ' 100.
            ui.mainForm.nudZoom.Value = 100
        Catch ex As Exception
            ui.PresentError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the scale and recalculates the layout so the panel's scroll area matches the new size.
    ''' </summary>
    Private Sub Zoom(ByVal sngScaleFactor As Single)
        If moServer Is Nothing Or Me.moDrawOptions Is Nothing Then Return

        moDrawOptions.ScaleFactor = sngScaleFactor
        RedrawWorkflows(True)
    End Sub

    Private Sub mnuTask_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTask.Click
        Try
            Dim oTask As uiTask = Nothing
            ' With nothing selected, the menu is built for the server itself in main-menu mode;
            ' otherwise it is built for the selection's parent task, and a Nothing parent shows no
            ' menu.
            If moCurrSelected Is Nothing Then
                ShowContextMenu(moServer, Nothing, Nothing, True)
            Else
                ShowContextMenu(moCurrSelected.ParentTask, Nothing)
            End If

        Catch ex As Exception
            ui.PresentError(ex)
        End Try

    End Sub

    Private Sub mnuTool_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTool.Click
        Try
            If moCurrSelected Is Nothing = False Then
                ShowContextMenu(moCurrSelected, Nothing)
            End If
        Catch ex As Exception
            ui.PresentError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh menu for a non-null selection on every call; a Nothing selection shows
    ''' nothing.
    ''' </summary>
    Public Sub ShowContextMenu(ByRef oCurrSelection As uiElement, ByRef oNearestTask As uiTask, Optional ByVal oPlugIn As uiPlugInClass = Nothing, Optional ByVal bMainMenu As Boolean = False)
        If oCurrSelection Is Nothing = False Then

            moContextMenu = Nothing
            If oCurrSelection Is Nothing = False Then
                moContextMenu = New uiContextMenu(oCurrSelection, oPlugIn, oCurrSelection.ParentServer, panFlowchart, oNearestTask, bMainMenu)
            End If

            'Adjust menu display to be within client area. It defaults to being displayed to way the mouse is facing
            Dim oPoint As Point = panFlowchart.PointToClient(MousePosition())

            Dim oRectangle As Rectangle = panFlowchart.DisplayRectangle

            ' When the cursor lies outside the panel's display rectangle, for example after
            ' opening the menu from the menu bar, Y is moved to the top of the main form's rebar,
            ' mapped into this form's client coordinates.
            If oRectangle.Contains(oPoint) = False Then
                With PointToClient(ui.mainForm.PointToScreen(New Point(0, ui.mainForm.rbRebar.Top)))
                    oPoint.Y = .Y
                End With

            End If

            ' The menu is then shifted 10 pixels left of the chosen point.
            oPoint.X = oPoint.X - 10

            moContextMenu.Show(panFlowchart, oPoint)

        End If
    End Sub

    ''' <summary>
    ''' Server and Task menus are always enabled here, Tool only when the selection is a uiTool, and
    ''' the check mark follows the global event-handler setting.
    ''' </summary>
    Private Sub ShowMenuOptions()
        mnuServer.Enabled = True
        mnuTask.Enabled = True
        mnuShowEventHandlers.Checked = ui.draw_eventhandlers

        If TypeOf moCurrSelected Is uiTool Then
            mnuTool.Enabled = True
        Else
            mnuTool.Enabled = False
        End If
    End Sub

    Public Sub StateChanged(ByVal oElementGUID As Guid, ByVal eState As server_states)

        Try

            ' The messenger is global, so events for other servers are ignored; moServer must be
            ' set before any event arrives.
            If oElementGUID.Equals(moServer.ID) = False Then Return

            Dim bRedraw As Boolean = False

            Dim eMsgType As egfMessageCodes = egfMessageCodes.Information
            ' Connected and started log as information, disconnected and stopped as warnings, and
            ' any other state keeps the Information default.
            Select Case eState
                Case server_states.connected, server_states.started
                    eMsgType = egfMessageCodes.Information
                Case server_states.disconnected, server_states.stopped
                    eMsgType = egfMessageCodes.gfWarning
            End Select

            'Log that the server state has changed
            If eState <> server_states.tasks_changed Then ui.LogMessage(oElementGUID, ToTitleCase(GetEnumName(eState)), eMsgType)

            ' Start and stop bring the log into view; every state, tasks_changed included, still
            ' reaches the menu refresh and the full redraw below.
            Select Case eState
                Case server_states.stopped, server_states.started
                    ui.ShowLog(True, True)
                Case server_states.connected, server_states.disconnected, server_states.tasks_changed
                    bRedraw = True
            End Select

            ShowMenuOptions()

            RedrawWorkflows(True)


        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try

    End Sub



    ''' <summary>
    ''' The server recomputes element positions, and the size of the returned rectangle becomes the
    ''' panel's scrollable area before the repaint.
    ''' </summary>
    Public Sub RedrawWorkflows(ByVal bRecalculate As Boolean)
        Dim oSize As size

        oSize = moServer.CalculatePositions().Size.ToSize()
        moDrawOptions.setPanel(panFlowchart, oSize)
        panFlowchart.Invalidate()

    End Sub

    Private Sub nudZoom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudZoom.ValueChanged
        Try
            If Me.moDrawOptions Is Nothing Or Me.moServer Is Nothing Then Return

            ' The box value is a percentage, for example 150 becomes a scale of 1.5, and it is
            ' applied only while the current scale is below 10.
            If moDrawOptions.ScaleFactor < 10 Then
                Me.Zoom(Convert.ToSingle(nudZoom.Value / 100))
            End If
        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try
    End Sub

    Private Sub panFlowchart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles panFlowchart.Resize
        panFlowchart.Invalidate()
    End Sub

    ''' <summary>
    ''' Activated and MdiChildActivate both relink the shared toolbar to this window and refresh the
    ''' menu states.
    ''' </summary>
    Private Sub frmDocServer_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        mapToolbarToMenu(True)
        ShowMenuOptions()
    End Sub

    Private Sub frmDocServer_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        mapToolbarToMenu(False)
    End Sub

    Private Sub frmDocServer_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MdiChildActivate
        mapToolbarToMenu(True)
        ShowMenuOptions()
    End Sub

    ''' <summary>
    ''' The messenger may raise this for any server; StateChanged filters by ID.
    ''' </summary>
    Private Sub moMessenger_gfServerStateChanged(ByVal oElementGUID As System.Guid, ByVal eNewState As server_states) Handles moMessenger.gfServerStateChanged
        Try

            StateChanged(oElementGUID, eNewState)
        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try
    End Sub

    Private Sub moMessenger_gfRepaintElement(ByVal oElementGUID As System.Guid) Handles moMessenger.gfRepaintElement
        Try

            ' Any element ID, Guid.Empty included, repaints the whole chart.
            If oElementGUID.Equals(Guid.Empty) Then
                Me.panFlowchart.Invalidate()
            Else
                Me.panFlowchart.Invalidate()
            End If

        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try

    End Sub

    ''' <summary>
    ''' Every close excludes the server, including the one started from mnuServerExclude, and the
    ''' cancel flag is not consulted.
    ''' </summary>
    Private Sub frmDocServer_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        CloseServerDoc()
    End Sub

    Private Sub mnuServerStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuServerStart.Click
        moServer.StartServer()
    End Sub

    Private Sub mnuServerStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuServerStop.Click
        moServer.StopServer()
    End Sub

    Private Sub mnuServerRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuServerRestart.Click
        moServer.RestartServer()
    End Sub

    Private Sub mnuServerConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuServerConnect.Click
        moServer.Connect()
        ' The menu item state is changed before the main form rebuilds its toolbar from the menus,
        ' so the toolbar shows the new state.
        mnuServerDisconnect.Enabled = True
        ui.mainForm.updateToolbarFromMenu()
    End Sub

    Private Sub mnuServerDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuServerDisconnect.Click
        moServer.Disconnect(False)
        mnuServerDisconnect.Enabled = False
        ui.mainForm.updateToolbarFromMenu()
    End Sub

    Private Sub mnuServerExclude_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuServerExclude.Click
        Me.Close()
    End Sub

    Private Sub CloseServerDoc()
        ' The global messenger outlives this window: its handlers are let go of as it closes.
        moMessenger = Nothing
        ' Releasing the messenger first means no state or repaint events reach this window while
        ' the server is being excluded.
        moServer.ExcludeServer()
        ui.mainForm.updateToolbarFromMenu()
    End Sub

    Private Sub mnuServerUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuServerUpdate.Click
        moServer.UpdateServer()
    End Sub

    Private Sub mnuServerRevert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuServerRevert.Click
        moServer.RevertToServerWorkload()
    End Sub

    Private Sub mnuServerProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuServerProperties.Click
        moServer.ParentServer.ShowProperties(moServer)
    End Sub

    Private Sub mnuEmailWorkload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEmailWorkload.Click
        Try
            ' The encoded XML is placed on the clipboard and also in the mail body.
            Dim xml As String = moServer.getXML()

            'Encode the xml to be suitable for emails: spaces as %20, as mail clients keep a + as it is
            xml = System.Web.HttpUtility.UrlEncode(xml).Replace("+", "%20")

            Clipboard.SetDataObject(xml)

            ShellOpen("Mailto:support@workflow-vendor.example?subject=NORROFEN " + ui.Version + " workflow &body=Server workload  " + moServer.Name + ":" + xml)
        Catch ex As Exception
            uiMessenger.RaiseMessage(Utils_Errors.FormatError(ex), egfMessageCodes.gfWarning)
        End Try
    End Sub

    Private Sub mnuPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPrint.Click
        ' Under Mono the dialog's OK wraps the document's controller, and the preview only installs
        ' its own where no such wrapper is there: each puts the one it found back.
        Dim oController As PrintController = docPrintServer.PrintController
        If PrintDialog1.ShowDialog(Me) = DialogResult.OK Then
            PrintDialog1.Document.Print()
        End If
        docPrintServer.PrintController = oController
    End Sub

    Private Sub docPrintServer_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles docPrintServer.PrintPage
        ' The server draws the whole workload inside the page margins, so it always prints as a
        ' single page.
        moServer.Print(e.Graphics, e.MarginBounds)
        e.HasMorePages = False
    End Sub

    Private Sub mnuPrintPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPrintPreview.Click
        Dim oController As PrintController = docPrintServer.PrintController
        If PrintPreviewDialog1.ShowDialog(Me) = DialogResult.OK Then
            PrintDialog1.Document.Print()
        End If
        docPrintServer.PrintController = oController
    End Sub

    Private Sub mnuPageSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPageSettings.Click
        PageSetupDialog1.ShowDialog()
    End Sub

    Public Sub SaveConfig(ByRef xmlWriter As Xml.XmlTextWriter)
        ' Only the draw options, such as the scale, are written for this window.
        moDrawOptions.SaveConfig(xmlWriter)
    End Sub

    Public Sub LoadConfig(ByRef oServerConfig As Xml.XmlNode)
        moDrawOptions.LoadConfig(oServerConfig)
        ' For example, a loaded scale of 0.75 sets the box to 75, which raises ValueChanged and
        ' runs Zoom with the recalculated layout; a scale outside the box's range throws.
        nudZoom.Value = Me.moDrawOptions.ScaleFactor * 100
    End Sub

    Private Sub frmDocServer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Handlers attach only from this point on, so the window receives no messenger events
        ' before Load.
        moMessenger = uiMessenger.getGlobalMessenger
    End Sub
End Class
