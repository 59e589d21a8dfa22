' Stand-in for WeifenLuo.WinFormsUI (DockPanel Suite 1.x), written on plain Windows Forms from the
' designer's calls: the states, areas and alignments its forms name, and the ContentRemoved arguments.

Public Enum DockState
    Unknown
    Float
    DockTopAutoHide
    DockLeftAutoHide
    DockBottomAutoHide
    DockRightAutoHide
    Document
    DockTop
    DockLeft
    DockBottom
    DockRight
End Enum

<Flags()> Public Enum DockAreas
    Float = 1
    DockLeft = 2
    DockRight = 4
    DockTop = 8
    DockBottom = 16
    Document = 32
End Enum

''' <summary>
''' The order is the one DockPanel keeps its four sides in (Left, Right, Top, Bottom).
''' </summary>
Public Enum DockAlignment
    Left
    Right
    Top
    Bottom
End Enum

Public Enum DocumentTabAlignment
    Top
    Bottom
End Enum

Public Class DockContentEventArgs
    Inherits EventArgs

    Private moContent As DockContent

    Public Sub New(ByVal oContent As DockContent)
        moContent = oContent
    End Sub

    Public ReadOnly Property Content() As DockContent
        Get
            Return moContent
        End Get
    End Property
End Class
