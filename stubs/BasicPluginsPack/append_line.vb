' Stands in for the plug-in packs that ship separately (BasicPluginsPack.dll in the engine's plugins\
' folder): an action written from gfAction's contract. It appends its text as a line to a file, and
' raises on_error when it cannot.
<Description("Appends a line of text to a file"), Group("Basic")> _
Public Class append_line
    Inherits gfAction

    Public Function Execute(<Description("The file to append to")> ByVal file As String, <Description("The line to append; {value} names are replaced")> Optional ByVal text As String = "") As eReturnCode
        Try
            IO.File.AppendAllText(file, text & Environment.NewLine)
        Catch ex As Exception
            Raise_Error(ex.Message)
            Return eReturnCode.Return_StopProcessingThis
        End Try
        Return eReturnCode.Return_KeepProcessing
    End Function

End Class
