' Holds application-wide settings, feature and entitlement flags, timing counters and service
' references, and exposes them to COM clients as well as .NET callers through one shared instance.
' The constructor stores the new instance in modUtilityMain.goGlobals. Other code, and members
' here such as OT_Now, GetTestingEnvironment and ResetAnalyzeStats, reach it through that field
' rather than through Me. Most properties are plain get/set pairs over private fields, but many
' forward to fields in modUtilityMain or modOTError, so setting them here or on the module changes
' the same storage. A few members carry real logic: the data-source mappers choose a code by
' case-insensitive prefix, the display-name maps translate symbols and groups only in server game
' mode, and OT_Now and UseLastBarOfData pick a clock and a bar policy from the lab, game,
' test-profile or default environment.
Imports System.Runtime.InteropServices
Imports PelviLix.modUtilityMain
Imports CallaRo
Imports CallaRo.modMain
Imports CallaRo.modOTError

''' <summary>
''' The first GUID is the COM class ID and the second the interface ID under which the public
''' members are published to COM. Changing either one breaks COM clients registered against the old
''' IDs, and so does reordering or removing public members those clients call.
''' </summary>
<ComClass("FBA2C071-AA66-426E-AC74-9F6C50B6CFE3", "A248946F-BC09-4104-9DAB-02C92BA0BED5")>
Public Class CGlobals

    ''' <summary>
    ''' Current application mode. GetTestingEnvironment reads it through goGlobals.Mode to choose
    ''' between game, locked/live and default behaviour. Because of that, it affects what OT_Now and
    ''' UseLastBarOfData return.
    ''' </summary>
    Dim mnMode As enuMode
    ''' <summary>
    ''' Stored only. No member of this class reads it, so any bar limit it stands for is applied by
    ''' whichever code reads LimitBarsDaily.
    ''' </summary>
    Dim mnLimitBarsDaily As Integer
    ''' <summary>
    ''' When True, GetTestingEnvironment reports the lab environment before looking at Mode or the
    ''' profile. OT_Now then returns LabMarketDate and UseLastBarOfData returns False.
    ''' </summary>
    Dim mbLabModeBegin As Boolean
    Dim mbEazyViewEnabled As Boolean
    Dim mbSetupColumnPresent As Boolean
    Dim mbLeadingIndiColumnPresent As Boolean
    Dim mbAllSessions As Boolean
	
    '******************************
    '** Start-up warning statusses
    '******************************

    Public ReadOnly Property ALL_ANALYZED_LIST_ID() As String
        Get
            ' List identifiers are returned as strings rather than numbers, so comparisons against
            ' them are text comparisons. STATIC_SYMBOLS_LIST_ID is "0", this one "1" and
            ' POSITIONS_LIST_ID "2", and no two of them share a value.
            Return "1"
        End Get
    End Property

    Public ReadOnly Property STATIC_SYMBOLS_LIST_ID() As String
        Get
            Return "0"
        End Get
    End Property

    Public ReadOnly Property POSITIONS_LIST_ID() As String
        Get
            Return "2"
        End Get
    End Property

    '********************
    '** Global mode flags
    '********************

    Public Property Mode() As enuMode
        Get
            Return mnMode
        End Get
        Set(ByVal Value As enuMode)
            mnMode = Value
        End Set
    End Property

    Public Property OmniVestPublisher() As Boolean
        Get
            Return mbOmniVestPublisher
        End Get
        Set(ByVal Value As Boolean)
            mbOmniVestPublisher = Value
        End Set
    End Property

    Public Property TradeViewFeature() As Boolean
        Get
            ' Reading this flag blocks the calling thread on goCheckEntitlementsFinished for up to
            ' 30000 ms, that is 30 seconds, so the value is normally read only after the
            ' entitlement check has signalled. On timeout the wait is logged and whatever is
            ' stored at that moment is returned anyway, which is False if nothing has set it yet.
            ' The setter does not wait, and no other property in this class waits on that handle.
            If Not goCheckEntitlementsFinished.WaitOne(30000) Then
                Log("TradeViewFeature: Wait for Check entitlements to finish timeout.")
            End If

            Return mbTradeViewFeature
        End Get
        Set(ByVal Value As Boolean)
            mbTradeViewFeature = Value
        End Set
    End Property
    Public Property TradeViewPublishTrades() As Boolean
        Get
            Return mbTradeViewPublishTrades
        End Get
        Set(ByVal Value As Boolean)
            mbTradeViewPublishTrades = Value
        End Set
    End Property
    Public Property DalrizaInternal() As Boolean
        Get
            Return mbDalrizaInternal
        End Get
        Set(ByVal Value As Boolean)
            mbDalrizaInternal = Value
        End Set
    End Property
    Public Property RealTimeDataFeed() As Boolean
        Get
            Return mbRealTimeDataFeed
        End Get
        Set(ByVal Value As Boolean)
            mbRealTimeDataFeed = Value
        End Set
    End Property

    Public Property OmniDataFeedSelected() As Boolean
        Get
            Return mbOmniDataFeedSelected
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataFeedSelected = Value
        End Set
    End Property
    Public Property OmniDataDelayedMode() As Boolean
        Get
            Return mbOmniDataDelayedMode
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataDelayedMode = Value
        End Set
    End Property

    Public Property OmniLanguageEnabled() As Boolean
        Get
            Return mbOmniLanguageEnabled
        End Get
        Set(ByVal Value As Boolean)
            mbOmniLanguageEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps a data-source name to a one-letter format code by testing prefixes in a fixed order
    ''' with a current-culture, case-insensitive comparison. The first match wins and only the start
    ''' of the text is compared: "omni feed" gives "B" and "csv files" gives "V". A name matching
    ''' none of the six prefixes, including "", returns "". A Nothing argument throws
    ''' NullReferenceException at the first StartsWith call.
    ''' </summary>
    Public Function GetDataSourceFormat(ByVal sDataSource As String) As String

        If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
            Return "B"
        ElseIf sDataSource.StartsWith("Metastock", StringComparison.CurrentCultureIgnoreCase) Then
            Return "M"
        ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
            Return "A"
        ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
            Return "W"
        ElseIf sDataSource.StartsWith("CSI", StringComparison.CurrentCultureIgnoreCase) Then
            Return "C"
        ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
            Return "V"
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Uses the same prefix scheme as GetDataSourceFormat but tests only four prefixes, so one name
    ''' can yield a format code there and "" here. For example, "CSV daily" gives the folder text
    ''' "CSV". Nothing throws at the first StartsWith, as in the other mappers.
    ''' </summary>
    Public Function GetDataSourcePath(ByVal sDataSource As String) As String

        If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
            Return "OMNIDATA"
        ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
            Return "AIQ 32"
        ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
            Return "TC2000 V4"
        ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
            Return "CSV"
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Numeric counterpart that tests the same four prefixes, in the same order, as
    ''' GetDataSourcePath. It returns 0 when none match, so 0 is the value that marks an
    ''' unrecognised name. For example, "csv export" gives 1003 and "omni" gives 1010.
    ''' </summary>
    Public Function GetDataSourceID(ByVal sDataSource As String) As Integer

        If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
            Return 1010
        ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
            Return 1002
        ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
            Return 1001
        ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
            Return 1003
        Else
            Return 0
        End If

    End Function

    Public Property LimitBarsDaily() As Integer
        Get
            Return mnLimitBarsDaily
        End Get
        Set(ByVal Value As Integer)
            mnLimitBarsDaily = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field mnChartSpeed is declared further down the class. Visual Basic resolves
    ''' class members regardless of declaration order, and several other properties here rely on
    ''' that too.
    ''' </summary>
    Public Property ChartSpeed() As enuChartSpeed
        Get
            Return mnChartSpeed
        End Get
        Set(ByVal Value As enuChartSpeed)
            mnChartSpeed = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting this True switches OT_Now and UseLastBarOfData to lab behaviour straight away,
    ''' whatever Mode or the profile say, because GetTestingEnvironment tests it first.
    ''' </summary>
    Public Property LabModeBegin() As Boolean
        Get
            Return mbLabModeBegin
        End Get
        Set(ByVal Value As Boolean)
            mbLabModeBegin = Value
        End Set
    End Property

    Public Property EazyViewEnabled() As Boolean
        Get
            Return mbEazyViewEnabled
        End Get
        Set(ByVal Value As Boolean)
            mbEazyViewEnabled = Value
        End Set
    End Property

    Public Property SetupColumnPresent() As Boolean
        Get
            Return mbSetupColumnPresent
        End Get
        Set(ByVal Value As Boolean)
            mbSetupColumnPresent = Value
        End Set
    End Property

    Public Property LeadingIndicatorColumnPresent() As Boolean
        Get
            Return mbLeadingIndiColumnPresent
        End Get
        Set(ByVal Value As Boolean)
            mbLeadingIndiColumnPresent = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored only. Nothing in this class reads mbAllSessions, so its effect depends entirely on
    ''' the callers of AllSessions.
    ''' </summary>
    Public Property AllSessions() As Boolean
        Get
            Return mbAllSessions
        End Get
        Set(ByVal Value As Boolean)
            mbAllSessions = Value
        End Set
    End Property


    ''' <summary>
    ''' The three OmniData adjustment flags below are independent Booleans that start False. None of
    ''' them is checked or combined inside this class.
    ''' </summary>
    Public Property OmniDataSplitAdjustment() As Boolean
        Get
            Return mbOmniDataSplitsAdjustment
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataSplitsAdjustment = Value
        End Set
    End Property

    Public Property OmniDataDividendsAdjustment() As Boolean
        Get
            Return mbOmniDataDividendsAdjustment
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataDividendsAdjustment = Value
        End Set
    End Property


    Public Property OmniDataDistributionsAdjustment() As Boolean
        Get
            Return mbOmniDataDistributionsAdjustment
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataDistributionsAdjustment = Value
        End Set
    End Property


    ''' <summary>
    ''' Gates all four display-name lookups. While it is False, DisplaySymbol, NativeSymbol,
    ''' DisplayGroup and NativeGroup return their input unchanged even if mappings were added. The
    ''' mappings stay stored and take effect as soon as this flag turns True.
    ''' </summary>
    Public Property ServerGameMode() As Boolean
        Get
            Return mbServerGameMode
        End Get
        Set(ByVal Value As Boolean)
            mbServerGameMode = Value
        End Set
    End Property
    Public Property GameModeShowSymbols() As Boolean
        Get
            Return mbGameModeShowSymbols
        End Get
        Set(ByVal Value As Boolean)
            mbGameModeShowSymbols = Value
        End Set
    End Property
    Public Property GameModeShowGroups() As Boolean
        Get
            Return mbGameModeShowGroups
        End Get
        Set(ByVal Value As Boolean)
            mbGameModeShowGroups = Value
        End Set
    End Property

    ''' <summary>
    ''' The starting value comes from the field initializer on mnBadTicksFilter, the enum member
    ''' whose underlying value is 2, not from the enum's zero member.
    ''' </summary>
    Public Property BadTicksFilter() As enuBadTicksFilter
        Get
            Return mnBadTicksFilter
        End Get
        Set(ByVal Value As enuBadTicksFilter)
            mnBadTicksFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Returned by OT_Now in the game environment. It starts at the moment the instance was built
    ''' and never advances by itself, so the game clock only moves when code assigns this property.
    ''' </summary>
    Public Property GameMarketDate() As Date
        Get
            Return mdGameMarketDate
        End Get
        Set(ByVal Value As Date)
            mdGameMarketDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returned by OT_Now whenever LabModeBegin is True. Like GameMarketDate, it stays fixed at its
    ''' construction time until it is set.
    ''' </summary>
    Public Property LabMarketDate() As Date
        Get
            Return mdLabMarketDate
        End Get
        Set(ByVal Value As Date)
            mdLabMarketDate = Value
        End Set
    End Property

	''' <summary>
	''' Field initializers run when the instance is constructed, before the body of New. Both market
	''' dates therefore hold the construction moment, with its time of day.
	''' </summary>
	Dim mdGameMarketDate As Date = Now
	Dim mdLabMarketDate As Date = Now
    Dim mbServerGameMode As Boolean
    ''' <summary>
    ''' Both game-mode show flags start True, unlike most Boolean fields here, which default to
    ''' False.
    ''' </summary>
    Dim mbGameModeShowSymbols As Boolean = True
    Dim mbGameModeShowGroups As Boolean = True

    ''' <summary>
    ''' Initialised to "" so that ConfigDatabasePath returns an empty string, not Nothing, until
    ''' some caller assigns it.
    ''' </summary>
    Dim msConfigDatabase As String = ""

    Dim mbGroupTrader As Boolean

    '********************
    '** Database parameters
    '********************

    Dim mdbProfile As CADOConnection

    ''' <summary>
    ''' DAO database handle exposed as gdbConfig. This class only stores the reference and never
    ''' opens or closes it.
    ''' </summary>
    Dim mdbConfig As dao.Database


    '********************
    '*** Databases lojacks
    '********************
	Dim mdbSymbols As dao.Database
    Dim msSymbolDir As String

    ''' <summary>
    ''' Created in the constructor with a CaseInsensitiveComparer, so two profile keys that differ
    ''' only in case refer to the same entry. Replacing the list through gcolProfiles keeps that
    ''' behaviour only if the new SortedList uses an equivalent comparer.
    ''' </summary>
    Dim mcolProfiles As SortedList
    Dim moPairTrader As IPairTraderModuleBase
    Dim mbLabShowPatterns As Boolean
    Dim mbLabmodeDump As Boolean
    Dim mdLabModeStartDate As Date
    Dim mdLabModeEndDataDate As Date
    Dim mbLabModePatternStats As Boolean
    Dim mbOmniScans As Boolean
    Dim mbOnDemand As Boolean
    Dim mnMainPeriodicity As enuPeriodicity
    Dim mnMainCompression As Short
    Dim mbGeometryServer As Boolean
    Dim mbBatchDownload As Boolean
    Dim mbDownloadFLSymbolsOnly As Boolean
    Dim mbOmniDataBatchDownloadFLSymbolsOnly As Boolean
    ''' <summary>
    ''' Three separate ICyleZa slots exposed as goLoadSave, goLSNSData and goLSCSVData. This class
    ''' never creates or assigns them itself, so each stays Nothing until a caller sets it.
    ''' </summary>
    Dim moLoadSave As ICyleZa
    Dim moLSNSData As ICyleZa
    Dim moLSCSVData As ICyleZa
    Dim mbTraceData As Boolean
    Dim mbBypassDataFilter As Boolean
    Dim mnChartSpeed As enuChartSpeed
    Dim mbDebugStats As Boolean
    ''' <summary>
    ''' Each Num… counter pairs with a TotalTime… accumulator of the same feature. The class only
    ''' stores them; ResetAnalyzeStats is the one method here that changes them.
    ''' </summary>
    Dim mnNumRunsSignals As Integer
    Dim mdTotalTimeSignals As Double
    Dim mnNumRuseldaTia As Integer
    Dim mdTotalTimePatterns As Double
    Dim mnNumUpdatesFL As Integer
    Dim mdTotalTimeUpdateFL As Double
    Dim mnNumUpdatesPS As Integer
    Dim mdTotalTimeUpdatePS As Double
    Dim mnNumAnalysis As Integer
    Dim mdTotalTimeAnalysis As Double
    ''' <summary>
    ''' Holds only a time of day, not a full date. ResetAnalyzeStats subtracts it from the current
    ''' time of day to decide whether enough minutes have passed.
    ''' </summary>
    Dim mTStatisticsResetTime As TimeSpan
    Dim moUtility As CUtility
    ''' <summary>
    ''' CType from an Integer to an enum does not check that the value is a defined member. The
    ''' default here is whatever member of enuBadTicksFilter has the value 2.
    ''' </summary>
    Dim mnBadTicksFilter As enuBadTicksFilter = CType(2, enuBadTicksFilter)
    Dim mbOmniDataSplitsAdjustment As Boolean
    Dim mbOmniDataDividendsAdjustment As Boolean
    Dim mbOmniDataDistributionsAdjustment As Boolean
    Dim mbOptionChainStayOnTop As Boolean
    Dim mbOptionChainLockSymbol As Boolean
    Dim mbZacksGroupData As Boolean
    Dim mnModelingDataUpdate As enuModelingDataUpdate
    Dim mnOptionsSimData As enuOptionsSimData
    Dim mnRenkoCalculationPrice As enuNTBCalcPrice
    Dim mnPFCalculationPrice As enuNTBCalcPrice
    Dim mnRangeBarCalculationPrice As enuNTBCalcPrice
    Dim mbRealTimeDataFeed As Boolean
    Dim mbOmniDataFeedSelected As Boolean
    Dim mbOmniVestPublisher As Boolean
    Dim mbTradeViewFeature As Boolean
    Dim mbTradeViewPublishTrades As Boolean
    Dim mbDalrizaInternal As Boolean
    Dim mbShowOmniVestAccounts As Boolean
    Dim mbDownloadSubscriptionsAuto As Boolean
    Dim mbSyncMarketScansLists As Boolean
    Dim mbUser1MinBarsForTickData As Boolean
    Dim mbAnalysisOnFormingBarsInterval_Intraday As Boolean
    Dim mbAnalysisOnFormingBarsInterval_Daily As Boolean
    Dim mbAnalysisPriorBarCompletionSeconds As Boolean
    Dim mbDontSendOrdersPositionsToOmniVest As Boolean
    Dim mbEnableServerSignals As Boolean
    Dim mbShowServerVoteLineInCharts As Boolean


    '*********************
    '** Initialisation flag
    '*********************

    Public Property ConfigDatabasePath() As String
        Get
            Return msConfigDatabase
        End Get
        Set(ByVal Value As String)
            msConfigDatabase = Value
        End Set
    End Property

    Public Property gdbProfile() As CADOConnection
        Get
            Return mdbProfile
        End Get
        Set(ByVal Value As CADOConnection)
            mdbProfile = Value
        End Set
    End Property

    ''' <summary>
    ''' dao.Database is a COM interop type, so the member is marked as outside CLS rules. That keeps
    ''' the assembly's CLS compliance checking from rejecting it.
    ''' </summary>
    <CLSCompliant(False)>
    Public Property gdbConfig() As dao.Database
        Get
            Return mdbConfig
        End Get
        Set(ByVal value As dao.Database)
            mdbConfig = value
        End Set
    End Property

    Public Property GroupTrader() As Boolean
        Get
            Return mbGroupTrader
        End Get
        Set(ByVal Value As Boolean)
            mbGroupTrader = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no field of its own: it reads and writes modOTError.gbExitingApplication. The flag is
    ''' therefore shared with every piece of code that uses that module field, and it keeps its
    ''' value even if goGlobals is replaced by a new instance.
    ''' </summary>
    Public Property gbExit() As Boolean
        Get
            Return modOTError.gbExitingApplication
        End Get
        Set(ByVal Value As Boolean)
            modOTError.gbExitingApplication = Value
        End Set
    End Property


    ''' <summary>
    ''' Per-instance flag, separate from gbExit. Setting one never changes the other, so code that
    ''' checks both must set both.
    ''' </summary>
    Public Property ExitStarted() As Boolean
        Get
            Return mbExitStarted
        End Get
        Set(ByVal Value As Boolean)
            mbExitStarted = Value
        End Set
    End Property
	Private mbExitStarted As Boolean

    Public Property LabShowPatterns() As Boolean
        Get
            Return mbLabShowPatterns
        End Get
        Set(ByVal Value As Boolean)
            mbLabShowPatterns = Value
        End Set
    End Property

    Public Property LabmodeDump() As Boolean
        Get
            Return mbLabmodeDump
        End Get
        Set(ByVal Value As Boolean)
            mbLabmodeDump = Value
        End Set
    End Property

    Public Property LabModeStartDate() As Date
        Get
            Return mdLabModeStartDate
        End Get
        Set(ByVal Value As Date)
            mdLabModeStartDate = Value
        End Set
    End Property

    Public Property LabModeEndDataDate() As Date
        Get
            Return mdLabModeEndDataDate
        End Get
        Set(ByVal Value As Date)
            mdLabModeEndDataDate = Value
        End Set
    End Property

    Public Property LabModePatternStats() As Boolean
        Get
            Return mbLabModePatternStats
        End Get
        Set(ByVal Value As Boolean)
            mbLabModePatternStats = Value
        End Set
    End Property

    Public Property OmniScans() As Boolean
        Get
            Return mbOmniScans
        End Get
        Set(ByVal Value As Boolean)
            mbOmniScans = Value
        End Set
    End Property


    Public Property OnDemand() As Boolean
        Get
            Return mbOnDemand
        End Get
        Set(ByVal Value As Boolean)
            mbOnDemand = Value
        End Set
    End Property

    ''' <summary>
    ''' MainPeriodicity and MainCompression together pick the default time-period object that OT_Now
    ''' uses, through CProfile.GetDefaultTP, when a fixed-market-date profile is active.
    ''' </summary>
    Public Property MainPeriodicity() As enuPeriodicity
        Get
            Return mnMainPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnMainPeriodicity = Value
        End Set
    End Property

    Public Property MainCompression() As Short
        Get
            Return mnMainCompression
        End Get
        Set(ByVal Value As Short)
            mnMainCompression = Value
        End Set
    End Property

    Public Property SymbolDir() As String
        Get
            Return msSymbolDir
        End Get
        Set(ByVal Value As String)
            msSymbolDir = Value
        End Set
    End Property

    <CLSCompliant(False)>
    Public Property gdbSymbols() As dao.Database
        Get
            Return mdbSymbols
        End Get
        Set(ByVal value As dao.Database)
            mdbSymbols = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the list created in the constructor unless a caller has replaced it. A replacement
    ''' is used as given, with whatever comparer it was built with.
    ''' </summary>
    Public Property gcolProfiles() As SortedList
        Get
            Return mcolProfiles
        End Get
        Set(ByVal Value As SortedList)
            mcolProfiles = Value
        End Set
    End Property

    ''' <summary>
    ''' Shares storage with the goMouse field rather than holding its own copy. The getter converts
    ''' with CType to CBusy and the setter assigns the argument straight back to goMouse.
    ''' </summary>
    <Obsolete("Use goMouse directly!")> Public Property goMouseVB6() As CBusy
        Get
            Return CType(goMouse, CBusy)
        End Get
        Set(ByVal Value As CBusy)
            goMouse = (Value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from COM even though the class carries ComClass. COM clients see neither this
    ''' property nor goIniVB6; only .NET callers reach moIni.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)>
    Public Property goIni() As CIni
        Get
            Return moIni
        End Get
        Set(ByVal Value As CIni)
            moIni = Value
        End Set
    End Property

    ''' <summary>
    ''' A second view of the same moIni field that goIni uses. The setter converts the INSINI
    ''' argument with CType to CIni, which throws InvalidCastException unless the object is a CIni
    ''' or Nothing.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)>
    <Obsolete("Please use goIni / CIni")> Public Property goIniVB6() As INSINI
        Get
            Return moIni
        End Get
        Set(ByVal Value As INSINI)
            moIni = CType(Value, CIni)
        End Set
    End Property

    ''' <summary>
    ''' The seasonality, money-zone and pair-trader slots live only on this instance. The properties
    ''' from goOmniDataDownload onward instead forward to modUtilityMain.
    ''' </summary>
    Dim moSeasonality As ISeasonalityModuleBase
    Public Property goSeasonalityModule() As ISeasonalityModuleBase
        Get
            Return moSeasonality
        End Get
        Set(ByVal Value As ISeasonalityModuleBase)
            moSeasonality = Value
        End Set
    End Property

    Dim moMoneyZone As IMoneyZoneModuleBase
    Public Property goMoneyZoneModule() As IMoneyZoneModuleBase
        Get
            Return moMoneyZone
        End Get
        Set(ByVal Value As IMoneyZoneModuleBase)
            moMoneyZone = Value
        End Set
    End Property

    Public Property goPairTraderModule() As IPairTraderModuleBase
        Get
            Return moPairTrader
        End Get
        Set(ByVal Value As IPairTraderModuleBase)
            moPairTrader = Value
        End Set
    End Property

    ''' <summary>
    ''' From here through goOmniScans, each property passes straight through to the same-named field
    ''' in modUtilityMain. CGlobals keeps no copy, so a read always reflects the latest assignment
    ''' made by either route.
    ''' </summary>
    Public Property goOmniDataDownload() As IOmniDataDownload
        Get
            Return modUtilityMain.goOmniDataDownload
        End Get
        Set(ByVal Value As IOmniDataDownload)
            modUtilityMain.goOmniDataDownload = Value
        End Set
    End Property

    Public Property goOmniDataBatchDownload() As IOmniDataBatchDownload
        Get
            Return modUtilityMain.goOmniDataBatchDownload
        End Get
        Set(ByVal Value As IOmniDataBatchDownload)
            modUtilityMain.goOmniDataBatchDownload = Value
        End Set
    End Property

    Public Property goOptionsDataManager() As IOptionsDataManager
        Get
            Return modUtilityMain.goOptionsDataManager
        End Get
        Set(ByVal Value As IOptionsDataManager)
            modUtilityMain.goOptionsDataManager = Value
        End Set
    End Property
    '************************
    '** Market Scans interface
    '************************

    Public Property goMarketScans() As IMarketScans
        Get
            Return modUtilityMain.goMarketScans
        End Get
        Set(ByVal Value As IMarketScans)
            modUtilityMain.goMarketScans = Value
        End Set
    End Property

    '************************
    '** Strategy Runner interface
    '************************

    Public Property goStrategyRunnerManager() As IStrategyRunnerManager
        Get
            Return modUtilityMain.goStrategyRunnerManager
        End Get
        Set(ByVal Value As IStrategyRunnerManager)
            modUtilityMain.goStrategyRunnerManager = Value
        End Set
    End Property

    ' *************************
    ' *** DSSManager
    ' *************************

    Public Property goDSSManager() As IDSSManager
        Get
            Return modUtilityMain.goDSSManager
        End Get
        Set(ByVal Value As IDSSManager)
            modUtilityMain.goDSSManager = Value
        End Set
    End Property

    Public Property goITSManager() As IITSManager
        Get
            Return modUtilityMain.goITSManager
        End Get
        Set(ByVal Value As IITSManager)
            modUtilityMain.goITSManager = Value
        End Set
    End Property
    '***********************************
    '** For BusinessObject.OmniScans.cls
    '** Panel : OmniScans.cls
    '***********************************
    Public Property goOmniScans() As IOmniScans
        Get
            Return modUtilityMain.goOmniScans
        End Get
        Set(ByVal Value As IOmniScans)
            modUtilityMain.goOmniScans = Value
        End Set
    End Property

    '********************
    '** Runtime parameters
    '********************
	
	Public Property TraceData() As Boolean
		Get
			' The getters in this block use the Visual Basic form that assigns to the property
			' name. Reaching End Get then returns that value exactly as Return would.
			TraceData = mbTraceData
		End Get
		Set(ByVal Value As Boolean)
			mbTraceData = Value
		End Set
	End Property


	Public Property BypassDataFilter() As Boolean
		Get
			BypassDataFilter = mbBypassDataFilter
		End Get
		Set(ByVal Value As Boolean)
			mbBypassDataFilter = Value
		End Set
	End Property

	Public Property DebugStats() As Boolean
		Get
			DebugStats = mbDebugStats
		End Get
		Set(ByVal Value As Boolean)
			mbDebugStats = Value
		End Set
	End Property

	Public Property NumRunsSignals() As Integer
		Get
			NumRunsSignals = mnNumRunsSignals
		End Get
		Set(ByVal Value As Integer)
			mnNumRunsSignals = Value
		End Set
	End Property

	Public Property TotalTimeSignals() As Double
		Get
			TotalTimeSignals = mdTotalTimeSignals
		End Get
		Set(ByVal Value As Double)
			mdTotalTimeSignals = Value
		End Set
	End Property

	Public Property NumRuseldaTia() As Integer
		Get
			NumRuseldaTia = mnNumRuseldaTia
		End Get
		Set(ByVal Value As Integer)
			mnNumRuseldaTia = Value
		End Set
	End Property

	Public Property TotalTimePatterns() As Double
		Get
			TotalTimePatterns = mdTotalTimePatterns
		End Get
		Set(ByVal Value As Double)
			mdTotalTimePatterns = Value
		End Set
	End Property

	Public Property NumUpdatesFL() As Integer
		Get
			NumUpdatesFL = mnNumUpdatesFL
		End Get
		Set(ByVal Value As Integer)
			mnNumUpdatesFL = Value
		End Set
	End Property

	Public Property TotalTimeUpdateFL() As Double
		Get
			TotalTimeUpdateFL = mdTotalTimeUpdateFL
		End Get
		Set(ByVal Value As Double)
			mdTotalTimeUpdateFL = Value
		End Set
	End Property

	Public Property NumUpdatesPS() As Integer
		Get
			NumUpdatesPS = mnNumUpdatesPS
		End Get
		Set(ByVal Value As Integer)
			mnNumUpdatesPS = Value
		End Set
	End Property

	Public Property TotalTimeUpdatePS() As Double
		Get
			TotalTimeUpdatePS = mdTotalTimeUpdatePS
		End Get
		Set(ByVal Value As Double)
			mdTotalTimeUpdatePS = Value
		End Set
	End Property

	Public Property NumAnalysis() As Integer
		Get
			NumAnalysis = mnNumAnalysis
		End Get
		Set(ByVal Value As Integer)
			mnNumAnalysis = Value
		End Set
	End Property

	Public Property TotalTimeAnalysis() As Double
		Get
			TotalTimeAnalysis = mdTotalTimeAnalysis
		End Get
		Set(ByVal Value As Double)
			mdTotalTimeAnalysis = Value
		End Set
	End Property

	''' <summary>
	''' Holds a time of day, not a full date. Setting it by hand moves the reference point for the
	''' next interval check in ResetAnalyzeStats.
	''' </summary>
	Public Property StatisticsResetTime() As TimeSpan
		Get
			StatisticsResetTime = mTStatisticsResetTime
		End Get
		Set(ByVal Value As TimeSpan)
			mTStatisticsResetTime = Value
		End Set
	End Property
    ''' <summary>
    ''' Zeroes part of the timing statistics, either unconditionally or once enough minutes have
    ''' passed since the last reset. The elapsed check reads the reset time through goGlobals, while
    ''' the reset writes this instance's field. The two agree only while goGlobals refers to this
    ''' instance, which the constructor sets up.
    ''' </summary>
    Public Sub ResetAnalyzeStats(ByVal nMinutesFrequency As Integer)

        Dim bTimeToReset As Boolean
        Dim TSpanStatistics As TimeSpan
        Dim dtNow As Date

        ' Any positive nMinutesFrequency selects the time-based check, with that many minutes as
        ' the threshold. Zero or a negative value forces an immediate reset.
        If nMinutesFrequency > 0 Then
            dtNow = System.DateTime.Now
            TSpanStatistics = dtNow.TimeOfDay
            TSpanStatistics = TSpanStatistics.Subtract(goGlobals.StatisticsResetTime)
            ' Only time of day is compared, not full dates. Example with a frequency of 1: last
            ' reset 10:00:00, now 10:01:30, span 1.5 min, which is more than 1, so the stats reset.
            ' Across midnight the span goes negative: reset 23:50, now 00:10 gives -23:40, so no
            ' reset happens until the clock passes 23:50 plus the frequency again.
            bTimeToReset = (TSpanStatistics.TotalMinutes > nMinutesFrequency)
        Else
            bTimeToReset = True
        End If

        ' Only the signals pair, the mnNumRuseldaTia/mdTotalTimePatterns pair and the analysis
        ' pair are cleared. The FL and PS update pairs keep accumulating across resets.
        If bTimeToReset Then

            mdTotalTimeSignals = 0
            mnNumRunsSignals = 0
            mdTotalTimePatterns = 0
            mnNumRuseldaTia = 0
            mdTotalTimeAnalysis = 0
            mnNumAnalysis = 0

            ' Stores the time of day of this reset, so the next interval check is measured from
            ' now.
            mTStatisticsResetTime = System.DateTime.Now.TimeOfDay

        End If

    End Sub

    ''' <summary>
    ''' The stored flag is filtered on read. With a profile loaded, the result is True only when the
    ''' flag is set and goProfile.IsEODProfile is True, so a non-EOD profile hides a stored True.
    ''' With no profile, the stored flag is returned as is. Setting True and reading back can
    ''' therefore give False.
    ''' </summary>
    Public Property BatchDownload() As Boolean
        Get
            If goProfile IsNot Nothing Then
                Return mbBatchDownload AndAlso goProfile.IsEODProfile
            Else
                Return mbBatchDownload
            End If
        End Get
        Set(ByVal Value As Boolean)
            mbBatchDownload = Value
        End Set
    End Property

    Public Property DownloadFLSymbolsOnly() As Boolean
        Get
            Return mbDownloadFLSymbolsOnly
        End Get
        Set(ByVal Value As Boolean)
            mbDownloadFLSymbolsOnly = Value
        End Set
    End Property

    Public Property OmniDataBatchDownloadFLSymbolsOnly() As Boolean
        Get
            Return mbOmniDataBatchDownloadFLSymbolsOnly
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataBatchDownloadFLSymbolsOnly = Value
        End Set
    End Property

	Public Property GeometryServer() As Boolean
		Get
			Return mbGeometryServer
		End Get
		Set(ByVal Value As Boolean)
			mbGeometryServer = Value
		End Set
	End Property

    ''' <summary>
    ''' Pass-through to the instance slot moLoadSave. goLSNSData and goLSCSVData below follow the
    ''' same pattern with their own fields and never fall back to this one.
    ''' </summary>
    Public Property goLoadSave() As ICyleZa
        Get
            Return moLoadSave
        End Get
        Set(ByVal Value As ICyleZa)
            moLoadSave = Value
        End Set
    End Property

    Public Property goLSNSData() As ICyleZa
        Get
            Return moLSNSData
        End Get
        Set(ByVal Value As ICyleZa)
            moLSNSData = Value
        End Set
    End Property

    Public Property goLSCSVData() As ICyleZa
        Get
            Return moLSCSVData
        End Get
        Set(ByVal Value As ICyleZa)
            moLSCSVData = Value
        End Set
    End Property

    ''' <summary>
    ''' The version properties return fixed literals. Only REVISION computes anything, and it does
    ''' so from PRODUCT_VERSION_RELEASE and the build-number text.
    ''' </summary>
    Public ReadOnly Property DISPLAY_VER() As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property PRODUCT_MAJOR() As String
        Get
            Return "1"
        End Get
    End Property

    Public ReadOnly Property PRODUCT_DRIVE() As String
        Get
            Return "C:\Dev\NSSignalsEngine"
        End Get
    End Property

    Public ReadOnly Property PRODUCT_VERSION_RELEASE() As String
        Get
            Return "1"
        End Get
    End Property

    Public ReadOnly Property PRODUCT_DISPLAY_VER() As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property REVISION_LETTER() As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property BUILD_NUMBER() As Integer
        Get
            ' CInt parses the literal text "33" into the integer 33 on every read. A literal that
            ' is not numeric would throw InvalidCastException here.
            Return CInt("33")
        End Get
    End Property

    Public ReadOnly Property REVISION() As Integer
        Get
            ' Computes CInt("1") * 1000 + 33 = 1033. It repeats the "33" text that BUILD_NUMBER
            ' parses instead of calling it, so the two literals have to be changed together to
            ' stay consistent.
            Return CInt(PRODUCT_VERSION_RELEASE) * 1000 + CInt("33")
        End Get
    End Property

    Public ReadOnly Property BUILD_OFFSET() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property RELEASE_TYPE() As enuReleaseType
        Get
            ' Always reports the development release type. Nothing in this class changes it at run
            ' time.
            Return enuReleaseType.enuReleaseDevelopment
        End Get
    End Property
    Dim mnGraphMode As enuPCDGraphMode
	Public Property GraphMode() As enuPCDGraphMode
		Get
			GraphMode = mnGraphMode
		End Get
		Set(ByVal Value As enuPCDGraphMode)
			mnGraphMode = Value
		End Set
	End Property

    Dim msChartTemplate As String
    Public Property ChartTemplate() As String
        Get
            Return msChartTemplate
        End Get
        Set(ByVal Value As String)
            msChartTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the shared gbAutoTesting field rather than an instance field, so the value is
    ''' the same as the one seen by code that reads gbAutoTesting directly.
    ''' </summary>
    Public Property AutoTesting() As Boolean
        Get
            Return gbAutoTesting
        End Get
        Set(ByVal Value As Boolean)
            gbAutoTesting = Value
        End Set
    End Property

	''' <summary>
	''' Forwards to the shared gnInternetTimeOut field. No range is checked, so zero or negative
	''' values are stored as given.
	''' </summary>
	Public Property InternetTimeOut() As Integer
		Get
			InternetTimeOut = gnInternetTimeOut
		End Get
		Set(ByVal Value As Integer)
			gnInternetTimeOut = Value
		End Set
	End Property


	Public Property Utility() As CUtility
		Get
			Utility = moUtility
		End Get
		Set(ByVal Value As CUtility)
			moUtility = Value
		End Set
	End Property

    ''' <summary>
    ''' Read-only view of goEventProcessingManager, which the constructor creates. Constructing
    ''' another CGlobals replaces that shared manager with a new one.
    ''' </summary>
    Public ReadOnly Property EventProcessingManager() As CEventProcessingManager
        Get
            Return goEventProcessingManager
        End Get
    End Property
    <Obsolete(".Net should use goBrokerManager directly!")>
    Public Property goBrokerManager() As IBrokerManager
        Get
            ' The Obsolete-marked properties in this area are thin pass-throughs to modUtilityMain
            ' fields, exactly like goMarketScans and the other module-backed properties.
            Return modUtilityMain.goBrokerManager
        End Get
        Set(ByVal Value As IBrokerManager)
            modUtilityMain.goBrokerManager = Value
        End Set
    End Property
    <Obsolete(".Net should use goAlertManager directly!")>
    Public Property goAlertManager() As IAlertManager
        Get
            Return modUtilityMain.goAlertManager
        End Get
        Set(ByVal Value As IAlertManager)
            modUtilityMain.goAlertManager = Value
        End Set
    End Property

    <Obsolete(".Net should use goMainWindow directly!")>
    Public Property goMainWindow() As IWindowInfo
        Get
            Return modUtilityMain.goMainWindow
        End Get
        Set(ByVal Value As IWindowInfo)
            modUtilityMain.goMainWindow = Value
        End Set
    End Property


    Private mnOptionChainUpdateInterval As Integer

    <Obsolete("Intented for VB6 access only - .Net should use goMainWindow directly!")>
    Public ReadOnly Property EasySetupsManagerVB6() As IEasySetupManager
        Get
            ' Read-only, so COM callers can obtain the easy-setup manager but cannot replace it.
            ' The value is whatever modUtilityMain.goEasySetupManager holds at the moment of the
            ' call.
            Return modUtilityMain.goEasySetupManager
        End Get
    End Property

    <Obsolete("Intented for VB6 access only - .Net should use goMainWindow directly!")>
    Public ReadOnly Property DynamicTrendManagerVB6() As IDynamicTrendManager
        Get
            Return modUtilityMain.goDynamicTrendManager
        End Get
    End Property

    '******************************************************************************
    '** Launch SWLive from OmniTrader, TradeView, Dynamic Watchlists, 
    '                Market Scans, Earnings Calendar, Options chain pages
    ' Property SWLive installed?
    Public ReadOnly Property SWLiveInstalled() As Boolean
        Get
            ' Computed once in the constructor and never refreshed. An installation added or
            ' removed later is not seen by this instance.
            Return mbSWLiveInstalled
        End Get
    End Property
    Dim mbSWLiveInstalled As Boolean
    ' Property where to look for it
    Public ReadOnly Property SWLivePath() As String
        Get
            ' When installed, this holds the InstallPath result with the executable name appended.
            ' Otherwise it holds whatever InstallPath returned, which may be "" or Nothing,
            ' replacing the initial "".
            Return msSWLivePath
        End Get
    End Property
    ' SWLiveInstalled    
    Dim msSWLivePath As String = ""
    '******************************************************************************

    Public Property OptionChainUpdateInterval() As Integer
        Get
            ' Backed by mnOptionChainUpdateInterval, declared earlier near the obsolete
            ' properties. It starts at 0, and no unit or range is enforced here.
            Return mnOptionChainUpdateInterval
        End Get
        Set(ByVal Value As Integer)
            mnOptionChainUpdateInterval = Value
        End Set
    End Property

    Public Property OptionChainStayOnTop() As Boolean
        Get
            Return mbOptionChainStayOnTop
        End Get
        Set(ByVal Value As Boolean)
            mbOptionChainStayOnTop = Value
        End Set
    End Property

    Public Property OptionChainLockSymbol() As Boolean
        Get
            Return mbOptionChainLockSymbol
        End Get
        Set(ByVal Value As Boolean)
            mbOptionChainLockSymbol = Value
        End Set
    End Property


    Public Property ZacksGroupData() As Boolean
        Get
            Return mbZacksGroupData
        End Get
        Set(ByVal Value As Boolean)
            mbZacksGroupData = Value
        End Set
    End Property

    Public Property ModelingDataUpdate() As enuModelingDataUpdate
        Get
            Return mnModelingDataUpdate
        End Get
        Set(ByVal Value As enuModelingDataUpdate)
            mnModelingDataUpdate = Value
        End Set
    End Property
    Public Property OptionsSimData() As enuOptionsSimData
        Get
            Return mnOptionsSimData
        End Get
        Set(ByVal Value As enuOptionsSimData)
            mnOptionsSimData = Value
        End Set
    End Property

    ''' <summary>
    ''' Renko, range-bar and point-and-figure each keep their own enuNTBCalcPrice setting. All three
    ''' start at the enum value 0 and are never linked to one another.
    ''' </summary>
    Public Property RenkoCalculationPrice() As enuNTBCalcPrice
        Get
            Return mnRenkoCalculationPrice
        End Get
        Set(ByVal Value As enuNTBCalcPrice)
            mnRenkoCalculationPrice = Value
        End Set
    End Property


    Public Property RangeBarCalculationPrice() As enuNTBCalcPrice
        Get
            Return mnRangeBarCalculationPrice
        End Get
        Set(ByVal Value As enuNTBCalcPrice)
            mnRangeBarCalculationPrice = Value
        End Set
    End Property


    Public Property PFCalculationPrice() As enuNTBCalcPrice
        Get
            Return mnPFCalculationPrice
        End Get
        Set(ByVal Value As enuNTBCalcPrice)
            mnPFCalculationPrice = Value
        End Set
    End Property

    Private mnOmniScanFilterTradingDays As Integer

    ''' <summary>
    ''' Stored as given. No check on sign or size is made here.
    ''' </summary>
    Public Property OmniScanFilterTradingDays() As Integer
        Get
            Return mnOmniScanFilterTradingDays
        End Get
        Set(ByVal Value As Integer)
            mnOmniScanFilterTradingDays = Value
        End Set
    End Property

    Public Property ShowOmniVestAccounts() As Boolean
        Get
            Return mbShowOmniVestAccounts
        End Get
        Set(ByVal Value As Boolean)
            mbShowOmniVestAccounts = Value
        End Set
    End Property

    Public Property DownloadSubscriptionsAuto() As Boolean
        Get
            Return mbDownloadSubscriptionsAuto
        End Get
        Set(ByVal Value As Boolean)
            mbDownloadSubscriptionsAuto = Value
        End Set
    End Property


    Public Property EnableServerSignals() As Boolean
        Get
            Return mbEnableServerSignals
        End Get
        Set(ByVal Value As Boolean)
            mbEnableServerSignals = Value
        End Set
    End Property

    Public Property DalrizaClubMember() As Boolean
        Get
            Return mbDalrizaClubMember
        End Get
        Set(ByVal Value As Boolean)
            mbDalrizaClubMember = Value
        End Set
    End Property


    ''' <summary>
    ''' The entitlement flags are plain stored values with no wait, unlike TradeViewFeature. Reading
    ''' them before the entitlement check has set them returns their current value, initially False.
    ''' </summary>
    Public Property EntitledForOptions() As Boolean
        Get
            Return mbEntitledForOptions
        End Get
        Set(ByVal Value As Boolean)
            mbEntitledForOptions = Value
        End Set
    End Property


    Public Property EntitledForOptionsHistory() As Boolean
        Get
            Return mbEntitledForOptionsHistory
        End Get
        Set(ByVal Value As Boolean)
            mbEntitledForOptionsHistory = Value
        End Set
    End Property


    Public Property EntitledForOmniDataDelayed() As Boolean
        Get
            Return mbEntitledForOmniDataDelayed
        End Get
        Set(ByVal Value As Boolean)
            mbEntitledForOmniDataDelayed = Value
        End Set
    End Property


    Public Property EntitledForStrategyUpload() As Boolean
        Get
            Return mbEntitledForStrategyUpload
        End Get
        Set(ByVal Value As Boolean)
            mbEntitledForStrategyUpload = Value
        End Set
    End Property


    Public Property EntitledForOmniFundsPro() As Boolean
        Get
            Return mbEntitledForOmniFundsPro
        End Get
        Set(ByVal Value As Boolean)
            mbEntitledForOmniFundsPro = Value
        End Set
    End Property


    Public Property DalrizaId() As String
        Get
            Return msDalrizaId
        End Get
        Set(ByVal Value As String)
            msDalrizaId = Value
        End Set
    End Property

    Public Property DalrizaPassword() As String
        Get
            Return msDalrizaPassword
        End Get
        Set(ByVal Value As String)
            msDalrizaPassword = Value
        End Set
    End Property

    Public Property CustNum() As Integer
        Get
            Return mnCustNum
        End Get
        Set(ByVal Value As Integer)
            mnCustNum = Value
        End Set
    End Property

    Public Property ShowServerVoteLineInCharts() As Boolean
        Get
            Return mbShowServerVoteLineInCharts
        End Get
        Set(ByVal Value As Boolean)
            mbShowServerVoteLineInCharts = Value
        End Set
    End Property

    Public Property SyncMarketScansLists() As Boolean
        Get
            Return mbSyncMarketScansLists
        End Get
        Set(ByVal Value As Boolean)
            mbSyncMarketScansLists = Value
        End Set
    End Property

    Public Property User1MinBarsForTickData() As Boolean
        Get
            Return mbUser1MinBarsForTickData
        End Get
        Set(ByVal Value As Boolean)
            mbUser1MinBarsForTickData = Value
        End Set
    End Property
    Public Property DontSendOrdersPositionsToOmniVest() As Boolean
        Get
            Return mbDontSendOrdersPositionsToOmniVest
        End Get
        Set(ByVal Value As Boolean)
            mbDontSendOrdersPositionsToOmniVest = Value
        End Set
    End Property
  
    Public Property AnalysisOnFormingBarsInterval_Intraday() As Boolean
        Get
            Return mbAnalysisOnFormingBarsInterval_Intraday
        End Get
        Set(ByVal Value As Boolean)
            mbAnalysisOnFormingBarsInterval_Intraday = Value
        End Set
    End Property


    Public Property AnalysisOnFormingBarsInterval_Daily() As Boolean
        Get
            Return mbAnalysisOnFormingBarsInterval_Daily
        End Get
        Set(ByVal Value As Boolean)
            mbAnalysisOnFormingBarsInterval_Daily = Value
        End Set
    End Property

   
    Public Property AnalysisPriorBarCompletionSeconds() As Boolean
        Get
            Return mbAnalysisPriorBarCompletionSeconds
        End Get
        Set(ByVal Value As Boolean)
            mbAnalysisPriorBarCompletionSeconds = Value
        End Set
    End Property

    ''' <summary>
    ''' The maps come in two pairs: forward (native to display) and reverse, one pair for symbols
    ''' and one for groups. Each is created on the first AddDisplaySymbol or AddDisplayGroup call,
    ''' and until then it is Nothing, which the lookup functions treat as "no mapping".
    ''' </summary>
    Dim mcolSymbolToDisplaySymbol As Dictionary(Of String, String)
    Dim mcolDisplaySymbolToSymbol As Dictionary(Of String, String)
    Dim mcolGroupToDisplayGroup As Dictionary(Of String, String)
    Dim mcolDisplayGroupToGroup As Dictionary(Of String, String)
    ''' <summary>
    ''' The single storage behind both goIni and goIniVB6.
    ''' </summary>
    Dim moIni As CIni

    Dim mbEntitledForOptions As Boolean
    Dim mbEntitledForOptionsHistory As Boolean
    Dim mbEntitledForOmniDataDelayed As Boolean
    Dim mbDalrizaClubMember As Boolean
    Dim mbEntitledForStrategyUpload As Boolean
    Dim mbEntitledForOmniFundsPro As Boolean ' merged funds to omnivest in 1/2022

    Dim msDalrizaId As String
	Dim msDalrizaPassword As String ' not used - obsolete
	Dim mnCustNum As Integer    ' not used - obsolete
    Dim mbOmniLanguageEnabled As Boolean
    Dim mbOmniDataDelayedMode As Boolean  ' enuDataSource.enuDataFeedSnapshot
    Dim mbDrawingChart As Boolean
	' Businss calendar - get proper post day adjusted for options expiration and barrier options
	Dim mdEarningsPostDate As Date
	Dim mbDownloadPremiumSubscriptions As Boolean
	Dim mbDownloadCurrentFundamentals As Boolean
	Dim mbDownloadHistoricalFundamentals As Boolean
	Dim mbDownloadOptionsModelingData As Boolean
	Dim mbRunAnalysisRegardlessOfNewTick As Boolean
	Dim mbEnableAutoTradeLockout As Boolean
	Dim mbAutoTradeMode As Boolean
	Dim mbAutoTradeTask As Boolean
	Dim msAutoTradeMethod As String
	Dim moDotNetMainWindow As IWin32Window

    Dim moSignalWatch As IOTSignalWatch
    Dim moDPManager As IOTDPMgr
    Dim mbOTXpress As Boolean
    Dim mbDisableTestStops As Boolean
    Dim mbAskedForDJAgreement As Boolean
    Dim mbDisplayMarketReversals As Boolean
    ''' <summary>
    ''' Starts True, so bad AI inputs are logged unless a caller turns this off.
    ''' </summary>
    Dim mbLogAIBadInputs As Boolean = True

    <CLSCompliant(False)>
    Public Function goDBResults() As dao.Database
        Return modUtility.moDBResults
    End Function

    <CLSCompliant(False)>
    Public Function goDBResultsDSS() As dao.Database
        Return modUtility.moDBResultsDSS
    End Function

    ''' <summary>
    ''' Forwards to modOTError.gbKillingApplication. It follows the same pattern as gbExit, but the
    ''' flag is a different one and the two are independent.
    ''' </summary>
    Public Property KillingApplication() As Boolean
        Get
            Return modOTError.gbKillingApplication
        End Get
        Set(ByVal Value As Boolean)
            modOTError.gbKillingApplication = Value
        End Set
    End Property

    Public Property DrawingChart() As Boolean
        Get
            Return mbDrawingChart
        End Get
        Set(ByVal Value As Boolean)
            mbDrawingChart = Value
        End Set
    End Property

    Public Property EarningsPostDate() As Date
        Get
            Return mdEarningsPostDate
        End Get
        Set(ByVal Value As Date)
            mdEarningsPostDate = Value
        End Set
    End Property

    Public Property DownloadPremiumSubscriptions() As Boolean
        Get
            Return mbDownloadPremiumSubscriptions
        End Get
        Set(ByVal Value As Boolean)
            mbDownloadPremiumSubscriptions = Value
        End Set
    End Property

    Public Property DownloadCurrentFundamentals() As Boolean
        Get
            Return mbDownloadCurrentFundamentals
        End Get
        Set(ByVal Value As Boolean)
            mbDownloadCurrentFundamentals = Value
        End Set
    End Property

    Public Property DownloadHistoricalFundamentals() As Boolean
        Get
            Return mbDownloadHistoricalFundamentals
        End Get
        Set(ByVal Value As Boolean)
            mbDownloadHistoricalFundamentals = Value
        End Set
    End Property

    Public Property DownloadOptionsModelingData() As Boolean
        Get
            Return mbDownloadOptionsModelingData
        End Get
        Set(ByVal Value As Boolean)
            mbDownloadOptionsModelingData = Value
        End Set
    End Property

    Public Property RunAnalysisRegardlessOfNewTick() As Boolean
        Get
            Return mbRunAnalysisRegardlessOfNewTick
        End Get
        Set(ByVal Value As Boolean)
            mbRunAnalysisRegardlessOfNewTick = Value
        End Set
    End Property

    Public Property EnableAutoTradeLockout() As Boolean
        Get
            Return mbEnableAutoTradeLockout
        End Get
        Set(ByVal Value As Boolean)
            mbEnableAutoTradeLockout = Value
        End Set
    End Property

    Public Property AutoTradeMode() As Boolean
        Get
            Return mbAutoTradeMode
        End Get
        Set(ByVal Value As Boolean)
            mbAutoTradeMode = Value
            ' Turning the mode off also clears AutoTradeTask, so after AutoTradeMode = False the
            ' task flag reads False. Turning the mode on leaves the task flag as it was, and
            ' AutoTradeTask can still be set True on its own while the mode is off.
            If Not mbAutoTradeMode Then mbAutoTradeTask = False
        End Set
    End Property

    Public Property AutoTradeTask() As Boolean
        Get
            Return mbAutoTradeTask
        End Get
        Set(ByVal Value As Boolean)
            mbAutoTradeTask = Value
        End Set
    End Property

    Public Property AutoTradeMethod() As String
        Get
            Return msAutoTradeMethod
        End Get
        Set(ByVal Value As String)
            msAutoTradeMethod = Value
        End Set
    End Property

    Public Property OTXpress() As Boolean
        Get
            OTXpress = mbOTXpress
        End Get
        Set(ByVal Value As Boolean)
            mbOTXpress = Value
        End Set
    End Property

    Public Property DisableTestStops() As Boolean
        Get
            Return mbDisableTestStops
        End Get
        Set(ByVal Value As Boolean)
            mbDisableTestStops = Value
        End Set
    End Property

    Public Property DisplayMarketReversals() As Boolean
        Get
            DisplayMarketReversals = mbDisplayMarketReversals
        End Get
        Set(ByVal Value As Boolean)
            mbDisplayMarketReversals = Value
        End Set
    End Property

    Public Property LogAIBadInputs() As Boolean
        Get
            Return mbLogAIBadInputs
        End Get
        Set(ByVal Value As Boolean)
            mbLogAIBadInputs = Value
        End Set
    End Property


    Public Property AskedForDJAgreement() As Boolean
        Get
            Return mbAskedForDJAgreement
        End Get
        Set(ByVal Value As Boolean)
            mbAskedForDJAgreement = Value
        End Set
    End Property

    Public Sub CloseAllErrorForms()
        ' Delegates straight to modOTError, so the set of forms closed is whatever that module
        ' tracks.
        modOTError.CloseAllErrorForms()
    End Sub

    Public Function RestartApp() As Boolean
        ' Returns modOTError.RestartApp's result unchanged.
        Return modOTError.RestartApp()
    End Function

    ''' <summary>
    ''' Records a native-to-display pair in both directions, so DisplaySymbol and NativeSymbol can
    ''' translate either way. Each dictionary is created lazily with a current-culture,
    ''' case-insensitive comparer. An existing key is removed before Add, so registering the same
    ''' key again replaces its value instead of throwing. Example: AddDisplaySymbol("aaa", "S1")
    ''' makes DisplaySymbol("AAA") give "S1" and NativeSymbol("s1") give "aaa", once ServerGameMode
    ''' is True. A Nothing argument makes the dictionary calls throw ArgumentNullException.
    ''' </summary>
    Public Sub AddDisplaySymbol(sSymbol As String, sDisplaySymbol As String)

        If mcolSymbolToDisplaySymbol Is Nothing Then
            mcolSymbolToDisplaySymbol = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Else
            If mcolSymbolToDisplaySymbol.ContainsKey(sSymbol) Then
                mcolSymbolToDisplaySymbol.Remove(sSymbol)
            End If
        End If
        mcolSymbolToDisplaySymbol.Add(sSymbol, sDisplaySymbol)

        If mcolDisplaySymbolToSymbol Is Nothing Then
            mcolDisplaySymbolToSymbol = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Else
            If mcolDisplaySymbolToSymbol.ContainsKey(sDisplaySymbol) Then
                mcolDisplaySymbolToSymbol.Remove(sDisplaySymbol)
            End If
        End If
        mcolDisplaySymbolToSymbol.Add(sDisplaySymbol, sSymbol)

    End Sub

    ''' <summary>
    ''' Same scheme as AddDisplaySymbol, applied to the group dictionaries. Group and symbol maps
    ''' are separate, so one name can map differently as a group and as a symbol.
    ''' </summary>
    Public Sub AddDisplayGroup(sGroup As String, sDisplayGroup As String)

        If mcolGroupToDisplayGroup Is Nothing Then
            mcolGroupToDisplayGroup = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Else
            If mcolGroupToDisplayGroup.ContainsKey(sGroup) Then
                mcolGroupToDisplayGroup.Remove(sGroup)
            End If
        End If
        mcolGroupToDisplayGroup.Add(sGroup, sDisplayGroup)

        If mcolDisplayGroupToGroup Is Nothing Then
            mcolDisplayGroupToGroup = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Else
            If mcolDisplayGroupToGroup.ContainsKey(sDisplayGroup) Then
                mcolDisplayGroupToGroup.Remove(sDisplayGroup)
            End If
        End If
        mcolDisplayGroupToGroup.Add(sDisplayGroup, sGroup)

    End Sub

    ''' <summary>
    ''' Translates a native symbol for display. Nothing or "" gives "", never Nothing. Outside
    ''' server game mode, or while no mapping exists, the input comes back unchanged. Otherwise a
    ''' mapped key returns its display form and an unmapped one returns the input with its own
    ''' casing. Matching ignores case, so "aaa" and "AAA" find the same entry.
    ''' </summary>
    Public Function DisplaySymbol(ByVal sSymbol As String) As String
        Dim sDisplaySymbol As String

        If sSymbol Is Nothing OrElse sSymbol = String.Empty Then Return String.Empty

        ' An empty map, such as the one ResetGroupsSymbolsDisplayInfo leaves, gives the same
        ' pass-through result as a map that was never created.
        If mbServerGameMode = False OrElse mcolSymbolToDisplaySymbol Is Nothing OrElse mcolSymbolToDisplaySymbol.Count = 0 Then
            Return sSymbol
        End If

        If mcolSymbolToDisplaySymbol.TryGetValue(sSymbol, sDisplaySymbol) Then
            Return sDisplaySymbol
        Else
            Return sSymbol
        End If

    End Function

    ''' <summary>
    ''' Inverse of DisplaySymbol, using the reverse dictionary that AddDisplaySymbol fills. The
    ''' rules for "", Nothing, game mode and unmapped input are the same.
    ''' </summary>
    Public Function NativeSymbol(ByVal sDisplaySymbol As String) As String

        Dim sSymbol As String

        If sDisplaySymbol Is Nothing OrElse sDisplaySymbol = String.Empty Then Return String.Empty

        If mbServerGameMode = False OrElse mcolDisplaySymbolToSymbol Is Nothing OrElse mcolDisplaySymbolToSymbol.Count = 0 Then
            Return sDisplaySymbol
        End If

        If mcolDisplaySymbolToSymbol.TryGetValue(sDisplaySymbol, sSymbol) Then
            Return sSymbol
        Else
            Return sDisplaySymbol
        End If

    End Function

    ''' <summary>
    ''' Inverse of DisplayGroup. It maps a display group name back to its native name under the same
    ''' pass-through rules as NativeSymbol.
    ''' </summary>
    Public Function NativeGroup(ByVal sDisplayGroup As String) As String

        Dim sGroup As String

        If sDisplayGroup Is Nothing OrElse sDisplayGroup = String.Empty Then Return String.Empty

        If mbServerGameMode = False OrElse mcolDisplayGroupToGroup Is Nothing OrElse mcolDisplayGroupToGroup.Count = 0 Then
            Return sDisplayGroup
        End If

        If mcolDisplayGroupToGroup.TryGetValue(sDisplayGroup, sGroup) Then
            Return sGroup
        Else
            Return sDisplayGroup
        End If

    End Function

    ''' <summary>
    ''' Group counterpart of DisplaySymbol. It returns the registered display name only in server
    ''' game mode and otherwise returns the input unchanged.
    ''' </summary>
    Public Function DisplayGroup(ByVal sGroup As String) As String

        Dim sDisplayGroup As String

        If sGroup Is Nothing OrElse sGroup = String.Empty Then Return String.Empty

        If mbServerGameMode = False OrElse mcolGroupToDisplayGroup Is Nothing OrElse mcolGroupToDisplayGroup.Count = 0 Then
            Return sGroup
        End If

        If mcolGroupToDisplayGroup.TryGetValue(sGroup, sDisplayGroup) Then
            Return sDisplayGroup
        Else
            Return sGroup
        End If

    End Function

    ''' <summary>
    ''' Empties all four maps but keeps the dictionary objects and their case-insensitive comparers,
    ''' so later Add calls reuse them. Right after this call, every lookup passes its input through
    ''' unchanged.
    ''' </summary>
    Public Sub ResetGroupsSymbolsDisplayInfo()
        If mcolGroupToDisplayGroup IsNot Nothing Then mcolGroupToDisplayGroup.Clear()
        If mcolDisplayGroupToGroup IsNot Nothing Then mcolDisplayGroupToGroup.Clear()
        If mcolSymbolToDisplaySymbol IsNot Nothing Then mcolSymbolToDisplaySymbol.Clear()
        If mcolDisplaySymbolToSymbol IsNot Nothing Then mcolDisplaySymbolToSymbol.Clear()
    End Sub

    ''' <summary>
    ''' Returns the "current" time the rest of the program should use, chosen by
    ''' GetTestingEnvironment. Lab and game use their fixed stored dates, and a test-mode profile
    ''' uses its own market date. The default environment uses the wall clock, unless the loaded
    ''' profile has a fixed market date; in that case the date is turned into a trade date.
    ''' </summary>
    Public Function OT_Now() As Date

        Select Case GetTestingEnvironment()
            Case enuTestingEnvironment.enuTestingEnvironmentLab
                Return goGlobals.LabMarketDate
            Case enuTestingEnvironment.enuTestingEnvironmentGame
                Return goGlobals.GameMarketDate
            Case enuTestingEnvironment.enuTestingEnvironmentTestProfile
                ' This branch is reached only when GetTestingEnvironment found goProfile set with
                ' ProfileMode equal to enuTestMode.
                Return goProfile.MarketDate
            Case enuTestingEnvironment.enuTestingEnvironmentDefault
                If goProfile IsNot Nothing Then
                    If goProfile.FixedMarketDate Then
                        ' need to compute proper TradeDate for live profile of date type fixedDate or Historical
                        ' going to assume EOD profile only 
                        Dim dTradeDate As Date = goProfile.MarketDate
                        ' A market date whose time of day is exactly midnight is moved to 23:59 on
                        ' the same day, since 1439 minutes is 24 hours less one minute.
                        ' MakeTradeDate therefore receives the end of that day, not its start. A
                        ' date that already carries a time, such as 16:00, is passed on untouched.
                        If dTradeDate.TimeOfDay.Ticks = 0 Then
                            dTradeDate = dTradeDate.AddMinutes(1439)
                        End If
                        ' The trade date comes from the default time-period object for the current
                        ' MainPeriodicity and MainCompression, not from any period setting stored
                        ' on the profile.
                        Return CProfile.GetDefaultTP(goGlobals.MainPeriodicity, goGlobals.MainCompression).MakeTradeDate(dTradeDate)
                    Else
                        Return Now
                    End If
                Else
                    Return Now
                End If

        End Select


    End Function
    ''' <summary>
    ''' True only in the default environment. Lab, game and test-profile runs all return False. The
    ''' final Return True covers any value not listed, so unknown cases behave like the default.
    ''' </summary>
    Public Function UseLastBarOfData() As Boolean
        Select Case GetTestingEnvironment()
            Case enuTestingEnvironment.enuTestingEnvironmentLab
                Return False
            Case enuTestingEnvironment.enuTestingEnvironmentGame
                Return False
            Case enuTestingEnvironment.enuTestingEnvironmentTestProfile
                Return False
            Case enuTestingEnvironment.enuTestingEnvironmentDefault
                Return True
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Precedence is LabModeBegin first, then Mode. Game mode maps to the game environment. Locked
    ''' or live mode with a test-mode profile maps to the test-profile environment, and everything
    ''' else is treated as default. Like the other members here, it reads goGlobals rather than Me.
    ''' </summary>
    Private Function GetTestingEnvironment() As enuTestingEnvironment

        If goGlobals.LabModeBegin Then
            Return enuTestingEnvironment.enuTestingEnvironmentLab
        Else
            Select Case goGlobals.Mode
                Case enuMode.enuGame
                    Return enuTestingEnvironment.enuTestingEnvironmentGame
                ' Locked and live share one branch. Having no profile, or a profile in any mode
                ' other than enuTestMode, gives the default environment.
                Case enuMode.enuLocked, enuMode.enuLive
                    If goProfile IsNot Nothing Then
                        If goProfile.ProfileMode = enuProfileMode.enuTestMode Then
                            Return enuTestingEnvironment.enuTestingEnvironmentTestProfile
                        Else
                            Return enuTestingEnvironment.enuTestingEnvironmentDefault
                        End If
                    Else
                        Return enuTestingEnvironment.enuTestingEnvironmentDefault
                    End If
                Case Else
                    Return enuTestingEnvironment.enuTestingEnvironmentDefault
            End Select
        End If

    End Function


    ''' <summary>
    ''' Private, so these values are used only inside this class to pass the choice from
    ''' GetTestingEnvironment to OT_Now and UseLastBarOfData. They are not stored or exposed
    ''' anywhere.
    ''' </summary>
    Private Enum enuTestingEnvironment
        enuTestingEnvironmentDefault = 0
        enuTestingEnvironmentLab = 1
        enuTestingEnvironmentGame = 2
        enuTestingEnvironmentTestProfile = 3
    End Enum

    Public Property OTSignalWatch() As IOTSignalWatch
        Get
            Return moSignalWatch
        End Get
        Set(ByVal Value As IOTSignalWatch)
            moSignalWatch = Value
        End Set
    End Property


    Public Property OTDPManager() As IOTDPMgr
        Get
            Return moDPManager
        End Get
        Set(ByVal Value As IOTDPMgr)
            moDPManager = Value
        End Set
    End Property

    Public Property DotNetMainWindow() As IWin32Window
        Get
            Return moDotNetMainWindow
        End Get
        Set(ByVal Value As IWin32Window)
            moDotNetMainWindow = Value
        End Set
    End Property

''' <summary>
''' Registers this instance as modUtilityMain.goGlobals before doing anything else, so code that
''' runs later finds it there. A second CGlobals would take over that slot and also install a fresh
''' CEventProcessingManager.
''' </summary>
Public Sub New()
	
	' Put globals instance where it belongs
	modUtilityMain.goGlobals = Me
	
	mcolProfiles = New SortedList(New CaseInsensitiveComparer)
	
	' OT Events processing manager
	goEventProcessingManager = New CEventProcessingManager()
	
	' The InstallPath result is treated as a directory prefix. The executable name is appended
	' with no separator inserted, so the returned text must already end with a path separator for
	' the result to name the file.
	msSWLivePath = InstallPath("SWLive")
	
	' Nothing or "" from InstallPath counts as not installed. In that case the executable name is
	' not appended.
	mbSWLiveInstalled = ((msSWLivePath IsNot Nothing) AndAlso (msSWLivePath.Length > 0))
	
	If mbSWLiveInstalled Then msSWLivePath = msSWLivePath & "SWLive.exe"
	
End Sub
End Class
