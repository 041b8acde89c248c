' Keeps orders in a dictionary keyed by order number and answers queries over them. A single
' reader-writer lock guards the dictionary: adds, removes, clears and replacements take the write
' lock, and every lookup takes the read lock. Each filtering query copies its matches into a new
' list before the lock is released, so callers work on a snapshot rather than the live dictionary.
' Text fields are matched case-insensitively through StrComp with CompareMethod.Text. OrdersVB6
' and GetSymbols build array results on top of OrdersBySymbol and OrdersByAccount and never take
' the lock themselves. All members are private interface implementations, so they are reachable
' only through IOrderCollection, and the MarshalByRefObject base lets callers in another
' application domain reach an instance by reference.
Imports System.Collections.Specialized
Imports CallaRo

''' <summary>
''' Represents a collection of orders.
''' </summary>
Public Class COrderCollection
    Inherits MarshalByRefObject
    Implements IOrderCollection

    ''' <summary>
    ''' The key is the order number, compared with the dictionary's default ordinal, case-sensitive
    ''' comparer, unlike the text-mode StrComp matching used by the queries; a Nothing key makes
    ''' ContainsKey and Add throw.
    ''' </summary>
    Private mcolOrders As New Dictionary(Of String, IOrder)
    ''' <summary>
    ''' A ReaderWriterLockSlim built with the default constructor does not allow recursion, so code
    ''' holding it must not call another member of this class that enters it again; OrdersVB6 and
    ''' GetSymbols therefore call the query methods without holding the lock.
    ''' </summary>
    Private moOrdersLock As New Threading.ReaderWriterLockSlim()

    ''' <summary>
    ''' Adds the order to the collection.
    ''' </summary>
    Private Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder) Implements IOrderCollection.AddOrder
        moOrdersLock.EnterWriteLock()
        Try
            ' A duplicate order number is ignored without error and the first order is kept:
            ' AddOrder("A1", x) followed by AddOrder("A1", y) leaves x stored. Replacing an
            ' existing order goes through the Order property setter instead.
            If Not mcolOrders.ContainsKey(sOrderNumber) Then
                mcolOrders.Add(sOrderNumber, oOrder)
            End If
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Clears the orders from the collection.
    ''' </summary>
    Private Sub ClearOrders() Implements IOrderCollection.ClearOrders
        moOrdersLock.EnterWriteLock()
        Try
            mcolOrders.Clear()
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Returns true if the specified order is in the dictionary.
    ''' </summary>
    Private Function ContainsOrder(ByVal sOrderNumber As String) As Boolean Implements IOrderCollection.ContainsOrder
        ' The lookup is an exact, case-sensitive key match, unlike the StrComp-based queries
        ' below.
        moOrdersLock.EnterReadLock()
        Try
            Return mcolOrders.ContainsKey(sOrderNumber)
        Finally
            moOrdersLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Returns true if the dictionary contains orders for the specified account, symbol, and type.
    ''' </summary>
    Private Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrders
        Dim oFilteredOrders As IEnumerable(Of IOrder)
        moOrdersLock.EnterReadLock()
        Try
            ' The LINQ query is deferred, so ToList must run inside the Try; it enumerates the
            ' dictionary and calls the IOrder properties while the read lock is still held.
            ' Without it, enumeration would happen after ExitReadLock and could overlap a writer.
            oFilteredOrders = (From oOrder As IOrder In mcolOrders.Values
                               Where StrComp(oOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.Symbol, sSymbol, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.Country, sCountry, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.Exchange, sExchange, CompareMethod.Text) = 0 _
                               AndAlso oOrder.SymbolType = nSymbolType _
                               Select oOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try
        ' After ToList the result holds the matches, so this returns True when at least one order
        ' matches all five fields; for example, one order whose account, symbol, country and
        ' exchange differ only in letter case, with the same symbol type, is enough.
        Return oFilteredOrders IsNot Nothing AndAlso oFilteredOrders.Count > 0
    End Function

    ''' <summary>
    ''' Returns true if the dictionary contains orders by underlyer for the specified account, underlyer, and type.
    ''' </summary>
    Private Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrdersByUnderlyer
        Dim oFilteredOrders As IEnumerable(Of IOrder)
        moOrdersLock.EnterReadLock()
        Try
            ' Same shape as ContainsOrders, but the symbol, country, exchange and type are
            ' compared against the order's Underlyer properties rather than its own symbol fields.
            oFilteredOrders = (From oOrder As IOrder In mcolOrders.Values
                               Where StrComp(oOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 _
                               AndAlso oOrder.UnderlyerSymbolType = nSymbolType _
                               Select oOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try
        Return oFilteredOrders IsNot Nothing AndAlso oFilteredOrders.Count > 0
    End Function

    ''' <summary>
    ''' Returns the list of order by the specified account.
    ''' </summary>
    Private Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder) Implements IOrderCollection.OrdersByAccount
        Dim oFilteredOrders As IEnumerable(Of IOrder)
        Dim colOrders As List(Of IOrder) = New List(Of IOrder)

        moOrdersLock.EnterReadLock()
        Try
            ' Only the account name is compared, so every order for that account is returned
            ' whatever its symbol.
            oFilteredOrders = (From oOrder As IOrder In mcolOrders.Values
                               Where StrComp(oOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                               Select oOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        ' The caller always receives a new list, which is empty rather than Nothing when no order
        ' matches.
        If oFilteredOrders IsNot Nothing AndAlso oFilteredOrders.Count > 0 Then
            colOrders.AddRange(oFilteredOrders)
        End If

        Return colOrders
    End Function

    ''' <summary>
    ''' Returns the requested order from the collection.
    ''' </summary>
    Private Function OrderByToken(ByVal sOrderToken As String) As IOrder Implements IOrderCollection.OrderByToken
        Dim oFilteredOrders As IEnumerable(Of IOrder)

        moOrdersLock.EnterReadLock()
        Try
            ' The token is not the dictionary key, so this scans every order. If several orders
            ' share a token case-insensitively, the first one in dictionary enumeration order is
            ' returned, and Dictionary does not specify that order.
            oFilteredOrders = (From oOrder As IOrder In mcolOrders.Values
                               Where StrComp(oOrder.Token, sOrderToken, CompareMethod.Text) = 0 _
                               Select oOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If oFilteredOrders IsNot Nothing AndAlso oFilteredOrders.Count > 0 Then
            Return oFilteredOrders(0)
        Else
            ' An unknown token returns Nothing, so callers must check before use.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Removes the order from the collection.
    ''' </summary>
    Private Sub RemoveOrder(ByVal sOrderNumber As String) Implements IOrderCollection.RemoveOrder
        moOrdersLock.EnterWriteLock()
        Try
            ' Removing an order number that is not present does nothing.
            If mcolOrders.ContainsKey(sOrderNumber) Then
                mcolOrders.Remove(sOrderNumber)
            End If
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the list of order by the specified symbol.
    ''' </summary>
    Private Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder) Implements IOrderCollection.OrdersBySymbol
        Dim oFilteredOrders As IEnumerable(Of IOrder)
        Dim colOrders As List(Of IOrder) = New List(Of IOrder)

        moOrdersLock.EnterReadLock()
        Try
            ' The five-field filter is identical to ContainsOrders, so under the same contents
            ' ContainsOrders is True exactly when this overload returns a non-empty list.
            oFilteredOrders = (From oOrder As IOrder In mcolOrders.Values
                               Where StrComp(oOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.Symbol, sSymbol, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.Country, sCountry, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.Exchange, sExchange, CompareMethod.Text) = 0 _
                               AndAlso oOrder.SymbolType = nSymbolType _
                               Select oOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If oFilteredOrders IsNot Nothing AndAlso oFilteredOrders.Count > 0 Then
            colOrders.AddRange(oFilteredOrders)
        End If

        Return colOrders
    End Function

    ''' <summary>
    ''' Returns the list of all orders by the specified account and symbol (including country code).
    ''' </summary>
    Private Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder) Implements IOrderCollection.OrdersBySymbol
        Dim oFilteredOrders As IEnumerable(Of IOrder)
        Dim colOrders As List(Of IOrder) = New List(Of IOrder)

        moOrdersLock.EnterReadLock()
        Try
            ' This overload ignores exchange and symbol type, so orders for the same symbol and
            ' country on different exchanges or with different symbol types are all returned.
            oFilteredOrders = (From oOrder As IOrder In mcolOrders.Values
                               Where StrComp(oOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.Symbol, sSymbol, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.Country, sCountry, CompareMethod.Text) = 0 _
                               Select oOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If oFilteredOrders IsNot Nothing AndAlso oFilteredOrders.Count > 0 Then
            colOrders.AddRange(oFilteredOrders)
        End If

        Return colOrders
    End Function

    ''' <summary>
    ''' Returns the list of all orders by the specified account, underlyer (including country code), and symbol type.
    ''' </summary>
    Private Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder) Implements IOrderCollection.OrdersByUnderlyer
        Dim oFilteredOrders As IEnumerable(Of IOrder)
        Dim colOrders As List(Of IOrder) = New List(Of IOrder)

        moOrdersLock.EnterReadLock()
        Try
            ' The underlyer filter is identical to ContainsOrdersByUnderlyer.
            oFilteredOrders = (From oOrder As IOrder In mcolOrders.Values
                               Where StrComp(oOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 _
                               AndAlso oOrder.UnderlyerSymbolType = nSymbolType _
                               Select oOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If oFilteredOrders IsNot Nothing AndAlso oFilteredOrders.Count > 0 Then
            colOrders.AddRange(oFilteredOrders)
        End If

        Return colOrders
    End Function

    ''' <summary>
    ''' Returns the list of all filled orders by the specified account, underlyer, symbol type, and executed on or after the specified date.
    ''' </summary>
    Private Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As System.DateTime) As List(Of IOrder) Implements IOrderCollection.ExecutedOrdersByUnderlyer
        Dim oFilteredOrders As IEnumerable(Of IOrder)
        Dim colOrders As List(Of IOrder) = New List(Of IOrder)

        moOrdersLock.EnterReadLock()
        Try
            ' Adds two conditions to the underlyer filter: the execution date must be on or after
            ' the start, inclusive, so an order executed exactly at dStartDate is kept, and the
            ' order event must be OE_OrderFill.
            oFilteredOrders = (From oOrder As IOrder In mcolOrders.Values
                               Where StrComp(oOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 _
                               AndAlso StrComp(oOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 _
                               AndAlso oOrder.UnderlyerSymbolType = nSymbolType _
                               AndAlso oOrder.ExecutionDate >= dStartDate _
                               AndAlso oOrder.OrderEvent = IOrder.enuOrderEvent.OE_OrderFill _
                               Select oOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If oFilteredOrders IsNot Nothing AndAlso oFilteredOrders.Count > 0 Then
            colOrders.AddRange(oFilteredOrders)
        End If

        Return colOrders
    End Function

    ''' <summary>
    ''' Returns the list of order by the specified symbol.
    ''' </summary>
    Private Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer Implements IOrderCollection.OrdersVB6
        Dim colOrders As List(Of IOrder)

        ' The five-field overload takes and releases the read lock itself, and the list it returns
        ' is a snapshot, so the array is built without holding the lock.
        colOrders = OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

        If colOrders.Count > 0 Then
            ' ReDim sets the upper bound to Count - 1, so three matches give aoOrders(0) to
            ' aoOrders(2) and a return value of 3. When nothing matches, the caller's array is
            ' left as passed in and 0 is returned.
            ReDim aoOrders(colOrders.Count - 1)
            colOrders.CopyTo(aoOrders)
            OrdersVB6 = aoOrders.Length
        Else
            OrdersVB6 = 0
        End If

    End Function

    ''' <summary>
    ''' Gets a list of allocated symbols
    ''' </summary>
    Private Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IOrderCollection.GetSymbols
        Dim lCount As Integer
        Dim colOrders As List(Of IOrder)
        Dim oOrder As IOrder
        Dim sTemp As StringCollection = New StringCollection

        ' Works on the snapshot from OrdersByAccount, so the loop holds no lock.
        colOrders = OrdersByAccount(sAccountName)

        For Each oOrder In colOrders
            ' Symbols are deduplicated by symbol text alone, through StringCollection.Contains,
            ' which is case-sensitive. For example, orders XYZ on exchange A, XYZ on exchange B
            ' and QQ give a count of 2, and XYZ is reported with exchange A, whichever comes
            ' first. "xyz" and "XYZ" would both be listed.
            If Not sTemp.Contains(oOrder.Symbol) Then
                ' Each new symbol grows the four parallel arrays by one element, so index lCount
                ' holds the same symbol's country, exchange and type in each array. With no orders
                ' the arrays are left untouched and 0 is returned.
                ReDim Preserve asSymbols(lCount)
                ReDim Preserve asCountries(lCount)
                ReDim Preserve asExchanges(lCount)
                ReDim Preserve anSymbolTypes(lCount)
                asSymbols(lCount) = oOrder.Symbol
                asCountries(lCount) = oOrder.Country
                asExchanges(lCount) = oOrder.Exchange
                anSymbolTypes(lCount) = oOrder.SymbolType
                lCount = lCount + 1
                sTemp.Add(oOrder.Symbol)
            End If
        Next

        GetSymbols = lCount

    End Function

    ''' <summary>
    ''' Returns the specified order from the collection.
    ''' </summary>
    Private Property Order(ByVal sOrderNumber As String) As IOrder Implements IOrderCollection.Order
        Get
            ' An unknown order number yields Nothing rather than throwing.
            moOrdersLock.EnterReadLock()
            Try
                If mcolOrders.ContainsKey(sOrderNumber) Then
                    Return mcolOrders(sOrderNumber)
                Else
                    Return Nothing
                End If
            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal oOrder As IOrder)
            moOrdersLock.EnterWriteLock()
            Try
                ' The setter only replaces an order that is already present; an unknown order
                ' number is ignored, so new orders must go through AddOrder.
                If mcolOrders.ContainsKey(sOrderNumber) Then
                    mcolOrders(sOrderNumber) = oOrder
                End If
            Finally
                moOrdersLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the list of all orders from the collection.
    ''' </summary>
    Private ReadOnly Property Orders() As List(Of IOrder) Implements IOrderCollection.Orders
        Get
            ' The caller gets a new list, so adding or removing items in it does not change the
            ' collection.
            Dim colOrders As New List(Of IOrder)
            moOrdersLock.EnterReadLock()
            Try
                If mcolOrders.Count > 0 Then
                    colOrders.AddRange(mcolOrders.Values)
                End If
            Finally
                moOrdersLock.ExitReadLock()
            End Try
            Return colOrders
        End Get
    End Property

    ''' <summary>
    ''' Returns the total number of orders in the collection.
    ''' </summary>
    Private ReadOnly Property NumOrders() As Integer Implements IOrderCollection.NumOrders
        Get
            moOrdersLock.EnterReadLock()
            Try
                ' The count is read under the read lock, so it reflects a single moment, but it
                ' can change once the lock is released.
                Return mcolOrders.Count
            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End Get
    End Property

End Class
