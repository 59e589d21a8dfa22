Imports gfInterface.gfComInterface

''' <summary>
''' The settings page of the tool properties dialog, shown in its browser control. For each tool
''' of the dialog's parameters the page holds the tool's default group (one field per ordinary
''' parameter), a group per parameter that names a client handler ("client-WHEN") and each
''' other group the parameters name, which the engine's plug-in writes. Values live in each
''' tool's settings buffer: a post of the page hands every group to its tool
''' (ProcessSettingsMessage), whose handler stores the values and answers the group anew, and
''' UpdateSettingsFromBuffer at last stores them in the parameters.
''' </summary>
Public Class ClientSettingsHandler

    Private WithEvents moIEEvents As IEEvents2
    Private moBrowser As AxSHDocVw.AxWebBrowser
    Private malParameters As ArrayList

    Private moPage As New System.Text.StringBuilder
    Private malTools As New ArrayList
    ' Each group of the page as {tool, tool id, group id}, in page order.
    Private malGroups As New ArrayList
    ' HandlerGroup -> tool, in any case (the plug-in names "client-when", its handler writes
    ' "client-WHEN"). For client groups the tool id is a parameter index of the tool, so two
    ' tools with a client group at the same index would share a key.
    Private mhtGroupTools As New Hashtable(StringComparer.OrdinalIgnoreCase)
    ' Tool -> its settings buffer, as its default group last saw it.
    Private mhtBuffers As New Hashtable
    Private mbValid As Boolean = True
    Private mbSettingText As Boolean = False

    Public Sub New(ByRef oBrowser As AxSHDocVw.AxWebBrowser, ByRef oForm As frmToolProperties, ByRef alParameters As ArrayList)
        moBrowser = oBrowser
        malParameters = alParameters
        moIEEvents = New IEEvents2(oBrowser)
        moIEEvents.fm = oForm
        ' The page lives in about:blank and is written in place.
        moBrowser.Navigate("about:blank")
    End Sub

    Public ReadOnly Property Browser() As AxSHDocVw.AxWebBrowser
        Get
            Return moBrowser
        End Get
    End Property

    ''' <summary>
    ''' Makes each tool's settings buffer and writes the page for the current parameters.
    ''' </summary>
    Public Sub DrawPage()
        malTools.Clear()
        malGroups.Clear()
        mhtGroupTools.Clear()
        mhtBuffers.Clear()
        For Each oParam As uiParameterHandler In malParameters
            Dim oTool As uiTool = oParam.Parent
            If Not malTools.Contains(oTool) Then
                malTools.Add(oTool)
                oTool.CreateSettingsBuffer()
                AddGroups(oTool, CStr(malTools.Count - 1))
            End If
        Next
        WritePage(Nothing)
    End Sub

    Private Sub AddGroups(ByVal oTool As uiTool, ByVal sToolId As String)
        Dim alToolParameters As New ArrayList
        Dim alEngineGroups As New ArrayList
        oTool.AppendSettings(alToolParameters)
        AddGroup(oTool, sToolId, "")
        For i As Integer = 0 To alToolParameters.Count - 1
            Dim sGroupId As String = "" & CType(alToolParameters(i), uiParameterHandler).SettingsHandlerGroup
            If sGroupId.StartsWith("client-") Then
                AddGroup(oTool, CStr(i), sGroupId)
            ElseIf sGroupId <> "" AndAlso Not alEngineGroups.Contains(sGroupId) Then
                alEngineGroups.Add(sGroupId)
                AddGroup(oTool, sToolId, sGroupId)
            End If
        Next
    End Sub

    Private Sub AddGroup(ByVal oTool As uiTool, ByVal sToolId As String, ByVal sGroupId As String)
        malGroups.Add(New Object() {oTool, sToolId, sGroupId})
        mhtGroupTools(New SettingsGroupMessage(sToolId, sGroupId, "", Nothing, "").HandlerGroup) = oTool
    End Sub

    ''' <summary>
    ''' Writes every group into one form and shows it. A group with a message in htPosted is
    ''' handled with it (and counts for the page's validity); the others are written afresh from
    ''' their buffers.
    ''' </summary>
    Private Sub WritePage(ByVal htPosted As Hashtable)
        Dim oLastTool As uiTool = Nothing
        Dim htMessages As New Hashtable(StringComparer.OrdinalIgnoreCase)
        If Not htPosted Is Nothing Then
            For Each oEntry As DictionaryEntry In htPosted
                htMessages(oEntry.Key) = oEntry.Value
            Next
        End If
        mbValid = True
        moPage.Length = 0
        moPage.Append("<html><body><form action=""submit"" method=""post"">")
        For Each aGroup As Object() In malGroups
            Dim oTool As uiTool = CType(aGroup(0), uiTool)
            Dim sToolId As String = CStr(aGroup(1))
            Dim sGroupId As String = CStr(aGroup(2))
            If Not oTool Is oLastTool Then
                moPage.Append("<h4>").Append(System.Net.WebUtility.HtmlEncode(oTool.TypeName & " " & oTool.Label)).Append("</h4>")
                oLastTool = oTool
            End If
            Dim oMessage As SettingsGroupMessage = CType(htMessages(New SettingsGroupMessage(sToolId, sGroupId, "", Nothing, "").HandlerGroup), SettingsGroupMessage)
            If oMessage Is Nothing Then
                oTool.WriteGroupHandler(sToolId, sGroupId, Me)
            Else
                Dim bValid As Boolean
                WriteGroupStart(sToolId, sGroupId)
                Append(oTool.ProcessSettingsMessage(oMessage, Me, bValid))
                WriteGroupEnd()
                mbValid = mbValid And bValid
            End If
        Next
        moPage.Append("</form></body></html>")

        Dim oDocument As mshtml.HTMLDocument = CType(moBrowser.Document, mshtml.HTMLDocument)
        oDocument.open()
        oDocument.write(moPage.ToString())
        oDocument.close()
    End Sub

    Public Sub WriteGroupStart(ByVal sToolId As String, ByVal sGroupId As String)
        moPage.Append("<table>")
    End Sub

    Public Sub Append(ByVal sHTML As String)
        moPage.Append(sHTML)
    End Sub

    Public Sub WriteGroupEnd()
        moPage.Append("</table>")
    End Sub

    ''' <summary>
    ''' Posts the page; every group goes to its tool (FormSubmit). True when all are valid.
    ''' </summary>
    Public Function SubmitPage() As Boolean
        Dim oDocument As mshtml.HTMLDocument = CType(moBrowser.Document, mshtml.HTMLDocument)
        If oDocument.forms.Length > 0 Then oDocument.forms(0).submit()
        Return mbValid
    End Function

    Private Sub moIEEvents_FormSubmit(ByRef htAllSubmission As Hashtable) Handles moIEEvents.FormSubmit
        WritePage(htAllSubmission)
    End Sub

    ''' <summary>
    ''' One control changed: its group takes the change and is written anew.
    ''' </summary>
    Private Sub moIEEvents_FormFeedBack(ByRef oMessage As SettingsGroupMessage) Handles moIEEvents.FormFeedBack
        If oMessage Is Nothing Then Return
        Dim htChange As New Hashtable
        htChange.Add(oMessage.HandlerGroup, oMessage)
        WritePage(htChange)
        ui.DirtySettings()
    End Sub

    ''' <summary>
    ''' Before the value list opens for a parameter, its hidden text box (the button's Tag) takes
    ''' the value as the page holds it, with the caret at the end. The page is posted first, so
    ''' its edits are in the buffers and stay when it is written anew.
    ''' </summary>
    Public Sub ValueButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim txt As TextBox = CType(CType(sender, Control).Tag, TextBox)
        Dim oParam As uiParameterHandler = CType(txt.Tag, uiParameterHandler)
        SubmitPage()
        Dim oBuffer() As Object = CType(mhtBuffers(oParam.Parent), Object())
        mbSettingText = True
        txt.Text = "" & oBuffer(oParam.BufferIndex)
        mbSettingText = False
        txt.SelectionStart = txt.Text.Length
    End Sub

    ''' <summary>
    ''' A name inserted by the value list goes into the page as a change of the parameter's
    ''' field in its tool's default group.
    ''' </summary>
    Public Sub ValueText_Changed(ByVal sender As Object, ByVal e As EventArgs)
        If mbSettingText Then Return
        Dim oParam As uiParameterHandler = CType(CType(sender, Control).Tag, uiParameterHandler)
        Dim sToolId As String = CStr(malTools.IndexOf(oParam.Parent))
        moIEEvents_FormFeedBack(New SettingsGroupMessage(sToolId, "", oParam.Name, CType(sender, Control).Text, "change"))
    End Sub

    ''' <summary>
    ''' The default group: a row per parameter that names no settings group, with its label,
    ''' its field (a list when it has drop-down values), its units and description. A posted
    ''' value goes into the buffer when it passes the parameter's check; otherwise the field
    ''' keeps it with the INVALID marker and the buffer its last good value.
    ''' </summary>
    Public Function GetSettingsGroupHTML_Default(ByRef oMessage As SettingsGroupMessage, ByRef oBuffer() As Object, ByRef bValid As Boolean) As String
        Dim oTool As uiTool = CType(mhtGroupTools(oMessage.HandlerGroup), uiTool)
        Dim alToolParameters As New ArrayList
        Dim htPosted As New Hashtable
        Dim sh As New SettingsHander(oMessage.ToolId, oMessage.GroupId)
        oTool.AppendSettings(alToolParameters)
        mhtBuffers(oTool) = oBuffer
        bValid = True
        For Each oControl As SettingsControlMessage In oMessage.malMessages
            htPosted(oControl.ControlId) = oControl.Value
        Next

        For Each oParam As uiParameterHandler In alToolParameters
            If ("" & oParam.SettingsHandlerGroup) <> "" Then Continue For
            Dim oValue As Object = oBuffer(oParam.BufferIndex)
            If htPosted.ContainsKey(oParam.Name) Then oValue = htPosted(oParam.Name)
            Dim oChecked As Object = oValue
            Dim sError As String = ""
            Dim bParamValid As Boolean = oParam.IsValid(oChecked, sError)
            If bParamValid Then oBuffer(oParam.BufferIndex) = oValue
            bValid = bValid And bParamValid

            sh.writeRowStart()
            sh.writeCellStart()
            sh.writeText(oParam.Label)
            sh.writeCellEnd()
            sh.writeCellStart()
            If oParam.DropDown Is Nothing Then
                sh.writeTextbox(oParam.Name, "" & oValue, IIf(oParam.Width > 0, oParam.Width, 40), oParam.Rows)
            Else
                sh.WriteComboStart(oParam.Name, False, oParam.DropDown, "" & oValue)
            End If
            If oParam.Units <> "" Then sh.writeText(" " & oParam.Units)
            If Not bParamValid Then sh.writeInvalid(sError)
            If oParam.Description <> "" Then sh.writeText(" (" & oParam.Description & ")")
            sh.writeCellEnd()
            sh.writeRowEnd()
        Next
        Return sh.HandlerHTML
    End Function

    ''' <summary>
    ''' One "name=value" pair of a posted page (url-encoded), or a page title "%name=value" that
    ''' reports a change; Nothing when the name is not one of the page's settings fields
    ''' (SettingsHander.FieldName).
    ''' </summary>
    Public Shared Function DecodeFormSubmitLine(ByVal sLine As String) As SettingsGroupMessage
        Dim sRequest As String = "submit"
        If sLine.StartsWith("%") Then
            sRequest = "change"
            sLine = sLine.Substring(1)
        End If
        Dim i As Integer = sLine.IndexOf("=")
        If i < 0 Then Return Nothing
        Dim aName() As String = System.Net.WebUtility.UrlDecode(sLine.Substring(0, i)).Split("|"c)
        If aName.Length <> 4 OrElse aName(3) <> SettingsHander.FieldMarker Then Return Nothing
        Return New SettingsGroupMessage(aName(1), aName(2), aName(0), System.Net.WebUtility.UrlDecode(sLine.Substring(i + 1)), sRequest)
    End Function

End Class
