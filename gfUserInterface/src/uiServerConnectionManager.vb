Imports gfInterface
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Http
Imports System.Runtime.Serialization.Formatters


Public Class uiServerConnectionManager
    Inherits uiElement



#Region " Class Member Declarations "

    ''' <summary>
    ''' Declared WithEvents so that moTimer_Elapsed can handle it; it is created lazily by
    ''' StartTimoutTimer and set back to Nothing once every connection has answered or the retries
    ''' run out.
    ''' </summary>
    Private WithEvents moTimer As Timers.Timer
    Private moRemotingChannelTCP As Tcp.TcpChannel
    Private moRemotingChannelHTTP As HttpChannel


    ''' <summary>
    ''' Holds the uiServer objects in the order they were connected. Lookups, painting, hit testing
    ''' and the bulk commands all walk this list in that order.
    ''' </summary>
    Private malServers As New ArrayList
    ''' <summary>
    ''' Read once by LoadConfig and used only by ConnectAllServers. SaveConfig writes the file but
    ''' does not replace this document.
    ''' </summary>
    Private moConfigXML As Xml.XmlDocument
    Private msMachineName As String
    Private mbConnected As Boolean = False


    Private moPlugInManager As uiPlugInManager


    '   Keeps track of the number of times we check to see if a server 
    '   has responded to a connection request.  When it reaches 0, 
    '   give special consideration

    Private miRetriesLeft As Integer
	Private mdckPanel As WeifenLuo.WinFormsUI.DockPanel
    ''' <summary>
    ''' Maps an element's GUID, as a string, to the element, so FindElementFromId need not search
    ''' through every server.
    ''' </summary>
    Private mhtElementQuickLookup As Hashtable = New Hashtable


#End Region

#Region "Inherited UI Members"
    ''' <summary>
    ''' Nothing may be dropped onto the connection manager itself.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal bAction As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The manager's context menu offers just one item, Connect, which DoCommand then handles.
    ''' </summary>
    Public Overrides Function CreateContextMenu(ByRef oMenu As uiContextMenu) As Boolean
        oMenu.AddMenuItem(eUiMenuCommand.Connect, True)
        Return True
    End Function

    ''' <summary>
    ''' Any menu command opens the server dialog, and a server is connected only when the dialog
    ''' returns OK.
    ''' </summary>
    Public Overrides Sub DoCommand(ByRef oMenuItem As  uiMenuItem)

        Dim oForm As frmServers

        oForm = New frmServers

        If oForm.ShowDialog(ui.mainForm) = DialogResult.OK Then
            With oForm
                ' The logging level and protocol come from the combo box text, converted by
                ' Utils.getEnumFromName with Debug and tcp supplied alongside. The protocol text
                ' is lowercased before the lookup, and the dialog's Local flag is passed as the
                ' virtual-server argument.
                ConnectServer(.Server, CType(Utils.getEnumFromName(.cboLoggingLevel.Text, egfMessageCodes.Debug), egfMessageCodes), Utils.getEnumFromName(.cboProtocol.Text.ToLower, gfComInterface.eConnectionProtocols.tcp), .Local, .txtUser.Text, .txtPassword.Text)
            End With
        End If
    End Sub

    Public Overloads Function CalculatePositions() As Size

        ' Calls the Point overload with Nothing, which is Point.Empty, and keeps only the size of
        ' the rectangle it gets back.
        Return CalculatePositions(Nothing).Size.ToSize()

    End Function

    Public Overrides Function CalculatePositions(ByVal ptOffset As Point) As System.Drawing.RectangleF

        '   ** Not applicable

    End Function

    Public Sub new ( byref dckPanel as WeifenLuo.WinFormsUI.DockPanel )

		' The dock panel is kept so that each uiServer created later can be given the same panel.
		mdckPanel = dckPanel
        moPlugInManager = ui.pluginManager

        ' The machine name must be set before LoadConfig runs, because ConfigFilename builds the
        ' path from it.
        msMachineName = ui.LocalMachineName
        LoadConfig()
        RegisterRemotingEventsChannels()

    End Sub

    Private Sub LoadConfig()

        Dim sFilename As String

        sFilename = ConfigFilename

        moConfigXML = New Xml.XmlDocument

        ' When there is no file for this machine, a default document holding a single server
        ' element marked local=True is used instead. The file is not written until SaveConfig
        ' runs.
        If IO.File.Exists(sFilename) Then
            moConfigXML.Load(sFilename)
        Else
            moConfigXML.LoadXml("<norrofen><server name=""Welcome_To_NORROFEN"" local=""True"" /></norrofen>")
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the whole configuration from the servers in malServers and overwrites the file.
    ''' Servers that have already been removed from the list therefore disappear from the saved
    ''' configuration.
    ''' </summary>
    Public Sub SaveConfig()

        ' save the current servers
        Dim oNewDoc As Xml.XmlDocument
        Dim oWriter As Xml.XmlTextWriter

        oWriter = Utils.GetInMemoryXMLWriter
        oWriter.WriteStartElement("norrofen")

        For Each oServer As uiServer In malServers
            Try
                ' Each server writes its own element into the shared writer. One that throws is
                ' reported and the others are still written.
                oServer.SaveConfig(oWriter)
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next

        oWriter.WriteEndElement()

        ' The in-memory writer is turned into a document so that the standard XmlDocument.Save can
        ' write it to disk.
        oNewDoc = Utils.ConvertXmlTextWriterToXMLDocument(oWriter)

        oNewDoc.Save(ConfigFilename)

    End Sub

    Private ReadOnly Property ConfigFilename() As String
        Get
            ' The file sits beside the executable and is named after the machine, so a machine
            ' named ALPHA uses "<exe folder>\ALPHA-config.xml".
            Return IO.Path.GetFullPath(IO.Path.GetDirectoryName(Application.ExecutablePath)) & "\" & _
                            msMachineName & "-config.xml"
        End Get
    End Property

#End Region

#Region " Engine Managment Methods "

    ''' <summary>
    ''' Connects every server element in the loaded configuration. A node that fails is reported and
    ''' skipped, and the function returns True whatever the individual results.
    ''' </summary>
    Public Function ConnectAllServers() As Boolean

        Dim bRet As Boolean = False

        '   Connect all the servers that were loaded from the config file
        Dim oNodes As Xml.XmlNodeList = moConfigXML.SelectNodes("/norrofen/server")

        For Each oNode As Xml.XmlNode In oNodes
            Try
                _ConnectServer(oNode)
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next


        mbConnected = True

        '   setup a timer to monitor the connection status of the servers
        StartTimoutTimer()

        bRet = True

        RepaintElement()

        Return bRet

    End Function

    ''' <summary>
    ''' Returns False when the name is already connected, when the user declines to start the
    ''' engine, or when starting it fails. Exceptions from _ConnectServer are not caught here and
    ''' reach the caller.
    ''' </summary>
    Public Function ConnectServer(ByVal sServer As String, _
                                  ByVal eLoggingLevel As egfMessageCodes, _
                                  ByVal eConnectionProtocol As gfComInterface.eConnectionProtocols, _
                                  ByVal bVirtual As Boolean, _
                                  ByVal sUser As String, _
                                  ByVal sPassword As String) As Boolean

        Dim bRet As Boolean = False


        ' GetServerByName compares names case-insensitively, so "Alpha" and "ALPHA" count as the
        ' same server.
        If GetServerByName(sServer) Is Nothing Then

            ' The prompt to start the engine is offered only for a non-virtual server whose name
            ' matches this machine.
            If Not bVirtual AndAlso sServer.ToLower() = ui.LocalMachineName Then
                '   See if I can start the engine
                If Not ui.IsEngineRunning() Then
                    If MsgBox("The NORROFEN Engine is not running on this machine." & vbNewLine & _
                                   "Would you like to start it now?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                        If ui.StartEngine Then
                            MsgBox("To start the NORROFEN Engine with this machine, add a short-cut to NORROFENEngine.exe into the Start Up menu", MsgBoxStyle.Information)
                        Else
                            MsgBox("Was not able to start the NORROFEN Engine on this machine.  Please check the installation is correct, and the licence has not expired.", MsgBoxStyle.Critical)
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If
                End If
            End If

            ' _ConnectServer returns True unless it throws, so a successful call always starts the
            ' timer and saves the configuration.
            If _ConnectServer( _
                    sServer, _
                    eLoggingLevel, _
                    eConnectionProtocol, _
                    bVirtual, _
                    sUser, _
                    sPassword _
                ) Then

                ' setup a timer to monitor the connection status of the servers
                StartTimoutTimer()

                '   Save the configuration changes
                SaveConfig()

                bRet = True

            End If

        Else
            MsgBox("Already connected to server " & sServer & ".", MsgBoxStyle.Exclamation, "Connect to Server")
        End If

        Return bRet

    End Function

    ''' <summary>
    ''' Builds the server element from the explicit settings. It is added to the list before
    ''' Connect, so the timer and GetServerByName can see it while its connection is still pending,
    ''' and it stays in the list if Connect throws.
    ''' </summary>
    Private Function _ConnectServer(ByVal sServer As String, _
                                    ByVal eLoggingLevel As egfMessageCodes, _
                                    ByVal eConnectionProtocol As gfComInterface.eConnectionProtocols, _
                                    ByVal bLocalServer As Boolean, _
                                    ByVal sUser As String, _
                                    ByVal sPassword As String) _
                                        As Boolean

        Dim oServer As uiServer


        oServer = New uiServer(Me, _
                            sServer, _
                            eLoggingLevel, _
                            mdckPanel, _
                            eConnectionProtocol, _
                            bLocalServer, _
                            sUser, _
                            sPassword)

        AddServerToList(oServer)

        oServer.Connect()

        Return True

    End Function

    ''' <summary>
    ''' Same as the other overload, except that the server reads its own settings from its
    ''' configuration node.
    ''' </summary>
    Private Function _ConnectServer(ByRef oServerConfig As Xml.XmlNode) As Boolean

        Dim oServer As uiServer


        oServer = New uiServer(Me, mdckPanel, oServerConfig)

        AddServerToList(oServer)

        oServer.Connect()

    End Function

    ''' <summary>
    ''' Returns Nothing when no server matches. A server whose Name throws is reported and skipped.
    ''' </summary>
    Public Function GetServerByName(ByVal sServer As String) As uiServer

        sServer = sServer.ToLower()
        For Each oServer As uiServer In malServers
            Try
                If oServer.Name.ToLower = sServer Then
                    Return oServer
                End If
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next

    End Function

    ''' <summary>
    ''' Returns True only when every server has been removed within about five seconds.
    ''' </summary>
    Public Function DisconnectAllServers() As Boolean

        Dim iLoop As Integer
        Dim dtTimeout As Object

        Dim oServer As uiServer

        dtTimeout = Now().AddSeconds(5)

        ' try to shut down any local virtual servers gracefully
        Do
            ' Walks backwards because _RemoveServer deletes entries from malServers, and a forward
            ' pass would skip the item after each removal.
            For iLoop = malServers.Count - 1 To 0 Step -1
                Try
                    oServer = CType(malServers.Item(iLoop), uiServer)
                    _RemoveServer(oServer)
                Catch ex As Exception
                    RaiseError(ex, Nothing)
                End Try
            Next
            ' The loop always runs at least once. It retries every 500 ms, for servers whose
            ' Disconnect returned False, until the list is empty or the deadline passes.
            Threading.Thread.Sleep(500)
        Loop While Now() < dtTimeout And malServers.Count > 0

        If malServers.Count = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Removes one server and then saves, so the configuration file no longer lists it, provided
    ''' its disconnect succeeded.
    ''' </summary>
    Public Sub RemoveServer(ByVal oServer As uiServer)

        _RemoveServer(oServer)

        '   Save the configuration changes
        SaveConfig()

    End Sub

    Private Sub _RemoveServer(ByVal oServer As uiServer)

        ' if the server is local, shut it down too
        If oServer.Local Then
            oServer.StopServer()
        End If

        ' The server leaves the list and is deleted only when Disconnect(True) succeeds. Otherwise
        ' it stays in malServers and can be retried.
        If oServer.Disconnect(True) Then
            RemoveServerFromList(oServer)
            oServer.DeleteElement()
        End If
        Return

    End Sub

    Private Sub AddServerToList(ByVal oServer As uiServer)

        '   Add the server to the arraylist
        malServers.Add(oServer)

    End Sub

    Private Sub RemoveServerFromList(ByVal oServer As uiServer)

        '   Remove the server from the arraylist
        malServers.Remove(oServer)

    End Sub

    ''' <summary>
    ''' A call made while the timer is already enabled changes nothing, and the retry count is not
    ''' reset.
    ''' </summary>
    Private Sub StartTimoutTimer()

        If moTimer Is Nothing Then
            moTimer = New Timers.Timer(2000)
            ' Its checks show and hide the log, which only the GUI thread may do.
            moTimer.SynchronizingObject = ui.mainForm
        End If

        '   The timer checks to see if the server connect has failed.
        If Not moTimer.Enabled Then
            '   Try checking for ten intervals.  At 2000ms each, and the number of associations checked
            '   will not be giving up too quickly in a big config, but won't give up too quickly
            miRetriesLeft = 10

            ' With 10 retries at 2000 ms each, pending connections get about 20 seconds before
            ' they are aborted.
            moTimer.Start()
        End If

    End Sub

    ''' <summary>
    ''' Each tick sorts the servers into those that have answered and those still pending, reports
    ''' progress, and decides whether to keep ticking.
    ''' </summary>
    Private Sub moTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles moTimer.Elapsed

        Dim bReturned As Boolean = True
        Dim bOK As Boolean = True


        ' Disabled while the tick runs so that ticks never overlap. The Finally block turns it
        ' back on unless the timer was discarded.
        moTimer.Enabled = False
        miRetriesLeft = miRetriesLeft - 1

        Try
            For Each oServer As uiServer In malServers
                Try
                    If oServer.ConnectionReturned Then
                        ' An answered but invalid connection does not stop the timer. It only
                        ' changes the final status message and makes the log window show.
                        If Not oServer.IsConnectionValid Then
                            bOK = False
                        End If
                    Else
                        bReturned = False
                        ' Only on the last tick are the still-pending servers told to abort.
                        If miRetriesLeft = 0 Then
                            '   Time to give up on this thing
                            oServer.AbortOperation()
                        End If
                    End If
                Catch ex As Exception
                    RaiseError(ex, Nothing)
                End Try
            Next

            ' Example: 3 servers with 1 still pending and 4 retries left keeps the timer running.
            ' If all 3 have answered, or retries reach 0, the timer stops.
            If bReturned Or miRetriesLeft = 0 Then
                '   Looks like all the connections have either returned
                '   or have failed to return a response.
                moTimer.Stop()
                ' Setting this to Nothing makes the Finally block skip re-enabling, and lets a
                ' later StartTimoutTimer create a fresh timer with 10 retries.
                moTimer = Nothing
            End If

            '   Reset the status flag.
            ui.IsInitialising = False

            If bReturned Then
                RaiseStatusMessage("All connections returned " & IIf(bOK, "OK", "but some couldn't be connected."))
                ' The log is shown when some connection failed, or when ui.display_log_window is
                ' set.
                ui.ShowLog(Not bOK Or ui.display_log_window, True)
            Else
                If miRetriesLeft = 0 Then
                    RaiseStatusMessage("Some servers could not be connected in a reasonable time.")
                Else
                    RaiseStatusMessage("Still waiting for some connections to return. " & miRetriesLeft & " retries remain.")
                End If
            End If

        Catch ex As Exception
        Finally
            '   Re-enable the timer
            If Not moTimer Is Nothing Then
                moTimer.Enabled = True
            End If

            ui.IsInitialising = False

        End Try

    End Sub

    ''' <summary>
    ''' Appends each server's name, connection status, last known status and XML. A server that
    ''' throws is reported, and the report goes on with the next one.
    ''' </summary>
    Public Sub Report(ByRef sbReport As System.Text.StringBuilder)

        sbReport.Append("Server Manager reports:" & vbNewLine)
        sbReport.Append(" Referenced Servers:" & vbNewLine)
        For Each oServer As uiServer In malServers
            Try
                sbReport.Append(" " & oServer.Name & vbNewLine)
                sbReport.Append(" Status:" & oServer.ConnectionStatus & vbNewLine)
                sbReport.Append(" Last known server status:" & oServer.LastKnowServerStatus & vbNewLine)
                sbReport.Append(" Workflow:" & vbNewLine)
                sbReport.Append("  " & oServer.getXML() & vbNewLine)
                sbReport.Append("-----------------" & vbNewLine)
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next

        If moPlugInManager Is Nothing Then
            sbReport.Append(" Plug-in manager was nothing" & vbNewLine)
        End If

    End Sub

    ''' <summary>
    ''' Sums the task count of every server. A server that throws adds nothing and is reported.
    ''' </summary>
    Public ReadOnly Property TaskCount() As Integer
        '   Returns total number of TASKS on all servers
        Get
            Dim iCount As Integer = 0
            For Each oServer As uiServer In malServers
                Try
                    iCount = iCount + oServer.TaskCount
                Catch ex As Exception
                    RaiseError(ex, Nothing)
                End Try
            Next
            Return iCount
        End Get
    End Property

    Public ReadOnly Property PluginManager() As uiPlugInManager
        Get
            Return moPlugInManager
        End Get
    End Property

    ''' <summary>
    ''' Passes the blink on to every server and always returns True.
    ''' </summary>
    Public Overrides Function Blink() As Boolean

        '   cycle through all the servers, backgrounds and foregrounds, 
        '   and do any blinking that is necessary.  If a change is made, then
        '   repaint the element

        For Each oServer As uiServer In malServers
            Try
                oServer.Blink()
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next
        Return True

    End Function


    Public Sub UpdateAllServers()

        '   Order all servers receive the latest status

        For Each oServer As uiServer In malServers
            Try
                '   Tell the server to get the latest status report
                oServer.UpdateServer()
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next

    End Sub

    Public Sub StartAllServers()

        '   Order all servers start
        For Each oServer As uiServer In malServers
            Try
                '   Tell the server to start
                oServer.StartServer()
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next

    End Sub

    Public Sub StopAllServers()

        For Each oServer As uiServer In malServers
            Try
                oServer.StopServer()
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Finds the first local server that reports running and returns its name through
    ''' sRunningServer. If none is found, the argument is left unchanged.
    ''' </summary>
    Public Function isVirtualServerRunning(ByRef sRunningServer As String)

        Dim bRet As Boolean = False

        For Each oServer As uiServer In malServers
            Try
                If oServer.Local Then
                    If oServer.IsRunning Then
                        bRet = True
                        sRunningServer = oServer.Name
                        Exit For
                    End If
                End If
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try
        Next

        Return bRet

    End Function

    ''' <summary>
    ''' Unlike GetServerByName, the name match here is case-sensitive. Exit Try stops after the
    ''' first server that matches.
    ''' </summary>
    Public Function stopVirtualServer(ByVal sServer As String)

        '   I want to close this server, possibly before someone else
        '   does...
        Try
            For Each oServer As uiServer In malServers
                If sServer = oServer.Name Then
                    oServer.StopServer()
                    Exit Try
                End If
            Next
        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' True when no server's last known status is exactly "Running", which includes an empty list.
    ''' </summary>
    Public ReadOnly Property AllStopped() As Boolean
        Get

            Dim bRunning As Boolean = False

            Try
                For Each oServer As uiServer In malServers
                    If oServer.LastKnowServerStatus = "Running" Then
                        bRunning = True
                    End If
                Next
            Catch ex As Exception
                RaiseError(ex, Nothing)
            End Try

            Return Not bRunning

        End Get
    End Property

    ''' <summary>
    ''' An exception from one server stops the loop, so the servers after it are not reverted.
    ''' </summary>
    Public Sub RevertToServerWorkload()

        '   Order all servers to revert to the workload held on the server
        Try
            For Each oServer As uiServer In malServers
                oServer.RevertToServerWorkload()
            Next
        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try

    End Sub

#End Region

#Region " Element Management Methods "

    ''' <summary>
    ''' The first server in list order that returns an element wins. When no server claims the
    ''' point, the manager returns itself.
    ''' </summary>
    Public Overrides Function IsOver(ByRef ptPosition As System.Drawing.PointF, ByRef oDrawOptions As uiDrawOptions) As uiElement

        Try

            For Each oServer As uiServer In malServers
                Dim oElement As uiElement

                oElement = oServer.IsOver(ptPosition, oDrawOptions)
                If Not oElement Is Nothing Then
                    Return oElement
                End If
            Next

            '   If we get here, then the element wasn't here
            Return Me

        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' True as soon as any one server is dirty.
    ''' </summary>
    Public ReadOnly Property IsDirty() As Boolean
        Get
            '   Return if the configuration has been changed, including
            '   changes to the servers positions on the map

            For Each oServer As uiServer In malServers
                If oServer.IsDirty Then
                    Return True
                End If
            Next

            Return False

        End Get
    End Property


#End Region


    ''' <summary>
    ''' Clearing the fields makes a repeated call do nothing and allows
    ''' RegisterRemotingEventsChannels to run again.
    ''' </summary>
    Public Sub UnregisterRemotingEventsChannels()
        If Not moRemotingChannelTCP Is Nothing Then
            ChannelServices.UnregisterChannel(moRemotingChannelTCP)
            moRemotingChannelTCP = Nothing
        End If
        If Not moRemotingChannelHTTP Is Nothing Then
            ChannelServices.UnregisterChannel(moRemotingChannelHTTP)
            moRemotingChannelHTTP = Nothing
        End If
        Return
    End Sub

    ''' <summary>
    ''' .NET Remoting refuses a second registered channel with the same name, so
    ''' UnregisterRemotingEventsChannels must run before this is called again.
    ''' </summary>
    Public Sub RegisterRemotingEventsChannels()
        '   Register the client channel that recieves events from the engine (via remoting)

        '   Specify the sink providers in code so we can specify message sink classes to filter out which events 
        '   will be sent back to this client from the engine.

        Dim oClientProvider As BinaryClientFormatterSinkProvider
        Dim oServerProvider As BinaryServerFormatterSinkProvider
        Dim optionsHTTP As Hashtable

        oClientProvider = New BinaryClientFormatterSinkProvider
        ' Outgoing calls go through the binary formatter and then the ReplyClosingSinkProvider.
        oClientProvider.Next = New gfComInterface.ReplyClosingSinkProvider
        oServerProvider = New BinaryServerFormatterSinkProvider
        ' The engine calls back only with plain values (IClient.ReceiveMessage), which Low reads.
        oServerProvider.TypeFilterLevel = TypeFilterLevel.Low

        optionsHTTP = New Hashtable
        optionsHTTP.Add("port", 0)       'setting port to 0 will effectively give me two-way, 
        'and trigger EndPoint discovery on the server
        optionsHTTP.Add("name", "NORROFENEngineEvents")

        ' The single HTTP channel both sends calls to the engine and, through the server sink
        ' provider, receives the engine's callbacks.
        moRemotingChannelHTTP = New Http.HttpChannel(optionsHTTP, oClientProvider, oServerProvider)

        ChannelServices.RegisterChannel(moRemotingChannelHTTP)

        Return

    End Sub

    Public Overrides Sub PaintChildBackground(ByRef oCanvas As Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As gfUserInterface.uiElement, ByRef oHovered As gfUserInterface.uiElement)

        '   Paint each server element's background within the scrolling view port
        Try
            ' The manager's own needsPainting check gates all servers at once. When it is false,
            ' no server is painted.
            If needsPainting(rectClip) Then

                For Each oServer As uiServer In malServers
                    oServer.PaintBackground(oCanvas, rectClip, oSelected, oHovered)
                Next

            End If

        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try

    End Sub

    Public Overrides Sub PaintChildForeground(ByRef oCanvas As Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As gfUserInterface.uiElement, ByRef oHovered As gfUserInterface.uiElement)

        '   Paint each server element's foreground within the scrolling view port
        Try
            If needsPainting(rectClip) Then

                For Each oServer As uiServer In malServers
                    oServer.PaintForeground(oCanvas, rectClip, oSelected, oHovered)
                Next

            End If

        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try

    End Sub

    Public Overrides Sub PaintChildContainer(ByRef oCanvas As Graphics, ByRef rectClip As System.Drawing.Rectangle, ByRef oSelected As gfUserInterface.uiElement, ByRef oHovered As gfUserInterface.uiElement)

        '   Paint each server element's container within the scrolling view port
        Try
            If needsPainting(rectClip) Then

                For Each oServer As uiServer In malServers
                    oServer.PaintContainer(oCanvas, rectClip, oSelected, oHovered)
                Next

            End If

        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try

    End Sub

    Public Overrides Sub DeleteChildren()

        '   delete all servers
        Try
            For Each oServer As uiServer In malServers
                ' Only the server elements are deleted. The list itself is left as it is.
                oServer.DeleteElement()
            Next
        Catch ex As Exception
            RaiseError(ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Elements with an empty GUID are never stored. An element whose ID is already present
    ''' replaces the old entry, which avoids the exception Hashtable.Add throws on a duplicate key.
    ''' </summary>
    Public Function AddQuickLookupElement(ByRef oElement As uiElement)
        If Not oElement.ID.Equals(Guid.Empty) Then
            If mhtElementQuickLookup.Contains(oElement.ID.ToString) Then
                mhtElementQuickLookup.Remove(oElement.ID.ToString)
            End If
            mhtElementQuickLookup.Add(oElement.ID.ToString, oElement)
        End If
    End Function

    ''' <summary>
    ''' Does nothing when the ID is empty or was never added.
    ''' </summary>
    Public Function RemoveQuickLookupElement(ByRef oElement As uiElement)
        If Not oElement.ID.Equals(Guid.Empty) Then
            If mhtElementQuickLookup.Contains(oElement.ID.ToString) Then
                mhtElementQuickLookup.Remove(oElement.ID.ToString)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for any ID that was not registered through AddQuickLookupElement.
    ''' </summary>
    Public Function FindElementFromId(ByRef guidID As Guid) As uiElement
        Dim sID As String = guidID.ToString

        If mhtElementQuickLookup.Contains(sID) Then
            Return CType(mhtElementQuickLookup.Item(sID), uiElement)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The manager contributes an empty caption to the log.
    ''' </summary>
    Public Overrides Function LogCaption() As String
        Return ""
	End Function

	Public Overrides sub SelectElement()
	End sub

#Region " Server Management Methods "

#End Region

End Class
