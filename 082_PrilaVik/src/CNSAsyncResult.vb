' Tracks completion of an asynchronous operation through the standard IAsyncResult interface. A
' completion flag, a ManualResetEvent and a stored exception sit behind one CNSLock. The worker
' stores any failure in Exception, calls SignalCompletion and then InvokeCallback. The consumer
' waits on AsyncWaitHandle or polls IsCompleted, then calls CheckForError to rethrow that failure
' on its own thread.
Imports System.Threading
Imports PelviLix

Public Class CNSAsyncResult : Implements IAsyncResult

	Private moState As Object
	Private moCallback As AsyncCallback
	Private mbCompleted As Boolean
	Private mbCompletedSynchronous As Boolean
	Private moWaitHandle As ManualResetEvent
	Private moException As Exception

	Private moSyncLock As CNSLock

	Public Sub New(oState As Object, oCallback As AsyncCallback)

		moCallback = oCallback
		moState = oState
		moSyncLock = New CNSLock("", "NSAsyncResult", 10000)

		moSyncLock.AcquireWriterLock()
		Try
			' The event starts unsignalled, so a wait on AsyncWaitHandle blocks until
			' SignalCompletion runs.
			moWaitHandle = New ManualResetEvent(False)
			mbCompleted = False
		Finally
			moSyncLock.ReleaseWriterLock()
		End Try
	End Sub

#Region " IAsyncResult implementation "

	Public ReadOnly Property AsyncState As Object Implements IAsyncResult.AsyncState
		Get
			Return moState
		End Get
	End Property

	Public ReadOnly Property AsyncWaitHandle As WaitHandle Implements IAsyncResult.AsyncWaitHandle
		Get
			moSyncLock.AcquireReaderLock()
			Dim oRet = moWaitHandle
			moSyncLock.ReleaseReaderLock()
			Return oRet
		End Get
	End Property

	Public ReadOnly Property IsCompleted As Boolean Implements IAsyncResult.IsCompleted
		Get
			moSyncLock.AcquireReaderLock()
			Dim oRet = mbCompleted
			moSyncLock.ReleaseReaderLock()
			Return oRet
		End Get
	End Property

	Public ReadOnly Property CompletedSynchronously As Boolean Implements IAsyncResult.CompletedSynchronously
		Get
			' Read without the lock; SignalCompletionSynchronous sets it before signalling
			' completion.
			Return mbCompletedSynchronous
		End Get
	End Property

	''' <summary>
	''' The flag is set before the handle under one writer lock, so a waiter woken by the handle
	''' always sees IsCompleted as True. The ManualResetEvent stays set and releases every waiter.
	''' </summary>
	Public Sub SignalCompletion()
		moSyncLock.AcquireWriterLock()
		mbCompleted = True
		moWaitHandle.Set()
		moSyncLock.ReleaseWriterLock()
	End Sub

	Public Sub SignalCompletionSynchronous()
		mbCompletedSynchronous = True
		SignalCompletion()
	End Sub

#End Region

	Public Property Exception As Exception
		Get
			moSyncLock.AcquireWriterLock()
			Dim oEx = moException
			moSyncLock.ReleaseWriterLock()
			Return oEx
		End Get
		Set(value As Exception)
			moSyncLock.AcquireWriterLock()
			moException = value
			moSyncLock.ReleaseWriterLock()
		End Set
	End Property

	Public Sub CheckForError()
		moSyncLock.AcquireReaderLock()
		Try
			If moException IsNot Nothing Then
				' The stored exception is rethrown as is, and the Finally still releases the
				' reader lock.
				Throw moException
			End If
		Finally
			moSyncLock.ReleaseReaderLock()
		End Try
	End Sub

	Public Sub InvokeCallback()
		If moCallback IsNot Nothing Then
			' Runs on the thread that calls InvokeCallback and passes this object, so the callback
			' can hand it to an End method.
			moCallback.Invoke(Me)
		End If
	End Sub

End Class
