Option Strict On
Option Explicit On

''' <summary>
''' Names the engine's files use that stand in no folder, written for this project from their
''' callers: the ProgID prefixes of the script plottables (those of 099's CIDE, which makes the
''' ProgIDs), the flag of an order whose stops all execute, and the side of a hedge's strike.
''' </summary>
Friend Module modEngineConstants
    Friend Const gksVBAIndicator As String = CALMEVIA.CIDE.VBAINDICATORID
    Friend Const gksVBAQuickIndicator As String = CALMEVIA.CIDE.VBAQUICKINDICATORID
    Friend Const gksVBAInternalIndicator As String = CALMEVIA.CIDE.VBAINTERNALINDICATORID
    Friend Const gksVBASystem As String = CALMEVIA.CIDE.VBASYSTEMID
    Friend Const gksVBAStop As String = CALMEVIA.CIDE.VBASTOPID
    Friend Const gksVBAFilter As String = CALMEVIA.CIDE.VBAFILTERID
    Friend Const gksVBAMeasurement As String = CALMEVIA.CIDE.VBAMEASUREMENTID
End Module

''' <summary>An order's exit execution: all its stops execute (every exit bit set)</summary>
Friend Enum enuSystemStopPoint
    ssExecAllStops = PelviLix.modSignals.SIG_EXIT_MASK
End Enum

''' <summary>Where a hedge's option strike stands: below (Low) or above (High) the price</summary>
Public Enum enuProtectionAboveBellowType
    Low
    High
End Enum
