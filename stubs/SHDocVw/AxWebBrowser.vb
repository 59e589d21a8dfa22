' Stand-in for AxSHDocVw.AxWebBrowser (the Internet Explorer ActiveX control as a Windows Forms
' control), written from the designer's calls (frmToolProperties.Designer.vb, IEEvents.vb): an AxHost
' whose GetOcx() is the SHDocVw browser object, so that the designer's sink attaches through its
' connection point. It lays out nothing of the page: it shows the page's named fields as rows of
' name and editor, and each form's submit buttons (a Submit button when it has none), so that a
' value can be changed and the form posted.
Imports System.Reflection
Imports System.Reflection.Emit

Namespace Global.AxSHDocVw

    Public Class AxWebBrowser
        Inherits AxHost

        Private moBrowser As New SHDocVw.WebBrowserClass
        Private moView As New Panel
        Private mnShownWidth As Integer = -1
        Private mbShowPending As Boolean = False

        Public Sub New()
            MyBase.New("a4860432-1509-4644-8c29-2167d5b7393d")
            ' AxHost.GetOcx() answers the ActiveX object it made; here that object is the browser.
            OcxField.SetValue(Me, moBrowser)
            moView.Dock = DockStyle.Fill
            moView.AutoScroll = True
            moView.BackColor = SystemColors.Window
            Controls.Add(moView)
            AddHandler moBrowser.PageChanged, AddressOf Browser_PageChanged
        End Sub

        Public ReadOnly Property Document() As Object
            Get
                Return moBrowser.Document
            End Get
        End Property

        Public ReadOnly Property LocationURL() As String
            Get
                Return moBrowser.LocationURL
            End Get
        End Property

        Public Sub Navigate(ByVal URL As String, Optional ByRef Flags As Object = Nothing, Optional ByRef TargetFrameName As Object = Nothing, Optional ByRef PostData As Object = Nothing, Optional ByRef Headers As Object = Nothing)
            moBrowser.Navigate(URL, Flags, TargetFrameName, PostData, Headers)
        End Sub

#Region " The page as rows "

        ''' <summary>
        ''' Once the control has a window, the rows are made anew after the current event is over:
        ''' once for many writes, and never under the button whose click changed the page.
        ''' </summary>
        Private Sub Browser_PageChanged()
            If Not IsHandleCreated Then
                ShowPage()
            ElseIf Not mbShowPending Then
                mbShowPending = True
                BeginInvoke(New MethodInvoker(AddressOf ShowPage))
            End If
        End Sub

        ''' <summary>
        ''' One row per field name, with its title first: the fields outside any form, then each
        ''' form's, then that form's buttons. Radio buttons and checkboxes of one name share a row;
        ''' hidden fields, file fields and script or reset buttons have none.
        ''' </summary>
        Private Sub ShowPage()
            Dim oDocument As mshtml.HTMLDocument = CType(moBrowser.Document, mshtml.HTMLDocument)
            mbShowPending = False
            mnShownWidth = Width
            Dim nWidth As Integer = Math.Max(200, moView.ClientSize.Width - 180)
            Dim alRows As New ArrayList
            Dim htRows As New Hashtable
            Dim alForms As New ArrayList(oDocument.malForms)
            alForms.Insert(0, Nothing)
            For Each oForm As mshtml.HTMLFormElement In alForms
                Dim oButtons As FlowLayoutPanel = NewRow(nWidth)
                For Each f As mshtml.HTMLInputElement In oDocument.malFields
                    If Not f.Form Is oForm Then Continue For
                    Dim oEditor As Control = Editor(f, nWidth)
                    If oEditor Is Nothing Then Continue For
                    If f.type = "submit" OrElse f.type = "image" Then
                        oButtons.Controls.Add(oEditor)
                        Continue For
                    End If
                    Dim sKey As String = alForms.IndexOf(oForm) & ":" & f.name
                    If Not (f.type = "radio" OrElse f.type = "checkbox") OrElse Not htRows.ContainsKey(sKey) Then
                        htRows(sKey) = NewRow(nWidth)
                        alRows.Add(New Object() {f.name, htRows(sKey)})
                    End If
                    CType(htRows(sKey), FlowLayoutPanel).Controls.Add(oEditor)
                Next
                If Not oForm Is Nothing Then
                    If oButtons.Controls.Count = 0 Then
                        Dim oSubmit As New Button
                        oSubmit.Text = "Submit"
                        oSubmit.Tag = oForm
                        AddHandler oSubmit.Click, AddressOf DefaultSubmit_Click
                        oButtons.Controls.Add(oSubmit)
                    End If
                    alRows.Add(New Object() {"", oButtons})
                End If
            Next

            moView.SuspendLayout()
            For Each oOld As Control In New ArrayList(moView.Controls)
                oOld.Dispose()
            Next
            Dim y As Integer = 4
            If oDocument.title <> "" Then
                Dim oTitle As New System.Windows.Forms.Label
                oTitle.Text = oDocument.title
                oTitle.Font = New Font(Font, FontStyle.Bold)
                oTitle.SetBounds(4, y, nWidth + 150, 20)
                moView.Controls.Add(oTitle)
                y += 24
            End If
            For Each aRow As Object() In alRows
                Dim oRow As FlowLayoutPanel = CType(aRow(1), FlowLayoutPanel)
                Dim oName As New System.Windows.Forms.Label
                oName.Text = CStr(aRow(0))
                oName.AutoEllipsis = True
                oName.SetBounds(4, y + 4, 140, 18)
                moView.Controls.Add(oName)
                ' Each row is given the size it wraps to: Mono's AutoSize keeps a wrapped row one line high.
                oRow.Size = oRow.GetPreferredSize(New Size(nWidth, 0))
                oRow.Location = New Point(150, y)
                moView.Controls.Add(oRow)
                y += oRow.Height + 4
            Next
            moView.ResumeLayout()
        End Sub

        ''' <summary>
        ''' The rows are as wide as the control, so they are made anew for a new width.
        ''' </summary>
        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            If Width <> mnShownWidth Then ShowPage()
        End Sub

        Private Function NewRow(ByVal nWidth As Integer) As FlowLayoutPanel
            Dim oRow As New FlowLayoutPanel
            oRow.MaximumSize = New Size(nWidth, 0)
            Return oRow
        End Function

        ''' <summary>
        ''' The control that edits the field; each edit goes straight into the page's field.
        ''' </summary>
        Private Function Editor(ByVal f As mshtml.HTMLInputElement, ByVal nWidth As Integer) As Control
            Dim oEditor As Control
            Select Case f.type
                Case "hidden", "file", "button", "reset"
                    Return Nothing
                Case "submit", "image"
                    If f.Form Is Nothing Then Return Nothing
                    oEditor = New Button
                    oEditor.Text = f.value
                    If oEditor.Text = "" Then oEditor.Text = "Submit"
                    AddHandler oEditor.Click, AddressOf Submit_Click
                Case "radio", "checkbox"
                    Dim oCheck As ButtonBase
                    If f.type = "radio" Then
                        oCheck = New RadioButton
                        CType(oCheck, RadioButton).Checked = f.checked
                        AddHandler CType(oCheck, RadioButton).CheckedChanged, AddressOf Check_Changed
                    Else
                        oCheck = New CheckBox
                        CType(oCheck, CheckBox).Checked = f.checked
                        AddHandler CType(oCheck, CheckBox).CheckedChanged, AddressOf Check_Changed
                    End If
                    oCheck.Text = f.Label
                    If oCheck.Text = "" Then oCheck.Text = f.value
                    oCheck.AutoSize = True
                    oEditor = oCheck
                Case "select-one", "select-multiple"
                    Dim oCombo As New ComboBox
                    oCombo.DropDownStyle = ComboBoxStyle.DropDownList
                    oCombo.Items.AddRange(f.OptionTexts)
                    oCombo.SelectedIndex = f.SelectedIndex
                    oCombo.Width = nWidth - 10
                    AddHandler oCombo.SelectedIndexChanged, AddressOf Combo_Changed
                    oEditor = oCombo
                Case Else
                    Dim oText As New TextBox
                    oText.Text = f.value
                    oText.Width = nWidth - 10
                    oText.UseSystemPasswordChar = f.type = "password"
                    If f.type = "textarea" Then
                        oText.Multiline = True
                        oText.ScrollBars = ScrollBars.Vertical
                        oText.Height = 60
                    End If
                    AddHandler oText.TextChanged, AddressOf Text_Changed
                    oEditor = oText
            End Select
            oEditor.Tag = f
            Return oEditor
        End Function

        Private Sub Text_Changed(ByVal sender As Object, ByVal e As EventArgs)
            CType(CType(sender, Control).Tag, mshtml.HTMLInputElement).value = CType(sender, TextBox).Text
        End Sub

        Private Sub Combo_Changed(ByVal sender As Object, ByVal e As EventArgs)
            CType(CType(sender, Control).Tag, mshtml.HTMLInputElement).SelectedIndex = CType(sender, ComboBox).SelectedIndex
        End Sub

        Private Sub Check_Changed(ByVal sender As Object, ByVal e As EventArgs)
            Dim bChecked As Boolean
            If TypeOf sender Is RadioButton Then
                bChecked = CType(sender, RadioButton).Checked
            Else
                bChecked = CType(sender, CheckBox).Checked
            End If
            CType(CType(sender, Control).Tag, mshtml.HTMLInputElement).checked = bChecked
        End Sub

        Private Sub Submit_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim f As mshtml.HTMLInputElement = CType(CType(sender, Control).Tag, mshtml.HTMLInputElement)
            f.Form.SubmitBy(f)
        End Sub

        Private Sub DefaultSubmit_Click(ByVal sender As Object, ByVal e As EventArgs)
            CType(CType(sender, Control).Tag, mshtml.HTMLFormElement).submit()
        End Sub

#End Region

#Region " AxHost without ActiveX "

        ' Mono's AxHost answers these with "COM/ActiveX support is not implemented" (and its window
        ' procedure handles no message); the control here is a plain one, so each goes to Control's own.
        Private Delegate Sub ControlSub(ByVal c As Control)
        Private Delegate Sub ControlEventSub(ByVal c As Control, ByVal e As EventArgs)
        Private Delegate Sub ControlBooleanSub(ByVal c As Control, ByVal b As Boolean)
        Private Delegate Sub ControlMessageSub(ByVal c As Control, ByRef m As Message)
        Private Delegate Function ControlCharFunction(ByVal c As Control, ByVal ch As Char) As Boolean
        Private Delegate Function ControlMessageFunction(ByVal c As Control, ByRef m As Message) As Boolean
        Private Delegate Function ControlScaleFunction(ByVal c As Control, ByVal r As Rectangle, ByVal f As SizeF, ByVal s As BoundsSpecified) As Rectangle

        Private Shared ReadOnly OcxField As FieldInfo = GetType(AxHost).GetField("instance", BindingFlags.Instance Or BindingFlags.NonPublic)
        Private Shared ReadOnly mdCreateHandle As ControlSub = CType(ControlMethod("CreateHandle", GetType(ControlSub)), ControlSub)
        Private Shared ReadOnly mdOnHandleCreated As ControlEventSub = CType(ControlMethod("OnHandleCreated", GetType(ControlEventSub)), ControlEventSub)
        Private Shared ReadOnly mdOnLostFocus As ControlEventSub = CType(ControlMethod("OnLostFocus", GetType(ControlEventSub)), ControlEventSub)
        Private Shared ReadOnly mdSetVisibleCore As ControlBooleanSub = CType(ControlMethod("SetVisibleCore", GetType(ControlBooleanSub)), ControlBooleanSub)
        Private Shared ReadOnly mdWndProc As ControlMessageSub = CType(ControlMethod("WndProc", GetType(ControlMessageSub)), ControlMessageSub)
        Private Shared ReadOnly mdIsInputChar As ControlCharFunction = CType(ControlMethod("IsInputChar", GetType(ControlCharFunction)), ControlCharFunction)
        Private Shared ReadOnly mdProcessMnemonic As ControlCharFunction = CType(ControlMethod("ProcessMnemonic", GetType(ControlCharFunction)), ControlCharFunction)
        Private Shared ReadOnly mdPreProcessMessage As ControlMessageFunction = CType(ControlMethod("PreProcessMessage", GetType(ControlMessageFunction)), ControlMessageFunction)
        Private Shared ReadOnly mdGetScaledBounds As ControlScaleFunction = CType(ControlMethod("GetScaledBounds", GetType(ControlScaleFunction)), ControlScaleFunction)

        ''' <summary>
        ''' A call of Control's own method of that name (not the override) on the control passed first.
        ''' </summary>
        Private Shared Function ControlMethod(ByVal sName As String, ByVal tDelegate As Type) As [Delegate]
            Dim oInvoke As MethodInfo = tDelegate.GetMethod("Invoke")
            Dim aParameters() As ParameterInfo = oInvoke.GetParameters()
            Dim aTypes(aParameters.Length - 1) As Type
            Dim aArguments(aParameters.Length - 2) As Type
            For i As Integer = 0 To aParameters.Length - 1
                aTypes(i) = aParameters(i).ParameterType
                If i > 0 Then aArguments(i - 1) = aTypes(i)
            Next
            Dim oMethod As MethodInfo = GetType(Control).GetMethod(sName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, aArguments, Nothing)
            Dim oCall As New DynamicMethod("Control_" & sName, oInvoke.ReturnType, aTypes, GetType(Control), True)
            Dim il As ILGenerator = oCall.GetILGenerator()
            For i As Short = 0 To CShort(aTypes.Length - 1)
                il.Emit(OpCodes.Ldarg, i)
            Next
            il.Emit(OpCodes.Call, oMethod)
            il.Emit(OpCodes.Ret)
            Return oCall.CreateDelegate(tDelegate)
        End Function

        Protected Overrides Sub CreateHandle()
            mdCreateHandle(Me)
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            mdOnHandleCreated(Me, e)
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            mdOnLostFocus(Me, e)
        End Sub

        Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
            mdSetVisibleCore(Me, value)
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            mdWndProc(Me, m)
        End Sub

        Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
            Return mdIsInputChar(Me, charCode)
        End Function

        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            Return mdProcessMnemonic(Me, charCode)
        End Function

        Public Overrides Function PreProcessMessage(ByRef msg As Message) As Boolean
            Return mdPreProcessMessage(Me, msg)
        End Function

        Protected Overrides Function GetScaledBounds(ByVal bounds As Rectangle, ByVal factor As SizeF, ByVal specified As BoundsSpecified) As Rectangle
            Return mdGetScaledBounds(Me, bounds, factor, specified)
        End Function

        ''' <summary>
        ''' AxHost would release its object as a COM object; the browser here is not one.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            OcxField.SetValue(Me, Nothing)
            MyBase.Dispose(disposing)
        End Sub

#End Region

    End Class

End Namespace
