''' <summary>
''' Loads plugin descriptions from XML into two key-sorted lists, one for actions and one for
''' triggers, and serves them to the rest of the interface. The lists stay Nothing until
''' AppendPlugIns first runs, and GetPlugIn and GetImagesList assume both exist, so loading must
''' come first. Each plugin object is created once through the plugin manager and kept under its id,
''' so later loads only add ids not seen before. The same lists then feed grouped context menus, an
''' image list, and an export that writes an HTML page or an XML listing with one PNG per plugin.
''' </summary>
Public Class uiServerPlugins
    ''' <summary>
    ''' Actions and triggers keyed by plugin id, each value a uiPlugInClass; key order decides the
    ''' order of images, of entries inside a menu group and of exported entries.
    ''' </summary>
    Private mhtTriggers As SortedList
    Private mhtActions As SortedList
    ''' <summary>
    ''' Handed to the plugin manager with every plugin it creates.
    ''' </summary>
    Private moServer As uiServer
    Private oLock As New Object
    ''' <summary>
    ''' Used by xmlSafe to match the double-quote character.
    ''' </summary>
    Private Const vbDblQuote As String = """"

    Public Sub New(ByRef oServer As uiServer)
        moServer = oServer
    End Sub

    ''' <summary>
    ''' Parses the text and hands the document to the other overload; malformed text makes LoadXml
    ''' throw here, outside that overload's error handling, so the exception reaches the caller.
    ''' </summary>
    Public Sub AppendPlugIns(ByVal sPluginsXML As String)
        Dim oPluginsDoc As New Xml.XmlDocument
        oPluginsDoc.LoadXml(sPluginsXML)
        AppendPlugIns(oPluginsDoc)
    End Sub

    Public Sub AppendPlugIns(ByRef oPluginsDoc As Xml.XmlDocument)
        Try
            ' This call and FinishedAddingPlugins in Finally bracket the whole load, so the
            ' manager is told the load ended even when parsing or a plugin fails.
            ui.pluginManager.AddingPlugins()

            ' Get Trigger node and children
            Dim oPluginsNode As Xml.XmlNode = oPluginsDoc.SelectSingleNode("plugins")
            Dim oChildNodes As Xml.XmlNodeList = oPluginsNode.ChildNodes

            ' Create hash tables if they don't exist
            If mhtTriggers Is Nothing Then mhtTriggers = New SortedList(oChildNodes.Count)
            If mhtActions Is Nothing Then mhtActions = New SortedList(oChildNodes.Count)

            ' Loop children
            Dim oChildNode As Xml.XmlNode
            Dim oPluginList As SortedList
            For Each oChildNode In oChildNodes
                ' Children other than action and trigger elements, such as comments or unknown
                ' tags, are skipped.
                Select Case oChildNode.Name
                    Case "action"
                        oPluginList = mhtActions
                    Case "trigger"
                        oPluginList = mhtTriggers
                    Case Else
                        Continue For
                End Select

                'If the plugin doesn't exist in the correct list, create it
                AddPlugin(oChildNode, oPluginList)
            Next
        Catch ex As Exception
            ' Failures are reported to the user instead of thrown, so the caller can end up with a
            ' partial load: plugins added before the failure stay in the lists.
            uiMessenger.RaiseError(ex, "Error loading plugins. Please check server instalation.")
        Finally
            ui.pluginManager.FinishedAddingPlugins()
        End Try
    End Sub

    ReadOnly Property TriggersCount() As Integer
        Get
            ' Returns 0 before any plugins have been loaded, instead of failing on the unset list.
            If mhtTriggers Is Nothing Then Return 0
            Return mhtTriggers.Count
        End Get
    End Property

    ReadOnly Property ActionsCount() As Integer
        Get
            If mhtActions Is Nothing Then Return 0
            Return mhtActions.Count
        End Get
    End Property
    ''' <summary>
    ''' Adds every action image, then every trigger image, each in key order, so with 3 actions and
    ''' 2 triggers the trigger images sit at indexes 3 and 4.
    ''' </summary>
    Public Function GetImagesList() As ImageList
        Dim oList As New ImageList
        Dim oPlugIn As DictionaryEntry

        ' Add actions to list
        Dim oIDict As IDictionaryEnumerator = mhtActions.GetEnumerator()
        While oIDict.MoveNext()
            oPlugIn = oIDict.Current
            oList.Images.Add(CType(oPlugIn.Value, uiPlugInClass).Image)
        End While

        ' Add triggers to list
        oIDict = mhtTriggers.GetEnumerator()
        While oIDict.MoveNext()
            oPlugIn = oIDict.Current
            oList.Images.Add(CType(oPlugIn.Value, uiPlugInClass).Image)
        End While

        Return oList
    End Function

    ''' <summary>
    ''' Creates and stores the plugin only when its id is new, so a later node with the same id is
    ''' ignored and the first definition wins. Any error is reported here and not rethrown, so
    ''' AppendPlugIns goes on with the next node.
    ''' </summary>
    Private Sub AddPlugin(ByRef oChildNode As Xml.XmlNode, ByRef oPluginList As SortedList)
        Dim sPluginId As String
        Try
            'check if it's loaded and load it if not
            sPluginId = CStr(uiPlugInClass.GetPluginIDFromNode(oChildNode))
            If oPluginList.Contains(sPluginId) = False Then
                Dim oPlugin As uiPlugInClass = ui.pluginManager.AddPlugin(oChildNode, moServer)
                oPluginList.Add(sPluginId, oPlugin)
            End If
        Catch ex As Exception
            uiMessenger.RaiseError(ex, "The plugin '" & sPluginId & "' could not be loaded. Please check server instalation.")
        End Try
    End Sub

    ''' <summary>
    ''' Looks in actions first, then triggers, using the lowered name, so an id present in both
    ''' resolves to the action, and keys stored with upper-case letters do not match. An unknown
    ''' name yields a uiMissingPlugInClass carrying the name, so callers get an object instead of
    ''' Nothing.
    ''' </summary>
    Public Function GetPlugIn(ByVal sName As String) As uiPlugInClass

        sName = sName.ToLower
        Dim oPlugin As uiPlugInClass
        If mhtActions.ContainsKey(sName) Then
            oPlugin = mhtActions(sName)
        ElseIf mhtTriggers.ContainsKey(sName) Then
            oPlugin = mhtTriggers(sName)
        End If

        ' Check for null or Nothing
        If oPlugin Is Nothing Then
            Return New uiMissingPlugInClass(sName)
        Else
            Return oPlugin
        End If
    End Function

    ''' <summary>
    ''' Both public wrappers differ only in which list they pass; the shared builder uses that
    ''' list's identity to choose which groups to show.
    ''' </summary>
    Public Sub InitializeTriggersMenu(ByRef oContextMenu As ContextMenu, ByRef oParentMenu As MenuItem, ByRef oEventClass As uiEventClass, ByVal oEventHandler As uiEventHandler, ByRef eMenuCommand As eUiMenuCommand, ByVal bTopLevel As Boolean)
        InitializeContextMenu(mhtTriggers, oContextMenu, oParentMenu, oEventClass, oEventHandler, eMenuCommand, bTopLevel)
    End Sub

    Public Sub InitializeActionsMenu(ByRef oContextMenu As ContextMenu, ByRef oParentMenu As MenuItem, ByRef oEventClass As uiEventClass, ByVal oEventHandler As uiEventHandler, ByRef eMenuCommand As eUiMenuCommand, ByVal bTopLevel As Boolean)
        InitializeContextMenu(mhtActions, oContextMenu, oParentMenu, oEventClass, oEventHandler, eMenuCommand, bTopLevel)
    End Sub

    Private Sub InitializeContextMenu(ByRef oPlugins As SortedList, _
                                      ByRef oContextMenu As ContextMenu, _
                                      ByRef oParentMenu As MenuItem, _
                                      ByRef oEventClass As uiEventClass, _
                                      ByRef oEventHandler As uiEventHandler, _
                                      ByRef eMenuCommand As eUiMenuCommand, _
                                      ByVal bTopLevel As Boolean)
        ' If plugins are loaded, build menu
        If Not oPlugins Is Nothing Then

            ' Maps each raw group name to its submenu so plugins can be placed by group further
            ' down.
            Dim hMenuGroups As New Hashtable

            ' Add pluginsManager
            oParentMenu.MenuItems.Add(New uiMenuItem(oContextMenu, oEventClass, oEventHandler, eMenuCommand, eCommandSource.clipboard, bTopLevel, Nothing, ""))
            oParentMenu.MenuItems.Add(New uiMenuItem(oContextMenu, oEventClass, oEventHandler, eMenuCommand, eCommandSource.file, bTopLevel, Nothing, ""))

            ' Get groups
            Dim oArray As ArrayList = GetGroups(oPlugins Is mhtActions)

            ' Add group submenus
            Dim oGroupItem As MenuItem
            For Each sGroup As String In oArray
                ' The submenu shows the tidied name but is keyed by the raw name, which is what
                ' each plugin's Group holds for the lookup below.
                oGroupItem = New MenuItem(gfInterface.Utils.TidyString(sGroup))
                hMenuGroups.Add(sGroup, oGroupItem)
                oParentMenu.MenuItems.Add(oGroupItem)
            Next

            ' Populate group submenus
            Dim oPlugIn As DictionaryEntry
            Dim oMItem As uiMenuItem
            Dim oPlugInClass As uiPlugInClass
            ' Groups were collected from this same list, so each plugin's Group finds its submenu;
            ' within a submenu, plugins appear in key order.
            For Each oPlugIn In oPlugins
                oPlugInClass = oPlugIn.Value
                oGroupItem = hMenuGroups.Item(oPlugInClass.Group)
                oMItem = New uiMenuItem(oContextMenu, oEventClass, oEventHandler, eMenuCommand, eCommandSource.plugin, bTopLevel, oPlugInClass, oPlugInClass.Description)
                oGroupItem.MenuItems.Add(oMItem)
            Next
        End If
    End Sub

    ' Gets all the groups of the plugin
    Private Function GetGroups(Optional ByVal iActions As Integer = -2) As ArrayList
        Dim oArray As New ArrayList

        ' Get groups for actions
        If iActions < 0 And Not mhtActions Is Nothing Then
            ' For every action, check if it already has the group in the arraylist
            ' and if not adds it
            Dim oIDict As IDictionaryEnumerator = mhtActions.GetEnumerator()
            Dim oPlugin As DictionaryEntry
            Dim sValue As String
            While oIDict.MoveNext
                oPlugin = oIDict.Current
                ' Entries with no value are skipped rather than cast.
                If Not oPlugin.Value Is Nothing Then
                    sValue = CType(oPlugin.Value, uiPlugInClass).Group
                    If Not oArray.Contains(sValue) Then oArray.Add(sValue)
                End If
            End While
        End If

        ' Get groups for triggers
        If iActions <> -1 And Not mhtTriggers Is Nothing Then
            ' For every trigger, check if it already has the group in the arraylist
            ' and if not adds it
            Dim oIDict As IDictionaryEnumerator = mhtTriggers.GetEnumerator()
            Dim oPlugin As DictionaryEntry
            Dim sValue As String
            While oIDict.MoveNext
                oPlugin = oIDict.Current
                If Not oPlugin.Value Is Nothing Then
                    sValue = CType(oPlugin.Value, uiPlugInClass).Group
                    If Not oArray.Contains(sValue) Then oArray.Add(sValue)
                End If
            End While
        End If

        ' Sorting after both passes keeps menus and exports in the same group order whichever
        ' lists were read.
        oArray.Sort()
        Return oArray
    End Function

    Public Enum eHTMLWriteModes
        eWM_HTML
        eWM_XML
    End Enum

    ''' <summary>
    ''' Writes documentation for every group of both lists into sDest, plus one PNG per plugin under
    ''' images\tools next to it. In HTML mode a stylesheet beside the executable is copied in as
    ''' global.css when present, overwriting an earlier copy, and bIncludeFile leaves out the page
    ''' wrapper so the output can be embedded elsewhere. XML mode ignores bIncludeFile and wraps
    ''' everything in one root element.
    ''' </summary>
    Public Sub WriteToHTML(ByVal sDest As String, ByVal bIncludeFile As Boolean, ByVal eWriteMode As eHTMLWriteModes)
        Dim aGroup As ArrayList = GetGroups()

        Dim sPath As String = IO.Path.GetDirectoryName(sDest)
        Dim sCssPath As String = IO.Path.GetFullPath(IO.Path.GetDirectoryName(Application.ExecutablePath()) & "\norrofen.css")
        If IO.File.Exists(sCssPath) And eWriteMode = eHTMLWriteModes.eWM_HTML Then
            IO.File.Copy(sCssPath, sPath & "\global.css", True)
        End If
        'Create directory if it doesn't exist
        sPath &= "\images"
        If IO.Directory.Exists(sPath) = False Then
            IO.Directory.CreateDirectory(sPath)
        End If
        sPath &= "\tools"
        If IO.Directory.Exists(sPath) = False Then
            IO.Directory.CreateDirectory(sPath)
        End If

        ' The writer is closed in Finally so the file is released even if writing a plugin throws.
        Dim oHTMLWriter As New IO.StreamWriter(sDest)
        Try
            If bIncludeFile = False And eWriteMode = eHTMLWriteModes.eWM_HTML Then
                oHTMLWriter.WriteLine("<HTML><HEADER>")
                oHTMLWriter.WriteLine("<title>NORROFEN PlugIns List</title>")
                oHTMLWriter.WriteLine("<link href='global.css' rel='stylesheet' type='text/css'/>")
                oHTMLWriter.WriteLine("</HEADER><BODY>")
                oHTMLWriter.WriteLine("<H1>NORROFEN PlugIns List</H1>")
            End If

            If eWriteMode = eHTMLWriteModes.eWM_XML Then
                oHTMLWriter.WriteLine("<norrofen_plugins>")
            End If

            ' Within each group, triggers are written before actions.
            For Each sGroup As String In aGroup
                If eWriteMode = eHTMLWriteModes.eWM_HTML Then
                    oHTMLWriter.WriteLine("<H2>" & gfInterface.Utils.TidyString(sGroup) & " Tools</H2>")
                    oHTMLWriter.WriteLine("<P>")
                Else
                    oHTMLWriter.WriteLine("<group " & " name=""" & gfInterface.Utils.TidyString(sGroup) & """>")
                End If
                WriteToHTML(mhtTriggers, oHTMLWriter, sGroup, sPath, eWriteMode)
                WriteToHTML(mhtActions, oHTMLWriter, sGroup, sPath, eWriteMode)
                If eWriteMode = eHTMLWriteModes.eWM_HTML Then
                    oHTMLWriter.WriteLine("</P>")
                Else
                    oHTMLWriter.WriteLine("</group>")
                End If
            Next

            If bIncludeFile = False And eWriteMode = eHTMLWriteModes.eWM_HTML Then
                oHTMLWriter.WriteLine("</BODY></HTML>")
            End If

            If eWriteMode = eHTMLWriteModes.eWM_XML Then
                oHTMLWriter.WriteLine("</norrofen_plugins>")
            End If
        Finally
            oHTMLWriter.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes only plugins whose raw Group equals sGroup, so the caller invokes it once per group
    ''' for each list.
    ''' </summary>
    Private Function WriteToHTML(ByRef htPlugIns As SortedList, ByRef oWriter As System.IO.StreamWriter, ByVal sGroup As String, ByVal sPath As String, ByVal eWriteMode As eHTMLWriteModes) As Object
        Dim oEnum As IDictionaryEnumerator = htPlugIns.GetEnumerator()
        Dim oPlugin As DictionaryEntry
        Dim oPlugInClass As uiPlugInClass
        Dim oImage As Bitmap
        Dim sFilename As String
        While oEnum.MoveNext()
            oPlugin = oEnum.Current
            oPlugInClass = oPlugin.Value
            If oPlugInClass.Group = sGroup Then
                oImage = oPlugInClass.Image
                'Save image
                Try
                    ' The file name is the plugin name plus .png and replaces any older file; the
                    ' page links to this name even when saving failed.
                    sFilename = oPlugInClass.Name & ".png"
                    Dim sFullFilename As String = sPath & "\" & sFilename
                    Dim outstream As New System.IO.FileStream(sFullFilename, IO.FileMode.Create)
                    oImage.Save(outstream, System.Drawing.Imaging.ImageFormat.Png)
                    outstream.Close()
                Catch ex As Exception
                    'do nothing (file most probably in use.
                End Try

                ' HTML output is one table per plugin: a title row, the image beside the
                ' description, then rows for settings, events and values.
                If eWriteMode = eHTMLWriteModes.eWM_HTML Then
                    oWriter.WriteLine("<TABLE class='plugin' width=100%>")
                    oWriter.WriteLine("<TR>")
                    oWriter.WriteLine("<TD colspan='2'>")
                    ' The heading ends in Action or Trigger depending on IsAction.
                    oWriter.WriteLine("<H3><I>" & gfInterface.Utils.TidyString(oPlugInClass.Name) & "</I> " & IIf(oPlugInClass.IsAction, "Action", "Trigger") & "</H3>")
                    oWriter.WriteLine("</TD>")
                    oWriter.WriteLine("</TR>")
                    oWriter.WriteLine("<TR>")
                    oWriter.WriteLine("<TD width='50px' rowspan='2' valign='top'><IMG SRC='images\tools\" & sFilename & "'></TD>")
                    oWriter.WriteLine("<TD>" & oPlugInClass.Description & "</TD>")
                    oWriter.WriteLine("</TR>")
                    oWriter.WriteLine("<TR>")
                    ' Plugins without parameters get a note instead of an empty settings table.
                    If oPlugInClass.Parameters.Count > 0 Then
                        oWriter.WriteLine("<TD><B>Settings:</B><BR>")
                        oWriter.WriteLine("<TABLE class='settings'  width=100%>")
                        oWriter.WriteLine("<TH align='left'>Name</TH>")
                        oWriter.WriteLine("<TH align='left'>Description</TH>")
                        oWriter.WriteLine("<TH align='left'>Default</TH>")
                        oWriter.WriteLine("<TH align='left'>Units</TH>")
                        oWriter.WriteLine("</TR>")
                        For Each par As uiParameterClass In oPlugInClass.Parameters
                            oWriter.WriteLine("<TR valign='top'>")
                            oWriter.WriteLine("<TD>" & gfInterface.Utils.TidyString(par.Name) & "</TD>")
                            oWriter.WriteLine("<TD >" & par.Description & "</TD>")
                            oWriter.WriteLine("<TD>" & par.DefaultValue & "</TD>")
                            oWriter.WriteLine("<TD>" & par.Units & "</TD>")
                            oWriter.WriteLine("</TR>")
                        Next
                        oWriter.WriteLine("</TABLE></TD>")
                    Else
                        oWriter.WriteLine("<TD colspan='2'>Does not require any Settings.</TD>")
                    End If
                    oWriter.WriteLine("</TR>")
                    'write events
                    oWriter.WriteLine("<TR>")
                    oWriter.WriteLine("<TD></TD>")
                    ' Plugins without events get a note instead of an empty events table.
                    If oPlugInClass.Events.Count = 0 Then
                        oWriter.WriteLine("<TD >Does not raise any Events.</TD>")
                    Else
                        oWriter.WriteLine("<TD ><B>Events:</B><BR>")
                        oWriter.WriteLine("<TABLE class='parameters'  width=100%>")
                        oWriter.WriteLine("<TH align='left'>Name</TH>")
                        oWriter.WriteLine("<TH align='left'>Description</TH>")
                        oWriter.WriteLine("<TH align='left'>Multiple Choice</TH>")
                        oWriter.WriteLine("<TH align='left'>Exception Handler</TH>")
                        oWriter.WriteLine("</TR>")
                        For Each oEvent As uiEventClass In oPlugInClass.Events
                            oWriter.WriteLine("<TR valign='top'>")
                            oWriter.WriteLine("<TD>" & gfInterface.Utils.TidyString(oEvent.Name) & "</TD>")
                            oWriter.WriteLine("<TD >" & oEvent.Description & "</TD>")
                            oWriter.WriteLine("<TD>" & IIf(oEvent.AllowMultiple, "Yes", "No") & "</TD>")
                            oWriter.WriteLine("<TD>" & IIf(oEvent.IsException, "Yes", "No") & "</TD>")
                            oWriter.WriteLine("</TR>")
                        Next
                        oWriter.WriteLine("</TABLE></TD>")
                    End If
                    oWriter.WriteLine("</TR>")

                    'write values
                    oWriter.WriteLine("<TR>")
                    oWriter.WriteLine("<TD></TD>")
                    ' Values are shown in braces, so a value named x appears as {x}; with no
                    ' values the row is still written, only empty.
                    If oPlugInClass.Values.Count <> 0 Then
                        oWriter.WriteLine("<TD>Values:<BR>")
                        oWriter.WriteLine("<TABLE class='parameters'  width=100%>")
                        oWriter.WriteLine("<TH align='left'>Name</TH>")
                        oWriter.WriteLine("<TH align='left'>Description</TH>")
                        oWriter.WriteLine("</TR>")
                        For Each oValue As uiValueClass In oPlugInClass.Values
                            oWriter.WriteLine("<TR valign='top'>")
                            oWriter.WriteLine("<TD>{" & oValue.Name & "}</TD>")
                            oWriter.WriteLine("<TD >" & oValue.Description & "</TD>")
                            oWriter.WriteLine("</TR>")
                        Next
                        oWriter.WriteLine("</TABLE>")
                        oWriter.WriteLine("</TD>")
                    End If
                    oWriter.WriteLine("</TR>")

                    oWriter.WriteLine("</TABLE>")
                Else
                    ' XML mode writes the tool element self-closed, with its param, event and
                    ' value elements following as siblings rather than children, all inside the
                    ' current group element.
                    oWriter.WriteLine("<tool name=""" & oPlugInClass.Name & """ pretty_name=""" & gfInterface.Utils.TidyString(oPlugInClass.Name) & """ type=""" & _
                                        IIf(oPlugInClass.IsAction, "action", "trigger") & _
                                        """ description=""" & xmlSafe(oPlugInClass.Description) & _
                                        """ />")
                    For Each par As uiParameterClass In oPlugInClass.Parameters
                        ' The descriptions go through xmlSafe. Other text is written as
                        ' given.
                        oWriter.WriteLine("<param name=""" & par.Name & """ pretty_name=""" & gfInterface.Utils.TidyString(par.Name) & """ description=""" & xmlSafe(par.Description) & _
                                            """ default_value=""" & par.DefaultValue & """ units=""" & par.Units & """ />")
                    Next
                    For Each oEvent As uiEventClass In oPlugInClass.Events
                        oWriter.WriteLine("<event name=""" & oEvent.Name & """ pretty_name=""" & gfInterface.Utils.TidyString(oEvent.Name) & """ description=""" & xmlSafe(oEvent.Description) & _
                                                """ multiple_choice=""" & IIf(oEvent.AllowMultiple, "yes", "no") & """ exception_handler=""" & _
                                                IIf(oEvent.IsException, "yes", "no") & """ />")
                    Next
                    For Each oValue As uiValueClass In oPlugInClass.Values
                        oWriter.WriteLine("<value name=""" & oValue.Name & """ description=""" & xmlSafe(oValue.Description) & _
                                                """ />")
                    Next
                End If
            End If
        End While

    End Function

    ''' <summary>
    ''' For example a&lt;"b" becomes a&amp;lt;&amp;quot;b&amp;quot;. Apostrophes are left as they
    ''' are, which fits the double-quoted attributes this class writes.
    ''' </summary>
    Private Function xmlSafe(ByVal sString As String) As String
        ' Ampersands first, so the entities written after them are not escaped again.
        Return sString.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace(vbDblQuote, "&quot;")
    End Function

End Class
