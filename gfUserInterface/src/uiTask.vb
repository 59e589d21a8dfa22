' Represents one task of a server in the diagram. It holds a single trigger, lays itself out
' around it, paints its title bar and body through the current theme, answers hit tests, and saves
' itself to XML and to PNG files. It is built either empty from a plug-in class or loaded from an
' XML node. The same node feeds the task's name, label, comment and status, and it is also passed
' whole to the trigger. CalculatePositions must run before painting or hit testing, because those
' steps read the rectangles it fills.
Option Explicit On
Imports System.Xml
Imports System.Drawing
Imports gfInterface
Public NotInheritable Class uiTask
    Inherits gfUserInterface.uiElement


#Region "Member Variables"
    ''' <summary>
    ''' Rectangles filled by CalculatePositions: the title bar, the whole task including the title
    ''' bar, and the body without the title bar.
    ''' </summary>
    Private mrectTaskTitle As RectangleF
    Private mrectTask As RectangleF
    Private mrectTaskOnly As RectangleF
    Private miTaskId As Integer
    ''' <summary>
    ''' enabled is 0, so a status field that is never set reads as enabled.
    ''' </summary>
    Private Enum status ' The execution status of the task
        enabled = 0     ' <---- default
        disabled = 1
    End Enum
    Private moTrigger As gfUserInterface.uiTrigger
    Private meStatus As status
    Private moParentServer As gfUserInterface.uiServer
#End Region

#Region "Constructor"
    Public Sub New(ByRef oServer As gfUserInterface.uiServer, _
                    ByRef oPluginClass As gfUserInterface.uiPlugInClass, _
                    ByVal iTaskId As Integer)
        ' An empty task starts with a blank name, label and comment. Its status keeps the enum
        ' default, which is enabled.
        MyBase.New(oServer, "", "", "", "")
        moParentServer = oServer
        miTaskId = iTaskId ' The incremental identifier helps to edfine a unique name if label is undefined
        moTrigger = New gfUserInterface.uiTrigger(Me, oPluginClass) ' make a default trigger based on oPluginClass that is passed
    End Sub

    Public Sub New(ByRef oServer As gfUserInterface.uiServer, _
                 ByRef oNode As Xml.XmlNode, _
                 ByVal iTaskId As Integer, _
                Optional ByVal bShowComment As Boolean = False)
        ' Name, label and comment come from the node's task_* attributes, with "" when an
        ' attribute is absent.
        MyBase.New(oServer, _
                    Utils.safeGetStrAttribute(oNode, "task_name", ""), _
                    Utils.safeGetStrAttribute(oNode, "task_label", ""), _
                    Utils.safeGetStrAttribute(oNode, "task_comment", ""), _
                    "") '<-- I think I dont need to store "~" here as a task is always sequential
        moParentServer = oServer

        ' A missing status attribute falls back to enabled.
        meStatus = CType(Utils.safeGetEnumFromAttribute(oNode, "status", status.enabled), status)
        moTrigger = New gfUserInterface.uiTrigger(Me, oNode) ' the trigger is "loaded" within the task... 
        miTaskId = iTaskId ' The incremental identifier helps to edfine a unique name if label is undefined
        'Depending on settings we show the comments
        If bShowComment And Comment.StartsWith("!") Then
            MsgBox(Comment.Substring(1), MsgBoxStyle.OkOnly, "About this Task....")
        End If
    End Sub
#End Region

#Region "Painting"
    Public Overrides Function CalculatePositions(ByVal ptOffset As Point) As RectangleF
        mrectTask = New RectangleF(ptOffset.X, ptOffset.Y + 5, 200, 50)
        ' first recalculate the trigger (which is where the logic happend
        ptOffset.Offset(15, CInt(ui.taskTitleBarHeight + ui.taskTitleBarHeight / 2))
        mrectTask = moTrigger.CalculatePositions(ptOffset)
        ' A trigger that is narrow relative to the icon width is doubled. For example, with an
        ' icon width of 32, a 40-wide trigger passes 40 <= 64 and becomes 80 wide.
        If mrectTask.Width <= ui.iconWidth * 2 Then mrectTask.Width = mrectTask.Width * 2
        ' now we add a small border at the start and at the end...
        mrectTask.Inflate(15, 15)
        ' The actual task only — everything but not the Taskbar
        mrectTaskOnly = New RectangleF(mrectTask.Location, mrectTask.Size)
        ' Now then we have the size of the trigger, we can draw the headline (the toatl "window width")
        mrectTaskTitle = New RectangleF(mrectTask.X + 10, mrectTask.Y - ui.taskTitleBarHeight / 2, mrectTask.Width - 20, ui.taskTitleBarHeight)
        mrectTask = RectangleF.Union(mrectTask, mrectTaskTitle) ' expand the task rectangle to our new rectangle

        ' The rounded bounds are stored as the area this element touches, and SaveToBitmap later
        ' reads it back.
        rectTouched = Rectangle.Round(mrectTask)
        Return mrectTask
    End Function

    Public ReadOnly Property TaskId() As Integer
        Get
            Return miTaskId
        End Get
    End Property

    Public ReadOnly Property Trigger() As gfUserInterface.uiTrigger
        Get
            Return moTrigger
        End Get
    End Property

    Public ReadOnly Property TaskBarRect() As RectangleF
        Get
            Return mrectTaskTitle
        End Get
    End Property

    ''' <summary>
    ''' Only the trigger contributes settings. AppendSettings below adds nothing of the task's own.
    ''' </summary>
    Public Overrides Sub AppendAllSettings(ByRef oParameters As System.Collections.ArrayList)
        moTrigger.AppendAllSettings(oParameters)
    End Sub
    Public Property Enabled() As Boolean
        Get
            Return meStatus = status.enabled
        End Get
        Set(ByVal Value As Boolean)
            If Value Then meStatus = status.enabled Else meStatus = status.disabled
        End Set
    End Property
    Public Overrides Sub PaintChildBackground(ByRef oCanvas As System.Drawing.Graphics, _
                                            ByRef rectClip As Rectangle, _
                                            ByRef oSelected As uiElement, _
                                            ByRef oHovered As uiElement)
        moTrigger.PaintBackground(oCanvas, rectClip, oSelected, oHovered)
    End Sub
    Public Overrides Sub PaintChildForeground(ByRef oCanvas As System.Drawing.Graphics, _
                                            ByRef rectClip As Rectangle, _
                                            ByRef oSelected As uiElement, _
                                            ByRef oHovered As uiElement)
        moTrigger.PaintForeground(oCanvas, rectClip, oSelected, oHovered)
    End Sub
    Public Overrides Sub PaintElementBackground(ByRef oCanvas As System.Drawing.Graphics, _
                                                ByRef rectClip As Rectangle, _
                                                ByRef oSelected As uiElement, _
                                                ByRef oHovered As uiElement)
        If Not needsPainting(rectClip) Then Exit Sub
        Dim sLabel As String = Label
        ' Example: an empty label, id 3 and a disabled status give "Task 3: New Task 3
        ' [Disabled]".
        If sLabel = "" Then sLabel = String.Concat("New Task ", CStr(miTaskId))
        If meStatus = status.disabled Then sLabel = String.Concat(sLabel, " [Disabled]")
        sLabel = String.Concat("Task ", CStr(miTaskId), ": ", sLabel)
        'if we're senting an invalid PaintArea to gfTheme routines we get serious errors... 
        If New Rectangle(rectClip.X + 10, rectClip.Y + 20, rectClip.Width - 10 - 10, rectClip.Height - 20 - 10).Left > rectClip.Right _
                    Or New Rectangle(rectClip.X + 10, rectClip.Y + 20, rectClip.Width - 10 - 10, rectClip.Height - 20 - 10).Right > rectClip.Left _
                    Or rectClip.Top > New Rectangle(rectClip.X + 10, rectClip.Y + 20, rectClip.Width - 10 - 10, rectClip.Height - 20 - 10).Bottom _
                    Or rectClip.Bottom > New Rectangle(rectClip.X + 10, rectClip.Y + 20, rectClip.Width - 10 - 10, rectClip.Height - 20 - 10).Bottom Then
            ' The title bar is drawn with the composed label in mrectTaskTitle.
            ui.CurrentTheme.OnPaintTaskBackground(oCanvas, getDrawStatus(oSelected, oHovered), mrectTaskTitle, sLabel) ' add a headline
        End If
    End Sub
    Public Overrides Sub PaintElementForeground(ByRef oCanvas As System.Drawing.Graphics, _
                                                    ByRef rectClip As Rectangle, _
                                                    ByRef oSelected As uiElement, _
                                                    ByRef oHovered As uiElement)
        If Not needsPainting(rectClip) Then Exit Sub
        ' draw the working area
        ui.CurrentTheme.OnPaintTaskForeground(oCanvas, getDrawStatus(oSelected, oHovered), mrectTask)

    End Sub
    Public Overrides Sub PaintElementContainer(ByRef oCanvas As System.Drawing.Graphics, _
                                                ByRef rectClip As Rectangle, _
                                                ByRef oSelected As uiElement, _
                                                ByRef oHovered As uiElement)
        If Not needsPainting(rectClip) Then Exit Sub
        ' draw the surrounding container i.e. the offset rect
        ui.CurrentTheme.OnPaintTaskContainer(oCanvas, getDrawStatus(oSelected, oHovered), mrectTaskOnly)
    End Sub
#End Region

#Region "Collections"
    Public Overrides Sub DeleteChildren()
        ' Deleting the task's children means deleting its one trigger.
        moTrigger.DeleteElement()
    End Sub
#End Region

#Region "Listening"
    Public Overrides Function IsOver(ByRef ptPosition As PointF, ByRef oDrawOptions As uiDrawOptions) As gfUserInterface.uiElement
        ' Outside mrectTask the function falls through and returns Nothing, as a VB function does
        ' by default.
        If oDrawOptions.IsPointInside(ptPosition, mrectTask) Then
            ' The title is tested before the trigger, so a click on the header selects the task
            ' itself. A point inside the body that hits no trigger element also returns the task.
            If oDrawOptions.IsPointInside(ptPosition, mrectTaskTitle) Then Return Me ' its on the header
            Dim oNewElement As uiElement = moTrigger.IsOver(ptPosition, oDrawOptions)
            If IsNothing(oNewElement) Then Return Me Else Return oNewElement
        End If
    End Function

    Public Function DistanceToMe(ByVal ptPoint As PointF, ByRef oDrawOptions As gfUserInterface.uiDrawOptions) As Integer
        ' The distance to the whole task rectangle is converted to Integer.
        Return CType(oDrawOptions.GetDistanceBetween(ptPoint, Me.mrectTask), Integer)
    End Function

    Public Function IsPointerAfter(ByVal ptPoint As System.Drawing.PointF, ByRef oDrawOptions As gfUserInterface.uiDrawOptions) As Boolean
        ' The point arrives in window coordinates and is converted to model coordinates, the space
        ' mrectTask lives in. Only a point strictly below the bottom edge counts as after.
        Dim ptModelPos As PointF = oDrawOptions.WindowToModel(ptPoint)
        Return ptModelPos.Y > mrectTask.Bottom
    End Function

    Public Function IsOverTask(ByVal ptPosition As Drawing.PointF, ByRef oDrawOptions As gfUserInterface.uiDrawOptions) As Boolean
        Return oDrawOptions.IsPointInside(ptPosition, Me.mrectTask)
    End Function
#End Region

#Region "Propterties & Configuration"

    Public Overrides Sub AppendSettings(ByRef oParameters As System.Collections.ArrayList)

    End Sub

    Public Function ReplaceTrigger(ByRef oDroppedPlugin As uiPlugInClass)
        ' The new trigger is built for this task from the dropped plug-in class. The field takes
        ' whatever replaceMeWith returns.
        moTrigger = moTrigger.replaceMeWith(New uiTrigger(Me, oDroppedPlugin))
    End Function
    Public Function ReplaceTrigger(ByRef oXMLNode As XmlNode)
        moTrigger = moTrigger.replaceMeWith(New uiTrigger(Me, oXMLNode))
    End Function

    Public Overrides Function CanDrop(ByVal bAction As Boolean) As Boolean
        ' The answer is False whatever bAction is.
        Return False ' I dont think that Tasks can be juggled around, they are positioned based on thier "invocation" in the server... may change later on...
    End Function

    Overrides Function CreateContextMenu(ByRef oMenu As uiContextMenu) As Boolean
        ' Every command is greyed out while something is being dropped on the menu. The separators
        ' are always enabled.
        oMenu.AddMenuItem(eUiMenuCommand.New_Task, Not oMenu.IsBeingDropped)
        oMenu.AddMenuItem(eUiMenuCommand.Remove, Not oMenu.IsBeingDropped)
        oMenu.AddMenuItem("-", True)
        oMenu.AddMenuItem(eUiMenuCommand.Save, Not oMenu.IsBeingDropped)
        oMenu.AddMenuItem(eUiMenuCommand.Export_To_Image, Not oMenu.IsBeingDropped)
        oMenu.AddMenuItem("-", True)
        oMenu.AddMenuItem(eUiMenuCommand.Properties, Not oMenu.IsBeingDropped)
        Return True
    End Function
    Public Overrides Sub DoCommand(ByRef oMenuItem As uiMenuItem)
        Select Case oMenuItem.Mode
            Case eUiMenuCommand.Remove
                If MessageBox.Show("Are you sure that you want to remove this Task?", "Remove Task " & Me.Name, MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ' The task is removed first and the server repainted after, so the repaint no
                    ' longer includes it.
                    ParentServer.RemoveTask(Me)
                    ParentServer.RepaintElement()
                End If
            Case eUiMenuCommand.Properties
                ParentServer.ShowProperties(Me)
            Case eUiMenuCommand.New_Task
                ' complete the add trigger....
                ParentServer.DoAddTrigger(oMenuItem)
            Case eUiMenuCommand.Export_To_Image
                ' Images are written into a fixed subfolder of the user's temp directory.
                SaveToBitmap(IO.Path.Combine(IO.Path.GetTempPath(), "NORROFEN_Task_Images"))
            Case eUiMenuCommand.Save
                ui.SaveElement(Me)
        End Select
    End Sub
    Public Overrides Sub MarkAsDirty()
        ' Changes are reported to the server this task was constructed with.
        moParentServer.SetDirty()
    End Sub


#Region "Bildexport"
    Public Sub SaveToBitmap(ByVal sFilePath As String)
        Dim oDrawOptions As New uiDrawOptions
        ' The bitmap is 5 pixels larger than the touched area each way. The translation maps the
        ' area's top-left corner to the bitmap's origin.
        Dim oBitmap As Image = New Bitmap(TouchedArea.Width + 5, TouchedArea.Height + 5)
        Dim oCanvas As Graphics = Graphics.FromImage(oBitmap)
        oCanvas.TranslateTransform(0 - TouchedArea.X, 0 - TouchedArea.Y)
        Dim rectClip As New Rectangle
        Dim oSelected As uiElement = Nothing
        Dim oHovered As uiElement = Nothing

        ' The task is painted with an empty clip rectangle and with nothing selected or hovered.
        Me.Paint(oCanvas, rectClip, oSelected, oHovered)
        oCanvas.Dispose()
        ' CreateDirectory does nothing when the folder already exists.
        IO.Directory.CreateDirectory(sFilePath)
        ' Spaces become underscores, and slashes, colons and every other character that a file
        ' name may not hold become hyphens, so the label forms a single file name inside sFilePath.
        Dim sFileName As String = IO.Path.Combine(sFilePath, String.Join("-", Label.Replace(" ", "_").Replace("\", "-").Replace("/", "-").Replace(":", "-").Split(IO.Path.GetInvalidFileNameChars())))
        ' The same image is saved under two names. The Finally block disposes the bitmap even if a
        ' save throws.
        Try
            oBitmap.Save(sFileName & "_large.png", Imaging.ImageFormat.Png)
            oBitmap.Save(sFileName & ".png", Imaging.ImageFormat.Png)
        Finally
            oBitmap.Dispose()
        End Try
    End Sub


#End Region

    Public Overrides Sub writeXML(ByRef xmlWriter As System.Xml.XmlTextWriter, _
                                   ByVal bWriteElement As Boolean)
        Dim sTypeName As String = Me.TypeName.ToLower

        ' Task and trigger attributes share one element: the trigger is written with False, so it
        ' adds no element of its own. This matches the loading constructor, which hands the same
        ' node to both the task and the trigger.
        If bWriteElement Then xmlWriter.WriteStartElement("trigger")
        Utils.WriteAttributeIfNotNull(xmlWriter, "task_name", Name)
        Utils.WriteAttributeIfNotNull(xmlWriter, "task_label", Label)
        Utils.WriteAttributeIfNotNull(xmlWriter, "task_comment", Comment)
        ' Only a disabled task writes the value "disabled". On reading, a missing status falls
        ' back to enabled.
        Utils.WriteAttributeIfNotNull(xmlWriter, "status", CStr(IIf(Enabled, "", "disabled")))
        moTrigger.writeXML(xmlWriter, False)
        If bWriteElement Then xmlWriter.WriteEndElement() ' closes "trigger" tag
    End Sub

#End Region

#Region "Logging"
    Public Overrides Function LogCaption() As String
        ' The caption joins the server's name with the TaskId of ParentTask.
        Return ParentServer.Name & " Task " & ParentTask.TaskId
    End Function
#End Region

    Public Overrides Sub SelectElement()
        ' Selection is routed through the server, which receives this task.
        ParentServer.SelectElement(Me)
    End Sub


End Class
