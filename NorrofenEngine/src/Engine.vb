Module Engine

    Private mbStartAsService As Boolean = False
    Private WithEvents moEngine As NORROFENEngine
    Private moApplicationContext As NORROFENApplicationContext
    ''' <summary>
    ''' Handles exceptions on the UI thread: the formatted message goes to the engine, then to the
    ''' Windows event log under "NORROFEN Engine"; only a failed log write ends the application.
    ''' </summary>
    Private Class CustomExceptionHandler
        Public Sub OnThreadException(ByVal sender As Object, ByVal t As System.Threading.ThreadExceptionEventArgs)
            Dim result As DialogResult = DialogResult.Cancel
            Dim exceptionMessage As String

            Try
                exceptionMessage = Utils_Errors.FormatError(t.Exception)

                ' Errors here are swallowed so that the event log entry below is still written.
                moEngine.RaiseError(exceptionMessage)
            Catch

            Finally
                Try
                    EventLog.WriteEntry("NORROFEN Engine", exceptionMessage, EventLogEntryType.Error)

                Catch exc As Exception
                    Application.Exit()
                End Try
            End Try


            If result = DialogResult.Abort Then
                Application.Exit()
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Created on first use; later calls return the same instance.
    ''' </summary>
    Public ReadOnly Property NORROFEN_Engine() As NORROFENEngine
        Get
            If moEngine Is Nothing Then
                moEngine = New NORROFENEngine
            End If
            Return moEngine
        End Get
    End Property

    Public Sub StartEngine()

        Try
            NORROFEN_Engine.StartEngine()
        Catch
            ' The engine window shows the error.
        End Try

    End Sub

    <STAThread()> _
    Public Sub Main()

        ' A service host such as mono-service runs this program inside its own process.
        mbStartAsService = (Application.ExecutablePath <> GetType(Engine).Assembly.Location)
        If Not mbStartAsService Then
            Dim handler As New CustomExceptionHandler()
            ' Must be attached before Application.Run to catch exceptions from the message loop.
            AddHandler Application.ThreadException, AddressOf handler.OnThreadException
            moApplicationContext = New NORROFENApplicationContext()
            Application.Run(moApplicationContext)
            ' Removes the tray icon: left to its finalizer, it hangs Mono's exit in X11 calls.
            moApplicationContext.Dispose()
        Else
            System.ServiceProcess.ServiceBase.Run(New NORROFENEngineService)
        End If

        moEngine = Nothing
    End Sub

    Private Sub moEngine_ServerMessage(ByVal sMessage As String) Handles moEngine.ServerMessage
        If mbStartAsService Then

        End If

    End Sub
End Module
