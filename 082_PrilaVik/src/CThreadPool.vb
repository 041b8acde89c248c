' Keeps a shared, process-wide list of CThread workers guarded by a reader/writer lock. A
' background checker thread prunes finished workers, reports their stored exceptions and logs
' workers whose heartbeat is older than MaxLockTime seconds. Initialize and Terminate are
' reference counted: the first Initialize builds the list, the lock and the checker, and the
' matching last Terminate stops the checker and then every listed worker. AddThread starts
' unstarted workers before listing them, RemoveThread stops a worker and unlists it, and any
' exception a worker stored is copied into LastException and sets HasErrors. The list and lock
' exist only after Initialize, so it must run before the other members.
Imports System.Threading
Imports CallaRo.modOTError

''' -----------------------------------------------------------------------------
''' <summary>
''' A native thread wrapper pool.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class CThreadPool

    Private Shared moCheckThread As CThread

    Private Shared msPerfCategory As String = ""
    Private Shared moThreadList As ArrayList
    Private Shared moListLock As PelviLix.CNSLock
    ''' <summary>
    ''' Seconds a running, non-sleeping worker may go without a heartbeat before a possible deadlock
    ''' is logged.
    ''' </summary>
    Private Shared mnMaxLockTime As Integer = 30
    Private Shared mbHasErrors As Boolean
    Private Shared moLastException As System.Exception
    Private Shared mnLastErrNumber As Integer
    ''' <summary>
    ''' Number of Initialize calls not yet matched by a Terminate.
    ''' </summary>
    Private Shared mnRefCount As Integer

    Public Shared ReadOnly Property NumThreads() As Integer
        Get
            Try
                moListLock.AcquireReaderLock()
                NumThreads = moThreadList.Count
            Finally
                moListLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    Public Shared ReadOnly Property HasErrors() As Boolean
        Get
            Try
                moListLock.AcquireReaderLock()
                HasErrors = mbHasErrors
            Finally
                moListLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    Public Shared ReadOnly Property LastException() As System.Exception
        Get
            Try
                moListLock.AcquireReaderLock()
                LastException = moLastException
            Finally
                moListLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only the first non-zero value is kept; later assignments are ignored while the stored value
    ''' is non-zero. The setter does not take the list lock.
    ''' </summary>
    Public Shared Property LastErrNumber() As Integer
        Get
            Try
                moListLock.AcquireReaderLock()
                LastErrNumber = mnLastErrNumber
            Finally
                moListLock.ReleaseReaderLock()
            End Try
        End Get
        Set(ByVal Value As Integer)
            If mnLastErrNumber = 0 Then mnLastErrNumber = Value
        End Set
    End Property

    Public Shared Property MaxLockTime() As Integer
        Get
            MaxLockTime = mnMaxLockTime
        End Get
        Set(ByVal Value As Integer)
            mnMaxLockTime = Value
        End Set
    End Property


    ''' <summary>
    ''' Later calls keep the first performance category and can only raise the lock time.
    ''' Initialize("a", 30) followed by Initialize("b", 60) leaves category "a" and 60 seconds,
    ''' while a second call with 20 leaves 30.
    ''' </summary>
    Public Shared Sub Initialize(ByVal sPerfCategory As String, ByVal nMaxLockTime As Integer)

        If mnRefCount = 0 Then

            msPerfCategory = sPerfCategory
            mnMaxLockTime = nMaxLockTime
            moThreadList = New ArrayList(20)
            moListLock = New PelviLix.CNSLock(sPerfCategory, "Thread Pool", 10000)
            InitializeCheckThread()

        ElseIf nMaxLockTime > mnMaxLockTime Then

            mnMaxLockTime = nMaxLockTime

        End If

        mnRefCount += 1

    End Sub

    ''' <summary>
    ''' Extra calls when the count is already zero do nothing. On the last release the checker is
    ''' stopped first so it does not scan the list while it is torn down. Each worker's exception is
    ''' reported before that worker is stopped, and the list is then set to Nothing until the next
    ''' Initialize.
    ''' </summary>
    Public Shared Sub Terminate()

        If mnRefCount <> 0 Then

            mnRefCount -= 1

            If mnRefCount <= 0 Then

                TerminateCheckThread()

                moListLock.AcquireWriterLock()

                For nIndex As Integer = 0 To moThreadList.Count - 1
                    Dim oAlteredThread As CThread = CType(moThreadList(nIndex), CThread)
                    CheckThreadException(oAlteredThread)
                    oAlteredThread.StopThread()
                Next nIndex

                moThreadList.Clear()
                moThreadList = Nothing

                moListLock.ReleaseWriterLock()

            End If

        End If

    End Sub

    Public Shared Sub AddThread(ByVal oThread As CThread)

        ' Starting happens before the lock is taken. An already running thread, or one with no native
        ' thread yet, is added as-is.
        If oThread.Thread IsNot Nothing AndAlso oThread.Thread.ThreadState = ThreadState.Unstarted Then
            oThread.StartThread()
        End If

        moListLock.AcquireWriterLock()

        moThreadList.Add(oThread)

        moListLock.ReleaseWriterLock()

    End Sub

    ''' <summary>
    ''' Same as the first overload but passes oParams to the procedure; Thread.Start(Object) needs
    ''' the worker to have been built with a ParameterizedThreadStart.
    ''' </summary>
    Public Shared Sub AddThread(ByVal oThread As CThread, ByVal oParams As Object)

        If oThread.Thread IsNot Nothing AndAlso oThread.Thread.ThreadState = ThreadState.Unstarted Then
            oThread.StartThread(oParams)
        End If

        moListLock.AcquireWriterLock()

        moThreadList.Add(oThread)

        moListLock.ReleaseWriterLock()

    End Sub

    ''' <summary>
    ''' The worker is created with the pool's performance category and listed without being started;
    ''' the checker skips workers whose state is still Unstarted.
    ''' </summary>
    Public Shared Sub AddThread(ByVal sName As String, ByVal oThreadProc As ThreadStart, ByVal bSafeStop As Boolean)

        Dim oThread As New CThread(msPerfCategory, sName, oThreadProc, bSafeStop)

        moListLock.AcquireWriterLock()

        moThreadList.Add(oThread)

        moListLock.ReleaseWriterLock()

    End Sub

    ''' <summary>
    ''' Stopping happens outside the lock, so a worker that takes up to the 10 s close timeout does
    ''' not block pool readers. ArrayList.Remove ignores a worker that is not in the list.
    ''' </summary>
    Public Shared Sub RemoveThread(ByVal oThread As CThread)

        ' Inform the end-user of any errors being generated by this thread.
        CheckThreadException(oThread)

        oThread.StopThread()

        moListLock.AcquireWriterLock()

        Try
            moThreadList.Remove(oThread)
        Finally
            moListLock.ReleaseWriterLock()
        End Try

    End Sub

    ''' <summary>
    ''' moCheckThread is assigned before StartThread because CheckThread reads its MustStop flag
    ''' from the very start. Safe stop is used, so StopThread sets the flag and joins instead of
    ''' aborting first.
    ''' </summary>
    Private Shared Sub InitializeCheckThread()

        If moCheckThread Is Nothing Then

            moCheckThread = New CThread(msPerfCategory, "CThreadPool.CheckThread", AddressOf CheckThread, True)
            moCheckThread.StartThread()

        End If

    End Sub

    ''' <summary>
    ''' StopThread waits for the checker to leave its loop, which can take up to its 1 s sleep,
    ''' before the field is cleared.
    ''' </summary>
    Private Shared Sub TerminateCheckThread()

        If moCheckThread IsNot Nothing Then
            moCheckThread.StopThread()
            moCheckThread = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Each pass scans the list under the reader lock and collects workers to drop in oList. It
    ''' then takes the writer lock to report and remove them, and sleeps one second. Removals are
    ''' deferred because the list must not change while the reader lock is held. After any ordinary
    ''' exception the outer loop releases the locks, pauses a second and restarts the scan; an abort
    ''' is reset and ends the checker.
    ''' </summary>
    Private Shared Sub CheckThread()

        Dim oThread As CThread
        Dim oList As New ArrayList(50)
        Dim nIndex As Integer
        Dim lDeadTime As Long

        Do While (Not moCheckThread.MustStop)

            Try
                ' TracePoint
                TraceInfo(msPerfCategory, "CheckThread loop (re)started")
                Do While (Not moCheckThread.MustStop)

                    TraceVerbose(msPerfCategory, "Start Checking Threads...")
                    moListLock.AcquireReaderLock()
                    TraceVerbose(msPerfCategory, "Checking {0} Threads...", moThreadList.Count)

                    For nIndex = 0 To moThreadList.Count - 1

                        oThread = CType(moThreadList(nIndex), CThread)

                        If oThread.Thread Is Nothing Then
                            ' Null thread. Not initialized yet.
                            TraceVerbose(msPerfCategory, "Thread removed. Null native thread object.", oThread.Name)
                            oList.Add(oThread)

                        Else

                            Dim oNativeThread As Thread = oThread.Thread
                            TraceVerbose(msPerfCategory, "Checking Thread: {0}", oThread.Name)

                            ' Unstarted workers are neither checked nor removed, stopped ones are
                            ' removed, and running ones that are not sleeping get the heartbeat
                            ' test.
                            If (oNativeThread.ThreadState And ThreadState.Unstarted) = 0 Then
                                If (oNativeThread.ThreadState And ThreadState.Stopped) <> 0 Then
                                    ' Stopped for some reason, schedule it for removal.
                                    oList.Add(oThread)
                                Else

                                    If Not oThread.IsSleeping Then
                                        If oThread.LastRunningTime > 0 Then
                                            ' Check to see if thread is in deadlock state.
                                            lDeadTime = (Now.Ticks - oThread.LastRunningTime) \ 10000000

                                            ' Ticks are 100 ns, so dividing by 10,000,000 gives
                                            ' whole seconds. A heartbeat 45.7 s old gives 45,
                                            ' which exceeds a MaxLockTime of 30 and is logged.
                                            If lDeadTime > mnMaxLockTime Then
                                                Log("{0} - detected possible deadlock (dead for {1} sec).", oNativeThread.Name, lDeadTime)
                                                ' Refreshing the heartbeat after a report means the
                                                ' same stuck worker is reported again only after
                                                ' another MaxLockTime seconds, not on every pass.
                                                oThread.UpdateStats()
                                            Else
                                                TraceVerbose(msPerfCategory, "Thread OK: {0}", oThread.Name)
                                            End If

                                        Else
                                            TraceVerbose(msPerfCategory, "Thread LastRunningTime not set: {0}", oThread.Name)
                                            ' A worker listed before its timestamp was set gets
                                            ' one now, so its first deadlock check counts from
                                            ' this pass.
                                            oThread.UpdateStats()
                                        End If
                                    Else
                                        TraceVerbose(msPerfCategory, "Thread sleeping: {0}", oThread.Name)
                                    End If
                                End If
                            End If

                            oNativeThread = Nothing
                        End If
                    Next nIndex

                    moListLock.ReleaseReaderLock()

                    moListLock.AcquireWriterLock()

                    For nIndex = 0 To oList.Count - 1
                        oThread = CType(oList(nIndex), CThread)
                        ' Inform the end-user of any errors being generated by this thread.
                        CheckThreadException(oThread)
                        ' Remove the thread
                        moThreadList.Remove(oList(nIndex))
                    Next nIndex

                    oList.Clear()
                    moListLock.ReleaseWriterLock()

                    ' The checker's own Sleep marks it as sleeping. The stop flag is checked first
                    ' so shutdown does not wait an extra second.
                    If Not moCheckThread.MustStop Then moCheckThread.Sleep(1000)

                Loop

            Catch oEx As System.Threading.ThreadAbortException
                Try
                    ' Called before the abort is reset, since the pass may have been interrupted
                    ' while holding the reader or writer lock.
                    moListLock.ReleaseAll()
                    ' TracePoint
                    TraceInfo(msPerfCategory, "CheckThread aborted")
                    ' ResetAbort cancels the automatic re-raise of ThreadAbortException, so the
                    ' Exit Do below runs and the final trace line is reached.
                    Thread.ResetAbort()
                Catch oEx2 As Exception
                    LogException(oEx2, False)
                End Try
                Exit Do

            Catch oEx As Exception
                Try
                    moListLock.ReleaseAll()
                    LogException(oEx, False)
                    Thread.Sleep(1000)
                Catch oEx2 As Exception
                    LogException(oEx2, False)
                End Try
            End Try

        Loop

        ' TracePoint
        TraceInfo(msPerfCategory, "CThreadPool.CheckThread stoped.")

    End Sub

    ''' <summary>
    ''' Called with the writer lock held from CheckThread and Terminate, but without it from
    ''' RemoveThread. User aborts recognised by CPriviNix are not logged but still set mbHasErrors.
    ''' </summary>
    Private Shared Sub CheckThreadException(ByVal oThread As CThread)

        ' Each read of oThread.Exception takes that worker's own lock. LastException keeps only
        ' the most recent report, wrapped once more by the pool.
        If oThread.Exception IsNot Nothing Then

            moLastException = New System.Exception("Exception Reported By Thread Pool", oThread.Exception)

            If Not CPriviNix.IsPriviNix(oThread.Exception, enuGardaRix.enuUserAbort) Then
                LogException(oThread.Exception, True)
            End If

            mbHasErrors = True
        End If

    End Sub

    Public Shared Sub TraceInfo(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    End Sub

    Public Shared Sub TraceVerbose(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    End Sub
End Class
