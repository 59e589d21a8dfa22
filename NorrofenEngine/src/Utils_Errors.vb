Public Class Utils_Errors
    ''' <summary>
    ''' Used as the event log source name.
    ''' </summary>
    Private Const error_log_entry As String = "NORROFEN Visual Designer"
    Public Shared Sub WriteEventLog(ByRef ex As Exception)
        Try
            ' Any failure to write is swallowed, so logging never throws.
            System.Diagnostics.EventLog.WriteEntry(error_log_entry, FormatError(ex))
        Catch
        End Try
    End Sub

    Public Shared Sub MsgBoxWithEventLog(ByVal sMessage As String, ByVal sCaption As String, ByRef ex As Exception)
        Try
            MsgBox(sMessage, MsgBoxStyle.Exclamation, sCaption)
            System.Diagnostics.EventLog.WriteEntry(error_log_entry, sMessage & vbCrLf & FormatError(ex))
        Catch
        End Try
    End Sub

    Public Shared Function FormatError(ByVal ex As Exception)
        ' Takes the text between the last "at " and the last "(". For example, "at X.Y.Z(Int32 n)"
        ' yields "X.Y.Z". An exception never thrown (such as a wrapped inner one) has no stack
        ' trace and is named ".net System", as gfInterface's FormatError names it.
        Dim sFrom As String = ".net System"
        If Not ex.StackTrace Is Nothing Then
            Dim i As Integer = ex.StackTrace.LastIndexOf("at ") + 3
            sFrom = ex.StackTrace.Substring(i, ex.StackTrace.LastIndexOf("(") - i)
        End If

        Dim s As String = sFrom & ": " & ex.Message & vbCrLf
        If Not ex.InnerException Is Nothing Then
            ' Each inner exception is formatted recursively, down the whole chain.
            s &= vbCrLf & "Inner Exception: " & vbCrLf & FormatError(ex.InnerException) & vbCrLf
        End If
        s &= ex.StackTrace
        Return s
    End Function

    ''' <summary>
    ''' XML errors report only the message and the line,column position, with no stack trace.
    ''' </summary>
    Public Shared Function FormatError(ByVal ex As System.Xml.XmlException)
        Return ex.Message & " @ " & ex.LineNumber & "," & ex.LinePosition
    End Function
End Class
