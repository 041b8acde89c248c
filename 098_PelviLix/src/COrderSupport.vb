' Records one broker's capabilities and answers questions about them: the accounts with their
' balances, which stocks are easy to borrow, and which order types, actions, routes, times in
' force and time triggers each symbol type allows. Account figures sit in five sorted lists keyed
' by account name, plus an ordered name list used for index lookups; add and remove touch all six
' together so they stay aligned. Order capabilities are grouped per symbol type in a nested holder
' whose dictionaries are keyed by order type. Every member is a private interface implementation,
' so callers reach it only through IOrderSupport. Lookups for an unregistered account, symbol type
' or order type return False or -1, or leave ByRef outputs as passed, rather than throwing.
Option Strict On
Option Explicit On
Option Infer Off
Imports CallaRo

Public Class COrderSupport
    Implements IOrderSupport

    ''' <summary>
    ''' An empty list means no restriction has been loaded, and IsEasyToBorrow then treats every
    ''' stock as easy to borrow; AddRange does not check for duplicates, so repeated loads can
    ''' repeat names.
    ''' </summary>
    Private mlistStocksEasyToBorrow As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Holds account names in insertion order, which is the order GetAccountName and
    ''' GetAccountSupportByIndex use; the five sorted lists below are keyed by these same names.
    ''' </summary>
    Private mlistAccounts As List(Of String) = New List(Of String)
    Private mcolMargin As SortedList(Of String, Double) = New SortedList(Of String, Double)
    Private mcolEquity As SortedList(Of String, Double) = New SortedList(Of String, Double)
    Private mcolBuyingPower As SortedList(Of String, Double) = New SortedList(Of String, Double)
    Private mcolAllocation As SortedList(Of String, Double) = New SortedList(Of String, Double)
    Private mcolStartingBalance As SortedList(Of String, Double) = New SortedList(Of String, Double)
    ''' <summary>
    ''' A symbol type gets an entry on its first AddOrderTypeSupport call, and loses it when its
    ''' last order type is removed.
    ''' </summary>
    Private mcolOrderSupportInfo As Dictionary(Of enuSymbolType, COrderSupportInfo) = New Dictionary(Of enuSymbolType, COrderSupportInfo)
    ''' <summary>
    ''' Per symbol type capability holder: OrderTypes is the membership test and the index order,
    ''' and the four dictionaries hold the matching data under the same order type key, so all five
    ''' must be changed together.
    ''' </summary>
    Private Class COrderSupportInfo
        Public OrderTypes As List(Of IOrder.enuOrderType)
        Public OrderActions As Dictionary(Of IOrder.enuOrderType, IOrder.enuOrderAction())
        Public OrderRoutes As Dictionary(Of IOrder.enuOrderType, String())
        Public OrderTIFs As Dictionary(Of IOrder.enuOrderType, IOrder.enuTimeInForce())
        Public OrderTimeTrigger As Dictionary(Of IOrder.enuOrderType, Boolean)
        Public Sub New()
            OrderTypes = New List(Of IOrder.enuOrderType)
            OrderActions = New Dictionary(Of IOrder.enuOrderType, IOrder.enuOrderAction())
            OrderRoutes = New Dictionary(Of IOrder.enuOrderType, String())
            OrderTIFs = New Dictionary(Of IOrder.enuOrderType, IOrder.enuTimeInForce())
            OrderTimeTrigger = New Dictionary(Of IOrder.enuOrderType, Boolean)
        End Sub
    End Class
    Private msBroker As String
    Private msDefaultRoute As String
    Private mbAllorNone As Boolean
    Private mbPaperBased As Boolean
    Private mfMaxLeverage As Single

    ''' <summary>
    ''' Only the broker name is set here; the default route starts empty, the flags start False and
    ''' max leverage starts at 0.
    ''' </summary>
    Public Sub New(sBroker As String)
        msBroker = sBroker
        msDefaultRoute = ""
    End Sub
    ''' <summary>
    ''' A name that is already present is ignored without updating its figures, so changing an
    ''' account's numbers means removing it and adding it again.
    ''' </summary>
    Private Sub AddAccountSupport(sAccountName As String, dMargin As Double, dCurrentEquity As Double, dCurrentBuyingPower As Double, dStartingBalance As Double, dAllocated As Double) Implements IOrderSupport.AddAccountSupport
        If mlistAccounts.Contains(sAccountName) = False Then
            mlistAccounts.Add(sAccountName)
            mcolMargin.Add(sAccountName, dMargin)
            mcolEquity.Add(sAccountName, dCurrentEquity)
            mcolBuyingPower.Add(sAccountName, dCurrentBuyingPower)
            mcolStartingBalance.Add(sAccountName, dStartingBalance)
            mcolAllocation.Add(sAccountName, dAllocated)
        End If
    End Sub
    ''' <summary>
    ''' Only stock symbols are recorded; a list given for any other symbol type is dropped.
    ''' </summary>
    Private Sub AddToEasyToBorrowList(listSymbols As List(Of String), nSymbolType As enuSymbolType) Implements IOrderSupport.AddToEasyToBorrowList
        Select Case nSymbolType
            Case enuSymbolType.kStock
                mlistStocksEasyToBorrow.AddRange(listSymbols)
        End Select
    End Sub
    ''' <summary>
    ''' List.Remove and SortedList.Remove do nothing for a missing name, so removing an unknown
    ''' account is harmless.
    ''' </summary>
    Private Sub RemoveAccountSupport(sAccountName As String) Implements IOrderSupport.RemoveAccountSupport
        mlistAccounts.Remove(sAccountName)
        mcolMargin.Remove(sAccountName)
        mcolEquity.Remove(sAccountName)
        mcolBuyingPower.Remove(sAccountName)
        mcolStartingBalance.Remove(sAccountName)
        mcolAllocation.Remove(sAccountName)
    End Sub
    ''' <summary>
    ''' Indexes follow insertion order; an index outside 0 to Count-1 makes List.Item throw.
    ''' </summary>
    Private Function GetAccountName(nIndex As Integer) As String Implements IOrderSupport.GetAccountName
        Return mlistAccounts.Item(nIndex)
    End Function
    ''' <summary>
    ''' With accounts "A" and "B" the array is resized to two slots (0..1), filled in order and 2 is
    ''' returned; with no accounts the array is left untouched and the function falls through to
    ''' return 0.
    ''' </summary>
    Private Function GetAccountNames(ByRef asAccountNames() As String) As Integer Implements IOrderSupport.GetAccountNames
        If mlistAccounts.Count > 0 Then
            ReDim asAccountNames(mlistAccounts.Count - 1)
            mlistAccounts.CopyTo(asAccountNames)
            GetAccountNames = mlistAccounts.Count
        End If
    End Function
    ''' <summary>
    ''' An unknown name leaves every ByRef output holding whatever the caller passed in.
    ''' </summary>
    Private Sub GetAccountSupport(sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double) Implements IOrderSupport.GetAccountSupport
        If mlistAccounts.Contains(sAccountName) = True Then
            dMargin = mcolMargin(sAccountName)
            dCurrentEquity = mcolEquity(sAccountName)
            dCurrentBuyingPower = mcolBuyingPower(sAccountName)
            dStartingBalance = mcolStartingBalance(sAccountName)
            dAllocated = mcolAllocation(sAccountName)
        End If
    End Sub
    Private Sub GetAccountSupportByIndex(nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double) Implements IOrderSupport.GetAccountSupportByIndex
        ' Only the upper bound is tested: with 3 accounts, index 3 gives 2 >= 3, which is False,
        ' so the outputs are left unchanged.
        If (mlistAccounts.Count - 1) >= nIndex Then
            ' The name taken from insertion order is the key into the sorted lists.
            Dim sAcount As String = mlistAccounts.Item(nIndex)
            dMargin = mcolMargin(sAcount)
            dCurrentEquity = mcolEquity(sAcount)
            dCurrentBuyingPower = mcolBuyingPower(sAcount)
            dStartingBalance = mcolStartingBalance(sAcount)
            dAllocated = mcolAllocation(sAcount)
        End If
    End Sub
    Private Function IsAccountSupported(sAccountName As String) As Boolean Implements IOrderSupport.IsAccountSupported
        Return mlistAccounts.Contains(sAccountName)
    End Function
    ''' <summary>
    ''' Until any stock has been added every stock returns True; once the list holds names, only a
    ''' case-sensitive exact match returns True, and non-stock symbol types always return False.
    ''' </summary>
    Private Function IsEasyToBorrow(sSymbol As String, nSymbolType As enuSymbolType) As Boolean Implements IOrderSupport.IsEasyToBorrow
        Select Case nSymbolType
            Case enuSymbolType.kStock
                If mlistStocksEasyToBorrow.Count = 0 OrElse mlistStocksEasyToBorrow.Contains(sSymbol) Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select
    End Function
    Private Sub AddOrderTypeSupport(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, anOrderActions() As IOrder.enuOrderAction, asOrderRoutes() As String, anOrderTIFs() As IOrder.enuTimeInForce, bAllowTimeTrigger As Boolean) Implements IOrderSupport.AddOrderTypeSupport
        Dim oOrderSupportInfo As COrderSupportInfo
        ' The holder is created on demand, so registering the first order type also makes the
        ' symbol type supported.
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            oOrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
        Else
            oOrderSupportInfo = New COrderSupportInfo
            mcolOrderSupportInfo.Add(nSymbolType, oOrderSupportInfo)
        End If

        ' The first registration wins: calling again with the same order type keeps the earlier
        ' arrays and flag, and this check also keeps Dictionary.Add from throwing on a duplicate
        ' key.
        If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = False Then
            oOrderSupportInfo.OrderTypes.Add(nOrderType)
            oOrderSupportInfo.OrderActions.Add(nOrderType, anOrderActions)
            oOrderSupportInfo.OrderRoutes.Add(nOrderType, asOrderRoutes)
            oOrderSupportInfo.OrderTIFs.Add(nOrderType, anOrderTIFs)
            oOrderSupportInfo.OrderTimeTrigger.Add(nOrderType, bAllowTimeTrigger)
        End If
    End Sub
    ''' <summary>
    ''' Unknown symbol types and unregistered order types are ignored.
    ''' </summary>
    Private Sub RemoveOrderTypeSupport(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType) Implements IOrderSupport.RemoveOrderTypeSupport
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                oOrderSupportInfo.OrderTypes.Remove(nOrderType)
                oOrderSupportInfo.OrderActions.Remove(nOrderType)
                oOrderSupportInfo.OrderRoutes.Remove(nOrderType)
                oOrderSupportInfo.OrderTIFs.Remove(nOrderType)
                oOrderSupportInfo.OrderTimeTrigger.Remove(nOrderType)
            End If
            ' Dropping an empty holder makes SymbolTypeSupported return False and the count
            ' queries return -1 after the last order type is removed.
            If oOrderSupportInfo.OrderTypes.Count <= 0 Then
                mcolOrderSupportInfo.Remove(nSymbolType)
            End If
        End If
    End Sub
    Private Function IsOrderTypeSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType) As Boolean Implements IOrderSupport.IsOrderTypeSupported
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            Return oOrderSupportInfo.OrderTypes.Contains(nOrderType)
        End If
        Return False
    End Function
    ''' <summary>
    ''' The action must be among those registered for this order type; for example, if two actions
    ''' were registered, a third yields IndexOf -1 and so False.
    ''' </summary>
    Private Function IsOrderActionSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, nOrderAction As IOrder.enuOrderAction) As Boolean Implements IOrderSupport.IsOrderActionSupported
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                Dim anOrderActions() As IOrder.enuOrderAction = oOrderSupportInfo.OrderActions.Item(nOrderType)
                Return Array.IndexOf(anOrderActions, nOrderAction) >= 0
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Route matching uses default string equality, so it is exact and case-sensitive, and the
    ''' default route is not consulted.
    ''' </summary>
    Private Function IsOrderRouteSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, sOrderRoute As String) As Boolean Implements IOrderSupport.IsOrderRouteSupported
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                Dim asRoutes() As String = oOrderSupportInfo.OrderRoutes.Item(nOrderType)
                Return Array.IndexOf(asRoutes, sOrderRoute) >= 0
            End If
        End If
        Return False
    End Function
    Private Function IsOrderTIFSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, nOrderTIF As IOrder.enuTimeInForce) As Boolean Implements IOrderSupport.IsOrderTIFSupported
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                Dim anOrderTIFs() As IOrder.enuTimeInForce = oOrderSupportInfo.OrderTIFs.Item(nOrderType)
                Return Array.IndexOf(anOrderTIFs, nOrderTIF) >= 0
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the flag stored at registration; an unregistered order type gives False.
    ''' </summary>
    Private Function IsTimeTriggerSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType) As Boolean Implements IOrderSupport.IsTimeTriggerSupported
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                Return oOrderSupportInfo.OrderTimeTrigger.Item(nOrderType)
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Every non-option symbol type passes. For options, a condition passes when it has no stop, is
    ''' of limit virtual type, or has a stop whose name is one of the listed names; any other stop
    ''' fails.
    ''' </summary>
    Private Function IsOptionTypeCondition(nSymbolType As enuSymbolType, oCondition As ITradeCondition) As Boolean Implements IOrderSupport.IsOptionTypeCondition
        If nSymbolType <> enuSymbolType.kOption Then
            Return True
        End If
        ' This test must come before the name comparisons, which read StopInfo.
        If oCondition.Stop Is Nothing Then
            Return True
        End If
        If oCondition.VirtualType = ITradeCondition.enuVirtualType.kLimit Then
            Return True
        End If
        ' CompareMethod.Text makes the name match case-insensitive, so "n-bar" matches "N-Bar".
        If StrComp(oCondition.StopInfo.sName, "Position Fixed Loss Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Position Fixed Profit Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Simple Position Trailing Profit Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Position Trailing Profit Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Position Expiration Exit", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Above Price Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Below Price Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Up Trailing Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Down Trailing Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "N-Bar", CompareMethod.Text) = 0 Then
            Return True
        End If
        If StrComp(oCondition.StopInfo.sName, "Trade Session Boundary Stop", CompareMethod.Text) = 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' For an unregistered symbol type the function falls through and returns the enum's default
    ''' value; an out-of-range index makes List.Item throw.
    ''' </summary>
    Private Function GetOrderType(nSymbolType As enuSymbolType, nIndex As Integer) As IOrder.enuOrderType Implements IOrderSupport.GetOrderType
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            Return oOrderSupportInfo.OrderTypes.Item(nIndex)
        End If
    End Function
    ''' <summary>
    ''' Returns -1 for an unregistered symbol type; a registered one always has at least one order
    ''' type, because empty holders are removed, and ToArray hands back a new array.
    ''' </summary>
    Private Function GetOrderTypes(nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer Implements IOrderSupport.GetOrderTypes
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            anOrderTypes = oOrderSupportInfo.OrderTypes.ToArray
            Return oOrderSupportInfo.OrderTypes.Count
        End If
        Return -1
    End Function
    ''' <summary>
    ''' If the symbol type or order type is not registered, all ByRef outputs keep their incoming
    ''' values.
    ''' </summary>
    Private Sub GetOrderTypeSupport(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean) Implements IOrderSupport.GetOrderTypeSupport
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                anOrderActions = oOrderSupportInfo.OrderActions.Item(nOrderType)
                asOrderRoutes = oOrderSupportInfo.OrderRoutes.Item(nOrderType)
                anOrderTIFs = oOrderSupportInfo.OrderTIFs.Item(nOrderType)
                bAllowTimeTrigger = oOrderSupportInfo.OrderTimeTrigger.Item(nOrderType)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The index follows registration order, and removing an order type shifts later ones down by
    ''' one; an out-of-range index throws from List.Item.
    ''' </summary>
    Private Sub GetOrderTypeSupportByIndex(nSymbolType As enuSymbolType, nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean) Implements IOrderSupport.GetOrderTypeSupportByIndex
        If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
            Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
            Dim nOrderType As IOrder.enuOrderType = oOrderSupportInfo.OrderTypes.Item(nIndex)
            anOrderActions = oOrderSupportInfo.OrderActions.Item(nOrderType)
            asOrderRoutes = oOrderSupportInfo.OrderRoutes.Item(nOrderType)
            anOrderTIFs = oOrderSupportInfo.OrderTIFs.Item(nOrderType)
            bAllowTimeTrigger = oOrderSupportInfo.OrderTimeTrigger.Item(nOrderType)
        End If
    End Sub
    ''' <summary>
    ''' True exactly when at least one order type is registered for the symbol type.
    ''' </summary>
    Private Function SymbolTypeSupported(nSymbolType As enuSymbolType) As Boolean Implements IOrderSupport.SymbolTypeSupported
        Return mcolOrderSupportInfo.ContainsKey(nSymbolType)
    End Function
    Private ReadOnly Property NumSupportedAccounts As Integer Implements IOrderSupport.NumSupportedAccounts
        Get
            Return mlistAccounts.Count
        End Get
    End Property
    ''' <summary>
    ''' Uses the same -1 convention as GetOrderTypes for an unregistered symbol type.
    ''' </summary>
    Private ReadOnly Property IOrderSupport_NumOrderTypesForSymbolType(nSymbolType As enuSymbolType) As Integer Implements IOrderSupport.NumSupportedOrderTypes
        Get
            If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
                Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo.Item(nSymbolType)
                Return oOrderSupportInfo.OrderTypes.Count
            End If
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' Lets the broker name set at construction be replaced later.
    ''' </summary>
    Private Property IOrderSupport_Broker() As String Implements IOrderSupport.Broker
        Get
            Return msBroker
        End Get
        Set(ByVal value As String)
            msBroker = value
        End Set
    End Property
    ''' <summary>
    ''' Only stored and returned here; IsOrderRouteSupported does not consult it.
    ''' </summary>
    Private Property DefaultRoute() As String Implements IOrderSupport.DefaultRoute
        Get
            Return msDefaultRoute
        End Get
        Set(ByVal value As String)
            msDefaultRoute = value
        End Set
    End Property
    Private Property IOrderSupport_PaperBased() As Boolean Implements IOrderSupport.PaperBased
        Get
            Return mbPaperBased
        End Get
        Set(ByVal value As Boolean)
            mbPaperBased = value
        End Set
    End Property
    Private Property IOrderSupport_AllorNone() As Boolean Implements IOrderSupport.AllorNone
        Get
            Return mbAllorNone
        End Get
        Set(ByVal value As Boolean)
            mbAllorNone = value
        End Set
    End Property
    ''' <summary>
    ''' Only stored and returned; no method here checks orders against it.
    ''' </summary>
    Private Property IOrderSupport_MaxLeverage() As Single Implements IOrderSupport.MaxLeverage
        Get
            Return mfMaxLeverage
        End Get
        Set(ByVal value As Single)
            mfMaxLeverage = value
        End Set
    End Property

End Class
