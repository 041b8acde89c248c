Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
''' <summary>
''' The GUID fixes this interface's COM identity. Keep it, and the member order, stable for COM
''' clients already bound to it.
''' </summary>
<System.Runtime.InteropServices.Guid("319DC656-0E25-4024-9276-6F18D1D3940E")> _
Public Interface INorriVo
    'Exit calculations
    Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)
    ''' <summary>
    ''' The advisor arrays are ByRef, so the implementation can resize or replace the caller's
    ''' arrays, not just write into them.
    ''' </summary>
    Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

    '3) Signal options
    Property UseClosePrice() As Boolean
    ''' <summary>
    ''' No values are given, so the members number 0 to 3 in declaration order. Inserting or
    ''' reordering members changes any value already stored or passed across COM.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("C85E4B85-1C3D-420D-BFF6-F6C407E5A609")> _
    Enum enuEntryCalcOptions
        enuHighLow
        enuClose
        enuEntry
        enuOpen
        ActualFill = enuEntry
        ATO_NEXT_BAR_OPEN_PRICE = enuOpen
        AveragePrice = enuEntry
        BreakoutCurrent = enuHighLow
        Close = enuClose
        CloseBarBefore = enuClose
        CloseCurrent = enuClose
        CloseSignalDay = enuClose
        cndEitherEntry = enuEntry
        Current = enuEntry
        CurrentClose = enuEntry
        CurrentOpen = enuOpen
        eBarCloseOnEntryBar = enuClose
        eceLastClose = enuClose
        eceLastLow = enuHighLow
        eceLastOpen = enuOpen
        eceStopLimit = enuEntry
        ecoBasedOnOppositeMarketEntryPrice = enuEntry
        ecoClosePoint = enuClose
        ecoEntryBar = enuEntry
        ecoHighLowPoint = enuHighLow
        ecoOpenPoint = enuOpen
        ecoTradeOrLimitPoint = enuEntry
        ecoTradePoint = enuEntry
        eCurrentClose = enuEntry
        eCurrentOpen = enuOpen
        eEntryCalcClose = enuClose
        eLastClose = enuClose
        eLastHighLow = enuHighLow
        EntryBar = enuHighLow
        EntryBarClose = enuClose
        EntryDateIncluded = enuEntry
        EntryOpen = enuOpen
        EntryPrice = enuEntry
        EntryValue = enuEntry
        enuEntryOnStopDate = enuEntry
        enuEntryPriceDayOpen = enuOpen
        enuEntryToClose = enuHighLow
        enuEntryToEntryPrice = enuEntry
        enuEntryToPriorClose = enuClose
        enuOptions_option1 = enuEntry
        eObsolete3 = enuOpen
        EvalOnClose = enuEntry
        EvalOnNextOpen = enuOpen
        EvalOnSignalClose = enuHighLow
        EvalOnThreshold = enuClose
        ExitPrice = enuHighLow
        FromEntry = enuEntry
        HighLow = enuHighLow
        IncludeEntryPrice = enuEntry
        IntrabarPrice = enuEntry
        kClose = enuClose
        kEntry = enuEntry
        kHighOrLow = enuHighLow
        kOpen = enuOpen
        LastClose = enuClose
        LastExtreme = enuHighLow
        mcCurrentEntryDayClose = enuEntry
        mcNextEntryDayOpen = enuOpen
        mcPreviousDayClose = enuClose
        mcPreviousDayHighLow = enuHighLow
        NextBar = enuOpen
        NextDayOpen = enuClose
        Open = enuOpen
        OpenBar = enuOpen
        OpenCurrent = enuOpen
        OpenNextBar = enuOpen
        OpenNextDay = enuOpen
        Optimize = enuEntry
        PositionValue = enuEntry
        PriorBarExtreme = enuHighLow
        PriorClose = enuClose
        SameDayOpen = enuOpen
        SignalBar = enuHighLow
        SignalDayExtreme = enuHighLow
        ThruTick = enuEntry
        Touch = enuEntry
        TradeEstimate = enuEntry
        UseEntryPrice = enuEntry
        WorstCase = enuHighLow
    End Enum
    Property Unit() As enuPriceUnit
    Property EntryCalcOption() As enuEntryCalcOptions
    Property Term() As enuTerm
    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean

    'Common properties, methods to all stops
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
    ReadOnly Property PriceBased() As Boolean
    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean
    ReadOnly Property AlwaysBelow() As Boolean
    ReadOnly Property AlwaysAbove() As Boolean

    ''' <summary>
    ''' TypeExitInfo is a value type passed ByRef to CalculateExit, so results land in the caller's
    ''' own copy. A copy taken before the call will not see them.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("E7B3F944-343E-452B-8021-AE51F13D7ACD")> _
    Structure TypeExitInfo
        Dim nExitBar As Integer          'Bar when the exit occurs.
        Dim nSigExit As enuStops         'Signal to place for exit.
        Dim fCurrentLossLevel As Single  'Current Entry Price
        Dim fNextLossLevel As Single     'Price next bar if calculations are not affected by extremities of bars.
        Dim fCurrentProfitLevel As Single  'Current Entry Price
        Dim fNextProfitLevel As Single     'Price next bar if calculations are not affected by extremities of bars.
        Dim fThreshold As Single         'Previously, this was not accurate with certain stops that
        'change their thresholds daily (eg. breakeven stop). The threshold would always
        'show one day behind the current price. To solve this, a double keying of the stop
        'was needed. Threshold replaces the Next/Current levels if the others are not used
        'for calculations. This is needed for all stops in order to solve the compounding
        'interest for stops in Budget:K system. 
        Dim bActive As Boolean            'The stop is active
        Dim nActiveBar As Integer        'Bar on which the stop becomes active.
        Dim bDirection As Boolean         '(When bars are positive) Stops go up or down depending on the direction of the bar signal.
    End Structure

    ReadOnly Property StopLossType() As Boolean

End Interface
