' Owner-drawn context-menu entry that carries a command, its source (plug-in, clipboard or file)
' and the event class, handler and plug-in it applies to. The constructor sends every click to the
' owning context menu's On_Click and hooks custom measure and draw handlers. The receiver of the
' command, such as uiEventHandler.DoCommand, reads Mode, FromPlugin and PlugIn back from the item.
' PlugIn falls back to the menu's dropped plug-in, and On_DrawItem takes each item's icon from it.
Option Strict Off
Option Explicit On
Public Class uiMenuItem
    Inherits MenuItem

    Private moEventClass As uiEventClass
    Private moEventHandler As uiEventHandler
    Private meMode As eUiMenuCommand
    Private mbTopLevel As Boolean
    ''' <summary>
    ''' Nothing for commands not tied to a plug-in, in which case PlugIn returns the context menu's
    ''' dropped plug-in.
    ''' </summary>
    Private moPlugIn As uiPlugInClass
    Private moContextMenu As uiContextMenu
    ''' <summary>
    ''' Records where the command's content comes from; FromFile, FromClipboard and FromPlugin each
    ''' compare against it.
    ''' </summary>
    Private meCommandSource As eCommandSource

#Region "Public Methods"

    ''' <summary>
    ''' The caption comes from the command, the plug-in or the source (see GetCaption); a click
    ''' runs the command on the menu's selected element.
    ''' </summary>
    Public Sub New(ByVal oContextMenu As uiContextMenu, ByRef oEventClass As uiEventClass, ByVal oEventHandler As uiEventHandler, ByVal eMenuCommand As eUiMenuCommand, ByVal eSource As eCommandSource, ByVal bTopLevel As Boolean, Optional ByVal oPlugIn As uiPlugInClass = Nothing, Optional ByVal sDescription As String = "")
        ' The caption is computed before any field is set, which is why GetCaption is Shared and
        ' uses only its arguments.
        MyBase.New(GetCaption(eMenuCommand, oPlugIn, eSource))
        moContextMenu = oContextMenu
        moEventClass = oEventClass
        moEventHandler = oEventHandler
        meMode = eMenuCommand
        meCommandSource = eSource
        mbTopLevel = bTopLevel
        moPlugIn = oPlugIn
        ' Clicks are handled by the context menu, not by this item.
        AddHandler Click, AddressOf oContextMenu.On_Click
        ' Owner drawing makes Windows Forms ask MeasureItem for the size and DrawItem for the
        ' painting, so both handlers are attached here.
        OwnerDraw = True
        AddHandler MeasureItem, AddressOf On_MeasureItem
        AddHandler DrawItem, AddressOf On_DrawItem
    End Sub

    ''' <summary>
    ''' A plug-in's tidied name takes priority. Without one, clipboard and file sources get fixed
    ''' captions with &amp; hotkey markers, and any other source uses the tidied enum name of the
    ''' command.
    ''' </summary>
    Public Shared Function GetCaption(ByVal eUiMenuCommand As eUiMenuCommand, ByRef oPlugIn As uiPlugInClass, ByVal eCommandSource As eCommandSource) As String
        If oPlugIn Is Nothing Then
            If eCommandSource = eCommandSource.clipboard Then
                Return "&Paste from Clipboard"
            ElseIf eCommandSource = eCommandSource.file Then
                Return "&Load from File"
            Else
                Return gfInterface.Utils.TidyString(gfInterface.Utils.GetEnumName(eUiMenuCommand))
            End If
        Else
            Return gfInterface.Utils.TidyString(oPlugIn.Name)
        End If
    End Function

    Public ReadOnly Property FromFile() As Boolean
        Get
            Return (meCommandSource = eCommandSource.file)
        End Get
    End Property
    Public ReadOnly Property NearestTask() As uiTask
        Get
            Return moContextMenu.NearestTask
        End Get
    End Property

    Public ReadOnly Property FromClipboard() As Boolean
        Get
            Return (meCommandSource = eCommandSource.clipboard)
        End Get
    End Property

    Public ReadOnly Property FromPlugin() As Boolean
        Get
            Return (meCommandSource = eCommandSource.plugin)
        End Get
    End Property


    ''' <summary>
    ''' Created on first use and reused for every draw of this item: left-aligned, vertically
    ''' centred, with &amp; shown as an underlined hotkey.
    ''' </summary>
    Private msfMenuItem As StringFormat
    Private ReadOnly Property sfMenuItem() As StringFormat
        Get
            If msfMenuItem Is Nothing Then
                msfMenuItem = New StringFormat()
                msfMenuItem.Alignment = StringAlignment.Near
                msfMenuItem.LineAlignment = StringAlignment.Center
                msfMenuItem.FormatFlags = StringFormatFlags.DisplayFormatControl
                msfMenuItem.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
            End If

            Return msfMenuItem

        End Get
    End Property
    Public ReadOnly Property Mode() As eUiMenuCommand
        Get
            Return meMode
        End Get
    End Property
    Public ReadOnly Property PlugIn() As uiPlugInClass
        Get
            If moPlugIn Is Nothing Then
                Return moContextMenu.DroppedPlugIn
            Else
                Return moPlugIn
            End If
        End Get
    End Property
    Public ReadOnly Property TopLevel() As Boolean
        Get
            Return mbTopLevel
        End Get
    End Property

    Public ReadOnly Property EventClass() As uiEventClass
        Get
            Return moEventClass
        End Get
    End Property

    Public ReadOnly Property EventHandler() As uiEventHandler
        Get
            Return moEventHandler
        End Get
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' The width is the text before the first comma, with &amp; removed, plus the 30-pixel icon
    ''' margin; for example, "&amp;Paste,x" is measured as "Paste". A separator, whose text is "-",
    ''' gets height 3 and every other item 22.
    ''' </summary>
    Public Sub On_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        ' Layout: includes a margin of 30 pixels down the left hand side of each menu for the icon
        Dim oMenu As MenuItem
        Dim sText() As String
        Dim sizeText As SizeF

        oMenu = CType(sender, MenuItem)
        sText = oMenu.Text.Split(","c)
        sizeText = e.Graphics.MeasureString(sText(0).Replace("&", ""), SystemInformation.MenuFont)

        e.ItemWidth = sizeText.Width + 30

        ' Set custom height depending on whether the menu item dropped is a seperator or not
        If oMenu.Text = "-" Then
            e.ItemHeight = 3
        Else
            e.ItemHeight = 22
        End If

    End Sub

    Public Sub On_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' Any error during drawing moves on to the next statement instead of leaving the handler.
        On Error Resume Next

        Dim oMenu As MenuItem
        Dim sText() As String
        Dim ImageBMP As Bitmap
        Dim DrawImage As Bitmap
        Dim g As Graphics
        Dim img As System.Drawing.Image
        Dim myBrush As Brush

        oMenu = CType(sender, MenuItem)
        sText = oMenu.Text.Split(","c)

        ' The text area begins 30 pixels in, past the icon column, and is the rectangle the
        ' caption is drawn into.
        Dim rectText As New RectangleF(30, _
                                       e.Bounds.Top, _
                                       e.Bounds.Width - 30, e.Bounds.Height)


        ' The plug-in's image is scaled into an 18x18 bitmap, drawn one pixel larger than the
        ' target so that it reaches the edges.
        ImageBMP = New Bitmap(Me.PlugIn.Image)
        DrawImage = New Bitmap(18, 18)
        g = Graphics.FromImage(DrawImage)

        g.DrawImage(ImageBMP, 0, 0, DrawImage.Width + 1, DrawImage.Height + 1)
        g.Dispose()
        ImageBMP.Dispose()
        img = DrawImage

        ' The highlight is drawn only when the item is selected and enabled: the full bounds are
        ' filled and outlined, then a disabled-style copy of the icon is drawn at offset 4 under
        ' the normal icon at offset 2.
        If (e.State And DrawItemState.Selected) = DrawItemState.Selected And Not (e.State And DrawItemState.Disabled) = DrawItemState.Disabled Then
            e.Graphics.FillRectangle(ui.task_box_brush, e.Bounds)
            myBrush.Dispose()
            e.Graphics.DrawRectangle(SystemPens.Highlight, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1)
            ControlPaint.DrawImageDisabled(e.Graphics, img, e.Bounds.Left + 4, e.Bounds.Top + 4, SystemColors.InactiveCaptionText)
            e.Graphics.DrawImage(img, e.Bounds.Left + 2, e.Bounds.Top + 2)
        Else
            ' Otherwise the 22-pixel icon column and the remainder are filled separately.
            e.Graphics.FillRectangle(ui.task_box_brush, e.Bounds.Left, e.Bounds.Top, 22, e.Bounds.Height)
            e.Graphics.FillRectangle(ui.task_box_brush, e.Bounds.Left + 22, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)

            ' A separator gets one line from the text column to the right edge and leaves early,
            ' so no caption is drawn.
            If oMenu.Text = "-" Then
                e.Graphics.DrawLine(SystemPens.ControlDark, 30, e.Bounds.Top + 1, e.Bounds.Right, e.Bounds.Top + 1)
                DrawImage.Dispose()
                Exit Sub
            ElseIf (e.State And DrawItemState.Disabled) <> DrawItemState.Disabled Then
                e.Graphics.DrawImage(img, e.Bounds.Left + 3, e.Bounds.Top + 3)
            Else
                ControlPaint.DrawImageDisabled(e.Graphics, img, e.Bounds.Left + 3, e.Bounds.Top + 3, SystemColors.InactiveCaptionText)
            End If
        End If

        ' Set color depending on whether the drop menu item is enabled or not
        If (e.State And DrawItemState.Disabled) = DrawItemState.Disabled Then
            ' This is a disabled menu item
            myBrush = New SolidBrush(SystemColors.GrayText)
            ' Disabled text uses a temporary gray brush that is disposed straight away; enabled
            ' text uses the shared system brush, which is not disposed.
            e.Graphics.DrawString(sText(0), SystemInformation.MenuFont, myBrush, rectText, sfMenuItem)
            myBrush.Dispose()

        Else
            ' This is a enabled menu item
            e.Graphics.DrawString(sText(0), SystemInformation.MenuFont, SystemBrushes.ControlText, rectText, sfMenuItem)
        End If
        ' The scaled icon bitmap is disposed on this path and, before the early exit, on the
        ' separator path.
        DrawImage.Dispose()

    End Sub

#End Region

End Class
