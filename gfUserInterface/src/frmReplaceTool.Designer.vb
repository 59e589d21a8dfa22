<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplaceTool
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgMapping As ExtendedGrid

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdDeleteAll = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.dgMapping = New gfUserInterface.ExtendedGrid
        CType(Me.dgMapping, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(101, 268)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 26)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(245, 268)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 26)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.cmdDeleteAll.Location = New System.Drawing.Point(389, 268)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(90, 26)
        Me.cmdDeleteAll.TabIndex = 4
        Me.cmdDeleteAll.Text = "Delete All"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(19, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(538, 37)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "You can use this form to select what happens to child actions when this tool is r" & _
            "eplaced."
        '
        'dgMapping
        '
        Me.dgMapping.CaptionVisible = False
        Me.dgMapping.DataMember = ""
        Me.dgMapping.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgMapping.Location = New System.Drawing.Point(29, 46)
        Me.dgMapping.Name = "dgMapping"
        Me.dgMapping.ReadOnly = True
        Me.dgMapping.RowHeadersVisible = False
        Me.dgMapping.SelectionBackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.dgMapping.Size = New System.Drawing.Size(509, 203)
        Me.dgMapping.TabIndex = 1
        '
        'frmReplaceTool
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(568, 312)
        Me.Controls.Add(Me.dgMapping)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdDeleteAll)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmReplaceTool"
        Me.Text = "Replace Tool"
        CType(Me.dgMapping, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
