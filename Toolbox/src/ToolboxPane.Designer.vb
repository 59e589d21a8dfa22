Partial Class ToolboxPane
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Controls "

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents VisualStyleProvider As Skybound.VisualStyles.VisualStyleProvider
    Friend WithEvents _timer As System.Windows.Forms.Timer
    Friend WithEvents _GroupPanel As System.Windows.Forms.Panel
    Friend WithEvents btnScrollDown As System.Windows.Forms.Panel
    Friend WithEvents btnScrollUp As System.Windows.Forms.Panel
#End Region

    '------=------=------=------=------=------=------=------=------=------=------=------=------=------------
    ' Name:         InitializeComponent    Protocol added: 2002 Jan 24
    ' Description:  Init. of components required by the Windows Form Designer
    '------=------=------=------=------=------=------=------=------=------=------=------=------=------------
#Region " Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._timer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.VisualStyleProvider = New Skybound.VisualStyles.VisualStyleProvider()
        Me._GroupPanel = New System.Windows.Forms.Panel()
        Me.btnScrollDown = New System.Windows.Forms.Panel()
        Me.btnScrollUp = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 5000
        Me.ToolTip.InitialDelay = 1500
        Me.ToolTip.ReshowDelay = 1000
        Me.ToolTip.ShowAlways = True
        '
        '_GroupPanel
        '
        Me._GroupPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._GroupPanel.BackColor = System.Drawing.SystemColors.Control
        Me._GroupPanel.Location = New System.Drawing.Point(1, 24)
        Me._GroupPanel.Name = "_GroupPanel"
        Me._GroupPanel.Size = New System.Drawing.Size(148, 336)
        Me._GroupPanel.TabIndex = 0
        Me.VisualStyleProvider.SetVisualStyleSupport(Me._GroupPanel, True)
        '
        'btnScrollDown
        '
        Me.btnScrollDown.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnScrollDown.Location = New System.Drawing.Point(1, 359)
        Me.btnScrollDown.Name = "btnScrollDown"
        Me.btnScrollDown.Size = New System.Drawing.Size(148, 24)
        Me.btnScrollDown.TabIndex = 2
        Me.VisualStyleProvider.SetVisualStyleSupport(Me.btnScrollDown, True)
        '
        'btnScrollUp
        '
        Me.btnScrollUp.BackColor = System.Drawing.SystemColors.Control
        Me.btnScrollUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnScrollUp.Location = New System.Drawing.Point(1, 1)
        Me.btnScrollUp.Name = "btnScrollUp"
        Me.btnScrollUp.Size = New System.Drawing.Size(148, 24)
        Me.btnScrollUp.TabIndex = 3
        Me.VisualStyleProvider.SetVisualStyleSupport(Me.btnScrollUp, True)
        '
        'ToolboxPane
        '
        Me.Controls.Add(Me.btnScrollUp)
        Me.Controls.Add(Me.btnScrollDown)
        Me.Controls.Add(Me._GroupPanel)
        Me.DockPadding.All = 1
        Me.Name = "ToolboxPane"
        Me.Size = New System.Drawing.Size(150, 384)
        Me.VisualStyleProvider.SetVisualStyleSupport(Me, True)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
