Partial Class frmServers
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkLocal As System.Windows.Forms.CheckBox
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblDesktop As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboLoggingLevel As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents grpRemoteConnection As System.Windows.Forms.GroupBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmServers))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.chkLocal = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblDesktop = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboLoggingLevel = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.grpRemoteConnection = New System.Windows.Forms.GroupBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUser = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.cboProtocol = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.grpRemoteConnection.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(19, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 37)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Machine name (or IP address):"
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(144, 18)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(250, 22)
        Me.txtServer.TabIndex = 1
        Me.txtServer.Text = ""
        '
        'chkLocal
        '
        Me.chkLocal.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkLocal.Checked = True
        Me.chkLocal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLocal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkLocal.Location = New System.Drawing.Point(19, 48)
        Me.chkLocal.Name = "chkLocal"
        Me.chkLocal.Size = New System.Drawing.Size(144, 27)
        Me.chkLocal.TabIndex = 2
        Me.chkLocal.Text = "Embedded Server:"
        Me.ToolTip1.SetToolTip(Me.chkLocal, "Tick this box to run an Embedded Server on the local machine.")
        '
        'cmdOK
        '
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(152, 272)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 26)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(296, 272)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 26)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        '
        'lblDesktop
        '
        Me.lblDesktop.BackColor = System.Drawing.SystemColors.Info
        Me.lblDesktop.ForeColor = System.Drawing.Color.Red
        Me.lblDesktop.Location = New System.Drawing.Point(208, 48)
        Me.lblDesktop.Name = "lblDesktop"
        Me.lblDesktop.Size = New System.Drawing.Size(304, 37)
        Me.lblDesktop.TabIndex = 3
        Me.lblDesktop.Text = "An Embedded Server runs on the local machine ONLY while NORROFEN renroto is" & _
        " running."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(19, 102)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 18)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Logging Level"
        '
        'cboLoggingLevel
        '
        Me.cboLoggingLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLoggingLevel.Location = New System.Drawing.Point(144, 102)
        Me.cboLoggingLevel.Name = "cboLoggingLevel"
        Me.cboLoggingLevel.Size = New System.Drawing.Size(173, 24)
        Me.cboLoggingLevel.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Info
        Me.Label3.Location = New System.Drawing.Point(328, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(184, 46)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "To reduce network traffic, you will only receive messages of this importance, or " & _
        "higher."
        '
        'grpRemoteConnection
        '
        Me.grpRemoteConnection.Controls.Add(Me.txtPassword)
        Me.grpRemoteConnection.Controls.Add(Me.txtUser)
        Me.grpRemoteConnection.Controls.Add(Me.Label5)
        Me.grpRemoteConnection.Controls.Add(Me.Label7)
        Me.grpRemoteConnection.Controls.Add(Me.cboProtocol)
        Me.grpRemoteConnection.Controls.Add(Me.Label8)
        Me.grpRemoteConnection.Location = New System.Drawing.Point(16, 136)
        Me.grpRemoteConnection.Name = "grpRemoteConnection"
        Me.grpRemoteConnection.Size = New System.Drawing.Size(296, 120)
        Me.grpRemoteConnection.TabIndex = 7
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
        Me.Label7.Size = New System.Drawing.Size(128, 23)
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
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Info
        Me.Label4.ForeColor = System.Drawing.Color.Red
        Me.Label4.Location = New System.Drawing.Point(208, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(304, 37)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "An Embedded Server runs on the local machine ONLY while NORROFEN renroto is" & _
        " running."
        '
        'frmServers
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(522, 314)
        Me.Controls.Add(Me.grpRemoteConnection)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cboLoggingLevel)
        Me.Controls.Add(Me.lblDesktop)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkLocal)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmServers"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Add New Server Connection"
        Me.grpRemoteConnection.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
