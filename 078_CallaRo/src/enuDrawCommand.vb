' Numbers drawing commands 0 to 37 with no gaps and no shared values, so a command can be stored
' or compared as a plain integer.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("B11AD95B-F812-4718-8CC5-7578FC4BC6AA")> _
Public Enum enuDrawCommand
    ''' <summary>
    ''' Zero is the pointer command, which is also the value an unset variable of this type holds.
    ''' </summary>
    enuDrawPointer = 0
    enuDrawSupport = 1
    enuDrawRay = 2
    enuDrawLine = 3
    enuDrawSegment = 4
    enuDrawAlert = 5
    enuDrawEights = 6
    enuDrawFibonacciRetracement = 7
    enuDrawRewardRisk = 8
    enuDrawText = 9
    enuDrawLongSignal = 10
    enuDrawShortSignal = 11
    enuDrawReinforcingLongSignal = 12
    enuDrawReinforcingShortSignal = 13
    enuDrawDelete = 14
    enuDrawPriceMagnet = 15
    enuDrawProp = 16
    enuDrawPublish = 17
    enuDrawFulcrum = 18
    ''' <summary>
    ''' Values 19 to 23 lack the Draw prefix but continue the same unbroken numbering.
    ''' </summary>
    enuRegressionChannel = 19
    ''' <summary>
    ''' These numbers do not line up with enuGraphType: Pitchfork is 20 here but 19 there, so a draw
    ''' command cannot simply be cast to a graph type.
    ''' </summary>
    enuPitchfork = 20
    enuFibonacciArc = 21
    enuGannFan = 22
    enuTironeLevels = 23
    enuDrawCycleLines = 24
    enuDrawFibonacciExt = 25
    enuDrawArc = 26
    enuDrawEllipse = 27
    enuDrawRectangle = 28
    enuDrawParallelLines = 29
    enuDrawVLine = 30
    enuDrawArrow = 31
    enuDrawTarget = 32
    enuDrawInRange = 33
    enuDrawOutRange = 34
    enuDrawSineWave = 35
    enuDrawSupResAlert = 36
    enuDrawEightsAlert = 37
End Enum
