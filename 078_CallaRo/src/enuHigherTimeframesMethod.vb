Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("3D1C228A-FF66-4BED-85BA-D3EA73ED79FE")> _
Public Enum enuHigherTimeframesMethod
    ''' <summary>
    ''' Numbering is implicit: Invalid 0, Align 1, UsePreviousBar 2, UseCurrentBar 3.
    ''' </summary>
    enuInvalid = 0
    enuAlign
    enuUsePreviousBar
    enuUseCurrentBar
End Enum
