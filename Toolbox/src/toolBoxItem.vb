' ToolBoxItem is a Panel that stands for one toolbox entry. It holds a caption, id, image and
' reference object, and hands its painting to the parent pane's theme along with a draw status
' that records selection and highlight. Its mouse handlers turn raw input into item events:
' entering sets the tooltip and raises ItemHighlighted, and a press followed by enough movement
' raises ItemDrag once. While a drag is in progress it shows a greyscale cursor built from its
' image. ToolBoxEventArgs bundles an id, index and object, and iToolBoxItem is what reference
' objects must provide.
Imports gfThemes
Public Class ToolBoxEventArgs
    Inherits EventArgs
    Public ItemId As String = ""
    Public ItemIndex As Integer = -1
    Public ObjectReference As Object = Nothing
    Public Sub New(ByVal item_id As String, ByVal item_index As Integer,ByVal object_reference as Object)
        ItemId = item_id
        ItemIndex = item_index
        ObjectReference = object_reference
    End Sub
End Class
<System.ComponentModel.ToolboxItemAttribute(True)> _
Public Class ToolBoxItem
    Inherits Panel
    Public Event ItemUnHighlighted As EventHandler
    Public Event ItemDrag As EventHandler
    Public Event ItemDoubleClick As EventHandler
    Public Event ItemClick As EventHandler
    Public Event ItemHighlighted As EventHandler
    ''' <summary>
    ''' Distance in pixels that the pointer must exceed on either axis, measured in screen
    ''' coordinates, before a press becomes a drag.
    ''' </summary>
    Private _deltaDrag As Integer = 5
    Private _itemHeight As Integer = 34
    Private _startDragPos As Point
    Private _startDrag As Boolean = False
    Private _imageIndex As Integer = -1
    Private _image As Image = Nothing
    Private _caption As String = ""
    Private _id As String = ""
    Private _reference_object As iToolBoxItem = Nothing
    Private _parent As toolboxPane
    Public Description As String = ""
    Public Index As Integer = -1
	''' <summary>
	''' Shared by OnPaint and the Selected and Highlighted properties, so changing either property
	''' alters how the theme draws the item.
	''' </summary>
	Dim moDrawStatus As New gfThemes.DrawStatus(gfThemes.DrawStatus.eDrawStatus.Normal, gfThemes.DrawStatus.eHighlightStatus.Normal)


    Public Sub New(ByVal caption As String, _
                   ByVal id As String, _
                   ByVal description As String, _
                   ByRef image As Image, _
                   ByRef parent As toolboxPane, _
                   ByRef reference_object As iToolBoxItem, _
                   ByVal bIconRight As Boolean, _
                   ByRef ttTip As System.Windows.Forms.ToolTip)
	
		mbIconRight = bIconRight
        _imageIndex = Me.ImageIndex
        _caption = caption
        _id = id
        _reference_object = reference_object
        Me.Description = description
        _parent = parent
        _image = image
		
        ' The item height follows the image only when an image is given; otherwise the Panel keeps
        ' its default height.
        If _image IsNot Nothing Then
            Me.Height = _image.Height
        End If
        mttTip = ttTip
    End Sub
    Public ReadOnly Property Theme As gfThemes.gfTheme
        Get
            ' The theme is read from the parent pane on each call, so items always draw with the
            ' pane's current theme.
            Return _parent.Theme
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
		' Any exception thrown while the theme draws is discarded, so a failed paint leaves the
		' item undrawn rather than breaking the form.
		Try
		
		If Theme IsNot Nothing Then
				Theme.OnPaintToolboxItem(e.Graphics,  Me , moDrawStatus, _image,_caption, Me.BackColor,mbIconRight )
		End If
				
		Catch ex As Exception
      
        End Try
    End Sub
	
    Public Property Selected() As Boolean
        Get
            Return moDrawStatus.isSelected()
        End Get
        Set(ByVal Value As Boolean)
            ' Selected() is called only when the requested value differs from the current one, but
            ' the item is invalidated either way.
            If Value <> moDrawStatus.isSelected() Then moDrawStatus.Selected()
            Invalidate()
        End Set
    End Property
    Public Property Highlighted() As Boolean
        Get
            Return moDrawStatus.isHighlighted()
        End Get
        Set(ByVal Value As Boolean)
            moDrawStatus.Highlight(Value)
            Invalidate()
        End Set
    End Property
    Public ReadOnly Property Caption() As String
        Get
            Return _caption
        End Get
    End Property
    Public ReadOnly Property Id() As String
        Get
            Return _id
        End Get
    End Property
    Public ReadOnly Property ImageIndex() As Integer
        Get
            Return _imageIndex
        End Get
    End Property
    Public ReadOnly Property ObjectReference() As Object
        Get
            Return _reference_object
        End Get
    End Property
    Public WriteOnly Property Image() As Image
        Set(ByVal Value As Image)
            _image = Value
        End Set
    End Property

    ''' <summary>
    ''' This only clears the tooltip text for this control; the item stays in its parent.
    ''' </summary>
    Public Sub Remove()
        mttTip.SetToolTip(Me, "")
    End Sub
    ''' <summary>
    ''' Increasing Top moves the item down by one full row plus the offset; for example, with a
    ''' Height of 34 and an offset of 2, Top grows by 36.
    ''' </summary>
    Public Sub ScrollUp(ByVal offset As Integer)
        Top = Top + (Height + offset)
    End Sub
    Public Sub ScrollDown(ByVal offset As Integer)
        Top = Top - (Height + offset)
    End Sub
    Public Sub SetToolTip()
        ' Without a reference object there is no tooltip text, so any earlier tip is cleared.
        If _reference_object Is Nothing Then
            Me.Remove()
            Return
        End If
        mttTip.SetToolTip(Me, _reference_object.Tooltip)
    End Sub
   
    Private Sub ToolBoxItem_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        SetToolTip()
        RaiseEvent ItemHighlighted(Me, e)
    End Sub
    Private Sub ToolBoxItem_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        RaiseEvent ItemUnHighlighted(Me, e)
    End Sub
    Private Sub ToolBoxItem_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove


        ' Both positions come from MousePosition in screen coordinates. For example, a press at
        ' (100,100) and a move to (103,106) gives a Y difference of 6, which is above 5, so a drag
        ' starts.
        If _startDrag Then
            Dim mousePos As Point = MousePosition()
            If (Math.Abs(mousePos.X - _startDragPos.X) > _deltaDrag) Or _
                (Math.Abs(mousePos.Y - _startDragPos.Y) > _deltaDrag) Then
                ' The flag is cleared before the event is raised, so each press raises ItemDrag at
                ' most once.
                _startDrag = False
                RaiseEvent ItemDrag(Me, EventArgs.Empty)
            End If
        End If
    End Sub
    Private Sub ToolBoxItem_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        _startDrag = True
        _startDragPos = MousePosition()
    End Sub
    Private Sub ToolBoxItem_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        _startDrag = False
    End Sub
    Private Sub ToolBoxItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent ItemClick(sender, e)
    End Sub
    Private Sub ToolBoxItem_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent ItemDoubleClick(sender, e)
    End Sub
    Private Sub ToolBoxItem_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles MyBase.GiveFeedback
        ' Turning off the default cursors lets Cursor.Current take effect, and the No cursor is
        ' shown wherever a drop is refused.
        e.UseDefaultCursors = False
        If e.Effect <> DragDropEffects.None Then
            Cursor.Current = DragCursor
        Else : Cursor.Current = Cursors.No
        End If
    End Sub
	Dim moDragCursor As Cursor
	
	Private mttTip As System.Windows.Forms.ToolTip
	Private mbIconRight As  Boolean
    Private ReadOnly Property DragCursor()
        Get
            ' The cursor is built once and cached, so a later change to Image does not change the
            ' drag cursor.
            If moDragCursor Is Nothing Then
                moDragCursor = DrawHelpers.getCursorFromBitmap(DrawHelpers.effectBitmap(_image, DrawHelpers.colmatrix_greyscale()))
            End If
            Return moDragCursor
		End Get
    End Property

End Class
Public Interface iToolBoxItem
  ReadOnly Property Tooltip() As Object
  ReadOnly Property Caption() As String
  ReadOnly Property Group() As String
  ReadOnly Property Image() As Image
End Interface
