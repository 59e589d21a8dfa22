Option Strict Off
Option Explicit On

Partial Public Class NoBackPanel
    Inherits System.Windows.Forms.Panel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' At run time the background is never painted, so Paint must cover the whole client area.
    ''' The designer still paints it.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' no background 
        If Me.DesignMode Then
            MyBase.OnPaintBackground(pevent)
        End If
    End Sub

End Class
