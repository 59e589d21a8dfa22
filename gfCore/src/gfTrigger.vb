Imports System.ComponentModel
Imports gfInterface.Utils
''' <summary>
'''  A trigger is an object that runs as a different thread that is used to trigger tasks
''' </summary>
''' <remarks></remarks>
Public MustInherit Class gfTrigger
    Inherits gfTool

    ''' <summary>
    ''' Raised when the task starts
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Raised when the task starts")> Public on_start As New gfEventClass("on_start")

    ''' <summary>
    ''' Raised when the task stops
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Raised when the task stops")> Public on_stop As New gfEventClass("on_stop")

    ''' <summary>
    ''' When to run
    ''' </summary>
    ''' <remarks></remarks>
    Private msWhen As String

    ''' <summary>
    '''  This enumeration provides for the various return values from the task
    ''' </summary>
    ''' <remarks></remarks>
    Enum eReturnCode
        ''' <summary>
        ''' Returned when the action has been successfully completeda
        ''' </summary>
        ''' <remarks></remarks>
        Started_OK
        ''' <summary>
        '''  Error starting the trigger
        ''' </summary>
        ''' <remarks></remarks>
        Error_Starting
        ''' <summary>
        ''' Error whilst the trigger was running
        ''' </summary>
        ''' <remarks></remarks>
        Error_Running
    End Enum

    ''' <summary>
    ''' The current status of the trigger
    ''' </summary>
    ''' <remarks></remarks>
    Private meStatus As eTaskThreadStatus = eTaskThreadStatus.initiaising


    ''' <summary>
    ''' The date/time that the task is next due to run
    ''' </summary>
    ''' <remarks></remarks>
    Private mdNextRun As Date

    ''' <summary>
    ''' The date/time that that the task was last run
    ''' </summary>
    ''' <remarks></remarks>
    Private mdLastRun As Date

    ''' <summary>
    ''' The thread of execution for this task
    ''' </summary>
    ''' <remarks></remarks>
    Private moThread As System.Threading.Thread

    ''' <summary>
    ''' Stop requested
    ''' </summary>
    ''' <remarks></remarks>
    Private mbStopRequested As Boolean

    ''' <summary>
    ''' The label of this trigger
    ''' </summary>
    ''' <remarks></remarks>
    Private msLabel As String

    ''' <summary>
    ''' The comment of this trigger
    ''' </summary>
    ''' <remarks></remarks>
    Private msComment As String

    ''' <summary>
    ''' The label of the task that this trigger belongs to
    ''' </summary>
    ''' <remarks></remarks>
    Private msTaskLabel As String

    Public Sub New()
        ' Only a public instance Start declared on the concrete trigger type itself is matched;
        ' because of DeclaredOnly the base Start below is never picked up for a derived class.
        ExecuteMethodInfo = Me.GetType.GetMethod("Start", Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
    End Sub

    ''' <summary>
    ''' The statuses that the thread can take
    ''' </summary>
    ''' <remarks></remarks>
    Enum eTaskThreadStatus
        initiaising
        initialised
        started
        working
        stopping
        stopped
    End Enum

    ''' <summary>
    ''' When to run the trigger - in text format
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RunWhen() As String
        Get
            Return msWhen
        End Get
        Set(ByVal value As String)
            msWhen = value
        End Set
    End Property

    ''' <summary>
    ''' Gets whether this trigger has stopped running
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsStopped() As Boolean
        Get
            ' This becomes true only when the Finally block in ThreadMain has run, whichever way
            ' the thread ended.
            Return meStatus = eTaskThreadStatus.stopped
        End Get
    End Property

    ''' <summary>
    ''' Gets whether a stop has been requested
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StopRequested() As Boolean
        Get
            Return mbStopRequested
        End Get
    End Property

    ''' <summary>
    ''' Initialise this object using the passed XML node
    ''' </summary>
    ''' <param name="oTriggerNode"></param>
    ''' <param name="oTaskManager"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Initialise(ByRef oTriggerNode As System.Xml.XmlNode, ByVal dWorkloadLastModified As DateTime, ByRef oPlugInManager As gfPluginManager, ByRef oTaskManager As gfTaskManager)
        ' These attributes are read before the base Initialise runs.
        msTaskLabel = safeGetStrAttribute(oTriggerNode, "task_label", "")
        msLabel = safeGetStrAttribute(oTriggerNode, "label", "")
        msComment = safeGetStrAttribute(oTriggerNode, "comment", "")
        ' Nothing is passed for the values, so each trigger gets its own new value table.
        Initialise(oTriggerNode, oPlugInManager, Nothing, oTaskManager)
        ' If the base Initialise throws, the status stays at initiaising.
        meStatus = eTaskThreadStatus.initialised
    End Sub

    ''' <summary>
    ''' Starts the thread of execution for this trigger
    ''' </summary>
    ''' <remarks></remarks>
    Public Function StartThread() As Object
        ' The flag is cleared before the thread starts, so a stop requested at once is not lost.
        mbStopRequested = False                                                 '   Initialise the stop flag
        moThread = New System.Threading.Thread(AddressOf ThreadMain)
        moThread.Name = msLabel
        ' ThreadMain raises this to BelowNormal as soon as it starts running.
        moThread.Priority = Threading.ThreadPriority.Lowest
        ' As a background thread it does not keep the process alive at exit.
        moThread.IsBackground = True
        moThread.Start()
    End Function

    ''' <summary>
    ''' The method executed by the thread
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ThreadMain()
        Try
            Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.BelowNormal
            Dim oArgs() As Object

            ' If the arguments cannot be built, the loop is skipped, but on_stop and Stopping
            ' still run.
            If gfHelper.ProcessArgs(Parameters, ExecuteMethodInfo, Values, oArgs) Then   '   Check that the method exists and has the correct parameters
                ' Start runs before on_start is raised.
                ExecuteMethodInfo.Invoke(Me, oArgs)                             '   Run Start method
                Raise_Event(on_start)
                Dim span As TimeSpan = TimeSpan.FromSeconds(2)                  '   Pause length
                meStatus = eTaskThreadStatus.started
                ' mdLastRun still holds the default Date until a job has completed, so the first
                ' start fires at once. A later start of the same object carries on from the last
                ' run.
                If mdLastRun = null_datetime Then
                    mdNextRun = Now
                Else
                    mdNextRun = CalcNextRunTime(mdLastRun, msWhen)              '   Initialise the workload timings
                End If
                Dim iSleepMs As Integer
                Do
                    If mdNextRun > Now() Then
                        ' DateDiff truncates to whole seconds. For example, a run due in 90.7 s
                        ' gives 90 000 ms plus the RandomNumber(1000) offset. A pass sleeps a day at
                        ' most, and the next pass looks at the clock again.
                        iSleepMs = Math.Min(DateDiff(DateInterval.Second, Now(), mdNextRun), 86400) * 1000 + RandomNumber(1000)    '   Sleep until start
                        ' RequestStop interrupts this sleep; the stop flag is then seen below, so
                        ' on_stop and Stopping still run.
                        Try
                            Threading.Thread.Sleep(iSleepMs)
                        Catch ex As Threading.ThreadInterruptedException
                        End Try
                    ElseIf Not (meStatus = eTaskThreadStatus.working Or mbStopRequested) Then
                        meStatus = eTaskThreadStatus.working
                        Raise_Message("Task Timer Started", gfInterface.egfMessageCodes.Information)
                        OnTimer()                                               '   The thread to run the timer
                        ' The next run is measured from when OnTimer finished, not from when it
                        ' was due.
                        mdLastRun = Now
                        mdNextRun = CalcNextRunTime(mdLastRun, msWhen)          '   Initialise the workload timings
                        Raise_Message("Task Timer Finished", gfInterface.egfMessageCodes.action_completion)
                        meStatus = eTaskThreadStatus.started
                    End If
                    System.Windows.Forms.Application.DoEvents()                 '   Allow the scheduler to do other tasks
                    System.GC.Collect()                                         '   Dispose of any objects that needed it.
                    ' The flag is checked once per pass, after any job, so a running OnTimer
                    ' always completes before the loop exits.
                    If mbStopRequested Then
                        Raise_Message("Task stopping - as requested", gfInterface.egfMessageCodes.Information)
                        Exit Do
                    End If
                    If meStatus = eTaskThreadStatus.working Then            'complete any tasks
                        Threading.Thread.Sleep(span)
                    End If
                Loop
            End If
            Raise_Event(on_stop)
            Stopping()
        Catch ex As Exception
            Raise_Message(Utils_Errors.FormatError(ex), gfInterface.egfMessageCodes.Error_)
        Finally
            ' Status is set to stopped on every exit path, including errors and interrupts.
            meStatus = eTaskThreadStatus.stopped
        End Try
    End Sub

    ''' <summary>
    ''' Called by a parent class to request a trigger shutdown
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RequestStop()
        '   In this class called by the scheduler
        mbStopRequested = True
        ' Only a sleeping thread is woken (a background thread's state also carries Background).
        ' A thread inside OnTimer sees the flag after the job returns. A task never started has none.
        If moThread IsNot Nothing AndAlso (moThread.ThreadState And Threading.ThreadState.WaitSleepJoin) = Threading.ThreadState.WaitSleepJoin Then moThread.Interrupt()
    End Sub

#Region " Methods to be used by the derived tasks "

    ''' <summary>
    ''' The method executed at the timing point
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Sub OnTimer()

    ''' <summary>
    ''' The method executed when the trigger stops
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Sub Stopping()

    Public Function Start() As eReturnCode
        ' This is reached only if it is called directly, because the lookup in New never binds a
        ' derived trigger to it.
        Throw New Exception("Please add a start method to your trigger")
    End Function
#End Region

End Class
