Partial Class frmError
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

    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdDetails As System.Windows.Forms.Button
    Friend WithEvents txtDetails As System.Windows.Forms.TextBox
    Friend WithEvents cmdViewReport As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents cmdSendReport As System.Windows.Forms.Button
    Friend WithEvents imgIcons As System.Windows.Forms.ImageList
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmError))
        Me.lblError = New System.Windows.Forms.Label
        Me.lblHelp = New System.Windows.Forms.Label
        Me.picIcon = New System.Windows.Forms.PictureBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdDetails = New System.Windows.Forms.Button
        Me.txtDetails = New System.Windows.Forms.TextBox
        Me.cmdViewReport = New System.Windows.Forms.Button
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.cmdPrevious = New System.Windows.Forms.Button
        Me.cmdSendReport = New System.Windows.Forms.Button
        Me.imgIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'lblError
        '
        Me.lblError.Location = New System.Drawing.Point(19, 14)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(586, 55)
        Me.lblError.TabIndex = 0
        '
        'lblHelp
        '
        Me.lblHelp.Location = New System.Drawing.Point(19, 83)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(653, 55)
        Me.lblHelp.TabIndex = 0
        '
        'picIcon
        '
        Me.picIcon.BackColor = System.Drawing.Color.Transparent
        Me.picIcon.Location = New System.Drawing.Point(614, 18)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(48, 45)
        Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picIcon.TabIndex = 1
        Me.picIcon.TabStop = False
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Location = New System.Drawing.Point(29, 157)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(102, 28)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "Close"
        '
        'cmdDetails
        '
        Me.cmdDetails.Location = New System.Drawing.Point(553, 157)
        Me.cmdDetails.Name = "cmdDetails"
        Me.cmdDetails.Size = New System.Drawing.Size(102, 28)
        Me.cmdDetails.TabIndex = 2
        Me.cmdDetails.Text = "Details >>"
        '
        'txtDetails
        '
        Me.txtDetails.Location = New System.Drawing.Point(10, 194)
        Me.txtDetails.Multiline = True
        Me.txtDetails.Name = "txtDetails"
        Me.txtDetails.ReadOnly = True
        Me.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDetails.Size = New System.Drawing.Size(662, 138)
        Me.txtDetails.TabIndex = 3
        Me.txtDetails.Text = ""
        Me.txtDetails.WordWrap = False
        '
        'cmdViewReport
        '
        Me.cmdViewReport.Location = New System.Drawing.Point(553, 342)
        Me.cmdViewReport.Name = "cmdViewReport"
        Me.cmdViewReport.Size = New System.Drawing.Size(96, 27)
        Me.cmdViewReport.TabIndex = 2
        Me.cmdViewReport.Text = "View Report"
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(395, 342)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(125, 27)
        Me.cmdCopy.TabIndex = 2
        Me.cmdCopy.Text = "Copy to Clipboard"
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(294, 157)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(96, 28)
        Me.cmdNext.TabIndex = 2
        Me.cmdNext.Text = "Next >"
        Me.cmdNext.Visible = False
        '
        'cmdPrevious
        '
        Me.cmdPrevious.Location = New System.Drawing.Point(164, 157)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(96, 28)
        Me.cmdPrevious.TabIndex = 2
        Me.cmdPrevious.Text = "< Previous"
        Me.cmdPrevious.Visible = False
        '
        'cmdSendReport
        '
        Me.cmdSendReport.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdSendReport.Location = New System.Drawing.Point(424, 157)
        Me.cmdSendReport.Name = "cmdSendReport"
        Me.cmdSendReport.Size = New System.Drawing.Size(96, 28)
        Me.cmdSendReport.TabIndex = 2
        Me.cmdSendReport.Text = "Send Report"
        '
        'imgIcons
        '
        Me.imgIcons.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgIcons.ImageStream = CType(resources.GetObject("imgIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmError
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(684, 378)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtDetails)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.cmdDetails)
        Me.Controls.Add(Me.cmdViewReport)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdPrevious)
        Me.Controls.Add(Me.cmdSendReport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmError"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Smart Error Dialog Box"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
