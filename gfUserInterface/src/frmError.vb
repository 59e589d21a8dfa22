' Dialog shown by ExtendedErrorHandler, either for one exception or for an entry in a log list
' box. The exception constructor fills the labels and a details box from the exception and its
' first inner exception. The log constructor keeps the list box and index, and it redraws through
' DisplayLogMessage each time Previous or Next moves the index. The form opens collapsed, with the
' details area cut off by the client height, and the Details button toggles mbExtened to grow or
' shrink it. The report buttons write the report file through ExtendedErrorHandler and then mail
' it or open it, using the exception kept in mEx.
Imports gfInterface

'Name:    frmError
'Purpose: to provide a user interface used by ExtendedErrorHandler
'

Public Class frmError

    ''' <summary>
    ''' True while the details area is showing; only cmdDetails_Click flips it.
    ''' </summary>
    Private mbExtened As Boolean = False
    Private msEmailTo As String
    Private mEx As Exception
    Private moLog As ListBox
    Private miLogItem As Integer


    ''' <summary>
    ''' Indexes into imgIcons, so that list must hold the critical, warning and info images at
    ''' positions 0, 1 and 2.
    ''' </summary>
    Const icon_critical As Integer = 0
    Const icon_warning As Integer = 1
    Const icon_info As Integer = 2


    Public Sub New(ByVal sCaption As String, ByVal sError As String, ByVal sHelp As String, ByVal ex As Exception, ByVal sEmailTo As String)
        MyBase.New()
        InitializeComponent()
        Me.Text = sCaption
        ' An empty message falls back to the exception's own text; with no exception the label
        ' shows sError as given.
        If sError = "" AndAlso Not ex Is Nothing Then
            sError = ex.Message
        End If
        lblError.Text = sError
        lblHelp.Text = sHelp
        If Not ex Is Nothing Then
            ' Only the first inner exception is shown here, whereas the generated report follows
            ' the whole chain.
            Dim sDetails As String = ex.Message + vbCrLf + vbCrLf + ex.StackTrace
            If Not ex.InnerException Is Nothing Then
                sDetails = sDetails + vbCrLf + "Innner exception:" + vbCrLf + ex.InnerException.Message + vbCrLf + ex.InnerException.StackTrace
            End If
            txtDetails.Text = sDetails
        End If
        mEx = ex
        ' The Details button appears only when an exception supplied text for the details box.
        cmdDetails.Visible = Not ex Is Nothing
        cmdSendReport.Visible = Not sEmailTo Is Nothing
        msEmailTo = sEmailTo

        ' Exception mode always uses the critical icon; log mode picks an icon per message code in
        ' DisplayLogMessage.
        picIcon.Image = imgIcons.Images.Item(icon_critical)
        ShowUnExtended()
    End Sub

    Public Sub New(ByVal sCaption As String, ByRef oLog As ListBox, ByVal iLogItem As Integer, ByVal sEmailTo As String)
        MyBase.New()
        InitializeComponent()
        Me.Text = sCaption
        moLog = oLog
        miLogItem = iLogItem
        msEmailTo = sEmailTo

        cmdSendReport.Visible = Not sEmailTo Is Nothing

        ShowUnExtended()

        ' Must run after moLog and miLogItem are set, since it reads both; it also sets the icon
        ' and the Details button for this mode.
        DisplayLogMessage()

    End Sub

    ''' <summary>
    ''' Leaves every field at its default and skips ShowUnExtended, so the form keeps its designed
    ''' size.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Shows entry miLogItem of moLog, moves the list's selection to it, then enables Previous and
    ''' Next according to its position.
    ''' </summary>
    Public Sub DisplayLogMessage()
        Dim sDetails As String = ""
        Dim sMessage As String
        Dim iNewLine As Int32
        Dim oLogItem As LogItem

        Me.SuspendLayout()

        ' The entry is converted to LogItem, and an index outside 0 to Count-1 throws here, so
        ' callers keep miLogItem in range.
        oLogItem = moLog.Items(miLogItem)
        moLog.SelectedIndex = miLogItem

        If Not oLogItem Is Nothing Then

            sMessage = oLogItem.Text
            ' The first line is the headline and the rest is detail: for "Disk full" & vbCrLf &
            ' "drive D:" iNewLine is 9, giving the message "Disk full" and the details "drive D:";
            ' the +2 skips both CR and LF.
            iNewLine = sMessage.IndexOf(vbCrLf)
            If iNewLine > -1 Then
                sDetails = sMessage.Substring(iNewLine + 2)
                sMessage = sMessage.Substring(0, iNewLine)
            End If

            lblHelp.Text = ""

            ' Error and CriticalError share the critical icon, warnings and failures share the
            ' warning icon, and any other code counts as information.
            Select Case oLogItem.MessageCode
                Case egfMessageCodes.Error_, egfMessageCodes.CriticalError
                    lblHelp.Text = "This is an error, please report to Helpdesk@vendor.example"
                    picIcon.Image = imgIcons.Images.Item(icon_critical)
                Case egfMessageCodes.gfWarning
                    lblHelp.Text = "This message is a warning only."
                    picIcon.Image = imgIcons.Images.Item(icon_warning)
                Case egfMessageCodes.Failure
                    lblHelp.Text = "This message indicates that a NORROFEN task was unable to complete successfully."
                    picIcon.Image = imgIcons.Images.Item(icon_warning)
                Case Else
                    lblHelp.Text = "This message is for information only."
                    picIcon.Image = imgIcons.Images.Item(icon_info)
            End Select
            lblError.Text = sMessage
            txtDetails.Text = sDetails
            ' A one-line message leaves no details, so the button to reveal them is hidden.
            cmdDetails.Visible = sDetails <> ""
        End If

        ' With 3 entries and miLogItem 2, Next is disabled and Previous enabled; a single entry
        ' disables both.
        cmdNext.Enabled = (miLogItem < moLog.Items.Count - 1)
        cmdPrevious.Enabled = (miLogItem > 0)


        ' Only log mode reaches this, so the exception form keeps the visibility these buttons
        ' have from InitializeComponent.
        cmdNext.Visible = True
        cmdPrevious.Visible = True

        Me.ResumeLayout()


    End Sub


    Private Sub ShowExtended()

        cmdDetails.Text = "<< Hide"
        ' The height reaches the bottom of the View Report button plus a margin equal to
        ' lblError's top offset, revealing the details box and the report buttons.
        Me.ClientSize = New System.Drawing.Size(ClientSize.Width, cmdViewReport.Bottom + lblError.Top)

    End Sub

    Private Sub ShowUnExtended()

        cmdDetails.Text = "Details >>"

        ' Cutting the client area at txtDetails.Top hides the details box and everything below it
        ' without changing any control's visibility.
        Me.ClientSize = New System.Drawing.Size(ClientSize.Width, txtDetails.Top)

    End Sub


    Private Sub cmdDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetails.Click

        mbExtened = Not mbExtened

        If mbExtened Then
            ShowExtended()
        Else
            ShowUnExtended()
        End If

    End Sub

    Private Sub cmdReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSendReport.Click

        Try
            Dim sFileName As String
            ' The wait cursor covers both the file write and the mail send.
            Me.Cursor = Cursors.WaitCursor
            sFileName = ExtendedErrorHandler.DefaultReportFile
            ' Rewrites DefaultReportFile, replacing any earlier report, and SendEmail then
            ' attaches that same file.
            ExtendedErrorHandler.GenerateErrorReport(mEx, sFileName)
            ExtendedErrorHandler.SendEmail(msEmailTo, "Error Report", "Please find attached details of the error.", sFileName)
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            MsgBoxWithEventLog("Could not generate an error report.", "Error Report", ex)
        End Try

    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click

        Try
            ' Copies only the text in the details box, not the full generated report.
            Clipboard.SetDataObject(txtDetails.Text)
        Catch ex As Exception
            MsgBoxWithEventLog("The error message couldn't be copied to clipboard.", "Error Report", ex)
        End Try

    End Sub

    Private Sub cmdViewReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewReport.Click

        Try
            Dim sFileName As String
            Me.Cursor = Cursors.WaitCursor

            sFileName = ExtendedErrorHandler.DefaultReportFile
            ' The file is rebuilt on each click, so it always reflects mEx as it is now.
            ExtendedErrorHandler.GenerateErrorReport(mEx, sFileName)
            ' Opens the report just written with the desktop's text editor.
            ShellOpen(sFileName)

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBoxWithEventLog("Could not view error - check notepad is installed.", "Error Report", ex)
        End Try

    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click

        ' Matches the button's Enabled rule, so the index never drops below 0.
        If miLogItem > 0 Then
            miLogItem -= 1
            DisplayLogMessage()
        End If

    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click

        ' Keeps the index at most Count-1, so DisplayLogMessage never reads past the last entry.
        If miLogItem < moLog.Items.Count - 1 Then
            miLogItem += 1
            DisplayLogMessage()
        End If
    End Sub
End Class
