' Declares the contracts through which the program's modules reach each other without naming
' concrete classes: trading-system management, a simulated broker lab, scan lists, analysis and
' notification sinks, brokerage queries, calculations, charts, bar data, settings and indicators.
' Nothing here holds state or code, so all behaviour, order of calls and error handling belong to
' the implementers. Most interfaces carry a fixed Guid, so COM clients bind to them by identity
' and by member order. Many queries pass arrays ByRef with an Integer returned beside them, and
' symbols travel as the four values symbol, country, exchange and symbol type.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms


#Region "CallaRo.ITSManager"

''' <summary>
''' The Guid pins this interface's COM identity, and COM lays out members in declaration order, so
''' renaming the Guid or inserting and reordering members breaks already-built COM callers; add new
''' members only at the end.
''' </summary>
<Guid("6E90A6C5-2DD9-4975-A116-A6692E75052A")> Public Interface IITSManager
    Sub Initialize()
    Sub Terminate()
    Sub Load(ByVal bForce As Boolean)
    Function Compile() As Boolean
    Function EditSettings(ByVal bITSEntitled As Boolean) As Boolean
    Function ViewMethods(ByVal bITSEntitled As Boolean) As Boolean
    Sub ProfileOpened()
    Function IsDefaultMethodOptimized() As Boolean
    Function DefaultMethodHasRanking() As Boolean
    ''' <summary>
    ''' The only property in this interface; it has both get and set, so implementers must supply
    ''' both accessors.
    ''' </summary>
    Property UsePortSimTradesInATColumns() As Boolean
    Function RunMethodOnRightEdge(ByVal oSignalWatch As IOTSignalWatch) As Boolean
End Interface

#End Region

#Region "CallaRo.LabControl"

''' <summary>
''' Inheriting IDisposable lets callers hold an implementation in a Using block, so its Dispose runs
''' even when the block exits by exception.
''' </summary>
<Guid("CC6455C3-9BF7-482C-8BF9-816B90D3C00F")> Public Interface ILabControl
    Inherits IDisposable
    ReadOnly Property Client() As IBrokerClient
    Sub StartLabSession(ByVal sAccountName As String, ByVal dStartDate As Date, ByVal dStartingCapital As Double)
    Sub ContinueLabSession()
    Sub EndLabSession()
    ''' <summary>
    ''' Compression is a Short here and in most timeframe parameters below, so a value above 32767
    ''' overflows when converted from Integer before the call.
    ''' </summary>
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bFastest As Boolean)
    Sub OmniFundsAutoTrade()
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()
    Sub EnableEliteAccount(ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String)
End Interface

#End Region

#Region "CallaRo.MarketScans"

''' <summary>
''' Unlike its neighbours this interface has no Guid attribute, so its COM identity is generated by
''' the runtime rather than fixed in source.
''' </summary>
Public Interface IMarketScans
    Function IsInstalled() As Boolean
    Function IsRunning() As Boolean
    ''' <summary>
    ''' Both arrays are ByRef, so the implementer may allocate or replace them. Callers should read
    ''' them after the call rather than keep references taken before it.
    ''' </summary>
    Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer
    Function GetListSymbols(ByVal sListId As String, ByRef aoSymbols() As tSymbol) As Integer
End Interface

#End Region

#Region "CallaRo.MoneyZoneModuleBase"

''' <summary>
''' Dispose is declared as an ordinary member, not inherited from IDisposable, so a variable of this
''' type cannot be used in a Using block and callers must call Dispose themselves.
''' </summary>
<Guid("C1ED44F9-9B16-4EC2-A01E-3F46384B0E00")> Public Interface IMoneyZoneModuleBase
    Sub Initialize(ByVal nParentHandle As Int32, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    ''' <summary>
    ''' Differs from ShowUI by the extra bReloadData flag, which lets the caller choose whether data
    ''' is fetched again.
    ''' </summary>
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
End Interface

#End Region

#Region "CallaRo.MultiLeg"

''' <summary>
''' Inheriting IComparable lets lists of legs be sorted with Array.Sort or List.Sort. CompareTo
''' receives an Object, so implementers must cast the argument before comparing.
''' </summary>
<Guid("E9E14271-7535-4393-9FFB-954357AF6DF3")> Public Interface IMultiLeg
    Inherits IComparable
    Function Clone() As IMultiLeg
    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg)
    ''' <summary>
    ''' BinaryWriter and BinaryReader carry no field names, so FromBinary must read values in
    ''' exactly the order and types ToBinary wrote them; change both together when a property is
    ''' added.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Property Symbol() As String
    Property SymbolType() As enuSymbolType
    Property OptionContract() As IOption
    Property OrderAction() As IOrder.enuOrderAction
    Property LastPrice() As Double
    ''' <summary>
    ''' Quantity is a Single, which holds about seven significant digits: 16,777,217 is stored as
    ''' 16,777,216, so large quantities are not exact.
    ''' </summary>
    Property Quantity() As Single
End Interface

#End Region

#Region "CallaRo.NSAnalyzeNotify"

<Guid("20449AD0-D1E3-47C4-BDCF-C6A27F4ACF99")> Public Interface INSAnalyzeNotify
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Each current and previous signal arrives twice in the same call, once as Integer and once as
    ''' enuSignals, plus separate OP Integer values, so an implementer can use whichever form it
    ''' needs.
    ''' </summary>
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)
    ''' <summary>
    ''' The pattern array is passed ByRef, so the callee can replace the caller's array variable,
    ''' not only change its elements.
    ''' </summary>
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)
    Sub NotifyThrottle()
End Interface

#End Region

#Region "CallaRo.NSBrokerComm"

<Guid("0360184F-49C7-41EC-A1E5-795422E9183E")> Public Interface INSBrokerComm
    Sub PlotSecurity(ByVal oSymbol As LandeBex)
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()
End Interface

#End Region

#Region "CallaRo.IxleNor"

''' <summary>
''' Most operations return a Boolean result and hand back a message through the ByRef sError string.
''' Callers read sError only after the call, and the callee may overwrite whatever it held.
''' </summary>
<Guid("8D1D3826-C3CD-478C-B368-B1E59798D1CF")> Public Interface IIxleNor

    Function BrokerList(ByRef asBrokers() As String) As Integer
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function BrokerageDBPath() As String
    Function Connected(ByVal sBroker As String) As Boolean
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    ''' <summary>
    ''' CreateTradePlanEx below takes the same arguments except fQuantity.
    ''' </summary>
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount
    ''' <summary>
    ''' tCommissions is an interface passed ByRef, so the implementation may replace the caller's
    ''' reference with another object.
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Four parallel ByRef arrays come back from one call, each element position describing one
    ''' symbol by symbol, country, exchange and type. The same shape repeats in OpenPositionSymbols
    ''' and OpenOrderSymbols.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function DefaultAccount(ByVal sBroker As String) As String
    Function DefaultRoute(ByVal sBroker As String) As String
    Sub ShowPositions(ByVal sBroker As String)
    ''' <summary>
    ''' Returns a type nested inside ITradePlan, so callers must qualify it as
    ''' ITradePlan.TypeTradePlanState.
    ''' </summary>
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState

    ReadOnly Property CurrentBroker() As String
End Interface

#End Region

#Region "CallaRo.NSCalculations"

''' <summary>
''' Data is addressed first by array index, a Short matching NumArrays, then by record, an Integer
''' matching ArrayNumRec. Typed accessors exist for Single, Integer and Date values, and trend lines
''' are kept apart by the bUpper flag.
''' </summary>
<Guid("8750FBE2-F159-4134-B6BD-020870AD0D76")> Public Interface INSCalculations
    ReadOnly Property Name() As String
    ReadOnly Property UniqueID() As String
    Property Term() As enuTerm
    ReadOnly Property NumParameters() As Short
    ''' <summary>
    ''' ParameterValue is indexed by Integer while NumParameters is a Short, so indices come from a
    ''' wider type than the count.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single
    ReadOnly Property NumArrays() As Short
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
    ReadOnly Property UpdateOrder() As Integer
    ''' <summary>
    ''' These return whole arrays per index, next to the per-record SingleData, IntegerData and
    ''' DateData properties above.
    ''' </summary>
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
    ''' <summary>
    ''' Every argument is ByRef and the counts come back in separate Integers beside the arrays.
    ''' afData is a jagged array, an array of Single arrays.
    ''' </summary>
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
    Function Clone() As INSCalculations
    ''' <summary>
    ''' The Set methods take their arrays ByRef, so the callee may replace the caller's array
    ''' variable.
    ''' </summary>
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
End Interface

#End Region

#Region "CallaRo.NSChart"

''' <summary>
''' Record count, right date and autoscale use Get and Set method pairs; each setter also takes an
''' sSource string naming who made the change.
''' </summary>
<Guid("061D5B10-C297-49C8-B928-4488E490372B")> Public Interface INSChart
    Function GetNumRec() As Integer
    Sub SetNumRec(ByVal nNumRec As Integer, ByVal sSource As String)
    Function GetRightDate() As Date
    Sub SetRightDate(ByVal dRightDate As Date, ByVal sSource As String)
    Property BTStartDate() As Date
    Property BTEndDate() As Date
    ReadOnly Property DP() As IOTDP
    ''' <summary>
    ''' As the Default property, DPEx lets a caller write oChart(nPeriodicity, nCompression) to get
    ''' the data for that timeframe, while DP takes no arguments.
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Sub SetDirty(ByVal sReason As String)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)
    Sub SetAutoScale(ByVal bAutoScale As Boolean, ByVal sSource As String)
    Function GetAutoScale() As Boolean
    Property AutoScaleLockVisible() As Boolean
    Property Template() As Object
    ReadOnly Property ChartHandle() As Integer
    Property ExpandedTop() As Boolean
    Property ExpandedSide() As Boolean
    Property SelectedTab() As Integer
End Interface

#End Region

#Region "CallaRo.NSChartMenuEvents"

<Guid("2339E740-756D-4C53-BBA2-72DE4428763D")> Public Interface INSChartMenuEvents
    ''' <summary>
    ''' The nested enum has its own Guid and implicit values counting from zero in declaration
    ''' order, so enuChartRightClickMain is 0 and enuStopsRightClick is 8. Inserting a member shifts
    ''' every later value and breaks numbers already stored or passed across COM.
    ''' </summary>
    <Guid("B3C10EFF-F00C-4201-90A0-298263C8A8EE")> Enum enuChartRightClick
        enuChartRightClickMain
        enuChartRightClickTemplates
        enuChartRightClickTimeFrame
        enuChartRightClickLockLeftDate
        enuChartRightClickSymbol
        enuChartRightClickSynchronization
        enuChartRightClickAutoScale
        enuChevronRightClick
        enuStopsRightClick
    End Enum
    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)
End Interface

#End Region

#Region "CallaRo.NSCollection"

''' <summary>
''' Entries are reachable both by position and by key; IndexOfKey maps a key to its position and Key
''' maps a position back to its key.
''' </summary>
<Guid("CEBF0B3F-81BC-45B7-964A-ED6A75A41F87")> Public Interface INSCollection
    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    Default Property Item(ByVal nIndex As Integer) As Object
    ''' <summary>
    ''' VB picks the Integer overload for an Integer argument, so Item(5) reads position 5. If keys
    ''' are integers, pass CObj(5) to look up the key 5; Remove has the same pair of overloads.
    ''' </summary>
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Sub Remove(ByVal nIndex As Integer)
    Sub Remove(ByVal oKey As Object)
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As System.Collections.ICollection
    ReadOnly Property Keys() As System.Collections.ICollection
End Interface
#End Region

#Region "CallaRo.NSDP"

''' <summary>
''' Bars can be read one record at a time or as whole arrays. The GetDP, GetDPEx and GetDPExEx
''' methods reach other timeframes or symbols, each variant adding parameters to the one before.
''' </summary>
<Guid("E93217D1-45E9-451B-BFCB-944E8065C03F")> Public Interface INSDP
    ReadOnly Property Period() As IPeriod
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' Date is a VB keyword, so the property name is bracketed; callers write oDP.Date(lRec) and
    ''' only the declaration needs the brackets.
    ''' </summary>
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    ''' <summary>
    ''' Same as GetDPEx plus bKeepReference, which leaves the choice about holding the returned data
    ''' to the caller.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

    ''' <summary>
    ''' Open interest has the same pair of whole-array and per-record accessors as the price fields.
    ''' </summary>
    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions() As Boolean

    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

    ''' <summary>
    ''' The profile's own description and bar count, as CNSDPBase has them.
    ''' </summary>
    ReadOnly Property NumRec() As Integer
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property TickSize() As Double
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property ProfitData() As IProfitData
    ReadOnly Property Open(ByVal lRec As Integer) As Single
End Interface

#End Region

#Region "CallaRo.PrilaVikNotify"

''' <summary>
''' The region name differs from the interface name, so search for INSDataNotify, not the region
''' label.
''' </summary>
<Guid("E55E037D-3E67-4A74-98D4-C525E612B495")> Public Interface INSDataNotify
    ReadOnly Property Name() As String
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface

#End Region

#Region "CallaRo.NSDisplaySettings"

<Guid("30086F36-1D45-485E-B284-94D192819C01")> Public Interface INSDisplaySettings
    ''' <summary>
    ''' Each lookup takes a default from the caller, to be returned when no stored value exists for
    ''' the section and item. Colours travel as Int32, not as a Color structure.
    ''' </summary>
    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Int32) As Int32
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface

#End Region

#Region "CallaRo.NSGenericCallback"

<Guid("93CD8B9C-9564-4A36-9BF9-CBA4C5FC04D8")> Public Interface INSGenericCallback
    Sub MyCallback(ByVal nID As Int32)
End Interface

#End Region

#Region "CallaRo.INSINI"

''' <summary>
''' The Obsolete attribute makes the compiler warn at every use of this interface, with the message
''' pointing to CINI.
''' </summary>
<Guid("A84E693F-D168-4C87-A5AA-0475DABF6AE3")> <Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> Public Interface INSINI
    ''' <summary>
    ''' Initialize takes a DAO Database and a path before the Save and Load pairs below are used.
    ''' </summary>
    Sub Initialize(ByVal oDB As dao.Database, ByVal sPath As String)
    Sub DeleteSection(ByVal sSection As String)
    Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
    Sub Dispose()

    Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
    Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date

    Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
    Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String

    Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
    Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean

    ''' <summary>
    ''' SaveLong and LoadLong take an Integer, which is 32 bits in VB.NET like the Long of VB6 that
    ''' the names follow.
    ''' </summary>
    Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
    Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer

    Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
    Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single

    Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
    ''' <summary>
    ''' Unlike the other loaders, LoadBlob takes an Object rather than a typed default.
    ''' </summary>
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object

    ''' <summary>
    ''' These four take their own sPath on every call, separate from the path given to Initialize.
    ''' </summary>
    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)

    Function CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
End Interface

#End Region

#Region "CallaRo.NSIndicator"

<Guid("26ABD415-A7FF-46D5-AC25-D270DC6632E8")> Public Interface INSIndicator
    ReadOnly Property IndicatorType() As enuIndicatorType
    Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)
    ''' <summary>
    ''' Besides the Boolean result, bSeperateArrays comes back ByRef, so callers must read it after
    ''' the call to know how to treat the long and short arrays.
    ''' </summary>
    Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

End Interface

#End Region
