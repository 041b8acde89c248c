Option Strict On

Imports CallaRo
Imports CallaRo.modConst
Imports CallaRo.TradePeriods
Imports CallaRo.modLocalize
Imports CallaRo.CooperativeMultitasking

''' <summary>
''' Registers the class for COM under the fixed class and interface identifiers declared below, so
''' COM clients bind to those ids rather than to the .NET type name.
''' </summary>
<Microsoft.VisualBasic.ComClass(CProfile.ClassId, CProfile.InterfaceId)> _
Public Class CProfile
    Implements IDisposable, IWorld

#Region "COM GUIDs"
    ''' <summary>
    ''' Class and interface GUID strings consumed by the ComClass attribute above; COM clients
    ''' registered against them stop finding the class if either value changes.
    ''' </summary>
    Public Const ClassId As String = "0B104C53-8E68-47FF-81CF-AF77FA088103"
    Public Const InterfaceId As String = "A05FA54C-BE16-4536-A6B9-8FBBD01C7BD2"
#End Region


#Region "DECLARATIONS"
    ' Sections and items of the profile's settings (its CIni), tables of its database, and limits.
    Private Const PROFILE_SECT_DESC As String = "Description", PROFILE_ITEM_DESC As String = "Description", PROFILE_ITEM_TYPE As String = "Type", PROFILE_ITEM_MODE As String = "Mode"
    Private Const PROFILE_GLOBAL As String = "Global", PROFILE_SECT_GLOBAL As String = "Global", PROFILE_ITEM_CHARTBOOKPAGE As String = "ChartBookPage"
    Private Const INI_SECT_TASK_LIST As String = "Task List", PERIODSETTINGS_TABLE As String = "PeriodSettings", PAT_STATS_TABLE As String = "PatStats"
    Private Const PROFILE_SECT_ETFTRADER As String = "ETF Trader", PROFILE_SECT_GROUPTRADER As String = "Group Trader"
    Private Const PROFILE_VOTING_ITEM_SORTFIELD As String = "SortField", PROFILE_VOTING_ITEM_TOPCHARTS As String = "TopCharts", PROFILE_VOTING_ITEM_LOOPBACK As String = "LoopBack"
    Private Const PROFILE_VOTING_ITEM_METHOD As String = "VotingMethod", PROFILE_VOTING_ITEM_PERCENT As String = "Percentage", PROFILE_VOTING_ITEM_ANALYZEALL As String = "AnalyzeAll"
    Private Const PROFILE_VOTING_ITEM_USENEW As String = "UseNewAndReinforced", PROFILE_VOTING_WEIGHTED As String = "WeightedVoting"
    Private Const PROFILE_ITEM_PLOTGROUPCHART As String = "PlotGroupChart", PROFILE_ITEM_FASTPLOT As String = "FastPlotting", PROFILE_ITEM_PLOTMAINSYMBOLONLY As String = "PlotMainSymbolOnly", PROFILE_ITEM_RUNSTRATEGIESONGROUPS As String = "RunStrategiesOnGroupSymbols"
    ''' <summary>
    ''' MAX_PROFILE_LEN (30) caps profile names in ValidateProfileName and is also the fallback for
    ''' the forming-bar EOD frequency and the prior-bar seconds in LoadAnalysisSettings.
    ''' MAX_STRATEGY_LEN filters strategy file names in GetEnabledStrategies. LIMITBARSDAILYDEFAULT
    ''' is the bars-loaded fallback per timeframe in ValidateNumberOfBarsLoadedVT.
    ''' </summary>
    Private Const MAX_PROFILE_LEN As Integer = 30, MAX_STRATEGY_LEN As Integer = 64, LIMITBARSDAILYDEFAULT As Integer = 1000

    ''' <summary>
    ''' Fallback for market, backtest and forward-test dates that are absent from the settings
    ''' store, and the value dLastOptimized is reset to on every LoadTestSettings.
    ''' </summary>
    Private Shared ReadOnly DEF_DATE As DateTime = New Date(1998, 1, 1)

    ''' <summary>
    ''' Settings store over the profile database. Initialize creates it lazily from
    ''' msProfileDatabase, or SetProfileIni hands one over, and Dispose releases it. Most setters
    ''' below use it without calling Initialize, so it has to exist before they run.
    ''' </summary>
    Private moIni As CIni
    Private msProfileName As String
    Private msProfileShortName As String
    Private msProfileDatabase As String
    Private msSymbolType As String
    Private mnSymbolType As enuSymbolType
    Private mnProfileType As enuProfileType
    Private mnProfileMode As enuProfileMode
    Private mbGlobalScope As Boolean
    Private msDescription As String
    ''' <summary>
    ''' Set only at the end of a complete Initialize and by ValidateNumberOfBarsLoadedVT. While it
    ''' is False, each Initialize call reloads every setting; Dispose clears it so the next access
    ''' reloads from disk.
    ''' </summary>
    Private mbInitialized As Boolean
    Private mbMechanical As Boolean
    Private mbUsingZacksGroups As Boolean
    Private mbProcessDSS As Boolean
    Private mbFLUsesDSSView As Boolean
    Private moDSSSettings As CProfileDSSSettings
    ''' <summary>
    ''' Analysis and test-period settings filled by LoadTestSettings. GetAnalyzeSettings starts each
    ''' caller's structure from these values and then overrides the dates, and in floating-backtest
    ''' mode it also updates dBTEndDate here.
    ''' </summary>
    Private mtSettings As TypeAnalyzeSettings

    Private mbAnalyzeFormingBars As Boolean
    Private mnFormingBarsIntradayFrequency As Integer
    Private mnFormingBarsEODFrequency As Integer
    Private mbAnalyzePriorBarCompletion As Boolean
    Private mnSecondsPriorBarCompletion As Integer
    Private mbEnableDataForReports As Boolean

    Private mnMinPeriodicity As enuPeriodicity
    Private mnMinCompression As Int16

    Private mnUpdatePeriodicity As enuPeriodicity
    Private mnUpdateCompression As Int16

    ''' <summary>
    ''' Pipe-delimited list behind GreyColumn. Each flagged entry is stored as |name|, so a lookup
    ''' of |A| never matches an entry such as |AB|.
    ''' </summary>
    Private msProfileList As String
    ''' <summary>
    ''' Change timestamps held only in memory; callers set and read them through ChangedData,
    ''' ChangedSignals and ChangedBackTest, and nothing here writes them to the settings store.
    ''' </summary>
    Private mdChangedData As DateTime
    Private mdChangedSignals As DateTime
    Private mdChangedBackTest As DateTime

    Private mcolUpdateQueries As New SortedDictionary(Of String, DAO.QueryDef)

#End Region

#Region "FRIEND PROZERTIES: Set/Get CProfile definitions (name followed by File>Open Properties fields)"

    ''' <summary>
    ''' Leaves name and database path empty, so ProfileDatabase or Name must be assigned before any
    ''' member that calls Initialize, because the first Initialize opens the CIni at
    ''' msProfileDatabase.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        moDSSSettings = New CProfileDSSSettings
    End Sub

    ''' <summary>
    ''' Assigning through the Name property also derives the short name and the .otp path, so the
    ''' profile is ready for lazy initialization.
    ''' </summary>
    Public Sub New(ByVal sProfileName As String)
        MyBase.New()
        Name = sProfileName
        moDSSSettings = New CProfileDSSSettings
    End Sub

    Public Property Name() As String Implements IWorld.Name
        Get
            Return msProfileName
        End Get
        Set(ByVal sProfileName As String)
            msProfileName = sProfileName
            ' The short name is checked against every profile already in goGlobals.gcolProfiles,
            ' with the digit suffix search starting at 1; UniqueProfileShortName shows the
            ' resulting forms.
            msProfileShortName = UniqueProfileShortName(sProfileName, "1")
            ' The database path is rebuilt from the name on every assignment and overwrites any
            ' earlier ProfileDatabase value. ValidateProfileName tests for an existing file at
            ' this same path.
            msProfileDatabase = modAppUtils.UserAppPath & "\PROFILES\" & msProfileName & ".otp"
        End Set
    End Property

    ''' <summary>
    ''' Releases the settings store and the query cache and clears mbInitialized. The object stays
    ''' usable: the next getter that calls Initialize reopens the CIni from msProfileDatabase and
    ''' reloads all settings.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not moIni Is Nothing Then moIni.Dispose()
        moIni = Nothing
        mcolUpdateQueries.Clear()
        mbInitialized = False
    End Sub

    Public ReadOnly Property DSSSettings As CProfileDSSSettings
        Get
            Return moDSSSettings
        End Get
    End Property

    Public Property ProcessDSS As Boolean
        Get
            Return mbProcessDSS
        End Get
        Set(ByVal Value As Boolean)
            mbProcessDSS = Value
            ' Written through to the DSS section at once. LoadTestSettings reads it back as the
            ' Process item on the next load.
            moIni.SaveData("DSS", "Process", mbProcessDSS)
        End Set
    End Property

    Public Property ActiveListId As String
        Get
            ' Not cached: each get reads the OmniScans section, so an empty string comes back
            ' until a list id has been saved.
            Return moIni.LoadData("OmniScans", "ActiveList", String.Empty)
        End Get
        Set(ByVal Value As String)
            moIni.SaveData("OmniScans", "ActiveList", Value)
        End Set
    End Property

    Public Property FLUsesDSSView As Boolean
        Get
            Return mbFLUsesDSSView
        End Get
        Set(ByVal Value As Boolean)
            moIni.SaveData("DSS", "FLUsesDSSView", Value)
            mbFLUsesDSSView = Value
        End Set
    End Property

    Public Property DynamicScanLastRunDate(ByVal sScanId As String) As Date
        Get
            ' Each scan id gets its own key, <id>_LastRunDate, in the DynamicScan section. A scan
            ' that has never run returns 1 January 1900.
            Return moIni.LoadData("DynamicScan", sScanId & "_LastRunDate", New Date(1900, 1, 1))
        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("DynamicScan", sScanId & "_LastRunDate", Now)
        End Set
    End Property

    Public Property Shortname() As String
        Get
            Return msProfileShortName
        End Get
        Set(ByVal sName As String)
            msProfileShortName = sName
        End Set
    End Property

    Public Property ProfileDatabase() As String
        Get
            Return msProfileDatabase
        End Get
        Set(ByVal sProfileDatabase As String)
            msProfileDatabase = sProfileDatabase
        End Set
    End Property

    Public ReadOnly Property ProfileType() As enuProfileType
        Get
            ' Getters that read loaded fields call Initialize(False) first. After the first full
            ' load this returns at once, so the cost is a flag check.
            Initialize(False)
            Return mnProfileType
        End Get
    End Property

    Public ReadOnly Property SymbolType() As String
        Get
            Initialize(False)
            Return msSymbolType
        End Get
    End Property

    Public ReadOnly Property SymbolTypeEnum() As enuSymbolType
        Get
            ' Does not call Initialize. It returns whatever the last Initialize stored, which is
            ' the enum's default value before the first load.
            Return mnSymbolType
        End Get
    End Property

    Public ReadOnly Property ProfileDB() As String
        Get
            Return msProfileDatabase
        End Get
    End Property

    Public Property GlobalScope() As Boolean
        Get
            Initialize(False)
            Return mbGlobalScope
        End Get
        Set(ByVal bScope As Boolean)
            ' Passing True makes Initialize open the CIni even when the profile is already marked
            ' as loaded, so the save below has a store to write to.
            Initialize(True)
            moIni.SaveData(PROFILE_SECT_DESC, PROFILE_GLOBAL, bScope)
            mbGlobalScope = bScope
        End Set
    End Property

    ''' <summary>
    ''' Global-scope profiles keep their configuration in the shared database at
    ''' goGlobals.ConfigDatabasePath; all others use their own .otp file. Initialize runs first so
    ''' that mbGlobalScope reflects the stored Global item.
    ''' </summary>
    Public Function ConfigurationDatabase() As String
        Initialize(False)
        If mbGlobalScope Then
            Return goGlobals.ConfigDatabasePath
        Else
            Return msProfileDatabase
        End If
    End Function


    Public ReadOnly Property SignalsRunDate() As Date
        Get
            ' When this instance is the active profile (goProfile), the date is read through the
            ' shared goProfileIni. Any other profile opens its own CIni and reads the same Task
            ' List item. Both paths default to 1 January 1998.
            If goProfile Is Me Then
                Return goProfileIni.LoadData(INI_SECT_TASK_LIST, "Signal Date Long", New Date(1998, 1, 1))
            Else
                Initialize(True)
                Return moIni.LoadData(INI_SECT_TASK_LIST, "Signal Date Long", New Date(1998, 1, 1))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Empties the list, so every GreyColumn get returns False until entries are flagged again.
    ''' </summary>
    Public Sub GreyReset()
        msProfileList = ""
    End Sub

    Public Property GreyColumn(ByVal sProfile As String) As Boolean
        Get
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Int16
            Dim sSuffix As String = Nothing

            ' When CPeriod.DeductPrefix recognises a period prefix, only the remaining suffix is
            ' searched. Example: after the setter stores |ABC|, a get of ABC finds |ABC| and
            ' returns True.
            If CPeriod.DeductPrefix(sProfile, nPeriodicity, nCompression, sSuffix) Then sProfile = sSuffix
            Return (InStr(msProfileList, "|" & sProfile & "|") > 0)
        End Get
        Set(ByVal bFlag As Boolean)
            ' Only a True assignment changes the list. Assigning False leaves existing entries in
            ' place; GreyReset is the only way to clear them.
            If bFlag Then msProfileList = msProfileList & "|" & sProfile & "|"
        End Set
    End Property

    Public Property ChangedData() As Date
        Get
            Return mdChangedData
        End Get
        Set(ByVal dNewDate As Date)
            mdChangedData = dNewDate
        End Set
    End Property

    Public Property ChangedSignals() As Date
        Get
            Return mdChangedSignals
        End Get
        Set(ByVal dNewDate As Date)
            mdChangedSignals = dNewDate
        End Set
    End Property

    Public Property ChangedBackTest() As Date
        Get
            ' A stored date later than the current clock is replaced by goGlobals.OT_Now when
            ' read, so callers never see a backtest change time in the future.
            If mdChangedBackTest > Now Then mdChangedBackTest = goGlobals.OT_Now
            Return mdChangedBackTest
        End Get
        Set(ByVal dNewDate As Date)
            mdChangedBackTest = dNewDate
        End Set
    End Property

    Public ReadOnly Property ProfileMode() As enuProfileMode Implements IWorld.ProfileMode
        Get
            Initialize(False)
            Return mnProfileMode
        End Get
    End Property

    Public ReadOnly Property IsEODProfile() As Boolean Implements IWorld.IsEODProfile
        Get
            Initialize(False)
            Return mnProfileMode = enuProfileMode.gnENDOFDAY_PROFILE
        End Get
    End Property

    Public ReadOnly Property IsRTProfile() As Boolean Implements IWorld.IsRTProfile
        Get
            Initialize(False)
            Return mnProfileMode = enuProfileMode.gnREALTIME_PROFILE
        End Get
    End Property

    Public Property IsUsingZacksGroups As Boolean
        Get
            Initialize(False)
            Return mbUsingZacksGroups
        End Get
        Set
            moIni.SaveData(PROFILE_SECT_GLOBAL, "UsingZacksGroups", Value)
            mbUsingZacksGroups = Value
        End Set
    End Property


    Public ReadOnly Property IsOmniScanProfile() As Boolean
        Get
            Initialize(False)
            ' True only for stock profiles in end-of-day or real-time mode. Futures, funds and
            ' test-mode profiles are excluded.
            Return mnProfileType = enuProfileType.PROFILE_TYPE_STOCK AndAlso (mnProfileMode = enuProfileMode.gnENDOFDAY_PROFILE OrElse mnProfileMode = enuProfileMode.gnREALTIME_PROFILE)
        End Get
    End Property

    Public ReadOnly Property IsTestProfile() As Boolean Implements IWorld.IsTestProfile
        Get
            Initialize(False)
            Return (mnProfileMode = enuProfileMode.gnTEST_PROFILE)
        End Get
    End Property

    Public ReadOnly Property IsUsingRTLoadSave() As Boolean
        Get
            Initialize(False)
            ' Delegates to AllowsIntradayPeriodicities, which returns True for every profile.
            Return AllowsIntradayPeriodicities
        End Get
    End Property

    Public ReadOnly Property AllowsIntradayPeriodicities As Boolean
        Get
            Initialize(False)
            Return True '1.0426
        End Get
    End Property


    Public Property Description() As String
        Get
            Initialize(False)
            Return msDescription
        End Get
        Set(sDescription As String)
            ' Initialize runs before the assignment. It makes sure the CIni exists for the save,
            ' and it stops a first load from replacing msDescription after it has been set.
            Initialize(False)
            msDescription = sDescription

            moIni.SaveData(PROFILE_SECT_DESC, PROFILE_ITEM_DESC, sDescription)
        End Set
    End Property

    ''' <summary>
    ''' Returns the cached minimum without calling Initialize. GetAnalyzeSettings and
    ''' CalculateBTEndDate fall back to this pair when no periodicity or trade period is given.
    ''' </summary>
    Public ReadOnly Property MinPeriodicity() As enuPeriodicity Implements IWorld.MinPeriodicity
        Get
            Return mnMinPeriodicity
        End Get
    End Property

    Public ReadOnly Property MinCompression() As Int16 Implements IWorld.MinCompression
        Get
            Return mnMinCompression
        End Get
    End Property

    Public ReadOnly Property BTLength() As Integer
        Get
            Return mtSettings.nLenBT
        End Get
    End Property

    Public ReadOnly Property BTEndDate() As Date
        Get
            Return mtSettings.dBTEndDate
        End Get
    End Property

    Public ReadOnly Property BTMaxPeriodLength() As Integer
        Get
            ' Non-time-based periods and ticks return the update compression itself, and
            ' ONE_MINUTE does the same. Calendar periodicities map to fixed day counts that ignore
            ' compression: weekly gives 7, quarterly 92 and yearly 366. Any other update
            ' periodicity raises an error.
            If CPeriod.IsNonTimeBased(mnUpdatePeriodicity) OrElse mnUpdatePeriodicity = enuPeriodicity.TR_TICK Then
                BTMaxPeriodLength = mnUpdateCompression
            Else
                Select Case mnUpdatePeriodicity
                    Case enuPeriodicity.TR_DAILY
                        BTMaxPeriodLength = 1

                    Case enuPeriodicity.TR_WEEKLY
                        BTMaxPeriodLength = 7

                    Case enuPeriodicity.TR_MONTHLY
                        BTMaxPeriodLength = 31

                    Case enuPeriodicity.TR_QUARTERLY
                        BTMaxPeriodLength = 92

                    Case enuPeriodicity.TR_YEARLY
                        BTMaxPeriodLength = 366

                    Case enuPeriodicity.ONE_MINUTE
                        BTMaxPeriodLength = mnUpdateCompression

                    Case Else
                        Err.Raise(vbObjectError, , "Invalid backtest update periodicity " & CInt(mnUpdatePeriodicity))
                End Select
            End If
        End Get
    End Property

    Public ReadOnly Property FTLength() As Integer
        Get
            Return mtSettings.nLenFT
        End Get
    End Property

    Public ReadOnly Property FloatingBTPeriod() As Boolean
        Get
            FloatingBTPeriod = mtSettings.bFloatingBacktest
        End Get
    End Property

    Public Property AnalyzeGroupComponents() As Boolean
        Get
            ' Group analysis is off whenever goGlobals.GroupTrader is False. Otherwise the Task
            ' List item is read through goProfileIni, the active profile's store, not this
            ' instance's moIni, and the setter writes to that same shared store.
            If Not goGlobals.GroupTrader Then Return False Else _
            Return goProfileIni.LoadData(INI_SECT_TASK_LIST, "AnalyzeGroups", goGlobals.GroupTrader)
        End Get
        Set(bValue As Boolean)
            goProfileIni.SaveData(INI_SECT_TASK_LIST, "AnalyzeGroups", bValue)
        End Set
    End Property

    Public Property RunPortfolioSimulation As Boolean
        Get
            ' Read from the store on every call, defaulting to True. LoadAnalysisSettings uses it
            ' to derive the EnableDataForReports default.
            Return moIni.LoadData(INI_SECT_TASK_LIST, "RunPortfolioSimulation", True)
        End Get
        Set(bValue As Boolean)
            moIni.SaveData(INI_SECT_TASK_LIST, "RunPortfolioSimulation", bValue)
        End Set
    End Property

    Public ReadOnly Property PlotGroupChart(bETF As Boolean) As Boolean
        Get
            ' The ETF and group traders keep separate sections with the same item names. These
            ' getters read the store on every call, using the same defaults that
            ' LoadGroupTraderSettings applies.
            If bETF Then Return moIni.LoadData(PROFILE_SECT_ETFTRADER, PROFILE_ITEM_PLOTGROUPCHART, True) Else _
            Return moIni.LoadData(PROFILE_SECT_GROUPTRADER, PROFILE_ITEM_PLOTGROUPCHART, True)
        End Get
    End Property

    Public ReadOnly Property FastGroupCharts(bETF As Boolean) As Boolean
        Get
            If bETF Then Return moIni.LoadData(PROFILE_SECT_ETFTRADER, PROFILE_ITEM_FASTPLOT, False) Else _
            Return moIni.LoadData(PROFILE_SECT_GROUPTRADER, PROFILE_ITEM_FASTPLOT, False)
        End Get
    End Property

    Public ReadOnly Property PlotMainSymbolOnly(bETF As Boolean) As Boolean
        Get
            If bETF Then Return moIni.LoadData(PROFILE_SECT_ETFTRADER, PROFILE_ITEM_PLOTMAINSYMBOLONLY, True) Else _
            Return moIni.LoadData(PROFILE_SECT_GROUPTRADER, PROFILE_ITEM_PLOTMAINSYMBOLONLY, True)
        End Get
    End Property

    Public ReadOnly Property RunStrategiesOnGroups(bETF As Boolean) As Boolean
        Get
            ' The default depends on the section: True for the ETF trader and False for the group
            ' trader, matching bDefaultPlotGroupSymbolOnly in LoadGroupTraderSettings.
            If bETF Then Return moIni.LoadData(PROFILE_SECT_ETFTRADER, PROFILE_ITEM_RUNSTRATEGIESONGROUPS, True) Else _
            Return moIni.LoadData(PROFILE_SECT_GROUPTRADER, PROFILE_ITEM_RUNSTRATEGIESONGROUPS, False)
        End Get
    End Property

    Public Property ChartBookPage As String
        Get
            Return moIni.LoadData(PROFILE_SECT_GLOBAL, PROFILE_ITEM_CHARTBOOKPAGE, "Main")
        End Get
        Set(sPage As String)
            moIni.SaveData(PROFILE_SECT_GLOBAL, PROFILE_ITEM_CHARTBOOKPAGE, sPage)
        End Set
    End Property

    Public Property FixedMarketDate() As Boolean
        Get
            Return mtSettings.bFixedMarketDate
        End Get
        Set(ByVal bFixedMarketDate As Boolean)
            ' The fixed-date flag and the date are written to Time Periods, the section
            ' LoadTestSettings reads them back from.
            moIni.SaveData("Time Periods", "FixedMarketDate", bFixedMarketDate)
            mtSettings.bFixedMarketDate = bFixedMarketDate
        End Set
    End Property

    Public Property MarketDate() As Date
        Get
            ' With a fixed market date the stored date is returned; otherwise the system clock is.
            ' Setting MarketDate persists the date but does not turn the fixed flag on, so the
            ' date only takes effect once FixedMarketDate is True.
            If mtSettings.bFixedMarketDate Then Return mtSettings.dMarketDate Else Return Now
        End Get
        Set(ByVal dMarketDate As Date)
            moIni.SaveData("Time Periods", "MarketDate", dMarketDate)
            mtSettings.dMarketDate = dMarketDate
        End Set
    End Property

    Public Property AnalyzeFormingBars() As Boolean
        Get
            Return mbAnalyzeFormingBars
        End Get
        Set(ByVal bAnalyze As Boolean)
            ' The analysis setters write to the Analysis section before updating the field, using
            ' the same keys LoadAnalysisSettings reads.
            moIni.SaveData("Analysis", "AnalyzeFormingBars", bAnalyze)
            mbAnalyzeFormingBars = bAnalyze
        End Set
    End Property

    Public Property FormingBarsIntradayFrequency As Integer
        Get
            Return mnFormingBarsIntradayFrequency
        End Get
        Set(ByVal nFormingBarsIntradayFrequency As Integer)
            moIni.SaveData("Analysis", "FormingBarsIntradayFrequency", nFormingBarsIntradayFrequency)
            mnFormingBarsIntradayFrequency = nFormingBarsIntradayFrequency
        End Set
    End Property

    Public Property FormingBarsEODFrequency As Integer
        Get
            Return mnFormingBarsEODFrequency
        End Get
        Set(ByVal nFormingBarsEODFrequency As Integer)
            moIni.SaveData("Analysis", "FormingBarsEODFrequency", nFormingBarsEODFrequency)
            mnFormingBarsEODFrequency = nFormingBarsEODFrequency
        End Set
    End Property


    Public Property AnalyzePriorBarCompletion() As Boolean
        Get
            Return mbAnalyzePriorBarCompletion
        End Get
        Set(ByVal bAnalyze As Boolean)
            moIni.SaveData("Analysis", "AnalyzePriorBarCompletion", bAnalyze)
            mbAnalyzePriorBarCompletion = bAnalyze
        End Set
    End Property

    Public Property SecondsPriorBarCompletion() As Integer
        Get
            Return mnSecondsPriorBarCompletion
        End Get
        Set(ByVal nSeconds As Integer)
            moIni.SaveData("Analysis", "SecondsPriorBarCompletion", nSeconds)
            mnSecondsPriorBarCompletion = nSeconds
        End Set
    End Property

    Public Property EnableDataForReports() As Boolean
        Get
            Return mbEnableDataForReports
        End Get
        Set(ByVal bEnable As Boolean)
            moIni.SaveData("Analysis", "EnableDataForReports", bEnable)
            mbEnableDataForReports = bEnable
        End Set
    End Property
#End Region

#Region "FRIEND METHODS:  Initialize - "
    ''' <summary>
    ''' Loads the profile's description, type, mode, scope, flags, DSS, test, analysis and
    ''' non-time-based period settings from the CIni. The CIni is opened when it is absent and
    ''' either bSetIni is True or the profile is not yet loaded. Once mbInitialized is True the rest
    ''' is skipped. Getters pass False; setters that must save pass True. Any exception clears name,
    ''' type and path and is rethrown as CException, so the profile no longer points at its
    ''' database.
    ''' </summary>
    Private Sub Initialize(ByVal bSetIni As Boolean)
        Dim sDefaultSetup As String, bDefaultSetup As Boolean
        Dim sActiveMode As String
        Dim oEasySetup As IEasySetup = Nothing
        Try
            If moIni Is Nothing AndAlso (bSetIni Or Not mbInitialized) Then moIni = New CIni(msProfileDatabase, "Ini")

            'has a search/complete already taken place?
            If mbInitialized Then Return

            'EASYSETUP: retrieve default for profile, use this default overriding global default
            If Not goEasySetupManager Is Nothing Then
                ' A profile-level DefaultSetup takes effect only when goEasySetupManager can
                ' resolve it. An empty or unknown name falls back to the manager's global default.
                ' The manager is shared, so loading a profile changes the default setup for every
                ' user of it.
                sDefaultSetup = moIni.LoadData(PROFILE_SECT_GLOBAL, "DefaultSetup", String.Empty)
                bDefaultSetup = If(sDefaultSetup <> String.Empty, goEasySetupManager.TryGetSetup(sDefaultSetup, oEasySetup), False)
                If bDefaultSetup Then
                    goEasySetupManager.DefaultSetup = sDefaultSetup
                Else
                    goEasySetupManager.DefaultSetup = goEasySetupManager.GlobalDefaultSetup
                End If
            End If

            ' A missing Type item is treated as Stocks. Only the values Stocks, Futures and Funds
            ' are accepted.
            msSymbolType = moIni.LoadData(PROFILE_SECT_DESC, PROFILE_ITEM_TYPE, "Stocks")

            Select Case msSymbolType
                Case "Stocks"
                    mnProfileType = enuProfileType.PROFILE_TYPE_STOCK
                    mnSymbolType = enuSymbolType.gnSTOCK
                Case "Futures"
                    mnProfileType = enuProfileType.PROFILE_TYPE_FUTURES
                    mnSymbolType = enuSymbolType.gnFUTURE
                Case "Funds"
                    mnProfileType = enuProfileType.PROFILE_TYPE_FUND
                    mnSymbolType = enuSymbolType.gnFUND
                Case Else
                    ' An unknown type shows an error, blanks the name, type string and database
                    ' path, and returns without setting mbInitialized. Every later getter
                    ' therefore repeats this check and the message.
                    MsgBox("Invalid profile type", MsgBoxStyle.Critical, "Open Profile")
                    msSymbolType = ""
                    msProfileName = ""
                    msProfileDatabase = ""
                    mnProfileType = enuProfileType.PROFILE_TYPE_STOCK
                    mnSymbolType = enuSymbolType.gnSTOCK
                    Return
            End Select

            'for backward compatibility.. just check signs data in case metstock profiles
            sActiveMode = moIni.LoadData(PROFILE_SECT_DESC, PROFILE_ITEM_MODE, "EOD")
            ' The mode is compared upper-cased, so rt or Eod are accepted. Anything unrecognised,
            ' including an empty value, becomes end-of-day.
            Select Case UCase$(sActiveMode)
                Case "RT"
                    mnProfileMode = enuProfileMode.gnREALTIME_PROFILE
                Case "EOD"
                    mnProfileMode = enuProfileMode.gnENDOFDAY_PROFILE
                Case "TEST"
                    mnProfileMode = enuProfileMode.gnTEST_PROFILE
                Case Else
                    mnProfileMode = enuProfileMode.gnENDOFDAY_PROFILE
            End Select

            mbGlobalScope = moIni.LoadData(PROFILE_SECT_DESC, PROFILE_GLOBAL, False)
            msDescription = moIni.LoadData(PROFILE_SECT_DESC, PROFILE_ITEM_DESC, "")
            mbMechanical = moIni.LoadData(PROFILE_SECT_GLOBAL, "Mechanical", True)
            mbUsingZacksGroups = moIni.LoadData(PROFILE_SECT_GLOBAL, "UsingZacksGroups", False)
            moDSSSettings.LoadSettings(moIni)
            mbFLUsesDSSView = moIni.LoadData("DSS", "FLUsesDSSView", False)

            ' Order matters here. mnProfileMode is set above before LoadAnalysisSettings, which
            ' needs it for the EnableDataForReports default. LoadTestSettings assigns DSSActivated
            ' from the DSS section after moDSSSettings.LoadSettings has already run.
            LoadTestSettings()
            LoadAnalysisSettings()
            LoadNTBPeriodSettings()

            If goGlobals.goIni IsNot Nothing Then
                ' The market-reversal display option is global: it is read from goGlobals.goIni
                ' and refreshed whenever a profile loads.
                goGlobals.DisplayMarketReversals = goGlobals.goIni.LoadData("Options", "DisplayMarketReversals", False)
            End If

            mbInitialized = True

        Catch ex As Exception
            ' On any exception the identity fields are cleared before the rethrow, and
            ' mbInitialized stays False, so the next getter tries a full load again.
            msSymbolType = ""
            msProfileName = ""
            msProfileDatabase = ""
            mnProfileType = enuProfileType.PROFILE_TYPE_STOCK

            Throw New CException("Profile Initialization Error", ex)
        End Try
    End Sub

#End Region

#Region "FRIEND METHODS:  Initialize - Find the next unique short name for this profile"
    ''' <summary>
    ''' Builds a short name of up to three upper-case characters that no profile in
    ''' goGlobals.gcolProfiles already uses. Quotes and square brackets are stripped, an empty
    ''' result becomes p, and the first three characters form the candidate. On a clash the third
    ''' character is replaced by the next digit and the function recurses. Example: Alpha gives ALP;
    ''' if ALP is taken, it tries Al2 and gets AL2, then AL3, and so on. When the digit reaches 9,
    ''' the name passed in is returned as it is, without upper-casing.
    ''' </summary>
    Private Function UniqueProfileShortName(ByVal sName As String, ByVal sChar As String) As String
        Dim sPrefix As String, sSuffix As String, oTestProfile As CProfile

        ' Asc 57 is the character 9, the last digit suffix, so the recursion stops after at most
        ' eight retries.
        If Asc(sChar) >= 57 Then Return sName

        'Remove '[','] and "'" characters
        sName = sName.Replace("'", "")
        sName = sName.Replace("[", "")
        sName = sName.Replace("]", "")

        If Len(sName) = 0 Then sName = "p"
        If Len(sName) > 3 Then
            sPrefix = UCase$(Left$(sName, 3))
        Else
            sPrefix = UCase$(sName)
        End If
        For Each oTestProfile In goGlobals.gcolProfiles.Values
            If sPrefix = oTestProfile.Shortname Then
                sSuffix = Chr(Asc(sChar) + 1)
                If Len(sName) < 3 Then
                    sPrefix = Me.UniqueProfileShortName(sName & sSuffix, sSuffix)
                Else
                    sPrefix = Me.UniqueProfileShortName(Left$(sName, 2) & sSuffix, sSuffix)
                End If
                Exit For
            End If
        Next oTestProfile

        Return sPrefix
    End Function
#End Region

    Public Sub LoadPeriods(ByVal bSuppressWarnings As Boolean)
    End Sub

#Region "FRIEND METHODS: DetermineMinimumPC - Loops thru all periodicity compressions and finds the minimum one"
    ''' <summary>
    ''' Scans the goVote periods marked Analyze and returns, through the ByRef arguments, the lowest
    ''' enuPeriodicity value and, among equal periodicities, the lowest compression. Time-based
    ''' periods that are not calculated count with their own periodicity and compression; all others
    ''' count with their base, and a base of 0 counts as ONE_MINUTE with compression 1. If no period
    ''' is analyzed, the outputs stay N_A and 999. The profile's own minimum fields are not changed.
    ''' </summary>
    Public Sub DetermineMinimumPC(ByRef nMinPeriodicity As enuPeriodicity, ByRef nMinCompression As Int16)
        Dim oPeriod As CPeriod, nIndex As Int32, nPeriodicity As enuPeriodicity, nCompression As Int16

        nMinPeriodicity = enuPeriodicity.N_A
        nMinCompression = 999
        For nIndex = 0 To goVote.NumPeriods - 1
            oPeriod = goVote(nIndex)
            If oPeriod.Analyze Then
                If oPeriod.TimeBased AndAlso Not oPeriod.Calculated Then
                    nPeriodicity = oPeriod.Periodicity
                    nCompression = oPeriod.Compression
                Else
                    nPeriodicity = oPeriod.BasePeriodicity
                    nCompression = oPeriod.BaseCompression
                    If nPeriodicity = 0 Then
                        nPeriodicity = enuPeriodicity.ONE_MINUTE
                        nCompression = 1
                    End If
                End If
                If (nPeriodicity < nMinPeriodicity) Or (nPeriodicity = nMinPeriodicity And nCompression <= nMinCompression) Then
                    nMinPeriodicity = nPeriodicity
                    nMinCompression = nCompression
                End If
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Persists DSS settings through the current CIni. There is no Initialize call, so the store
    ''' must already be open.
    ''' </summary>
    Public Sub SaveDSSSettings()
        moDSSSettings.SaveSettings(moIni)
    End Sub

    ''' <summary>
    ''' Takes ownership of the given CIni: any current store is disposed first, and the new one is
    ''' disposed later by Dispose. mbInitialized is left as it is, so an already loaded profile
    ''' keeps its cached values.
    ''' </summary>
    Public Sub SetProfileIni(ByVal oProfileIni As CIni)
        If moIni IsNot Nothing Then moIni.Dispose()
        moIni = oProfileIni
    End Sub

#Region "FRIEND METHODS: BTEndDate - Calculates the BT end date based on the market date and the length of forward test period"
    ''' <summary>
    ''' Finds the backtest end for a market date. It first steps back over the forward-test period
    ''' on oTP's bars, then snaps the result to the trade date of the update periodicity and
    ''' compression for the same symbol, country and exchange. Without oTP, the trade period for the
    ''' profile's minimum periodicity and compression is used. When nLenFT is 0, or the market date
    ''' is not a valid trade date for oTP, there is no stepping and the market date itself is
    ''' snapped.
    ''' </summary>
    Public Function CalculateBTEndDate(ByVal oTP As INSTradePeriodPC, ByVal dMarketDate As Date, ByVal nUpdatePeriodicity As enuPeriodicity, ByVal nUpdateCompression As Int16, ByVal nLenFT As Int32) As Date
        Dim dBTEndDate As Date, dFinalDate As Date, tTradePeriodPC As INSTradePeriodPC

        'If no tp specified, use smallest interval
        If oTP Is Nothing Then oTP = goTradePeriodMgr(mnMinPeriodicity, mnMinCompression)

        If nLenFT <> 0 Then
            If oTP.IsValidDate(dMarketDate) Then
                dBTEndDate = oTP.DateBarsAfter(dMarketDate, -mtSettings.nLenFT)
            Else
                dBTEndDate = dMarketDate
            End If
        Else
            dBTEndDate = dMarketDate
        End If

        'Calculate end of week/month/quarter/year if applicable
        tTradePeriodPC = goTradePeriodMgr.GetReference(oTP.Symbol, oTP.Country, oTP.Exchange, nUpdatePeriodicity, nUpdateCompression, Nothing, Nothing)
        ' MakeTradeDate maps the stepped date onto the matching trade date of the
        ' update-periodicity trade period found just above.
        dFinalDate = tTradePeriodPC.MakeTradeDate(dBTEndDate)
        Return dFinalDate
    End Function
#End Region

#Region "FRIEND METHODS: NextBTDate - Calculates the end of next period from the BT end period based on the updating periodicity (ONE_MINUTE, 1 day, 1 week, 1 month, 1 year, etc..) and adjusting for trade date"
    ''' <summary>
    ''' Returns the trade date one bar after dPrevBTDate on the update periodicity and compression.
    ''' ValidateNumberOfBarsLoadedEx uses it to count how many bars of the analyzed period fall
    ''' between one backtest end and the next.
    ''' </summary>
    Public Function NextBTDate(ByVal dPrevBTDate As Date) As Date
        Dim oTP As INSTradePeriodPC, dEndDate As Date, dNextDate As Date

        oTP = goTradePeriodMgr(mnUpdatePeriodicity, mnUpdateCompression)

        'First make sure starting date is a valid trade date
        If Not oTP.IsValidDate(dPrevBTDate) Then oTP.GetDateBounds(dPrevBTDate, dEndDate)

        'Then advance by 1 trade date
        dNextDate = oTP.DateBarsAfter(dPrevBTDate, 1)

        Return dNextDate
    End Function
#End Region

#Region "FRIEND METHODS: GetBTDate - Makes a valid date"
    Public Function MakeBTDate(ByVal oTP As INSTradePeriodPC, ByVal dDate As Date) As Date
        ' Dates on or before 1 January 1970 are clamped to that date as a floor. Anything later
        ' becomes a backtest end date through CalculateBTEndDate, using the update settings and
        ' forward-test length.
        If dDate <= New Date(1970, 1, 1) Then
            Return New Date(1970, 1, 1)
        Else
            Return CalculateBTEndDate(oTP, dDate, mnUpdatePeriodicity, mnUpdateCompression, mtSettings.nLenFT)
        End If
    End Function
#End Region

    ''' <summary>
    ''' Rebuilds mtSettings from the Time Periods, Profit Calculation and DSS sections. Pass,
    ''' optimisation state and analyzed-strategy kind are reset to fixed values every time rather
    ''' than read from the store. Absent dates fall back to DEF_DATE. It uses moIni directly, so the
    ''' CIni must be open; Initialize calls it after opening the store.
    ''' </summary>
    Public Sub LoadTestSettings()
        Dim dConvert As Date


        mtSettings.nPass = enuNeuralNetworkPass.ValidationPass
        mtSettings.bOptimized = False
        mtSettings.dLastOptimized = DEF_DATE
        mtSettings.nAnalyzedStrategies = enuAnalyzedStrategies.anaCustomStrategies
        mtSettings.bFixedMarketDate = moIni.LoadData("Time Periods", "FixedMarketDate", False)
        ' The stored market date is used only when the fixed flag is set; otherwise DEF_DATE is
        ' kept and MarketDate reports the live clock instead. dStatsDate starts out equal to the
        ' market date.
        If mtSettings.bFixedMarketDate Then
            mtSettings.dMarketDate = moIni.LoadData("Time Periods", "MarketDate", DEF_DATE)
        Else
            mtSettings.dMarketDate = DEF_DATE
        End If
        mtSettings.dStatsDate = mtSettings.dMarketDate

        ' LabMode: no FT
        mtSettings.nLenBT = moIni.LoadData("Time Periods", "LenBT", 250)

        ' While goGlobals.LabModeBegin is set, the forward-test length is forced to 0 whatever
        ' LenFT holds. DisableFTInLabMode does the same later on demand.
        If goGlobals.LabModeBegin Then
            mtSettings.nLenFT = 0
        Else
            mtSettings.nLenFT = moIni.LoadData("Time Periods", "LenFT", 0)
        End If

        mtSettings.bFloatingBacktest = moIni.LoadData("Time Periods", "FloatingBacktest", True)
        mtSettings.bDynamicBacktest = moIni.LoadData("Time Periods", "DynamicBacktest", False)
        mtSettings.dBTFixedStartDate = moIni.LoadData("Time Periods", "FixedStartDate", DEF_DATE)
        mtSettings.dBTFixedEndDate = moIni.LoadData("Time Periods", "FixedEndDate", DEF_DATE)
        ' A reversed fixed range is swapped rather than rejected: a start in June and an end in
        ' January of the same year load as January to June. The forward-test range below gets the
        ' same treatment.
        If mtSettings.dBTFixedStartDate > mtSettings.dBTFixedEndDate Then
            dConvert = mtSettings.dBTFixedStartDate
            mtSettings.dBTFixedStartDate = mtSettings.dBTFixedEndDate
            mtSettings.dBTFixedEndDate = dConvert
        End If

        mtSettings.bFloatingForwadTest = moIni.LoadData("Time Periods", "FloatingForwardTest", True)
        mtSettings.dFTFixedStartDate = moIni.LoadData("Time Periods", "ForwardStartDate", DEF_DATE)
        mtSettings.dFTFixedEndDate = moIni.LoadData("Time Periods", "ForwardEndDate", DEF_DATE)
        If mtSettings.dFTFixedStartDate > mtSettings.dFTFixedEndDate Then
            dConvert = mtSettings.dFTFixedStartDate
            mtSettings.dFTFixedStartDate = mtSettings.dFTFixedEndDate
            mtSettings.dFTFixedEndDate = dConvert
        End If

        ' Update periodicity and compression drive BTMaxPeriodLength, NextBTDate, MakeBTDate and
        ' AdjustNumRecForTestPeriod. They are also copied into mtSettings so that callers of
        ' GetAnalyzeSettings see them.
        mnUpdatePeriodicity = CType(moIni.LoadData("Time Periods", "UpdatePeriodicity", 4), enuPeriodicity)
        mnUpdateCompression = moIni.LoadData("Time Periods", "UpdateCompression", CType(1, Int16))

        mtSettings.nUpdatePeriodicity = mnUpdatePeriodicity
        mtSettings.nUpdateCompression = mnUpdateCompression

        mtSettings.dBTEndDate = moIni.LoadData("Time Periods", "BTEndDate", DEF_DATE)

        ' When the Profit Calculation section lacks these items, slippage defaults to 0.02 and
        ' entry and exit commission to 0.01 each.
        mtSettings.tCommissions.nCalculationMethod = CType(moIni.LoadData("Profit Calculation", "CalculationMethod", 0), enuCalculationMethod)
        mtSettings.tCommissions.fSlippage = moIni.LoadData("Profit Calculation", "Slippage", 0.02F)
        mtSettings.tCommissions.fEntryCommission = moIni.LoadData("Profit Calculation", "EntryCommission", 0.01F)
        mtSettings.tCommissions.fExitCommission = moIni.LoadData("Profit Calculation", "ExitCommission", 0.01F)

        moDSSSettings.DSSActivated = moIni.LoadData("DSS", "Activated", False)
        ' Process defaults to the Activated flag, so a profile with DSS activated but no Process
        ' item processes DSS. mtSettings.bDSSEnabled mirrors the result.
        mbProcessDSS = moIni.LoadData("DSS", "Process", moDSSSettings.DSSActivated)
        mtSettings.bDSSEnabled = mbProcessDSS

    End Sub

    ''' <summary>
    ''' Loads the forming-bar and prior-bar options from the Analysis section. The
    ''' EnableDataForReports default depends on mnProfileMode, which is why Initialize runs this
    ''' after the mode is known. Test profiles default to True, end-of-day profiles to
    ''' RunPortfolioSimulation, and real-time profiles to False.
    ''' </summary>
    Public Sub LoadAnalysisSettings()
        mbAnalyzeFormingBars = moIni.LoadData("Analysis", "AnalyzeFormingBars", False)
        mbAnalyzePriorBarCompletion = moIni.LoadData("Analysis", "AnalyzePriorBarCompletion", False)
        mnFormingBarsIntradayFrequency = moIni.LoadData("Analysis", "FormingBarsIntradayFrequency", 3) 'default is every 3 minutes
        mnFormingBarsEODFrequency = moIni.LoadData("Analysis", "FormingBarsEODFrequency", MAX_PROFILE_LEN)
        mnSecondsPriorBarCompletion = moIni.LoadData("Analysis", "SecondsPriorBarCompletion", MAX_PROFILE_LEN)
        ' Or and And do not short-circuit, so RunPortfolioSimulation is read from the store even
        ' when the mode alone decides the result.
        mbEnableDataForReports = moIni.LoadData("Analysis", "EnableDataForReports", (mnProfileMode = enuProfileMode.gnTEST_PROFILE) Or ((mnProfileMode = enuProfileMode.gnENDOFDAY_PROFILE) And RunPortfolioSimulation))
    End Sub

    ''' <summary>
    ''' The profile's values overwrite the shared goGlobals calculation prices for Renko, range bars
    ''' and PF. SaveNTBPeriodSettings writes the current globals back, so the globals serve as the
    ''' working values between a load and a save.
    ''' </summary>
    Public Sub LoadNTBPeriodSettings()
        goGlobals.RenkoCalculationPrice = CType(moIni.LoadData(PERIODSETTINGS_TABLE, "RenkoCalculationPrice", 1), enuNTBCalcPrice)
        goGlobals.RangeBarCalculationPrice = CType(moIni.LoadData(PERIODSETTINGS_TABLE, "RangeBarCalculationPrice", 1), enuNTBCalcPrice)
        goGlobals.PFCalculationPrice = CType(moIni.LoadData(PERIODSETTINGS_TABLE, "PFCalculationPrice", 1), enuNTBCalcPrice)
    End Sub

    Public Sub SaveNTBPeriodSettings() Implements IWorld.SaveNTBPeriodsSettings
        moIni.SaveData(PERIODSETTINGS_TABLE, "RenkoCalculationPrice", CInt(goGlobals.RenkoCalculationPrice))
        moIni.SaveData(PERIODSETTINGS_TABLE, "RangeBarCalculationPrice", CInt(goGlobals.RangeBarCalculationPrice))
        moIni.SaveData(PERIODSETTINGS_TABLE, "PFCalculationPrice", CInt(goGlobals.PFCalculationPrice))
    End Sub

    ''' <summary>
    ''' Fills the caller's structure from the ETF Trader or Group Trader section. The defaults
    ''' depend on the trader. The ETF trader sorts by Weight, and weighted voting and running
    ''' strategies on group symbols default to True. The group trader sorts by GCorr, and both
    ''' default to False. SaveGroupTraderSettings writes exactly the keys read here.
    ''' </summary>
    Public Sub LoadGroupTraderSettings(bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.LoadGroupTraderSettings
        Dim sSection As String, sDefSortField As String, bSymbolComponents As Boolean, bDefaultPlotGroupSymbolOnly As Boolean

        If bETF Then
            sSection = PROFILE_SECT_ETFTRADER
            sDefSortField = "Weight"
            bSymbolComponents = True
            bDefaultPlotGroupSymbolOnly = True
        Else
            sSection = PROFILE_SECT_GROUPTRADER
            sDefSortField = "GCorr"
            bSymbolComponents = False
            bDefaultPlotGroupSymbolOnly = False
        End If

        tSettings.sSortField = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_SORTFIELD, sDefSortField)
        tSettings.nTopCharts = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_TOPCHARTS, 10)
        tSettings.nLoopBack = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_LOOPBACK, 15)
        ' The voting method is stored as its integer value; SaveGroupTraderSettings writes it with
        ' CInt in the same form.
        tSettings.nVotingMethod = CType(moIni.LoadData(sSection, PROFILE_VOTING_ITEM_METHOD, 3), enuGroupVotingMethod)
        tSettings.fPercentage = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_PERCENT, 0.4F)
        tSettings.bAnalyzeAll = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_ANALYZEALL, False)
        tSettings.bUseNewAndReinforced = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_USENEW, True)
        tSettings.bWeightedVoting = moIni.LoadData(sSection, PROFILE_VOTING_WEIGHTED, bSymbolComponents)
        tSettings.bPlotGroupChart = moIni.LoadData(sSection, PROFILE_ITEM_PLOTGROUPCHART, True)
        tSettings.bFastPlotting = moIni.LoadData(sSection, PROFILE_ITEM_FASTPLOT, False)
        tSettings.bPlotMainSymbolOnly = moIni.LoadData(sSection, PROFILE_ITEM_PLOTMAINSYMBOLONLY, True)
        tSettings.bRunStrategiesOnGroupSymbols = moIni.LoadData(sSection, PROFILE_ITEM_RUNSTRATEGIESONGROUPS, bDefaultPlotGroupSymbolOnly)

        tSettings.nCorrelationPeriods = moIni.LoadData(sSection, "CorrelationPeriods", 250)
        tSettings.nCorrelationEMAPeriods = moIni.LoadData(sSection, "CorrelationEMAPeriods", 14)
        tSettings.nCorrelationSecantPeriods = moIni.LoadData(sSection, "CorrelationSecantPeriods", 5)
        tSettings.nBetaCorrelationPeriods = moIni.LoadData(sSection, "BetaCorrelationPeriods", 21)
        tSettings.nRelativeStrengthPeriods = moIni.LoadData(sSection, "RelativeStrengthPeriods", 7)

    End Sub

    Public Sub SaveGroupTraderSettings(bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.SaveGroupTraderSettings
        Dim sSection As String

        If bETF Then
            sSection = PROFILE_SECT_ETFTRADER
        Else
            sSection = PROFILE_SECT_GROUPTRADER
        End If

        moIni.SaveData(sSection, PROFILE_VOTING_ITEM_SORTFIELD, tSettings.sSortField)
        moIni.SaveData(sSection, PROFILE_VOTING_ITEM_TOPCHARTS, tSettings.nTopCharts)
        moIni.SaveData(sSection, PROFILE_VOTING_ITEM_LOOPBACK, tSettings.nLoopBack)
        moIni.SaveData(sSection, PROFILE_VOTING_ITEM_METHOD, CInt(tSettings.nVotingMethod))
        moIni.SaveData(sSection, PROFILE_VOTING_ITEM_PERCENT, tSettings.fPercentage)
        moIni.SaveData(sSection, PROFILE_VOTING_ITEM_ANALYZEALL, tSettings.bAnalyzeAll)
        moIni.SaveData(sSection, PROFILE_VOTING_ITEM_USENEW, tSettings.bUseNewAndReinforced)
        moIni.SaveData(sSection, PROFILE_VOTING_WEIGHTED, tSettings.bWeightedVoting)
        moIni.SaveData(sSection, PROFILE_ITEM_PLOTGROUPCHART, tSettings.bPlotGroupChart)
        moIni.SaveData(sSection, PROFILE_ITEM_FASTPLOT, tSettings.bFastPlotting)
        moIni.SaveData(sSection, PROFILE_ITEM_PLOTMAINSYMBOLONLY, tSettings.bPlotMainSymbolOnly)
        moIni.SaveData(sSection, PROFILE_ITEM_RUNSTRATEGIESONGROUPS, tSettings.bRunStrategiesOnGroupSymbols)

        moIni.SaveData(sSection, "CorrelationPeriods", tSettings.nCorrelationPeriods)
        moIni.SaveData(sSection, "CorrelationEMAPeriods", tSettings.nCorrelationEMAPeriods)
        moIni.SaveData(sSection, "CorrelationSecantPeriods", tSettings.nCorrelationSecantPeriods)
        moIni.SaveData(sSection, "BetaCorrelationPeriods", tSettings.nBetaCorrelationPeriods)
        moIni.SaveData(sSection, "RelativeStrengthPeriods", tSettings.nRelativeStrengthPeriods)

    End Sub

#Region "FRIEND METHODS: GetAnalyzeSettings - Get ready to analyze"
    ''' <summary>
    ''' Prepares the settings a caller uses to run analysis. NOT_SPECIFIED selects the profile's own
    ''' minimum periodicity and compression, and an absent trade period is resolved with
    ''' GetDefaultTP. The market date is OT_Now mapped onto oTP's trade date, and the statistics
    ''' date follows it. Returns True only when a floating backtest moved the backtest end date; the
    ''' new date is then also saved to the store and cached in mtSettings.
    ''' </summary>
    Public Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Int16, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IWorld.GetAnalyzeSettings
        Dim dBTEndDate As Date, bChanged As Boolean = False, dMarketDateNow As Date, sActiveListId As String

        If nMinPeriodicity = enuPeriodicity.NOT_SPECIFIED Then
            nMinPeriodicity = mnMinPeriodicity
            nMinCompression = mnMinCompression
        End If

        ' If no tp specified, determine minimum periodicity/compression of data that requires analysis
        If oTP Is Nothing Then
            oTP = GetDefaultTP(nMinPeriodicity, nMinCompression)
        End If

        tSettings = mtSettings
        tSettings.bDSSEnabled = mbProcessDSS
        sActiveListId = ActiveListId

        'Establish parameters for determining what to analyze
        dMarketDateNow = goGlobals.OT_Now
        tSettings.dMarketDate = oTP.MakeTradeDate(dMarketDateNow)
        tSettings.dStatsDate = tSettings.dMarketDate
        tSettings.dSymBTStartDate = Nothing
        tSettings.dSymBTEndDate = Nothing
        tSettings.bOptimizeAsNeeded = False

        'BT period changes as time passes.
        If mtSettings.bFloatingBacktest Then
            dBTEndDate = CalculateBTEndDate(oTP, tSettings.dMarketDate, mnUpdatePeriodicity, mnUpdateCompression, mtSettings.nLenFT)
            ' The comparison is against the end date tSettings inherited from mtSettings, that is,
            ' the last value saved or loaded, or DEF_DATE when none was stored.
            If dBTEndDate <> tSettings.dBTEndDate Then
                tSettings.dBTEndDate = dBTEndDate
                mtSettings.dBTEndDate = dBTEndDate
                moIni.SaveData("Time Periods", "BTEndDate", dBTEndDate)
                bChanged = True
            End If

            ' An end date on or before 2 January 1970 is treated as unset and replaced by the
            ' market date. This replacement reaches the caller only and is not saved.
            If tSettings.dBTEndDate <= New Date(1970, 1, 2) Then
                tSettings.dBTEndDate = tSettings.dMarketDate
            End If

            'End Date is Fixed. Can be set to do not reoptimize on every new bar.
        Else
            ' With a fixed backtest, the configured fixed end date is used and bChanged stays
            ' False.
            tSettings.dBTEndDate = tSettings.dBTFixedEndDate
        End If

        Return bChanged
    End Function
#End Region

    ''' <summary>
    ''' Creates a new signal-watch COM object from its ProgID on every call. With bCurrentListOnly
    ''' it asks for the symbols of the list named by that object's FLList property; otherwise it
    ''' passes an empty list name with False. The symbols come back in atSymbols and the count in
    ''' nSymbols, which is returned.
    ''' </summary>
    Public Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Int32 Implements IWorld.GetProfileSymbols
        Dim oSignalWatch As IOTSignalWatch, nSymbols As Int32

        oSignalWatch = CType(CreateObject("NS.CCtrlSignalWatch"), IOTSignalWatch)

        If bCurrentListOnly Then
            oSignalWatch.GetListSymbols(oSignalWatch.FLList, True, atSymbols, nSymbols)
        Else
            oSignalWatch.GetListSymbols("", False, atSymbols, nSymbols)
        End If
        Return nSymbols

    End Function

    Public Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Int32 Implements IWorld.GetProfileListSymbols

        Dim oSignalWatch As IOTSignalWatch, nSymbols As Int32

        oSignalWatch = CType(CreateObject("NS.CCtrlSignalWatch"), IOTSignalWatch)
        ' An empty sList falls back to the signal-watch object's FLList list; any other name is
        ' queried directly.
        If sList = String.Empty Then
            oSignalWatch.GetListSymbols(oSignalWatch.FLList, True, atSymbols, nSymbols)
        Else
            oSignalWatch.GetListSymbols(sList, True, atSymbols, nSymbols)
        End If

        Return nSymbols
    End Function

    Public Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Int32 Implements IWorld.GetAllSymbols
        Dim oSignalWatch As IOTSignalWatch, nSymbols As Int32
        oSignalWatch = CType(CreateObject("NS.CCtrlSignalWatch"), IOTSignalWatch)
        ' Makes the same FLList request that GetProfileSymbols makes when bCurrentListOnly is
        ' True.
        oSignalWatch.GetListSymbols(oSignalWatch.FLList, True, atSymbols, nSymbols)
        Return nSymbols
    End Function

    Public Function GetMySymbols(ByRef atSymbols() As tSymbol) As Int32 Implements IWorld.GetMySymbols
        ' This and the other IWorld members that throw NotImplementedException give callers
        ' through IWorld an exception instead of a result.
        Throw New NotImplementedException("GetMySymbols not implemented in CProfile")
    End Function

    Public Sub ChartGroup(sGroup As String) Implements IWorld.ChartGroup
        Throw New NotImplementedException("ChartGroup not implemented in CProfile")
    End Sub

#Region "FRIEND METHODS: Get Enabled Strategies"
    ''' <summary>
    ''' Lists the strategy names whose .ots file exists in the user Strategies folder and whose name
    ''' is marked True in the profile's Strategies section. Dir with a pattern is followed by
    ''' repeated Dir() calls until it returns an empty string. Names longer than 64 characters are
    ''' skipped. The array grows by one slot per hit through ReDim Preserve. When nothing is enabled
    ''' the result is Nothing, not an empty array.
    ''' </summary>
    Public Function GetEnabledStrategies() As String()
        Dim sFileName As String, sStrategyName As String, nNumEnabled As Integer
        Dim asStrategies() As String = Nothing

        sFileName = Dir(modAppUtils.UserAppPath & "\Strategies\*.ots")
        Do While Len(sFileName) > 0
            ' Dir's wildcard can also match files whose extension only begins with .ots, so the
            ' exact extension is compared again here, ignoring case.
            If StrComp(System.IO.Path.GetExtension(sFileName), ".ots", vbTextCompare) = 0 Then
                sStrategyName = System.IO.Path.GetFileNameWithoutExtension(sFileName)
                If Len(sStrategyName) <= MAX_STRATEGY_LEN Then
                    If moIni.LoadData("Strategies", sStrategyName, False) Then
                        ReDim Preserve asStrategies(nNumEnabled)
                        asStrategies(nNumEnabled) = sStrategyName
                        nNumEnabled += 1
                    End If
                End If
            End If
            sFileName = Dir()
        Loop
        Return asStrategies
    End Function
#End Region

    ''' <summary>
    ''' Changes only the cached forward-test length. The stored LenFT is untouched, so the next
    ''' LoadTestSettings restores it unless LabModeBegin is set.
    ''' </summary>
    Public Sub DisableFTInLabMode()
        mtSettings.nLenFT = 0
    End Sub

    ''' <summary>
    ''' Sets the target number of bars to load for one periodicity and compression in three places:
    ''' the PeriodSettings table, the first matching goVote period's MinRecs, and
    ''' goGlobals.LimitBarsDaily. The SQL text is built from numeric values only. End-of-day
    ''' profiles recompute the daily limit from all periods through CalculateLimitBarDaily; other
    ''' modes set it to 1.
    ''' </summary>
    Public Sub SetDataLoadLimit(ByVal nNumRec As Int32, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
        Dim sSQL As String, nIndex As Int32

        sSQL = "UPDATE PeriodSettings SET Bars=" & nNumRec & " WHERE Periodicity=" & CInt(nPeriodicity) & " AND Compression=" & CInt(nCompression)

        ' Runs against the database object held in goGlobals.gdbProfile, not through moIni.
        goGlobals.gdbProfile.Execute(sSQL)
        For nIndex = 0 To goVote.NumPeriods - 1
            If goVote(nIndex).Periodicity = nPeriodicity And goVote(nIndex).Compression = nCompression Then
                goVote(nIndex).MinRecs = nNumRec
                Exit For
            End If
        Next nIndex

        ' ProfileMode calls Initialize if needed, so the mode test reads a loaded value.
        If ProfileMode = enuProfileMode.gnENDOFDAY_PROFILE Then
            goGlobals.LimitBarsDaily = CalculateLimitBarDaily()
        Else
            goGlobals.LimitBarsDaily = 1
        End If

    End Sub

    ''' <summary>
    ''' Widens a bar count so that the loaded history reaches the start of the test period. The
    ''' result starts as nNumRec, and dStartDateAdjusted is written only on the paths that compute
    ''' it.
    ''' </summary>
    Public Function AdjustNumRecForTestPeriod(ByVal oTP As INSTradePeriodPC, ByVal nNumRec As Int32, ByVal dNow As Date, ByRef dStartDateAdjusted As Date) As Int32
        Dim tTestStatsTradePC As INSTradePeriodPC, dSymbolStartDate As Date, dRef As Date

        AdjustNumRecForTestPeriod = nNumRec
        ' Floating case: step back nNumRec bars on oTP from now snapped to the update period, then
        ' snap that start onto the update period as well. When the snapped start is earlier, the
        ' bars from it to dNow are recounted. Without a reference trade period, the count and the
        ' date are left unchanged.
        If mtSettings.bFloatingBacktest Then
            tTestStatsTradePC = goTradePeriodMgr.GetReference(oTP.Symbol, oTP.Country, oTP.Exchange, mnUpdatePeriodicity, mnUpdateCompression, Nothing, Nothing)
            If tTestStatsTradePC Is Nothing Then Return nNumRec

            dRef = tTestStatsTradePC.MakeTradeDate(dNow)
            dSymbolStartDate = oTP.DateBarsAfter(dRef, -nNumRec)
            dStartDateAdjusted = tTestStatsTradePC.MakeTradeDate(dSymbolStartDate)
            If dStartDateAdjusted < dSymbolStartDate Then
                AdjustNumRecForTestPeriod = oTP.NumTradeBarsBetween(dStartDateAdjusted, dNow)
            End If
        Else
            ' Fixed case: only a fixed start that is a valid trade date for oTP has any effect.
            ' When it lies at or before the start of the nNumRec window, loading begins 50 bars
            ' before it and the count becomes the number of trade bars from there to dNow.
            ' Otherwise the start is the window start and the count stays nNumRec.
            If oTP.IsValidDate(mtSettings.dBTFixedStartDate) Then
                dRef = oTP.MakeTradeDate(mtSettings.dBTFixedStartDate)
                dSymbolStartDate = oTP.DateBarsAfter(dNow, -nNumRec)
                If dRef <= dSymbolStartDate Then
                    dStartDateAdjusted = oTP.DateBarsAfter(dRef, -50)
                    AdjustNumRecForTestPeriod = oTP.NumTradeBarsBetween(dStartDateAdjusted, dNow)
                Else
                    dStartDateAdjusted = dSymbolStartDate
                End If
            End If
        End If

    End Function

    Public Function ValidateNumberOfBarsLoaded(ByVal bSuppressWarnings As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' For each timeframe listed in the Timeframes section, asks ValidateNumberOfBarsLoadedEx
    ''' whether the test period needs more bars than BarsLoaded_&lt;index&gt;. If it does, the
    ''' larger count, capped at nLimitBars, is stored and copied to the matching goVote period. One
    ''' warning is shown at the end if any timeframe changed. Without an open CIni it returns False
    ''' at once.
    ''' </summary>
    Public Function ValidateNumberOfBarsLoadedVT(ByVal nPeriodFrom As enuPeriodicity, ByVal nCompressionFrom As Int16, ByVal nLimitBars As Int32) As Boolean
        Dim nIndex As Int32, nTemp As Int32, nNumTimeframes As Int32, nOldbars As Int32, nNewbars As Int32
        Dim bChange As Boolean, sMsg As String, nPeriodicity As enuPeriodicity, nCompression As Int16

        sMsg = ""
        If moIni Is Nothing Then Return False
        ' Marks the profile as loaded so that ValidateNumberOfBarsLoadedEx does not return early
        ' and later getters do not reload settings over the current mtSettings.
        mbInitialized = True
        nNumTimeframes = moIni.LoadData("Timeframes", "NumTimeframes", 0)
        For nIndex = 0 To nNumTimeframes - 1
            nPeriodicity = CType(moIni.LoadData("Timeframes", "Periodicity_" & nIndex, CInt(enuPeriodicity.TR_DAILY)), enuPeriodicity)
            nCompression = CShort(moIni.LoadData("Timeframes", "Compression_" & nIndex, 1))
            nOldbars = moIni.LoadData("Timeframes", "BarsLoaded_" & nIndex, LIMITBARSDAILYDEFAULT)
            If ValidateNumberOfBarsLoadedEx(nPeriodicity, nCompression, nOldbars, mtSettings, nNewbars) Then
                bChange = True
                ' Example: a requirement of 1350 bars with nLimitBars 1000 is stored as 1000.
                If nNewbars > nLimitBars Then nNewbars = nLimitBars
                moIni.SaveData("Timeframes", "BarsLoaded_" & nIndex, nNewbars)
                For nTemp = 0 To goVote.NumPeriods - 1
                    If goVote(nTemp).Periodicity = nPeriodicity And goVote(nTemp).Compression = nCompression Then
                        goVote(nTemp).MinRecs = nNewbars
                        Exit For
                    End If
                Next nTemp
            End If
        Next nIndex

        If bChange Then
            If sMsg.Length > 0 Then sMsg = Left$(sMsg, sMsg.Length - 2)
            MsgBox(TL("The total test period is longer than the amount of bars loaded." & vbCrLf & _
                      "The number of bars loaded has been adjusted to match the test period and no more than the max " & nLimitBars & " bars. "), _
                   MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, TL("Not enough data"))
        End If

    End Function

    Public Sub UpdatePlots() Implements IWorld.UpdatePlots
        Throw New NotImplementedException("CProfile.UpdatePlots is not implemented")
    End Sub

    ''' <summary>
    ''' Converts each goVote period's MinRecs into a count of daily bars and returns the largest, at
    ''' least 1. Per compression unit, daily counts 1, weekly 5, monthly 22, quarterly 65 and yearly
    ''' 260; every other periodicity counts 1 regardless of compression. Example: weekly with
    ''' compression 2 and MinRecs 100 gives 5 x 2 x 100 = 1000.
    ''' </summary>
    Private Function CalculateLimitBarDaily() As Int32
        Dim nIndex As Int32, nLimit As Int32, sngBar As Single

        nLimit = 1
        For nIndex = 0 To goVote.NumPeriods - 1
            Select Case goVote(nIndex).Periodicity
                Case enuPeriodicity.TR_DAILY
                    sngBar = 1 * goVote(nIndex).Compression
                Case enuPeriodicity.TR_WEEKLY
                    sngBar = 5 * goVote(nIndex).Compression
                Case enuPeriodicity.TR_MONTHLY
                    sngBar = 22 * goVote(nIndex).Compression
                Case enuPeriodicity.TR_QUARTERLY
                    sngBar = 65 * goVote(nIndex).Compression
                Case enuPeriodicity.TR_YEARLY
                    sngBar = (52 * 5) * goVote(nIndex).Compression
                Case enuPeriodicity.enuPeriodHeikinAshi To enuPeriodicity.ONE_MINUTE
                    sngBar = 1
                Case Else
                    sngBar = 1
            End Select

            If sngBar * goVote(nIndex).MinRecs > nLimit Then nLimit = CInt(sngBar * goVote(nIndex).MinRecs)
        Next nIndex

        Return nLimit
    End Function

    ''' <summary>
    ''' Checks every goVote period, whether or not it is analyzed, and returns True at the first one
    ''' CPeriod.IsIntradayPeriodicity accepts.
    ''' </summary>
    Public Function HasIntradayPeriodicities() As Boolean
        ' Determine if combination contains an intraperiodicity
        For nIndex As Int32 = 0 To goVote.NumPeriods - 1
            If CPeriod.IsIntradayPeriodicity(goVote(nIndex).Periodicity) Then Return True
        Next

        Return False

    End Function

#Region "PRIVATE METHOD: Validate sufficient data loaded for this profile"
    ''' <summary>
    ''' Computes how many bars of one periodicity the test period needs. When that exceeds nOldbars,
    ''' it applies the new count through SetDataLoadLimit and returns True; otherwise it returns
    ''' False. Unloaded profiles, an update periodicity of 0, and non-time-based or calculated
    ''' periods are skipped. nTotalBars is written only when the computation runs.
    ''' </summary>
    Private Function ValidateNumberOfBarsLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nOldbars As Int32, ByVal tSettings As TypeAnalyzeSettings, ByRef nTotalBars As Int32) As Boolean
        Dim oTP As INSTradePeriodPC, dBTEndDate As Date
        Dim nFormingBarOffset As Int32, dCurrentForming As Date, dNextFormingBar As Date

        If Not mbInitialized Or mnUpdatePeriodicity = 0 Then Return False
        ' If not time based or it is a calculated period, ignore
        If Not CPeriod.IsTimeBased(nPeriodicity) OrElse CPeriod.IsCalculated(nPeriodicity) Then Return False

        ' Convert Start/End dates to Symbol Dates
        oTP = goTradePeriodMgr(nPeriodicity, nCompression)

        ' Floating case: backtest length, plus the bars between the current backtest end and the
        ' next one, plus forward-test length, plus 50 spare bars; for example LenBT 250, an offset
        ' of 1 and LenFT 0 give 301. Fixed case: the bars from the fixed start to now, plus 50.
        If tSettings.bFloatingBacktest Then
            dCurrentForming = goGlobals.OT_Now
            dBTEndDate = CalculateBTEndDate(oTP, oTP.MakeTradeDate(dCurrentForming), mnUpdatePeriodicity, mnUpdateCompression, tSettings.nLenFT)
            dNextFormingBar = NextBTDate(dBTEndDate)
            nFormingBarOffset = oTP.NumTradeBarsBetween(dBTEndDate, dNextFormingBar)

            nTotalBars = tSettings.nLenBT + nFormingBarOffset
            nTotalBars += tSettings.nLenFT + 50
        Else
            dBTEndDate = tSettings.dBTFixedStartDate
            nTotalBars = oTP.NumTradeBarsBetween(dBTEndDate, goGlobals.OT_Now) + 50
        End If

        ' Round up to nearest 50 increment
        nTotalBars = ((nTotalBars \ 50) + 1) * 50

        ' Reset new target number of bars for this pc
        ' Always just set the number of bars given period requirements, don't care what was there before
        If nTotalBars > nOldbars Then
            ' The total has already been raised to the next multiple of 50, always by at least one
            ' step: 301 becomes 350 and 350 becomes 400. Only a rounded total above nOldbars
            ' changes anything.
            SetDataLoadLimit(nTotalBars, nPeriodicity, nCompression)
            ValidateNumberOfBarsLoadedEx = True
        End If

    End Function
#End Region


    Public Sub CheckPatternStatsSymbol(ByVal oDP As INSDP)
    End Sub

    Private Sub ClickVote(nButton As enuMouseButtons, nShift As enuKeyMasks, nRec As Integer, oDP As IOTDP, oAnalyze As IAnalyze, nPeriodicity As enuPeriodicity, nCompression As Short) Implements IWorld.ClickVote
        Throw New NotImplementedException("CProfile.ClickVote is not implemented")
    End Sub

    ''' <summary>
    ''' Table names are PAT_STATS_TABLE followed by the number in decimal, so 3 gives PatStats3.
    ''' </summary>
    Public Function GetPatStatTableName(ByVal nStr As Int32) As String
        Return PAT_STATS_TABLE & CStr(nStr)
    End Function

    Public Function PCAnalyzed(nPeriodicity As enuPeriodicity, nCompression As Short) As Boolean Implements IWorld.PCAnalyzed
        Throw New NotImplementedException("CProfile.PCAnalyzed is not implemented")
    End Function

    Public ReadOnly Property NumPCS As Integer Implements IWorld.NumPCS
        Get
            Throw New NotImplementedException("CProfile.NumPCS is not implemented")
        End Get
    End Property

    Public Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean) Implements IWorld.PCByIndex
        Throw New NotImplementedException("CProfile.PCByIndex is not implemented")
    End Sub

    Public Sub Transform() Implements IWorld.Transform
        Throw New NotImplementedException("CProfile.Transform is not implemented")
    End Sub

    Public Sub UpdateWorld(bForced As Boolean) Implements IWorld.UpdateWorld
        Throw New NotImplementedException("CProfile.UpdateWorld is not implemented")
    End Sub

    Public Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean Implements IWorld.FindSymbolEx
        Throw New NotImplementedException("CProfile.FindSymbolEx is not implemented")
    End Function

    Public Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData Implements IWorld.GetRTDataGroup
        Throw New NotImplementedException("CProfile.GetRTDataGroup is not implemented")
    End Function

    Public Function GroupExists(ByVal sGroup As String) As Boolean Implements IWorld.GroupExists
        Throw New NotImplementedException("CProfile.GroupExists is not implemented")
    End Function

    Public Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) Implements IWorld.ResetDataLoadStatistics
        Throw New NotImplementedException("CProfile.ResetDataLoadStatistics is not implemented")
    End Sub

    ''' <summary>
    ''' Copies parameter values into the given indicator by position: string-type entries come from
    ''' asParameterString, all others from afParameterSingle. The loop runs to the indicator's own
    ''' NumParameters rather than nNumParameters, so both arrays need at least that many entries.
    ''' Returns the same instance, or Nothing for a Nothing input.
    ''' </summary>
    Public Shared Function CreateIndicatorObject(ByVal oIndicator As CIndicatorBase, ByVal nNumParameters As Int32, ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single, ByVal asParameterString() As String) As CIndicatorBase
        Dim nParameter As Int32

        If oIndicator Is Nothing Then Return Nothing

        For nParameter = 0 To oIndicator.NumParameters - 1
            If anParameterType(nParameter) = enuParamType.gnPARAM_STRING Then
                oIndicator.ParameterValueString(nParameter) = asParameterString(nParameter)
            Else
                oIndicator.ParameterValue(nParameter) = afParameterSingle(nParameter)
            End If
        Next nParameter

        Return oIndicator

    End Function

    ''' <summary>
    ''' Writes a Parameters element with one Parameter child per entry, each carrying the name, the
    ''' type as an integer, and a value. Numeric values are written with Single.ToString under the
    ''' current culture and read back with Single.Parse, so the round trip relies on the same
    ''' culture at both ends.
    ''' </summary>
    Private Shared Sub AddIndicatorParameters(ByRef xmlOmniScript As System.Xml.XmlTextWriter, ByVal nNumParameters As Int32, ByVal asParameterName() As String, ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single, ByVal asParameterString() As String)
        Dim nParameter As Int32
        With xmlOmniScript
            .WriteStartElement("Parameters")

            For nParameter = 0 To nNumParameters - 1
                .WriteStartElement("Parameter")
                .WriteAttributeString("name", asParameterName(nParameter))
                .WriteAttributeString("type", CInt(anParameterType(nParameter)).ToString)
                If anParameterType(nParameter) = enuParamType.gnPARAM_STRING Then
                    .WriteAttributeString("value", asParameterString(nParameter))
                Else
                    .WriteAttributeString("value", afParameterSingle(nParameter).ToString)
                End If
                .WriteEndElement()
            Next nParameter

            .WriteEndElement()
        End With
    End Sub

    ''' <summary>
    ''' Serialises an indicator column definition into a string holding a single Settings element;
    ''' no XML declaration is written because WriteStartDocument is never called. Besides the
    ''' attributes ReadSystemColumnSettings reads, it adds timeframe, timeframeMethod and lower,
    ''' which that reader does not read.
    ''' </summary>
    Public Shared Function BuildIndicatorColumnSettings(ByVal bStandardLibrary As Boolean, ByVal sProgId As String, ByVal sFormula As String, ByVal sBaseSymbol As String, ByVal nTimeframe As Integer, ByVal nTimeframeMethod As enuHigherTimeframesMethod, ByVal nNumParameters As Int32, ByVal asParameterName() As String, ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single, ByVal asParameterString() As String, ByVal bLower As Boolean) As String
        Dim xs As New System.IO.MemoryStream, sr As System.IO.StreamReader
        Dim xmlWriter As New System.Xml.XmlTextWriter(xs, System.Text.Encoding.UTF8), sResults As String

        ' Add Indicator Details
        With xmlWriter
            .WriteStartElement("Settings")
            .WriteAttributeString("progid", sProgId)
            .WriteAttributeString("stdlib", bStandardLibrary.ToString)
            .WriteAttributeString("formula", sFormula)
            .WriteAttributeString("baseSymbol", sBaseSymbol)
            .WriteAttributeString("timeframe", nTimeframe.ToString)
            .WriteAttributeString("timeframeMethod", CInt(nTimeframeMethod).ToString)
            .WriteAttributeString("lower", bLower.ToString)

            AddIndicatorParameters(xmlWriter, nNumParameters, asParameterName, anParameterType, afParameterSingle, asParameterString)

            .WriteEndElement()
        End With
        ' The writer must be flushed before reading, or buffered output may not have reached the
        ' MemoryStream. Closing the writer also closes the stream, which is why the text is read
        ' out first.
        xmlWriter.Flush()
        sr = New System.IO.StreamReader(xs)
        xs.Seek(0, System.IO.SeekOrigin.Begin)
        sResults = sr.ReadToEnd
        xmlWriter.Close()
        sr.Dispose()

        Return sResults
    End Function

    ''' <summary>
    ''' Parses a string from BuildSystemColumnSettings or BuildIndicatorColumnSettings back into the
    ''' ByRef outputs. Null or empty input returns False with the outputs untouched, and malformed
    ''' XML makes LoadXml throw. The parameter arrays are re-dimensioned to the number of Parameter
    ''' nodes, so zero parameters give empty arrays. At each index only the array that matches the
    ''' parameter's type receives a value.
    ''' </summary>
    Public Shared Function ReadSystemColumnSettings(ByVal sSettings As String, ByRef bStandardLibrary As Boolean, ByRef sProgId As String, ByRef sFormula As String, ByRef sBaseSymbol As String, ByRef nNumParameters As Int32, ByRef asParameterName() As String, ByRef anParameterType() As enuParamType, ByRef afParameterSingle() As Single, ByRef asParameterString() As String) As Boolean

        Dim xmlProps As New System.Xml.XmlDocument, xnProps As System.Xml.XmlNode
        Dim xnModule As System.Xml.XmlNodeList, nIndex As Int32

        ' Check for settings content
        If sSettings Is Nothing OrElse sSettings.Length = 0 Then Return False

        ' Attempt to load properties from provide settings
        xmlProps.LoadXml(sSettings)

        ' Ensure successful load of properties
        If xmlProps.InnerXml.Length <= 0 Then Return False

        ' Position to root source nod and retrieve details
        xnProps = xmlProps.SelectSingleNode("/Settings")
        ' progid is read directly from the first matching attribute node rather than through
        ' GetXMLValue, so the Settings element has to carry that attribute.
        sProgId = xnProps.SelectNodes("@progid")(0).Value
        bStandardLibrary = Boolean.Parse(GetXMLValue(xnProps, "@stdlib"))
        sFormula = GetXMLValue(xnProps, "@formula")
        sBaseSymbol = GetXMLValue(xnProps, "@baseSymbol")

        ' Load details related to newly created column
        xnModule = xnProps.SelectNodes("/Settings/Parameters/Parameter")
        nNumParameters = xnModule.Count
        ReDim asParameterName(nNumParameters - 1), anParameterType(nNumParameters - 1), afParameterSingle(nNumParameters - 1), asParameterString(nNumParameters - 1)
        For nIndex = 0 To xnModule.Count - 1
            asParameterName(nIndex) = GetXMLValue(xnModule(nIndex), "@name")
            ' The type attribute is the integer the writer produced with CInt, converted back to
            ' enuParamType.
            anParameterType(nIndex) = CType(CInt(GetXMLValue(xnModule(nIndex), "@type")), enuParamType)
            If anParameterType(nIndex) = enuParamType.gnPARAM_STRING Then
                asParameterString(nIndex) = GetXMLValue(xnModule(nIndex), "@value")
            Else
                afParameterSingle(nIndex) = Single.Parse(GetXMLValue(xnModule(nIndex), "@value"))
            End If
        Next nIndex

        Return True
    End Function

    ''' <summary>
    ''' The same positional copy as CreateIndicatorObject, for systems; the loop bound is the
    ''' system's own NumParameters.
    ''' </summary>
    Public Shared Function CreateSystemObject(ByVal oSystem As CSystemBase, ByVal nNumParameters As Int32, ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single, ByVal asParameterString() As String) As CSystemBase
        Dim nParameter As Int32

        If oSystem Is Nothing Then Return Nothing

        For nParameter = 0 To oSystem.NumParameters - 1
            If anParameterType(nParameter) = enuParamType.gnPARAM_STRING Then
                oSystem.ParameterValueString(nParameter) = asParameterString(nParameter)
            Else
                oSystem.ParameterValue(nParameter) = afParameterSingle(nParameter)
            End If
        Next nParameter

        Return oSystem

    End Function

    ''' <summary>
    ''' The same Parameters layout as AddIndicatorParameters, so ReadSystemColumnSettings reads
    ''' settings written by either.
    ''' </summary>
    Private Shared Sub AddSystemParameters(ByRef xmlOmniScript As System.Xml.XmlTextWriter, ByVal nNumParameters As Int32, ByVal asParameterName() As String, ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single, ByVal asParameterString() As String)
        Dim nParameter As Int32
        With xmlOmniScript
            .WriteStartElement("Parameters")

            For nParameter = 0 To nNumParameters - 1
                .WriteStartElement("Parameter")
                .WriteAttributeString("name", asParameterName(nParameter))
                .WriteAttributeString("type", CInt(anParameterType(nParameter)).ToString)
                If anParameterType(nParameter) = enuParamType.gnPARAM_STRING Then
                    .WriteAttributeString("value", asParameterString(nParameter))
                Else
                    .WriteAttributeString("value", afParameterSingle(nParameter).ToString)
                End If
                .WriteEndElement()
            Next nParameter

            .WriteEndElement()
        End With

    End Sub

    ''' <summary>
    ''' System counterpart of BuildIndicatorColumnSettings: the same Settings element and Parameters
    ''' layout, without the timeframe, timeframeMethod and lower attributes.
    ''' </summary>
    Public Shared Function BuildSystemColumnSettings(ByVal bStandardLibrary As Boolean, ByVal sProgId As String, ByVal sFormula As String, ByVal sBaseSymbol As String, ByVal nNumParameters As Int32, ByVal asParameterName() As String, ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single, ByVal asParameterString() As String) As String

        Dim xs As New System.IO.MemoryStream, sr As System.IO.StreamReader
        Dim xmlWriter As New System.Xml.XmlTextWriter(xs, System.Text.Encoding.UTF8), sResults As String

        ' Add Indicator Details
        With xmlWriter
            .WriteStartElement("Settings")
            .WriteAttributeString("progid", sProgId)
            .WriteAttributeString("stdlib", bStandardLibrary.ToString)
            .WriteAttributeString("formula", sFormula)
            .WriteAttributeString("baseSymbol", sBaseSymbol)

            AddSystemParameters(xmlWriter, nNumParameters, asParameterName, anParameterType, afParameterSingle, asParameterString)

            .WriteEndElement()
        End With
        xmlWriter.Flush()
        sr = New System.IO.StreamReader(xs)
        xs.Seek(0, System.IO.SeekOrigin.Begin)
        sResults = sr.ReadToEnd
        xmlWriter.Close()
        sr.Dispose()

        Return sResults

    End Function

#Region "IWorld implementation: Is adding/deleting/updating symbols is allowed in the given signal list"
    Public Function IsSymbolsListEditable() As Boolean Implements IWorld.IsSymbolsListEditable
        Return True ' All signal list in profile can be added/deleted/modified
    End Function
#End Region

#Region "FRIEND METHODS: GetBasePeriodicity"
    ''' <summary>
    ''' Looks up the goVote period with exactly this periodicity and compression and reports its
    ''' base and its parameters. The outputs default to daily, compression 1 and no parameters, and
    ''' keep those values when goVote is Nothing or no period matches. A stored base of 0 is
    ''' reported as ONE_MINUTE with compression 1, the same rule DetermineMinimumPC applies.
    ''' </summary>
    Public Shared Sub GetBasePeriodicity(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Int16, ByRef sParameters As String)
        Dim nIndex As Int32, oFoundPeriod As CPeriod = Nothing
        sParameters = String.Empty
        nBasePeriodicity = enuPeriodicity.TR_DAILY
        nBaseCompression = 1

        If goVote Is Nothing Then Return
        For nIndex = 0 To goVote.NumPeriods - 1
            If nPeriodicity = goVote(nIndex).Periodicity AndAlso nCompression = goVote(nIndex).Compression Then
                oFoundPeriod = goVote(nIndex)
                Exit For
            End If
        Next nIndex
        If oFoundPeriod Is Nothing Then Return

        If oFoundPeriod.BasePeriodicity = 0 Then
            nBasePeriodicity = enuPeriodicity.ONE_MINUTE
            nBaseCompression = 1
        Else
            nBasePeriodicity = oFoundPeriod.BasePeriodicity
            nBaseCompression = oFoundPeriod.BaseCompression
        End If
        sParameters = oFoundPeriod.Parameters
    End Sub
#End Region

#Region "FRIEND Obsolete Only use by VB6 Code"
    ' Intended to Change all references to property should be changed to use static method on an instance
    <Obsolete("Use static period of CProfile directly. This method is only used from VB60!")>
    Public Function GetPeriodVB6(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As CPeriod
        Return GetPeriod(nPeriodicity, nCompression)
    End Function
#End Region

#Region "Requires the goVote object to be initialized"
    Public Shared Function GetPeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As CPeriod
        ' Without goVote, a new CPeriod with a daily base and no parameters is returned, so
        ' callers such as GetPeriodDescription still get an object; otherwise goVote's indexer
        ' does the lookup.
        If goVote Is Nothing Then Return New CPeriod(nPeriodicity, nCompression, enuPeriodicity.TR_DAILY, 1, String.Empty)
        Return goVote(nPeriodicity, nCompression)
    End Function
#End Region

    Public Shared Function PeriodExists(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As Boolean
        ' Returns False while goIDataServer is Nothing; otherwise the server reports whether that
        ' periodicity and compression is loaded.
        If goIDataServer Is Nothing Then Return False
        Return goIDataServer.PCLoadedEx(nPeriodicity, nCompression)
    End Function

    Public Shared Function GetPeriodDescription(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As String
        Return GetPeriod(nPeriodicity, nCompression).Description
    End Function

    ''' <summary>
    ''' Picks the trade period for a periodicity. Time-based, non-calculated periodicities use
    ''' themselves; all others use their base from GetBasePeriodicity, which falls back to daily
    ''' with compression 1 for unknown periods. The base parameters are discarded.
    ''' </summary>
    Public Shared Function GetDefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As INSTradePeriodPC
        Dim nBasePeriodicity As enuPeriodicity, nBaseCompression As Int16

        If CPeriod.IsTimeBased(nPeriodicity) AndAlso Not CPeriod.IsCalculated(nPeriodicity) Then
            nBasePeriodicity = nPeriodicity
            nBaseCompression = nCompression
        Else
            GetBasePeriodicity(nPeriodicity, nCompression, nBasePeriodicity, nBaseCompression, vbNullString)
        End If

        ' Return the trade period for the determined base periodicity and compression
        Return goTradePeriodMgr(nBasePeriodicity, nBaseCompression)

    End Function

    ''' <summary>
    ''' Checks a new profile name and reports only the first failure in a message box: empty, longer
    ''' than 30 characters, starting with _, already present as an .otp file in the PROFILES folder,
    ''' or containing a character that is invalid in file names. The invalid-character message lists
    ''' all such characters except control characters. Returns True only when every check passes.
    ''' </summary>
    Public Shared Function ValidateProfileName(ByVal sProfileName As String) As Boolean
        Dim anBadChars() As Char, sBadChars As String, nIndex As Int32, nChar As Int32

        If sProfileName.Length = 0 Then
            MsgBox(TL("Please enter a profile name."), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, TL("Invalid profile name"))
            Return False
        ElseIf sProfileName.Length > MAX_PROFILE_LEN Then
            MsgBox(TL("The profile name is too long. The maximum length is %1 characters.", MAX_PROFILE_LEN), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, TL("Invalid profile name"))
            Return False
        ElseIf sProfileName.StartsWith("_") Then
            MsgBox(TL("Profile you create cannot begine with an '_' character!"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, TL("Invalid profile name"))
            Return False
        ElseIf System.IO.File.Exists(modAppUtils.UserAppPath & "\PROFILES\" & sProfileName & ".otp") Then
            MsgBox(TL("A profile by that name already exists. Please select a different profile name."), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, TL("Profile already exists!"))
            Return False
        End If
        'We need to check and display a short list of illegal chars here
        anBadChars = System.IO.Path.GetInvalidFileNameChars
        For nIndex = 0 To anBadChars.Length - 1
            If sProfileName.Contains(anBadChars(nIndex)) Then
                sBadChars = ""
                For nChar = 0 To anBadChars.Length - 1
                    If Not Char.IsControl(anBadChars(nChar)) Then
                        sBadChars = sBadChars & anBadChars(nChar) & " "
                    End If
                Next nChar

                MsgBox(TL("The profile name cannot contain any of the following characters:\n\t\t%1", sBadChars), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, TL("Invalid characters in profile!"))
                Return False
            End If
        Next
        Return True
    End Function

    Public ReadOnly Property AnalysisComplete As Boolean Implements IWorld.AnalysisComplete
        Get
            ' Both analysis-status properties pass straight through to goOTProcessCallback and
            ' keep no state here.
            Return goOTProcessCallback.AnalysisComplete
        End Get
    End Property

    Public ReadOnly Property AnalysisQueueIsEmpty As Boolean Implements IWorld.AnalysisQueueIsEmpty
        Get
            Return goOTProcessCallback.AnalysisQueueIsEmpty
        End Get
    End Property

    Public Function DataLastBar(nPeriodicity As enuPeriodicity, nCompression As Short) As Date Implements IWorld.DataLastBar
        ' Real-time profiles ask the data server for the last bar of the given periodicity and
        ' compression. Other modes read a single LAST UPDATE date from the DATA SECTION of the
        ' profile store, the same for every periodicity, defaulting to 1 January 1900.
        If IsRTProfile Then
            Return goIDataServer.DataLastBar(nPeriodicity, nCompression)
        Else
            Return moIni.LoadData("DATA SECTION", "LAST UPDATE", New Date(1900, 1, 1))
        End If
    End Function

End Class
