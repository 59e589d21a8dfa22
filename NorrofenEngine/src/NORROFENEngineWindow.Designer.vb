Partial Class NORROFENEngineWindow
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

	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents txtLog As System.Windows.Forms.TextBox
	Friend WithEvents cmnuMain As System.Windows.Forms.ContextMenu
	Friend WithEvents mnuMonitor As System.Windows.Forms.MenuItem
	Friend WithEvents mnuAutoStart As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRunAsService As System.Windows.Forms.MenuItem
    Friend WithEvents cmdCloseWindow As System.Windows.Forms.Button
    Friend WithEvents mnuConfig As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NORROFENEngineWindow))
		Me.cmnuMain = New System.Windows.Forms.ContextMenu
		Me.mnuMonitor = New System.Windows.Forms.MenuItem
		Me.mnuAutoStart = New System.Windows.Forms.MenuItem
        Me.mnuRunAsService = New System.Windows.Forms.MenuItem
        Me.mnuConfig = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
		Me.txtLog = New System.Windows.Forms.TextBox
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdCloseWindow = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'cmnuMain
		'
        Me.cmnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMonitor, Me.mnuAutoStart, Me.mnuRunAsService, Me.mnuConfig, Me.MenuItem2, Me.mnuExit})
		'
		'mnuMonitor
		'
		Me.mnuMonitor.Index = 0
		Me.mnuMonitor.Text = "&Monitor NORROFEN Engine"
		'
		'mnuAutoStart
		'
		Me.mnuAutoStart.Index = 1
		Me.mnuAutoStart.Text = "&Load on StartUp"
		'
        'mnuRunAsService
        '
        Me.mnuRunAsService.Index = 2
        Me.mnuRunAsService.Text = "&Run as a Windows Service"
        Me.mnuRunAsService.Visible = False
        '
        'mnuConfig
        '
        Me.mnuConfig.Index = 3
        Me.mnuConfig.Text = "Configure NORROFEN Engine"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 5
		Me.mnuExit.Text = "E&xit NORROFEN Engine"
		'
		'txtLog
		'
		Me.txtLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtLog.Location = New System.Drawing.Point(10, 9)
		Me.txtLog.Multiline = True
		Me.txtLog.Name = "txtLog"
		Me.txtLog.ReadOnly = True
		Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtLog.Size = New System.Drawing.Size(796, 191)
		Me.txtLog.TabIndex = 0
		Me.txtLog.Text = ""
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Location = New System.Drawing.Point(605, 212)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(201, 28)
		Me.cmdClose.TabIndex = 1
		Me.cmdClose.Text = "Shut down NORROFEN Engine"
		'
		'cmdCloseWindow
		'
		Me.cmdCloseWindow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdCloseWindow.Location = New System.Drawing.Point(10, 212)
		Me.cmdCloseWindow.Name = "cmdCloseWindow"
		Me.cmdCloseWindow.Size = New System.Drawing.Size(153, 28)
		Me.cmdCloseWindow.TabIndex = 2
		Me.cmdCloseWindow.Text = "Close Window"
		'
		'NORROFENEngineWindow
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(816, 249)
		Me.ContextMenu = Me.cmnuMain
		Me.Controls.Add(Me.cmdCloseWindow)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.txtLog)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "NORROFENEngineWindow"
		Me.ShowInTaskbar = False
		Me.Text = "NORROFEN Engine"
		Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
		Me.ResumeLayout(False)

	End Sub

End Class
