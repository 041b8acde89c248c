Option Strict Off
Option Explicit On

Imports System.Threading

''' <summary>
''' A named reader/writer lock whose waits end after the timeout given at construction. A wait
''' that times out throws ApplicationException, as ReaderWriterLock does.
''' </summary>
Public Class CNSLock

    Private moLock As New ReaderWriterLock
    Private msName As String
    Private mnTimeout As Integer

    ''' <summary>
    ''' sPerfCategory names a performance-counter category; no counters are kept.
    ''' </summary>
    Public Sub New(ByVal sPerfCategory As String, ByVal sName As String, ByVal nTimeout As Integer)
        msName = sName
        mnTimeout = nTimeout
    End Sub

    Public Sub AcquireReaderLock()
        moLock.AcquireReaderLock(mnTimeout)
    End Sub

    Public Sub AcquireWriterLock()
        moLock.AcquireWriterLock(mnTimeout)
    End Sub

    Public Sub ReleaseReaderLock()
        moLock.ReleaseReaderLock()
    End Sub

    Public Sub ReleaseWriterLock()
        moLock.ReleaseWriterLock()
    End Sub

    ''' <summary>
    ''' Releases every lock the calling thread holds, however often it acquired it.
    ''' </summary>
    Public Sub ReleaseAll()
        moLock.ReleaseLock()
    End Sub

    Public ReadOnly Property IsWriterLockHeld() As Boolean
        Get
            Return moLock.IsWriterLockHeld
        End Get
    End Property

End Class
