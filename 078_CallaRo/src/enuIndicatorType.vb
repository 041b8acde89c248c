Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("E5E7F391-6723-4E07-BEA1-E0354694499D")> _
Public Enum enuIndicatorType
    ''' <summary>
    ''' Unknown is 0, so an unset indicator has no category. The values 1 to 8 are separate
    ''' categories, not flags.
    ''' </summary>
    enuIndicatorTypeUnknown = 0
    enuIndicatorTypePriceBased = 1
    enuIndicatorTypePriceEnvelope = 2
    enuIndicatorTypeZeroBased = 3
    enuIndicatorTypeOscillator = 4
    enuIndicatorTypeLevel = 5
    enuIndicatorTypeAccumulation = 6
    enuIndicatorTypeCustomFilter = 7
    enuIndicatorTypeVolumeBased = 8
End Enum
