' Base class for every on-screen element: it holds a name, label, comment and GUID, links the
' element to its parent task and server, and registers it with a connection manager when one can
' be found. Subclasses supply layout, hit-testing, context menus and the paint hooks, while this
' class fixes the paint order and works out a draw status from selection, hover and a one-second
' blink. Copy, paste and load go through XML fragments: getXML wraps writeXML output in a fragment
' root, and DoReplace reads a fragment from the clipboard or a file, checks its type with
' CanPasteFragment and gives every guid-bearing node a new guid. Errors, messages and repaint
' requests go through uiMessenger, tagged with the element's ID.
Imports System.Xml
Imports gfInterface
Imports gfInterface.Utils
Public MustInherit Class uiElement
    Private msComment As String
    Private msLabel As String
    Private msName As String
    Private mguidID As Guid
    Private moParentTask As uiTask
    Private moParentServer As uiServer
    ''' <summary>
    ''' Blink end time; New Date() (DateTime.MinValue) is the not-blinking sentinel that IsBlinked
    ''' and Blink both test for.
    ''' </summary>
    Private mdtBlinkFinish As Date
    ''' <summary>
    ''' Set by DeleteElement; once True, needsPainting returns False, so PaintElement skips this
    ''' element.
    ''' </summary>
    Private mbDeleted As Boolean
    ''' <summary>
    ''' Area last recorded through rectTouched; while it is empty, needsPainting treats the element
    ''' as needing paint for any clip.
    ''' </summary>
    Private mrectAreaTouched As System.Drawing.Rectangle
    ''' <summary>
    ''' DeleteChildren is the hook DeleteElement calls when children are to be removed along with
    ''' the element.
    ''' </summary>
    Public MustOverride Sub DeleteChildren()
    Public MustOverride Function CreateContextMenu(ByRef oMenu As uiContextMenu) As Boolean
    Public MustOverride Function IsOver(ByRef ptPosition As System.Drawing.PointF, ByRef oDrawOptions As uiDrawOptions) As gfUserInterface.uiElement
    Public MustOverride Function CalculatePositions(ByVal ptOffset As System.Drawing.Point) As System.Drawing.RectangleF
    Public MustOverride Function LogCaption() As String
    Public MustOverride Sub SelectElement()

    Public Sub New(ByRef oTask As uiTask, ByVal sName As String, ByVal sLabel As String, _
                 ByVal sComment As String, ByVal sID As String)
        ' Task-owned element: element_shared_new then takes the parent server from the task, so
        ' there is no server argument here.
        element_shared_new(sName, sLabel, sComment, sID, Nothing, Nothing, oTask)
    End Sub
    Public Sub New(ByRef oServer As uiServer, ByVal sName As String, ByVal sLabel As String, _
                    ByVal sComment As String, ByVal sID As String)
        ' The element itself is passed as the parent task, so ParentTask refers back to this
        ' element; the task lookup in element_shared_new then reads ParentServer from this same
        ' element, which was just set to oServer, so it stays oServer.
        element_shared_new(sName, sLabel, sComment, sID, Nothing, oServer, Me)
    End Sub
    Public Sub New(ByVal sName As String, ByVal sLabel As String, _
                    ByVal sComment As String, ByVal sID As String, ByRef oParentServerManager As uiServerConnectionManager)
        ' Passes the element itself as the parent server with no parent task, and registers it
        ' with the given connection manager instead of one found through a server.
        element_shared_new(sName, sLabel, sComment, sID, oParentServerManager, Me)
    End Sub
    Public Sub New()
        ' The empty ID yields a fresh GUID; with no task, server or manager, the element is not
        ' registered for quick lookup.
        element_shared_new("", "", "", "")
    End Sub
    Public Sub element_shared_new(ByVal sName As String, ByVal sLabel As String, _
                         ByVal sComment As String, ByVal sID As String, Optional ByRef oParentServerManager As uiServerConnectionManager = Nothing, _
                         Optional ByRef oParentServer As uiServer = Nothing, Optional ByRef oParentTask As uiTask = Nothing)
        ' ensures a handler has an ID
        msName = sName
        msLabel = sLabel
        msComment = sComment
        mbDeleted = False
        moParentServer = oParentServer
        moParentTask = oParentTask
        mdtBlinkFinish = New Date()

        ' A non-empty ID must be in a format Guid accepts or the constructor throws; elements
        ' built from saved data keep their guid, while others get a new one.
        If sID.Length > 0 Then
            mguidID = New Guid(sID)
        Else
            mguidID = Guid.NewGuid
        End If

        ' A task parent overrides any server argument, so an element with a task always shares its
        ' task's server.
        If Not moParentTask Is Nothing Then
            moParentServer = moParentTask.ParentServer
        End If

        Dim oConnectionManager As uiServerConnectionManager
        oConnectionManager = oParentServerManager
        ' An explicit manager wins; otherwise the parent server's manager is used, and with
        ' neither the element is not registered.
        If oConnectionManager Is Nothing AndAlso Not moParentServer Is Nothing Then
            oConnectionManager = moParentServer.ConnectionManager
        End If

        If Not oConnectionManager Is Nothing Then
            oConnectionManager.AddQuickLookupElement(Me)
        End If
    End Sub

    Public ReadOnly Property ID() As Guid
        Get
            ID = mguidID
        End Get
    End Property

    Public ReadOnly Property ParentTask() As uiTask
        Get
            Return moParentTask
        End Get
    End Property

    Public ReadOnly Property ParentServer() As uiServer
        Get
            Return moParentServer
        End Get
    End Property

    Public Property Comment() As String
        Get
            Return msComment
        End Get
        Set(ByVal sVal As String)
            msComment = sVal
        End Set
    End Property

    Public Property Label() As String
        Get
            Return msLabel
        End Get
        Set(ByVal sVal As String)
            msLabel = sVal
        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property IsBlinked() As Boolean
        Get
            'tests if the element is currently flashing as a notifier to the user
            IsBlinked = (mdtBlinkFinish > New Date() AndAlso Now < mdtBlinkFinish)
        End Get
    End Property

    Public ReadOnly Property TypeName() As String
        Get
            ' trims the ui off the full class name, e.g. uiParameter becomes Parameter
            TypeName = Me.GetType().Name.Substring(2)
        End Get
    End Property

    ''' <summary>
    ''' Recorded area is exposed through TouchedArea and used by needsPainting to skip elements
    ''' outside the clip.
    ''' </summary>
    Public WriteOnly Property rectTouched() As Rectangle
        Set(ByVal value As Rectangle)
            mrectAreaTouched = value
        End Set
    End Property

    Public Overridable ReadOnly Property SaveName() As String
        Get
            Return Me.Label
        End Get
    End Property
    Public Overridable Function getXML() As String
        Try
            ' creates a segment of XML which can be used for copying and pasting
            Dim xmlWriter As XmlTextWriter = GetInMemoryXMLWriter()
            ' The fragment root carries provenance attributes; its type attribute is what
            ' GetFragmentType reads back when the fragment is pasted.
            xmlWriter.WriteStartElement("norrofen_fragment")
            WriteAttributeIfNotNull(xmlWriter, "created_on", Environment.MachineName)
            WriteAttributeIfNotNull(xmlWriter, "created_by", Environment.UserName)
            ' The format gives a two-digit day, abbreviated month and two-digit year, then 24-hour
            ' time, joined by an underscore.
            WriteAttributeIfNotNull(xmlWriter, "created_date", Now.ToString("dd-MMM-yy_HH:mm:ss"))
            ' Requires a parent task, since its Label is read directly.
            WriteAttributeIfNotNull(xmlWriter, "parent_task", Me.ParentTask.Label)
            WriteAttributeIfNotNull(xmlWriter, "type", Me.TypeName)

            ' True makes the element write its own start tag inside the norrofen_fragment wrapper.
            writeXML(xmlWriter, True)
            xmlWriter.WriteEndElement()
            getXML = ConvertXmlTextWriterToString(xmlWriter)
        Catch ex As Exception

            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The base ignores every menu item; subclasses override to act on their own commands.
    ''' </summary>
    Public Overridable Sub DoCommand(ByRef oMenuItem As uiMenuItem)
    End Sub
    ''' <summary>
    ''' Fills oXML and returns True only when the user picks a file that parses and whose root is
    ''' the fragment wrapper; cancelling returns False without touching oXML, while a non-fragment
    ''' file leaves the loaded document in oXML but still returns False.
    ''' </summary>
    Friend Function GetNorroFenFragmentFromFile(ByRef oXML As XmlDocument) As Boolean
        Dim oOpenFileDialog As New System.Windows.Forms.OpenFileDialog
        GetNorroFenFragmentFromFile = False
        oOpenFileDialog.InitialDirectory = ui.GetLibraryDirectory()
        oOpenFileDialog.Filter = "task files (*.xml)|*.xml"
        oOpenFileDialog.DefaultExt = "xml"
        oOpenFileDialog.CheckFileExists = True
        oOpenFileDialog.CheckPathExists = True
        oOpenFileDialog.Title = "Load from File"
        oOpenFileDialog.ValidateNames = True

        If oOpenFileDialog.ShowDialog() = DialogResult.OK Then
            Dim sFilename As String
            sFilename = oOpenFileDialog.FileName

            oXML = New XmlDocument()
            ' With no resolver, DTDs or external entities referenced by the document are not
            ' fetched while loading.
            oXML.XmlResolver = Nothing
            Try
                oXML.Load(sFilename)
                If Not IsNorroFenFragment(oXML) Then
                    MsgBox(IO.Path.GetFileName(sFilename) & " is not a NORROFEN library file.")
                    Exit Function
                End If
            Catch ex As IO.IOException
                MsgBox("The following File error occured while attempting to load " & IO.Path.GetFileName(sFilename) & vbCrLf & ex.Message)
                Exit Function
            Catch ex As XmlException
                MsgBox("The following XML error occured while attempting to load " & IO.Path.GetFileName(sFilename) & vbCrLf & ex.Message)
                Exit Function
            End Try
            GetNorroFenFragmentFromFile = True
        End If
    End Function


    ''' <summary>
    ''' Same contract as the file variant, but it reads plain text from the clipboard; with no text
    ''' present it returns False and leaves oXML unchanged.
    ''' </summary>
    Friend Function GetNorroFenFragmentFromClipboard(ByRef oXML As XmlDocument) As Boolean
        Dim sFileText As String

        Dim oData As IDataObject
        oData = Clipboard.GetDataObject()

        GetNorroFenFragmentFromClipboard = False
        If oData.GetDataPresent(DataFormats.Text) Then
            sFileText = oData.GetData(DataFormats.Text)

            oXML = New XmlDocument()
            oXML.XmlResolver = Nothing
            Try
                oXML.LoadXml(sFileText)
                If Not IsNorroFenFragment(oXML) Then
                    MsgBox("The clipboard doesn't contain NORROFEN information.")
                    Exit Function
                End If

            Catch ex As XmlException

                MsgBox("The following XML error occured while attempting to paste " & vbCrLf & ex.Message)
                Exit Function
            End Try
            GetNorroFenFragmentFromClipboard = True
        End If
    End Function
    Friend Function GetFragmentType(ByRef oXml As XmlDocument) As String
        'returns the element type of the XML doc
        Try
            ' A missing root or type attribute throws, the empty Catch absorbs it, and the result
            ' stays Nothing, so CanPasteFragment then matches no type.
            GetFragmentType = oXml.DocumentElement.Attributes("type").Value
        Catch
        End Try
    End Function
    Friend Function IsNorroFenFragment(ByRef oXML As XmlDocument) As Boolean
        'tests if the doc (oXML) is a norrofen xml fragment
        If oXML Is Nothing Then
            IsNorroFenFragment = False
            Exit Function
        End If
        ' Only the root name is checked; the content inside is not validated here.
        If oXML.DocumentElement.Name = "norrofen_fragment" Then
            IsNorroFenFragment = True
        Else
            IsNorroFenFragment = False
        End If
    End Function
    ''' <summary>
    ''' Returns True when the replace may go ahead; for the clipboard or a file it also loads
    ''' oFragment and checks that it suits sDestinationType. bShowComments is set only on the file
    ''' path. With neither source only confirmation is asked, and any oFragment the caller passed in
    ''' is kept.
    ''' </summary>
    Public Overridable Function DoReplace(ByRef oMenuItem As uiMenuItem, ByRef oFragment As XmlDocument, ByVal sDestinationType As String, ByVal bConfirmed As Boolean, ByRef bShowComments As Boolean) As Boolean
        Dim bContinue As Boolean
        Dim sCmd As String
        DoReplace = False
        bShowComments = False
        ' The menu mode's name from GetEnumName starts the operation wording shown in the
        ' confirmation, followed by " from Clipboard" or " from File".
        sCmd = GetEnumName(oMenuItem.Mode)
        If oMenuItem.FromClipboard Then
            If ConfirmOperation(sCmd & " from Clipboard", bConfirmed) Then
                bContinue = GetNorroFenFragmentFromClipboard(oFragment)
                If bContinue AndAlso CanPasteFragment(oFragment, sDestinationType) Then
                    DoReplace = True
                End If
            End If
        ElseIf oMenuItem.FromFile Then
            If ConfirmOperation(sCmd & " from File", bConfirmed) Then
                bContinue = GetNorroFenFragmentFromFile(oFragment)
                If bContinue AndAlso CanPasteFragment(oFragment, sDestinationType) Then
                    DoReplace = True
                    bShowComments = True
                End If
            End If
        Else
            DoReplace = ConfirmOperation("Replace", bConfirmed)
        End If
        ' A pasted or loaded copy gets ids of its own, so it is not taken for its original.
        If DoReplace And Not oFragment Is Nothing Then
            ' The XPath matches every element carrying a guid attribute at any depth of the
            ' fragment.
            For Each oElement As XmlElement In oFragment.SelectNodes("//*[@guid]")
                oElement.SetAttribute("guid", Guid.NewGuid.ToString())
            Next
        End If

    End Function
    ''' <summary>
    ''' Triggers and Tasks are interchangeable destinations, while Actions accept only Actions; any
    ''' other destination type returns False with no message. For example, a Task fragment dropped
    ''' on an Action shows the Actions-only message and returns False.
    ''' </summary>
    Public Function CanPasteFragment(ByRef oXMLFragment As XmlDocument, ByVal sDestinationType As String) As Boolean
        'tests if it is valid to paste one fragment type into another fragment type
        Dim sFrom As String
        CanPasteFragment = False
        sFrom = GetFragmentType(oXMLFragment)
        If sDestinationType = "Trigger" Or sDestinationType = "Task" Then
            If Not (sFrom = "Trigger" Or sFrom = "Task") Then
                MsgBox("You can only place Triggers or Tasks here. The fragment is a " & sFrom & ".", MsgBoxStyle.Exclamation)
            Else
                Return True
            End If
        ElseIf sDestinationType = "Action" Then
            If sFrom <> "Action" Then
                MsgBox("You can only place Actions here. The fragment is a " & sFrom & ".", MsgBoxStyle.Exclamation)
            Else
                Return True
            End If
        End If
    End Function


    ''' <summary>
    ''' bConfirmed lets callers that have already asked the user skip the dialog.
    ''' </summary>
    Friend Function ConfirmOperation(ByVal sOperation As String, ByVal bConfirmed As Boolean) As Boolean

        'ask the user if they are sure that they want to cacade the delete action
        If bConfirmed Then
            Return True
        Else
            Dim bPerform As Boolean = False

            ' For a uiTask with operation "Replace from File", the prompt reads "Are you sure that
            ' you want to replace from file this Task ?" under the title "Replace from File Task";
            ' the extra line about child tasks appears only when CheckForChildren returns True,
            ' which the base never does.
            If MessageBox.Show("Are you sure that you want to " & sOperation.ToLower() & " this " & Me.TypeName & " ?" & IIf(Me.CheckForChildren(), vbCrLf & "You can choose to delete child tasks, or move them to new handlers.", ""), sOperation & " " & Me.TypeName, MessageBoxButtons.YesNo) = DialogResult.Yes Then
                bPerform = True
            End If
            Return bPerform
        End If
    End Function


    ''' <summary>
    ''' The parameterless delete always cascades to children.
    ''' </summary>
    Public Sub DeleteElement()
        DeleteElement(True)
    End Sub
    Public Sub DeleteElement(ByVal bDeleteChildren As Boolean)
        ' Only a flag: the object is kept, but needsPainting stops drawing it from now on.
        mbDeleted = True
        If bDeleteChildren Then DeleteChildren()
    End Sub
    Public Function IsDeleted() As Boolean
        Return mbDeleted
    End Function
    ''' <summary>
    ''' Base elements accept no drop, whatever bAction is.
    ''' </summary>
    Public Overridable Function CanDrop(ByVal bAction As Boolean) As Boolean
        Return False
    End Function
    Public Overridable Sub AppendAllSettings(ByRef oParameters As ArrayList)
    End Sub
    Public Overridable Sub AppendSettings(ByRef oParameters As ArrayList)
    End Sub
    ''' <summary>
    ''' Writes the shared attributes, then the subclass's own through WriteClassXML, all while the
    ''' start tag is still open, so subclasses can add attributes before any child elements. With
    ''' bWriteElement False, the caller owns the enclosing element and these attributes land on it.
    ''' </summary>
    Public Overridable Sub writeXML(ByRef xmlWriter As System.Xml.XmlTextWriter, ByVal bWriteElement As Boolean)
        Dim sElementName As String

        sElementName = Me.TypeName.ToLower()

        If sElementName = "eventhandler" Then

            ' Event handlers are saved under the tag on_event instead of their type name.
            sElementName = "on_event"
        End If
        If bWriteElement Then xmlWriter.WriteStartElement(sElementName)
        Utils.WriteAttributeIfNotNull(xmlWriter, "name", Me.Name)
        ' For example, name "Start" with label "Start" writes only name="Start".
        If Me.msLabel <> Me.msName Then 'only add label if it is different to Name
            Utils.WriteAttributeIfNotNull(xmlWriter, "label", Me.Label)
        End If
        Utils.WriteAttributeIfNotNull(xmlWriter, "comment", Me.Comment)

        If Me.mguidID <> Guid.Empty Then
            Utils.WriteAttributeIfNotNull(xmlWriter, "guid", Me.mguidID.ToString())
        End If
        WriteClassXML(xmlWriter)
        If bWriteElement Then xmlWriter.WriteEndElement()
    End Sub
    Public Overridable Sub WriteClassXML(ByRef xmlWriter As XmlTextWriter)
    End Sub
    Public Sub StartBlink()
        'starts the element flashing, it is your responsiblity to call repaint element every X milliseconds
        mdtBlinkFinish = Now.AddMilliseconds(1000)
        RepaintElement()
    End Sub
    ''' <summary>
    ''' Poll this while blinking: it returns True during the window; on the first call after expiry
    ''' it resets the sentinel and repaints once so the highlight clears, and afterwards it returns
    ''' False without repainting.
    ''' </summary>
    Public Overridable Function Blink() As Boolean
        If mdtBlinkFinish = New Date() Then
            Return False
        ElseIf Now > mdtBlinkFinish Then
            mdtBlinkFinish = New Date()
            Me.RepaintElement()
            Return False
        Else
            Return True
        End If
    End Function
    Public Overridable Sub MarkAsDirty()
        ' Requires a parent server; the dirty flag is kept on the server, not on the element.
        Me.ParentServer.SetDirty()
    End Sub
    Public Overridable Function CheckForChildren() As Boolean
    End Function
    ''' <summary>
    ''' Combines selection and hover into one status, with the blink carried as a separate highlight
    ''' value.
    ''' </summary>
    Friend Function getDrawStatus(ByRef oSelected As uiElement, ByRef oHovered As uiElement) As gfThemes.DrawStatus
        Dim eDrawStatus As gfThemes.DrawStatus.eDrawStatus = gfThemes.DrawStatus.eDrawStatus.normal
        Dim eHighlight As gfThemes.DrawStatus.eHighlightStatus = gfThemes.DrawStatus.eHighlightStatus.normal
        If Not oHovered Is Nothing Then
            ' Hovering a child also highlights its parent task or server, because the hovered
            ' element's parents are compared with this one.
            If oHovered Is Me OrElse oHovered.ParentTask Is Me OrElse oHovered.ParentServer Is Me Then
                eDrawStatus = gfThemes.DrawStatus.eDrawStatus.highlighted
            End If
        End If
        ' Example: selected while a child is hovered gives selected_highlighted; selected and not
        ' hovered gives selected.
        If oSelected Is Me Then
            If eDrawStatus = gfThemes.DrawStatus.eDrawStatus.highlighted Then
                eDrawStatus = gfThemes.DrawStatus.eDrawStatus.selected_highlighted
            Else
                eDrawStatus = gfThemes.DrawStatus.eDrawStatus.selected
            End If
        End If
        If IsBlinked Then
            eHighlight = gfThemes.DrawStatus.eHighlightStatus.blinked
        End If
        Return New gfThemes.DrawStatus(eDrawStatus, eHighlight)
    End Function
    Public Overridable Sub PaintBackground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        ' The background pass runs element first, then children, the same order as in Paint.
        PaintElementBackground(oCanvas, rectClip, oSelected, oHovered)
        PaintChildBackground(oCanvas, rectClip, oSelected, oHovered)
    End Sub
    Public Overridable Sub PaintElementContainer(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
    End Sub
    Public Overridable Sub PaintElementBackground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
    End Sub
    Public Overridable Sub PaintChildContainer(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
    End Sub
    Public Overridable Sub PaintChildBackground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
    End Sub

    Public Overridable Sub PaintForeground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        ' Children's foregrounds go first so the element's own foreground is drawn over them.
        PaintChildForeground(oCanvas, rectClip, oSelected, oHovered)
        PaintElementForeground(oCanvas, rectClip, oSelected, oHovered)
    End Sub
    Public Overridable Sub PaintChildForeground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
    End Sub
    Public Overridable Sub PaintElementForeground(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
    End Sub
    ''' <summary>
    ''' Single-pass drawing: containers, then backgrounds, then foregrounds, each for element and
    ''' children, with the element foreground drawn last, on top.
    ''' </summary>
    Public Overridable Sub Paint(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        PaintElementContainer(oCanvas, rectClip, oSelected, oHovered)
        PaintChildContainer(oCanvas, rectClip, oSelected, oHovered)
        ' As in PaintBackground, the element background is painted before the child backgrounds.
        PaintElementBackground(oCanvas, rectClip, oSelected, oHovered)
        PaintChildBackground(oCanvas, rectClip, oSelected, oHovered)
        PaintChildForeground(oCanvas, rectClip, oSelected, oHovered)
        PaintElementForeground(oCanvas, rectClip, oSelected, oHovered)
    End Sub
    Public Sub PaintContainer(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        PaintElementContainer(oCanvas, rectClip, oSelected, oHovered)
        PaintChildContainer(oCanvas, rectClip, oSelected, oHovered)
    End Sub
    Public ReadOnly Property TouchedArea() As Rectangle
        Get
            Return mrectAreaTouched
        End Get
    End Property

    Public Sub PaintElement(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        ' Only this path filters by needsPainting; Paint, PaintChild and the pass methods draw
        ' whatever the clip or deleted state.
        If needsPainting(rectClip) Then
            PaintElementBackground(oCanvas, rectClip, oSelected, oHovered)
            PaintElementForeground(oCanvas, rectClip, oSelected, oHovered)
        End If
    End Sub
    Public Sub PaintChild(ByRef oCanvas As System.Drawing.Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As uiElement, ByRef oHovered As uiElement)
        PaintChildBackground(oCanvas, rectClip, oSelected, oHovered)
        PaintChildForeground(oCanvas, rectClip, oSelected, oHovered)
    End Sub
    Friend Function needsPainting(ByRef rectClip As Rectangle) As Boolean
        ' Deleted elements are never drawn, an empty clip means redraw everything, and an empty
        ' touched area means the extent is unknown, so the element is drawn.
        If mbDeleted Then
            Return False
        ElseIf rectClip.IsEmpty Then
            Return True
        ElseIf mrectAreaTouched.IsEmpty Then
            Return True
        End If
        ' Example: clip (0,0,100,100) and touched area (90,90,20,20) overlap, so it paints; a
        ' touched area of (200,0,10,10) does not.
        Return rectClip.IntersectsWith(mrectAreaTouched)
    End Function
    Public Sub RaiseError(ByVal ex As Exception, Optional ByVal sMessage As String = Nothing)
        ' Every messenger call carries this element's ID so receivers can tell which element
        ' raised it.
        uiMessenger.RaiseError(ex, Me.ID, sMessage)
    End Sub
    Public Sub RaiseMessage(ByVal sMessage As String, ByVal eCode As gfInterface.egfMessageCodes)
        uiMessenger.RaiseMessage(Me.ID, sMessage, eCode)
    End Sub
    Public Sub RaiseStateChanged(ByVal eNewState As server_states)
        uiMessenger.RaiseStateChanged(Me.ID, eNewState)
    End Sub
    Public Sub RaiseStatusMessage(ByVal sMessage As String)
        uiMessenger.RaiseStatusMessage(Me.ID, sMessage)
    End Sub
    Public Sub RepaintElement()
        uiMessenger.RepaintElement(Me.ID)
    End Sub

End Class
