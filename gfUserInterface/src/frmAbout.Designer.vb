<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblRegistered As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents timAutoClose As System.Windows.Forms.Timer
    Friend WithEvents tabRegistration As System.Windows.Forms.TabPage
    Friend WithEvents tabCopyright As System.Windows.Forms.TabPage
    Friend WithEvents tabSupport As System.Windows.Forms.TabPage
    Friend WithEvents tabWelcome As System.Windows.Forms.TabPage
    Friend WithEvents lblTipOfTheDay As System.Windows.Forms.Label
    Friend WithEvents cmdAnother As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblDaysRemaining As System.Windows.Forms.Label
    Friend WithEvents lblDaysRemaingCaption As System.Windows.Forms.Label
    Friend WithEvents txtCopyright As System.Windows.Forms.TextBox
    Friend WithEvents lnkSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents tabAbout As System.Windows.Forms.TabControl
    Friend WithEvents lblExpired As System.Windows.Forms.Label
    Friend WithEvents PanelRegister As System.Windows.Forms.Panel
    Friend WithEvents lnkSendEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtReleaseCode As System.Windows.Forms.TextBox
    Friend WithEvents lnkRegister As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblEdition As System.Windows.Forms.Label
    Friend WithEvents lblTimeout As System.Windows.Forms.Label
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tabCredits As System.Windows.Forms.TabPage
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents VisualStyleProvider1 As Skybound.VisualStyles.VisualStyleProvider
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents timRegCheck As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAbout))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblRegistered = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.timAutoClose = New System.Windows.Forms.Timer(Me.components)
        Me.tabAbout = New System.Windows.Forms.TabControl
        Me.tabWelcome = New System.Windows.Forms.TabPage
        Me.lblTimeout = New System.Windows.Forms.Label
        Me.lblExpired = New System.Windows.Forms.Label
        Me.lblDaysRemaining = New System.Windows.Forms.Label
        Me.lblDaysRemaingCaption = New System.Windows.Forms.Label
        Me.lblTipOfTheDay = New System.Windows.Forms.Label
        Me.cmdAnother = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.tabRegistration = New System.Windows.Forms.TabPage
        Me.PanelRegister = New System.Windows.Forms.Panel
        Me.txtReleaseCode = New System.Windows.Forms.TextBox
        Me.lnkSendEmail = New System.Windows.Forms.LinkLabel
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lnkRegister = New System.Windows.Forms.LinkLabel
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.tabCopyright = New System.Windows.Forms.TabPage
        Me.txtCopyright = New System.Windows.Forms.TextBox
        Me.tabSupport = New System.Windows.Forms.TabPage
        Me.lnkSupport = New System.Windows.Forms.LinkLabel
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.lnkWebsite = New System.Windows.Forms.LinkLabel
        Me.Label3 = New System.Windows.Forms.Label
        Me.tabCredits = New System.Windows.Forms.TabPage
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblEdition = New System.Windows.Forms.Label
        Me.VisualStyleProvider1 = New Skybound.VisualStyles.VisualStyleProvider
        Me.timRegCheck = New System.Windows.Forms.Timer(Me.components)
        Me.tabAbout.SuspendLayout()
        Me.tabWelcome.SuspendLayout()
        Me.tabRegistration.SuspendLayout()
        Me.PanelRegister.SuspendLayout()
        Me.tabCopyright.SuspendLayout()
        Me.tabSupport.SuspendLayout()
        Me.tabCredits.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(104, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(349, 143)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.PictureBox1, True)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(288, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(194, 18)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "© Contoso Labs 2004"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label1, True)
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(288, 24)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(54, 18)
        Me.lblVersion.TabIndex = 1
        Me.lblVersion.Text = "Version:"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblVersion, True)
        '
        'lblRegistered
        '
        Me.lblRegistered.AutoSize = True
        Me.lblRegistered.BackColor = System.Drawing.Color.Transparent
        Me.lblRegistered.Location = New System.Drawing.Point(80, 111)
        Me.lblRegistered.Name = "lblRegistered"
        Me.lblRegistered.Size = New System.Drawing.Size(399, 18)
        Me.lblRegistered.TabIndex = 7
        Me.lblRegistered.Text = "This product is fully registered.  Thank you for choosing NORROFEN."
        Me.lblRegistered.Visible = False
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblRegistered, True)
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdClose.Location = New System.Drawing.Point(230, 369)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(135, 28)
        Me.cmdClose.TabIndex = 13
        Me.cmdClose.Text = "Close"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.cmdClose, True)
        '
        'timAutoClose
        '
        Me.timAutoClose.Interval = 5000
        '
        'tabAbout
        '
        Me.tabAbout.Controls.Add(Me.tabWelcome)
        Me.tabAbout.Controls.Add(Me.tabRegistration)
        Me.tabAbout.Controls.Add(Me.tabCopyright)
        Me.tabAbout.Controls.Add(Me.tabSupport)
        Me.tabAbout.Controls.Add(Me.tabCredits)
        Me.tabAbout.Location = New System.Drawing.Point(10, 166)
        Me.tabAbout.Name = "tabAbout"
        Me.tabAbout.SelectedIndex = 0
        Me.tabAbout.ShowToolTips = True
        Me.tabAbout.Size = New System.Drawing.Size(576, 194)
        Me.tabAbout.TabIndex = 17
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.tabAbout, True)
        '
        'tabWelcome
        '
        Me.tabWelcome.BackColor = System.Drawing.Color.Transparent
        Me.tabWelcome.Controls.Add(Me.lblTimeout)
        Me.tabWelcome.Controls.Add(Me.lblExpired)
        Me.tabWelcome.Controls.Add(Me.lblDaysRemaining)
        Me.tabWelcome.Controls.Add(Me.lblDaysRemaingCaption)
        Me.tabWelcome.Controls.Add(Me.lblTipOfTheDay)
        Me.tabWelcome.Controls.Add(Me.cmdAnother)
        Me.tabWelcome.Controls.Add(Me.Label2)
        Me.tabWelcome.Controls.Add(Me.lblRegistered)
        Me.tabWelcome.Location = New System.Drawing.Point(4, 25)
        Me.tabWelcome.Name = "tabWelcome"
        Me.tabWelcome.Size = New System.Drawing.Size(568, 165)
        Me.tabWelcome.TabIndex = 3
        Me.tabWelcome.Text = "Welcome"
        Me.tabWelcome.ToolTipText = "Welcome to NORROFEN"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.tabWelcome, True)
        '
        'lblTimeout
        '
        Me.lblTimeout.Location = New System.Drawing.Point(10, 138)
        Me.lblTimeout.Name = "lblTimeout"
        Me.lblTimeout.Size = New System.Drawing.Size(537, 19)
        Me.lblTimeout.TabIndex = 23
        Me.lblTimeout.Text = "This window will close automatically in 10 seconds..."
        Me.lblTimeout.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblTimeout.Visible = False
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblTimeout, True)
        '
        'lblExpired
        '
        Me.lblExpired.Location = New System.Drawing.Point(77, 92)
        Me.lblExpired.Name = "lblExpired"
        Me.lblExpired.Size = New System.Drawing.Size(403, 19)
        Me.lblExpired.TabIndex = 22
        Me.lblExpired.Text = "This product has expired, but you can re-activate it by registering."
        Me.lblExpired.Visible = False
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblExpired, True)
        '
        'lblDaysRemaining
        '
        Me.lblDaysRemaining.AutoSize = True
        Me.lblDaysRemaining.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDaysRemaining.Location = New System.Drawing.Point(317, 120)
        Me.lblDaysRemaining.Name = "lblDaysRemaining"
        Me.lblDaysRemaining.Size = New System.Drawing.Size(30, 19)
        Me.lblDaysRemaining.TabIndex = 21
        Me.lblDaysRemaining.Text = "100"
        Me.lblDaysRemaining.Visible = False
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblDaysRemaining, True)
        '
        'lblDaysRemaingCaption
        '
        Me.lblDaysRemaingCaption.AutoSize = True
        Me.lblDaysRemaingCaption.Location = New System.Drawing.Point(74, 120)
        Me.lblDaysRemaingCaption.Name = "lblDaysRemaingCaption"
        Me.lblDaysRemaingCaption.Size = New System.Drawing.Size(422, 18)
        Me.lblDaysRemaingCaption.TabIndex = 20
        Me.lblDaysRemaingCaption.Text = "This product is not registered.  You have             demo days remaining."
        Me.lblDaysRemaingCaption.Visible = False
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblDaysRemaingCaption, True)
        '
        'lblTipOfTheDay
        '
        Me.lblTipOfTheDay.BackColor = System.Drawing.Color.LightBlue
        Me.lblTipOfTheDay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTipOfTheDay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTipOfTheDay.Location = New System.Drawing.Point(19, 28)
        Me.lblTipOfTheDay.Name = "lblTipOfTheDay"
        Me.lblTipOfTheDay.Size = New System.Drawing.Size(528, 55)
        Me.lblTipOfTheDay.TabIndex = 17
        Me.lblTipOfTheDay.Text = "Today's Tip"
        Me.lblTipOfTheDay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblTipOfTheDay, False)
        '
        'cmdAnother
        '
        Me.cmdAnother.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdAnother.Location = New System.Drawing.Point(480, 92)
        Me.cmdAnother.Name = "cmdAnother"
        Me.cmdAnother.Size = New System.Drawing.Size(67, 23)
        Me.cmdAnother.TabIndex = 19
        Me.cmdAnother.Text = "Another"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.cmdAnother, True)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 19)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Tip of the Day"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label2, True)
        '
        'tabRegistration
        '
        Me.tabRegistration.BackColor = System.Drawing.Color.Transparent
        Me.tabRegistration.Controls.Add(Me.PanelRegister)
        Me.tabRegistration.Controls.Add(Me.Label7)
        Me.tabRegistration.Location = New System.Drawing.Point(4, 25)
        Me.tabRegistration.Name = "tabRegistration"
        Me.tabRegistration.Size = New System.Drawing.Size(568, 165)
        Me.tabRegistration.TabIndex = 0
        Me.tabRegistration.Text = "Registration"
        Me.tabRegistration.ToolTipText = "Register your software"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.tabRegistration, True)
        '
        'PanelRegister
        '
        Me.PanelRegister.Controls.Add(Me.txtReleaseCode)
        Me.PanelRegister.Controls.Add(Me.lnkSendEmail)
        Me.PanelRegister.Controls.Add(Me.Label6)
        Me.PanelRegister.Controls.Add(Me.Label8)
        Me.PanelRegister.Controls.Add(Me.lnkRegister)
        Me.PanelRegister.Controls.Add(Me.LinkLabel2)
        Me.PanelRegister.Controls.Add(Me.Label4)
        Me.PanelRegister.Controls.Add(Me.Label5)
        Me.PanelRegister.Location = New System.Drawing.Point(19, 9)
        Me.PanelRegister.Name = "PanelRegister"
        Me.PanelRegister.Size = New System.Drawing.Size(528, 148)
        Me.PanelRegister.TabIndex = 19
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.PanelRegister, True)
        '
        'txtReleaseCode
        '
        Me.txtReleaseCode.Location = New System.Drawing.Point(240, 92)
        Me.txtReleaseCode.Name = "txtReleaseCode"
        Me.txtReleaseCode.Size = New System.Drawing.Size(221, 22)
        Me.txtReleaseCode.TabIndex = 21
        Me.txtReleaseCode.Text = ""
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.txtReleaseCode, True)
        '
        'lnkSendEmail
        '
        Me.lnkSendEmail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkSendEmail.LinkArea = New System.Windows.Forms.LinkArea(3, 63)
        Me.lnkSendEmail.Location = New System.Drawing.Point(38, 18)
        Me.lnkSendEmail.Name = "lnkSendEmail"
        Me.lnkSendEmail.Size = New System.Drawing.Size(413, 19)
        Me.lnkSendEmail.TabIndex = 23
        Me.lnkSendEmail.TabStop = True
        Me.lnkSendEmail.Text = "1. Click here to email the Serial Number to Contoso Labs"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(19, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 18)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "To register:"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label6, True)
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(38, 102)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(212, 18)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "3.  Paste the Release Code here:"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label8, True)
        '
        'lnkRegister
        '
        Me.lnkRegister.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkRegister.LinkArea = New System.Windows.Forms.LinkArea(3, 63)
        Me.lnkRegister.Location = New System.Drawing.Point(38, 120)
        Me.lnkRegister.Name = "lnkRegister"
        Me.lnkRegister.Size = New System.Drawing.Size(202, 18)
        Me.lnkRegister.TabIndex = 22
        Me.lnkRegister.TabStop = True
        Me.lnkRegister.Text = "4. Click here to register"
        '
        'LinkLabel2
        '
        Me.LinkLabel2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LinkLabel2.LinkArea = New System.Windows.Forms.LinkArea(3, 63)
        Me.LinkLabel2.Location = New System.Drawing.Point(38, 37)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(413, 18)
        Me.LinkLabel2.TabIndex = 23
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "2. Visit our website to purchase your licence."
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(19, 65)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(375, 37)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "Once your Serial Number and payment have been received, you will be emailed a Release Code."
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label4, True)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(326, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(193, 18)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "(Include leading and trailing #'s)"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label5, True)
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(29, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(451, 37)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "This is a registered version of NORROFEN"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label7, True)
        '
        'tabCopyright
        '
        Me.tabCopyright.BackColor = System.Drawing.Color.Transparent
        Me.tabCopyright.Controls.Add(Me.txtCopyright)
        Me.tabCopyright.Location = New System.Drawing.Point(4, 25)
        Me.tabCopyright.Name = "tabCopyright"
        Me.tabCopyright.Size = New System.Drawing.Size(568, 165)
        Me.tabCopyright.TabIndex = 1
        Me.tabCopyright.Text = "Copyright"
        Me.tabCopyright.ToolTipText = "Copyright notice"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.tabCopyright, True)
        '
        'txtCopyright
        '
        Me.txtCopyright.Location = New System.Drawing.Point(10, 9)
        Me.txtCopyright.Multiline = True
        Me.txtCopyright.Name = "txtCopyright"
        Me.txtCopyright.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCopyright.Size = New System.Drawing.Size(547, 148)
        Me.txtCopyright.TabIndex = 0
        Me.txtCopyright.Text = ""
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.txtCopyright, True)
        '
        'tabSupport
        '
        Me.tabSupport.BackColor = System.Drawing.Color.Transparent
        Me.tabSupport.Controls.Add(Me.lnkSupport)
        Me.tabSupport.Controls.Add(Me.LinkLabel1)
        Me.tabSupport.Controls.Add(Me.lnkWebsite)
        Me.tabSupport.Controls.Add(Me.Label3)
        Me.tabSupport.Location = New System.Drawing.Point(4, 25)
        Me.tabSupport.Name = "tabSupport"
        Me.tabSupport.Size = New System.Drawing.Size(568, 165)
        Me.tabSupport.TabIndex = 2
        Me.tabSupport.Text = "Support"
        Me.tabSupport.ToolTipText = "Get help and support for NORROFEN"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.tabSupport, True)
        '
        'lnkSupport
        '
        Me.lnkSupport.AutoSize = True
        Me.lnkSupport.BackColor = System.Drawing.Color.Transparent
        Me.lnkSupport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkSupport.LinkArea = New System.Windows.Forms.LinkArea(10, 63)
        Me.lnkSupport.Location = New System.Drawing.Point(192, 129)
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.Size = New System.Drawing.Size(200, 18)
        Me.lnkSupport.TabIndex = 14
        Me.lnkSupport.TabStop = True
        Me.lnkSupport.Text = "E-mail:   Contoso Labs"
        Me.lnkSupport.Visible = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LinkLabel1.LinkArea = New System.Windows.Forms.LinkArea(30, 63)
        Me.LinkLabel1.Location = New System.Drawing.Point(19, 92)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(405, 18)
        Me.LinkLabel1.TabIndex = 13
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "For support, please e-mail:   Helpdesk@contoso.example"
        '
        'lnkWebsite
        '
        Me.lnkWebsite.AutoSize = True
        Me.lnkWebsite.BackColor = System.Drawing.Color.Transparent
        Me.lnkWebsite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkWebsite.LinkArea = New System.Windows.Forms.LinkArea(0, 63)
        Me.lnkWebsite.Location = New System.Drawing.Point(182, 46)
        Me.lnkWebsite.Name = "lnkWebsite"
        Me.lnkWebsite.Size = New System.Drawing.Size(198, 18)
        Me.lnkWebsite.TabIndex = 14
        Me.lnkWebsite.TabStop = True
        Me.lnkWebsite.Text = "www.contoso.example"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(19, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(461, 19)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "For more ideas, help and information about setting up workflows, visit:"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label3, True)
        '
        'tabCredits
        '
        Me.tabCredits.BackColor = System.Drawing.Color.Transparent
        Me.tabCredits.Controls.Add(Me.Label9)
        Me.tabCredits.Controls.Add(Me.Label10)
        Me.tabCredits.Controls.Add(Me.Label11)
        Me.tabCredits.Controls.Add(Me.Label12)
        Me.tabCredits.Controls.Add(Me.Label13)
        Me.tabCredits.Controls.Add(Me.Label14)
        Me.tabCredits.Location = New System.Drawing.Point(4, 25)
        Me.tabCredits.Name = "tabCredits"
        Me.tabCredits.Size = New System.Drawing.Size(568, 165)
        Me.tabCredits.TabIndex = 4
        Me.tabCredits.Text = "Credits"
        Me.tabCredits.ToolTipText = "Thanks to some of the people involved in the project"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.tabCredits, True)
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(552, 16)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Contoso Labs would like to credit the following developers for their contributions:"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label9, True)
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(32, 32)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(528, 16)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Asynchronous Remoting Library - © 2004 Alex Sample"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label10, True)
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(32, 56)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(528, 16)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "DockPanel suite - © 2004 Jordan Sample"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label11, True)
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(32, 80)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(528, 16)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Hotkey API - © 2003 Merrion Computing Ltd"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label12, True)
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(32, 104)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(528, 16)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "FTP Library - © 2003 Casey Sample "
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label13, True)
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(32, 128)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(528, 16)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "POP3 Library - Copyright © 2000 - 2002 SoftArtisans, Inc. All rights reserved"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.Label14, True)
        '
        'lblEdition
        '
        Me.lblEdition.Location = New System.Drawing.Point(288, 8)
        Me.lblEdition.Name = "lblEdition"
        Me.lblEdition.Size = New System.Drawing.Size(200, 18)
        Me.lblEdition.TabIndex = 18
        Me.lblEdition.Text = "NORROFEN Visual Designer"
        Me.VisualStyleProvider1.SetVisualStyleSupport(Me.lblEdition, True)
        '
        'timRegCheck
        '
        Me.timRegCheck.Enabled = True
        Me.timRegCheck.Interval = 1
        '
        'frmAbout
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(595, 402)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblEdition)
        Me.Controls.Add(Me.tabAbout)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About NORROFEN"
        Me.tabAbout.ResumeLayout(False)
        Me.tabWelcome.ResumeLayout(False)
        Me.tabRegistration.ResumeLayout(False)
        Me.PanelRegister.ResumeLayout(False)
        Me.tabCopyright.ResumeLayout(False)
        Me.tabSupport.ResumeLayout(False)
        Me.tabCredits.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
