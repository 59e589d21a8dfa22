' Stand-in for RebarDotNet.RebarWrapper (a wrapper of the Win32 rebar control, which does not exist
' here), written on plain Windows Forms from the designer's calls: a bar that lays out its bands in
' rows, each band a gripper, its caption when shown, and its child control, and takes the height
' of its rows.

Public Class RebarWrapper
    Inherits Control

    Private moBands As New BandCollection(Me)
    Private moImageList As ImageList

    Public Sub New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
    End Sub

    Public ReadOnly Property Bands() As BandCollection
        Get
            Return moBands
        End Get
    End Property

    ''' <summary>
    ''' The images of the bar (held for the bands; the bands here draw none).
    ''' </summary>
    Public Property ImageList() As ImageList
        Get
            Return moImageList
        End Get
        Set(ByVal Value As ImageList)
            moImageList = Value
        End Set
    End Property

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        PerformLayout()
    End Sub

    ''' <summary>
    ''' Bands go left to right; one with NewRow starts a new row, and one that does not fit the
    ''' width goes to the next row. A band is MinWidth or IdealWidth wide, whichever is more, plus its
    ''' header; its child gets the rest, at the child's own height (up to MaxHeight when that is set),
    ''' and is shown, as the real rebar shows it.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        MyBase.OnLayout(levent)
        Dim x As Integer = 0
        Dim y As Integer = 2
        Dim nRow As Integer = 0
        For Each oBand As BandWrapper In moBands
            Dim nWidth As Integer = Math.Max(oBand.MinWidth, oBand.IdealWidth) + HeaderWidth(oBand)
            Dim nHeight As Integer = 24
            If Not oBand.Child Is Nothing Then nHeight = oBand.Child.Height
            If oBand.MaxHeight > 0 Then nHeight = Math.Min(nHeight, oBand.MaxHeight)
            If x > 0 AndAlso (oBand.NewRow OrElse x + nWidth > Width) Then
                y += nRow + 4
                x = 0
                nRow = 0
            End If
            oBand.Bounds = New Rectangle(x, y, nWidth, nHeight)
            If Not oBand.Child Is Nothing Then
                oBand.Child.Bounds = New Rectangle(x + HeaderWidth(oBand), y, nWidth - HeaderWidth(oBand), nHeight)
                oBand.Child.Visible = True
            End If
            nRow = Math.Max(nRow, nHeight)
            x += nWidth + 4
        Next
        Dim nBarHeight As Integer = y + nRow + 2
        If Height <> nBarHeight Then Height = nBarHeight
    End Sub

    ''' <summary>
    ''' Header -1 means the gripper and, when ShowCaption is set, the caption.
    ''' </summary>
    Private Function HeaderWidth(ByVal oBand As BandWrapper) As Integer
        If oBand.Header >= 0 Then Return oBand.Header
        If oBand.ShowCaption AndAlso oBand.Caption <> "" Then Return 10 + TextRenderer.MeasureText(oBand.Caption, Font).Width
        Return 8
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        e.Graphics.Clear(BackColor)
        For Each oBand As BandWrapper In moBands
            Dim r As Rectangle = oBand.Bounds
            ControlPaint.DrawBorder3D(e.Graphics, r.X + 2, r.Y + 1, 3, r.Height - 2, Border3DStyle.RaisedInner, Border3DSide.All)
            If oBand.ShowCaption AndAlso oBand.Caption <> "" Then
                TextRenderer.DrawText(e.Graphics, oBand.Caption, Font, New Point(r.X + 8, r.Y + (r.Height - Font.Height) \ 2), ForeColor)
            End If
        Next
        ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.Etched, Border3DSide.Top Or Border3DSide.Bottom)
    End Sub
End Class

''' <summary>
''' The bar's bands, in layout order.
''' </summary>
Public Class BandCollection
    Inherits CollectionBase

    Private moRebar As RebarWrapper

    Friend Sub New(ByVal oRebar As RebarWrapper)
        moRebar = oRebar
    End Sub

    Public Function Add(ByVal band As BandWrapper) As Integer
        Return List.Add(band)
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As BandWrapper
        Get
            Return CType(List(index), BandWrapper)
        End Get
    End Property

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        CType(value, BandWrapper).Rebar = moRebar
        moRebar.PerformLayout()
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        CType(value, BandWrapper).Rebar = Nothing
        moRebar.PerformLayout()
    End Sub
End Class
