Partial Class frmDocServer
    Inherits WeifenLuo.WinFormsUI.DockContent

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents panFlowchart As NoBackPanel
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomIn As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomOut As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShowEventHandlers As System.Windows.Forms.MenuItem
    Friend WithEvents mnuServer As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTask As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTool As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomActual As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents nudZoom As System.Windows.Forms.NumericUpDown
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents mnuServerStop As System.Windows.Forms.MenuItem
    Friend WithEvents docPrintServer As System.Drawing.Printing.PrintDocument
    Friend WithEvents mnuPrintPreview As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPageSettings As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEmailWorkload As System.Windows.Forms.MenuItem
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents mnuServerConnect As System.Windows.Forms.MenuItem
    Friend WithEvents mnuServerDisconnect As System.Windows.Forms.MenuItem
    Friend WithEvents mnuServerExclude As System.Windows.Forms.MenuItem
    Friend WithEvents mnuServerRestart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuServerStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuServerUpdate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuServerRevert As System.Windows.Forms.MenuItem
    Friend WithEvents mnuServerProperties As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDocServer))
        Me.panFlowchart = New NoBackPanel
        Me.nudZoom = New System.Windows.Forms.NumericUpDown
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuPageSettings = New System.Windows.Forms.MenuItem
        Me.mnuPrint = New System.Windows.Forms.MenuItem
        Me.mnuPrintPreview = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuZoom = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuZoomIn = New System.Windows.Forms.MenuItem
        Me.mnuZoomOut = New System.Windows.Forms.MenuItem
        Me.mnuZoomActual = New System.Windows.Forms.MenuItem
        Me.mnuShowEventHandlers = New System.Windows.Forms.MenuItem
        Me.mnuServer = New System.Windows.Forms.MenuItem
        Me.mnuServerConnect = New System.Windows.Forms.MenuItem
        Me.mnuServerDisconnect = New System.Windows.Forms.MenuItem
        Me.mnuServerExclude = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.mnuServerStart = New System.Windows.Forms.MenuItem
        Me.mnuServerStop = New System.Windows.Forms.MenuItem
        Me.mnuServerRestart = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.mnuServerUpdate = New System.Windows.Forms.MenuItem
        Me.mnuServerRevert = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.mnuServerProperties = New System.Windows.Forms.MenuItem
        Me.mnuTask = New System.Windows.Forms.MenuItem
        Me.mnuTool = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuEmailWorkload = New System.Windows.Forms.MenuItem
        Me.docPrintServer = New System.Drawing.Printing.PrintDocument
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog
        Me.panFlowchart.SuspendLayout()
        CType(Me.nudZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panFlowchart
        '
        Me.panFlowchart.AllowDrop = True
        Me.panFlowchart.AutoScroll = True
        Me.panFlowchart.AutoScrollMinSize = New System.Drawing.Size(5000, 5000)
        Me.panFlowchart.BackColor = System.Drawing.SystemColors.Window
        Me.panFlowchart.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panFlowchart.Controls.Add(Me.nudZoom)
        Me.panFlowchart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panFlowchart.Location = New System.Drawing.Point(0, 0)
        Me.panFlowchart.Name = "panFlowchart"
        Me.panFlowchart.Size = New System.Drawing.Size(646, 644)
        Me.panFlowchart.TabIndex = 2
        '
        'nudZoom
        '
        Me.nudZoom.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudZoom.Location = New System.Drawing.Point(384, 332)
        Me.nudZoom.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.nudZoom.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudZoom.Name = "nudZoom"
        Me.nudZoom.Size = New System.Drawing.Size(144, 22)
        Me.nudZoom.TabIndex = 0
        Me.nudZoom.Value = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudZoom.Visible = False
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.MenuItem1, Me.mnuServer, Me.mnuTask, Me.mnuTool, Me.MenuItem5})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPageSettings, Me.mnuPrint, Me.mnuPrintPreview})
        Me.mnuFile.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuFile.Text = "File"
        '
        'mnuPageSettings
        '
        Me.mnuPageSettings.Index = 0
        Me.mnuPageSettings.MergeOrder = 7
        Me.mnuPageSettings.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuPageSettings.Text = "Page &Settings ..."
        '
        'mnuPrint
        '
        Me.mnuPrint.Index = 1
        Me.mnuPrint.MergeOrder = 5
        Me.mnuPrint.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuPrint.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.mnuPrint.Text = "&Print ..."
        '
        'mnuPrintPreview
        '
        Me.mnuPrintPreview.Index = 2
        Me.mnuPrintPreview.MergeOrder = 6
        Me.mnuPrintPreview.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuPrintPreview.Text = "Print Pre&view ..."
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuZoom, Me.mnuShowEventHandlers})
        Me.MenuItem1.MergeOrder = 1
        Me.MenuItem1.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.MenuItem1.Text = "&View"
        '
        'mnuZoom
        '
        Me.mnuZoom.Index = 0
        Me.mnuZoom.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem3, Me.MenuItem4, Me.mnuZoomIn, Me.mnuZoomOut, Me.mnuZoomActual})
        Me.mnuZoom.Text = "&Zoom"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 0
        Me.MenuItem3.Text = "All Tasks"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "Tasks for server"
        Me.MenuItem4.Visible = False
        '
        'mnuZoomIn
        '
        Me.mnuZoomIn.Index = 2
        Me.mnuZoomIn.Text = "Zoom &In"
        '
        'mnuZoomOut
        '
        Me.mnuZoomOut.Index = 3
        Me.mnuZoomOut.Text = "Zoom &Out"
        '
        'mnuZoomActual
        '
        Me.mnuZoomActual.Index = 4
        Me.mnuZoomActual.Text = "&Actual Size"
        '
        'mnuShowEventHandlers
        '
        Me.mnuShowEventHandlers.Index = 1
        Me.mnuShowEventHandlers.Text = "&Show Event Handlers"
        '
        'mnuServer
        '
        Me.mnuServer.Index = 2
        Me.mnuServer.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuServerConnect, Me.mnuServerDisconnect, Me.mnuServerExclude, Me.MenuItem7, Me.mnuServerStart, Me.mnuServerStop, Me.mnuServerRestart, Me.MenuItem11, Me.mnuServerUpdate, Me.mnuServerRevert, Me.MenuItem16, Me.mnuServerProperties})
        Me.mnuServer.MergeOrder = 2
        Me.mnuServer.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuServer.Text = "&Server"
        '
        'mnuServerConnect
        '
        Me.mnuServerConnect.Index = 0
        Me.mnuServerConnect.Text = "Re&connect"
        '
        'mnuServerDisconnect
        '
        Me.mnuServerDisconnect.Index = 1
        Me.mnuServerDisconnect.Text = "&Disconnect"
        '
        'mnuServerExclude
        '
        Me.mnuServerExclude.Index = 2
        Me.mnuServerExclude.Text = "&Exclude"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 3
        Me.MenuItem7.Text = "-"
        '
        'mnuServerStart
        '
        Me.mnuServerStart.Index = 4
        Me.mnuServerStart.Text = "&Start"
        '
        'mnuServerStop
        '
        Me.mnuServerStop.Index = 5
        Me.mnuServerStop.Text = "S&top"
        '
        'mnuServerRestart
        '
        Me.mnuServerRestart.Index = 6
        Me.mnuServerRestart.Text = "&Restart"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 7
        Me.MenuItem11.Text = "-"
        '
        'mnuServerUpdate
        '
        Me.mnuServerUpdate.Index = 8
        Me.mnuServerUpdate.Text = "Sa&ve Tasks"
        '
        'mnuServerRevert
        '
        Me.mnuServerRevert.Index = 9
        Me.mnuServerRevert.Text = "Revert Tasks"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 10
        Me.MenuItem16.Text = "-"
        '
        'mnuServerProperties
        '
        Me.mnuServerProperties.Index = 11
        Me.mnuServerProperties.Text = "&Properties"
        '
        'mnuTask
        '
        Me.mnuTask.Index = 3
        Me.mnuTask.MergeOrder = 3
        Me.mnuTask.Text = "&Task"
        '
        'mnuTool
        '
        Me.mnuTool.Index = 4
        Me.mnuTool.MergeOrder = 4
        Me.mnuTool.Text = "&Tool"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 5
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEmailWorkload})
        Me.MenuItem5.MergeOrder = 7
        Me.MenuItem5.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.MenuItem5.Text = "Help"
        '
        'mnuEmailWorkload
        '
        Me.mnuEmailWorkload.Index = 0
        Me.mnuEmailWorkload.MergeOrder = 1
        Me.mnuEmailWorkload.Text = "Email &Workload to Support"
        '
        'docPrintServer
        '
        '
        'PageSetupDialog1
        '
        Me.PageSetupDialog1.Document = Me.docPrintServer
        '
        'PrintDialog1
        '
        Me.PrintDialog1.AllowPrintToFile = False
        Me.PrintDialog1.Document = Me.docPrintServer
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Document = Me.docPrintServer
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Location = New System.Drawing.Point(27, 35)
        Me.PrintPreviewDialog1.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialog1.Visible = False
        '
        'frmDocServer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(646, 644)
        Me.Controls.Add(Me.panFlowchart)
        Me.DockableAreas = CType((WeifenLuo.WinFormsUI.DockAreas.Float Or WeifenLuo.WinFormsUI.DockAreas.Document), WeifenLuo.WinFormsUI.DockAreas)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuMain
        Me.Name = "frmDocServer"
        Me.ShowHint = WeifenLuo.WinFormsUI.DockState.Document
        Me.ShowInTaskbar = False
        Me.Text = "Workflow"
        Me.panFlowchart.ResumeLayout(False)
        CType(Me.nudZoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
