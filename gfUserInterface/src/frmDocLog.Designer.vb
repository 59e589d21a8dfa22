Partial Class frmDocLog
    Inherits WeifenLuo.WinFormsUI.DockContent

#Region " Windows Form Designer generated code "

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

    Friend WithEvents lstInfo As System.Windows.Forms.ListBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDocLog))
        Me.lstInfo = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'lstInfo
        '
        Me.lstInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstInfo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstInfo.IntegralHeight = False
        Me.lstInfo.ItemHeight = 18
        Me.lstInfo.Location = New System.Drawing.Point(0, 0)
        Me.lstInfo.Name = "lstInfo"
        Me.lstInfo.Size = New System.Drawing.Size(720, 128)
        Me.lstInfo.TabIndex = 49
        '
        'frmDocLog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(720, 125)
        Me.CloseButton = False
        Me.Controls.Add(Me.lstInfo)
        Me.DockableAreas = CType(((WeifenLuo.WinFormsUI.DockAreas.Float Or WeifenLuo.WinFormsUI.DockAreas.DockTop) _
            Or WeifenLuo.WinFormsUI.DockAreas.DockBottom), WeifenLuo.WinFormsUI.DockAreas)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDocLog"
        Me.ShowHint = WeifenLuo.WinFormsUI.DockState.DockBottom
        Me.ShowInTaskbar = False
        Me.Text = "Event Log"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
