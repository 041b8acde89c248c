' Defines shared enums and plain value structures, each with a fixed Guid for COM interop. Many
' enums give several alias names to one number, so a value converted to text may show any of its
' aliases, and code cannot tell which alias was meant. The structures hold fields only, with no
' logic; MarshalAs attributes fix how strings and Booleans cross interop: BStr for strings,
' VariantBool as the 16-bit COM Boolean and Bool as the 4-byte Win32 BOOL. Being value types, they
' are copied on assignment, but arrays, lists and objects inside a copy still point at the same
' instances.
Imports CallaRo.SystemCommon.Interfaces
Imports System.Runtime.InteropServices

#Region "Enums"
''' <summary>
''' Positional: enuDefineSingleSymbolAllocation is 0 and is what a zeroed field holds.
''' </summary>
<Guid("9269B64E-1FFA-4096-B2B5-0E3683E88B27")>
Public Enum enuAllocationMode
    enuDefineSingleSymbolAllocation
    ''' <summary>
    ''' enuDefineBuyingPower takes 1, and enuPercentageOfEquity and TotalEquity are aliases of that
    ''' same 1, so the enum has only two distinct values.
    ''' </summary>
    enuDefineBuyingPower
    enuPercentageOfEquity = enuDefineBuyingPower
    TotalEquity = enuDefineBuyingPower
End Enum

<Guid("B64B62AC-9332-469B-BC7B-A936EE9BAF08")>
Public Enum enuCommissionReference
    ''' <summary>
    ''' Starts at 1, so 0 is not a member. enuTrade here is 2, but enuNuggetBasis.enuTrade is 0,
    ''' so always qualify.
    ''' </summary>
    enuShareContract = 1 'Commanty, Futures, Forex
    enuTrade = 2
    ''' <summary>
    ''' kBothCrossing at 3 and MarketValue at 4 have no aliases; every alias below maps to either 1
    ''' or 2.
    ''' </summary>
    kBothCrossing = 3
    MarketValue = 4
    comContract = enuShareContract
    comShare = enuShareContract
    comTrade = enuTrade
    Dollars = enuTrade
    enuCRGeneral = enuTrade
    Share = enuShareContract
    Shares = enuShareContract
    Transaction = enuTrade
    Unit = enuShareContract
End Enum

<Guid("676F7FF9-176F-4208-8A56-4FDAFE87CEE7")>
Public Enum enuSlippageReference
    ''' <summary>
    ''' enuPercentage is 0 and enuTicks is 1.
    ''' </summary>
    enuPercentage
    enuTicks
End Enum

<Guid("E6A4614E-B172-4DCE-9943-D2396BA2DA41")>
Public Enum enuHistVolType
    ''' <summary>
    ''' Positional: ENU_N_D_VOL is 0 and ENU_ANN_STD_CC is 1, so a zeroed field selects ENU_N_D_VOL.
    ''' </summary>
    ENU_N_D_VOL
    ENU_ANN_STD_CC
End Enum

<Guid("0B26D7EB-EA09-4A90-8B4E-F2AFF328D4EC")>
Public Enum enuOptionStrategy
    ''' <summary>
    ''' enuOptionStrategyNone is 0, so a zeroed value means no strategy. Append new strategies
    ''' at the end so existing numbers keep their meaning.
    ''' </summary>
    enuOptionStrategyNone
    ''' <summary>
    ''' CoveredCall is 1 and each later member counts up by one, ending with
    ''' enuOptionStrategyCalendarCondor at 16; there is no Last alias, so a loop bound must name
    ''' that member.
    ''' </summary>
    enuOptionStrategyCoveredCall
    enuOptionStrategyLongCalls
    enuOptionStrategyShortCalls
    enuOptionStrategyLongCallSpreads
    enuOptionStrategyShortCallSpreads
    enuOptionStrategyCalendarCallSpreads
    enuOptionStrategyLongPutSpreads
    enuOptionStrategyShortPutSpreads
    enuOptionStrategyCalendarPutSpreads
    enuOptionStrategyLongStraddles
    enuOptionStrategyShortStraddles
    enuOptionStrategyCalendarStraddle
    enuOptionStrategyButterFly
    enuOptionStrategyCalendarButterFly
    enuOptionStrategyCondor
    enuOptionStrategyCalendarCondor


End Enum

<Guid("9989ACDB-BB84-4EF6-AB86-83DD532CD1ED")>
Public Enum enuWorkstationMode
    ''' <summary>
    ''' Positional: enuModeFocusList is 0 and enuModeOptions 5.
    ''' </summary>
    enuModeFocusList
    ''' <summary>
    ''' Counting on from 0: GroupTrader is 1, EliteTrader 2, Monitors 3 and FuturesModeling 4.
    ''' </summary>
    enuModeGroupTrader
    enuModeEliteTrader
    enuModeMonitors
    enuModeFuturesModeling
    enuModeOptions
End Enum


<Guid("22AA4D0E-6EBE-491F-8FC3-76778A9F8279")>
Public Enum enuSessionControlCommand
    ''' <summary>
    ''' Positional, 0 to 3; reordering changes the command each number selects.
    ''' </summary>
    enuSessionControlCommandStartUpgradedSession
    enuSessionControlCommandStopUpgradedSession
    enuSessionControlCommandQueryProgramRunning
    enuSessionControlCommandShowOrionChart
End Enum


<Guid("B2AD6F5A-5825-45FF-BBD4-A37A805FF187")>
Public Enum enuCalculationType
    ''' <summary>
    ''' Value 1 has no name. A loop from 0 to 4 meets one value that is not a member.
    ''' </summary>
    enuCalculationTypeHitRate = 0
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
    ''' <summary>
    ''' enuOptNumTrades supplies value 1, so 0 to 5 are all members: HitRate 0, OptNumTrades 1, APR
    ''' 2, NetProfit 3, AvgPerTrade 4, RealTime 5.
    ''' </summary>
    enuOptNumTrades = 1
    enuRealTime = 5
    ''' <summary>
    ''' Every name from here down is an alias for 0, 2, 3 or 4; none maps to 1 or 5. WinLossRatio,
    ''' for instance, equals enuCalculationTypeHitRate, 0.
    ''' </summary>
    AnnualROI = enuCalculationTypeAPR
    AvgPerTrade = enuCalculationTypeAvgPerTrade
    eAPR = enuCalculationTypeAPR
    eHitRate = enuCalculationTypeHitRate
    eNetProfit = enuCalculationTypeNetProfit
    enuCalcOptimized = enuCalculationTypeNetProfit
    enuNPP = enuCalculationTypeNetProfit
    enuOptimizeMaxAPR = enuCalculationTypeAPR
    enuOptNetProfit = enuCalculationTypeNetProfit
    enuOptProfitPerTrade = enuCalculationTypeAvgPerTrade
    eProfitPerTrade = enuCalculationTypeAvgPerTrade
    TradeNetProfit = enuCalculationTypeNetProfit
    WinLossRatio = enuCalculationTypeHitRate
End Enum

<Guid("68204ECB-B070-4237-8EC0-BC6D7C8BBA2B")>
Public Enum enuChartColorScheme
    ''' <summary>
    ''' Starts at 1, so a zeroed field holds 0, which names no scheme; the six schemes after Custom
    ''' count 2 to 7.
    ''' </summary>
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal = 2
    enuChartColorSchemeGrey = 3
    enuChartColorSchemeReversed = 4
    enuChartColorSchemeClasssicOT = 5
    enuChartColorSchemeBlackWhite = 6
    enuChartColorSchemeDark = 7

    ''' <summary>
    ''' This alias shares 7 with enuChartColorSchemeDark, so a loop from Custom to Last covers 1
    ''' to 7. Converting 7 to text may give either name.
    ''' </summary>
    enuChartColorLast = enuChartColorSchemeDark
End Enum

<Guid("56BA123E-2805-477F-8432-4E05BE4E759E")>
Public Enum enuChartField
    ''' <summary>
    ''' -1 cannot index an array, unlike every other member. Code that indexes by field must
    ''' handle it first.
    ''' </summary>
    enuChartFieldNone = -1
    ''' <summary>
    ''' Each value is written out and runs without gaps from 0, so an array declared with
    ''' enuChartFieldLastField as its bound has a slot for every real field, since VB array bounds
    ''' are inclusive.
    ''' </summary>
    enuChartFieldOpen = 0
    enuChartFieldHigh = 1
    enuChartFieldLow = 2
    enuChartFieldLast = 3
    enuChartFieldPrevClose = 4
    enuChartFieldVolume = 5
    enuChartFieldOpenInt = 6
    enuChartFieldNet = 7
    enuChartFieldNetPct = 8
    enuChartField52WeekHigh = 9
    enuChartField52WeekLow = 10
    enuChartFieldTradeTime = 11
    enuChartFieldTradeSize = 12
    enuChartFieldBidIndicator = 13
    enuChartFieldBid = 14
    enuChartFieldAsk = 15
    enuChartFieldBidSize = 16
    enuChartFieldAskSize = 17
    enuChartFieldBidExchange = 18
    enuChartFieldAskExchange = 19
    enuChartFieldBarOpen = 20
    enuChartFieldBarHigh = 21
    enuChartFieldBarLow = 22
    enuChartFieldBarClose = 23
    enuChartFieldBarPrevClose = 24
    enuChartFieldBarVolume = 25
    enuChartFieldBarNet = 26
    enuChartFieldBarNetPct = 27
    enuChartFieldSymbol = 28
    enuChartFieldCountry = 29
    enuChartFieldExchange = 30
    enuChartFieldType = 31
    enuChartFieldClose = 32
    enuChartFieldBarEnds = 33

    ''' <summary>
    ''' This alias equals 33, so the real fields 0 to 33 number 34.
    ''' </summary>
    enuChartFieldLastField = enuChartFieldBarEnds
End Enum

<Guid("654D94F4-B74D-4ED2-80AA-63DC5937C8BA")>
Public Enum enuChartSpeed
    ''' <summary>
    ''' Starts at 1; a zeroed value is not a member.
    ''' </summary>
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly = 2
    enuCacheSignals = 3
    enuFocusListSignalOnly = 4
End Enum

<Guid("A6F2740D-E090-44E8-9B67-00CE4051CFAF")>
Public Enum enuChartType
    ''' <summary>
    ''' Values are explicit, 0 to 3, so a zeroed field means enuChartTypeBar.
    ''' </summary>
    enuChartTypeBar = 0
    enuChartTypeCandle = 1
    enuChartTypeLine = 2
    enuChartTypeAuto = 3
End Enum

<Guid("3F22AD18-C2E2-440B-8E19-937E8A9D85F9")>
Public Enum enuCommandId
    ''' <summary>
    ''' enuNone is 0 and the rest are positional. There are 67 members, so
    ''' enuFLFreeObjectsForSymbol is 66. Add new commands at the end so earlier numbers stay
    ''' fixed.
    ''' </summary>
    enuNone
    ''' <summary>
    ''' enuExit is 1 and enuModeChange 2, and so on; enuViewOptionChain, for example, sits at 23.
    ''' </summary>
    enuExit
    enuModeChange
    enuModeChangeProgramatically
    enuCloseProfile
    enuOpenProfile
    enuSelectProfile
    enuCopyProfile
    enuNewProfile
    enuImportProfile
    enuDataPeriods_Update
    enuProfile_EditStrategy
    enuViewTODOList
    enuViewPatternSettings
    enuContinueTODOList
    enuFL_EditSymbols
    enuFL_RemoveSymbols
    enuFL_DeleteData
    enuMDI_ViewDataSettings
    enuMDI_ViewBrokerageSettings
    enuMenuReloadData
    enuReloadAllData
    enuSymbolReloadData
    enuViewOptionChain
    enuUpdateAllSessions
    enuSymbolUpdateAllSessions
    enuFL_ConfigureFL
    enuUpdatePortfolio
    enuTrainNeuralNetwork
    enuFLResort
    enuRunPortfolioSimulation
    enuCallFreeKeepGetReferences
    enuFL_SetQuickChart
    enuMDI_PrintReports
    enuCalculateGroupStatistics
    enuSaveMapAs
    enuTimeframesToVote
    enuOpenMap
    enuNewMap
    enuImportSymbols
    enuConnectToDatafeed
    enuDisconnectFromDatafeed
    enuOpenHandle
    enuCloseHandle
    enuRequestData
    enuInitializeRealTime
    enuRolloverContracts
    enuRunDSSAnalysis
    enuSetQuickTradeSymbol
    enuAddSymbol
    enuRemoveSymbol
    enuGetRTObjectsForSymbols
    enuUpdateServerSignals
    enuStartGameModeAsInstructor
    enuStartGameModeAsStudent
    enuDownloadDataForSymbol
    enuRemoveGroup
    enuImportSymbolsFromOmniScan
    enuEditEliteTraderSettings
    enuRunDynamicScansAnalysis
    enuSendEmailAlert
    enuCalcATMColumns
    enuMarketScansAddList
    enuMarketScansRemoveList
    enuMarketScansAddSymbol
    enuMarketScansRemoveSymbol
    enuFLFreeObjectsForSymbol
End Enum

<Guid("BA43F1FC-A269-468E-833C-B1AE8309DBEE")>
Public Enum enuVSForXRun
    ''' <summary>
    ''' Positional: Long is 0, Short 1, LongShort 2, Options 3.
    ''' </summary>
    enuVSForXLong
    enuVSForXShort
    enuVSForXLongShort
    enuVSForXOptions
End Enum

<Guid("0DD8500C-1628-4486-B957-0E91D6A1F8E0")>
Public Enum enuVSForXOrientation
    ''' <summary>
    ''' Positional from 0: ByVolatility 0, ByRR 1, ByTTV 2, ByDistance 3; a zeroed field selects
    ''' enuVSForXByVolatility.
    ''' </summary>
    enuVSForXByVolatility
    enuVSForXByRR
    enuVSForXByTTV
    enuVSForXByDistance
End Enum

<Guid("2A1E2FBF-525C-42d1-AD8A-E37062315B89")>
Public Enum enuVSForXAnalysisResultType
    ''' <summary>
    ''' VScore is 0 through EntryStop at 5. Declaring an array as (enuVSForXAnalysisResultTypeLast -
    ''' 1) gives exactly the six slots 0 to 5, because VB bounds are inclusive; using Last itself as
    ''' the bound adds a seventh slot.
    ''' </summary>
    enuVSForXVScore
    enuVSForXVolatility
    enuVSForXRiskTaken
    enuVSForXTradeTerm
    enuVSForXClosingStop
    enuVSForXEntryStop
    ''' <summary>
    ''' Equals 6, the count of the result types before it, so it can size an array indexed by
    ''' this enum.
    ''' </summary>
    enuVSForXAnalysisResultTypeLast
End Enum

<Guid("A7FB2330-D2A3-4611-9FC7-BE6B0355C775")>
Public Enum enuAITrain
    ''' <summary>
    ''' The members after it take 1 and 2: Resume is 1 and Full is 2.
    ''' </summary>
    enuAITrainNone = 0
    enuAITrainResumeTraining
    enuAITrainFull
    ''' <summary>
    ''' Every alias below resolves to 0, 1 or 2; only AIMechanical and enuTrainComplete map to 1,
    ''' and text conversion of a value may show any alias that shares it.
    ''' </summary>
    AIMechanical = enuAITrainResumeTraining
    AINotSupported = enuAITrainNone
    AISupported = enuAITrainFull
    aitLearn = enuAITrainFull
    ''' <summary>Trained: nothing left to train (100's upload checks)</summary>
    Trained = enuAITrainNone
    Allowed = enuAITrainFull
    Disabled = enuAITrainNone
    Disallowed = enuAITrainNone
    eCanTrain = enuAITrainFull
    eNoTraining = enuAITrainNone
    enuAITrainAll = enuAITrainFull
    enuMultiParamSingle = enuAITrainFull
    enuNotAITrain = enuAITrainNone
    enuTrainComplete = enuAITrainResumeTraining
    enuTrainNotNeeded = enuAITrainNone
    enuTrainPending = enuAITrainFull
    Full = enuAITrainFull
    NONE = enuAITrainNone
    NoTrain = enuAITrainNone
    Rebuild = enuAITrainFull
    Supported = enuAITrainFull
    Unsupported = enuAITrainNone
End Enum

<Guid("C9436957-BFDB-4a02-A86D-850DB82304E9")>
Public Enum enuDefaultBacktestingPeriod
    ''' <summary>
    ''' Values are list positions, not years: Last7Years is 6 and Last10Years is 7.
    ''' </summary>
    enuDefaultBacktestingPeriodLast6Months = 0
    ''' <summary>
    ''' Each member after Last6Months adds one, so Last1Year is 1 and Last5Years 5; from there value
    ''' and year count part ways.
    ''' </summary>
    enuDefaultBacktestingPeriodLast1Year
    enuDefaultBacktestingPeriodLast2Years
    enuDefaultBacktestingPeriodLast3Years
    enuDefaultBacktestingPeriodLast4Years
    enuDefaultBacktestingPeriodLast5Years
    enuDefaultBacktestingPeriodLast7Years
    enuDefaultBacktestingPeriodLast10Years

End Enum

<Guid("80A1FBEC-A12A-4947-BD89-96F6004AD99B")>
Public Structure TypeTradeCommissions
    Dim nCalculationMethod As enuCalculationMethod
    Dim fSlippage As Single
    Dim fEntryCommission As Single
    Dim fExitCommission As Single
End Structure


<Guid("D0118D9C-2B81-4BC1-A6A8-09EF4835ACB0")>
Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Public sType As String
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bDynOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bUsesOptions As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bRunOnServer As Boolean
    <MarshalAs(UnmanagedType.BStr)> Public sLastRun As String
    <MarshalAs(UnmanagedType.BStr)> Public sRunStatus As String
    <MarshalAs(UnmanagedType.BStr)> Public sTimeframe As String
    <MarshalAs(UnmanagedType.BStr)> Public sNotes As String
End Structure


<Guid("9D8C8176-2866-4536-A89A-C21B8D54C954")>
Public Structure TypeGroupTraderSettings
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    Public nChartsPlotted As Integer
    Public nTopCharts As Integer
    Public nLoopBack As Integer
    Public nVotingMethod As enuGroupVotingMethod
    Public fPercentage As Single
    <MarshalAs(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
    ''' <summary>
    ''' The I4 attribute restates the default for Integer; these five period counts are 32-bit
    ''' signed values.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationEMAPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationSecantPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nBetaCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nRelativeStrengthPeriods As Integer
End Structure

<Guid("C58BEC3A-7860-4CAB-A63E-0C2EC3CA5E19")>
Public Enum enuHammerForge2ScanSource
    ''' <summary>
    ''' enuNone is 0, then enuMarketScanner 1, enuDssScanner 2 and enuMarketDssScanner 3. No Flags
    ''' attribute is declared, yet 1 Or 2 equals 3, the value of enuMarketDssScanner.
    ''' </summary>
    enuNone = 0
    enuMarketScanner
    enuDssScanner
    enuMarketDssScanner
End Enum


#End Region ' Enums


<Guid("16D875BB-94CD-4A65-AF8A-A655EAB34BDB")>
Public Structure TypeThrottleTrade
    Public sBroker As String
    Public sAccount As String
    Public oSymbol As tSymbol
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public sThrottleID As String
    Public nQuantity As Integer
    Public dLastPrice As Double
    Public bLong As Boolean
    Public dChokeStop As Double
    Public dChokeUpdate As Date
    Public dFundsNeeded As Double
    Public dMargin As Double
    Public bTrade As Boolean
    Public sTradePlan As String
    Public bOption As Boolean
End Structure


<Guid("863D1C67-0A4E-44BB-95F1-01B2829A36E1")>
Public Structure TypeAnalyzeSettings
    Public bFixedMarketDate As Boolean
    Public dMarketDate As Date
    Public dStatsDate As Date
    Public bStatsAtLastBar As Boolean
    Public dLastOptimized As Date
    Public dBTEndDate As Date
    Public dBTRunDate As Date
    ''' <summary>
    ''' Only some Booleans carry MarshalAs Bool; bFixedMarketDate, bStatsAtLastBar and
    ''' bFloatingForwadTest use default Boolean marshaling, so the interop size of each Boolean
    ''' field is not uniform.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Public bFloatingBacktest As Boolean
    Public dBTFixedStartDate As Date
    Public dBTFixedEndDate As Date
    Public nLenBT As Integer
    Public nLenFT As Integer
    Public bFloatingForwadTest As Boolean
    Public dFTFixedStartDate As Date
    Public dFTFixedEndDate As Date
    Public dFTStartDate As Date
    Public dFTEndDate As Date
    ''' <summary>
    ''' Pairs an enuPeriodicity with a Short compression, the same pairing TypeThrottleTrade uses
    ''' for nPeriodicity and nCompression.
    ''' </summary>
    Public nUpdatePeriodicity As enuPeriodicity
    Public nUpdateCompression As Short
    Public nPass As enuNeuralNetworkPass
    ''' <summary>
    ''' A nested structure, so it is copied by value along with the outer one.
    ''' </summary>
    Public tCommissions As TypeTradeCommissions
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeFormingBars As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzePriorBarCompletion As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bOptimized As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFullRun As Boolean
    Public dSymBTStartDate As Date
    Public dSymBTEndDate As Date
    <MarshalAs(UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
    Public nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' Nothing until assigned; check before reading its bounds.
    ''' </summary>
    Public asStrategies() As String
    <MarshalAs(UnmanagedType.Bool)> Public bDynamicBacktest As Boolean
    Public nDynamicConfirmId As Integer
    <MarshalAs(UnmanagedType.Bool)> Public bForceFullOptimization As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bDSSEnabled As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bDynamicScans As Boolean
    <MarshalAs(UnmanagedType.BStr)> Public sDynamicScansList As String
    ''' <summary>
    ''' colDynamicScansSymbols and oParentWindow are typed Object, so their members are resolved at
    ''' run time, and a copy of the structure shares the same instances.
    ''' </summary>
    Public colDynamicScansSymbols As Object
    Public nSecondsPriorBarCompletion As Integer
    Public nFormingBarsEODFrequency As Integer
    Public nFormingBarsIntradayFrequency As Integer
    Public oParentWindow As Object
    ''' <summary>
    ''' Nothing by default; it must be created before filters are added.
    ''' </summary>
    Public UserGAFilters As Dictionary(Of String, CGAUserFilter)
    ''' <summary>
    ''' Like every numeric field here it starts at 0, since a VB structure cannot give instance
    ''' fields initial values.
    ''' </summary>
    Public GAMaxTotalIterations As Integer
End Structure


<Guid("B76E1F4F-83AB-4FCF-85BF-4B4674811AA6")>
Public Structure TypeOrderRec
    Public lSigEntryRec As Integer
    Public lSigEntryTBO As Integer
    Public nSigEntryMask As Integer
    Public lSigEntrySigIndex As Integer
    Public lSigExitRec As Integer
    Public lSigExitTBO As Integer
    Public lSigExitSigIndex As Integer
    Public nSigExitMask As Integer
    Public lEntryTBO As Integer
    Public lEntrySigIndex As Integer
    Public nEntryMask As Integer
    Public lExitTBO As Integer
    Public lExitSigIndex As Integer
    Public nExitMask As Integer
    Public nEntryExecution As Integer
    ''' <summary>
    ''' Only these two Booleans carry VariantBool; every other field is a 32-bit Integer.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanical As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean
End Structure


<Guid("6185DD1D-9729-4D4E-ABE0-C3AA2A310B9F")>
Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure


<Guid("2826C248-B19E-40C5-8C6F-9503963E6989")>
Public Structure TypeSymbolInfo
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sMSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sMGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sMSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sZSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sZGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sZSubGroup As String
    Public dStartDate As Date
    Public dEndDate As Date
    Public fOpen As Single
    Public fhigh As Single
    Public fLow As Single
    Public fClose As Single
    ''' <summary>
    ''' A Single holds whole numbers exactly only up to 16,777,216, so larger volumes are rounded.
    ''' </summary>
    Public fVOlume As Single
    Public fPrevClose As Single
End Structure
