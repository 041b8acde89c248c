' Numbers nine indicator categories, 0 to 8, then maps a long list of alias names onto them, each
' alias taking exactly one category's number. Because aliases are plain equal values, a check
' against enuIndicatorTypeOscillator also matches Stochastic, Volatility or Custom. The Guid
' attribute fixes the COM identifier of the type. Option Strict Off lets an Integer be stored in a
' variable of this type without a cast.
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
    ''' <summary>
    ''' ZeroBased (3) and Accumulation (6) get no alias below, so they are reached only by their own
    ''' names.
    ''' </summary>
    enuIndicatorTypeZeroBased = 3
    enuIndicatorTypeOscillator = 4
    enuIndicatorTypeLevel = 5
    enuIndicatorTypeAccumulation = 6
    enuIndicatorTypeCustomFilter = 7
    enuIndicatorTypeVolumeBased = 8
    ''' <summary>
    ''' Every member from here is an alias. Converting one of these values to text may give any name
    ''' that shares it, so a value of 4 need not print as enuIndicatorTypeOscillator.
    ''' </summary>
    BarOverlay = enuIndicatorTypePriceBased
    BinaryLibrary = enuIndicatorTypeCustomFilter
    BoolIndicator = enuIndicatorTypeCustomFilter
    CAT_PRICE_OVERLAY = enuIndicatorTypePriceBased
    CAT_VOLUME = enuIndicatorTypeVolumeBased
    CAT_VOLUME_OSCL = enuIndicatorTypeVolumeBased
    ChartIndicator = enuIndicatorTypeOscillator
    CshowProfit = enuIndicatorTypePriceBased
    Custom = enuIndicatorTypeOscillator
    CycleIndicator = enuIndicatorTypeOscillator
    eBoth = enuIndicatorTypeOscillator
    eINDCustomIndicator = enuIndicatorTypePriceBased
    ENTRYFILTER = enuIndicatorTypeCustomFilter
    enuIndTypeTimingIndicator = enuIndicatorTypePriceBased
    enuIndTypeTradingSystem = enuIndicatorTypePriceBased
    enuLongShort = enuIndicatorTypePriceBased
    ''' <summary>
    ''' Seven aliases resolve to 0, the same as an unset variable, so they cannot be told apart from
    ''' a missing category.
    ''' </summary>
    enuOther = enuIndicatorTypeUnknown
    enuTechnical = enuIndicatorTypeOscillator
    eOscillator = enuIndicatorTypeOscillator
    ePrice = enuIndicatorTypePriceBased
    eVolume = enuIndicatorTypeVolumeBased
    FundamentalData = enuIndicatorTypeUnknown
    Generic = enuIndicatorTypeOscillator
    indDIRECT_TREND = enuIndicatorTypePriceBased
    indFUTURES = enuIndicatorTypeUnknown
    Indicator = enuIndicatorTypeOscillator
    IndicatorOnPrice = enuIndicatorTypePriceBased
    indTECHNICAL = enuIndicatorTypeOscillator
    iOscillator = enuIndicatorTypeOscillator
    ''' <summary>
    ''' iPass and TREND_SUPPPORT_RESISTANCE are the only aliases for 2, and itVoteLine and Spacing
    ''' are the only ones for 5.
    ''' </summary>
    iPass = enuIndicatorTypePriceEnvelope
    iPrice = enuIndicatorTypePriceBased
    itFloatingIndicatorWithScaleLine = enuIndicatorTypeOscillator
    itMOV_AVG = enuIndicatorTypePriceBased
    itOVERBOUGHT_OVERSOLD = enuIndicatorTypeOscillator
    itPriceIndicatorWithPriceScale = enuIndicatorTypePriceBased
    itVOLATILITY = enuIndicatorTypeOscillator
    itVOLUME = enuIndicatorTypeVolumeBased
    itVoteLine = enuIndicatorTypeLevel
    iVolume = enuIndicatorTypeVolumeBased
    kBasic = enuIndicatorTypeOscillator
    Line = enuIndicatorTypePriceBased
    ''' <summary>
    ''' The square brackets here and on [Optional] escape reserved words so they can serve as member
    ''' names. This one is 1 and [Optional] is 4.
    ''' </summary>
    [Long] = enuIndicatorTypePriceBased
    mcIndicator = enuIndicatorTypePriceBased
    Momentum = enuIndicatorTypeOscillator
    MultiChartEx = enuIndicatorTypeOscillator
    MultiData = enuIndicatorTypeOscillator
    mxdCIndicators = enuIndicatorTypeOscillator
    NoDisplay = enuIndicatorTypeUnknown
    Normal = enuIndicatorTypeOscillator
    ntTrendOverlay = enuIndicatorTypePriceBased
    [Optional] = enuIndicatorTypeOscillator
    Oscillator = enuIndicatorTypeOscillator
    Other = enuIndicatorTypeUnknown
    Overlay = enuIndicatorTypePriceBased
    PlotIndicator = enuIndicatorTypeOscillator
    Price = enuIndicatorTypePriceBased
    PriceBasedOscillator = enuIndicatorTypeOscillator
    PriceData = enuIndicatorTypePriceBased
    PriceIndicator = enuIndicatorTypePriceBased
    PriceOverlay = enuIndicatorTypePriceBased
    Rank = enuIndicatorTypeOscillator
    Separate0to100Window = enuIndicatorTypeOscillator
    SeparateWindow = enuIndicatorTypeOscillator
    SeparateWindowCustomScale = enuIndicatorTypeOscillator
    Spacing = enuIndicatorTypeLevel
    StandardIndicator = enuIndicatorTypeOscillator
    Stochastic = enuIndicatorTypeOscillator
    Subgraph = enuIndicatorTypeOscillator
    Technical = enuIndicatorTypeOscillator
    Time_SeriesMovement = enuIndicatorTypeOscillator
    Trend = enuIndicatorTypePriceBased
    TREND_SUPPPORT_RESISTANCE = enuIndicatorTypePriceEnvelope
    TrendIndicator = enuIndicatorTypePriceBased
    Unusual = enuIndicatorTypeUnknown
    Value = enuIndicatorTypeUnknown
    Volatility = enuIndicatorTypeOscillator
    Volume = enuIndicatorTypeVolumeBased
End Enum
