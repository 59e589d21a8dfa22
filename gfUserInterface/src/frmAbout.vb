' Shows an About window that also serves as a startup splash screen with a trial reminder.
' DisplayAsSplash shows the window without blocking and keeps processing messages until a
' registration state has been stored. ShowSettings stores that state, and it is called by the
' one-shot timRegCheck timer and after a successful registration. A one-second timer counts down
' from ten, then either closes the window or, if the registration is expired or invalid, calls the
' main form's close routine. The link handlers build mail requests around the machine's
' registration code, and the Register link accepts a release code wrapped in # signs.
Option Strict Off
Option Explicit On 
Imports gfInterface

Public Class frmAbout
    Inherits System.Windows.Forms.Form
    Const copyright As String = _
"© Copyright 2004-2006 Contoso Labs All Rights Reserved." & vbCrLf & vbCrLf & _
"Under copyright laws, neither the documentation nor the software may be copied, " & _
"photocopied, reproduced, translated, or reduced to any electronic medium or " & _
"machine-readable form, in whole or in part, without the prior written " & _
"consent of Contoso Labs, except in the manner described in the " & _
"documentation. " & vbCrLf & vbCrLf & _
"Microsoft, Windows, Windows NT, Office, Visual Basic, Visual Studio, Exchange, Outlook, Active Directory, InfoPath, SharePoint, and .NET are registered trademarks or trademarks of Microsoft Corporation." & vbCrLf & vbCrLf & _
"Pitstop and Pitstop Server are registered trademarks or trademarks of Enfocus Software." & vbCrLf & vbCrLf & _
"Contoso Labs does not make any warranties, express or implied, " & _
"including without limitation the implied warranties of merchantability and " & _
"fitness for a particular purpose, regarding the software. Contoso " & _
"Labs does not warrant, guarantee, or make any representations regarding " & _
"the use or the results from the use of the software in terms of its " & _
"correctness, accuracy, reliability, currentness, or otherwise. You assume the " & _
"entire risk as to the results and performance of the software. The exclusion " & _
"of implied warranties is not permitted by some jurisdictions. Therefore, the " & _
"above exclusion may not apply to you." & vbCrLf & vbCrLf & _
"In any event, Contoso Labs, its directors, officers, employees, or " & _
"agents will not be liable to you for any consequential, incidental, or indirect " & _
"damages (including damages for loss of business profits, business interruption, " & _
"loss of business information, and the like) arising out of using or inability " & _
"using the software even if Contoso Labs has been advised of the " & _
"possibility of such damages. Some jurisdictions do not allow the exclusion or " & _
"limitation of liability for consequential or incidental damages, and the above " & _
"limitations may not apply to you."
    ''' <summary>
    ''' Seconds left on the splash countdown; each timAutoClose tick takes one off, so the label
    ''' shows 9 after the first tick and the countdown ends on the tenth.
    ''' </summary>
    Dim miTimeout As Integer = 10
    ''' <summary>
    ''' Set by cmdAnother; once true, the countdown ending no longer closes the window, so a user
    ''' reading tips keeps it open.
    ''' </summary>
    Dim mbAnotherClicked As Boolean = False
    ''' <summary>
    ''' Zero means the state has not been read yet; DisplayAsSplash waits on this value becoming
    ''' nonzero.
    ''' </summary>
    Dim meRegState As Registration.eRegistrationState = 0
    ''' <summary>
    ''' Kept so timeout can reach the main form when the trial has ended.
    ''' </summary>
    Dim mfrmMain As frmMain

    ''' <summary>
    ''' Returns only after ShowSettings has stored a nonzero state. Meanwhile DoEvents keeps timers,
    ''' clicks and painting running, because the form is shown modelessly.
    ''' </summary>
    Public Function DisplayAsSplash(ByVal frmMain As frmMain) As Registration.eRegistrationState

        mfrmMain = frmMain
        Me.Text = "Welcome to NORROFEN"
        Me.TopMost = True
        lblTimeout.Visible = True
        ' A 1000 ms interval makes each tick one second of the miTimeout countdown.
        Me.timAutoClose.Interval = 1000
        timAutoClose.Start()
        Me.Show()

        Do
            System.Windows.Forms.Application.DoEvents()
        Loop Until meRegState <> 0
        Return meRegState

    End Function

    Private Sub ShowSettings()

        Dim dtDemoExpires As Date
        ' Stores the state both for this panel layout and for the DisplayAsSplash loop, cmdClose
        ' and timeout, which all read meRegState.
        meRegState = gfInterface.Registration.getRegistrationState(Registration.GetDefaultProductName(), dtDemoExpires)

        ' States without a Case here, such as regInvalid, leave every label and panel as it was.
        Select Case meRegState

            Case gfInterface.Registration.eRegistrationState.regRegistered

                PanelRegister.Visible = False
                lblExpired.Visible = False
                lblRegistered.Visible = True
                lblDaysRemaingCaption.Visible = False
                lblDaysRemaining.Visible = False

            Case Registration.eRegistrationState.regExpired

                PanelRegister.Visible = True
                lblExpired.Visible = True
                lblRegistered.Visible = False
                lblDaysRemaingCaption.Visible = False
                lblDaysRemaining.Visible = False

            Case Registration.eRegistrationState.regDemo

                PanelRegister.Visible = True
                lblExpired.Visible = False
                lblRegistered.Visible = False
                lblDaysRemaingCaption.Visible = True
                ' Whole days from now until the demo expiry, so an expiry three days ahead shows
                ' 3; a date already passed gives zero or a negative number.
                lblDaysRemaining.Text = DateDiff(DateInterval.Day, Now(), dtDemoExpires)
                lblDaysRemaining.Visible = True

        End Select

    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            lblVersion.Text = "Version:" & ui.Version
            txtCopyright.Text = copyright
            DisplayTip()
            tabAbout.SelectedIndex = 0
            ' Reset on each load so a previous Another click does not stop this showing from
            ' closing automatically.
            mbAnotherClicked = False

        Catch ex As Exception
            ui.PresentError(ex, "", "")
        End Try

    End Sub

    Private Sub DisplayTip()

        ' The "tip" resource holds the number of tips as text, and each tip is stored under "tip"
        ' followed by its index.
        Dim irsTips As New Resources.ResourceManager("gfUserInterface.gfUserInterface", System.Reflection.Assembly.GetExecutingAssembly)
        Dim iCount As Integer
        Dim iTip As Integer
        ' safeCInt turns the stored count into an integer; RandomNumber then picks which numbered
        ' tip to read.
        iCount = Utils.safeCInt(irsTips.GetString("tip"))
        iTip = Utils.RandomNumber(iCount)
        Dim sTip As String = irsTips.GetString("tip" & iTip)
        lblTipOfTheDay.Text = sTip

    End Sub

    Private Sub lnkSendEmail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSendEmail.LinkClicked
        Try

            MessageBox.Show("This will connect to the Internet and start your email program." & _
                vbCrLf & vbCrLf & _
                "Please note: We can only send a Release Code after payment has been authenticated." & _
                vbCrLf & _
                "If your email software does not appear, please create a new mail message and paste in the registration code." & vbCrLf & vbCrLf & _
                "The registration code is specific to your machine.  However it does not contain any private information gathered from your system.", _
                "Send NORROFEN Registration details.")
            Dim sRegistrationCode As String
            sRegistrationCode = Registration.GetRegistrationCode(Nothing)
            ' Copied with # markers so the user can paste it into a message by hand if no mail
            ' program opens.
            Clipboard.SetDataObject("#" & sRegistrationCode & "#")
            ShellOpen("Mailto:registration@contoso.example?subject=NORROFEN " & ui.Version & " Registration Request&body=Registration Code: #" & sRegistrationCode & "#")

        Catch ex As Exception
            ui.PresentError(ex, "", "")
        End Try

    End Sub

    Private Sub lnkSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        Try

            Dim sRegistrationCode As String
            sRegistrationCode = Registration.GetRegistrationCode(Nothing)
            Clipboard.SetDataObject("#" & sRegistrationCode & "#")
            ' The body holds the bare code without # markers, although the clipboard copy has
            ' them.
            ShellOpen("Mailto:support@contoso.example?subject=NORROFEN " & ui.Version & " Support Request&body=" & sRegistrationCode & vbCrLf & "Problem Description:")

        Catch ex As Exception
            ui.PresentError(ex, "", "")
        End Try

    End Sub

    Private Sub lnkRegister_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkRegister.LinkClicked

        Try

            If txtReleaseCode.Text.Length = 0 Then
                MessageBox.Show("Please copy the release code provided - including # symbols into the box.")
                txtReleaseCode.Focus()
                Exit Sub
            End If

            ' Surrounding spaces are removed so a pasted code with stray whitespace still passes
            ' the # checks.
            Dim sReleaseCode As String = txtReleaseCode.Text.Trim

            ' Both checks are always evaluated because And does not short-circuit.
            If sReleaseCode.StartsWith("#") And sReleaseCode.EndsWith("#") Then

                ' Removes the first and last characters, for example "#ABC#" becomes "ABC"
                ' (Substring(1, 5 - 2)). A lone "#" gives a negative length, and that exception is
                ' handled by the Catch.
                Registration.setReleaseCode(sReleaseCode.Substring(1, sReleaseCode.Length - 2))

                Dim dtDemoExpires As Date
                ' Reads the state again rather than trusting setReleaseCode, so only a code that
                ' really registers this machine counts as success.
                If Registration.getRegistrationState(Registration.GetDefaultProductName(), dtDemoExpires) = Registration.eRegistrationState.regRegistered Then
                    MessageBox.Show("NORROFEN has been registered successfully." & vbCrLf & vbCrLf & _
                        "Thank you for choosing NORROFEN.  For technical support, click on the Support tab.")
                    ' Refreshes the panels and meRegState, which lets cmdClose close the window at
                    ' once.
                    ShowSettings()
                Else
                    MessageBox.Show("The Release Code is invalid.  Please make sure you are entering the code on the correct machine." & vbCrLf & vbCrLf)
                End If

            Else
                MessageBox.Show("Please copy the release code provided - including # symbols - into the box.")
                txtReleaseCode.Focus()
            End If

        Catch ex As Exception
            ui.PresentError(ex, "", "")
        End Try

    End Sub

    Private Sub cmdAnother_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAnother.Click
        Try
            ' Hides the countdown and shows Close, because from now on the user must close the
            ' window.
            mbAnotherClicked = True
            lblTimeout.Visible = False
            cmdClose.Visible = True
            DisplayTip()

        Catch ex As Exception
            ui.PresentError(ex, "", "")
        End Try

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        Try

            Dim sRegistrationCode As String = Registration.GetRegistrationCode(Nothing)
            ' Unlike the other two mail links, this one does not copy the code to the clipboard.
            ShellOpen("Mailto:helpdesk@contoso.example?subject=NORROFEN " & ui.Version & " Support Request&body=" & sRegistrationCode & vbCrLf & "Problem Description:")

        Catch ex As Exception
            ui.PresentError(ex, "", "")
        End Try

    End Sub

    Private Sub timeout()

        ' Only invalid or expired registrations end the program here; demo and registered users
        ' just lose the splash window.
        If meRegState = Registration.eRegistrationState.regInvalid Or meRegState = Registration.eRegistrationState.regExpired Then
            Me.Close()
            MsgBox("Thank you for you interest in NORROFEN.  Your trial period has expired.  " & vbCrLf & _
                "To continue using this software, please visit our website and purchase online at www.contoso.example.")
            ' Called after the message box returns, so the user sees the explanation before the
            ' main form is closed.
            mfrmMain.CloseNORROFEN()
            Exit Sub
        End If

        If Not mbAnotherClicked Then
            ' A modal dialog opened meanwhile has disabled this window, and Mono ignores Close on a
            ' disabled form.
            Me.Enabled = True
            Me.Close()
        End If

    End Sub

    Private Sub timAutoClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timAutoClose.Tick
        Try

            ' Counts down before the check, so the label reaches 0 on the same tick that ends the
            ' countdown.
            miTimeout = miTimeout - 1
            lblTimeout.Text = "This window will close automatically in " & miTimeout & " seconds..."
            If miTimeout <= 0 Then
                ' Stopped before timeout so that timeout runs only once, and so that cmdClose then
                ' sees the timer as not running and closes the window directly.
                timAutoClose.Stop()
                timeout()
            End If

        Catch ex As Exception
            ui.PresentError(ex, "", "")
            ' Shows Close after an error so the user can still dismiss the window if the countdown
            ' breaks.
            cmdClose.Visible = True
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try

            ' Once the countdown timer is not running, any user may close the window.
            If (Not timAutoClose.Enabled) Then
                Me.Close()
                Exit Sub
            End If
            ' While the countdown runs, only a registered copy may close the window early.
            If meRegState = Registration.eRegistrationState.regRegistered Then
                Me.Close()
            Else
                MsgBox("In the trial version of NORROFEN this window cannot be closed for 10 seconds!" & vbCrLf & _
                    "Please register to allow it to be closed instantly.")
            End If

        Catch ex As Exception
            ui.PresentError(ex, "", "")
            cmdClose.Visible = True

        End Try
    End Sub

    Private Sub timRegCheck_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timRegCheck.Tick
        ' Stopped first so the registration check runs once, after the form is already showing,
        ' rather than repeating on every interval.
        timRegCheck.Stop()
        ShowSettings()
    End Sub
End Class
