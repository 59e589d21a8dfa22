' Builds a plain-text diagnostic report from an exception plus system details, saves it to a file,
' mails it, and opens the frmError dialog modally. GenerateErrorReport(ex) has a fixed list of
' iSysInfo reporters each append their section to one StringBuilder. The two-argument overload
' writes that text to a file. frmError's buttons then pass the file from DefaultReportFile to
' SendEmail as an attachment. sysInfoError is the reporter for the exception itself and walks the
' InnerException chain by recursion. File and mail failures are shown through MsgBoxWithEventLog
' instead of being rethrown.
Imports System.Web.Mail
Imports System.IO
Imports System.Text
Imports gfInterface

Public Class ExtendedErrorHandler

    '****************************************************************************
    'Overloaded to display error message & details
    '****************************************************************************
    Shared Function ShowError(ByVal sCaption As String, ByRef sErrorMessage As String, ByVal sHelpText As String, _
              ByRef Ex As Exception, Optional ByRef hOwner As System.Windows.Forms.IWin32Window = Nothing, Optional ByVal sEmailTo As String = Nothing) As DialogResult
        ' The dialog fills its labels from these arguments; a Nothing sEmailTo hides its
        ' send-report button, so a caller opts in to mailing by passing an address.
        Dim frm As New frmError(sCaption, sErrorMessage, sHelpText, Ex, sEmailTo)

        ShowError = frm.ShowDialog(hOwner)
    End Function


    Shared Function ShowLogMessage(ByVal sCaption As String, ByRef oLog As ListBox, ByVal iLogItem As Integer, _
                    Optional ByRef hOwner As System.Windows.Forms.IWin32Window = Nothing, Optional ByVal sEmailTo As String = Nothing) As System.Windows.Forms.DialogResult

        ' Log mode: the form reads entry iLogItem from the list box and lets the user page through
        ' the other entries; no exception is passed.
        Dim frm As New frmError(sCaption, oLog, iLogItem, sEmailTo)

        ShowLogMessage = frm.ShowDialog(hOwner)

    End Function

    '****************************************************************************
    'Generates the error report as a string
    '****************************************************************************
    Shared Function GenerateErrorReport(ByVal ex As Exception) As String

        Dim lSystem As New ArrayList
        Dim oSystem As iSysInfo

        ' The order of adds is the section order in the report: the exception first, then the
        ' remaining four system sections as listed.
        lSystem.Add(New sysInfoError(ex))
        lSystem.Add(New sysInfoGeneral)
        lSystem.Add(New sysinfoNet)
        lSystem.Add(New sysInfoWMI)
        lSystem.Add(New sysInfoNORROFEN)

        Dim oReportText As New StringBuilder
        ' dd-MMM-yy HH:mm gives a two-digit year and a 24-hour clock in local time.
        oReportText.Append("Error Report Generated " + Now.ToString("dd-MMM-yy HH:mm") + vbCrLf)
        oReportText.Append("-----------------------------------------------------" + vbCrLf)

        ' Every reporter appends to the same builder; an exception from one is swallowed so the
        ' later sections are still written, while any text it appended before failing stays in the
        ' report.
        For Each oSystem In lSystem
            Try
                oSystem.Report(oReportText)
            Catch

            End Try
        Next

        Return oReportText.ToString()

    End Function


    '****************************************************************************
    'Emails an error report
    '****************************************************************************
    Public Shared Sub SendEmail(ByVal sToAddress As String, ByVal sSubject As String, ByVal sBody As String, Optional ByVal sAttachmentFile As String = "")

        ' SmtpMail sends with whatever SmtpServer setting is already in effect; none is set here.
        Try
            Dim TheMessage As New MailMessage
            Dim TheAttachment As MailAttachment

            TheMessage.BodyFormat = MailFormat.Text
            TheMessage.To = sToAddress
            ' The sender address is built from the local host name, so each machine sends from its
            ' own address.
            TheMessage.From = "NORROFEN <norrofen@" & Net.Dns.GetHostName() & ">"
            TheMessage.Subject = sSubject
            TheMessage.Body = sBody

            ' An empty path means no attachment; any failure while building the attachment falls
            ' through to the catch below.
            If sAttachmentFile <> "" Then
                TheAttachment = New MailAttachment(sAttachmentFile)
                TheMessage.Attachments.Add(TheAttachment)
            End If

            SmtpMail.Send(TheMessage)
            TheMessage = Nothing
            ' The confirmation shows only when Send returned without throwing.
            MsgBox("The report has been sent via e-mail.")
        Catch ex As Exception
            ' Any failure, in composing or in sending, ends here; the message points the user to
            ' the saved file so they can mail it by hand.
            MsgBoxWithEventLog("Could not send the report automatically." + vbCrLf + _
                    "The report has been saved to " + sAttachmentFile + vbCrLf + _
                    "Please email the file to " + sToAddress, "Error Report", ex)
        End Try

    End Sub

    '****************************************************************************
    'The default filename for the error report
    '****************************************************************************
    Shared ReadOnly Property DefaultReportFile() As String
        Get
            ' The report goes to the root of the drive that holds the executable, e.g.
            ' C:\Apps\Tool\app.exe gives C:\error_report.txt, so each new report replaces the last
            ' one.
            Return Path.GetPathRoot(System.Windows.Forms.Application.ExecutablePath) + "error_report.txt"
        End Get
    End Property

    '****************************************************************************
    'Saves the error report to disk
    '****************************************************************************
    Shared Sub GenerateErrorReport(ByVal oEx As Exception, ByVal sReportFile As String)
        Dim sw As StreamWriter
        Dim sReportText As String

        Try
            ' The text is built before the old file is removed, so nothing on disk changes until
            ' the report exists in memory.
            sReportText = ExtendedErrorHandler.GenerateErrorReport(oEx)
            If File.Exists(sReportFile) Then
                File.Delete(sReportFile)
            End If
            sw = File.CreateText(sReportFile)
            sw.Write(sReportText)
            sw.Close()
        Catch ex As Exception
            MsgBoxWithEventLog("Could not generate an error report.", "Error Report", ex)
        Finally
            ' Lets go of the file also where a write failed (Close above has then not run).
            If Not sw Is Nothing Then sw.Dispose()
        End Try


    End Sub


End Class


''' <summary>
''' Report section for one exception: message, source and stack trace, followed by the same block
''' for each inner exception.
''' </summary>
Public Class sysInfoError
    Implements iSysInfo

    Private mEx As Exception

    Public Sub New(ByVal ex As Exception)
        mEx = ex
    End Sub

    Public Sub Report(ByRef sbReport As System.Text.StringBuilder) Implements iSysInfo.Report

        Try
            Dim oOuterError As Exception = mEx

            sbReport.Append("Error information" + vbCrLf)
            sbReport.Append("----------------------------------" + vbCrLf)
            sbReport.Append("Message = " + oOuterError.Message + vbCrLf)
            sbReport.Append("Source = " + oOuterError.Source + vbCrLf)
            sbReport.Append("Stack Trace = " + oOuterError.StackTrace + vbCrLf)

            ' The recursion stops when InnerException is Nothing; each level appends its blank
            ' line only after its inner levels return, so one inner exception gives outer fields,
            ' inner fields, then two blank lines.
            If Not oOuterError.InnerException Is Nothing Then
                Dim oInfoError As New sysInfoError(oOuterError.InnerException)
                oInfoError.Report(sbReport)
                oInfoError = Nothing
            End If
            sbReport.Append(vbCrLf)
            oOuterError = Nothing

        Catch ex As Exception
            sbReport.Append("Could not retrieve information." + vbCrLf)
        End Try

    End Sub
End Class
