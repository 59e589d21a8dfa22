' Converts coordinates between window space and model space. Window space is panel pixels, shifted
' by the scroll position and multiplied by a zoom. The same mapping can also be applied to a
' Graphics object for drawing. Every conversion reads two pieces of shared state: the zoom in
' ptScale and the offset copied from the panel's scroll position, so the offset should be
' refreshed before converting or painting. setPanel pushes the zoomed model size and the stored
' offset back to a panel, and SaveConfig and LoadConfig keep both as XML attributes.
Imports gfInterface.Utils
Public Class uiDrawOptions
    Private ptOffset As System.Drawing.Point
    Private ptScale As System.Drawing.PointF
    Private msngScaleFactor As Single = 1

    Public Sub New()
        ' Goes through the property so ptScale is filled too; left at (0,0), every window-to-model
        ' conversion would divide by zero.
        Me.ScaleFactor = 1
        ptOffset = New System.Drawing.Point(0, 0)
    End Sub

    ''' <summary>
    ''' RectangleF.Contains counts the left and top edges as inside but not the right and bottom
    ''' edges.
    ''' </summary>
    Function IsPointInside(ByVal ptWindowPoint As System.Drawing.PointF, ByVal rectModelrect As System.Drawing.RectangleF)
        'is the point an almost exact hit

        Return rectModelrect.Contains(WindowToModel(ptWindowPoint))
    End Function
    Function GetDistanceBetween(ByVal ptWindowPoint As System.Drawing.PointF, ByVal rectModelrect As System.Drawing.RectangleF)
        'returns how far away the two points are
        'useful for selecting the closest target under the pointer

        Dim ptPointInModel As PointF = WindowToModel(ptWindowPoint)
        Dim ptRectCenter As New PointF(rectModelrect.Left + (rectModelrect.Width / 2), rectModelrect.Top + (rectModelrect.Height / 2))
        ' Euclidean distance in model units from the point to the rectangle's center; center
        ' (10,10) and point (13,14) give sqrt(9+16) = 5.
        GetDistanceBetween = Math.Sqrt(Math.Pow(Math.Abs(ptRectCenter.X - ptPointInModel.X), 2) + Math.Pow(Math.Abs(ptRectCenter.Y - ptPointInModel.Y), 2))
    End Function

    Public Property ScaleFactor() As Single
        Get
            ScaleFactor = msngScaleFactor
        End Get
        Set(ByVal x As Single)
            msngScaleFactor = x
            ' Both axes always get the same zoom, and ptScale is what the conversions and
            ' TransformGraphics read.
            ptScale = New System.Drawing.PointF(x, x)
        End Set
    End Property
    Public Sub UpdateFromAutoscroll(ByVal oAutoScroll As System.Drawing.Point)
        ' Stores AutoScrollPosition as read, which WinForms reports as zero or negative once
        ' scrolled.
        ptOffset = New Point(oAutoScroll.X, oAutoScroll.Y)
    End Sub

    Public ReadOnly Property Offset() As System.Drawing.Point
        Get
            Offset = ptOffset
        End Get
    End Property
    Public Sub setPanel(ByRef oPanel As System.Windows.Forms.Panel, ByVal oSize As System.Drawing.Size)
        'sets the scrolling region to be exactly the big enough for the model, avoids creation of graphics object with height > 32000
        oPanel.AutoScrollMinSize = New Size(oSize.Width * Me.ScaleFactor, oSize.Height * Me.ScaleFactor)
        ' The sign is flipped because AutoScrollPosition is assigned positive distances though
        ' read back negative.
        oPanel.AutoScrollPosition = New Point(ptOffset.X * -1, ptOffset.Y * -1)

    End Sub
    Private Function convertX_WindowToModel(ByVal x As Single) As Single
        ' Inverse of convertX_ModelToWindow: with scale 2 and offset -100, window x 300 becomes
        ' (300 + 100) / 2 = 200.
        Return (x - ptOffset.X) / ptScale.X
    End Function
    Private Function convertY_WindowToModel(ByVal y As Single) As Single
        Return (y - ptOffset.Y) / ptScale.Y
    End Function
    Public Function WindowToModel(ByVal ptPoint As System.Drawing.PointF) As System.Drawing.PointF
        Return New PointF(convertX_WindowToModel(ptPoint.X), convertY_WindowToModel(ptPoint.Y))
    End Function
    Public Function WindowToModel(ByVal ptPoint As System.Drawing.Point) As System.Drawing.Point
        ' The Single results are converted to Integer when building the Point, so these overloads
        ' return rounded coordinates.
        Return New Point(convertX_WindowToModel(ptPoint.X), convertY_WindowToModel(ptPoint.Y))
    End Function
    Public Function WindowToModel(ByVal szSize As System.Drawing.Size) As System.Drawing.Size
        ' Sizes are only scaled, never shifted by the offset.
        Return New Size(szSize.Width / ptScale.X, szSize.Height / ptScale.Y)
    End Function
    Public Function WindowToModel(ByVal rectWindow As System.Drawing.Rectangle) As System.Drawing.Rectangle
        Return New Rectangle(WindowToModel(rectWindow.Location), WindowToModel(rectWindow.Size))
    End Function
    Private Function convertX_ModelToWindow(ByVal x As Single) As Single
        Return x * ptScale.X + ptOffset.X
    End Function
    Private Function convertY_ModelToWindow(ByVal y As Single) As Single
        Return y * ptScale.Y + ptOffset.Y
    End Function
    Public Function ModelToWindow(ByVal ptPoint As System.Drawing.PointF) As System.Drawing.PointF
        Return New PointF(convertX_ModelToWindow(ptPoint.X), convertY_ModelToWindow(ptPoint.Y))
    End Function
    Public Function ModelToWindow(ByVal ptPoint As System.Drawing.Point) As System.Drawing.Point
        Return New Point(convertX_ModelToWindow(ptPoint.X), convertY_ModelToWindow(ptPoint.Y))
    End Function
    Public Function ModelToWindow(ByVal szSize As System.Drawing.Size) As System.Drawing.Size
        Return New Size(szSize.Width * ptScale.X, szSize.Height * ptScale.Y)
    End Function
    Public Function ModelToWindow(ByVal rectWindow As System.Drawing.Rectangle) As System.Drawing.Rectangle
        Return New Rectangle(ModelToWindow(rectWindow.Location), ModelToWindow(rectWindow.Size))
    End Function

    Public Function TransformGraphics(ByRef oGraphics As System.Drawing.Graphics) As System.Drawing.Graphics
        ' With the default prepend order, drawn points are scaled first and translated second,
        ' matching ModelToWindow's x * scale + offset.
        oGraphics.TranslateTransform(ptOffset.X, ptOffset.Y)
        oGraphics.ScaleTransform(ptScale.X, ptScale.Y)
        Return oGraphics
    End Function

    Public Sub SaveConfig(ByRef xmlWriter As System.Xml.XmlTextWriter)
        xmlWriter.WriteAttributeString("zoom_x", ptScale.X)
        xmlWriter.WriteAttributeString("zoom_y", ptScale.Y)
        xmlWriter.WriteAttributeString("offset_x", ptOffset.X)
        xmlWriter.WriteAttributeString("offset_y", ptOffset.Y)
    End Sub

    Public Sub LoadConfig(ByRef oServerConfig As System.Xml.XmlNode)
        ' Only zoom_x is read and it sets both axes, so the zoom_y that SaveConfig writes is not
        ' used here.
        Me.ScaleFactor = safeGetSngAttribute(oServerConfig, "zoom_x", 1)
        ptOffset = New Point(safeGetLngAttribute(oServerConfig, "offset_x", 0), safeGetLngAttribute(oServerConfig, "offset_y", 0))
    End Sub


End Class
