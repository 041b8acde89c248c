' Defines the numbered script types used to classify VBA scripts, exposed to COM under a fixed
' GUID. The real types run from enuIndicator (1) to enuNamedFormulaTradeRanking (30), bounded by
' the aliases enuStartEnum and enuEndEnum so code can walk or range-check them. enuAny (31) and
' the strategy types enuSignals and enuTrades follow that range. Every member after enuTrades is
' an alias onto one of these values, so many names resolve to the same number.
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed GUID gives the enum a stable COM type identity, so COM clients see the same type
''' across builds.
''' </summary>
<Guid("7C94508A-323C-499E-A3BA-3AA4E040538B")>
Public Enum enumVBAScriptType
    ''' <summary>
    ''' As the first member and with no explicit value, enuInvalid is 0, which is also the default
    ''' of any unassigned field of this type; an uninitialised value therefore reads as invalid.
    ''' </summary>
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
    ''' <summary>
    ''' Counting on implicitly from enuSystem at 2, enuFilter lands on 10 and enuTradePlans on 11,
    ''' the values most of the aliases below map to.
    ''' </summary>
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
    ''' <summary>
    ''' enuInternalIndicator is 26, so enuLists below takes 27.
    ''' </summary>
    enuInternalIndicator
    ' The lists' technical formulas (VBA\Lists\<list>, "#TechnicalFormula"): a type of 099's CIDE
    ' within the range whose directives it reads
    enuLists
    enuNamedFormulaMarketState
    enuNamedFormulaTradeFiltering
    enuNamedFormulaTradeRanking
    ''' <summary>
    ''' Alias for the last real type, so enuAny lands one past it; adding a type after it means
    ''' repointing this alias.
    ''' </summary>
    enuEndEnum = enuNamedFormulaTradeRanking
    ''' <summary>
    ''' Continues from the enuEndEnum alias (30), giving enuAny the value 31.
    ''' </summary>
    enuAny
    ' Script types of their own in 099's CIDE: a strategy's Boolean signals and Float trade scripts
    ' (VBA\Strategies\<strategy>\Boolean and \Float)
    enuSignals
    ''' <summary>
    ''' enuSignals is 32 and enuTrades is 33, so a range test from enuStartEnum to enuEndEnum
    ''' excludes them along with enuAny.
    ''' </summary>
    enuTrades
    ''' <summary>
    ''' Every name from here on reuses an existing value. For example, eSystem, vbaStrategy and SDK
    ''' all equal 2, so a value converted back to text through Enum.ToString or GetName may yield
    ''' any of its aliases; compare by value, not by name.
    ''' </summary>
    ALL = enuAny
    BuyToCloseTargetFormula = enuTradePlans
    ConditionScripts = enuTradePlans
    ConsensusVote = enuSystem
    eAdvisor = enuSystem
    eAPlusPrimitivePlotable = enuIndicator
    eBooleanFunctionScript = enuBoolFunc
    eEngineSDKCore = enuSystem
    eExceptionHandlersManager = enuNamedFormulas
    eExtra = enuSystem
    eFunction = enuFloatFunc
    eIndicator = enuIndicator
    eInternalIndicator = enuInternalIndicator
    eMeasurement = enuMeasurement
    eMultiScaleIndexPlotable = enuIndicator
    enuAlerts = enuAlertFunc
    enuAll = enuAny
    enuColorCharts = enuColorChartsFunc
    enuCriteria = enuFilter
    enuDSSMarketFilters = enuDSSMarketFilterFunc
    enuDSSSignalRanks = enuDSSSignalRankFunc
    enuDynamicTrends = enuDynamicTrendFunc
    enuFilters = enuFilter
    enuIndicators = enuIndicator
    enuITS = enuITSFilter
    enuITSSubRankCondition = enuITSRank
    enuMasterPrimitiveCriteria = enuFilter
    enumBrokerScript = enuTradePlans
    enumStrategyFunction = enuSystem
    enuNamedFormulaFiltering = enuNamedFormulaTradeFiltering
    enuNamedFormulaSignalRanking = enuNamedFormulaTradeRanking
    enuOmniTools = enuNamedFormulas
    enuOptionTargets = enuOptionTarget
    enuSetups = enuSetupFunc
    enuStops = enuStop
    enuStrategyWizard = enuSystem
    enuSystems = enuSystem
    enuTechnicalFormula = enuTechFormula
    enuTechnicalScripts = enuLists
    enuTemp = enuFloatFunc
    enuTempShort = enuFloatFunc
    enuTradeScopesBoolen = enuTradeScopeBool
    enuTradeScopesFloat = enuTradeScopeFloat
    ''' <summary>
    ''' enuUnknown equals enuAny (31), not enuInvalid (0), so an unknown type compares equal to
    ''' "any".
    ''' </summary>
    enuUnknown = enuAny
    enuVBAScriptTypeFunctions = enuFloatFunc
    eOscillatorPlotable = enuIndicator
    eParsingEngine = enuNamedFormulas
    ePlotable = enuIndicator
    ePreFilter = enuFilter
    ePriceStudy = enuStop
    ePrimitivePlotable = enuIndicator
    eQuickIndicator = enuQuickIndicator
    eReversalDot = enuSystem
    eSandBox = enuNamedFormulas
    eScriptType_FloatFunction = enuFloatFunc
    eScriptType_Indicator = enuIndicator
    eSignal = enuSystem
    eStop = enuStop
    eSystem = enuSystem
    eSystemHelper = enuSystem
    eSystemRestRules = enuSystem
    eTradePlan = enuTradePlans
    eTradePlanCondition = enuTradePlans
    evstDSSMarketFilter = enuDSSMarketFilterFunc
    knMarketStateScript = enuITSMarketState
    knScript = enuNamedFormulas
    knTradeFilteringScript = enuNamedFormulaTradeFiltering
    knTradeRankingScript = enuNamedFormulaTradeRanking
    modMarketState = enuITSMarketState
    modNamedFormulas = enuNamedFormulas
    modStrictTradeFiltering = enuNamedFormulaTradeFiltering
    modTradeRanking = enuNamedFormulaTradeRanking
    neuIndicator = enuIndicator
    ''' <summary>
    ''' neuLast is bound to enuEndEnum rather than to a member directly, so it stays at 30 and moves
    ''' with enuEndEnum whenever that alias is repointed.
    ''' </summary>
    neuLast = enuEndEnum
    neuList = enuFilter
    neuMeasurement = enuMeasurement
    neuOrder = enuTradePlans
    neuStop = enuStop
    neuStrategy = enuSystem
    neuSystem = enuSystem
    object_SystemID = enuSystem
    PatternSystem = enuSystem
    SDK = enuSystem
    SignalRank = enuDSSSignalRankFunc
    StateCriteria = enuFilter
    techFilter = enuFilter
    techRanker = enuDSSSignalRankFunc
    TradeFilter = enuFilter
    vbaAddIn = enuNamedFormulas
    vbaBroker = enuTradePlans
    vbaChart = enuIndicator
    vbaCustom = enuNamedFormulas
    vbaFormula = enuTechFormula
    vbaFunction = enuFloatFunc
    vbaGraphsInitializeScript = enuNamedFormulas
    vbaGraphsTerminateScript = enuNamedFormulas
    vbaIndicator = enuIndicator
    VBAMeasurement = enuMeasurement
    vbaMiscScript = enuNamedFormulas
    vbaPaperTrading = enuTradePlans
    vbaRuleOrder = enuTradePlans
    vbaStop = enuStop
    vbaStrategy = enuSystem
    vbastSystem = enuSystem
    vbastTechnicalFormula = enuTechFormula
    vbaStudy = enuIndicator
    vbaTechAnalysis = enuIndicator
    vbaTradingStrategy = enuSystem
    vsNamedFormula = enuNamedFormulas
    XEIND = enuIndicator
    XFILT = enuFilter
    XIND = enuIndicator
    XXFILTXX = enuFilter
End Enum
