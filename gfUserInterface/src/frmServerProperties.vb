''' <summary>
''' Shows and edits the settings of one server in a modal dialog. DisplayElement fills the controls
''' from the server, starts a timer and then blocks in ShowDialog. The timer's single tick reads the
''' connection and licence state, reveals the registration controls when the licence is not
''' registered, and enables OK. Change handlers set three flags so that OK writes back only the
''' auto-start, protocol and user/password values the user touched, then writes the logging level
''' and saves the connection manager's config. Errors in any handler go to the server's own error
''' raiser, falling back to the ui error display.
''' </summary>
Public Class frmServerProperties
    Inherits System.Windows.Forms.Form
    'A form to update and view the properties of a selected uiServer.
    'This object must implement the method DisplayElement(oSelectedElement as uiElement)

    Private moSelectedServer As uiServer
    ''' <summary>
    ''' Set by change handlers and cleared after each programmatic fill, so cmdOK_Click applies only
    ''' values the user actually edited.
    ''' </summary>
    Private mbAutoStartChanged As Boolean = False
    Private mbConnectionChanged As Boolean = False
    Private mbUserPassChanged As Boolean = False

    ''' <summary>
    ''' The passed element is kept as the selected server. Every later handler reads it, so this
    ''' must run before the form is shown.
    ''' </summary>
    Public Function DisplayElement(ByRef oSelectedElement As uiElement)
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            moSelectedServer = oSelectedElement

            txtStatus.Text = "Requesting server status... Please wait"

            Me.SuspendLayout()

            txtMachineName.Text = moSelectedServer.Name
            lblVirtual.Visible = moSelectedServer.Local
            cboProtocol.Text = moSelectedServer.ConnectionProtocol
            txtUser.Text = moSelectedServer.User

            ' Setting txtUser above fires txtUser_TextChanged, which blanks and enables the
            ' password. This step must come after it: with a stored user, a fixed mask replaces
            ' the password and the box is locked until the user name is edited.
            If txtUser.Text.Length > 0 Then
                txtPassword.Text = "********"
                txtPassword.Enabled = False
            End If

            ui.InitLogingLevelCombo(cboLoggingLevel, moSelectedServer.LoggingLevel)
            ' The fills above raise the changed handlers; only the user's own edits count.
            mbAutoStartChanged = False
            mbConnectionChanged = False
            mbUserPassChanged = False

            ' The registration controls stay hidden until the timer tick finds the server
            ' unregistered.
            lnkSendEmail.Visible = False
            Label4.Visible = False
            txtReleaseCode.Visible = False
            Me.ResumeLayout()

            ' The status query is deferred to the timer so the dialog can appear first. OK stays
            ' disabled until that tick has run.
            timStartUp.Start()

            ' Disable the OK button
            cmdOK.Enabled = False

            'Do  Not call display on this form while it's already showing.  That breaks everything.
            Me.ShowDialog()
            ' ShowDialog returns once OK or Cancel sets DialogResult.
            Me.Hide()

        Catch ex As Exception
            LocalRaiseError(ex)
        Finally
            Me.ResumeLayout()
            Me.Focus()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Function

   
    ''' <summary>
    ''' Reports through the selected server. If that call throws, the ui error display is used
    ''' instead. With no server selected, nothing is reported.
    ''' </summary>
    Private Sub LocalRaiseError(ByVal ex As Exception)
        Try
            If Not moSelectedServer Is Nothing Then
                moSelectedServer.RaiseError(ex)
            End If
        Catch
            ui.PresentError(ex)
        End Try
    End Sub


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

     
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'Apply Everything to object
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            'Store the server name, if incorrect
            If mbAutoStartChanged Then
                moSelectedServer.AutoStart = chkAutoStart.Checked
            End If

            ' The logging level is written on every OK, looked up by name from the combo text.
            moSelectedServer.LoggingLevel = CType(gfInterface.Utils.getEnumFromName(cboLoggingLevel.Text, CType(0, gfInterface.egfMessageCodes)), gfInterface.egfMessageCodes)

            'Set release code if entered:
            If txtReleaseCode.Text.Length > 0 Then
                ' A registration attempt runs only when a code was typed. Its outcome is reported,
                ' but a failure does not stop the remaining saves.
                If moSelectedServer.SetReleaseCode(txtReleaseCode.Text) Then
                    MsgBox("This server has been registered successfully.  Thank you for choosing NORROFEN.")
                Else
                    MsgBox("The server could not be registered.  Please check you have pasted the full release code, including leading and trailing # symbols. Please contact our helpdesk if you have entered the correct code.")
                End If

            End If
            ' The protocol is written only after a user selection, since the fill in
            ' DisplayElement cleared the flag.
            If mbConnectionChanged Then
                moSelectedServer.ConnectionProtocol = cboProtocol.Text
            End If

            If mbUserPassChanged Then
                moSelectedServer.setConnectionDetails(txtUser.Text, txtPassword.Text)
            End If

            ' The config is saved on every OK, even when no change flag is set.
            moSelectedServer.ConnectionManager.SaveConfig()

            Me.Cursor = System.Windows.Forms.Cursors.Default
            ' Setting DialogResult ends ShowDialog in DisplayElement. If any earlier step throws,
            ' the error is reported and the dialog stays open.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK 'Will close Form.

            Me.Hide()

        Catch ex As Exception
            LocalRaiseError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Cancel discards all edits. Nothing is written to the server.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    
            Me.Hide()

        Catch ex As Exception
            LocalRaiseError(ex)
        End Try
    End Sub


    Private Sub chkAutoStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoStart.CheckedChanged
        mbAutoStartChanged = True
    End Sub

    ''' <summary>
    ''' Starts the server, then asks it for its registration number. The number is copied to the
    ''' clipboard wrapped in # so it can be pasted by hand if no mail program opens. A mailto link
    ''' carrying the version and the same code is then opened.
    ''' </summary>
    Private Sub lnkSendEmail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSendEmail.LinkClicked
        Dim sProcessStartString As String
        Dim sRegistrationCode As String
        Try
            moSelectedServer.StartServer()

            System.Windows.Forms.MessageBox.Show("This will connect to the Internet and start your email program." + vbCrLf + vbCrLf + _
                "Please note: We can only send a Release Code after payment has been authenticated." + vbCrLf + _
                "If your email software does not appear, please create a new mail message and paste in the registration code." + vbCrLf + vbCrLf + _
                "The registration code is specific to your machine.  However it does not contain any private information gathered from your system.", "Send NORROFEN Registration details.")

            'Start with a temp string.  
            sRegistrationCode = moSelectedServer.GetRegistrationNumber

            'Put the code on the clipboard, preceded by #
            System.Windows.Forms.Clipboard.SetDataObject("#" + sRegistrationCode + "#")

            sProcessStartString = "Mailto:registration@brightwater.example" & _
             "?subject=NORROFEN Engine " & ui.Version & " Registration Request" & _
             "&body=Registration Code: #" & sRegistrationCode & "#"

            ShellOpen(sProcessStartString)

        Catch ex As Exception
            LocalRaiseError(ex)
        End Try
    End Sub

    'See if startup has enabled us to connect:
    Private Sub timStartUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timStartUp.Tick

        Dim bIsUnregistered As Boolean

        ' Stopping the timer first makes this handler run only once per display.
        timStartUp.Stop()

        ' An error state counts as reachable, so its status text and licence are still shown.
        If moSelectedServer.IsConnectionValid Or (moSelectedServer.StatusCode = gfInterface.eServerStatus.eInErrorState) Then
            'Successful Open.
            chkAutoStart.Checked = moSelectedServer.AutoStart
            mbAutoStartChanged = False
            'get status, and see if this is still unregistered:
            bIsUnregistered = False
            ' The engine's licence tells; its status does not tell a trial from a registered copy.
            If moSelectedServer.LicenceStatus <> GetEnumName(gfInterface.Registration.eRegistrationState.regRegistered) Then
                bIsUnregistered = True
            End If
            ' For example, a registered server with status "Running" shows "Registered Server:
            ' Running". An unregistered one shows its status alone.
            txtStatus.Text = IIf(bIsUnregistered, "", "Registered Server: ") + moSelectedServer.Status
            If bIsUnregistered Then
                lnkSendEmail.Visible = True
                Label4.Visible = True
                txtReleaseCode.Visible = True
                lblCannotConnect.Visible = False

            End If
        Else
            ' Cannot open.
            txtStatus.Text = "Server not connected:" + vbCrLf + moSelectedServer.Status
        End If

        ' OK is enabled whether or not the server connected.
        cmdOK.Enabled = True

        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub cboProtocol_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProtocol.SelectedIndexChanged
        mbConnectionChanged = True

    End Sub

    ''' <summary>
    ''' A new user name invalidates the old password. Blanking the box fires
    ''' txtPassword_TextChanged, which sets the same flag.
    ''' </summary>
    Private Sub txtUser_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUser.TextChanged
        mbUserPassChanged = True
        txtPassword.Text = "" 'Blank the password
        txtPassword.Enabled = True
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        mbUserPassChanged = True
    End Sub

    Private Sub grpRemoteConnection_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpRemoteConnection.Enter

    End Sub
End Class
