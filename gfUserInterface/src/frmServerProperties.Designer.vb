Partial Class frmServerProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents txtMachineName As System.Windows.Forms.TextBox
    Friend WithEvents chkAutoStart As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblVirtual As System.Windows.Forms.Label
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lnkSendEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents txtReleaseCode As System.Windows.Forms.TextBox
    Friend WithEvents cboLoggingLevel As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents timStartUp As System.Windows.Forms.Timer
    Friend WithEvents grpRemoteConnection As System.Windows.Forms.GroupBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblCannotConnect As System.Windows.Forms.Label
    Friend WithEvents cmdReconnect As System.Windows.Forms.Button
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmServerProperties))
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtMachineName = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.txtReleaseCode = New System.Windows.Forms.TextBox()
        Me.cboLoggingLevel = New System.Windows.Forms.ComboBox()
        Me.chkAutoStart = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblVirtual = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lnkSendEmail = New System.Windows.Forms.LinkLabel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblCannotConnect = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.timStartUp = New System.Windows.Forms.Timer(Me.components)
        Me.grpRemoteConnection = New System.Windows.Forms.GroupBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboProtocol = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmdReconnect = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpRemoteConnection.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(10, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(115, 27)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Machine Name:"
        '
        'txtMachineName
        '
        Me.txtMachineName.Enabled = False
        Me.txtMachineName.Location = New System.Drawing.Point(112, 15)
        Me.txtMachineName.MaxLength = 40
        Me.txtMachineName.Name = "txtMachineName"
        Me.txtMachineName.ReadOnly = True
        Me.txtMachineName.Size = New System.Drawing.Size(512, 22)
        Me.txtMachineName.TabIndex = 1
        Me.txtMachineName.Text = ""
        Me.toolTip.SetToolTip(Me.txtMachineName, "Label displayed on the diagram")
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(186, 376)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(107, 26)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "&OK"
        '
        'txtStatus
        '
        Me.txtStatus.Location = New System.Drawing.Point(112, 64)
        Me.txtStatus.MaxLength = 40
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStatus.Size = New System.Drawing.Size(512, 64)
        Me.txtStatus.TabIndex = 4
        Me.txtStatus.Text = ""
        Me.toolTip.SetToolTip(Me.txtStatus, "Label displayed on the diagram")
        '
        'txtReleaseCode
        '
        Me.txtReleaseCode.Location = New System.Drawing.Point(160, 64)
        Me.txtReleaseCode.MaxLength = 40
        Me.txtReleaseCode.Name = "txtReleaseCode"
        Me.txtReleaseCode.Size = New System.Drawing.Size(224, 22)
        Me.txtReleaseCode.TabIndex = 3
        Me.txtReleaseCode.Text = ""
        Me.toolTip.SetToolTip(Me.txtReleaseCode, "Paste the Release Code, including # symbols here and Press OK to register.")
        '
        'cboLoggingLevel
        '
        Me.cboLoggingLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLoggingLevel.Location = New System.Drawing.Point(104, 56)
        Me.cboLoggingLevel.Name = "cboLoggingLevel"
        Me.cboLoggingLevel.Size = New System.Drawing.Size(172, 24)
        Me.cboLoggingLevel.TabIndex = 2
        Me.toolTip.SetToolTip(Me.cboLoggingLevel, "To reduce network traffic, you will only receive messages of this importance, or " & _
        "higher")
        '
        'chkAutoStart
        '
        Me.chkAutoStart.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAutoStart.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkAutoStart.Location = New System.Drawing.Point(8, 24)
        Me.chkAutoStart.Name = "chkAutoStart"
        Me.chkAutoStart.Size = New System.Drawing.Size(136, 27)
        Me.chkAutoStart.TabIndex = 0
        Me.chkAutoStart.Text = "Start Automatically:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(115, 18)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Current Status:"
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(106, -55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 50)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Machine:"
        '
        'lblVirtual
        '
        Me.lblVirtual.Location = New System.Drawing.Point(145, 40)
        Me.lblVirtual.Name = "lblVirtual"
        Me.lblVirtual.Size = New System.Drawing.Size(480, 19)
        Me.lblVirtual.TabIndex = 2
        Me.lblVirtual.Text = "This is an embedded server, running on this machine."
        Me.lblVirtual.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(342, 376)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(107, 26)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "&Cancel"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 64)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(136, 18)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Enter Release Code:"
        '
        'lnkSendEmail
        '
        Me.lnkSendEmail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkSendEmail.LinkArea = New System.Windows.Forms.LinkArea(14, 163)
        Me.lnkSendEmail.Location = New System.Drawing.Point(16, 32)
        Me.lnkSendEmail.Name = "lnkSendEmail"
        Me.lnkSendEmail.Size = New System.Drawing.Size(528, 18)
        Me.lnkSendEmail.TabIndex = 1
        Me.lnkSendEmail.TabStop = True
        Me.lnkSendEmail.Text = "Registration: Click here retreive a Serial Number, and email to Brightwater Labs"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(105, 18)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Logging Level:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblCannotConnect)
        Me.GroupBox1.Controls.Add(Me.txtReleaseCode)
        Me.GroupBox1.Controls.Add(Me.lnkSendEmail)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 264)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(608, 104)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Product Registration"
        '
        'lblCannotConnect
        '
        Me.lblCannotConnect.Location = New System.Drawing.Point(16, 32)
        Me.lblCannotConnect.Name = "lblCannotConnect"
        Me.lblCannotConnect.Size = New System.Drawing.Size(520, 24)
        Me.lblCannotConnect.TabIndex = 0
        Me.lblCannotConnect.Text = "Cannot Register without a valid connection to the server."
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkAutoStart)
        Me.GroupBox2.Controls.Add(Me.cboLoggingLevel)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 136)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(296, 120)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Engine Settings"
        '
        'timStartUp
        '
        Me.timStartUp.Enabled = True
        '
        'grpRemoteConnection
        '
        Me.grpRemoteConnection.Controls.Add(Me.txtPassword)
        Me.grpRemoteConnection.Controls.Add(Me.txtUser)
        Me.grpRemoteConnection.Controls.Add(Me.Label5)
        Me.grpRemoteConnection.Controls.Add(Me.Label7)
        Me.grpRemoteConnection.Controls.Add(Me.cboProtocol)
        Me.grpRemoteConnection.Controls.Add(Me.Label8)
        Me.grpRemoteConnection.Location = New System.Drawing.Point(336, 136)
        Me.grpRemoteConnection.Name = "grpRemoteConnection"
        Me.grpRemoteConnection.Size = New System.Drawing.Size(288, 120)
        Me.grpRemoteConnection.TabIndex = 6
        Me.grpRemoteConnection.TabStop = False
        Me.grpRemoteConnection.Text = "Remote Connection Settings"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(128, 88)
        Me.txtPassword.MaxLength = 20
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(120, 22)
        Me.txtPassword.TabIndex = 5
        Me.txtPassword.Text = ""
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(128, 56)
        Me.txtUser.MaxLength = 20
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(120, 22)
        Me.txtUser.TabIndex = 3
        Me.txtUser.Text = ""
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 23)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Username:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 88)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 23)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Password:"
        '
        'cboProtocol
        '
        Me.cboProtocol.Items.AddRange(New Object() {"HTTP", "TCP"})
        Me.cboProtocol.Location = New System.Drawing.Point(128, 24)
        Me.cboProtocol.Name = "cboProtocol"
        Me.cboProtocol.Size = New System.Drawing.Size(120, 24)
        Me.cboProtocol.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(105, 18)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Connect Using:"
        '
        'cmdReconnect
        '
        Me.cmdReconnect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdReconnect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdReconnect.Location = New System.Drawing.Point(496, 376)
        Me.cmdReconnect.Name = "cmdReconnect"
        Me.cmdReconnect.Size = New System.Drawing.Size(107, 26)
        Me.cmdReconnect.TabIndex = 10
        Me.cmdReconnect.Text = "&Reconnect"
        Me.cmdReconnect.Visible = False
        '
        'frmServerProperties
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(634, 410)
        Me.Controls.Add(Me.grpRemoteConnection)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.txtMachineName)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblVirtual)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdReconnect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmServerProperties"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Server Properties"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.grpRemoteConnection.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
