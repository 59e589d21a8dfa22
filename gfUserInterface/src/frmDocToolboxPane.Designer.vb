Partial Class frmDocToolboxPane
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
    Friend WithEvents ToolboxPane As Toolbox.ToolboxPane
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ToolboxPane = New Toolbox.ToolboxPane
        Me.SuspendLayout()
        '
        'ToolboxPane
        '
        Me.ToolboxPane.ActivateToolTip = True
        Me.ToolboxPane.AllowItemDrop = True
        Me.ToolboxPane.AllowSelection = True
        Me.ToolboxPane.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ToolboxPane.ButtonColor = System.Drawing.SystemColors.Control
        Me.ToolboxPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolboxPane.DockPadding.All = 1
        Me.ToolboxPane.ItemHooverColor = System.Drawing.SystemColors.Control
        Me.ToolboxPane.ItemHoverBorder = System.Windows.Forms.Border3DStyle.Raised
        Me.ToolboxPane.ItemSelectionBorder = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.ToolboxPane.Location = New System.Drawing.Point(0, 2)
        Me.ToolboxPane.MovementTickInterval = 20
        Me.ToolboxPane.Name = "ToolboxPane"
        Me.ToolboxPane.SelectionColor = System.Drawing.SystemColors.ControlLight
        Me.ToolboxPane.Size = New System.Drawing.Size(265, 417)
        Me.ToolboxPane.TabIndex = 0
        Me.ToolboxPane.Theme = Nothing
        '
        'frmDocToolboxPane
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(265, 421)
        Me.CloseButton = False
        Me.ControlBox = False
        Me.Controls.Add(Me.ToolboxPane)
        Me.DockableAreas = CType((WeifenLuo.WinFormsUI.DockAreas.Document Or WeifenLuo.WinFormsUI.DockAreas.Float), WeifenLuo.WinFormsUI.DockAreas)
        Me.DockPadding.Bottom = 2
        Me.DockPadding.Top = 2
        Me.HideOnClose = True
        Me.Name = "frmDocToolboxPane"
        Me.ShowInTaskbar = False
        Me.TabAlignment = WeifenLuo.WinFormsUI.DocumentTabAlignment.Top
        Me.Text = "Toolbox"
        Me.ResumeLayout(False)

    End Sub

End Class
