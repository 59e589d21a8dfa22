''' <summary>
''' Draws, checks and stores the parameters of the tool properties dialog. panParams holds a row
''' per parameter, named by its index i in the list as the dialog's handlers expect:
''' txtParamValue{i}, cmdEditComment{i} and, for a tool, cmdAddValue{i} (the value list). With a
''' settings page the page holds the values and the text box is hidden: it only takes a name
''' from the value list into the page. Without one the text boxes hold the values.
''' </summary>
Public Class PropertyUtils

    Private Const RowHeight As Integer = 26

    Public Shared Sub DrawParameters(ByRef oClientSettings As ClientSettingsHandler, ByRef panParams As Panel, ByRef alParameters As ArrayList, ByVal bIsTask As Boolean, ByRef oToolTip As ToolTip, ByRef lblParameters As Label, ByVal oCommentClick As EventHandler, ByVal oAddValueClick As EventHandler)
        For Each oOld As Control In New ArrayList(panParams.Controls)
            oOld.Dispose()
        Next
        For i As Integer = 0 To alParameters.Count - 1
            Dim oParam As uiParameterHandler = CType(alParameters(i), uiParameterHandler)
            Dim y As Integer = i * RowHeight + 2

            Dim lbl As New Label
            lbl.Text = IIf(bIsTask, oParam.ParentLabel & ": ", "") & oParam.Label
            lbl.SetBounds(4, y + 3, 200, 20)
            oToolTip.SetToolTip(lbl, oParam.Description)

            Dim txt As New TextBox
            txt.Name = "txtParamValue" & i
            txt.Text = "" & oParam.Value
            txt.Tag = oParam
            txt.SetBounds(208, y, 250, 22)
            oToolTip.SetToolTip(txt, oParam.Comment)

            Dim cmdComment As New Button
            cmdComment.Name = "cmdEditComment" & i
            cmdComment.Text = "Comment..."
            cmdComment.SetBounds(IIf(oClientSettings Is Nothing, 462, 208), y, 100, 22)
            AddHandler cmdComment.Click, oCommentClick
            panParams.Controls.AddRange(New Control() {lbl, txt, cmdComment})

            ' The value list offers the values of the tools upstream of one tool; on a settings
            ' page it goes into a field of the default group.
            If Not bIsTask AndAlso (oClientSettings Is Nothing OrElse ("" & oParam.SettingsHandlerGroup) = "") Then
                Dim cmdValue As New Button
                cmdValue.Name = "cmdAddValue" & i
                cmdValue.Text = "Insert Value..."
                cmdValue.Tag = txt
                cmdValue.SetBounds(cmdComment.Right + 4, y, 100, 22)
                If Not oClientSettings Is Nothing Then AddHandler cmdValue.Click, AddressOf oClientSettings.ValueButton_Click
                AddHandler cmdValue.Click, oAddValueClick
                panParams.Controls.Add(cmdValue)
            End If
            If Not oClientSettings Is Nothing Then
                txt.Visible = False
                AddHandler txt.TextChanged, AddressOf oClientSettings.ValueText_Changed
            End If
        Next

        ' The rows above the settings page, three at most before they scroll.
        panParams.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        panParams.AutoScrollMinSize = New Size(0, alParameters.Count * RowHeight + 4)
        If oClientSettings Is Nothing Then
            panParams.SetBounds(lblParameters.Left, lblParameters.Bottom, panParams.Parent.ClientSize.Width - 2 * lblParameters.Left, 360)
        Else
            Dim oBrowser As Control = oClientSettings.Browser
            Dim iBottom As Integer = oBrowser.Bottom
            panParams.SetBounds(oBrowser.Left, lblParameters.Bottom, oBrowser.Width, Math.Min(alParameters.Count, 3) * RowHeight + 8)
            oBrowser.SetBounds(oBrowser.Left, panParams.Bottom + 4, oBrowser.Width, iBottom - panParams.Bottom - 4)
            oClientSettings.DrawPage()
            ' Behind the value list, which opens over them.
            panParams.SendToBack()
            oBrowser.SendToBack()
        End If
        panParams.Visible = alParameters.Count > 0
    End Sub

    ''' <summary>
    ''' With a settings page: posts it, and True when every group is valid. Otherwise each text
    ''' box is checked, with the reason shown by the error provider.
    ''' </summary>
    Public Shared Function ValidateParameters(ByRef oClientSettings As ClientSettingsHandler, ByRef alParameters As ArrayList, ByRef panParams As Panel, ByRef epValidation As ErrorProvider) As Boolean
        If Not oClientSettings Is Nothing Then Return oClientSettings.SubmitPage()
        Dim bValid As Boolean = True
        For i As Integer = 0 To alParameters.Count - 1
            Dim txt As Control = FindControl("txtParamValue" & i, panParams)
            Dim oValue As Object = txt.Text
            Dim sError As String = ""
            If Not CType(alParameters(i), uiParameterHandler).IsValid(oValue, sError) Then bValid = False
            epValidation.SetError(txt, sError)
        Next
        Return bValid
    End Function

    ''' <summary>
    ''' Stores the values: from each tool's settings buffer with a settings page, otherwise from
    ''' the text boxes.
    ''' </summary>
    Public Shared Sub UpdateParameters(ByRef alParameters As ArrayList, ByRef panParams As Panel)
        Dim alTools As New ArrayList
        For i As Integer = 0 To alParameters.Count - 1
            Dim oParam As uiParameterHandler = CType(alParameters(i), uiParameterHandler)
            If ui.html_settings Then
                If Not alTools.Contains(oParam.Parent) Then
                    alTools.Add(oParam.Parent)
                    oParam.Parent.UpdateSettingsFromBuffer()
                End If
            Else
                oParam.Value = FindControl("txtParamValue" & i, panParams).Text
            End If
        Next
    End Sub

End Class
