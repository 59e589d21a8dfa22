Partial Class frmToolProperties
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtLabel As System.Windows.Forms.TextBox
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents panParams As System.Windows.Forms.Panel
    Friend WithEvents toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkStatus As System.Windows.Forms.CheckBox
    Friend WithEvents lblParameters As System.Windows.Forms.Label
    Friend WithEvents lbValues As System.Windows.Forms.ListBox
    Friend WithEvents epValidation As System.Windows.Forms.ErrorProvider
    Protected WithEvents wbSettings As AxSHDocVw.AxWebBrowser
    Friend WithEvents cmdApply As System.Windows.Forms.Button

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmToolProperties))
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtLabel = New System.Windows.Forms.TextBox
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.panParams = New System.Windows.Forms.Panel
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblParameters = New System.Windows.Forms.Label
        Me.chkStatus = New System.Windows.Forms.CheckBox
        Me.lbValues = New System.Windows.Forms.ListBox
        Me.epValidation = New System.Windows.Forms.ErrorProvider
        Me.wbSettings = New AxSHDocVw.AxWebBrowser
        Me.cmdApply = New System.Windows.Forms.Button
        CType(Me.wbSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 27)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Comment:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(10, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 27)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Label:"
        '
        'txtLabel
        '
        Me.txtLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabel.Location = New System.Drawing.Point(80, 8)
        Me.txtLabel.MaxLength = 40
        Me.txtLabel.Name = "txtLabel"
        Me.txtLabel.Size = New System.Drawing.Size(468, 22)
        Me.txtLabel.TabIndex = 1
        Me.txtLabel.Text = ""
        Me.toolTip.SetToolTip(Me.txtLabel, "Label displayed on the diagram")
        '
        'txtComment
        '
        Me.txtComment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComment.Location = New System.Drawing.Point(80, 48)
        Me.txtComment.MaxLength = 2000
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtComment.Size = New System.Drawing.Size(573, 56)
        Me.txtComment.TabIndex = 4
        Me.txtComment.Text = ""
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(302, 498)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(86, 27)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(436, 498)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(85, 27)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "&Cancel"
        '
        'panParams
        '
        Me.panParams.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panParams.AutoScroll = True
        Me.panParams.AutoScrollMinSize = New System.Drawing.Size(0, 500)
        Me.panParams.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panParams.Location = New System.Drawing.Point(576, 328)
        Me.panParams.Name = "panParams"
        Me.panParams.Size = New System.Drawing.Size(72, 160)
        Me.panParams.TabIndex = 4
        Me.panParams.Visible = False
        '
        'lblParameters
        '
        Me.lblParameters.Location = New System.Drawing.Point(10, 102)
        Me.lblParameters.Name = "lblParameters"
        Me.lblParameters.Size = New System.Drawing.Size(69, 26)
        Me.lblParameters.TabIndex = 5
        Me.lblParameters.Text = "Settings:"
        '
        'chkStatus
        '
        Me.chkStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkStatus.Location = New System.Drawing.Point(576, 8)
        Me.chkStatus.Name = "chkStatus"
        Me.chkStatus.Size = New System.Drawing.Size(86, 28)
        Me.chkStatus.TabIndex = 2
        Me.chkStatus.Text = "Enabled"
        '
        'lbValues
        '
        Me.lbValues.ItemHeight = 16
        Me.lbValues.Location = New System.Drawing.Point(336, 360)
        Me.lbValues.Name = "lbValues"
        Me.lbValues.Size = New System.Drawing.Size(345, 132)
        Me.lbValues.TabIndex = 1003
        Me.lbValues.Visible = False
        '
        'epValidation
        '
        Me.epValidation.ContainerControl = Me
        '
        'wbSettings
        '
        Me.wbSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.wbSettings.Enabled = True
        Me.wbSettings.Location = New System.Drawing.Point(8, 128)
        Me.wbSettings.OcxState = CType(resources.GetObject("wbSettings.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wbSettings.Size = New System.Drawing.Size(670, 360)
        Me.wbSettings.TabIndex = 6
        Me.wbSettings.Visible = False
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdApply.Location = New System.Drawing.Point(168, 498)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(86, 27)
        Me.cmdApply.TabIndex = 7
        Me.cmdApply.Text = "&Apply"
        '
        'frmToolProperties
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(688, 531)
        Me.Controls.Add(Me.wbSettings)
        Me.Controls.Add(Me.panParams)
        Me.Controls.Add(Me.chkStatus)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtLabel)
        Me.Controls.Add(Me.txtComment)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblParameters)
        Me.Controls.Add(Me.lbValues)
        Me.Controls.Add(Me.cmdApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmToolProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Properties"
        CType(Me.wbSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
