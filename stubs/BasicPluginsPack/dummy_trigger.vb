' Stands in for the plug-in packs that ship separately (BasicPluginsPack.dll in the engine's plugins\
' folder): a trigger written from gfTrigger's contract. It runs on the schedule its Start is given,
' and on each run it sets the time of the run as a value and raises its own event.
<Description("Runs its task on a schedule"), Group("Basic")> _
Public Class dummy_trigger
    Inherits gfTrigger

    <Description("Raised on each run")> Public on_timer As New gfEventClass("on_timer")

    <Description("The time of the run")> Public run_time As New gfValueClass("run_time")

    Public Overloads Function Start(<Description("When to run, e.g. EVERY 10s or AT 09:00"), Handler("client-when")> Optional ByVal schedule As String = "EVERY 10s") As eReturnCode
        RunWhen = schedule
        Return eReturnCode.Started_OK
    End Function

    Public Overrides Sub OnTimer()
        Raise_SetValue(run_time, Now.ToString("yyyy-MM-dd HH:mm:ss"))
        Raise_Event(on_timer)
    End Sub

    Public Overrides Sub Stopping()
    End Sub

End Class
