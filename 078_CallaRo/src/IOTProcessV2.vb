' Same members as IOTProcess, plus a StatusMessage text to go with PercentDone.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("69B2CE06-1D9D-4DE4-B18D-1C1E549859D6")>
Public Interface IOTProcessV2

    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult As Object
    ReadOnly Property PercentDone As Short
    ReadOnly Property StatusMessage As String

End Interface
