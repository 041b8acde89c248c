' Numbers graph object kinds 0 to 37 with no gaps, 0 meaning other; only enuGTPatternPlot reuses
' an existing value.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D9BE5D33-357B-4453-8AE9-91C19BBB6A29")> _
Public Enum enuGraphType
    enuGraphTypeOther = 0
    enuGraphTypeText = 1
    enuGraphTypeLine = 2
    enuGraphTypeSegment = 3
    enuGraphTypeRay = 4
    enuGraphTypeSupport = 5
    enuGraphTypeSystem = 6
    enuGraphTypeEights = 7
    enuGraphTypeAlert = 8
    enuGraphTypeSignalsArray = 9 'Obsolete. New graph type is please next MIS
    enuGraphTypeSignal = 10
    enuGraphTypeZigZag = 11
    enuGraphTypeFibonacciRetracement = 12
    enuGraphTypeRewardRisk = 13
    enuGraphTypePatternAssistant = 14
    enuGraphTypeChart = 15
    enuGraphTypeEquityCurve = 16
    enuGraphTypeFulcrum = 17
    enuGraphTypeStrategyFinderCurve = 18
    ''' <summary>
    ''' Pitchfork is 19 here but 20 in enuDrawCommand, and Rectangle is 26 here but 28 there, so
    ''' converting between the two types needs an explicit mapping.
    ''' </summary>
    enuGraphTypePitchfork = 19
    enuGraphTypeRegressionChannel = 20
    enuGraphTypeFibonacciArc = 21
    enuGraphTypeGannFan = 22
    enuGraphTypeTironeLevels = 23
    enuGraphTypeCycleLines = 24
    enuGraphTypeFibonacciExt = 25
    enuGraphTypeRectangle = 26
    enuGraphTypeEllipse = 27
    enuGraphTypeArc = 28
    enuGraphTypeParallelLines = 29
    enuGraphTypeArrow = 30
    enuGraphTypeVLine = 31
    enuGraphTypeTarget = 32
    enuGraphTypeInsideRange = 33
    enuGraphTypeOutsideRange = 34
    enuGraphTypeSineWave = 35
    ''' <summary>
    ''' SignalWithStops and the legend at 37 drop the enuGraphType prefix but keep the numbering
    ''' unbroken.
    ''' </summary>
    enuGraphSignalWithStops = 36
    eztgtLegend = 37
    ''' <summary>
    ''' Alias of PatternAssistant, value 14.
    ''' </summary>
    enuGTPatternPlot = enuGraphTypePatternAssistant
End Enum
