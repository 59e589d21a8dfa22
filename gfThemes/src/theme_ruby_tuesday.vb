' Paints the tools, toolbox items, task containers and event-handler arrows of a graphical
' interface onto a supplied Graphics, with colors chosen by each element's DrawStatus. Most paint
' overrides first work out rectangles from the given area and the icon size. They then pick a
' gradient color pair by status, with selected checked before highlighted and normal as the
' fallback, and fill the background before drawing the icon and caption. The color fields belong
' to each instance. The pens, the task brush and the lazily built StringFormats are Shared, so
' every theme object uses the same ones. getToolTouchRect uses the same icon_caption_gap as the
' tool layout in OnPaintTool.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports gfInterface.ExtendedGraphics
Imports gfInterface.DrawHelpers
Imports System.Windows.Forms

Public Class theme_ruby_tuesday
        Inherits gfTheme


#Region "Color-Fields"

    ''' <summary>
    ''' Normal-state gradient pair, used by toolbox items and task titles; event-handler backgrounds
    ''' use only norm_high.
    ''' </summary>
    Private norm_low As Color = Color.FromKnownColor(KnownColor.Red)
    Private norm_high As Color = Color.FromKnownColor(KnownColor.RosyBrown)

    ''' <summary>
    ''' Highlight gradient pair; tool ellipses run from the high color to the low color.
    ''' </summary>
    Private highlite_low As Color = Color.FromArgb(255, 246, 202)
    Private highlite_high As Color = Color.FromArgb(247, 192, 91)
    ''' <summary>
    ''' Color of the ring drawn around a blinking tool.
    ''' </summary>
    Private blink_high As Color = Color.FromKnownColor(KnownColor.Green)


    ''' <summary>
    ''' Selection gradient pair, used for both the selected and selected_highlighted tool states.
    ''' </summary>
    Private sel_low As Color = Color.FromArgb(250, 224, 139)
    Private sel_high As Color = Color.FromArgb(238, 172, 25)

#End Region

    ''' <summary>
    ''' Shared pens, so changing one affects every instance of the theme and every task drawn with
    ''' it.
    ''' </summary>
    Public Shared penHighlight As Pen = New Pen(Color.FromKnownColor(KnownColor.ControlLightLight), 2)
    Public Shared penFrame As Pen = New Pen(Color.FromKnownColor(KnownColor.ControlLight), 1)
    Public Shared penShadow As Pen = New Pen(Color.FromKnownColor(KnownColor.ControlDark), 2)

    Public Shared task_background As Brush = SystemBrushes.Window
    ''' <summary>
    ''' Vertical gap in pixels between icon and caption, used by both getToolTouchRect and
    ''' OnPaintTool, so both change together.
    ''' </summary>
    Private icon_caption_gap As Integer = 5

#Region "Font-Setup"

    Private Shared _ToolItemCaptionFormat As StringFormat

    ''' <summary>
    ''' Built on first use and cached, so every later call returns the same StringFormat object:
    ''' left-aligned, vertically centered, trimmed with an ellipsis at a word boundary.
    ''' </summary>
    Private Shared ReadOnly Property ToolItemCaptionAlignment() As StringFormat
        Get
            If (_ToolItemCaptionFormat Is Nothing) Then
                _ToolItemCaptionFormat = New StringFormat
                _ToolItemCaptionFormat.Alignment = StringAlignment.Near
                _ToolItemCaptionFormat.LineAlignment = StringAlignment.Center
                _ToolItemCaptionFormat.Trimming = StringTrimming.EllipsisWord
            End If
            Return _ToolItemCaptionFormat
        End Get
    End Property


    Private Shared _toolCaptionFormat As StringFormat

    ''' <summary>
    ''' NoClip lets the caption draw past its layout rectangle; the text is centered horizontally
    ''' and top-aligned so it sits directly under the icon.
    ''' </summary>
    Private Shared ReadOnly Property ToolCaptionAlignment() As StringFormat
        Get
            If (_toolCaptionFormat Is Nothing) Then
                _toolCaptionFormat = New StringFormat(StringFormatFlags.NoClip)
                _toolCaptionFormat.Alignment = StringAlignment.Center
                _toolCaptionFormat.LineAlignment = StringAlignment.Near
                _toolCaptionFormat.Trimming = StringTrimming.EllipsisWord
            End If
            Return _toolCaptionFormat
        End Get
    End Property

    Private Shared _taskcaptionFormat As StringFormat

    ''' <summary>
    ''' Same settings as the toolbox-item format, but a separate cached instance used for task
    ''' titles.
    ''' </summary>
    Private Shared ReadOnly Property TaskCaptionAlignment() As StringFormat
        Get
            If (_taskcaptionFormat Is Nothing) Then
                _taskcaptionFormat = New StringFormat
                _taskcaptionFormat.Alignment = StringAlignment.Near
                _taskcaptionFormat.LineAlignment = StringAlignment.Center
                _taskcaptionFormat.Trimming = StringTrimming.EllipsisWord
            End If
            Return _taskcaptionFormat
        End Get
    End Property



#End Region

    ' used to calculate the touch rectangle
    Public Overrides Function getToolTouchRect(ByRef oToolIcon As Image) As SizeF
        ' For a 32x32 icon this gives 64 wide by 32*1.5+5 = 53 high; the doubled width leaves room
        ' for a caption wider than the icon.
        Return New SizeF(oToolIcon.Width * 2, oToolIcon.Height * 1.5 + Me.icon_caption_gap)
    End Function

#Region "paint events"

    Public Overrides Sub OnPaintTool(ByRef g As Graphics, ByRef oTouchedArea As RectangleF, ByRef oDrawStatus As DrawStatus, ByRef oToolIcon As Image, ByVal sLabel As String, ByVal oBackCol As Color, ByVal oClipRect As Rectangle)
        With g
            g.SmoothingMode = SmoothingMode.AntiAlias
            ' Centers the icon horizontally and places it 5 pixels below the top of the touched
            ' area.
            Dim loc_icon As PointF = New PointF(oTouchedArea.X + oTouchedArea.Width / 2 - oToolIcon.Width / 2, oTouchedArea.Y + 5)
            Dim rectIcon As RectangleF = New RectangleF(loc_icon, oToolIcon.Size)
            Dim irad As Single = rectIcon.Height / 2
            Dim rectCaption As RectangleF = oTouchedArea
            ' Inflate shrinks the height by the full icon height around the center, and Offset
            ' then moves it down by half the icon plus the gap. With area Y=0,H=53 and a 32 px
            ' icon, the result is Y=16,H=21 and then Y=37, which is where the icon ends.
            rectCaption.Inflate(0, -irad)
            rectCaption.Offset(0, irad + Me.icon_caption_gap)
            Dim oRect As RectangleF = New RectangleF(rectIcon.Location, rectIcon.Size)
            ' The status ellipse extends 5 pixels beyond the icon on every side.
            oRect.Inflate(5, 5)

            ' An empty clip rectangle means draw unconditionally; otherwise, painting is skipped
            ' before any fill when the area lies outside the clip.
            If Not oClipRect.IsEmpty Then
                If Not oClipRect.IntersectsWith(Rectangle.Round(oTouchedArea)) Then Exit Sub
            End If
            .FillRectangle(New SolidBrush(oBackCol), oTouchedArea)

            Dim captionBrush As Brush
            ' Highlighted states use a blue caption; the normal state draws no ellipse, only the
            ' background.
            Select Case oDrawStatus.Status

                Case DrawStatus.eDrawStatus.normal
                    captionBrush = Brushes.Black

                Case DrawStatus.eDrawStatus.highlighted
                    captionBrush = Brushes.Blue
                    .FillEllipse(New LinearGradientBrush(oRect, highlite_high, highlite_low, -30), oRect)

                Case DrawStatus.eDrawStatus.selected
                    captionBrush = Brushes.Black
                    .FillEllipse(New LinearGradientBrush(oRect, sel_high, sel_low, -30), oRect)

                Case DrawStatus.eDrawStatus.selected_highlighted
                    captionBrush = Brushes.Blue
                    .FillEllipse(New LinearGradientBrush(oRect, sel_high, sel_low, -30), oRect)

            End Select

            ' The blink ring is independent of status and is drawn on top of any status ellipse.
            If oDrawStatus.isBlinked Then
                .DrawEllipse(New Pen(Me.blink_high, 2), oRect)
            End If

            .DrawImage(oToolIcon, rectIcon)
            .DrawString(sLabel, CaptionFont(12), captionBrush, rectCaption, ToolCaptionAlignment)
        End With
    End Sub

    Public Overrides Sub OnPaintToolboxItem(ByRef g As Graphics, ByVal oButton As Panel, ByRef oDrawStatus As DrawStatus, ByRef oToolIcon As Image, ByVal sCaption As String, ByVal oBackCol As Color, ByVal bIconRight As Boolean)
        Dim offset As Integer = 4

        Try
            With g
                Dim rect As RectangleF = oButton.ClientRectangle
                ' Background band inset by offset at the top and bottom and 2 pixels narrower than
                ' the panel.
                Dim rectBack As RectangleF = New RectangleF(rect.X, rect.Y + offset, rect.Width - 2, rect.Height - (offset * 2))
                Dim rectIcon As RectangleF
                If bIconRight Then
                    ' Centers the icon vertically on the band. With a band at Y=4,H=24 and a 32 px
                    ' icon, Y = 4-(32-24)/2 = 0, so a taller icon overhangs the band equally above
                    ' and below.
                    rectIcon = New RectangleF(rectBack.Right - 4 - oToolIcon.Width, rectBack.Y - (oToolIcon.Height - rectBack.Height) / 2, oToolIcon.Width, oToolIcon.Height)
                Else
                    rectIcon = New RectangleF(rectBack.X + 4, rectBack.Y - (oToolIcon.Height - rectBack.Height) / 2, oToolIcon.Width, oToolIcon.Height)
                End If

                ' Icon width plus a 4 pixel margin on each side; the caption starts or ends this
                ' far from the band edge.
                Dim delta = oToolIcon.Width + 4 + 4
                Dim rectCaption As RectangleF
                If bIconRight Then
                    rectCaption = New RectangleF(rectBack.X + 4, rectBack.Y + 1, rectBack.Width - delta, rectBack.Height - 2)
                Else
                    rectCaption = New RectangleF(rectBack.X + delta, rectBack.Y + 1, rectBack.Width - delta - 10, rectBack.Height - 2)
                End If

                .FillRectangle(New SolidBrush(oBackCol), rect)
                .SmoothingMode = SmoothingMode.AntiAlias

                Dim lowColor As Color
                Dim highColor As Color
                ' Selection takes precedence over highlighting when both flags are set.
                If oDrawStatus.isSelected Then
                    lowColor = sel_low
                    highColor = sel_high
                ElseIf oDrawStatus.isHighlighted Then
                    lowColor = highlite_low
                    highColor = highlite_high
                Else
                    lowColor = norm_low
                    highColor = norm_high
                End If

                ' The gradient is sized to the whole client rectangle, although only the inset
                ' band is filled with it.
                Dim grBrush As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(rect, lowColor, highColor, 20, False)

                g.FillRectangle(grBrush, rectBack)

                .DrawImage(oToolIcon, rectIcon)

                ' With offset 4, this is (32-10)/2 = 11; it is a constant and does not follow the
                ' panel's height.
                Dim fSize As Single = ((32 - (offset + 1) * 2) / 2)

                ' Anti-aliasing is switched off again before the caption is drawn.
                .SmoothingMode = SmoothingMode.None
                .DrawString(sCaption, CaptionFont(fSize), Brushes.Black, rectCaption, ToolItemCaptionAlignment)

            End With
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub OnPaintTaskContainer(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef rectTask As RectangleF)
        ' Every status looks the same here, because oDrawStatus is not consulted; only the shared
        ' pens and task_background are used.
        DrawRoundRectangle_Embossed(g, penHighlight, penFrame, penShadow, task_background, rectTask, 10, False, False)
    End Sub

    Public Overrides Sub OnPaintTaskBackground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef mrectTaskTitle As RectangleF, ByVal sCaption As String)
        ' An empty title rectangle means there is no title to paint.
        If Not mrectTaskTitle.Equals(RectangleF.Empty) Then

            Dim backBrush As Brush
            Dim highColor As Color
            Dim lowColor As Color
            If oDrawStatus.isSelected Then
                lowColor = sel_low
                highColor = sel_high
            ElseIf oDrawStatus.isHighlighted Then
                lowColor = highlite_low
                highColor = highlite_high
            Else
                lowColor = norm_low
                highColor = norm_high
            End If

            backBrush = New Drawing2D.LinearGradientBrush(mrectTaskTitle, lowColor, highColor, 20, False)
            ' The two leading spaces push the caption right inside the left-aligned, vertically
            ' centered task format.
            DrawRoundRectangle_Embossed(g, penHighlight, penFrame, penShadow, backBrush, mrectTaskTitle, 10, False, False, "  " + sCaption, CaptionFont(10), TaskCaptionAlignment)
        End If
    End Sub

    ''' <summary>
    ''' Draws nothing; tasks get no foreground layer in this theme.
    ''' </summary>
    Public Overrides Sub OnPaintTaskForeground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByRef mrectTask As RectangleF)
    End Sub

    Public Overrides Sub OnPaintEventHandlerForeground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByVal arrow_start As PointF, ByVal arrow_finish As PointF, ByVal sLabel As String, ByVal iTagWidth As Integer, ByVal bDrawEventHandlers As Boolean)

        Dim pointNext As PointF
        If bDrawEventHandlers Then
            ' Midpoint X is rounded by CInt, which uses banker's rounding: start 100 and finish
            ' 301 give CInt(100.5)=100, so X=200, at the finish Y.
            pointNext = New PointF(CInt((arrow_finish.X - arrow_start.X) / 2) + arrow_start.X, arrow_finish.Y)
        Else
            pointNext = arrow_finish
        End If

        Dim fgBrush As Brush
        ' A white outline is passed to labelArrow together with the status-dependent text brush.
        Dim penOutline As Pen = Pens.White

        Select Case oDrawStatus.Status
            Case DrawStatus.eDrawStatus.normal
                fgBrush = Brushes.Black
            Case DrawStatus.eDrawStatus.highlighted
                fgBrush = Brushes.Blue
            Case DrawStatus.eDrawStatus.selected
                fgBrush = Brushes.Black
            Case DrawStatus.eDrawStatus.selected_highlighted
                fgBrush = Brushes.Blue
        End Select

        Dim font_trigger As Font = CaptionFont(12)

        DrawHelpers.labelArrow(g, arrow_start, pointNext, sLabel, fgBrush, penOutline, font_trigger, iTagWidth)

    End Sub

    Public Overrides Sub OnPaintEventHandlerBackground(ByRef g As Graphics, ByRef oDrawStatus As DrawStatus, ByVal arrow_start As PointF, ByVal arrow_finish As PointF, ByVal next_start As PointF, ByVal iTagWidth As Integer, ByVal bDrawEventHandlers As Boolean)

        ' Only the high color of each pair is used, for a solid 10-pixel-wide pen.
        Dim highColor As Color
        If oDrawStatus.isSelected Then
            highColor = sel_high
        ElseIf oDrawStatus.isHighlighted Then
            highColor = highlite_high
        Else
            highColor = norm_high
        End If


        Dim bgPen As Pen = New Pen(highColor, 10)

        Dim pointNext As PointF
        Dim penBlink As Pen
        ' Computed in the same way as in OnPaintEventHandlerForeground, so the background and
        ' label arrows share their end point.
        pointNext = New PointF(CInt((arrow_finish.X - arrow_start.X) / 2) + arrow_start.X, arrow_finish.Y)

        If bDrawEventHandlers Then

            ' PointF.IsEmpty is true only for (0,0), so a next_start at the origin falls back to
            ' arrow_start.
            If next_start.IsEmpty Then
                drawArrow(g, arrow_start, pointNext, bgPen, iTagWidth, False, Nothing)
            Else
                drawArrow(g, next_start, pointNext, bgPen, iTagWidth, False, Nothing)
            End If

        Else
            ' The green blink pen is passed only when blinking; otherwise drawArrow receives
            ' Nothing.
            penBlink = CType(IIf(oDrawStatus.isBlinked, New Pen(Color.Green, 4), Nothing), Pen)
            drawArrow(g, arrow_start, arrow_finish, bgPen, iTagWidth, False, penBlink)
        End If
        If bDrawEventHandlers Then
            ' The 10x10 black marker's left edge sits at the midpoint, and it is vertically
            ' centered on the arrow line.
            g.FillRectangle(Brushes.Black, pointNext.X, pointNext.Y - 5, 10, 10)
        End If
    End Sub
#End Region


End Class
