' Defines calculation kinds as Integer values 1 to 12, then adds many extra names for those same
' numbers, so code using any of these names compares equal. The Guid attribute fixes the
' identifier the type carries when it is exposed through COM interop. With Option Strict Off, an
' Integer can be stored in a variable of this type without a cast, so a value outside 1 to 12 is
' not rejected at compile time.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Values start at 1, so a variable that was never set holds 0, which matches no calculation type.
''' </summary>
<Guid("ABC0D5BF-8118-4BA4-BF36-6BA354747333")> _
Public Enum enuDPCalculationType
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines = 2
    enuDPCalculationTypePivotPoints = 3
    enuDPCalculationTypeMedian = 4
    enuDPCalculationTypeSimpleMovAvg = 5
    ''' <summary>
    ''' The values 1 to 12 have no gaps. A new type should take the next free number so existing
    ''' numbers keep their meaning.
    ''' </summary>
    enuDPCalculationTypeCOTNetLongData = 6
    enuDPCalculationTypePointAndFigure = 7
    enuDPCalculationSWLevels = 8
    enuDPCalculationEquityCurve = 9
    enuDPCalculationOptionPLCurve = 10
    enuDPCalculationWildersPivots = 11
    enuDPCalculationDynamicTarget = 12
    ''' <summary>
    ''' Every member from here is an alias. For example, MOVINGAVG and dpclMovingAvg both hold 5 and
    ''' so equal enuDPCalculationTypeSimpleMovAvg. A Select Case that lists two aliases of one value
    ''' only ever runs the first of those cases.
    ''' </summary>
    Average = enuDPCalculationTypeSimpleMovAvg
    CALC_PC1 = enuDPCalculationOptionPLCurve
    calcHiLoPts = enuDPCalculationTypePivotPoints
    CalcType_Wilders_Pivot = enuDPCalculationWildersPivots
    CndNFBullish = enuDPCalculationTypePointAndFigure
    DatabyDate = enuDPCalculationTypeCOTNetLongData
    DP_INDICATOR = enuDPCalculationTypeSimpleMovAvg
    dpCalcPriceAndFigure = enuDPCalculationTypePointAndFigure
    dpclMovingAvg = enuDPCalculationTypeSimpleMovAvg
    dpcPnFReversal = enuDPCalculationTypePointAndFigure
    ecsCalcMovingAvg = enuDPCalculationTypeSimpleMovAvg
    ''' <summary>
    ''' enuDPCalcStochK holds 3, the pivot point value. The values 1, 4, 8 and 9 get no alias at
    ''' all.
    ''' </summary>
    enuDPCalcStochK = enuDPCalculationTypePivotPoints
    enuDPMovingAvg = enuDPCalculationTypeSimpleMovAvg
    enuDTCalc = enuDPCalculationDynamicTarget
    enuPivotArray = enuDPCalculationTypePivotPoints
    ePivotPoints = enuDPCalculationTypePivotPoints
    Fibb_Moving_Average = enuDPCalculationTypeSimpleMovAvg
    ISLETHRESHOLD = enuDPCalculationTypePivotPoints
    IVCalc = enuDPCalculationOptionPLCurve
    LastPriceMoveEx = enuDPCalculationTypePointAndFigure
    MOVINGAVG = enuDPCalculationTypeSimpleMovAvg
    OneBoxReversal = enuDPCalculationTypePointAndFigure
    OptionFinderMultiplier = enuDPCalculationOptionPLCurve
    Peaks_Valleys = enuDPCalculationTypePivotPoints
    PeakTroughs = enuDPCalculationTypePivotPoints
    PeakValleyLineCalculation = enuDPCalculationTypeTrendLines
    picPivotLines = enuDPCalculationTypePivotPoints
    PivotPoints = enuDPCalculationTypePivotPoints
    PointAndFigure = enuDPCalculationTypePointAndFigure
    tDPPeaksAndValleys = enuDPCalculationTypePivotPoints
    tmaFactorVars = enuDPCalculationTypeSimpleMovAvg
    TypePNF = enuDPCalculationTypePointAndFigure
    ZigZagBars = enuDPCalculationTypePivotPoints
    ZigZagHiLo = enuDPCalculationTypePivotPoints
    ZigZagPricePointReversal = enuDPCalculationTypePivotPoints
    ZZIGZAG = enuDPCalculationTypePivotPoints
End Enum
