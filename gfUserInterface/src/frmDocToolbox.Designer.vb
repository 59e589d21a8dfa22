Partial Class frmDocToolbox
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
    Friend WithEvents toolsdockPanel As WeifenLuo.WinFormsUI.DockPanel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDocToolbox))
        Me.toolsdockPanel = New WeifenLuo.WinFormsUI.DockPanel
        Me.SuspendLayout()
        '
        'toolsdockPanel
        '
        Me.toolsdockPanel.ActiveAutoHideContent = Nothing
        Me.toolsdockPanel.BackColor = System.Drawing.SystemColors.Control
        Me.toolsdockPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toolsdockPanel.Font = New System.Drawing.Font("Tahoma", 7.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.toolsdockPanel.Location = New System.Drawing.Point(0, 0)
        Me.toolsdockPanel.Name = "toolsdockPanel"
        Me.toolsdockPanel.Size = New System.Drawing.Size(272, 648)
        Me.toolsdockPanel.TabIndex = 0
        '
        'frmDocToolbox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(272, 648)
        Me.CloseButton = False
        Me.Controls.Add(Me.toolsdockPanel)
        Me.DockableAreas = WeifenLuo.WinFormsUI.DockAreas.DockLeft Or WeifenLuo.WinFormsUI.DockAreas.DockRight Or WeifenLuo.WinFormsUI.DockAreas.Float
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDocToolbox"
        Me.ShowHint = WeifenLuo.WinFormsUI.DockState.DockLeft
        Me.ShowInTaskbar = False
        Me.Text = "Toolbox"
        Me.ResumeLayout(False)

    End Sub

End Class
