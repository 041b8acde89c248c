' Contract for a background job that is polled for pending state and progress, can be cancelled,
' and yields an untyped result.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("1A64EE0F-706A-450A-9D9D-2D8A00DFB3D5")>
Public Interface IOTProcess

    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult As Object
    ReadOnly Property PercentDone As Short

End Interface
