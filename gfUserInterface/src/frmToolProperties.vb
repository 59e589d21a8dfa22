' A properties window that loads one selected uiElement into editable fields, lets the user change
' its label, comment, enabled state and parameters, and writes them back. DisplayElement fills the
' label, comment and caption, then branches on the element's type: tasks draw all their settings
' and show the enabled check box, event handlers only hide it, and any other element is cast to
' uiTool, whose allowed values fill a hidden list box. malParameters is shared by drawing, the
' per-parameter button handlers and SaveChanges. A dirty flag, set by key presses and check box
' clicks and cleared after loading or saving, adds " *" to the caption.
Imports gfInterface.Utils
Imports gfUserInterface.ui
Imports mshtml


Public Class frmToolProperties

    ''' <summary>
    ''' The element being edited. SaveChanges writes back to it, so DisplayElement must have run
    ''' before OK or Apply is used.
    ''' </summary>
    Private moSelectedElement As uiElement
    ''' <summary>
    ''' Filled ByRef by GetAllowedValues. It is reset to Nothing before each call, so Nothing
    ''' afterwards means no items are added to the list box.
    ''' </summary>
    Private masAllowedValues As ArrayList
    ''' <summary>
    ''' Parameter handlers of the shown element in drawn order; the generated button and text box
    ''' names end with an index into this list.
    ''' </summary>
    Private malParameters As New ArrayList()

    ''' <summary>
    ''' The parameter text box the value list currently feeds. It is set by cmdAddValue_Click and
    ''' read by lbValues_DoubleClick.
    ''' </summary>
    Private moCurrParam As System.Windows.Forms.TextBox
    Public Shared dwCookie2 As Integer

    Private moSettingsDoc As mshtml.HTMLDocument
    Private moClientSettings As ClientSettingsHandler
    Private mbDirty As Boolean = False
    Private msCaption As String = "Settings"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        If ui.html_settings Then
            ' Only created when html_settings is on; otherwise Nothing is what reaches
            ' PropertyUtils.
            moClientSettings = New ClientSettingsHandler(wbSettings, Me, malParameters)
        End If
        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Function DisplayElement(ByRef oSelectedElement As uiElement)
        Try
            Me.Cursor = Cursors.WaitCursor
            moSelectedElement = oSelectedElement

            ' Reset all current elements
            txtLabel.Text = ""
            txtComment.Text = ""
            wbSettings.Text = ""

            ' Now show the new page
            Call Show()

            ' Lock window, stops flicker and makes for faster load
            Me.SuspendLayout()

            ' Reset all parameters
            malParameters.Clear()
            ' Kept hidden until a cmdAddValue button places it under a parameter.
            lbValues.Visible = False

            ' Create a common RHS for delegation
            Dim cmdParamCommentHandler As New System.EventHandler(AddressOf cmdParamComment_Click)
            ' Both delegates go to DrawParameters, so every generated button shares these two
            ' handlers, which tell parameters apart by button name.
            Dim cmdAddValueHandler As New System.EventHandler(AddressOf cmdAddValue_Click)

            '================================================
            ' Show the correct type of page for the element
            '================================================
            With moSelectedElement
                txtLabel.Text = .Label
                txtComment.Text = .Comment
                ' For example, TypeName "Task" and Label "Copy" give "Task Copy Settings";
                ' updateCaption appends " *" while dirty.
                msCaption = .TypeName & " " & .Label & " Settings"
            End With


            If TypeOf moSelectedElement Is uiTask Then
                Dim oTask As uiTask = moSelectedElement
                oTask.AppendAllSettings(malParameters)
                PropertyUtils.DrawParameters(moClientSettings, panParams, malParameters, True, toolTip, lblParameters, cmdParamCommentHandler, cmdAddValueHandler)
                ' The check box shows the parent task's Enabled value, while SaveChanges writes
                ' the check box into this task's own Enabled.
                ShowEnabled(True, oTask.ParentTask.Enabled)
                oTask = Nothing

            ElseIf TypeOf moSelectedElement Is uiEventHandler Then
                ShowEnabled(False, False)

            Else
                ' A more common uiTool property
                Dim oTool As uiTool = moSelectedElement
                Dim iCriteriaCode As Integer
                masAllowedValues = Nothing
                oTool.GetAllowedValues(masAllowedValues, Nothing, moSelectedElement, iCriteriaCode)
                Dim poValue As uiValueHandler

                ' Suspend to speed up
                lbValues.SuspendLayout()

                ' Insert list of allowed elements into list box
                lbValues.Items.Clear()
                lbValues.DisplayMember = "DisplayName"
                ' The list shows each uiValueHandler's DisplayName.
                lbValues.ValueMember = "Name"
                If Not masAllowedValues Is Nothing Then
                    For Each poValue In masAllowedValues
                        lbValues.Items.Add(poValue)
                    Next
                End If

                ' Resume after adding the items
                lbValues.ResumeLayout()

                ' Tools draw only their own settings, with False where tasks pass True.
                oTool.AppendSettings(malParameters)
                PropertyUtils.DrawParameters(moClientSettings, panParams, malParameters, False, toolTip, lblParameters, cmdParamCommentHandler, cmdAddValueHandler)

                oTool = Nothing
                ShowEnabled(False, False)

            End If

            ' Filling the fields above is not counted as an edit, so the caption starts without "
            ' *".
            MakeClean()
            wbSettings.Visible = True

            ' Unlock window
            Me.ResumeLayout()

            Focus()
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            PresentError(ex, "", "")
        Finally


        End Try

    End Function

    Private Sub ShowEnabled(ByVal bShow As Boolean, ByVal bEnabled As Boolean)
        If bShow Then
            chkStatus.Checked = bEnabled
            chkStatus.Visible = True
        Else
            chkStatus.Visible = False
        End If


    End Sub

    ' We are no longer using the "Edit" buttons on the settings tab, we are showing
    ' comments as tooltips, but it could be changed back and so these exist still.
    ' This also sorts out the selection list for valid enumerations - changed to ListBox

    Public Sub cmdParamComment_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handles all EDIT PARAMETER COMMENT buttons on the SETTINGS tab
        Try
            Dim sName As String, iIndex As Integer, oParam As uiParameterHandler
            Dim oControl As TextBox
            If TypeOf sender Is System.Windows.Forms.Button Then

                Dim oButton As System.Windows.Forms.Button
                oButton = sender
                sName = oButton.Name
                ' A button named "cmdEditComment3" leaves "3" after the prefix, selecting
                ' malParameters(3).
                iIndex = safeCInt(sName.Substring("cmdEditComment".Length))
                oParam = malParameters(iIndex)
                oParam.Comment = InputBox("Please enter a comment:", "Parameter Comment", oParam.Comment)
                ' The value text box shares the button's index suffix, and its tooltip now shows
                ' the new comment.
                oControl = FindControl("txtParamValue" & iIndex, panParams)
                If Not oControl Is Nothing Then
                    toolTip.SetToolTip(oControl, oParam.Comment)
                End If
                oButton = Nothing
            End If

        Catch ex As Exception
            PresentError(ex, "", "")
        Finally

        End Try
    End Sub

    Public Sub cmdAddValue_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sName As String, iIndex As Integer, oParam As uiParameterHandler
        Try
            If TypeOf sender Is System.Windows.Forms.Button Then

                Dim oButton As System.Windows.Forms.Button
                oButton = sender
                sName = oButton.Name
                ' Same naming rule as the comment buttons: "cmdAddValue2" selects parameter 2 and
                ' text box "txtParamValue2".
                iIndex = safeCInt(sName.Substring("cmdAddValue".Length))
                oParam = malParameters(iIndex)
                moCurrParam = FindControl("txtParamValue" & iIndex, panParams)

                ' Show the list box below the parameter
                lbValues.Location = New Point(moCurrParam.Location.X, moCurrParam.Location.Y + moCurrParam.Size.Height + panParams.Location.Y)
                lbValues.Visible = True
                ' Focusing the list means lbValues_LostFocus hides it again when the user clicks
                ' elsewhere.
                lbValues.Focus()

                oButton = Nothing
            End If

        Catch ex As Exception
            PresentError(ex, "", "")
        Finally

        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The window hides only when the save succeeds; if the user declines to save invalid
        ' settings or an error occurs, it stays open.
        If SaveChanges() Then
            ui.mainForm.Focus()
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Returns True after writing everything back. It returns False when the user refuses to save
    ''' invalid settings, and after an exception, which is reported and leaves the default False.
    ''' </summary>
    Private Function SaveChanges() As Boolean
        Try
            ' Update both the label and the comment on the selected object, and the enabled state if a task
            ' was selected.
            With moSelectedElement
                .Label = safeCString(txtLabel.Text)
                .Comment = safeCString(txtComment.Text)
            End With

            If TypeOf moSelectedElement Is uiTask Then
                Dim oTask As uiTask
                oTask = moSelectedElement
                oTask.Enabled = chkStatus.Checked
                oTask = Nothing
            End If
            ' The element is marked dirty on every save, whether or not anything changed.
            moSelectedElement.MarkAsDirty()


            ' Validate and save the parameters of elements that have settings
            If TypeOf moSelectedElement Is uiTask Or _
            TypeOf moSelectedElement Is uiTrigger Or _
            TypeOf moSelectedElement Is uiAction Then

                ' Save the parameters
                If PropertyUtils.ValidateParameters(moClientSettings, malParameters, panParams, epValidation) Then
                    ' Valid settings are written straight from the panel controls into
                    ' malParameters.
                    PropertyUtils.UpdateParameters(malParameters, panParams)
                Else
                    ' Label, comment and enabled state are already written by this point. Yes
                    ' still writes the invalid parameters, and No returns False without writing
                    ' them.
                    If MsgBox("Some of the settings are invalid.  Do you want to save them any way?" & vbNewLine & vbNewLine _
                        & "(Hover the mouse pointer over red 'INVALID' to see the problem.)", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "NORROFEN Settings") = MsgBoxResult.No Then
                        Return False
                    End If
                    PropertyUtils.UpdateParameters(malParameters, panParams)
                End If
            End If

            MakeClean()
            Return True

        Catch ex As Exception
            PresentError(ex, "", "")
        Finally

        End Try

    End Function


    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Hides without saving; the next DisplayElement resets the fields and redraws the
            ' parameters.
            ui.mainForm.Focus()
            Me.Hide()
        Catch ex As Exception
            PresentError(ex, "", "")
        Finally

        End Try

    End Sub


    Private Sub lbValues_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbValues.MouseHover
        ' Display a tool tip for the mouse
        Try
            ' The mouse position is in screen coordinates and must be converted to list
            ' coordinates. IndexFromPoint gives -1 when no item is under the pointer, which clears
            ' the tooltip.
            Dim oPoint As Point = lbValues.PointToClient(Control.MousePosition)
            Dim iIndex As Integer
            iIndex = lbValues.IndexFromPoint(oPoint)
            If iIndex > -1 Then
                toolTip.SetToolTip(lbValues, CType(lbValues.Items.Item(iIndex), uiValueHandler).ValueClass.Description)
            Else
                toolTip.SetToolTip(lbValues, "")
            End If

        Catch ex As Exception
            PresentError(ex, "", "")
        Finally

        End Try
    End Sub

    Private Sub lbValues_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbValues.DoubleClick
        Try
            With moCurrParam
                Dim oPoint As Point = lbValues.PointToClient(Control.MousePosition)
                Dim iIndex As Integer
                iIndex = lbValues.IndexFromPoint(oPoint)
                If iIndex > -1 Then
                    ' SelectedText replaces any selected text in the parameter box or inserts at
                    ' the caret, so a value can be added inside existing text.
                    moCurrParam.SelectedText = CType(lbValues.Items(iIndex), uiValueHandler).ValueClass.DisplayName
                End If
                lbValues.Visible = False
                moCurrParam.Focus()

            End With

        Catch ex As Exception
            PresentError(ex, "", "")
        Finally

        End Try
    End Sub

    Private Sub lbValues_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbValues.LostFocus
        Try
            ' Leaving the list closes it without changing the parameter.
            lbValues.Visible = False

        Catch ex As Exception
            PresentError(ex, "", "")
        Finally

        End Try
    End Sub

    Private Sub frmToolProperties_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is cancelled and the form only hidden, so the same instance is reused by the
        ' next DisplayElement.
        Me.Hide()
        e.Cancel = True
    End Sub


    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' Apply saves but keeps the window open whatever the result.
        If SaveChanges() Then
        End If
    End Sub

    Private Sub frmToolProperties_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        MakeDirty()
    End Sub

    Public Sub MakeDirty()
        mbDirty = True
        updateCaption()
    End Sub

    Private Sub MakeClean()
        mbDirty = False
        updateCaption()
    End Sub

    Private Sub updateCaption()
        ' The caption is msCaption plus " *" only while unsaved edits exist.
        Me.Text = msCaption & IIf(mbDirty, " *", "")
    End Sub
    Private Sub wbSettings_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles wbSettings.GotFocus


    End Sub

    Private Sub chkStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkStatus.Click
        MakeDirty()
    End Sub

    Private Sub wbSettings_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles wbSettings.Enter

    End Sub

    Private Sub chkStatus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles chkStatus.KeyPress
        MakeDirty()
    End Sub
End Class
