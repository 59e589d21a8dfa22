Imports System.Drawing
Imports System.Windows.Forms
Imports gfThemes
Imports Toolbox

''' <summary>
''' Checks the toolbox pane with the real X pointer driven by xdotool, and checks each theme's
''' painting by sampling pixels from bitmaps.
''' </summary>
Public Class ThemesToolboxTests
    Implements IDisposable

    ''' <summary>
    ''' Minimal toolbox item. Its single instance is each pane item's reference object, and the
    ''' tests compare against it with Assert.Same.
    ''' </summary>
    Private Class Tool
        Implements iToolBoxItem
        Public ReadOnly Property Tooltip() As Object Implements iToolBoxItem.Tooltip
            Get
                Return "a tool"
            End Get
        End Property
        Public ReadOnly Property Caption() As String Implements iToolBoxItem.Caption
            Get
                Return "Tool"
            End Get
        End Property
        Public ReadOnly Property Group() As String Implements iToolBoxItem.Group
            Get
                Return "Tools"
            End Get
        End Property
        Public ReadOnly Property Image() As Image Implements iToolBoxItem.Image
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Private ReadOnly moTool As New Tool
    ''' <summary>
    ''' A 32×32 icon filled with magenta by the constructor, so icon pixels are easy to find in item
    ''' pictures.
    ''' </summary>
    Private ReadOnly moIcon As New Bitmap(32, 32)
    Private moForm As Form

    Public Sub New()
        Using g As Graphics = Graphics.FromImage(moIcon)
            g.Clear(Color.Magenta)
        End Using
    End Sub

    ''' <summary>
    ''' Closes the last form that ShowPane made.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If moForm IsNot Nothing Then moForm.Close()
    End Sub

    ' A form at a fixed place holding a themed pane of n tools on the left and a drop target.
    Private Function ShowPane(ByVal n As Integer, ByVal oTarget As Control) As ToolboxPane
        Dim oForm As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(50, 50), .ClientSize = New Size(400, 300)}
        Dim oPane As New ToolboxPane With {.Theme = New theme_blue_monday, .Dock = DockStyle.Left, .Width = 200}
        ' The target is added before the pane. WinForms docks later-added controls first, so the
        ' pane takes the left 200 pixels and Fill takes the rest.
        oTarget.Dock = DockStyle.Fill
        oForm.Controls.Add(oTarget)
        oForm.Controls.Add(oPane)
        oForm.Show()
        moForm = oForm
        For i As Integer = 0 To n - 1
            ' The item ids are "t0", "t1" and so on; the drag test expects "t1". Every item shares
            ' moTool, and the last argument is True for odd indices.
            oPane.AddItem("Tool " & i, "t" & i, "", moIcon, moTool, i Mod 2 = 1)
        Next
        Application.DoEvents()
        Return oPane
    End Function

    ' Runs xdotool on the real (Xvfb) pointer while the forms go on handling their events. The
    ' pointer starts in the form's corner, away from the pane and the drop target's centre.
    Private Shared Sub Xdo(ByVal sFormat As String, ByVal ParamArray args() As Object)
        ' The command first parks the pointer at (420, 320) for 0.1 s, then runs the test's own
        ' steps. The process is started directly, without a shell.
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", "mousemove 420 320 sleep 0.1 " & String.Format(sFormat, args)) With {.UseShellExecute = False})
        ' dEnd stays at MaxValue until the process is seen to exit. Messages are pumped every 10
        ' ms throughout, and for 300 ms after the exit, so the forms handle the last pointer
        ' events.
        Dim dEnd As Date = Date.MaxValue
        While Now < dEnd ' and 300 ms more once it is done
            If p.HasExited And dEnd = Date.MaxValue Then dEnd = Now.AddMilliseconds(300)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Shared Function Centre(ByVal c As Control) As Point
        ' Screen point of the control's centre, using integer halves. For example, a 180×34 item
        ' gives (90, 17) before PointToScreen.
        Return c.PointToScreen(New Point(c.Width \ 2, c.Height \ 2))
    End Function

    Private Shared Function Picture(ByVal c As Control) As Bitmap
        ' Draws the control at its own size into a new bitmap.
        Dim bmp As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
        Return bmp
    End Function

    <Fact>
    Public Sub ToolboxPane_DrawsItems_HighlightsHover_SelectsAndActivates()
        Dim oPane As ToolboxPane = ShowPane(3, New Panel)
        Dim oSelected As New ArrayList, oActivated As New ArrayList
        AddHandler oPane.ItemSelected, Sub(s, e) oSelected.Add(e)
        AddHandler oPane.ItemActivate, Sub(s, e) oActivated.Add(e)
        Dim aItems As ToolBoxItem() = oPane.Items

        ' Hovering item 1 must highlight it and change how it is drawn, compared with the plain
        ' item 0.
        Xdo("mousemove {0} {1}", Centre(aItems(1)).X, Centre(aItems(1)).Y)
        Assert.True(aItems(1).Highlighted)
        ' In the plain item the magenta icon is at the left (x 10). In the hovered item it is at
        ' the right (width − 20). The band pixel at (100, 6) must differ between the two.
        Dim pNormal As Bitmap = Picture(aItems(0)), pHover As Bitmap = Picture(aItems(1))
        Assert.Equal(Color.Magenta.ToArgb, pNormal.GetPixel(10, 16).ToArgb)          ' icon left
        Assert.Equal(Color.Magenta.ToArgb, pHover.GetPixel(pHover.Width - 20, 16).ToArgb) ' icon right
        Assert.NotEqual(pNormal.GetPixel(100, 6), pHover.GetPixel(100, 6))            ' band colour

        Dim p As Point = Centre(aItems(0))
        Xdo("mousemove {0} {1} click 1 sleep 0.7 click 1", p.X, p.Y) ' a second click keeps the selection
        Assert.Equal(New Boolean() {True, False, False}, Array.ConvertAll(aItems, Function(o) o.Selected))
        Assert.Equal(0, CType(oSelected(oSelected.Count - 1), ToolBoxEventArgs).ItemIndex)
        ' The 0.7 s pause keeps these clicks from pairing with the earlier ones. Two clicks 80 ms
        ' apart make one double click, which raises ItemActivate with moTool.
        Xdo("mousemove {0} {1} sleep 0.7 click --repeat 2 --delay 80 1", p.X, p.Y)
        Assert.Same(moTool, CType(oActivated(0), ToolBoxEventArgs).ObjectReference)
    End Sub

    <Fact>
    Public Sub ToolboxPane_ScrollButtonsMoveOverflowingItems()
        ' Twelve items overflow the pane, so its scroll buttons are in use.
        Dim oPane As ToolboxPane = ShowPane(12, New Panel)
        Dim oGroup As Control = oPane.Controls("_GroupPanel")
        Dim aItems As ToolBoxItem() = oPane.Items

        ' Holding the down button for 1.5 s must bring the last item's bottom inside the group
        ' panel and push the first item above its top.
        Xdo("mousemove {0} {1} mousedown 1 sleep 1.5 mouseup 1", Centre(oPane.Controls("btnScrollDown")).X, Centre(oPane.Controls("btnScrollDown")).Y)
        Assert.True(aItems(11).Bottom <= oGroup.ClientSize.Height, "last item reached")
        Assert.True(aItems(0).Top < 0)

        ' Holding the up button returns the first item to its starting Top of 2.
        Xdo("mousemove {0} {1} mousedown 1 sleep 1.5 mouseup 1", Centre(oPane.Controls("btnScrollUp")).X, Centre(oPane.Controls("btnScrollUp")).Y)
        Assert.Equal(2, aItems(0).Top)
    End Sub

    <Fact>
    Public Sub ToolboxPane_DragCarriesTheItemsReferenceObject()
        Dim oTarget As New Panel With {.AllowDrop = True}
        Dim oDropped As ToolBoxEventArgs = Nothing
        ' The target takes the drop as a copy on both DragEnter and DragOver, and DragDrop reads
        ' the ToolBoxEventArgs out of the data.
        AddHandler oTarget.DragEnter, Sub(s, e) e.Effect = DragDropEffects.Copy
        AddHandler oTarget.DragOver, Sub(s, e) e.Effect = DragDropEffects.Copy
        AddHandler oTarget.DragDrop, Sub(s, e) oDropped = e.Data.GetData(GetType(ToolBoxEventArgs))
        Dim oPane As ToolboxPane = ShowPane(3, oTarget)

        Dim p As Point = Centre(oPane.Items(1)), pt As Point = Centre(oTarget)
        ' The press on item 1 is followed by small 10-pixel steps to start the drag. The pointer
        ' then moves to the target's centre and nudges 5, 5 twice, so drag-over events fire there
        ' before the release.
        Xdo("mousemove {0} {1} mousedown 1 sleep 0.3 mousemove_relative 10 0 sleep 0.3 mousemove_relative 10 0 sleep 0.3 mousemove {2} {3} sleep 0.3 mousemove_relative 5 5 sleep 0.3 mousemove_relative 5 5 sleep 0.5 mouseup 1", p.X, p.Y, pt.X, pt.Y)
        Assert.Equal("t1", oDropped.ItemId)
        Assert.Same(moTool, oDropped.ObjectReference)
    End Sub

    ' Paints one element into a white bitmap and returns its pixels as a string.
    Private Shared Function Paint(ByVal paintIt As Action(Of Graphics)) As String
        ' Samples every second pixel of a 200×80 bitmap, column by column. That gives 100 × 40 =
        ' 4000 ARGB values, so equal strings mean the same picture at that sampling.
        Dim bmp As New Bitmap(200, 80)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            paintIt(g)
        End Using
        Dim sb As New System.Text.StringBuilder
        For x As Integer = 0 To bmp.Width - 1 Step 2
            For y As Integer = 0 To bmp.Height - 1 Step 2
                sb.Append(bmp.GetPixel(x, y).ToArgb).Append(","c)
            Next
        Next
        Return sb.ToString
    End Function

    ' The dark pixels of a handler's label that a theme paints from (10, fStartY) to (190, fFinishY).
    Private Shared Function LabelPixels(ByVal t As gfTheme, ByVal sLabel As String, ByVal fStartY As Single, ByVal fFinishY As Single, ByVal bDrawEventHandlers As Boolean) As List(Of Point)
        ' Paints only the label, in normal status with 20 as the indent argument. It then collects
        ' every pixel darker than 0.5 brightness across the whole 200×80 bitmap.
        Dim bmp As New Bitmap(200, 80), aPixels As New List(Of Point)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            t.OnPaintEventHandlerForeground(g, New DrawStatus(DrawStatus.eDrawStatus.normal, DrawStatus.eHighlightStatus.normal), New PointF(10, fStartY), New PointF(190, fFinishY), sLabel, 20, bDrawEventHandlers)
        End Using
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                If bmp.GetPixel(x, y).GetBrightness < 0.5 Then aPixels.Add(New Point(x, y))
            Next
        Next
        Return aPixels
    End Function

    <Fact>
    Public Sub Themes_LabelLiesAlongTheHandlersArrow()
        For Each t As gfTheme In New gfTheme() {New theme_blue_monday, New theme_ruby_tuesday}
            ' Event handlers shown: the arrow ends at the midpoint (100), and so does its label.
            Dim aPixels As List(Of Point) = LabelPixels(t, "Then", 40, 40, True)
            Assert.NotEmpty(aPixels)
            ' Every dark pixel must lie between the arrow's start (x 10) and the midpoint (x 100).
            Assert.All(aPixels, Sub(p) Assert.InRange(p.X, 10, 100))
            ' Diagonal: the label slopes as the slanted part from (30, 10) to (130, 70), by atan(60 / 100).
            aPixels = LabelPixels(t, "Then Then Then", 10, 70, False)
            ' Mean and second moments of the dark pixels. Half of atan2(2·fXY, fXX − fYY) is the
            ' main axis of the pixel cloud. Since y grows downward, a line falling to the right
            ' gives about atan(0.6) ≈ 31°, inside 28–34.
            Dim fX As Double = aPixels.Average(Function(p) p.X), fY As Double = aPixels.Average(Function(p) p.Y)
            Dim fXX As Double = aPixels.Average(Function(p) (p.X - fX) ^ 2), fYY As Double = aPixels.Average(Function(p) (p.Y - fY) ^ 2)
            Dim fXY As Double = aPixels.Average(Function(p) (p.X - fX) * (p.Y - fY))
            Assert.InRange(Math.Atan2(2 * fXY, fXX - fYY) / 2 * 180 / Math.PI, 28, 34)
        Next
    End Sub

    <Fact>
    Public Sub Themes_DrawEachElementInEachStatus()
        ' Picture of an untouched white bitmap. Every element in every status must paint something
        ' that differs from it.
        Dim sBlank As String = Paint(Sub(g)
                                     End Sub)
        ' Gives OnPaintToolboxItem a 180×34 control to size the button from.
        Dim oButton As New Panel With {.Size = New Size(180, 34)}
        For Each oTheme As gfTheme In New gfTheme() {New theme_blue_monday, New theme_ruby_tuesday}
            ' The lambdas below capture t, a local copy of the loop variable.
            Dim t As gfTheme = oTheme
            ' element -> its distinct pictures in the four draw states, each plain and blinked
            Dim htPictures As New Hashtable
            ' Each draw status is painted plain and blinked, and each element's distinct pictures
            ' are kept. With four statuses that is 8 paintings per element, so a count of 8 means
            ' all differ and 1 means all are the same.
            For Each eStatus As DrawStatus.eDrawStatus In [Enum].GetValues(GetType(DrawStatus.eDrawStatus))
                For Each eBlink As DrawStatus.eHighlightStatus In New DrawStatus.eHighlightStatus() {DrawStatus.eHighlightStatus.normal, DrawStatus.eHighlightStatus.blinked}
                    Dim s As New DrawStatus(eStatus, eBlink)
                    Dim oPaint As New Dictionary(Of String, Action(Of Graphics)) From {
                        {"tool", Sub(g) t.OnPaintTool(g, New RectangleF(New PointF(0, 0), t.getToolTouchRect(moIcon)), s, moIcon, "Tool", Color.White, Rectangle.Empty)},
                        {"task", Sub(g) t.OnPaintTaskContainer(g, s, New RectangleF(5, 5, 180, 70))},
                        {"title", Sub(g) t.OnPaintTaskBackground(g, s, New RectangleF(5, 5, 180, 20), "Task")},
                        {"arrow", Sub(g) t.OnPaintEventHandlerBackground(g, s, New PointF(10, 10), New PointF(190, 70), New PointF, 20, False)},
                        {"label", Sub(g) t.OnPaintEventHandlerForeground(g, s, New PointF(10, 40), New PointF(190, 40), "Then", 20, False)},
                        {"button", Sub(g) t.OnPaintToolboxItem(g, oButton, s, moIcon, "Tool", Color.White, False)}}
                    For Each sElement As String In oPaint.Keys
                        If htPictures(sElement) Is Nothing Then htPictures(sElement) = New ArrayList
                        Dim sPicture As String = Paint(oPaint(sElement))
                        Assert.NotEqual(sBlank, sPicture)
                        ' ArrayList.Contains compares the strings by value, so repeated pictures
                        ' are counted once.
                        If Not htPictures(sElement).Contains(sPicture) Then htPictures(sElement).Add(sPicture)
                    Next
                Next
            Next
            ' The tool shows all four states and the blink ring; selection wins over highlight on the
            ' title, arrow and button; only the arrow blinks; the label is black or blue.
            Dim htExpected As New Hashtable From {{"tool", 8}, {"task", 1}, {"title", 3}, {"arrow", 6}, {"label", 2}, {"button", 3}}
            For Each sElement As String In htExpected.Keys
                ' On failure the message names the theme type, the element and the count found.
                Assert.True(htExpected(sElement) = htPictures(sElement).Count, oTheme.GetType.Name & " " & sElement & ": " & htPictures(sElement).Count)
            Next
        Next
    End Sub

End Class
