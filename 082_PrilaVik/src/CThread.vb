' Wraps a System.Threading.Thread with a name, a stop-request flag, a safe-stop event and a
' heartbeat timestamp that CThreadPool's checker reads to spot threads that look stuck. A worker
' either receives its procedure at construction and is started with StartThread() or
' StartThread(params), or is built without one and started with StartThread(ThreadStart), which
' creates a fresh native thread. StopThread asks the worker to end, either by signalling
' moEventStop or by aborting it, and waits a bounded time before forcing an abort. Errors raised
' on the worker are stored through the Exception property and rethrown on another thread by
' CheckForError.
Imports System.Threading
Imports CallaRo.modOTError

''' -----------------------------------------------------------------------------
''' <summary>
''' A native thread wrapper.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CThread
    Implements IDisposable

    ''' <summary>
    ''' Both values are milliseconds: the first is the wait for the lock, the second is the Join
    ''' wait in StopThread.
    ''' </summary>
    Private Const LOCK_TIMEOUT As Integer = 10000
    Private Const THREAD_CLOSE_TIMEOUT As Integer = 10000

    Private moThread As Thread
    Private msName As String
    Private mbSleeping As Boolean
    Private mbStop As Boolean
    Private mbCanceled As Boolean
    ''' <summary>
    ''' Ticks of the last sign of progress; stays 0 until the thread is started.
    ''' </summary>
    Private mlLastRunningTime As Long
    ''' <summary>
    ''' When True, StopThread signals moEventStop and lets the procedure exit by itself; when False
    ''' it aborts the thread at once.
    ''' </summary>
    Private mbSafeStop As Boolean
    Private moSyncLock As PelviLix.CNSLock

    Protected moEventStop As AutoResetEvent
    Protected moException As System.Exception

    ''' <summary>
    ''' Builds no native thread, so only StartThread(ThreadStart) can start this instance; the other
    ''' StartThread overloads need moThread to be set.
    ''' </summary>
    Public Sub New(ByVal sPerfCategory As String, ByVal sName As String, ByVal bSafeStop As Boolean)

        msName = sName
        moEventStop = New AutoResetEvent(False)
        mbSafeStop = bSafeStop
        moSyncLock = New PelviLix.CNSLock(sPerfCategory, sName, LOCK_TIMEOUT)

    End Sub

    Public Sub New(ByVal sPerfCategory As String, ByVal sName As String, ByVal oThreadProc As ThreadStart, ByVal bSafeStop As Boolean)

        msName = sName
        moThread = New Thread(oThreadProc)
        moThread.Name = msName
        moEventStop = New AutoResetEvent(False)
        mbSafeStop = bSafeStop
        moSyncLock = New PelviLix.CNSLock(sPerfCategory, sName, LOCK_TIMEOUT)

    End Sub

    Public Sub New(ByVal sPerfCategory As String, ByVal sName As String, ByVal oThreadProc As ParameterizedThreadStart, ByVal bSafeStop As Boolean)

        msName = sName
        moThread = New Thread(oThreadProc)
        moThread.Name = msName
        moEventStop = New AutoResetEvent(False)
        mbSafeStop = bSafeStop
        moSyncLock = New PelviLix.CNSLock(sPerfCategory, sName, LOCK_TIMEOUT)

    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property LastRunningTime() As Long
        Get
            Return mlLastRunningTime
        End Get
    End Property

    Public Property IsSleeping() As Boolean
        Get
            Return mbSleeping
        End Get
        Set(ByVal Value As Boolean)
            mbSleeping = Value
        End Set
    End Property

    Public ReadOnly Property MustStop() As Boolean
        Get
            Return mbStop
        End Get
    End Property

    Public ReadOnly Property Canceled() As Boolean
        Get
            Return mbCanceled
        End Get
    End Property

    Public ReadOnly Property Thread() As Thread
        Get
            Return moThread
        End Get
    End Property

    ''' <summary>
    ''' Clears the stop request but, unlike StartThread(ThreadStart), not mbCanceled.
    ''' LastRunningTime is set only after Start, so a pool check that runs in between sees 0 and
    ''' sets the timestamp itself.
    ''' </summary>
    Public Overridable Sub StartThread()

        mbStop = False
        moThread.Start()

        mlLastRunningTime = Now.Ticks

    End Sub

    Public Overridable Sub StartThread(ByVal oParams As Object)

        mbStop = False
        moThread.Start(oParams)

        mlLastRunningTime = Now.Ticks

    End Sub

    ''' <summary>
    ''' MustStop and Canceled are set before signalling so a procedure that polls MustStop sees the
    ''' request. After signalling or aborting, it waits up to THREAD_CLOSE_TIMEOUT (10 s) on Join
    ''' and aborts the thread if it is still running. moThread is cleared afterwards, so a second
    ''' call does nothing, and only StartThread(ThreadStart) can run this instance again.
    ''' </summary>
    Public Overridable Sub StopThread()

        If moThread IsNot Nothing Then

            mbStop = True
            mbCanceled = True

            If moThread.IsAlive Then

                If mbSafeStop Then
                    moEventStop.Set()
                Else
                    moThread.Abort()
                End If

                If (moThread IsNot Nothing) AndAlso (Not moThread.Join(THREAD_CLOSE_TIMEOUT)) Then

                    LogMsg(msName, "Thread safe close timeout. Aborting it...", moThread.Name)
                    moThread.Abort()
                    LogMsg(msName, "Thread successfully aborted.", moThread.Name)

                End If

            End If

            moThread = Nothing

        End If

    End Sub

    Public Overridable Sub Cancel()

        mbCanceled = True

    End Sub

    ''' <summary>
    ''' The setter wraps the given exception with the thread name, so any assignment, even of
    ''' Nothing, leaves a non-null value that CheckForError will throw. The getter takes the writer
    ''' lock, so reads are exclusive as well.
    ''' </summary>
    Public Property Exception() As System.Exception
        Get
            moSyncLock.AcquireWriterLock()
            Exception = moException
            moSyncLock.ReleaseWriterLock()
        End Get
        Set(ByVal Value As System.Exception)
            moSyncLock.AcquireWriterLock()
            moException = New System.Exception(msName + " thread exception", Value)
            moSyncLock.ReleaseWriterLock()
        End Set
    End Property

    ''' <summary>
    ''' Rethrows the stored wrapper on the calling thread; the reader lock is released in Finally
    ''' even as the exception leaves.
    ''' </summary>
    Public Sub CheckForError()

        Try
            moSyncLock.AcquireReaderLock()
            If moException IsNot Nothing Then
                Throw moException
            End If
        Finally
            moSyncLock.ReleaseReaderLock()
        End Try

    End Sub

    ''' <summary>
    ''' IsSleeping tells the pool checker to skip the stuck-thread test while the sleep lasts. The
    ''' timestamp is refreshed on waking so the sleep itself does not count as time without
    ''' progress.
    ''' </summary>
    Public Sub Sleep(ByVal nMilliseconds As Integer)

        mbSleeping = True
        System.Threading.Thread.Sleep(nMilliseconds)
        mlLastRunningTime = Now.Ticks
        mbSleeping = False

    End Sub

    ''' <summary>
    ''' Polls in 1 ms sleeps until the deadline passes or a stop is requested. Ticks are 100 ns, so
    ''' Wait(500) sets the end 500 × 10000 = 5,000,000 ticks ahead. Each Sleep(1) also refreshes
    ''' LastRunningTime.
    ''' </summary>
    Public Sub Wait(ByVal nMilliseconds As Integer)

        Dim oStart As TimeSpan = TimeSpan.FromTicks(Now.Ticks)
        Dim oEnd As TimeSpan = TimeSpan.FromTicks(Now.Ticks + (nMilliseconds * 10000L))

        Do While Not mbStop AndAlso oStart.CompareTo(oEnd) < 0
            Sleep(1)
            oStart = TimeSpan.FromTicks(Now.Ticks)
        Loop

    End Sub

    ''' <summary>
    ''' Heartbeat for long-running work that does not call Sleep; the pool reports a possible
    ''' deadlock when it is not refreshed within the pool's maximum lock time.
    ''' </summary>
    Public Sub UpdateStats()

        mlLastRunningTime = Now.Ticks

    End Sub

    ''' <summary>
    ''' Replaces moThread with a new native thread and resets both flags, so this overload also
    ''' restarts an instance after StopThread.
    ''' </summary>
    Public Sub StartThread(ByVal oThreadProc As ThreadStart)

        mbStop = False
        mbCanceled = False
        moThread = New Thread(oThreadProc)
        moThread.Name = msName
        moThread.Start()

        mlLastRunningTime = Now.Ticks

    End Sub

    Private Shared Sub LogMsg(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        Log(sSource + ": " + sFormat, aoArg)
    End Sub

#Region "IDisposable Support"

    ''' <summary>
    ''' Drops the thread reference and closes the stop event without stopping or joining the thread;
    ''' StopThread is what ends a running worker.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        moThread = Nothing

        If (moEventStop IsNot Nothing) Then
            moEventStop.Close()
            moEventStop = Nothing
        End If

        GC.SuppressFinalize(Me)

    End Sub

#End Region

End Class
