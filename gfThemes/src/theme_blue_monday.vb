' Paints a blue-and-amber theme. Tools are icons over an elliptical gradient glow with a caption
' beneath; toolbox entries are rounded gradient buttons; tasks are embossed rounded panels; event
' handlers are thick coloured arrows with labels. Each paint method takes its colours from the
' DrawStatus it receives, with selection taking priority over highlight, and a blink status adds a
' green ring or arrow outline. The pens, the task brush and three lazily built StringFormats are
' shared by all instances, while the gradient colours belong to each instance. Rounded shapes and
' arrows are handed to ExtendedGraphics and DrawHelpers.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class theme_blue_monday
    Inherits gfTheme

    ''' <summary>
    ''' Pens for the embossed rounded rectangles, all taken from system colours: a light two-pixel
    ''' highlight, a one-pixel frame and a dark two-pixel shadow.
    ''' </summary>
    Public Shared penHighlight As New Pen(Color.FromKnownColor(KnownColor.ControlLightLight), 2.0F)
    Public Shared penFrame As New Pen(Color.FromKnownColor(KnownColor.ControlLight), 1.0F)
    Public Shared penShadow As New Pen(Color.FromKnownColor(KnownColor.ControlDark), 2.0F)
    Public Shared task_background As Brush = SystemBrushes.Window

    ''' <summary>
    ''' Each state has a low and a high colour. The low end is the light side of a gradient; the
    ''' high end is also used alone as the event-handler line colour.
    ''' </summary>
    Dim norm_low As Color = Color.FromArgb(197, 221, 250)
    Dim norm_high As Color = Color.FromArgb(128, 167, 225)
    Dim highlite_low As Color = Color.FromArgb(255, 246, 202)
    Dim highlite_high As Color = Color.FromArgb(247, 192, 91)
    Dim blink_high As Color = Color.FromKnownColor(KnownColor.Green)

    Dim sel_low As Color = Color.FromArgb(250, 224, 139)
    Dim sel_high As Color = Color.FromArgb(238, 172, 25)

    ''' <summary>
    ''' Vertical pixels between the tool icon and its caption. It is counted in the touch size and
    ''' also used when placing the caption.
    ''' </summary>
    Dim icon_caption_gap As Integer = 5

    Private Shared _ToolItemCaptionFormat As StringFormat
    Private Shared _toolCaptionFormat As StringFormat
    Private Shared _taskcaptionFormat As StringFormat

    ''' <summary>
    ''' Built on first use and then reused by every paint, so callers must leave the returned format
    ''' unchanged.
    ''' </summary>
    Private Shared ReadOnly Property ToolItemCaptionAlignment() As StringFormat
        Get
            If _ToolItemCaptionFormat Is Nothing Then
                _ToolItemCaptionFormat = New StringFormat
                _ToolItemCaptionFormat.Alignment = StringAlignment.Near
                _ToolItemCaptionFormat.LineAlignment = StringAlignment.Center
                _ToolItemCaptionFormat.Trimming = StringTrimming.EllipsisWord
            End If
            Return _ToolItemCaptionFormat
        End Get
    End Property
    Private Shared ReadOnly Property ToolCaptionAlignment() As StringFormat
        Get
            If _toolCaptionFormat Is Nothing Then
                ' NoClip lets the centred caption draw past its layout box; the caption box built
                ' in OnPaintTool can extend below the touched area.
                _toolCaptionFormat = New StringFormat(StringFormatFlags.NoClip)
                _toolCaptionFormat.Alignment = StringAlignment.Center
                _toolCaptionFormat.LineAlignment = StringAlignment.Near
                _toolCaptionFormat.Trimming = StringTrimming.EllipsisWord
            End If
            Return _toolCaptionFormat
        End Get
    End Property
    Private Shared ReadOnly Property TaskCaptionAlignment() As StringFormat
        Get
            If _taskcaptionFormat Is Nothing Then
                _taskcaptionFormat = New StringFormat
                _taskcaptionFormat.Alignment = StringAlignment.Near
                _taskcaptionFormat.LineAlignment = StringAlignment.Center
                _taskcaptionFormat.Trimming = StringTrimming.EllipsisWord
            End If
            Return _taskcaptionFormat
        End Get
    End Property

    Public Overrides Function getToolTouchRect(ByRef oToolIcon As System.Drawing.Image) As System.Drawing.SizeF
        ' Width is twice the icon width, and height is one and a half icons plus the gap: a 32 by
        ' 32 icon gives 64 by 53.
        Return New SizeF(oToolIcon.Width * 2, (oToolIcon.Height * 1.5) + icon_caption_gap)
    End Function
    Public Overrides Sub OnPaintTool(ByRef g As System.Drawing.Graphics, _
                                     ByRef oTouchedArea As System.Drawing.RectangleF, _
                                     ByRef oDrawStatus As DrawStatus, _
                                     ByRef oToolIcon As System.Drawing.Image, _
                                     ByVal sLabel As String, _
                                     ByVal oBackCol As System.Drawing.Color, ByVal oClipRect As System.Drawing.Rectangle)

        With g
            g.SmoothingMode = SmoothingMode.AntiAlias
            ' Centres the icon horizontally and places it 5 pixels below the area's top.
            Dim icon_loc As New PointF(oTouchedArea.X + (oTouchedArea.Width / 2) - (oToolIcon.Width / 2), oTouchedArea.Y + 5)
            Dim icon_rect As New RectangleF(icon_loc, oToolIcon.Size)

            Dim rect_caption As RectangleF = oTouchedArea

            ' Shrinking by half the icon height on each side, then moving down by half plus the
            ' gap, starts the caption box just below the icon. For a 53-high area at Y 0 and a
            ' 32-high icon, the icon spans Y 5 to 37 and the caption box Y 37 to 58.
            Dim half_height As Object = icon_rect.Height / 2
            rect_caption.Inflate(0, -half_height)
            rect_caption.Offset(0, half_height + icon_caption_gap)

            Dim r As RectangleF = icon_rect
            ' The glow ellipse is the icon rectangle grown by 5 pixels on every side.
            r.Inflate(5, 5)


            'Check if area is valid to be drawn
            If Not oClipRect.IsEmpty AndAlso Not oClipRect.IntersectsWith(Rectangle.Round(oTouchedArea)) Then
                ' An empty clip rectangle means the tool is always painted. Otherwise a tool lying
                ' wholly outside the clip region is skipped before anything is drawn.
                Exit Sub
            End If

            g.FillRectangle(New SolidBrush(oBackCol), oTouchedArea)

            Dim caption_brush As Brush
            ' Normal draws no glow. selected_highlighted uses the selection gradient with the blue
            ' highlight caption, so hover still shows on a selected tool.
            Select Case oDrawStatus.Status
                Case DrawStatus.eDrawStatus.normal
                    caption_brush = Brushes.Black
                Case DrawStatus.eDrawStatus.highlighted
                    caption_brush = Brushes.Blue
                    g.FillEllipse(New Drawing2D.LinearGradientBrush(r, highlite_high, highlite_low, -30), r)
                Case DrawStatus.eDrawStatus.selected
                    caption_brush = Brushes.Black
                    g.FillEllipse(New Drawing2D.LinearGradientBrush(r, sel_high, sel_low, -30), r)
                Case DrawStatus.eDrawStatus.selected_highlighted
                    caption_brush = Brushes.Blue
                    g.FillEllipse(New Drawing2D.LinearGradientBrush(r, sel_high, sel_low, -30), r)
            End Select

            If oDrawStatus.isBlinked Then
                ' The ring is drawn after the glow and before the icon, so it outlines the glow
                ' without covering the icon.
                g.DrawEllipse(New Pen(blink_high, 2), r)
            End If


            g.DrawImage(oToolIcon, icon_rect)
            g.DrawString(sLabel, CaptionFont(12), caption_brush, rect_caption, gfThemes.theme_blue_monday.ToolCaptionAlignment)


        End With
    End Sub

    Public Overrides Sub OnPaintToolboxItem(ByRef g As Graphics, ByVal oButton As Panel, ByRef oDrawStatus As DrawStatus, ByRef oToolIcon As Image, ByVal sCaption As String, ByVal oBackCol As Color, ByVal bIconRight As Boolean)
        ' Pixel margin used both for the vertical inset of the button face and for the spacing
        ' around the icon.
        Dim iMargin As Integer = 4
        Try
            With g


                Dim NewRect As RectangleF = oButton.ClientRectangle
                ' The face is inset by the margin at top and bottom and is 2 pixels narrower than
                ' the client area.
                Dim Edge_Rect As RectangleF = New RectangleF(NewRect.X, NewRect.Y + iMargin, NewRect.Width - 2, NewRect.Height - (iMargin * 2))

                Dim icon_container_rect As RectangleF
                If bIconRight Then
                    ' Centres the icon vertically on the face. For a 32-high button the face runs
                    ' from Y 4 to 28, so a 16-high icon gets Y = 4 - (16 - 24) / 2 = 8, centred at
                    ' 16. With bIconRight the icon sits one margin from the face's right edge
                    ' instead of its left.
                    icon_container_rect = New RectangleF(Edge_Rect.Right - iMargin - oToolIcon.Width, Edge_Rect.Y - ((oToolIcon.Height - Edge_Rect.Height) / 2), oToolIcon.Width, oToolIcon.Height)
                Else
                    icon_container_rect = New RectangleF(Edge_Rect.X + iMargin, Edge_Rect.Y - ((oToolIcon.Height - Edge_Rect.Height) / 2), oToolIcon.Width, oToolIcon.Height)
                End If

                ' The icon width plus a margin on each side. The text box starts after this width
                ' when the icon is on the left, and is narrowed by it when the icon is on the
                ' right.
                Dim icon_width As Object = (oToolIcon.Width + iMargin + iMargin)
                Dim sub_rect As RectangleF
                If bIconRight Then
                    sub_rect = New RectangleF(Edge_Rect.X + iMargin, Edge_Rect.Y + 1, Edge_Rect.Width - icon_width, Edge_Rect.Height - 2)
                Else
                    sub_rect = New RectangleF(Edge_Rect.X + icon_width, Edge_Rect.Y + 1, Edge_Rect.Width - icon_width - 10, Edge_Rect.Height - 2)
                End If

                .FillRectangle(New SolidBrush(oBackCol), NewRect)
                .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

                Dim col_low As Color
                Dim col_high As Color

                ' Selection wins over highlight, so a selected_highlighted item shows the
                ' selection gradient.
                If oDrawStatus.isSelected Then
                    col_low = sel_low
                    col_high = sel_high
                ElseIf oDrawStatus.isHighlighted Then
                    col_low = highlite_low
                    col_high = highlite_high
                Else
                    col_low = norm_low
                    col_high = norm_high
                End If
                ' The gradient spans the whole client area at 20 degrees, but only the rounded
                ' face is filled with it.
                Dim lbshape As Brush = New Drawing2D.LinearGradientBrush(NewRect, col_low, col_high, 20.0F, False)
                ExtendedGraphics.FillRoundRectangle(g, lbshape, Edge_Rect, 10, False, False)

                .DrawImage(oToolIcon, icon_container_rect)


                ' The caption height comes from a fixed 32-pixel button height, not the real one:
                ' (32 - 10) / 2 gives 11 pixels.
                Dim font_h As Object = (32 - ((iMargin + 1) * 2)) / 2

                ' Anti-aliasing is on for the rounded face and is turned off again before the text
                ' is drawn.
                .SmoothingMode = Drawing2D.SmoothingMode.None
                .DrawString(sCaption, CaptionFont(CInt(font_h)), Brushes.Black, sub_rect, gfThemes.theme_blue_monday.ToolItemCaptionAlignment)

            End With
        Catch exp As Exception

        End Try

    End Sub

    '------------------------------------------------------------------------------

    Public Overrides Sub OnPaintTaskContainer(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef rectTask As RectangleF)
        ' Draws the task body as an embossed rounded rectangle of radius 10, filled with the
        ' window colour and carrying no caption.
        ExtendedGraphics.DrawRoundRectangle_Embossed(g, penHighlight, penFrame, penShadow, task_background, rectTask, 10, False, False, Nothing, Nothing, Nothing)
    End Sub

    Public Overrides Sub OnPaintTaskBackground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef mrectTaskTitle As RectangleF, ByVal sCaption As String)
        'Draw header rectangle, in its own state
        If Not mrectTaskTitle.Equals(RectangleF.Empty) Then
            Dim col_low As Color
            Dim col_high As Color
            ' Uses the same colour priority as the toolbox items: selection first, then highlight,
            ' then normal.
            If oDrawStatus.isSelected Then
                col_low = sel_low
                col_high = sel_high
            ElseIf oDrawStatus.isHighlighted Then
                col_low = highlite_low
                col_high = highlite_high
            Else
                col_low = norm_low
                col_high = norm_high
            End If
            Dim lbshape As Brush = New Drawing2D.LinearGradientBrush(mrectTaskTitle, col_low, col_high, 20.0F, False)

            ' Two leading spaces pad the caption away from the rounded left edge. The title uses
            ' the 10-pixel caption font.
            ExtendedGraphics.DrawRoundRectangle_Embossed(g, penHighlight, penFrame, penShadow, lbshape, mrectTaskTitle, 10, False, False, "  " + sCaption, CaptionFont(10), TaskCaptionAlignment)
        End If

    End Sub

    Public Overrides Sub OnPaintTaskForeground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef mrectTask As RectangleF)

    End Sub

    '------------------------------------------------------------------------------


    Public Overrides Sub OnPaintEventHandlerForeground(ByRef g As System.Drawing.Graphics, ByRef oDrawStatus As DrawStatus, ByVal arrow_start As System.Drawing.PointF, ByVal arrow_finish As System.Drawing.PointF, ByVal sLabel As String, ByVal iTagWidth As Integer, ByVal bDrawEventHandlers As Boolean)
        Dim newBrush As Brush
        Dim newFont As Font
        Dim newOutline As Pen
        Dim label_loc As System.Drawing.PointF
        If bDrawEventHandlers Then
            ' With handlers shown, the label sits halfway between start and finish on the finish's
            ' Y, converted to a whole pixel. Start X 100 and finish X 301 give CInt(100.5) = 100,
            ' because CInt rounds halves to even, so the label lands at X 200.
            label_loc = New PointF(CInt((arrow_finish.X - arrow_start.X) / 2) + arrow_start.X, arrow_finish.Y)
        Else
            label_loc = arrow_finish
        End If
        newOutline = Pens.White

        ' Highlighted states write in blue and the others in black, so selection alone does not
        ' change the label colour.
        Select Case oDrawStatus.Status
            Case DrawStatus.eDrawStatus.normal
                newBrush = Brushes.Black
            Case DrawStatus.eDrawStatus.highlighted
                newBrush = Brushes.Blue
            Case DrawStatus.eDrawStatus.selected
                newBrush = Brushes.Black
            Case DrawStatus.eDrawStatus.selected_highlighted
                newBrush = Brushes.Blue
        End Select

        newFont = CaptionFont(12)
        ' The white pen is passed as the label outline along with the 12-pixel caption font. The
        ' arrow runs from arrow_start to the label location.
        DrawHelpers.labelArrow(g, arrow_start, label_loc, sLabel, newBrush, newOutline, newFont, iTagWidth)
    End Sub

    Public Overrides Sub OnPaintEventHandlerBackground(ByRef g As System.Drawing.Graphics, ByRef oDrawStatus As DrawStatus, ByVal arrow_start As System.Drawing.PointF, ByVal arrow_finish As System.Drawing.PointF, ByVal next_start As System.Drawing.PointF, ByVal iTagWidth As Integer, ByVal bDrawEventHandlers As Boolean)
        Dim lineColor As Color
        ' The line colour is the high end of the state colours, again with selection checked
        ' first.
        If oDrawStatus.isSelected Then
            lineColor = sel_high
        ElseIf oDrawStatus.isHighlighted Then
            lineColor = highlite_high
        Else
            lineColor = norm_high
        End If
        Dim outline As New Pen(lineColor, 10.0F)
        ' Uses the same integer midpoint as the foreground label, so the label, the short arrow
        ' and the black marker meet at one point.
        Dim mid_point As New PointF(CInt((arrow_finish.X - arrow_start.X) / 2) + arrow_start.X, (arrow_finish.Y))

        If bDrawEventHandlers Then
            'Draw handlers planner
            If next_start.IsEmpty Then
                ' PointF.IsEmpty is true only at (0, 0), so a next_start at the origin falls back
                ' to arrow_start. Either way this arrow ends at the midpoint.
                DrawHelpers.drawArrow(g, arrow_start, mid_point, outline, iTagWidth, False, Nothing)
            Else
                DrawHelpers.drawArrow(g, next_start, mid_point, outline, iTagWidth, False, Nothing)
            End If
        Else
            'Draw target planner
            Dim blink_pen As Pen

            ' The helper receives a 4-pixel green pen only when the status is blinked, and Nothing
            ' otherwise.
            blink_pen = CType(IIf(oDrawStatus.isBlinked, New Pen(Color.Green, 4), Nothing), Pen)

            DrawHelpers.drawArrow(g, arrow_start, arrow_finish, outline, iTagWidth, False, blink_pen)
        End If


        'Point to initial route
        If bDrawEventHandlers Then
            ' The 10 by 10 marker has its left edge at the midpoint and is centred vertically on
            ' the line's Y, marking where the handler route begins.
            g.FillRectangle(Brushes.Black, mid_point.X, mid_point.Y - 5, 10, 10)
        End If

    End Sub

End Class
