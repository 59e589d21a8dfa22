''' <summary>
''' Formats exceptions as text and reports them through a message box and the Windows event log,
''' under the module's constant source name. Both reporting subs build their log text with
''' FormatError and swallow any exception raised while reporting.
''' </summary>
Public Module Utils_Errors
    ' raw error handling utils 
    ' needed to report a failures in any other ui code

    Const error_log_entry As String = "NORROFEN RenroTo"

    Public Sub WriteEventLog(ByRef ex As Exception)
        ' helper wrapper to add gf or client error to log 
        ' used only in very extenuating circumstances
        Try
            Dim sMessage As String
            sMessage = Utils_Errors.FormatError(ex)

            System.Diagnostics.EventLog.WriteEntry(Utils_Errors.error_log_entry, sMessage)
        Catch ex1 As Exception
            ' fail silently
        End Try
    End Sub

    Public Sub MsgBoxWithEventLog(ByVal sMessage As String, ByVal sCaption As String, ByRef ex As Exception)
        Try
            MsgBox(sMessage, MsgBoxStyle.Exclamation, sCaption)
            ' The message box comes first, so if showing it fails, the log entry is skipped too.
            System.Diagnostics.EventLog.WriteEntry(Utils_Errors.error_log_entry, sMessage & vbCrLf & FormatError(ex))
        Catch ex1 As Exception
            ' fail silently
        End Try
    End Sub
    Public Function FormatError(ByVal ex As Exception) As String
        Dim sMessage As String
        Dim iPosition As Integer = -1

        If ex Is Nothing = False Then
            Dim sName As String
            If Not ex.StackTrace Is Nothing Then
                ' The name runs from the trace's last "at " to its last "(": a last frame "   at
                ' App.Form1.Save(String s)" gives "App.Form1.Save".
                iPosition = ex.StackTrace.LastIndexOf("at ") + 3
                sName = ex.StackTrace.Substring(iPosition, ex.StackTrace.LastIndexOf("(") - iPosition)
            Else
                sName = ".net System"
            End If


            sMessage = sName & ": " & ex.Message & vbCr & vbLf

            If Not ex.InnerException Is Nothing Then
                ' Inner exceptions are formatted recursively and placed before this exception's
                ' stack trace.
                sMessage &= vbCr & vbLf & "Inner Exception: " & vbCr & vbLf & _
                    FormatError(ex.InnerException) & vbCr & vbLf
            End If

            sMessage &= ex.StackTrace
            Return sMessage

        Else
            Return "NULL error"
        End If
    End Function

    ''' <summary>
    ''' Chosen only when the argument's compile-time type is XmlException; it returns just the
    ''' message and line,position.
    ''' </summary>
    Public Function FormatError(ByVal ex As Xml.XmlException) As String
        Return ex.Message & " @ " & ex.LineNumber & "," & ex.LinePosition
    End Function

End Module
