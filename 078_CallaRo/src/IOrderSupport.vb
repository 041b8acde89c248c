' Declares the COM-visible contract (the Guid attribute comes from System.Runtime.InteropServices)
' for what a broker setup supports. Account figures are stored and read back by account name or by
' index. Easy-to-borrow symbols are kept per symbol type. Order-type support is kept per pair of
' symbol type and order type, and holds the allowed actions, routes and time-in-force values plus
' a time-trigger flag. Add and Remove members register entries, while Is and Get members query
' them and return several values at once through ByRef parameters.
Imports System.Runtime.InteropServices

''' <summary>
''' Provides order support information.
''' </summary>
<Guid("99C54A96-8CA5-441F-9A00-09BE1C26C255")> _
Public Interface IOrderSupport
    ''' <summary>
    ''' The five Double figures are given in the same order that GetAccountSupport and
    ''' GetAccountSupportByIndex hand them back through ByRef parameters.
    ''' </summary>
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, _
                          ByVal dCurrentEquity As Double, _
                          ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)

    ''' <summary>
    ''' Symbols are registered as a list under one symbol type, and IsEasyToBorrow checks a single
    ''' symbol against that same symbol type.
    ''' </summary>
    Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType)
    Sub RemoveAccountSupport(ByVal sAccountName As String)
    Function GetAccountName(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' ByRef lets the implementation replace the caller's array, and the Integer result comes back
    ''' beside it.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer

    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, _
                          ByRef dCurrentEquity As Double, _
                          ByRef dCurrentBuyingPower As Double, _
                          ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    ''' <summary>
    ''' Gives the same outputs as GetAccountSupport but addresses the account by index instead of by
    ''' name.
    ''' </summary>
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, _
                                 ByRef dCurrentEquity As Double, _
                                 ByRef dCurrentBuyingPower As Double, _
                                 ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    Function IsAccountSupported(ByVal sAccountName As String) As Boolean
    Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' One call supplies every allowed action, route and time-in-force for a symbol type and order
    ''' type pair. The IsOrder...Supported members below take the same pair plus a single value to
    ''' test.
    ''' </summary>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
                            ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, _
                            ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
                                    ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
                                   ByVal sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
                                 ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean

    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer
    ''' <summary>
    ''' Hands back through ByRef the same four values that AddOrderTypeSupport accepts, in the same
    ''' order.
    ''' </summary>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
                            ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, _
                            ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, _
                                   ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, _
                                   ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean

    ReadOnly Property NumSupportedAccounts() As Integer
    ''' <summary>
    ''' Counted per symbol type, matching how order-type support is keyed.
    ''' </summary>
    ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer
    Property Broker() As String
    Property DefaultRoute() As String
    Property PaperBased() As Boolean
    Property AllorNone() As Boolean
    Property MaxLeverage() As Single

End Interface
