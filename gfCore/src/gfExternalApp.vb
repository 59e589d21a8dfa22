Imports System.Threading

''' <summary>
''' Each instance (one for each application that gfSharedResourceManager keeps by name) has its own
''' mutex, watcher thread, wait time and application object.
''' </summary>
Public MustInherit Class gfExternalApp
#Region "Declarations"
  Private moAppMutex As Mutex
  Private moWatcherThread As Thread
  Private miDefaultWaitSecs As Integer
  Protected moApplication As Object
#End Region

#Region "Shared Reference Counter"
  Private Shared miReferenceCounter As Integer = 0
#End Region

#Region "MustImplement"
  Protected MustOverride Function CreateNewApplication() As Object
  Protected MustOverride Function ClearUnmanagedInstances() As Boolean
  Protected MustOverride Function CheckExistingInstances() As Boolean
  Public MustOverride Sub WatchApplication()
#End Region

#Region "Constructor"
  ''' <summary>
  ''' Sets this instance's wait time.
  ''' </summary>
  Public Sub New(ByVal iDefaultWaitSecs As Integer)
    miDefaultWaitSecs = iDefaultWaitSecs
  End Sub

  Public Sub New()
    miDefaultWaitSecs = 10
  End Sub
#End Region

#Region "Destructors/Closers"
  ''' <summary>
  ''' Created on first use, and created again after Close has discarded it.
  ''' </summary>
  Private ReadOnly Property AppMutex() As Mutex
    Get
      ' Locked so that two threads asking at once share one mutex.
      SyncLock Me
        If moAppMutex Is Nothing Then
          moAppMutex = New Mutex
        End If
        Return moAppMutex
      End SyncLock
    End Get
  End Property

  ''' <summary>
  ''' Closes the mutex, stops the watcher and lets go of the application: the next use makes a new one.
  ''' </summary>
  Public Overridable Sub Close()
    If moAppMutex IsNot Nothing Then
      moAppMutex.Close()
      moAppMutex = Nothing
    End If
    moApplication = Nothing
    AbortWatcher()
  End Sub

  Private Sub AbortWatcher()
    If moWatcherThread IsNot Nothing Then
      moWatcherThread.Abort()
      moWatcherThread = Nothing
    End If
  End Sub
#End Region

#Region "Instance Handeling"
  ''' <summary>
  ''' On first use, leftover instances are cleared before a new one is created, and the watcher
  ''' starts only then. Later calls return the object only while CheckExistingInstances is true.
  ''' Otherwise they return Nothing and keep the stored object.
  ''' </summary>
  Private ReadOnly Property Application() As Object
    Get
      If moApplication Is Nothing Then
        ClearUnmanagedInstances()
        moApplication = CreateNewApplication()
        CreateAppWatcherThread()
        Return moApplication
      Else
        If CheckExistingInstances() Then
          Return moApplication
        Else
          Return Nothing
        End If
      End If
    End Get
  End Property

  ''' <summary>
  ''' The wait time can only grow: with 10 set, asking for 5 keeps 10.
  ''' </summary>
  Public Sub setWaitSecs(ByVal iDefaultWaitSecs As Integer)
    If iDefaultWaitSecs > miDefaultWaitSecs Then
      miDefaultWaitSecs = iDefaultWaitSecs
    End If
  End Sub

  Private Function CreateAppWatcherThread() As Boolean
    Dim bRet As Boolean
    Dim oAppWatcher As New AppWatcherThread(Me)
    moWatcherThread = New Thread(AddressOf oAppWatcher.watcher_ThreadMain)
    moWatcherThread.Name = "AppWatcher"
    moWatcherThread.Start()

    Return bRet
  End Function

  ''' <summary>
  ''' The timeout is in seconds, and -1 means the default. A successful call leaves the mutex held
  ''' until ReleaseInstance. Returns Nothing, with the mutex not held, on timeout or when the
  ''' application is gone.
  ''' </summary>
  Public Overridable Function GetInstance(Optional ByVal iTimeout As Integer = -1) As Object
    Try
      If iTimeout = -1 Then iTimeout = miDefaultWaitSecs
      If AppMutex.WaitOne(New TimeSpan(0, 0, 0, iTimeout), False) Then
        GetInstance = Application
        If GetInstance Is Nothing Then AppMutex.ReleaseMutex()
      Else
        Console.WriteLine(Thread.CurrentThread.Name & " PS manager: unable to get application within the required time")
        Return Nothing
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' This must run on the thread that acquired the mutex in GetInstance, or ReleaseMutex throws.
  ''' </summary>
  Public Sub ReleaseInstance()
    Try
      AppMutex.ReleaseMutex()
    Catch ex As Exception
      Throw ex
    End Try
  End Sub
#End Region

End Class

#Region "AppWatcherClass"
Public Class AppWatcherThread
  Private moAppManager As gfExternalApp

  ''' <summary>
  ''' Calls WatchApplication every 5 seconds until the thread stops running, as it does when Close
  ''' aborts it.
  ''' </summary>
  Public Sub watcher_ThreadMain()
    Do
      moAppManager.WatchApplication()
      Thread.Sleep(5000)
    Loop While Thread.CurrentThread.ThreadState = ThreadState.Running
  End Sub

  Public Sub New(ByRef oAppManager As gfExternalApp)
    moAppManager = oAppManager
  End Sub
End Class
#End Region
