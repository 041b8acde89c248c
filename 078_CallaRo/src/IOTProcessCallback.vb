' Callback surface through which components reach application-wide work. The groups are: analysis
' queuing and realtime command requests, symbol resolution, data loading, focus-list refresh, menu
' and chart-book commands, profile and import handling, chart-control state changes, and trading
' automation. Most symbol-related members pass the same four-part identity of symbol, country,
' exchange and symbol type. Members tied to a time frame add periodicity and compression.
' Parameters declared ByRef carry values back to the caller alongside or instead of a return
' value.
Option Explicit On

Public Interface IOTProcessCallback

    Sub AutoModeTimerFormClosed()  'Callback fired by Autoanalysis timer after Close button is pressed on notification window
    Sub AutoModeTimerTick()  'Callback fired by Autoanalysis timer after each tick event

    Property mdiWindowState() As Short

    ''' <summary>
    ''' tSettings and stats are ByRef, so the callee works on the caller's own variables rather than
    ''' on copies.
    ''' </summary>
    Sub CalculateGroupStatisticsPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nSymbolClass As enuSymbolClass,
                                   ByVal sCorrSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sStrategy As String,
                                   ByVal bUpdateFL As Boolean, ByRef tSettings As TypeGroupTraderSettings, ByRef stats As TSTATS)  'Callback fired by analyzer polling thread after analysis completes to process group indicators.
    ''' <summary>
    ''' nSymbolClass and sCorrSymbol come back through ByRef beside the Boolean. They have the same
    ''' types as the nSymbolClass and sCorrSymbol inputs of CalculateGroupStatisticsPC.
    ''' </summary>
    Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass, ByRef sCorrSymbol As String) As Boolean  'Callback passed to Trade plan object

    ''' <summary>
    ''' Takes the four-part identity and fills two tSymbol values through ByRef, one named for the
    ''' data object and one for the symbol, answering with a Boolean.
    ''' </summary>
    Function ResolveSymbolEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByRef tSymbol As tSymbol) As Boolean

    'Symbol Commands
    Sub ProcessCommands(ByVal bProcessCommands As Boolean, ByVal bProcessSymbols As Boolean)

    'Queue Analyzie object to be scanned during the next analyze set
    Sub QueueAnalysis(ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    'Realtime Auto-Trading commands
    Sub CmdRequest(ByVal nCmd As enuCommandId, ByVal vtData As Object, ByVal nRequire As enuProcessRequire)
    ''' <summary>
    ''' Carries the list, group and four-part identity with a command, a test priority, required
    ''' processing and a neural network pass, but no time frame.
    ''' </summary>
    Sub CmdRequestAddSymbolToAnalyze(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)
    ''' <summary>
    ''' Same parameters as CmdRequestAddSymbolToAnalyze plus nPeriodicity and nCompression, which
    ''' tie the request to one time frame.
    ''' </summary>
    Sub CmdRequestAddSymbolToAnalyzeEx(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)
    ''' <summary>
    ''' Identifies the data by an IOTRTData object rather than by symbol strings. The bDeleteData
    ''' and bDownloadData pair mirrors the bDelete and bDownload parameters of IOTRTData.ReLoadData.
    ''' </summary>
    Sub CmdRequestAddDataItem(ByVal nCommand As enuCommandId, ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nNumRecs As Integer, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal bDeleteData As Boolean, ByVal bDownloadData As Boolean)

    'Data sets:
    Function NeedToRunSignalOnSymbol(ByVal oSymbol As LandeBex, ByVal nSubSet As enumRunType, ByVal dtSettings As Date) As Boolean
    ''' <summary>
    ''' Returns an Integer. LoadOTDataNET below instead returns an IOTDP and takes an IPeriod in
    ''' place of periodicity and compression.
    ''' </summary>
    Function LoadOTData(ByVal oSymbol As LandeBex, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' bAdjustNumRec and dStartDate are ByRef, so a flag and a start date can come back together
    ''' with the IOTDP.
    ''' </summary>
    Function LoadOTDataNET(ByVal oSymbol As LandeBex, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal oPeriod As IPeriod,
                           ByRef bAdjustNumRec As Boolean, ByRef dStartDate As Date) As IOTDP

    'Focuslist
    Sub frmFocusListDataChanged()
    Sub frmFocusListDataChangedSetup()
    Sub frmFocusListDateOfSignals(ByVal dDate As Date)
    ''' <summary>
    ''' Takes the full four-part identity, whereas frmFocusListSymbolExists below takes only a
    ''' symbol string and a list ID.
    ''' </summary>
    Sub frmFocusListFreeObjectReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchangeName As String, ByVal nSymbolType As enuSymbolType)
    Sub frmFocusListRefreshRow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListApplyChartOptions()
    ''' <summary>
    ''' bAdd and sListID travel with the symbol string, and the Boolean result answers for that
    ''' symbol.
    ''' </summary>
    Function frmFocusListSymbolExists(ByVal sSymbol As String, ByVal bAdd As Boolean, ByVal sListID As String) As Boolean
    Sub frmFocusListUpdateSymbolFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListUpdateTimeframeSignals()
    ''' <summary>
    ''' Key code and shift state arrive as plain Integers here, where IOTGraph.KeyDown uses Short
    ''' and enuKeyMasks.
    ''' </summary>
    Sub frmFocusListCheckKeyDown(ByVal nKeyCode As Integer, ByVal nShift As Integer)

    'MenuItem Commands
    Sub LoadChartBooks()
    Sub StartupRealtime(ByVal nStartupType As enuRTStartup)

    Sub ManageTemplates()
    Sub ViewDataPeriod()
    Sub EditTradeplans()

    Sub ImportPriorSettings(ByVal bOnStartup As Boolean)
    Sub ShowRepairForm()
    Sub CloseAllCharts()
    Sub CloseFloatingCharts()
    Sub ShowRegistration()
    Function Edition(ByVal bMainProductOnly As Boolean) As String
    Sub SetupChartControls()

    Sub UpdateChartDate()
    Property ChartDays() As Integer
    Property ChartDate() As Date
    Function FormatSubscriptionsInfo() As String
    Sub SubmitLogs()
    Sub ShowDeleteProfile()

    'Focus List
    Property FLVisible() As Boolean
    Sub FLRefresh()
    Sub FLRefreshData()
    Sub FLSetFocus()

    'Import Method
    Function ValidProfileToImport(ByVal sPath As String, ByVal bAlertUI As Boolean) As Boolean
    Function ImportSymbols(ByVal sPath As String, ByVal nImportList As enuScanList, ByVal sListID As String) As Boolean

    'ChartBook methods
    Sub ChartBookReload(ByVal bAllCharts As Boolean, ByVal sSpecificSymbol As String)
    ''' <summary>
    ''' nSymbolType is ByVal but sSymbol, sCountry and sExchange are ByRef, so the callee can hand a
    ''' different identity back to the caller.
    ''' </summary>
    Function AddNewSymbol(ByVal nSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String) As Boolean

    'Frontoffice
    Sub EditPatterns()
    Sub EditPrintSetup()
    Function ProcessSymbolCmdCount() As Integer
    ''' <summary>
    ''' Takes an IAnalyze and returns an enuSymbolTestPriority, the same type that
    ''' ChangeSymbolPriority and the CmdRequest members accept.
    ''' </summary>
    Function DetermineAnalysisPriority(ByVal oAnalyze As IAnalyze) As enuSymbolTestPriority
    Sub DoBatchDelete(ByVal nCurrentGrid As enuFLGrid, ByVal nOptionDeleteData As enuDeleteData, ByVal nNumBars As Integer, ByVal dDate As Date)
    Sub RunHotStrategyFinder()
    ''' <summary>
    ''' nSubSet is a Short here, while NeedToRunSignalOnSymbol takes its subset as enumRunType. A
    ''' caller must supply the numeric value.
    ''' </summary>
    Sub RunTestsAndSignals(ByVal bDoTests As Boolean, ByVal bDoSignals As Boolean, ByVal dDateMarket As Date, ByVal dDateSignals As Date, ByVal nSubSet As Short,
                           ByVal bLabMode As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCacheData As Boolean)
    Sub UpdateAllStrategyTables()

    Sub PreventShadows(ByVal bReRender As Boolean)
    ''' <summary>
    ''' Returns an ICyleZa for a data source name and a data path. GetLoadSaveDataSources returns
    ''' source names as a string array.
    ''' </summary>
    Function GetLoadSave(ByVal sDataSource As String, ByVal sDataPath As String) As ICyleZa

    ''' <summary>
    ''' Every parameter is ByRef and none is an input by type, so all eight login values come back
    ''' through the caller's variables.
    ''' </summary>
    Sub GetLoginInfo(ByRef sService As String, ByRef sUserName As String, ByRef sPassword As String, ByRef sLibrary As String, ByRef sProgID As String,
                     ByRef sDatafeedName As String, ByRef sHostName As String, ByRef nTimeout As Short)

    'Title house keeping
    Sub ClearDataQueue()

    'Profile
    Sub UpdateProfile(ByVal sProfilePath As String)
    Function GetLoadSaveDataSources() As String()

    Sub SetActiveChart(ByVal oChart As INSChart)
    Sub ChangeSymbolPriority(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nTestPriority As enuSymbolTestPriority)

    'Called by INSChart object when chart controls are being activated.
    Sub ChartControlMaximize(ByVal oChartMaximized As INSChart)
    ''' <summary>
    ''' Together with ChartControlMaximize, these calls parallel the Maximize, Minimize and Close
    ''' states of enuPCDChartControlState. Each takes the INSChart concerned.
    ''' </summary>
    Sub ChartControlRestore(ByVal oChart As INSChart)
    Sub ChartControlMinimize(ByVal oChart As INSChart)
    Sub ChartControlClose(ByVal oChart As INSChart)
    Sub ToggleGroup(ByVal oChart As INSChart)

    Function GetProductInstallPath(ByVal sProduct As String) As String
    Sub DownloadWEBIniFile(ByVal bRetry As Boolean)

    Sub ShowSplash(ByVal bShow As Boolean)

    Sub frmFocusListRefreshData()
    Sub frmFocusListSetFontSize(ByVal fFontSize As Single, ByVal bAdvanceFLEnabled As Boolean)
    Function QuickChartChartSymbol(ByVal sSymbol As String) As Boolean
    Function GetPatternPower() As enuPatternPower
    Sub SetDataValuesWindow(ByVal oChart As INSChart, ByVal dDate As Date)
    Sub SetChartNumRec(ByVal oChart As INSChart, ByVal nNumRec As Integer)
    Sub SetCrosshairVisible(ByVal oChart As INSChart, ByVal bVisible As Boolean)

    'Call by charts for initialization
    Sub InitializeOmniVest()
    Sub TerminateOmniVest()
    Sub AddSpreadSymbolToFocusList(ByVal oSymbol As LandeBex, ByVal sListID As String, ByVal nSourceID As Integer)
    ''' <summary>
    ''' atTSymbol and nNumSym are ByRef, so the callee can replace the caller's array and set the
    ''' count in one call.
    ''' </summary>
    Sub GetStaticListSymbols(ByVal sListID As String, ByVal bGetCountOnly As Boolean, ByRef atTSymbol() As tSymbol, ByRef nNumSym As Integer)

    'TradeScope
    Sub InitializeTradeScopes(ByVal sTradeScope As String, ByVal bSeledctDefault As Boolean, ByVal bSymbol As Boolean)

    Sub InitializeMarketScans()
    Sub TerminateMarketScans()
    ''' <summary>
    ''' Compression arrives as Integer in these three table members, while most other members take
    ''' it as Short.
    ''' </summary>
    Sub CreateStrategySignalsTable(ByVal sDatabase As String, ByVal sTable As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer)
    Sub DeleteFocusListTable(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer)
    Sub CreateFocusListLinkedTable(ByVal sSourceDatabase As String, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer)

    'Realtime Data Download
    Sub DownloadSymbolRTData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIntraday As Boolean, ByVal bDaily As Boolean)
    ''' <summary>
    ''' nNumRecToLoad goes in by value. nNumRec and the six parallel date, open, high, low, close
    ''' and volume arrays are ByRef and come back to the caller. Unlike IOTDownload.GetHistory,
    ''' there is no open-interest array.
    ''' </summary>
    Function LoadOTDataArrays(ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dMarketDate As Date, ByVal nNumRecToLoad As Integer, ByRef nNumRec As Integer,
                              ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single) As Boolean
    Function FLActiveListId() As String
    ReadOnly Property AnalysisComplete() As Boolean
    ReadOnly Property AnalysisQueueIsEmpty() As Boolean

    Function CreateProfile(ByVal nProfileType As enuProfileType, ByVal nProfileMode As enuProfileMode, ByVal sProfileName As String, ByVal sProfileDesc As String) As Boolean
    Sub ImportProfileSettings(ByVal sSourceProfileFile As String, ByVal sDestProfileFile As String)
    ''' <summary>
    ''' sNewSymbol is the only ByRef parameter, so one symbol string comes back to the caller beside
    ''' the Boolean result.
    ''' </summary>
    Function AddSymbolToProfile(ByVal sProfileFile As String, ByVal sSymbol As String, ByVal nDefSymbolType As enuSymbolType, ByVal bAdd As Boolean, ByVal sListID As String, ByRef sNewSymbol As String) As Boolean

    'Trading Automation
    Sub EnableUIAutoTrade(ByVal bEnable As Boolean)
    ''' <summary>
    ''' sError is ByRef, so error text can come back with the Boolean. ResetTaskError is declared
    ''' next to it.
    ''' </summary>
    Function TaskErrorsOccured(ByRef sError As String) As Boolean
    Sub ResetTaskError()
    Sub UpdateTradeViewUI()
    Sub ExitApplication()

    'Creates portfolio simulation charts during auto analysis
    Sub CreatePortfolioSimulationCharts(ByVal bUserInterface As Boolean, ByVal nNumMethods As Integer, ByRef anSettings() As Byte, ByRef aoCharts() As IOTGraph)
    'Call from active thread so it also works as a critical section on the gui worker thread
    Sub ReleasePortfolioSimulationCharts()

End Interface
