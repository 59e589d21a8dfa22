' Shared GDI+ drawing helpers. The colmatrix_* functions build colour matrices that effectBitmap
' applies to make faded, shadowed, greyscale or lightened copies of an image. MakeAlphaImage
' converts a bitmap to a 32bpp ARGB one. drawArrow and labelArrow both sort an arrow into
' horizontal, vertical or diagonal with GetArrowDirection and use the same tag width, so a label
' lines up with the shape that was drawn. labelArrow saves and restores the Graphics transform
' around its text drawing, while drawArrow leaves its pens' caps changed and smoothing set to
' None.
Imports gfInterface

Module DrawHelpers

#Region "Image routines"
    ''' <summary>
    ''' Starts from the identity matrix and scales only alpha, so a transparency of 0.5 turns an
    ''' opaque pixel's alpha of 255 into about 128 while colours stay unchanged.
    ''' </summary>
    Public Function colmatrix_faded(ByVal transparency As Double) As Drawing.Imaging.ColorMatrix
        Dim cm As New Drawing.Imaging.ColorMatrix
        cm.Matrix00 = 1 '-- red
        cm.Matrix11 = 1 '-- green
        cm.Matrix22 = 1 '-- blue
        cm.Matrix33 = CType(transparency, Single) '-- alpha
        Return cm
    End Function

    ''' <summary>
    ''' Zeroing the three colour diagonals with no translation row makes every pixel black, and
    ''' alpha is cut to a quarter of its original value.
    ''' </summary>
    Public Function colmatrix_dropshadow() As Drawing.Imaging.ColorMatrix
        Dim cm As New Drawing.Imaging.ColorMatrix
        cm.Matrix00 = 0 '-- red
        cm.Matrix11 = 0 '-- green
        cm.Matrix22 = 0 '-- blue
        cm.Matrix33 = 0.25 '-- alpha
        Return cm
    End Function

    ''' <summary>
    ''' Each output channel takes a third of each input channel, so (90, 30, 0) becomes (40, 40,
    ''' 40). Alpha keeps its identity value of 1.
    ''' </summary>
    Public Function colmatrix_greyscale() As Drawing.Imaging.ColorMatrix
        Dim cm As New Drawing.Imaging.ColorMatrix
        cm.Matrix00 = 1 / 3
        cm.Matrix01 = 1 / 3
        cm.Matrix02 = 1 / 3
        cm.Matrix10 = 1 / 3
        cm.Matrix11 = 1 / 3
        cm.Matrix12 = 1 / 3
        cm.Matrix20 = 1 / 3
        cm.Matrix21 = 1 / 3
        cm.Matrix22 = 1 / 3
        Return cm
    End Function

    ''' <summary>
    ''' Halves alpha only, giving the same result as colmatrix_faded(0.5).
    ''' </summary>
    Public Function colmatrix_lighten() As Drawing.Imaging.ColorMatrix
        Dim cm As New Drawing.Imaging.ColorMatrix
        cm.Matrix33 = 0.5 '-- alpha
        Return cm
    End Function

    ''' <summary>
    ''' When the pixel format has no alpha, the bitmap is copied into a new 32bpp ARGB bitmap and
    ''' the passed one is disposed. Callers must therefore continue with the returned image, not the
    ''' one they passed in.
    ''' </summary>
    Public Function MakeAlphaImage(ByRef b As Bitmap)
        Dim hasalpha As Boolean = Bitmap.IsAlphaPixelFormat(b.PixelFormat)
        If hasalpha = False Then
            Dim newBitmap As New Bitmap(b.Width, b.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Dim g As Graphics = Graphics.FromImage(newBitmap)
            g.DrawImage(b, 0, 0)
            g.Dispose()
            b.Dispose()

            Return newBitmap
        Else
            Return b
        End If
    End Function

    ''' <summary>
    ''' The cursor wraps the icon handle created by GetHicon.
    ''' </summary>
    Public Function getCursorFromBitmap(ByVal oBitmap As Bitmap) As Cursor
        Dim pIcon As IntPtr = oBitmap.GetHicon
        Return New Cursor(pIcon)
    End Function

    ''' <summary>
    ''' Draws the source through ImageAttributes into a new bitmap of the same size, so the source
    ''' image itself is never altered.
    ''' </summary>
    Public Function effectBitmap(ByVal oImage As Drawing.Image, ByVal cmEffect As Drawing.Imaging.ColorMatrix) As Drawing.Image
        Dim iaAttr As New Drawing.Imaging.ImageAttributes
        iaAttr.SetColorMatrix(cmEffect, Drawing.Imaging.ColorMatrixFlag.Default, Drawing.Imaging.ColorAdjustType.Bitmap)

        ' The 32bpp ARGB format keeps the alpha the matrix produces, which the faded and shadow
        ' matrices depend on.
        Dim bmp As Drawing.Image = New Bitmap(oImage.Width, oImage.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        Dim gfx As Graphics = Graphics.FromImage(bmp)
        gfx.DrawImage(oImage, New Rectangle(0, 0, oImage.Width, oImage.Height), 0, 0, oImage.Width, oImage.Height, _
            GraphicsUnit.Pixel, iaAttr)
        gfx.Dispose()

        Return bmp
    End Function
#End Region

#Region "Drawing functions"
    ''' <summary>
    ''' For diagonal arrows, iTagWidth is the length of the horizontal segment that ends at mpt2.
    ''' The pens' StartCap and EndCap are changed here and are not restored afterwards.
    ''' </summary>
    Public Sub drawArrow(ByVal g As Graphics, _
                    ByVal mpt1 As PointF, _
                    ByVal mpt2 As PointF, _
                    ByVal oPen As Pen, _
                    ByVal iTagWidth As Integer, _
                    Optional ByVal bShadow As Boolean = False, _
                    Optional ByVal oHighlightPen As Pen = Nothing _
                    )
        ' VB's / produces a Double and the Integer assignment uses banker's rounding, so a tag of
        ' 7 gives 4 and a tag of 5 gives 2.
        Dim iWidth2 As Integer = iTagWidth / 2
        Dim oEdgeDir As arrow_direction

        'draw shadow
        If bShadow = True Then
            ' The shadow is the same arrow shifted one pixel right and down. It is drawn first so
            ' the real arrow paints over it, and the recursive call passes no shadow flag, so
            ' recursion stops after one level.
            Dim ptShadow As New PointF(1, 1)
            Dim oShadowPoint1 As PointF = Utils.OffsetPoint(mpt1, ptShadow)
            Dim oShadowPoint2 As PointF = Utils.OffsetPoint(mpt2, ptShadow)
            Dim oPenShadow As New Pen(Color.DarkGray, 3)
            drawArrow(g, oShadowPoint1, oShadowPoint2, oPenShadow, iTagWidth)
        End If

        'determine edge direction
        oEdgeDir = GetArrowDirection(mpt1, mpt2)

        ' Antialiasing is switched on only for the arrow and is set to None at the end, not to
        ' whatever mode was set before.
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        oPen.StartCap = Drawing2D.LineCap.Round
        oPen.EndCap = Drawing2D.LineCap.ArrowAnchor

        If Not oHighlightPen Is Nothing Then
            oHighlightPen.EndCap = Drawing2D.LineCap.ArrowAnchor
        End If

        ' A diagonal arrow has three pieces: the arrowhead segment drawn first while ArrowAnchor
        ' is set, then the caps cleared, then a short start tag and the slanted middle. For mpt1
        ' (0,0), mpt2 (100,60) and a tag of 20, the pieces are (80,60)-(100,60), (0,0)-(10,0) and
        ' (10,0)-(80,60).
        If oEdgeDir = arrow_direction.diagonal Then
            g.DrawLine(oPen, mpt2.X - iTagWidth, mpt2.Y, _
                            mpt2.X, mpt2.Y)
            If Not oHighlightPen Is Nothing Then
                g.DrawLine(oHighlightPen, mpt2.X - iTagWidth, mpt2.Y, _
                            mpt2.X, mpt2.Y)
            End If

            oPen.EndCap = Drawing2D.LineCap.NoAnchor
            If Not oHighlightPen Is Nothing Then
                oHighlightPen.EndCap = Drawing2D.LineCap.NoAnchor
            End If

            g.DrawLine(oPen, mpt1.X, mpt1.Y, _
                mpt1.X + iWidth2, mpt1.Y)
            g.DrawLine(oPen, mpt1.X + iWidth2, mpt1.Y, mpt2.X - iTagWidth, mpt2.Y)

            If Not oHighlightPen Is Nothing Then
                g.DrawLine(oHighlightPen, mpt1.X + iTagWidth, mpt1.Y, mpt2.X - iTagWidth - 5, mpt2.Y)
            End If
        Else
            ' Horizontal and vertical arrows are a single straight line with the arrowhead at
            ' mpt2.
            g.DrawLine(oPen, mpt1.X, mpt1.Y, _
                        mpt2.X, mpt2.Y)
            If Not oHighlightPen Is Nothing Then
                g.DrawLine(oHighlightPen, mpt1.X + iTagWidth, mpt1.Y, mpt2.X - 5, mpt2.Y)
            End If
            oPen.EndCap = Drawing2D.LineCap.NoAnchor
        End If

        g.SmoothingMode = Drawing2D.SmoothingMode.None
    End Sub

    ''' <summary>
    ''' Coordinates are rounded to Int32 and compared with a tolerance of 10. Y is tested first, so
    ''' points that are nearly the same on both axes count as horizontal.
    ''' </summary>
    Private Function GetArrowDirection(ByVal mpt1 As PointF, ByVal mpt2 As PointF) As arrow_direction
        If Utils.FuzzyEquals(CType(mpt1.Y, Int32), CType(mpt2.Y, Int32), 10) = True Then
            Return arrow_direction.horizontal
        ElseIf Utils.FuzzyEquals(CType(mpt1.X, Int32), CType(mpt2.X, Int32), 10) = True Then
            Return arrow_direction.vertical
        Else
            Return arrow_direction.diagonal
        End If
    End Function

    Private Enum arrow_direction
        horizontal
        vertical
        diagonal
    End Enum


    ''' <summary>
    ''' Sizes and places the label along the arrow drawn by drawArrow with the same points and tag
    ''' width, wrapping the text to the arrow's usable length.
    ''' </summary>
    Public Sub labelArrow(ByVal g As Graphics, _
                    ByVal mpt1 As PointF, ByVal mpt2 As PointF, ByVal sText As String, _
                    ByVal oBrush As Brush, ByVal penOutliner As Pen, ByVal font As Drawing.Font, _
                    ByVal iTagWidth As Integer)

        ' Empty text draws nothing.
        If sText.Length > 0 Then
            Dim oArrowDir As arrow_direction = GetArrowDirection(mpt1, mpt2)

            Dim eHorizAlign As StringAlignment = StringAlignment.Center
            If oArrowDir = arrow_direction.diagonal Then
                sText = sText & "  " 'add padding for cursor
            End If

            Dim oOrigRect As RectangleF = Utils.PointsToRectangle(mpt1, mpt2)

            Dim iMaxWidth As Integer
            Select Case oArrowDir
                Case arrow_direction.horizontal
                    iMaxWidth = oOrigRect.Width
                Case arrow_direction.vertical
                    iMaxWidth = 0
                Case arrow_direction.diagonal
                    ' The usable length for a diagonal label is the slanted segment without its
                    ' two tags. A rectangle 100 wide and 60 high with a tag of 20 gives sqrt(60² +
                    ' 60²) ≈ 85.
                    iMaxWidth = Math.Sqrt((oOrigRect.Width - iTagWidth * 2) ^ 2 + oOrigRect.Height ^ 2)
                    eHorizAlign = StringAlignment.Far
            End Select

            Dim oTextBounds As SizeF = g.MeasureString(sText, font)
            Dim iTextHeight As Single = oTextBounds.Height

            ' Text too wide for iMaxWidth is measured again with wrapping, allowing up to two
            ' lines and then up to three.
            If oTextBounds.Width > iMaxWidth Then
                oTextBounds = g.MeasureString(sText, font, New SizeF(iMaxWidth, iTextHeight * 2))
            End If

            If oTextBounds.Width > iMaxWidth Then
                oTextBounds = g.MeasureString(sText, font, New SizeF(iMaxWidth, iTextHeight * 3))
            End If

            Dim oTextRect As New RectangleF(0, 0, oTextBounds.Width, oTextBounds.Height)
            Dim iMidLeft As Single = mpt1.X + iMaxWidth / 2 - oTextRect.Width / 2
            ' Centres the text over the span from mpt1 and then moves it down by half a single
            ' line height.
            Dim iMidTop As Single = mpt1.Y + oOrigRect.Height / 2 - oTextRect.Height / 2 + iTextHeight / 2

            oOrigRect.Width = iMaxWidth
            oTextRect.Offset(iMidLeft, iMidTop)

            ' The union covers both the arrow span and the text, and its size becomes the layout
            ' box that is drawn.
            Dim oRect As RectangleF = RectangleF.Union(oOrigRect, oTextRect)

            'get transform
            Dim oTransform As Drawing2D.Matrix = g.Transform.Clone

            Select Case oArrowDir
                Case arrow_direction.horizontal
                    ' For horizontal arrows, the text is raised by its own height so it sits above
                    ' the line.
                    g.TranslateTransform(0, -oTextBounds.Height)
                    g.TranslateTransform(oRect.X, oRect.Y)

                Case arrow_direction.vertical
                    g.TranslateTransform(oRect.X, oRect.Y)

                Case arrow_direction.diagonal
                    g.TranslateTransform(mpt1.X + iTagWidth, mpt1.Y)

                    Dim iAngle As Double
                    iAngle = Utils.calculateLineAngleDeg(mpt2.X - mpt1.X - iTagWidth * 2, _
                                                            mpt2.Y - mpt1.Y)
                    ' Rotates the axes to follow the slanted segment, whose run excludes both
                    ' tags, matching the segment drawArrow draws.
                    g.RotateTransform(90 - iAngle)

                    'need to move because rotation has moved stuff about
                    Dim oMidPoint As PointF = Utils.GetMidPoint(oRect)
                    g.TranslateTransform(0, -oMidPoint.Y - oTextBounds.Height / 2)

            End Select

            'draw the text
            Dim oTextRect2 As New RectangleF(0, 0, oRect.Width, oRect.Height)
            ' Because the transform now holds the position, the text box is placed at the new
            ' origin.
            oRect = oTextRect2

            DrawStringOutlined(sText, _
                oRect, _
                g, _
                oBrush, _
                penOutliner, _
                font, _
                eHorizAlign, StringAlignment.Center)

            'reset transform
            g.Transform = oTransform

        End If
    End Sub

    ''' <summary>
    ''' Draws the text with the brush inside oRect, using the horizontal and vertical alignments
    ''' passed in.
    ''' </summary>
    Public Sub DrawStringOutlined(ByVal sText As String, _
        ByVal oRect As RectangleF, _
        ByVal oCanvas As Graphics, _
        ByVal oBrush As Brush, _
        ByVal penOutliner As Pen, _
        ByVal drawFont As System.Drawing.Font, _
        ByVal eHorizonalAlign As StringAlignment, _
        ByVal eVerticalAlignment As StringAlignment)

        Dim oPath As New Drawing2D.GraphicsPath

        Dim fmt As New StringFormat
        fmt.Alignment = eHorizonalAlign
        fmt.LineAlignment = eVerticalAlignment

        oCanvas.DrawString(sText, drawFont, oBrush, oRect, fmt)
    End Sub


#End Region

End Module
