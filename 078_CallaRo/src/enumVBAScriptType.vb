Imports System.Runtime.InteropServices

<Guid("7C94508A-323C-499E-A3BA-3AA4E040538B")>
Public Enum enumVBAScriptType
    enuInvalid
    enuIndicator
    ''' <summary>
    ''' Alias sharing enuIndicator's value of 1; enuSystem continues at 2.
    ''' </summary>
    enuStartEnum = enuIndicator
    enuSystem
    enuStop
    enuFloatFunc
    enuBoolFunc
    enuTechFormula
    enuColorChartsFunc
    enuNamedFormulas
    enuTorbeTo
    enuFilter
    enuTradePlans
    enuMeasurement
    enuSetupFunc
    enuOptionTarget
    enuTradeScopeFloat
    enuTradeScopeBool
    enuDynamicTrendFunc
    enuDSSSignalRankFunc
    enuDSSMarketFilterFunc
    enuAlertFunc
    enuQuickIndicator
    enuITSFilter
    enuITSRank
    enuITSMarketState
    enuSWMarketState
    enuInternalIndicator
    enuNamedFormulaMarketState
    enuNamedFormulaTradeFiltering
    enuNamedFormulaTradeRanking
    ''' <summary>
    ''' Alias for the last real type, so enuAny lands one past it; adding a type after it means
    ''' repointing this alias.
    ''' </summary>
    enuEndEnum = enuNamedFormulaTradeRanking
    enuAny
End Enum
