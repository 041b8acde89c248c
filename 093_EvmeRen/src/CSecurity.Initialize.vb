' Builds the authorization state of CSecurity in one pass: a one-slot system array with slot 0
' allowed, 91 numeric system ids handed to InitializeSystem, then 67 optional modules, each asked
' about through its own Authorize event. For every module a 128-byte buffer is refilled with
' cryptographically strong random bytes, wrapped in a new PelviLix.CSecurityDescriptor, and raised
' together with it; whatever the descriptor's Authorized property reports afterwards is stored in
' a class field. Four InitializeNSP calls sit between the first 37 events and the last 30.
' mbInitialized is set only as the final statement. This class part compiles only when TARGET_APP
' is not "ReportingEngine".
#Region "Imports..."

Imports PelviLix.Utility
Imports PelviLix.CPublicVariables
Imports PelviLix.PerformanceUtility
Imports CallaRo
Imports CallaRo.CPublicVariables

#End Region

#If TARGET_APP <> "ReportingEngine" Then
Partial Public Class CSecurity

#Region "Class level delcaratons..."

#End Region

#Region "Initialize the security settings..."
    ''' <summary>
    ''' Friend, so only code in the same assembly can start it. Listeners for the Authorize events
    ''' must be attached before this runs: each event is raised exactly once here and its answer is
    ''' copied into a field straight away, so a listener attached afterwards changes no flag until
    ''' Initialize is called again.
    ''' </summary>
    Friend Sub Initialize()

        'Initialize all indicators to not authorized...  This saves time
        Dim abyCheckSum() As Byte
        ' Holds only the descriptor for the module currently being asked. A new instance replaces
        ' it before every event, so the answer given for one module cannot carry over into the
        ' next module's flag through this variable.
        Dim oNSPluginsSecurityID As PelviLix.CSecurityDescriptor
        ' RNGCryptoServiceProvider fills arrays with cryptographically strong random bytes, so
        ' each buffer a listener receives cannot be predicted from the one before it.
        Dim oRandom As New System.Security.Cryptography.RNGCryptoServiceProvider
        ' ReDim with an upper bound of 127 gives 128 elements, indices 0 through 127. Every
        ' GetBytes call below overwrites all 128 in place, and this one array object is reused for
        ' all 67 modules.
        ReDim abyCheckSum(127)
        ' ReDim without Preserve discards any earlier contents, so a repeated call to Initialize
        ' starts again from a single-element array rather than keeping old entries.
        ReDim mabSystemAuthorized(0)
        ' Slot 0 is set True directly, not through an event, so it is allowed whenever Initialize
        ' runs, whether or not any listener is attached.
        mabSystemAuthorized(0) = True

        ' The ids rise from 200 to 297 but skip 216, 261 through 265 and 267, giving 91 calls in
        ' all. Only the number is passed; the trailing comments are the only labels these ids have
        ' in this file.
        InitializeSystem(200)   'Dynamic Target Report
        InitializeSystem(201)   'Trader Performance Report
        InitializeSystem(202)   'AdvancedGraphicalPerformance
        InitializeSystem(203)   'CycleIdentifierGenerator
        InitializeSystem(204)   'CycleIdentifierViewer
        InitializeSystem(205)   'AuditTradeBlotter
        InitializeSystem(206)   'AdvancedCycleReportingTool
        InitializeSystem(207)   'InstitutionalCorrelator
        InitializeSystem(208)   'Portfolio Dashboard
        InitializeSystem(209)   'Cycle Trader - Portfolio/Watchlists
        InitializeSystem(210)   'Cycle Trader - Screener Criterias
        InitializeSystem(211)   'HotELF
        InitializeSystem(212)   'OSG Trader
        InitializeSystem(213)   'ExportPrilaVik
        InitializeSystem(214)   'NetPositionWatch AKA PortfolioHealthChecker
        InitializeSystem(215)   'Portfolio risk
        InitializeSystem(217)   'Stacked Portfolio Risk
        InitializeSystem(218)   'Multi-Portfolio Correlation
        InitializeSystem(219)   'HeatMap Viewer
        InitializeSystem(220)   'Data Zone Report
        InitializeSystem(221)   'AllWatcher by IK3 Symbol
        InitializeSystem(222)   'NSZ Trades Report
        InitializeSystem(223)   'QuadTheWhore
        InitializeSystem(224)   'AllWatcher by IK3 ConditionalCode
        InitializeSystem(225)   'Adjustable Statistical Trader Plugin
        InitializeSystem(226)   'Adjustable Statistical Trader for Lean & Green
        InitializeSystem(227)   'NextWave Reversal Finder Plugin
        InitializeSystem(228)   'OnTheDay Trader
        InitializeSystem(229)   'QuadTheWhore2
        InitializeSystem(230)   'Trend Reversal Trader
        InitializeSystem(231)   'Successor to the StatisticalTrader
        InitializeSystem(232)   'Mini 4.x
        InitializeSystem(233)   'MediaTracker
        InitializeSystem(234)   'Elliott Wave Advisor
        InitializeSystem(235)   'NextWave Reversal Finder Minimum Security
        InitializeSystem(236)   'GetPrilaVik
        InitializeSystem(237)   'AccountWatch
        InitializeSystem(238)   'AssetManagementTool
        InitializeSystem(239)   'NSIDeeperAnalysis
        InitializeSystem(240)   'Reversal Tool
        InitializeSystem(241)   'Shark Reporting Module (formerly Comparative Reporting Module)
        InitializeSystem(242)   'Tactical Decision Analyzer
        InitializeSystem(243)   'Hybrid Decision Analyzer
        InitializeSystem(244)   'Active Trend Reversal Finder
        InitializeSystem(245)   'SROC
        InitializeSystem(246)   'ProbabilityGauges
        InitializeSystem(247)   'ACTR
        InitializeSystem(248)   'Invests
        InitializeSystem(249)   'FINBuddyWatchList
        InitializeSystem(250)   'PivotZones
        InitializeSystem(251)   'StackedData2
        InitializeSystem(252)   'AllWatcher by IK3 ConditionalCode2
        InitializeSystem(253)   'InteractiveCharts
        InitializeSystem(254)   'Pattern Recognition 
        InitializeSystem(255)   'Alpha Gamma Delta Strategy
        InitializeSystem(256)   'HotELF2
        InitializeSystem(257)   'Elliott Wave Advisor 2
        InitializeSystem(258)   'Data Zone 2
        InitializeSystem(259)   'Equity Change Reconciliation
        InitializeSystem(260)   'ACTR2
        ' This is the only id passed between 260 and 268; 267 is skipped as well as 261 through
        ' 265.
        InitializeSystem(266)   'LiquidateGoneBadDalriza
        InitializeSystem(268)   'CPRM3
        InitializeSystem(269)   'CPRM4
        InitializeSystem(270)   'CPRM5
        InitializeSystem(271)   'Trader Pro 2
        InitializeSystem(272)   'Group Trader 2
        InitializeSystem(273)   'Group Trader 3
        InitializeSystem(274)   'Group Trader 4
        InitializeSystem(275)   'TradeKing Trader
        InitializeSystem(276)   'Brokerage
        InitializeSystem(277)   'TradeScope
        InitializeSystem(278)   'Advanced Chart Types
        InitializeSystem(279)   'Advanced Cycle Trader
        InitializeSystem(280)   'Contract Explorer
        InitializeSystem(281)   'Admin Console
        InitializeSystem(282)   'Market Analyzer
        InitializeSystem(283)   'ARM 2 Stocks
        InitializeSystem(284)   'ARM 2 Futures
        InitializeSystem(285)   'ARM 2 Funds
        InitializeSystem(286)   'ARM 3 Stocks
        InitializeSystem(287)   'ARM 3 Futures
        InitializeSystem(288)   'ARM 3 Funds
        InitializeSystem(289)   'ARM 4 Stocks
        InitializeSystem(290)   'ARM 4 Futures
        InitializeSystem(291)   'ARM 4 Funds
        InitializeSystem(292)   'XPress
        ' Id 293 is passed like the others but has no label beside it.
        InitializeSystem(293)
        InitializeSystem(294)   'Futures Trader Calculator
        InitializeSystem(295)   'TradeKing
        InitializeSystem(296)   'XPS
        ' The last id registered. All 91 InitializeSystem calls finish before the first Authorize
        ' event is raised, so whatever they set up is already in place when any listener is asked.
        InitializeSystem(297)   'Folio fn

        ' Start of the per-module handshake. Each module goes through four steps in fixed order:
        ' refill the buffer, build a descriptor from it, raise the event with both, read
        ' Authorized. The refill must come first so the descriptor is built from new bytes rather
        ' than the previous module's; with 67 modules one run draws 67 × 128 = 8576 random bytes.
        oRandom.GetBytes(abyCheckSum)

        ' The buffer is not touched between this construction and the event below, so the listener
        ' is handed the very bytes this descriptor was built from.
        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        ' RaiseEvent calls every attached handler synchronously, in the order they were attached,
        ' and does nothing when none is attached. An exception thrown by a handler leaves
        ' Initialize at this point, so later flags keep their earlier values and mbInitialized is
        ' not set.
        RaiseEvent AuthorizeStrategyBuilder(abyCheckSum, oNSPluginsSecurityID)

        ' The flag is a snapshot taken once, right after the handlers return. Anything done to
        ' this descriptor afterwards is not seen, and with no listener attached the flag simply
        ' gets what an untouched descriptor reports.
        mbAuthorizedStrategyBuilder = oNSPluginsSecurityID.Authorized

        ' From here on each block repeats the same four steps; only the event raised and the field
        ' written change, so a new module is added by copying a whole block, refill included.
        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizePatternRecognition(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedPatterns = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        ' The three CPRM modules follow one another, yet each still gets its own refill, so each
        ' of the three descriptors is built from separately drawn bytes.
        RaiseEvent AuthorizeCPRM3(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedCPRM3 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeCPRM4(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedCPRM4 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeCPRM5(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedCPRM5 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeAdvancedCycleTrader(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedAdvancedCycleTrader = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        ' The ARM modules are asked nine times, three asset kinds for each of three levels, with
        ' one event and one field per combination; no answer here sets more than its own flag.
        RaiseEvent AuthorizeARM2Stocks(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM2Stocks = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeARM2Futures(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM2Futures = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeARM2Funds(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM2Funds = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeARM3Stocks(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM3Stocks = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeARM3Futures(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM3Futures = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeARM3Funds(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM3Funds = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeARM4Stocks(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM4Stocks = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeARM4Futures(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM4Futures = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeARM4Funds(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedARM4Funds = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        ' The answer to AuthorizeXPress is stored in mbOTXpress, not in a field with the
        ' mbAuthorized prefix, so code checking this module must read that name.
        RaiseEvent AuthorizeXPress(abyCheckSum, oNSPluginsSecurityID)

        mbOTXpress = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeXPS(abyCheckSum, oNSPluginsSecurityID)

        ' Likewise the answer to AuthorizeXPS lands in mbXPS.
        mbXPS = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        ' The answers to AuthorizeFutures, AuthorizeRT and AuthorizePRO are stored one after
        ' another, each in its own field, with no link between them in this method.
        RaiseEvent AuthorizeFutures(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedFutures = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeRT(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedRT = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizePRO(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedPRO = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeGXTrader(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedGXTrader = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeTradeKing(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedTradeKing = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeGroupTrader(abyCheckSum, oNSPluginsSecurityID)

        ' The unnumbered GroupTrader event writes mbAuthorizedGroupTrader; versions 3 and 4 follow
        ' with their own events and fields.
        mbAuthorizedGroupTrader = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeGroupTrader3(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedGroupTrader3 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeGroupTrader4(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedGroupTrader4 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeBrokerage(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedBrokerage = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeFuturesTradeCalculator(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedFuturesTradeCalculator = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeTradeScope(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedTradeScope = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        ' TradeScope and TradeScope2 are separate events and separate flags; an answer to one does
        ' not fill the other.
        RaiseEvent AuthorizeTradeScope2(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedTradeScope2 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeTradeAdvancedChartTypes(abyCheckSum, oNSPluginsSecurityID)

        ' The field name differs from the event name here: AuthorizeTradeAdvancedChartTypes writes
        ' mbAuthorizedTradeOnAdvancedChartTypes, so a search by event name alone will not find
        ' this flag.
        mbAuthorizedTradeOnAdvancedChartTypes = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeTradeProcessorClient(abyCheckSum, oNSPluginsSecurityID)

        ' Client and server of the trade processor are asked separately, so either flag can be set
        ' without the other.
        mbAuthorizedTradeProcessorClient = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeTradeProcessorServer(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedTradeProcessorServer = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeEliteTrader(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedEliteTrader = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeETFTrader(abyCheckSum, oNSPluginsSecurityID)

        ' AuthorizeETFTrader writes mbAuthorizedETFrader, spelled as it stands; any code reading
        ' this flag must use that exact name.
        mbAuthorizedETFrader = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeFOLIOfn(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedFOLIOfn = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeFulcrum(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedFulcrum = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeFulcrumBlock(abyCheckSum, oNSPluginsSecurityID)

        ' The 37th and last answer before the NSP initializers. Flags written up to this point
        ' already hold this run's answers when those initializers run.
        mbAuthorizedFulcrumBlock = oNSPluginsSecurityID.Authorized

        'Initialize access to NSPlugins  31
        InitializeNSP31()

        'Initialize access to NSPlugins  33
        InitializeNSP33()

        'Initialize access to NSPlugins  35
        InitializeNSP35()

        'Initialize access to NSPlugins  41
        InitializeNSP41()

        ' The four InitializeNSP calls above run between two events, so while they run, every flag
        ' written from this block onward still holds its value from before this call.
        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeHotStrategyFinder(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedHotStrategyFinder = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeITS(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedITS = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeATM3(abyCheckSum, oNSPluginsSecurityID)

        ' Each of these later modules is still asked through its own event with a fresh buffer;
        ' the NSP initializers do not change the four-step pattern.
        mbAuthorizedATM3 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeSeasonality(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedSeasonality = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeMoneyZone(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedMoneyZone = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeMoneyZone2(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedMoneyZone2 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeOmniFunds(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedOmniFunds = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeTradeEqualizer(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedTradeEqualizer = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        ' The five options modules are asked one at a time, each with its own event; the answer to
        ' AuthorizeOptionsModule reaches only mbAuthorizedOptionsModule and not the flags for
        ' modules 2 through 5.
        RaiseEvent AuthorizeOptionsModule(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedOptionsModule = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeOptionsModule2(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedOptionsModule2 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeOptionsModule3(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedOptionsModule3 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeOptionsModule4(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedOptionsModule4 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeOptionsModule5(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedOptionsModule5 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeDalrizaInternal(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedDalrizaInternal = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizePairTrader(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedPairTrader = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeDynamicTarget(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedDynamicTarget = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeProfitView(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedProfitView = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeRTM7(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedRTM7 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeRTX3(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedRTX3 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeSeasonality2(abyCheckSum, oNSPluginsSecurityID)

        ' Seasonality2 is asked separately from Seasonality above, so the two flags are
        ' independent answers from possibly different listeners.
        mbAuthorizedSeasonality2 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        ' The three StrategyWizard versions each get their own event and flag, asked in ascending
        ' order.
        RaiseEvent AuthorizeStrategyWizard3(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedStrategyWizard3 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeStrategyWizard4(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedStrategyWizard4 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeStrategyWizard5(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedStrategyWizard5 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeTradeThrottle(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedTradeThrottle = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeMVX15(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedMVX15 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeXLS19(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedXLS19 = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeConnorsRSI(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedConnorsRSI = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeMarketVision(abyCheckSum, oNSPluginsSecurityID)

        mbAuthorizedMarketVision = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeAllIndicators(abyCheckSum, oNSPluginsSecurityID)

        ' A single event decides mbAuthorizedAllIndicators; nothing in this method derives it from
        ' the other flags or sets them from it.
        mbAuthorizedAllIndicators = oNSPluginsSecurityID.Authorized

        oRandom.GetBytes(abyCheckSum)

        oNSPluginsSecurityID = New PelviLix.CSecurityDescriptor(abyCheckSum)

        RaiseEvent AuthorizeRecurring(abyCheckSum, oNSPluginsSecurityID)

        ' The 67th and last module answer; after it no further Authorize event is raised in this
        ' method.
        mbAuthorizedRecurring = oNSPluginsSecurityID.Authorized

        ' Set last, after all 67 answers and the four NSP initializers. If any handler or step
        ' throws, control never reaches this line and mbInitialized keeps its earlier value, so it
        ' means a run that completed every step.
        mbInitialized = True

    End Sub

#End Region

End Class
#End If
