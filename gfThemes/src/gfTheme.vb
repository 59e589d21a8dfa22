' Holds the per-item draw state that themes read, and defines the abstract painting surface every
' theme must supply. DrawStatus packs selection and hover highlighting into one four-value enum
' whose values act as two bits. It also keeps a separate highlight status, fixed at construction,
' for blink or error marking. Callers flip the two bits through Highlight and Selected, then pass
' the object to a gfTheme subclass. That subclass's overrides paint toolbox items, tools, tasks
' and event-handler arrows, taking caption fonts from the shared CaptionFont cache.
Imports System.Drawing
Imports System.Windows.Forms

Public Class DrawStatus
    ''' <summary>
    ''' The values behave as two flags: highlighted is 1, selected is 2, and selected_highlighted is
    ''' 3, their sum. The methods below test and set these four exact states rather than using
    ''' bitwise operations.
    ''' </summary>
    Public Enum eDrawStatus As Integer
        normal = 0
        highlighted = 1
        selected = 2
        selected_highlighted = 3
    End Enum
    Public Enum eHighlightStatus As Integer
        normal = 0
        blinked = 1
        errored = 2
    End Enum
    ''' <summary>
    ''' Only meDrawStatus changes after construction, through Status, Highlight and Selected. The
    ''' highlight status keeps whatever the constructor was given.
    ''' </summary>
    Private meDrawStatus As eDrawStatus = eDrawStatus.normal
    Private meHighlightStatus As eHighlightStatus = eHighlightStatus.normal

    ''' <summary>
    ''' True for selected and selected_highlighted. Like the other queries it has no declared return
    ''' type, so it returns a Boolean boxed as Object.
    ''' </summary>
    Public Function isSelected()
        Return (meDrawStatus = eDrawStatus.selected _
                Or meDrawStatus = eDrawStatus.selected_highlighted)

    End Function
    Public Function isHighlighted()
        Return (meDrawStatus = eDrawStatus.highlighted _
                Or meDrawStatus = eDrawStatus.selected_highlighted)
    End Function
    ''' <summary>
    ''' True only for state 0, so a highlighted item is not normal.
    ''' </summary>
    Public Function isNormal()
        Return (meDrawStatus = eDrawStatus.normal)
    End Function
    ''' <summary>
    ''' The errored value has no query of its own here.
    ''' </summary>
    Public Function isBlinked()
        Return (meHighlightStatus = eHighlightStatus.blinked)
    End Function

    Public Property Status() As eDrawStatus
        Get
            Return meDrawStatus
        End Get
        Set(ByVal eStatus As eDrawStatus)
            meDrawStatus = eStatus
        End Set
    End Property

    ''' <summary>
    ''' Sets or clears only the highlight flag and leaves selection alone. Highlight(True) turns
    ''' selected into selected_highlighted, and Highlight(False) turns it back. Repeating a call
    ''' with the same value changes nothing.
    ''' </summary>
    Public Sub Highlight(ByVal bHighlight As Boolean)
        If bHighlight Then
            If meDrawStatus = eDrawStatus.normal Then
                meDrawStatus = eDrawStatus.highlighted
            ElseIf meDrawStatus = eDrawStatus.selected Then
                meDrawStatus = eDrawStatus.selected_highlighted
            End If
        Else
            If meDrawStatus = eDrawStatus.highlighted Then
                meDrawStatus = eDrawStatus.normal
            ElseIf meDrawStatus = eDrawStatus.selected_highlighted Then
                meDrawStatus = eDrawStatus.selected
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles the selection flag rather than setting it: normal becomes selected and selected
    ''' becomes normal again, and highlighted pairs with selected_highlighted the same way. Two
    ''' calls therefore restore the original state.
    ''' </summary>
    Public Sub Selected()
        Select Case meDrawStatus
            Case eDrawStatus.highlighted
                meDrawStatus = eDrawStatus.selected_highlighted
            Case eDrawStatus.normal
                meDrawStatus = eDrawStatus.selected
            Case eDrawStatus.selected
                meDrawStatus = eDrawStatus.normal
            Case eDrawStatus.selected_highlighted
                meDrawStatus = eDrawStatus.highlighted
        End Select
    End Sub

    Public Sub New(ByVal eDefaultDrawStatus As eDrawStatus, ByVal eHighlightStatus As eHighlightStatus)
        meDrawStatus = eDefaultDrawStatus
        meHighlightStatus = eHighlightStatus
    End Sub
End Class

''' <summary>
''' A base class that defines drawing methods for the main view components.
''' </summary>
Public MustInherit Class gfTheme
    ''' <summary>
    ''' Receives the Panel itself, so an implementation can size its drawing from the control's
    ''' client area.
    ''' </summary>
    Public MustOverride Sub OnPaintToolboxItem(ByRef g As Graphics, ByVal oButton As Panel, ByRef oDrawStatus As DrawStatus, ByRef oToolIcon As Image, ByVal sCaption As String, ByVal oBackCol As Color, ByVal bIconRight As Boolean)
    Public MustOverride Function getToolTouchRect(ByRef oToolIcon As Image) As SizeF
    Public MustOverride Sub OnPaintTool(ByRef g As Graphics, ByRef rectArea As RectangleF, ByRef oDrawStatus As DrawStatus, ByRef oToolIcon As Image, ByVal sLabel As String, ByVal oBackCol As Color, ByVal oClipRect As Rectangle)

    ''' <summary>
    ''' Shared by every gfTheme subclass and instance. It is keyed by the boxed pixel height, and a
    ''' missing key reads back as Nothing, which triggers creation of that font.
    ''' </summary>
    Private Shared _captionFonts As New Hashtable
    Protected Function CaptionFont(ByVal iFontHeight As Integer) As Font
        ' Size is in pixels, so the height does not follow the display DPI. One font per height is
        ' made once and kept for both themes, instead of a new one for every paint.
        If _captionFonts(iFontHeight) Is Nothing Then _captionFonts(iFontHeight) = New Font("Microsoft Sans Serif", iFontHeight, FontStyle.Regular, GraphicsUnit.Pixel)
        Return _captionFonts(iFontHeight)
    End Function

#Region " Task Representation "
    ''' <summary>
    ''' The three task hooks split one task into layers: a container, a title background carrying
    ''' the caption, and a foreground.
    ''' </summary>
    Public MustOverride Sub OnPaintTaskContainer(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef rectTask As RectangleF)
    Public MustOverride Sub OnPaintTaskBackground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef mrectTaskTitle As RectangleF, ByVal sCaption As String)
    Public MustOverride Sub OnPaintTaskForeground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef mrectTask As RectangleF)

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' bDrawEventHandlers chooses between two layouts of the arrow from arrow_start to
    ''' arrow_finish. The background hook additionally receives next_start for where a chained
    ''' handler begins.
    ''' </summary>
    Public MustOverride Sub OnPaintEventHandlerForeground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByVal arrow_start As PointF, ByVal arrow_finish As PointF, ByVal sLabel As String, ByVal iTagWidth As Integer, ByVal bDrawEventHandlers As Boolean)
    Public MustOverride Sub OnPaintEventHandlerBackground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByVal arrow_start As PointF, ByVal arrow_finish As PointF, ByVal next_start As PointF, ByVal iTagWidth As Integer, ByVal bDrawEventHandlers As Boolean)
#End Region


End Class
