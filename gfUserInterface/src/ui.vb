''' <summary>
''' Access to ui functions & species special programming for listing/add/remove individual
''' tasks and trigger which ae parameterised by Norrofen.
''' </summary>
Public Class ui

#Region " Servers and Event Handlers - Static "
	Public Enum eTemplateMode
		free
		template
		template_editor
	End Enum
	Public Shared ToolboxIconWidth As Integer = 48
	Public Shared ToolboxIconHeight As Integer = 48
	Public Shared server_margin As Integer = 20
	Public Shared taskTitleBarHeight As Integer = 16
	Public Shared trigger_text_color As Color = Color.Olive
	Public Shared action_text_color As Color = Color.Black
	Public Shared selected_text_color As Color = Color.RoyalBlue
	Public Shared hovered_text_color As Color = Color.Purple
	Public Shared unselected_text_color As Color = Color.Green
	Public Shared task_bar_color As Color = SystemColors.ActiveCaption
	''' <summary>
	''' The gradient end colours are derived once from the start colours and do not follow later
	''' changes to them.
	''' </summary>
	Public Shared task_bar_color_end As Color = ControlPaint.Light(task_bar_color)
	Public Shared task_box_color As Color = ControlPaint.Light(SystemColors.Window)
	Public Shared task_box_frame_color As Color = SystemColors.ActiveBorder
	Public Shared task_box_brush As Brush = New SolidBrush(task_box_color)

	Public Shared server_bar_color As Color = SystemColors.ActiveCaption
	Public Shared server_bar_color_end As Color = ControlPaint.Light(server_bar_color)
	Public Shared server_box_color As Color = Color.LightYellow
	Public Shared server_box_frame_color As Color = SystemColors.ActiveBorder
	Public Shared server_box_brush As Brush = New SolidBrush(server_box_color)

	Public Shared server_task_margin As Integer = 5


	''' <summary>
	''' Size is worked out once, when the class is first used: 16 - 2 = 14 pixels. Changing
	''' taskTitleBarHeight later does not resize this font.
	''' </summary>
	Public Shared caption_font As New Font("Microsoft Sans Serif", taskTitleBarHeight - 2, FontStyle.Bold, GraphicsUnit.Pixel)

	Public Shared default_icon_font As New Font("Microsoft Sans Serif", 7, FontStyle.Regular)
	Public Shared exception_handler_colour As Color = Color.Red
	Public Shared html_settings As Boolean = True

	Private Shared moServerManager As uiServerConnectionManager
	Public Shared ReadOnly Property ServerManager() As uiServerConnectionManager
		Get
			Return moServerManager
		End Get
	End Property

	Public Shared Sub CreateServerManager(ByRef dckPanel As WeifenLuo.WinFormsUI.DockPanel)
		moServerManager = New uiServerConnectionManager(dckPanel)
	End Sub

	Private Shared moCurrentTheme As gfThemes.gfTheme
	Public Shared ReadOnly Property CurrentTheme() As gfThemes.gfTheme
		Get
			' Blue monday is the theme until setTheme picks another.
			If moCurrentTheme Is Nothing Then
				moCurrentTheme = New gfThemes.theme_blue_monday
			End If
			Return moCurrentTheme
		End Get
	End Property

	Public Shared Sub setTheme(ByVal sTheme As String)
		' Names are matched case-insensitively. An unknown name leaves the current theme
		' unchanged.
		Select Case sTheme.ToLower
			Case "blue monday"
				moCurrentTheme = New gfThemes.theme_blue_monday
			Case "ruby tuesday"
				moCurrentTheme = New gfThemes.theme_ruby_tuesday
		End Select
	End Sub

#End Region

#Region " Initialisation "
	Public Shared IsInitialising As Boolean = True
	Public Shared ReadOnly Property Version() As String
		Get
			Return gfInterface.Utils.Version()
		End Get
	End Property
#End Region

#Region " Display and Logs "
	''' <summary>
	''' A reference to the main form (so you can manipulate the ui)
	''' </summary>
	Public Shared mainForm As frmMain
	Public Shared pluginManager As uiPlugInManager


	''' <summary>
	''' A reference to the tool properties form (so you can manipulate it)
	''' </summary>
	Private Shared mfrmToolProperties As frmToolProperties
	Private Shared mfrmServerProperties As frmServerProperties


#End Region

#Region " Cursors "
	Private Shared moStringFormatCentre As StringFormat
	Public Shared ReadOnly Property stringFormatCentre() As StringFormat
		Get
			If moStringFormatCentre Is Nothing Then
				moStringFormatCentre = New StringFormat
				moStringFormatCentre.Alignment = StringAlignment.Center
				moStringFormatCentre.LineAlignment = StringAlignment.Center
			End If
			Return moStringFormatCentre
		End Get
	End Property

#End Region

#Region " Local Machine Name "
	Private Shared msLocalMachineName As String
	Public Shared ReadOnly Property LocalMachineName() As String
		Get
			If msLocalMachineName Is Nothing Then
				' Assigning to the property name sets the value the Get returns.
				LocalMachineName = System.Net.Dns.GetHostName.ToLower
			End If
		End Get
	End Property
#End Region

#Region " Settings "
	Private Shared Function getSettingsRegKey() As Microsoft.Win32.RegistryKey
		Return gfInterface.RegistryUtils.GetVersionIndependentUserAppDataRegistryKey("settings")
	End Function

	Public Shared iconWidth As Integer
	Public Shared iconHeight As Integer
	Public Shared elementWidth As Integer
	Public Shared elementHeight As Integer
	Public Shared elementSpacingX As Integer
	Public Shared elementSpacingY As Integer
	Public Shared taskSpacingY As Integer
	Public Shared tagWidth As Integer
	Public Shared drawFont As Font
	Public Shared drawFontBold As Font
	Public Shared draw_eventhandlers As Boolean
	Public Shared display_toolbox As Boolean
	Public Shared display_log_window As Boolean
	Public Shared arrange_servers_across As Boolean = True
	Public Shared Sub LoadSettings()
		Dim oRegKey As Microsoft.Win32.RegistryKey
		Dim iSize As Integer
		' Missing values fall back to the defaults given here. If the key can't be opened or a
		' value won't convert, the exception is swallowed and every field from that point on keeps
		' its previous value. On a first call that leaves drawFont and drawFontBold as Nothing.
		Try
			oRegKey = getSettingsRegKey()
			iconWidth = CInt(oRegKey.GetValue("iconWidth", 48))
			iconHeight = CInt(oRegKey.GetValue("iconHeight", 48))
			elementWidth = CInt(oRegKey.GetValue("elementWidth", 80))
			elementHeight = CInt(oRegKey.GetValue("elementHeight", 50))
			elementSpacingX = CInt(oRegKey.GetValue("elementSpacingX", 150))
			elementSpacingY = CInt(oRegKey.GetValue("elementSpacingY", 30))
			taskSpacingY = CInt(oRegKey.GetValue("taskSpacingY", 20))
			tagWidth = CInt(oRegKey.GetValue("tagWidth", 20))
			Dim sFont As String = CStr(oRegKey.GetValue("FontFace", "Microsoft Sans Serif"))
			iSize = CInt(oRegKey.GetValue("FontSize", 7))
			drawFont = New Font(sFont, iSize)
			drawFontBold = New Font(drawFont, FontStyle.Bold)
			display_log_window = CBool(oRegKey.GetValue("display_log_window", True))
			draw_eventhandlers = CBool(oRegKey.GetValue("draw_eventhandlers", False))
			display_toolbox = CBool(oRegKey.GetValue("display_toolbox", True))
			setTheme(CStr(oRegKey.GetValue("Theme", "blue monday")))
		Catch ex As Exception
		Finally
			If oRegKey IsNot Nothing Then
				oRegKey.Close()
			End If
		End Try
	End Sub

	Public Shared Sub SaveSettings()
		Dim oRegKey As Microsoft.Win32.RegistryKey
		Try
			oRegKey = getSettingsRegKey()
			oRegKey.SetValue("iconWidth", iconWidth)
			oRegKey.SetValue("iconHeight", iconHeight)
			oRegKey.SetValue("elementWidth", elementWidth)
			oRegKey.SetValue("elementHeight", elementHeight)
			oRegKey.SetValue("elementSpacingX", elementSpacingX)
			oRegKey.SetValue("elementSpacingY", elementSpacingY)
			oRegKey.SetValue("taskSpacingY", taskSpacingY)
			oRegKey.SetValue("tagWidth", tagWidth)
			oRegKey.SetValue("taskTitleBarHeight", taskTitleBarHeight)
			oRegKey.SetValue("draw_eventhandlers", draw_eventhandlers)
			oRegKey.SetValue("display_log_window", display_log_window)
			oRegKey.SetValue("display_toolbox", display_toolbox)
			oRegKey.SetValue("FontFace", drawFont.Name)
			' Font size is stored as a Single but LoadSettings reads it back with CInt, so a size
			' of 8.25 comes back as 8.
			oRegKey.SetValue("FontSize", drawFont.Size)
			oRegKey.SetValue("TriggerTextColor", trigger_text_color.Name)
			oRegKey.SetValue("arrange_servers_across", arrange_servers_across)
			' "theme_ruby_tuesday" is stored as "ruby tuesday", the name setTheme takes.
			oRegKey.SetValue("Theme", CurrentTheme.GetType.Name.Substring(6).Replace("_", " "))
		Catch ex As Exception
		Finally
			If oRegKey IsNot Nothing Then
				oRegKey.Close()
			End If
		End Try
	End Sub

#End Region

#Region " Base paths "
	''' <summary>
	''' Return the path where this application is running from (and where the library resides)
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function ApplicationPath() As String
		Return IO.Path.GetFullPath(IO.Path.GetDirectoryName(Application.ExecutablePath))
	End Function

	''' <summary>
	''' Return the directory which will contain the library of tools and servers.
	''' </summary>
	Public Shared Function GetLibraryDirectory() As String
		Dim sPath As String
		sPath = ApplicationPath() & "\library"
		If Not IO.Directory.Exists(sPath) Then
			IO.Directory.CreateDirectory(sPath)
		End If
		Return sPath
	End Function

	''' <summary>
	''' Store the location most recently used for saving elements
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Property SaveElementDirectory() As String
		Get
			Dim oRegKey As Microsoft.Win32.RegistryKey
			Dim sResult As String

			Try
				oRegKey = getSettingsRegKey()
				sResult = CStr(oRegKey.GetValue("save_element_dir"))
				' A missing or empty entry falls back to the library folder, which is created if
				' needed. If the registry read throws, the Get returns Nothing.
				If sResult Is Nothing OrElse sResult.Length = 0 Then
					sResult = GetLibraryDirectory()
				End If
				Return sResult
			Catch ex As Exception
			Finally
				If oRegKey IsNot Nothing Then
					oRegKey.Close()
				End If
			End Try
		End Get
		Set(ByVal Value As String)
			Dim oRegKey As Microsoft.Win32.RegistryKey
			Try
				oRegKey = getSettingsRegKey()
				oRegKey.SetValue("save_element_dir", Value)
			Catch ex As Exception
			Finally
				If oRegKey IsNot Nothing Then
					oRegKey.Close()
				End If
			End Try
		End Set
	End Property

#End Region

#Region " Error handling "
	Public Const helpdesk_email As String = "helpdesk@vendor.example"

	Public Shared Sub PresentError(ByVal oEx As Exception, Optional ByVal sMessage As String = "", Optional ByVal sHint As String = "")
		Dim sStack As String = Utils_Errors.FormatError(oEx)
		Try
			If sMessage = "" Then
				sMessage = "The following error was detected:" & vbNewLine & oEx.Message
			End If
			ExtendedErrorHandler.ShowError("NORROFEN Detected an Error", sMessage, sHint, oEx, mainForm, helpdesk_email)
		Catch ex As Exception
			MsgBox("The following error occured:" & vbNewLine & Utils_Errors.FormatError(oEx))
		End Try
	End Sub

	Public Shared Sub PresentMessage(ByRef oLog As Windows.Forms.ListBox, ByVal iLogItem As Integer)
		Try
			ExtendedErrorHandler.ShowLogMessage("NORROFEN Message Log", oLog, iLogItem, mainForm, helpdesk_email)
		Catch ex As Exception
			MsgBox("Could not display log entry:" & vbNewLine & Utils_Errors.FormatError(ex))
		End Try
	End Sub
#End Region

#Region " Selection Status "
	Public Enum uiSelectionMode
		none
		hovering
		selected
	End Enum

	Public Shared Function GetSelectedMode(ByVal oTest As uiElement, ByVal oSelected As uiElement, ByVal oHovered As uiElement) As uiSelectionMode
		' Nothing converts to the enum's first member, so this returns none. Selection is checked
		' before hover, so a selected element never reports hovering. A task or server also counts
		' as selected or hovered when one of its children is.
		Dim oResult As uiSelectionMode = Nothing
		If oSelected IsNot Nothing Then
			If oSelected Is oTest Then Return uiSelectionMode.selected
			If TypeOf oTest Is uiTask AndAlso oSelected.ParentTask Is oTest Then Return uiSelectionMode.selected
			If TypeOf oTest Is uiServer AndAlso oSelected.ParentServer Is oTest Then Return uiSelectionMode.selected
		End If
		If oHovered IsNot Nothing Then
			If oHovered Is oTest Then Return uiSelectionMode.hovering
			If TypeOf oTest Is uiTask AndAlso oHovered.ParentTask Is oTest Then Return uiSelectionMode.hovering
			If TypeOf oTest Is uiServer AndAlso oHovered.ParentServer Is oTest Then Return uiSelectionMode.hovering
		End If
		Return oResult
	End Function
#End Region

#Region " Background Process Control "
	Public Shared Function IsEngineRunning() As Boolean
		Dim bResult As Boolean = False
		Dim oProcess As Process
		uiMessenger.WaitCursor()
		For Each oProcess In Process.GetProcesses
			' The engine's process is NorrofenEngine; under Mono it is mono, with NorrofenEngine.exe
			' on its command line.
			If oProcess.ProcessName.ToLower Like "norrofenengine" OrElse (oProcess.ProcessName.ToLower Like "mono*" AndAlso IO.File.ReadAllText("/proc/" & oProcess.Id & "/cmdline").ToLower.Contains("norrofenengine.exe")) Then
				bResult = True
				Exit For
			End If
		Next
		uiMessenger.CancelWaitCursor()
		Return bResult
	End Function

	Public Shared Function StartEngine() As Boolean
		Dim bResult As Boolean = False
		Dim oProcess As Process
		Dim oStartInfo As ProcessStartInfo
		Try
			Dim sProcess As String = IO.Path.Combine(ApplicationPath(), "NorrofenEngine.exe")
			If IO.File.Exists(sProcess) Then
				oStartInfo = New ProcessStartInfo
				oStartInfo.FileName = sProcess
				oStartInfo.Arguments = Nothing
				oStartInfo.WorkingDirectory = ApplicationPath()
				' True means only that Process.Start did not throw. It is not checked whether the
				' engine stays up, or whether another copy was already running. A missing exe or a
				' failed start returns False.
				oProcess = Process.Start(oStartInfo)
				bResult = True
			End If
		Catch ex As Exception
		End Try
		Return bResult
	End Function
#End Region

#Region " Helper Methods "
	Public Shared Function SetThreadName(ByVal sName As String)
		Try
			' A thread's name can be set only once, and a second assignment throws. An unnamed
			' thread has Nothing, which VB treats as equal to "".
			If System.Threading.Thread.CurrentThread.Name = "" Then
				System.Threading.Thread.CurrentThread.Name = sName
			End If
		Catch ex As Exception
			'Mama Mia!  Threading exception!
		End Try
	End Function

	Public Shared Sub InitLogingLevelCombo(ByRef cboLoggingLevel As ComboBox, ByVal eDefault As gfInterface.egfMessageCodes)
		Dim oLevels() As String
		Dim iListItem As Integer
		Dim sDefault As String
		oLevels = [Enum].GetNames(GetType(gfInterface.egfMessageCodes))
		sDefault = gfInterface.Utils.GetEnumName(eDefault)
		cboLoggingLevel.Items.Clear()
		For Each sLevel As String In oLevels
			iListItem = cboLoggingLevel.Items.Add(sLevel)
			If sDefault = sLevel Then
				cboLoggingLevel.SelectedIndex = iListItem
			End If
		Next
	End Sub
#End Region

#Region " Tooltips "
	Public Shared Sub SetToolTip(ByVal oControl As Control, ByVal sCaption As String)
		mainForm.ttMain.SetToolTip(oControl, sCaption)
	End Sub
#End Region

	Public Shared Sub ShowProperties(ByRef oElement As uiElement)
		Try
			mainForm.Cursor = Cursors.WaitCursor
			If TypeOf (oElement) Is uiServer Then
				'Display the server form
				If mfrmServerProperties Is Nothing Then
					mfrmServerProperties = New frmServerProperties
					mfrmServerProperties.Owner = mainForm
				End If
				mfrmServerProperties.Cursor = Cursors.WaitCursor
				mfrmServerProperties.DisplayElement(oElement)
			Else
				If TypeOf (oElement) Is uiTool Then
					If Not CType(oElement, uiTool).IsEditable Then
						MsgBox("This tool cannot be edited because is missing from the server.  Please check the server installation and reconnect.")
						' The Finally block still restores the main form's cursor on this early
						' return.
						Return
					End If
				End If
				If mfrmToolProperties Is Nothing Then
					mfrmToolProperties = New frmToolProperties
					mfrmToolProperties.Owner = mainForm
				End If
				mfrmToolProperties.Cursor = Cursors.WaitCursor
				mfrmToolProperties.DisplayElement(oElement)
			End If
		Catch ex As Exception
			PresentError(ex)
		Finally
			mainForm.Cursor = Cursors.Default
		End Try
	End Sub

	Public Shared Sub DirtySettings()
		If Not mfrmToolProperties Is Nothing Then
			mfrmToolProperties.MakeDirty()
		End If
	End Sub


	Public Shared Function isToolSettingsVisible() As Boolean
		If mfrmToolProperties Is Nothing Then Return False
		Return mfrmToolProperties.Visible
	End Function

	''' <summary>
	''' Display the eerror log - if bTemp then the setting is remembered for the session - otherwise for the user in future sessions
	''' </summary>
	''' <param name="bTempoary"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared mfrmLogDoc As frmDocLog
	Public Shared Function ShowLog(ByVal bShow As Boolean, Optional ByVal bTempoary As Boolean = True) As Boolean
		If mfrmLogDoc Is Nothing Then
			mfrmLogDoc = New frmDocLog
			' On first creation the log window is docked as bottom auto-hide before the requested
			' state is applied below.
			mfrmLogDoc.Show(mainForm.dckPanel, WeifenLuo.WinFormsUI.DockState.DockBottomAutoHide)
		End If
		With mfrmLogDoc
			If bShow Then
				.Show(mainForm.dckPanel)
			Else
				.Hide()
			End If
			mfrmLogDoc.DockState = IIf(bShow, WeifenLuo.WinFormsUI.DockState.DockBottom, WeifenLuo.WinFormsUI.DockState.DockBottomAutoHide)
		End With
		' With the default bTempoary = True the choice lasts only for this session. Only False
		' changes display_log_window, which SaveSettings then writes to the registry.
		If Not bTempoary Then
			display_log_window = bShow
		End If
		mainForm.mnuViewLogWindow.Checked = bShow
		mainForm.updateToolbarFromMenu()
		Return bShow
	End Function

	Public Shared Sub LogMessage(ByVal oElementGUID As Guid, ByVal sText As String, ByVal eMessageCode As gfInterface.egfMessageCodes)
		' Messages logged before the log window exists are dropped. Newest entries go to the top
		' of the list.
		If Not mfrmLogDoc Is Nothing Then
			Dim oElement As uiElement = ui.ServerManager.FindElementFromId(oElementGUID)
			mfrmLogDoc.lstInfo.Items.Insert(0, New LogItem(sText, eMessageCode, oElement))
		End If
	End Sub

	Public Shared ReadOnly Property ToolIcon_Missing() As Image
		Get
			If moMissingImage Is Nothing Then
				Try
					' If loading fails the image stays Nothing and the load is tried again on the
					' next call.
					Dim oManager As New System.Resources.ResourceManager("gfUserInterface.gfUserInterface", System.Reflection.Assembly.GetExecutingAssembly())
					moMissingImage = CType(oManager.GetObject("missing"), Image)
				Catch ex As Exception
				End Try
			End If
			Return moMissingImage
		End Get
	End Property
	Private Shared moMissingImage As Image

	Public Shared ReadOnly Property ToolIcon_NoIcon() As Image
		Get
			If moNoIconImage Is Nothing Then
				Try
					Dim oManager As New System.Resources.ResourceManager("gfUserInterface.gfUserInterface", System.Reflection.Assembly.GetExecutingAssembly())
					moNoIconImage = CType(oManager.GetObject("no_icon"), Image)
				Catch ex As Exception
				End Try
			End If
			Return moNoIconImage
		End Get
	End Property
	Private Shared moNoIconImage As Image

#Region " Allow elements to be saved so they accumulate in the library "

	''' <summary>
	''' Helper method to save the active element to a preset file 
	''' in order to accumulate library of elements.
	''' </summary>
	''' <param name="oElement">uiElement to save</param>
	''' <remarks></remarks>
	Public Shared Function SaveElement(ByVal oElement As uiElement)
		Dim oDialog As New SaveFileDialog
		Dim sSaveAs As String
		Dim sFilename As String = oElement.SaveName
		Dim oFile As IO.StreamWriter
		Dim sXML As String
		oDialog.InitialDirectory = SaveElementDirectory
		' The saved name is cut down to a plain file name. For example "srv:\dir\name.v1" becomes
		' "srv-dir-namev1", and the dialog then adds ".xml".
		sSaveAs = sFilename.Replace(":", "").Replace("\", "-").Replace(".", "")
		oDialog.FileName = sSaveAs & ".xml"
		oDialog.Filter = "task files (*.xml)|*.xml"
		oDialog.DefaultExt = "xml"
		oDialog.OverwritePrompt = True
		oDialog.Title = "Save " & oElement.TypeName
		oDialog.ValidateNames = True
		If oDialog.ShowDialog = DialogResult.OK Then
			sSaveAs = oDialog.FileName

			If IO.File.Exists(sSaveAs) Then
				IO.File.Delete(sSaveAs)
			End If
			oFile = IO.File.CreateText(sSaveAs)
			sXML = oElement.getXML
			oFile.Write(sXML)
			oFile.Close()
			'Remember this directory for when we save another element
			SaveElementDirectory = IO.Path.GetDirectoryName(sSaveAs)
		End If
	End Function

#End Region

	Public Shared Sub ShowSettings()
		' This always shows the log for this session only and does not change the stored setting.
		ShowLog(True)
		mainForm.mnuViewToolbox.Checked = display_toolbox
		mainForm.mnuViewToolbox.Checked = display_toolbox


	End Sub

	Public Shared Function getCurrentlySelectedServer() As String
		If mainForm IsNot Nothing AndAlso mainForm.dckPanel.ActiveDocument IsNot Nothing Then
			' Returns the caption of the active docked document. Returns Nothing when there is no
			' main form or no active document.
			Return mainForm.dckPanel.ActiveDocument.Text
		Else
			Return Nothing
		End If

	End Function
End Class

Public NotInheritable Class uiAction
	Inherits uiTool

#Region " Context menu handlers "
	Public Shared Function GetTask(ByRef oParentEventHandler As uiEventHandler) As gfUserInterface.uiTask
		' Returns Nothing when there is no parent event handler.
		If oParentEventHandler Is Nothing Then Return Nothing
		Return oParentEventHandler.ParentTask
	End Function

	Public Sub New(ByRef oParentEventHandler As uiEventHandler, ByRef oPlugIn As uiPlugInClass, ByVal sLabel As String, ByVal sComment As String)
		MyBase.New(GetTask(oParentEventHandler), oParentEventHandler, oPlugIn, sLabel, sComment, "")
		action_new_shared(oParentEventHandler, Nothing)
	End Sub

	Public Sub New(ByRef oParentEventHandler As uiEventHandler, ByRef oNode As System.Xml.XmlNode)
		MyBase.New(GetTask(oParentEventHandler), oParentEventHandler, oNode)
		action_new_shared(oParentEventHandler, oNode)
	End Sub

	Private Sub action_new_shared(ByRef oParentEventHandler As uiEventHandler, ByRef oNode As System.Xml.XmlNode)
		Call InitParametersAndEvents(oNode)
	End Sub

	Public Overrides Function CreateContextMenu(ByRef oMenu As gfUserInterface.uiContextMenu) As Boolean
		Dim oMain As MenuItem

		' Commands that act on the existing action are disabled while it is being dropped. Cut,
		' Copy, Save and Properties also need an editable tool. Replace and the insert commands
		' are always offered.
		oMain = oMenu.AddMenuItem("Action", True)
		oMenu.AddMenuItem(oMain, eUiMenuCommand.Replace, True)
		oMenu.AddMenuItem(oMain, eUiMenuCommand.Remove, Not oMenu.IsBeingDropped)
		oMenu.AddMenuItem(oMain, eUiMenuCommand.Cut, Not oMenu.IsBeingDropped And IsEditable)
		oMenu.AddMenuItem(oMain, eUiMenuCommand.Copy, Not oMenu.IsBeingDropped And IsEditable)
		oMenu.AddMenuItem(oMain, eUiMenuCommand.Save, Not oMenu.IsBeingDropped And IsEditable)
		oMain.MenuItems.Add("-")
		oMenu.AddMenuItem(oMain, eUiMenuCommand.Insert_Before, True)
		oMenu.AddMenuItem(oMain, eUiMenuCommand.Insert_After, True)
		oMain.MenuItems.Add("-")
		oMenu.AddMenuItem(oMain, eUiMenuCommand.Properties, Not oMenu.IsBeingDropped And IsEditable)
		oMenu.AddMenuItem("-", True)

		MyBase.CreateContextMenu(oMenu)
		Return True
	End Function
#End Region

	Public Overrides Sub DoCommand(ByRef oMenuItem As gfUserInterface.uiMenuItem)
		' Only top-level insert commands are handled here. Everything else goes to uiTool, and the
		' server is repainted after an insert.
		If oMenuItem.TopLevel And (oMenuItem.Mode = eUiMenuCommand.Insert_After Or oMenuItem.Mode = eUiMenuCommand.Insert_Before) Then
			DoInsert(oMenuItem)
			ParentServer.RepaintElement()
		Else
			MyBase.DoCommand(oMenuItem)
		End If
	End Sub

#Region " Manipulation from context menus or form objects "
	Public Function DoInsert(ByRef oMenuItem As uiMenuItem)
		Dim oPlugIn As uiPlugInClass
		Dim bBefore As Boolean
		Dim oFragment As System.Xml.XmlDocument = Nothing

		oPlugIn = oMenuItem.PlugIn
		bBefore = (oMenuItem.Mode = eUiMenuCommand.Insert_Before)
		' Calling MyBase.DoReplace skips this class's own DoReplace override, so the action is
		' never swapped out here. The base call only confirms the command and fills oFragment,
		' which is then inserted next to this action.
		If MyBase.DoReplace(oMenuItem, oFragment, Me.TypeName, True, False) Then
			If oMenuItem.FromPlugin Then
				ParentEventHandler.InsertAction(Me, oPlugIn, bBefore)
			Else
				ParentEventHandler.InsertAction(Me, oFragment.DocumentElement.FirstChild, bBefore)
			End If
		End If
	End Function

	Public Overrides Function DoRemove(Optional ByVal bConfirmed As Boolean = False) As Boolean
		' The parent event handler removes the action only after the base class has confirmed the
		' removal.
		If MyBase.DoRemove(bConfirmed) Then
			'Use the parent window to do all the work
			Call ParentEventHandler.RemoveAction(Me)
			Return True
		End If
	End Function

	Public Overrides Function DoReplace(ByRef oMenuItem As uiMenuItem, ByRef oFragment As System.Xml.XmlDocument, ByVal sDestinationType As String, ByVal bConfirmed As Boolean, ByRef bShowComments As Boolean) As Boolean
		If MyBase.DoReplace(oMenuItem, oFragment, sDestinationType, bConfirmed, bShowComments) Then
			' A plugin item replaces the action with the plugin. Otherwise the first child of the
			' fragment's root element is used.
			If oMenuItem.FromPlugin Then
				ParentEventHandler.ReplaceAction(Me, oMenuItem.PlugIn)
			Else
				ParentEventHandler.ReplaceAction(Me, oFragment.DocumentElement.FirstChild)
			End If
			Return True
		End If
	End Function

	Public Overrides Function CanDrop(ByVal bAction As Boolean) As Boolean
		' Only actions may be dropped onto an action.
		Return bAction
	End Function
#End Region

End Class
