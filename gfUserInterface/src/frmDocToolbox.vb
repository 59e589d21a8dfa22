''' <summary>
''' Hosts toolbox group panes in a dock panel and keeps the main window's toolbox menu and toolbar
''' in step with where the form is docked. AddPane shows a named pane in the panel, then re-sorts
''' the panel's contents by caption with ToolboxPaneComparer. After initialisation, the toolbox
''' counts as displayed only when docked left or right.
''' </summary>
Public Class frmDocToolbox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Function AddPane(ByVal sGroup As String) As frmDocToolboxPane
        Try
            Dim oPane As New frmDocToolboxPane
            oPane.Text = sGroup
            oPane.TabAlignment = WeifenLuo.WinFormsUI.DocumentTabAlignment.Top
            oPane.Show(Me.toolsdockPanel)
            ' Re-sorting after every add keeps groups in caption order, whatever order they were
            ' added in.
            Me.toolsdockPanel.SortContents(New ToolboxPaneComparer())
            Me.Invalidate()
            Return oPane
        Catch ex As Exception
            ' On failure the error is reported and the function returns Nothing.
            uiMessenger.RaiseError(ex, "Error adding toolbox group")
        End Try
    End Function

    Private Sub frmDocToolbox_DockStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DockStateChanged
        If ui.IsInitialising Then Exit Sub

        ' Floating, hidden, or docked top or bottom all count as not displayed.
        If Me.DockState = WeifenLuo.WinFormsUI.DockState.DockLeft Or Me.DockState = WeifenLuo.WinFormsUI.DockState.DockRight Then
            ui.display_toolbox = True
        Else
            ui.display_toolbox = False
        End If
        ui.mainForm.mnuViewToolbox.Checked = ui.display_toolbox
        ui.mainForm.updateToolbarFromMenu()
    End Sub
End Class

Public Class ToolboxPaneComparer : Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        If TypeOf x Is frmDocToolboxPane And TypeOf y Is frmDocToolboxPane Then
            Dim oPaneX, oPaneY As frmDocToolboxPane
            oPaneX = CType(x, frmDocToolboxPane)
            oPaneY = CType(y, frmDocToolboxPane)
            Compare = String.Compare(oPaneX.Text, oPaneY.Text)
        Else
            ' Anything that is not a pane compares equal, so the sort gives it no particular
            ' order.
            Compare = 0
        End If
    End Function
End Class
