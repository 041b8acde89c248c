' Classifies list columns into seven kinds numbered 0 to 6, with 0 meaning no class.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("29F54EC5-43FD-4483-BB51-08F48217BEC6")> _
Public Enum enuFLColumnClass
    enucolumnClassNone = 0
    enuColumnClassVisual = 1
    enuColumnClassProfile = 2
    enuColumnClassDatabase = 3
    enuColumnClassIntraday = 4
    enuColumnClassMTSignal = 5
    enuColumnClassOmniVest = 6
End Enum
