' Defines a COM-identified contract for a broker manager. A caller passes every event sink and a
' customer number to Initialize, then uses the members to list and choose brokers, open settings
' and information views, build reports, draw chart overlays, route mouse input by chart ID, and
' reach sub-managers through read-only properties. Several lookups fill a caller-supplied ByRef
' array and return an Integer. Several operations return a Boolean and pass a message back through
' a ByRef string.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
''' <summary>
''' Inherits IDisposable, so the owner must call Dispose when done with the manager.
''' </summary>
<Guid("5EB68DC7-6CDE-4ABB-AAFA-43047F011D24")>
Public Interface IBrokerManager
  Inherits System.IDisposable

  ''' <summary>
  ''' Initialize receives every notify sink and manager in one call.
  ''' </summary>
  Sub Initialize(ByVal oSignalWatch As IOTSignalWatch, _
                 ByVal oDPManager As IOTDPMgr, _
                 ByVal oOTAlertNotify As IAlertNotify, _
                 ByVal oOTFulcrumNotify As IFulcrumNotify, _
                 ByVal oOTOrderNotify As IOrderEventsNotify, _
                 ByVal oOTPositionNotify As IPositionEventsNotify, _
                 ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, _
                 ByVal oOTBrokerNotify As IBrokerEventsNotify, _
                 ByVal nCustNum As Integer)

  ''' <summary>
  ''' The names come back in a ByRef array that the implementation may replace.
  ''' </summary>
  Function BrokerList(ByRef asBrokers() As String) As Integer
  ''' <summary>
  ''' Takes a data manager argument of its own, separate from the one given to Initialize; the
  ''' Boolean result reports the outcome.
  ''' </summary>
  Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, _
                          ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, _
                          ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
  Function EditSettings() As Boolean
  Sub EditEliteTraderSettings()
  Sub RefreshEliteTraderAccounts()
  Function HasAPIBroker() As Boolean
  Function HasGXTrader() As Boolean
  Function HasTradeKing() As Boolean
  ''' <summary>
  ''' sError is ByRef so the implementation can hand back a message along with the Boolean result.
  ''' </summary>
  Function SetDefaultBroker(ByVal sBroker As String, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean
  Sub ShowAccountInfo()
  Sub ShowPositionInfo()
  Sub ShowOrderInfo()

  Sub SynchOpenPositions()
  Sub Shutdown()
  Sub ReInitSecurity()
  Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
  Sub UpdatePortfolio()
  Sub ShowNotifications()

  ''' <summary>
  ''' The names come back in a ByRef array that the implementation may replace.
  ''' </summary>
  Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
  ''' <summary>
  ''' Because aoOrders is ByRef, the implementation may replace the array, so callers must read it
  ''' after the call instead of keeping a reference taken before.
  ''' </summary>
  Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

  ''' <summary>
  ''' The drawing calls are keyed by sChartID. Call DestroyPlot with the same ID once the chart is
  ''' gone.
  ''' </summary>
  Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
  ''' <summary>
  ''' Only the chart ID is passed, with no data source or plot, so anything this call needs must be
  ''' keyed by sChartID.
  ''' </summary>
  Sub DrawBuffers(ByVal sChartID As String)
  Sub DestroyPlot(ByVal sChartID As String)
  ''' <summary>
  ''' fX and fY have no ByVal, which Visual Basic .NET treats as ByVal by default.
  ''' </summary>
  Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, fX As Single, _
                     fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                     ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
  Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, fX As Single, _
                     fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                     ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
  ''' <summary>
  ''' The first parameter is named Button here and nButton in the other two handlers; Visual Basic
  ''' matches implementing parameters by position, so the names do not have to agree.
  ''' </summary>
  Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, fX As Single, _
                   fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                   ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
  ''' <summary>
  ''' Keyed by sChartID like the drawing calls, with the picture and data source passed in as well.
  ''' </summary>
  Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
  Function ConnectToElite() As Boolean
  Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
  ''' <summary>
  ''' Client errors go in by value, and server errors come back through the ByRef sServerErrors.
  ''' </summary>
  Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
  Sub CreateEliteTraderDeferred()
  Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)
  ''' <summary>
  ''' sReason is ByRef so a False result can carry a reason; nOrderType uses the enum nested in
  ''' IOrder.
  ''' </summary>
  Function EliteSupportsOrder(ByVal sAccount As String, ByVal nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean
  Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean

#Region "IBrokerManager Trade View additions"
  ''' <summary>
  ''' TradeViewEnabled below is ReadOnly, so this is the only member that changes the setting; its
  ''' Boolean result reports this call's outcome.
  ''' </summary>
  Function EnableTradeView(ByVal bEnable As Boolean, ByVal bFromUI As Boolean) As Boolean
  ReadOnly Property TradeViewEnabled() As Boolean
  ''' <summary>
  ''' The caller supplies the owner window through IWin32Window for whatever UI the implementation
  ''' shows.
  ''' </summary>
  Sub ShowTradeViewUI(ByVal oParent As IWin32Window)
#End Region


  ''' <summary>
  ''' Every property from here down is ReadOnly, so callers can read these managers but cannot
  ''' replace them.
  ''' </summary>
  ReadOnly Property BrokerClients() As IBrokerClientCollection
  ReadOnly Property DefaultBroker() As IBrokerClient
  ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
  ReadOnly Property GlobalFulcrumManager() As IFulcrumManager
  ''' <summary>
  ''' Has the same ITradePlanManager type as GlobalTradePlanManager, but the two are separate
  ''' members and need not return the same object.
  ''' </summary>
  ReadOnly Property TradePlanManager() As ITradePlanManager
  ReadOnly Property AlertManager() As IAlertManager
  ReadOnly Property AnalyzeManager() As IAnalyzeManager
  ReadOnly Property DataManager() As IDataManager
  ReadOnly Property GameControl() As IGameControl
  ReadOnly Property LabControl() As ILabControl
  ReadOnly Property OTUtility() As IOTUtility
  ''' <summary>
  ''' Typed as Object, so callers must cast it or use late binding to work with it.
  ''' </summary>
  ReadOnly Property BrokerageDB() As Object
  ReadOnly Property PortfolioDateUpdated() As Date
  ReadOnly Property EliteConnected() As Boolean
End Interface
