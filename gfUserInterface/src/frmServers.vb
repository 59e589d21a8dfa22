''' <summary>
''' Dialog that collects a connection target: it opens in local mode with an empty server name, the
''' caller reads Server and Local after it closes, and the OK handler sets an OK result only once a
''' server name exists.
''' </summary>
Public Class frmServers
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmServers_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkLocal.Checked = True
        txtServer.Text = ""
        InitLogingLevelCombo(cboLoggingLevel, 0)
    End Sub
    ReadOnly Property Server() As String
        Get
            Return txtServer.Text
        End Get
    End Property
    ReadOnly Property Local() As Boolean
        Get
            Return chkLocal.Checked
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If txtServer.Text.Length = 0 Then
            ' Answering No leaves DialogResult unset, so the dialog stays open for the user to
            ' type a name.
            If MsgBox("You have not entered a server name." & vbCrLf & _
                      "Would you like to connect to the NORROFEN Engine on the local machine?", _
               MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                txtServer.Text = ui.LocalMachineName
                ' Unchecking Local also re-enables the remote group through the CheckedChanged
                ' handler.
                chkLocal.Checked = False
                Me.DialogResult = DialogResult.OK
            End If
        Else
            Me.DialogResult = DialogResult.OK
        End If

    End Sub

    Private Sub chkLocal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLocal.CheckedChanged
        ' The remote group can be edited only while Local is cleared.
        grpRemoteConnection.Enabled = Not chkLocal.Checked
    End Sub
End Class
