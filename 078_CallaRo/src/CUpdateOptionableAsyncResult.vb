' Tracks one pending optionable update request as an IAsyncResult. Whoever performs the update
' stores any failure in Exception, then calls SignalCompletion or SignalCompletionSynchronous.
' Either call sets the completed flag and the wait handle together under the write lock.
' InvokeCallback can then hand this object to the caller's callback. Callers poll IsCompleted or
' wait on AsyncWaitHandle, and then call CheckForError, which rethrows the stored exception.
' Exception must be set before signalling, or a released waiter can run CheckForError before the
' failure is recorded.
Option Explicit On
Option Strict On

Imports System.Threading

Public Class CUpdateOptionableAsyncResult
    Implements IAsyncResult


    ' Fields set at construction which never change while
    ' operation is pending
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As CallaRo.enuSymbolType
    Private moState As Object
    Private moCallback As CallaRo.IOptionsDataManager.UpdateOptionableAsyncCallback

    ' Fields set when operation completes
    Private mbCompleted As Boolean
    Private mbCompletedSynchronous As Boolean
    Private moWaitHandle As ManualResetEvent
    Private moException As Exception

    ''' <summary>
    ''' Guards mbCompleted, moWaitHandle and moException. NoRecursion means a thread holding the
    ''' lock cannot enter it again, so no locked section in this class calls another locked member.
    ''' </summary>
    Private moSyncLock As ReaderWriterLockSlim

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal oState As Object, ByVal oCallback As CallaRo.IOptionsDataManager.UpdateOptionableAsyncCallback)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        moCallback = oCallback
        moState = oState
        moSyncLock = New ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion)
        ' A ManualResetEvent stays signalled after Set, so one completion releases every thread
        ' waiting on AsyncWaitHandle, now or later.
        moWaitHandle = New ManualResetEvent(False)
        mbCompleted = False
    End Sub

    Public ReadOnly Property AsyncState() As Object Implements System.IAsyncResult.AsyncState
        Get
            Return moState
        End Get
    End Property

    Public ReadOnly Property AsyncWaitHandle() As System.Threading.WaitHandle Implements System.IAsyncResult.AsyncWaitHandle
        Get
            moSyncLock.EnterReadLock()
            Dim oWaitHandle As WaitHandle = moWaitHandle
            moSyncLock.ExitReadLock()
            Return oWaitHandle
        End Get
    End Property

    Public ReadOnly Property IsCompleted() As Boolean Implements System.IAsyncResult.IsCompleted
        Get
            moSyncLock.EnterReadLock()
            Dim bComplete As Boolean = mbCompleted
            moSyncLock.ExitReadLock()
            Return bComplete
        End Get
    End Property

    Public ReadOnly Property CompletedSynchronously() As Boolean Implements System.IAsyncResult.CompletedSynchronously
        Get
            Return mbCompletedSynchronous
        End Get
    End Property

    Public Sub SignalCompletion()
        moSyncLock.EnterWriteLock()
        mbCompleted = True
        moWaitHandle.Set()
        moSyncLock.ExitWriteLock()
    End Sub

    Public Sub SignalCompletionSynchronous()
        ' Set before SignalCompletion so the flag is already true when waiters are released.
        mbCompletedSynchronous = True
        SignalCompletion()
    End Sub

    Public Property Exception() As Exception
        Get
            ' The getter takes the exclusive lock, so a read waits for, and blocks, every other
            ' locked member.
            moSyncLock.EnterWriteLock()
            Dim oexception As Exception = moException
            moSyncLock.ExitWriteLock()
            Return oexception
        End Get

        Set(ByVal value As Exception)
            moSyncLock.EnterWriteLock()
            moException = value
            moSyncLock.ExitWriteLock()
        End Set
    End Property

    Public Sub CheckForError()
        moSyncLock.EnterReadLock()

        Try
            If moException IsNot Nothing Then

                Throw moException
            End If
        Finally
            ' Releasing in Finally matters because the Throw leaves the method. A read lock left
            ' held would block SignalCompletion and the Exception setter forever.
            moSyncLock.ExitReadLock()
        End Try
    End Sub

    Public Sub InvokeCallback()
        ' The callback is optional, and it runs on whichever thread calls this method.
        If moCallback IsNot Nothing Then
            moCallback.Invoke(Me)
        End If
    End Sub

End Class
