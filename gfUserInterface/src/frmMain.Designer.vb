Partial Class frmMain
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents dckPanel As WeifenLuo.WinFormsUI.DockPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWindow As System.Windows.Forms.MenuItem
    Friend WithEvents bndView As RebarDotNet.BandWrapper
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditPreferences As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConnect As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile1 As System.Windows.Forms.MenuItem
    Friend WithEvents timBlinker As System.Windows.Forms.Timer
    Friend WithEvents StatusBar As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Public WithEvents bndServers As RebarDotNet.BandWrapper
    Friend WithEvents tbServers As System.Windows.Forms.ToolBar
    Friend WithEvents ilstToolbarIcons As System.Windows.Forms.ImageList
    Friend WithEvents mnuTab As System.Windows.Forms.MenuItem
    Public WithEvents rbRebar As RebarDotNet.RebarWrapper
    Friend WithEvents tbbRevert As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbServerSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents nudZoom As System.Windows.Forms.NumericUpDown
    Friend WithEvents ToolBarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbViewPreferences As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents tbbViewLogWindow As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbViewToolbox As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuViewToolbox As System.Windows.Forms.MenuItem
    Friend WithEvents mnuArrange As System.Windows.Forms.MenuItem
    Friend WithEvents tbbConnectServer As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuCascade As System.Windows.Forms.MenuItem
    Friend WithEvents tbbDisconnectServer As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuViewLogWindow As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTileV As System.Windows.Forms.MenuItem
    Friend WithEvents lblZoom As System.Windows.Forms.Label
    Friend WithEvents tbbRemoveServer As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbView As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents lblZoomPC As System.Windows.Forms.Label
    Friend WithEvents tbbZoom11 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpToolbox As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView3 As System.Windows.Forms.MenuItem
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents tbbZoomOut As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuSaveDesigner As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpManual As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpSolutions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpSupport As System.Windows.Forms.MenuItem
    Friend WithEvents tbbZoomIn As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuHelpWebsite As System.Windows.Forms.MenuItem
    Friend WithEvents tbZoom As System.Windows.Forms.ToolBar
    Friend WithEvents tbbProperties As System.Windows.Forms.ToolBarButton
    Friend WithEvents VisualStyleProvider1 As Skybound.VisualStyles.VisualStyleProvider
    Friend WithEvents tbbHelp As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton12 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbStartServer As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbTileTabbed As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbStopServer As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbRestartServer As System.Windows.Forms.ToolBarButton
    Friend WithEvents panTools As System.Windows.Forms.Panel
    Friend WithEvents tbbTileVert As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuHelpEnhancements As System.Windows.Forms.MenuItem
    Friend WithEvents bndZoom As RebarDotNet.BandWrapper
    Friend WithEvents ToolBarButton11 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuTileH As System.Windows.Forms.MenuItem
    Friend WithEvents tbbTileHoriz As System.Windows.Forms.ToolBarButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.dckPanel = New WeifenLuo.WinFormsUI.DockPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuSave = New System.Windows.Forms.MenuItem
        Me.mnuSaveDesigner = New System.Windows.Forms.MenuItem
        Me.mnuFile1 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.mnuEditPreferences = New System.Windows.Forms.MenuItem
        Me.mnuViewLogWindow = New System.Windows.Forms.MenuItem
        Me.mnuViewToolbox = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuConnect = New System.Windows.Forms.MenuItem
        Me.mnuWindow = New System.Windows.Forms.MenuItem
        Me.mnuTileH = New System.Windows.Forms.MenuItem
        Me.mnuTileV = New System.Windows.Forms.MenuItem
        Me.mnuCascade = New System.Windows.Forms.MenuItem
        Me.mnuArrange = New System.Windows.Forms.MenuItem
        Me.mnuTab = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuHelpManual = New System.Windows.Forms.MenuItem
        Me.mnuHelpSolutions = New System.Windows.Forms.MenuItem
        Me.mnuHelpSupport = New System.Windows.Forms.MenuItem
        Me.mnuHelpWebsite = New System.Windows.Forms.MenuItem
        Me.mnuHelpEnhancements = New System.Windows.Forms.MenuItem
        Me.mnuHelpToolbox = New System.Windows.Forms.MenuItem
        Me.mnuView3 = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.ilstToolbarIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.timBlinker = New System.Windows.Forms.Timer(Me.components)
        Me.StatusBar = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbRebar = New RebarDotNet.RebarWrapper
        Me.bndServers = New RebarDotNet.BandWrapper
        Me.tbServers = New System.Windows.Forms.ToolBar
        Me.tbbConnectServer = New System.Windows.Forms.ToolBarButton
        Me.tbbDisconnectServer = New System.Windows.Forms.ToolBarButton
        Me.tbbRemoveServer = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.tbbStartServer = New System.Windows.Forms.ToolBarButton
        Me.tbbStopServer = New System.Windows.Forms.ToolBarButton
        Me.tbbRestartServer = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.tbbServerSave = New System.Windows.Forms.ToolBarButton
        Me.tbbRevert = New System.Windows.Forms.ToolBarButton
        Me.bndView = New RebarDotNet.BandWrapper
        Me.tbView = New System.Windows.Forms.ToolBar
        Me.tbbTileHoriz = New System.Windows.Forms.ToolBarButton
        Me.tbbTileVert = New System.Windows.Forms.ToolBarButton
        Me.tbbTileTabbed = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton12 = New System.Windows.Forms.ToolBarButton
        Me.tbbHelp = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton11 = New System.Windows.Forms.ToolBarButton
        Me.tbbViewPreferences = New System.Windows.Forms.ToolBarButton
        Me.tbbViewToolbox = New System.Windows.Forms.ToolBarButton
        Me.tbbViewLogWindow = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.tbbProperties = New System.Windows.Forms.ToolBarButton
        Me.bndZoom = New RebarDotNet.BandWrapper
        Me.panTools = New System.Windows.Forms.Panel
        Me.tbZoom = New System.Windows.Forms.ToolBar
        Me.tbbZoomIn = New System.Windows.Forms.ToolBarButton
        Me.tbbZoomOut = New System.Windows.Forms.ToolBarButton
        Me.tbbZoom11 = New System.Windows.Forms.ToolBarButton
        Me.lblZoomPC = New System.Windows.Forms.Label
        Me.nudZoom = New System.Windows.Forms.NumericUpDown
        Me.lblZoom = New System.Windows.Forms.Label
        Me.VisualStyleProvider1 = New Skybound.VisualStyles.VisualStyleProvider
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.rbRebar.SuspendLayout()
        Me.panTools.SuspendLayout()
        CType(Me.nudZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dckPanel
        '
        Me.dckPanel.ActiveAutoHideContent = Nothing
        Me.dckPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dckPanel.DockLeftPortion = 0.18
        Me.dckPanel.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dckPanel.Location = New System.Drawing.Point(0, 0)
        Me.dckPanel.Name = "dckPanel"
        Me.dckPanel.Size = New System.Drawing.Size(976, 671)
        Me.dckPanel.TabIndex = 49
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.dckPanel, True)
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuView, Me.MenuItem2, Me.mnuWindow, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSave, Me.mnuFile1, Me.mnuExit})
        Me.mnuFile.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuFile.Text = "&File"
        '
        'mnuSave
        '
        Me.mnuSave.Index = 0
        Me.mnuSave.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSaveDesigner})
        Me.mnuSave.Text = "&Save"
        '
        'mnuSaveDesigner
        '
        Me.mnuSaveDesigner.Index = 0
        Me.mnuSaveDesigner.Text = "Visual Designer &Settings"
        '
        'mnuFile1
        '
        Me.mnuFile1.Index = 1
        Me.mnuFile1.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 2
        Me.mnuExit.MergeOrder = 10
        Me.mnuExit.Text = "E&xit"
        '
        'mnuView
        '
        Me.mnuView.Index = 1
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditPreferences, Me.mnuViewLogWindow, Me.mnuViewToolbox})
        Me.mnuView.MergeOrder = 1
        Me.mnuView.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuView.Text = "&View"
        '
        'mnuEditPreferences
        '
        Me.mnuEditPreferences.Index = 0
        Me.mnuEditPreferences.MergeOrder = 3
        Me.mnuEditPreferences.Text = "&Preferences..."
        '
        'mnuViewLogWindow
        '
        Me.mnuViewLogWindow.Checked = True
        Me.mnuViewLogWindow.Index = 1
        Me.mnuViewLogWindow.Text = "&Log Window"
        '
        'mnuViewToolbox
        '
        Me.mnuViewToolbox.Checked = True
        Me.mnuViewToolbox.Index = 2
        Me.mnuViewToolbox.Text = "&Toolbox"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuConnect})
        Me.MenuItem2.MergeOrder = 2
        Me.MenuItem2.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.MenuItem2.Text = "Server"
        '
        'mnuConnect
        '
        Me.mnuConnect.Index = 0
        Me.mnuConnect.Text = "New &Connection"
        '
        'mnuWindow
        '
        Me.mnuWindow.Index = 3
        Me.mnuWindow.MdiList = True
        Me.mnuWindow.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTileH, Me.mnuTileV, Me.mnuCascade, Me.mnuArrange, Me.mnuTab})
        Me.mnuWindow.MergeOrder = 6
        Me.mnuWindow.Text = "&Window"
        '
        'mnuTileH
        '
        Me.mnuTileH.Index = 0
        Me.mnuTileH.Text = "Tile &Horizontally"
        '
        'mnuTileV
        '
        Me.mnuTileV.Index = 1
        Me.mnuTileV.Text = "Tile &Vertically"
        '
        'mnuCascade
        '
        Me.mnuCascade.Index = 2
        Me.mnuCascade.Text = "&Cascade"
        Me.mnuCascade.Visible = False
        '
        'mnuArrange
        '
        Me.mnuArrange.Index = 3
        Me.mnuArrange.Text = "Arrange &Icons"
        Me.mnuArrange.Visible = False
        '
        'mnuTab
        '
        Me.mnuTab.Index = 4
        Me.mnuTab.Text = "&Tab View"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 4
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpManual, Me.mnuHelpSolutions, Me.mnuHelpSupport, Me.mnuHelpWebsite, Me.mnuHelpEnhancements, Me.mnuHelpToolbox, Me.mnuView3, Me.mnuAbout})
        Me.mnuHelp.MergeOrder = 7
        Me.mnuHelp.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpManual
        '
        Me.mnuHelpManual.Index = 0
        Me.mnuHelpManual.Text = "NORROFEN &Manual"
        '
        'mnuHelpSolutions
        '
        Me.mnuHelpSolutions.Index = 1
        Me.mnuHelpSolutions.Text = "Online &Solutions Directory"
        '
        'mnuHelpSupport
        '
        Me.mnuHelpSupport.Index = 2
        Me.mnuHelpSupport.Text = "Contact &Helpdesk via email"
        '
        'mnuHelpWebsite
        '
        Me.mnuHelpWebsite.Index = 3
        Me.mnuHelpWebsite.Text = "&Visit BelveTia.com"
        '
        'mnuHelpEnhancements
        '
        Me.mnuHelpEnhancements.Index = 4
        Me.mnuHelpEnhancements.Text = "View Recent &Enhancements Online"
        '
        'mnuHelpToolbox
        '
        Me.mnuHelpToolbox.Index = 5
        Me.mnuHelpToolbox.MergeOrder = 1
        Me.mnuHelpToolbox.Text = "&Toolbox Helper"
        '
        'mnuView3
        '
        Me.mnuView3.Index = 6
        Me.mnuView3.MergeOrder = 2
        Me.mnuView3.Text = "-"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 7
        Me.mnuAbout.MergeOrder = 2
        Me.mnuAbout.Text = "&About"
        '
        'ilstToolbarIcons
        '
        Me.ilstToolbarIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilstToolbarIcons.ImageStream = CType(resources.GetObject("ilstToolbarIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilstToolbarIcons.TransparentColor = System.Drawing.SystemColors.Control
        '
        'timBlinker
        '
        Me.timBlinker.Enabled = True
        Me.timBlinker.Interval = 50
        '
        'StatusBar
        '
        Me.StatusBar.Location = New System.Drawing.Point(0, 652)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
        Me.StatusBar.ShowPanels = True
        Me.StatusBar.Size = New System.Drawing.Size(976, 19)
        Me.StatusBar.TabIndex = 46
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Text = "Loading - Please Wait"
        Me.StatusBarPanel1.Width = 1000
        '
        'ttMain
        '
        Me.ttMain.AutoPopDelay = 4000
        Me.ttMain.InitialDelay = 500
        Me.ttMain.ReshowDelay = 100
        '
        'rbRebar
        '
        Me.rbRebar.Bands.Add(Me.bndServers)
        Me.rbRebar.Bands.Add(Me.bndView)
        Me.rbRebar.Bands.Add(Me.bndZoom)
        Me.rbRebar.Controls.Add(Me.tbServers)
        Me.rbRebar.Controls.Add(Me.tbView)
        Me.rbRebar.Controls.Add(Me.panTools)
        Me.rbRebar.Dock = System.Windows.Forms.DockStyle.Top
        Me.rbRebar.ImageList = Me.ilstToolbarIcons
        Me.rbRebar.Location = New System.Drawing.Point(0, 0)
        Me.rbRebar.Name = "rbRebar"
        Me.rbRebar.Size = New System.Drawing.Size(976, 32)
        Me.rbRebar.TabIndex = 51
        '
        'bndServers
        '
        Me.bndServers.Caption = "Servers"
        Me.bndServers.Child = Me.tbServers
        Me.bndServers.Header = -1
        Me.bndServers.IdealWidth = 250
        Me.bndServers.Integral = 1
        Me.bndServers.Key = "servers"
        Me.bndServers.MaxHeight = 0
        Me.bndServers.MinWidth = 250
        Me.bndServers.ShowCaption = False
        '
        'tbServers
        '
        Me.tbServers.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbServers.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbConnectServer, Me.tbbDisconnectServer, Me.tbbRemoveServer, Me.ToolBarButton4, Me.tbbStartServer, Me.tbbStopServer, Me.tbbRestartServer, Me.ToolBarButton1, Me.tbbServerSave, Me.tbbRevert})
        Me.tbServers.Divider = False
        Me.tbServers.Dock = System.Windows.Forms.DockStyle.None
        Me.tbServers.DropDownArrows = True
        Me.tbServers.ImageList = Me.ilstToolbarIcons
        Me.tbServers.Location = New System.Drawing.Point(9, 2)
        Me.tbServers.Name = "tbServers"
        Me.tbServers.ShowToolTips = True
        Me.tbServers.Size = New System.Drawing.Size(479, 26)
        Me.tbServers.TabIndex = 53
        '
        'tbbConnectServer
        '
        Me.tbbConnectServer.ImageIndex = 0
        '
        'tbbDisconnectServer
        '
        Me.tbbDisconnectServer.ImageIndex = 1
        '
        'tbbRemoveServer
        '
        Me.tbbRemoveServer.ImageIndex = 2
        '
        'ToolBarButton4
        '
        Me.ToolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbStartServer
        '
        Me.tbbStartServer.ImageIndex = 3
        '
        'tbbStopServer
        '
        Me.tbbStopServer.ImageIndex = 4
        '
        'tbbRestartServer
        '
        Me.tbbRestartServer.ImageIndex = 5
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbServerSave
        '
        Me.tbbServerSave.ImageIndex = 17
        '
        'tbbRevert
        '
        Me.tbbRevert.ImageIndex = 18
        '
        'bndView
        '
        Me.bndView.Caption = "View"
        Me.bndView.Child = Me.tbView
        Me.bndView.Header = -1
        Me.bndView.IdealWidth = 250
        Me.bndView.Integral = 1
        Me.bndView.Key = "view"
        Me.bndView.MaxHeight = 0
        Me.bndView.MinWidth = 250
        Me.bndView.NewRow = False
        Me.bndView.ShowCaption = False
        '
        'tbView
        '
        Me.tbView.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbView.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbTileHoriz, Me.tbbTileVert, Me.tbbTileTabbed, Me.ToolBarButton12, Me.tbbHelp, Me.ToolBarButton11, Me.tbbViewPreferences, Me.tbbViewToolbox, Me.tbbViewLogWindow, Me.ToolBarButton5, Me.tbbProperties})
        Me.tbView.Divider = False
        Me.tbView.Dock = System.Windows.Forms.DockStyle.None
        Me.tbView.DropDownArrows = True
        Me.tbView.ImageList = Me.ilstToolbarIcons
        Me.tbView.Location = New System.Drawing.Point(503, 2)
        Me.tbView.Name = "tbView"
        Me.tbView.ShowToolTips = True
        Me.tbView.Size = New System.Drawing.Size(250, 26)
        Me.tbView.TabIndex = 1
        '
        'tbbTileHoriz
        '
        Me.tbbTileHoriz.ImageIndex = 9
        '
        'tbbTileVert
        '
        Me.tbbTileVert.ImageIndex = 10
        '
        'tbbTileTabbed
        '
        Me.tbbTileTabbed.ImageIndex = 11
        '
        'ToolBarButton12
        '
        Me.ToolBarButton12.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbHelp
        '
        Me.tbbHelp.ImageIndex = 12
        '
        'ToolBarButton11
        '
        Me.ToolBarButton11.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbViewPreferences
        '
        Me.tbbViewPreferences.ImageIndex = 14
        '
        'tbbViewToolbox
        '
        Me.tbbViewToolbox.ImageIndex = 15
        Me.tbbViewToolbox.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'tbbViewLogWindow
        '
        Me.tbbViewLogWindow.ImageIndex = 16
        Me.tbbViewLogWindow.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'ToolBarButton5
        '
        Me.ToolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbProperties
        '
        Me.tbbProperties.ImageIndex = 13
        '
        'bndZoom
        '
        Me.bndZoom.Caption = "Zoom"
        Me.bndZoom.Child = Me.panTools
        Me.bndZoom.Header = -1
        Me.bndZoom.IdealWidth = 200
        Me.bndZoom.Integral = 1
        Me.bndZoom.MaxHeight = 0
        Me.bndZoom.MinWidth = 200
        Me.bndZoom.NewRow = False
        Me.bndZoom.ShowCaption = False
        '
        'panTools
        '
        Me.panTools.Controls.Add(Me.tbZoom)
        Me.panTools.Controls.Add(Me.lblZoomPC)
        Me.panTools.Controls.Add(Me.nudZoom)
        Me.panTools.Controls.Add(Me.lblZoom)
        Me.panTools.Location = New System.Drawing.Point(768, 2)
        Me.panTools.Name = "panTools"
        Me.panTools.Size = New System.Drawing.Size(200, 24)
        Me.panTools.TabIndex = 53
        Me.panTools.Visible = False
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.panTools, True)
        '
        'tbZoom
        '
        Me.tbZoom.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbZoom.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbZoomIn, Me.tbbZoomOut, Me.tbbZoom11})
        Me.tbZoom.Divider = False
        Me.tbZoom.Dock = System.Windows.Forms.DockStyle.None
        Me.tbZoom.DropDownArrows = True
        Me.tbZoom.ImageList = Me.ilstToolbarIcons
        Me.tbZoom.Location = New System.Drawing.Point(112, 0)
        Me.tbZoom.Name = "tbZoom"
        Me.tbZoom.ShowToolTips = True
        Me.tbZoom.Size = New System.Drawing.Size(78, 26)
        Me.tbZoom.TabIndex = 3
        '
        'tbbZoomIn
        '
        Me.tbbZoomIn.ImageIndex = 6
        '
        'tbbZoomOut
        '
        Me.tbbZoomOut.ImageIndex = 7
        '
        'tbbZoom11
        '
        Me.tbbZoom11.ImageIndex = 8
        '
        'lblZoomPC
        '
        Me.lblZoomPC.Location = New System.Drawing.Point(88, 0)
        Me.lblZoomPC.Name = "lblZoomPC"
        Me.lblZoomPC.Size = New System.Drawing.Size(24, 23)
        Me.lblZoomPC.TabIndex = 2
        Me.lblZoomPC.Text = "%"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblZoomPC, True)
        '
        'nudZoom
        '
        Me.nudZoom.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudZoom.Location = New System.Drawing.Point(40, 0)
        Me.nudZoom.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.nudZoom.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudZoom.Name = "nudZoom"
        Me.nudZoom.Size = New System.Drawing.Size(48, 22)
        Me.nudZoom.TabIndex = 0
        Me.nudZoom.Value = New Decimal(New Integer() {110, 0, 0, 0})
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.nudZoom, True)
        '
        'lblZoom
        '
        Me.lblZoom.Location = New System.Drawing.Point(0, 0)
        Me.lblZoom.Name = "lblZoom"
        Me.lblZoom.Size = New System.Drawing.Size(48, 23)
        Me.lblZoom.TabIndex = 1
        Me.lblZoom.Text = "Zoom:"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblZoom, True)
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(976, 671)
        Me.Controls.Add(Me.rbRebar)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.dckPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NORROFEN Visual Designer"
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.rbRebar.ResumeLayout(False)
        Me.panTools.ResumeLayout(False)
        CType(Me.nudZoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
