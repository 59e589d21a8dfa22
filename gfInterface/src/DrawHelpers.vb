Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports gfInterface.Utils

Public Module DrawHelpers

    ''' <summary>
    ''' Leaves RGB unchanged and scales alpha by transparency. 0.5 turns alpha 255 into about 127.
    ''' </summary>
    Public Function colmatrix_faded(ByVal transparency As Double) As ColorMatrix
        Dim cmMatr As New ColorMatrix

        cmMatr.Matrix00 = 1
        cmMatr.Matrix11 = 1
        cmMatr.Matrix22 = 1
        cmMatr.Matrix33 = transparency
        Return cmMatr
    End Function


    ''' <summary>
    ''' Zeroes RGB and keeps a quarter of the alpha, giving a faint black silhouette.
    ''' </summary>
    Public Function colmatrix_dropshadow() As ColorMatrix
        Dim cmMatr As New ColorMatrix

        cmMatr.Matrix00 = 0
        cmMatr.Matrix11 = 0
        cmMatr.Matrix22 = 0
        cmMatr.Matrix33 = 0.25
        Return cmMatr
    End Function

    ''' <summary>
    ''' Each output channel is the average of R, G and B. (255, 0, 0) becomes about (85, 85, 85).
    ''' </summary>
    Public Function colmatrix_greyscale() As ColorMatrix
        Dim cmMatr As New ColorMatrix
        cmMatr.Matrix00 = 0.33333334!
        cmMatr.Matrix01 = 0.33333334!
        cmMatr.Matrix02 = 0.33333334!
        cmMatr.Matrix10 = 0.33333334!
        cmMatr.Matrix11 = 0.33333334!
        cmMatr.Matrix12 = 0.33333334!
        cmMatr.Matrix20 = 0.33333334!
        cmMatr.Matrix21 = 0.33333334!
        cmMatr.Matrix22 = 0.33333334!
        Return cmMatr
    End Function

    Public Function colmatrix_lighten() As ColorMatrix
        Dim cmMatr As New ColorMatrix
        ' Only alpha changes: it is halved, so the background shows through.
        cmMatr.Matrix33 = 0.5
        Return cmMatr
    End Function

    ''' <summary>
    ''' When the bitmap has no alpha channel it is disposed here, so callers must switch to the
    ''' returned bitmap. A bitmap that already has alpha is returned as the same object.
    ''' </summary>
    Public Function MakeAlphaImage(ByRef b As Bitmap)
        Dim newBitmap As Bitmap
        If Not Image.IsAlphaPixelFormat(b.PixelFormat) Then
            newBitmap = New Bitmap(b.Width, b.Height, PixelFormat.Format32bppArgb) ' includes alpha channel... required for color matrices
            Dim g As Graphics = Graphics.FromImage(newBitmap)
            g.DrawImage(b, 0, 0)
            g.Dispose()
            b.Dispose()
        Else
            newBitmap = b
        End If
        Return newBitmap
    End Function

    'Solid Cursor based on an Image/Bitmap
    Public Function getCursorFromBitmap(ByVal oBitmap As Bitmap) As Cursor
        Dim ptrHICON As IntPtr
        ptrHICON = oBitmap.GetHicon
        Return New Cursor(ptrHICON)
    End Function

    Public Function effectBitmap(ByVal oImage As Image, ByVal cmEffect As ColorMatrix) As Image
        Dim imgAttr As New ImageAttributes
        ' create a new transparent colour matrix to allow for alpha value changes and set it into a new attribute object
        imgAttr.SetColorMatrix(cmEffect, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)

        ' create a new bitmap to draw onto
        Dim imgNew As Image = New Bitmap(oImage.Width, oImage.Height, PixelFormat.Format32bppArgb)
        ' The new 32bpp ARGB target keeps alpha changes. The source is not disposed, and the
        ' caller owns the result.
        Dim gr As Graphics = Graphics.FromImage(imgNew)

        gr.DrawImage(oImage, New Rectangle(0, 0, oImage.Width, oImage.Height), 0, 0, oImage.Width, oImage.Height, GraphicsUnit.Pixel, imgAttr)

        gr.Dispose()
        Return imgNew
    End Function

    Public Sub drawArrow(ByVal g As Graphics, ByVal mpt1 As PointF, ByVal mpt2 As PointF, ByVal oPen As Pen, _
        ByVal iTagWidth As Integer, Optional ByVal bShadow As Boolean = False, Optional ByVal oHighlightPen As Pen = Nothing)

        If bShadow Then
            Dim ptShadowOffset As PointF = New PointF(1, 1)
            Dim penArrrowShadow As New Pen(Color.DarkGray, 3)
            ' Shadow is drawn first, offset by (1,1), so it sits underneath. Passing False stops
            ' the recursion after one level.
            drawArrow(g, OffsetPoint(mpt1, ptShadowOffset), OffsetPoint(mpt2, ptShadowOffset), penArrrowShadow, iTagWidth, False)
        End If

        Dim direction As arrow_direction = GetArrowDirection(mpt1, mpt2)
        g.SmoothingMode = SmoothingMode.AntiAlias ' for anti aliased arrows!.. cleaner.. nicer

        ' The caller's pens are changed in place. On return oPen always has a NoAnchor end cap,
        ' while a highlight pen keeps ArrowAnchor only for straight arrows.
        oPen.StartCap = LineCap.Round
        oPen.EndCap = LineCap.ArrowAnchor
        If oHighlightPen IsNot Nothing Then
            oHighlightPen.EndCap = LineCap.ArrowAnchor
        End If

        If direction = arrow_direction.diagonal Then

            ' The diagonal head is a horizontal run of 3 × iTagWidth ending at mpt2. With
            ' iTagWidth 10 it starts 30 px left of mpt2.X.
            g.DrawLine(oPen, mpt2.X - iTagWidth * 3, mpt2.Y, mpt2.X, mpt2.Y)

            If oHighlightPen IsNot Nothing Then
                g.DrawLine(oHighlightPen, mpt2.X - iTagWidth * 3, mpt2.Y, mpt2.X, mpt2.Y)
            End If


            oPen.EndCap = LineCap.NoAnchor
            If oHighlightPen IsNot Nothing Then
                oHighlightPen.EndCap = LineCap.NoAnchor
            End If
            ' A horizontal stub of iTagWidth leaves mpt1, then a slanted segment joins it to the
            ' start of the head.
            g.DrawLine(oPen, mpt1.X, mpt1.Y, mpt1.X + iTagWidth, mpt1.Y)
            g.DrawLine(oPen, mpt1.X + iTagWidth, mpt1.Y, mpt2.X - iTagWidth * 3, mpt2.Y)

            If oHighlightPen IsNot Nothing Then
                g.DrawLine(oHighlightPen, mpt1.X + iTagWidth, mpt1.Y, mpt2.X - iTagWidth * 3 - 5, mpt2.Y)
            End If

        Else

            g.DrawLine(oPen, mpt1.X, mpt1.Y, mpt2.X, mpt2.Y)
            If oHighlightPen IsNot Nothing Then
                g.DrawLine(oHighlightPen, mpt1.X + iTagWidth, mpt1.Y, mpt2.X - 5, mpt2.Y)
            End If
            oPen.EndCap = LineCap.NoAnchor

        End If
        ' SmoothingMode is always left at None, not at whatever value it had before the call.
        g.SmoothingMode = SmoothingMode.None
    End Sub


    Private Enum arrow_direction
        horizontal
        vertical
        diagonal
    End Enum
    Private Function GetArrowDirection(ByVal mpt1 As PointF, ByVal mpt2 As PointF) As arrow_direction
        Dim direction As arrow_direction
        ' The horizontal test runs first, so points that are close on both axes count as
        ' horizontal.
        If FuzzyEquals(mpt1.Y, mpt2.Y, 10) Then
            direction = arrow_direction.horizontal
        ElseIf FuzzyEquals(mpt1.X, mpt2.X, 10) Then
            direction = arrow_direction.vertical
        Else
            direction = arrow_direction.diagonal
        End If
        Return direction
    End Function

    Public Sub labelArrow(ByVal g As Graphics, ByVal mpt1 As PointF, ByVal mpt2 As PointF, ByVal sText As String, ByVal oBrush As Brush, ByVal penOutliner As Pen, ByVal font As Font, ByVal iTagWidth As Integer)

        ' Empty text draws nothing. Passing Nothing throws here.
        If sText.Length > 0 Then ' dont do anything if no text is specified to be painted


            Dim direction As arrow_direction = GetArrowDirection(mpt1, mpt2)

            Dim horizontalTextAlign As StringAlignment = StringAlignment.Center

            If direction = arrow_direction.diagonal Then
                sText &= "  "
            End If

            Dim oTagrect As RectangleF
            oTagrect = PointsToRectangle(mpt1, mpt2)


            Dim iCaptionWidth As Integer
            Select Case direction
                Case arrow_direction.horizontal
                    ' Option Strict Off rounds the Single width into the Integer.
                    iCaptionWidth = oTagrect.Width
                Case arrow_direction.vertical
                    iCaptionWidth = 0
                Case arrow_direction.diagonal
                    ' Length of the slanted part only, leaving out the two horizontal runs. Width
                    ' 100, iTagWidth 10 and height 60 give √(80² + 60²) = 100.
                    iCaptionWidth = CInt(Math.Sqrt((Math.Pow((oTagrect.Width - iTagWidth * 2), 2) + Math.Pow(oTagrect.Height, 2))))
                    horizontalTextAlign = StringAlignment.Far
            End Select

            Dim textSize As SizeF = g.MeasureString(sText, font)
            Dim fontHeight As Single = textSize.Height
            ' Wrapping is limited to three lines of the measured height. Text still wider keeps
            ' that measured size.
            If textSize.Width > iCaptionWidth Then
                'Lets try word wrapping it onto second line.
                textSize = g.MeasureString(sText, font, New SizeF(iCaptionWidth, fontHeight * 2))
            End If

            If textSize.Width > iCaptionWidth Then
                'Lets try word wrapping it onto third line.
                textSize = g.MeasureString(sText, font, New SizeF(iCaptionWidth, fontHeight * 3))
            End If

            Dim oTextRect As New RectangleF(0, 0, textSize.Width, textSize.Height)
            Dim iTextX As Single = mpt1.X + iCaptionWidth / 2 - oTextRect.Width / 2
            ' Centres the text on the tag's height, then moves it half a line down.
            Dim iTextY As Single = mpt1.Y + oTagrect.Height / 2 - oTextRect.Height / 2 + fontHeight / 2

            oTagrect.Width = iCaptionWidth  'make sure the bounding rectangle isn't any bigger than the tag area.
            oTextRect.Offset(iTextX, iTextY)

            Dim oBounds As RectangleF = RectangleF.Union(oTagrect, oTextRect)

            Dim originalTransform As System.Drawing.Drawing2D.Matrix
            ' Translations and rotation below change g for every later draw, so the saved
            ' transform must be put back before leaving.
            originalTransform = g.Transform.Clone() 'save current transform so we go back to it later!

            Select Case direction
                Case arrow_direction.horizontal

                    ' Lifts the label by its own height so it sits above a horizontal line.
                    g.TranslateTransform(0, -textSize.Height)
                    g.TranslateTransform(oBounds.X, oBounds.Y)

                Case arrow_direction.vertical

                    g.TranslateTransform(oBounds.X, oBounds.Y)

                Case arrow_direction.diagonal

                    'first move the drawing origin to the top of the string (not sure how to handle center of string one can 
                    'only make a long line go in some general direction and the direction needs to take into account the 
                    'width of the string if its center aligned.. if we only did middle of string it would look like looking down the 
                    'barrel of a gun if the string was longer than the line (not good!)

                    g.TranslateTransform(mpt1.X + iTagWidth, mpt1.Y)

                    'rotate the canvas.. then the drawing origin
                    ' By the slanted part that drawArrow draws, from iTagWidth after mpt1 to 3 × iTagWidth before mpt2.
                    g.RotateTransform(90 - calculateLineAngleDeg(mpt2.X - mpt1.X - iTagWidth * 4, mpt2.Y - mpt1.Y))

                    Dim center As PointF = GetMidPoint(oBounds)
                    g.TranslateTransform(0, -(center.Y) - textSize.Height / 2)

            End Select

            ' The transform now carries the position, so the text box is drawn from the local
            ' origin.
            oBounds = New RectangleF(0, 0, oBounds.Width, oBounds.Height)

            DrawStringOutlined(sText, oBounds, g, oBrush, penOutliner, font, horizontalTextAlign, StringAlignment.Center)

            g.Transform = originalTransform 'reset to the original transform

        End If

    End Sub
    Public Sub DrawStringOutlined(ByVal sText As String, ByVal oRect As RectangleF, ByVal oCanvas As Graphics, _
                                    ByVal oBrush As Brush, ByVal penOutliner As Pen, ByVal drawFont As Font, _
                                    ByVal eHorizonalAlign As StringAlignment, ByVal eVerticalAlignment As StringAlignment)

        Dim gp As New System.Drawing.Drawing2D.GraphicsPath

        Dim fmt As New StringFormat
        fmt.Alignment = eHorizonalAlign
        fmt.LineAlignment = eVerticalAlignment

        oCanvas.DrawString(sText, drawFont, oBrush, oRect, fmt)

    End Sub

End Module
