' Contract for a progress and status sink that a long job drives. It takes a major step text,
' overall and minor percentages as Single, done and cancel flags, errors, timing and debug
' figures. It can also pause the queue or the data server.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D743D40F-F91C-4761-84D1-5BA66BBCF95F")>
Public Interface IOTProcessStatus
    Sub ProcessError(ByVal sErrorMessage As String)
    Property ProcessMajor() As String
    Property LockProcessMajor() As Boolean
    Property ProcessPercent() As Single
    Property ProcessMinorPercent() As Single
    Property ProcessIsDone() As Boolean
    Property ProcessIsCanceled() As Boolean
    Property ProcessIsCancelable() As Boolean
    Sub CancelProcess()
    Property GameSymbol() As String
    Sub PauseQueue(ByVal bPause As Boolean)
    Sub DoEvents(ByVal bPauseQueue As Boolean)
    Sub PauseDataServer(ByVal bPause As Boolean)
    Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer)
    Sub PatternsTime(ByVal nNumMiliSeconds As Integer)
    Sub DebugStats(ByVal sStats As String)
    Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer)
End Interface
