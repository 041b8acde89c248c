Option Strict On
Option Explicit On

''' <summary>
''' Names the engine's files use that stand in no folder, written for this project from their
''' callers: the ProgID prefixes of the script plottables (those of 099's CIDE, which makes the
''' ProgIDs), the flag of an order whose stops all execute, the side of a hedge's strike; and how
''' a critical fault is reported.
''' </summary>
Friend Module modEngineConstants
    Friend Const gksVBAIndicator As String = CALMEVIA.CIDE.VBAINDICATORID
    Friend Const gksVBAQuickIndicator As String = CALMEVIA.CIDE.VBAQUICKINDICATORID
    Friend Const gksVBAInternalIndicator As String = CALMEVIA.CIDE.VBAINTERNALINDICATORID
    Friend Const gksVBASystem As String = CALMEVIA.CIDE.VBASYSTEMID
    Friend Const gksVBAStop As String = CALMEVIA.CIDE.VBASTOPID
    Friend Const gksVBAFilter As String = CALMEVIA.CIDE.VBAFILTERID
    Friend Const gksVBAMeasurement As String = CALMEVIA.CIDE.VBAMEASUREMENTID

    ''' <summary>
    ''' A fault that leaves the engine unusable (a library of the installation missing): logged, and
    ''' thrown to the host that is starting the engine
    ''' </summary>
    Friend Sub CriticalError(ByVal sMessage As String)
        CallaRo.modOTError.Log("Critical error: {0}", sMessage)
        Throw New ApplicationException(sMessage)
    End Sub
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
