' Defines values 0 to 4, with enuInvalid at 0, followed by alias names that each take one of those
' numbers. The Guid attribute fixes the COM identifier of the type.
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
    ''' <summary>
    ''' Set explicitly to 4, one past enuUseCurrentBar, so it does not collide with an implicit
    ''' value. No alias below uses it.
    ''' </summary>
    enuSecondCrossOrNoCross = 4
    AlignHigherTimeframes = enuAlign
    AlignSignalTimestamps = enuAlign
    AlignTimeframeIntervals = enuAlign
    CarryForward = enuAlign
    DelayedUpdate = enuUsePreviousBar
    Dynamic = enuUseCurrentBar
    eAlign = enuAlign
    eDetachedDuplicate = enuAlign
    enuDynamic = enuUseCurrentBar
    enuStrict = enuUsePreviousBar
    htmPREVFULLBAR = enuUsePreviousBar
    htmTRANSPOSENEXT = enuAlign
    htPartialSum = enuAlign
    IM_Entering = enuUsePreviousBar
    IM_Filtering = enuAlign
    IM_Ignore = enuInvalid
    None = enuInvalid
    Previous = enuUsePreviousBar
    RT_TradingSystem_Filtering_Method = enuAlign
    UseFormingBar = enuUseCurrentBar
    UsePreviousFullBar = enuUsePreviousBar
End Enum
