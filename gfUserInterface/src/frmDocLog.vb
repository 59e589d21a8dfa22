' Docked window that lists log entries in an owner-drawn list and colours each entry by its
' message code. A single click asks the clicked LogItem to select its element. A double click does
' the same and then passes the list and index to ExtendedErrorHandler.ShowLogMessage. Docking
' changes are copied into the shared ui state, the View menu's log-window check and the toolbar.
Imports gfInterface

Public Class frmDocLog
    Inherits WeifenLuo.WinFormsUI.DockContent

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Paints one entry: the background first, then the text in a brush chosen from MessageCode.
    ''' Any exception raised while drawing is discarded, so a paint failure never leaves this
    ''' handler.
    ''' </summary>
    Private Sub lstInfo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstInfo.DrawItem
        Dim bSpecial As Boolean = False
        Dim drawBrush As System.Drawing.Brush
        Dim oItem As LogItem
        Dim sText As String
        Try
            e.DrawBackground()
            sText = ""
            ' An index of -1 means there is no item to draw, so only the background is painted.
            If e.Index > -1 Then
                If e.Index < lstInfo.Items.Count Then
                    oItem = lstInfo.Items.Item(e.Index)
                    sText = oItem.Text
                Else
                    oItem = Nothing
                End If
                Select Case oItem.MessageCode
                    Case egfMessageCodes.gfWarning
                        drawBrush = System.Drawing.Brushes.Orange
                        bSpecial = True
                    Case egfMessageCodes.Error_
                        drawBrush = System.Drawing.Brushes.Red
                        bSpecial = True
                    Case egfMessageCodes.Debug
                        drawBrush = System.Drawing.Brushes.Gray
                        bSpecial = True
                    Case egfMessageCodes.action_completion
                        drawBrush = System.Drawing.Brushes.Green
                        bSpecial = True
                    Case Else
                        ' Ordinary messages are drawn white on the highlighted selection
                        ' background and black otherwise, so they stay readable in both states.
                        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                            drawBrush = System.Drawing.Brushes.White
                        Else
                            drawBrush = System.Drawing.Brushes.Black
                        End If
                End Select
                e.DrawFocusRectangle()
                e.Graphics.DrawString(sText, e.Font, drawBrush, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lstInfo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstInfo.DoubleClick
        Dim index As Integer
        Dim item As LogItem = Nothing
        ' MousePosition is in screen coordinates, so it is converted to list client coordinates
        ' before hit-testing.
        index = lstInfo.IndexFromPoint(lstInfo.PointToClient(Control.MousePosition))
        If index >= 0 And index <= lstInfo.Items.Count Then
            item = DirectCast(lstInfo.Items(index), LogItem)
            If Not item Is Nothing Then item.SelectElement()

            ExtendedErrorHandler.ShowLogMessage("NORROFEN Log", lstInfo, index, Nothing, Nothing)
        End If
    End Sub

    Private Sub frmDocLog_DockStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DockStateChanged
        ' Nothing is updated while ui is initialising, so docking done then leaves
        ' display_log_window and the menu unchanged.
        If Not ui.IsInitialising Then
            ' The window counts as shown only when docked at the top or bottom. Any other dock
            ' state sets display_log_window to False.
            If Me.DockState = Global.WeifenLuo.WinFormsUI.DockState.DockBottom Or Me.DockState = Global.WeifenLuo.WinFormsUI.DockState.DockTop Then
                ui.display_log_window = True
            Else
                ui.display_log_window = False
            End If
            ' The menu check is set first and the toolbar is refreshed from the menu afterwards.
            ui.mainForm.mnuViewLogWindow.Checked = ui.display_log_window
            ui.mainForm.updateToolbarFromMenu()
        End If
    End Sub

    ''' <summary>
    ''' Same hit-test as the double click, but it only selects the element and opens no message
    ''' view.
    ''' </summary>
    Private Sub lstInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstInfo.Click
        Dim index As Integer
        Dim item As LogItem = Nothing
        index = lstInfo.IndexFromPoint(lstInfo.PointToClient(Control.MousePosition))
        If index >= 0 And index <= lstInfo.Items.Count Then
            item = DirectCast(lstInfo.Items(index), LogItem)
            If Not item Is Nothing Then item.SelectElement()
        End If

    End Sub

End Class
