' Sequential-layout structure with a fixed GUID holding a Single slope and intercept followed by
' five Integer fields, in declared order.
Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential), Guid("C180D4B8-1E91-4127-9719-873E8ECB152C")>
Public Structure tTrendLine
    Public fSlope As Single
    Public fIntercept As Single
    Public nStart As Integer
    Public nBroken As Integer
    Public nStop As Integer
    Public nStopValid As Integer
    Public nValid As Integer
End Structure
