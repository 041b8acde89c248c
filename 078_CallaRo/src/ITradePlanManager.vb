' Central contract for trade plans. It looks up active and completed plans by account and symbol,
' and creates plans from charts, templates, strategies and auto-trading. It also edits, closes and
' validates plans, keeps a template cache, and adjusts orders and stops by step and condition
' index. Other members draw plan graphics per chart ID and cover throttle, basket, option-chain
' and OmniFunds features. Most fallible operations return a Boolean and write text to a ByRef
' sError, and inheriting IDisposable lets holders release the manager with Using.
Imports System.Collections.Generic
Imports System
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("1AA58799-AE79-47B2-B574-FD1F405ABF82")> Public Interface ITradePlanManager
    Inherits IDisposable

    ''' <summary>
    ''' The four base values 0 to 3 cross basket versus per-symbol with dollar amount versus percent
    ''' of BP. For example, PercentPerTrade and Percent_of_Buying_Power_Per_Trade both equal
    ''' enuSymbolPercOfBP (3), and a zero-initialized value is enuBasketPercOfBP.
    ''' </summary>
    <Guid("3EA1BA66-052E-4C67-A882-82DD4D413591")> Enum enuInvestmentMethod
        enuBasketPercOfBP
        enuBasketDollar
        enuSymbolDollar
        enuSymbolPercOfBP
        AbsoluteMoney = enuBasketDollar
        AbsoluteMoneyPerTrade = enuSymbolDollar
        Dollar_Amount_Per_Basket = enuBasketDollar
        Dollar_Amount_Per_Trade = enuSymbolDollar
        Percent_of_Buying_Power_Per_Basket = enuBasketPercOfBP
        Percent_of_Buying_Power_Per_Trade = enuSymbolPercOfBP
        PercentAccount = enuBasketPercOfBP
        PercentPerTrade = enuSymbolPercOfBP
    End Enum

    ''' <summary>
    ''' WriteOnly and typed Object, so callers can set it but never read it back here, and no
    ''' compile-time check applies to what is assigned.
    ''' </summary>
    WriteOnly Property BrokerageDB() As Object

    ''' <summary>
    ''' Takes the same five-part key (account, symbol, country, exchange, symbol type) as
    ''' ActiveTradePlan, TradePlan, ClearCompletedPlan, UnapplyTradePlan and CloseTradePlan.
    ''' </summary>
    Function HasActiveTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' The Integer is a count; the four ByRef arrays describe each symbol together at the same
    ''' index.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState
    ''' <summary>
    ''' The Create variants share oDP, entry record and entry price but differ in source: profile
    ''' only, template and strategy names, chart order details, or a Fulcrum template. Each reports
    ''' failure through its Boolean and sError.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByVal bAllowAutoTrade As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sStrategy As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByVal sSource As String, ByRef sError As String) As Boolean
    Function CreateTradePlanFromChart(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal oOrder As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function AddOrderToTradePlan(ByVal oDP As CNSDPBase, ByVal oOrder As CTypePlaceOrderDetails) As Boolean
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' listPositions is ByRef, so the method may assign a different list to the caller's variable,
    ''' not just change its contents.
    ''' </summary>
    Function CreateTradePlanFromAutoTrade(ByVal sTemplate As String, ByVal sStrategy As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal bMethod As Boolean, ByVal sMethod As String, ByVal fMaxEquity As Single, ByVal bUseMaxDollars As Boolean, ByVal fTradeSize As Single, ByVal bPercent As Boolean, ByVal bRoundQty As Boolean, ByVal nRoundQty As Integer, ByRef listPositions As List(Of CPositionInfo), ByRef sError As String) As Boolean
    Function EditTradePlan(ByVal sAccount As String, ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean
    Sub ClearCompletedPlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()

    ''' <summary>
    ''' Returns a count and fills the ByRef plan array.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer

    Function UnapplyTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean
    Function EmptyTemplate() As ITradePlanTemplate
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' There are three overloads: by template name with error text, by a ByRef template object, and
    ''' a strategy-block form. The strategy-block form also returns the entry type ByRef and takes a
    ''' delegate for adding strategy finder parameters. ByRef oTemplate lets an edit replace the
    ''' caller's object.
    ''' </summary>
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
    Sub CacheTemplates()
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    Function TemplateNames() As Generic.List(Of String)
    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As Generic.List(Of String)
    Function Templates() As Generic.List(Of ITradePlanTemplate)
    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As Generic.List(Of ITradePlanTemplate)

    ''' <summary>
    ''' Orders are addressed by step, condition and order index. AdjustOrder returns nothing,
    ''' whereas ReplaceOrder reports success and error text.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean
    Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer)
    ''' <summary>
    ''' The threshold and stop level pass ByRef as Single, so the caller's values can be read and
    ''' overwritten; ReplaceStop alone reports failure.
    ''' </summary>
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' These two take a step and a stop index but no condition index.
    ''' </summary>
    Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    Function LoadSignalTemplate(ByVal sProfile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlanTemplate
    ''' <summary>
    ''' The binary readers consume from oBin's current position, so the stream must sit at the start
    ''' of a template or plan. TradePlanFromPriorBinary also receives the version the bytes were
    ''' written under.
    ''' </summary>
    Function TemplateFromBinary(ByVal oBin As BinaryReader) As ITradePlanTemplate
    Function LoadSignalTemplate(ByVal sSymbol As String) As ITradePlanTemplate
    Function TradePlanFromBinary(ByVal oBin As BinaryReader) As ITradePlan
    Function TradePlanFromPriorBinary(ByVal oBin As BinaryReader, ByVal sVersionFrom As String) As ITradePlan
    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate
    Sub RemovePlansByAccount(ByVal sAccountName As String)
    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean
    Sub UpdateSDKCollections()
    ''' <summary>
    ''' DrawBuffers receives only the chart ID, so whatever it draws must be reachable through that
    ''' key; DestroyPlot and the default GraphObject property use the same key.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal schartID As String)
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SynchTradePlans()
    Sub ClearVBAFolder()
    Sub InitTradeplans()
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' ByRef, so the method can put a different plan object into the caller's variable;
    ''' ApplyTradePlanToPosition takes its plan the same way.
    ''' </summary>
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)
    Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo)

    ''' <summary>
    ''' The option-chain methods take COTDPBase, while most other members take CNSDPBase.
    ''' </summary>
    Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date)
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal fStockPrice As Single, ByVal bAddOptionToSelectedGroup As Boolean, ByVal sGroup As String, ByVal sName As String, ByRef oWindowinfo As IWindowInfo)
    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    'Throttle 
    Sub ShowTradeThrottle(ByVal dStartDate As Date, ByVal bBaseThrottle As Boolean, ByVal bReopen As Boolean)
    Sub StartLabSession()
    Sub ShowQuickTrade(ByVal oDP As CNSDPBase)
    Sub UpdateQuickTrade(ByVal oDP As CNSDPBase)
    Sub CloseTradeThrottle(ByVal bWarn As Boolean)
    Sub RefreshTradeThrottle(ByVal bUpdateMarketState As Boolean)
    ''' <summary>
    ''' Same shape as CloseBasket: an all-items flag, one ID and an account.
    ''' </summary>
    Sub CloseThrottleTrades(ByVal bAllThrottleTrades As Boolean, ByVal sThrottleID As String, ByVal sAccount As String)

    'Basket handling
    Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String)
    Sub CloseBasket(ByVal bAllBaskets As Boolean, ByVal sBasket As String, ByVal sAccount As String)

    'Position grouping
    Function IsBasketTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean
    Function IsThrottleTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean
    ''' <summary>
    ''' Unlike the other grouping checks, this one also returns a date through
    ''' dAutoTradePositionsDate.
    ''' </summary>
    Function IsAutoTradeTrade(ByVal sBroker As String, ByVal oPosition As IPosition, ByRef dAutoTradePositionsDate As Date) As Boolean
    Function GetBasketID(ByVal sBroker As String, ByVal oPosition As IPosition) As String
    Function GetThrottleID(ByVal sBroker As String, ByVal oPosition As IPosition) As String
    Sub SetGroupings(ByVal sBroker As String, ByVal colPositions As IPositionCollection)

    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    'Fulcrum related functions
    Function TradeIDs() As List(Of Long)
    Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean)
    Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single, ByVal bAutoTrade As Boolean, ByVal bUpdateOptionsData As Boolean) As ITradePlan

    'OmniFunds related functions
    Sub SubmitOmniFundsTrades(ByVal colTrades As SortedList(Of String, TypeThrottleTrade), ByVal bCloseTrades As Boolean, ByVal sTradePlan As String, ByVal bUseCustomThrottleID As Boolean)
    Sub SetChokeToOmniFundsTrades()

    Function LoadTemplateFromStrategy(ByVal sStrategy As String) As ITradePlanTemplate
    Sub SetOTUtility(ByVal oOTUtility As IOTUtility)
    Function EnsureConditions(ByVal oTemplate As ITradePlanTemplate) As Boolean

    ReadOnly Property DefaultTemplate() As String
    ''' <summary>
    ''' Default property, so manager(chartID) returns that chart's CGraphBase.
    ''' </summary>
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
    ReadOnly Property FulcrumManager() As IFulcrumManager
    ''' <summary>
    ''' This is the same collection type that SubmitOmniFundsTrades accepts, and as a SortedList it
    ''' enumerates entries in key order.
    ''' </summary>
    ReadOnly Property ThrottleTrades() As SortedList(Of String, TypeThrottleTrade)
End Interface
