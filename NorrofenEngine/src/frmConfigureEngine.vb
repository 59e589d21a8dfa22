''' <summary>
''' Edits the engine's auto-start flag and default user credentials, beside a read-only version and
''' licence status. Load fills the controls from the engine's TaskManager and the stored default
''' user, and the change handlers then set two flags. OK saves only the flagged settings before
''' setting DialogResult. Cancel saves nothing.
''' </summary>
Public Class frmConfigureEngine

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Read by cmdOk_Click so that untouched settings are not rewritten.
    ''' </summary>
    Private mbUserchanged As Boolean = False
    Private mbAutoStartChanged As Boolean = False
    Private Sub frmConfigureEngine_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oParent As NORROFENEngine = NORROFEN_Engine
        Me.lblVersion.Text = gfInterface.Utils.Version
        Me.lblRegistration.Text = oParent.TaskManager.GetLicenceStatus
        Me.chkAutoStart.Checked = oParent.TaskManager.GetAutoStart

        Dim oUser As New gfInterface.gfUser()
        If Not oUser.User Is Nothing Then
            ' Setting the name fires txtUser_TextChanged, which clears and enables the password
            ' boxes. The next lines put back a placeholder and disable them.
            Me.txtUser.Text = oUser.User
            Me.txtPassword.Text = "********"
            Me.txtPasswordConfirm.Text = "********"
            Me.txtPassword.Enabled = False
            Me.txtPasswordConfirm.Enabled = False
        End If

        ' Filling the controls above fires the change handlers, so both flags are reset here.
        ' Otherwise OK would save the eight-character placeholder as the password, because it
        ' passes every check.
        Me.mbUserchanged = False
        Me.mbAutoStartChanged = False

    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim oParent As NORROFENEngine = NORROFEN_Engine

        ' Checks run in this order: empty name, empty password, length, then match. A failure
        ' returns without setting DialogResult, so the form stays open. For example, a 7-character
        ' password fails the length check.
        If Me.mbUserchanged = True Then
            If Me.txtUser.Text.Length = 0 Then
                MsgBox("Please enter a user name")
                Me.txtUser.Focus()
                Exit Sub

            End If
            If Me.txtPassword.Text.Length = 0 Then
                MsgBox("Please enter a password for the user")
                Me.txtPassword.Focus()
                Exit Sub
            End If
            If Me.txtPassword.Text.Length < 8 Then
                MsgBox("Please enter a password of at least 8 letters/digits")
                Me.txtPassword.Focus()
                Exit Sub
            End If

            If Not Me.txtPassword.Text = Me.txtPasswordConfirm.Text Then
                MsgBox("Please enter the same password in both boxes")
                Me.txtPassword.Focus()
                Exit Sub
            End If

            Dim oUser As New gfInterface.gfUser(Me.txtUser.Text)

            oUser.SetPassword(Me.txtPassword.Text)
            oUser.SetAsDefault()
        End If

        If Me.mbAutoStartChanged Then
            oParent.TaskManager.SetAutoStart(Me.chkAutoStart.Checked)
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub chkAutoStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoStart.CheckedChanged
        Me.mbAutoStartChanged = True
    End Sub

    ''' <summary>
    ''' Any name edit clears the password boxes, so a different user never keeps the placeholder.
    ''' </summary>
    Private Sub txtUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUser.TextChanged
        Me.mbUserchanged = True
        Me.txtPassword.Text = ""
        Me.txtPasswordConfirm.Text = ""
        Me.txtPassword.Enabled = True
        Me.txtPasswordConfirm.Enabled = True
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        Me.mbUserchanged = True
    End Sub

    Private Sub txtPasswordConfirm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPasswordConfirm.TextChanged
        Me.mbUserchanged = True
    End Sub
End Class
