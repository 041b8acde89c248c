' Builds report data from a broker client's accounts, open and historical positions, open orders
' and account transactions, and turns positions and cash transactions into a date-sorted array of
' CEquityOrder entries for simulation. Every Generate method follows the same steps. It creates an
' EvmeRen.CBrokerage for the client's name and lets it fill the DataSet schema. It adds one row
' per qualifying item to the named table, calls the matching summary or Schedule D method only
' when at least one row was added, and then disposes the brokerage object. GetSimulationOrders
' calls the private AddTransactions three times, appending to one shared ByRef array and count,
' and then sorts the result. The client passed to the constructor is the only data source, and
' Dispose drops it.
Option Strict Off
Option Explicit On

Imports CallaRo

#Region "CReporting"
''' <summary>
''' Fills report data sets from the broker client's accounts, positions and orders and hands
''' them to EvmeRen.CBrokerage to show or print. Each report method returns False and
''' generates nothing when no row qualifies.
''' </summary>
Friend Class CReporting
    Implements IDisposable

#Region ""
    ''' <summary>
    ''' Client that every report and the simulation export reads from; it is set once by the
    ''' constructor and cleared by Dispose, after which any report method would dereference Nothing.
    ''' </summary>
    Private moClient As IBrokerClient
#End Region

    Friend Sub New(ByVal oClient As IBrokerClient)
        ' Only the reference is stored, so each report reads the client's collections as they are
        ' at the moment the report method runs.
        moClient = oClient
    End Sub

#Region "Dispose"
    ''' <summary>
    ''' Only the client reference is released here; no EvmeRen.CBrokerage is held between calls,
    ''' because each report method creates and disposes its own.
    ''' </summary>
    Overloads Sub Dispose() Implements IDisposable.Dispose
        moClient = Nothing
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Simulation Orders"
    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>get simulation orders</summary>
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Friend Function GetSimulationOrders(sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

        Dim dMinDate As Date
        Dim dMaxDate As Date

        ' Min starts at today and max at 1/1/1970 so that the first real date narrows either
        ' bound; AddTransactions widens them ByRef, but both are locals here, so the range is
        ' discarded when this method returns.
        dMinDate = Today
        dMaxDate = #1/1/1970#

        Dim oTmpOrder As CEquityOrder
        ' Running count shared by all three AddTransactions calls; it starts at 0, so the first
        ' ReDim Preserve resizes the caller's array to one element and the previous contents
        ' beyond that slot are lost.
        Dim nAcctTransactionOrderCount As Integer

        ' VB's Or does not short-circuit, so all three calls always run and append in this order:
        ' open positions, historical positions, then cash transactions (bHistorical is ignored
        ' when bCash is True). The branch is taken when any call found data; if none did, 0 is
        ' returned and the array is left as passed in.
        If (AddTransactions(sAccountName, False, False, nAcctTransactionOrderCount, aoOrders, dMinDate, dMaxDate) Or AddTransactions(sAccountName, True, False, nAcctTransactionOrderCount, aoOrders, dMinDate, dMaxDate) Or AddTransactions(sAccountName, True, True, nAcctTransactionOrderCount, aoOrders, dMinDate, dMaxDate)) Then

            Dim nIndex As Integer
            Dim nIndex2 As Integer

            ' Exchange sort over every pair with i below j, swapping when the earlier slot has the
            ' later date, which leaves entries ascending by dDate; for dates 3,1,2 the i=0 pass
            ' gives 1,3,2 and the i=1 pass gives 1,2,3. Swaps can still reorder entries that share
            ' a date: 2a,2b,1 becomes 1,2b,2a.
            For nIndex = 0 To nAcctTransactionOrderCount - 1
                For nIndex2 = 0 To nAcctTransactionOrderCount - 1
                    If nIndex2 > nIndex Then
                        If aoOrders(nIndex).dDate > aoOrders(nIndex2).dDate Then
                            oTmpOrder = aoOrders(nIndex2)
                            aoOrders(nIndex2) = aoOrders(nIndex)
                            aoOrders(nIndex) = oTmpOrder
                        End If
                    End If
                Next
            Next

            ' The count of filled entries, which equals the array length after the appends.
            Return nAcctTransactionOrderCount

        Else
            Return 0
        End If

    End Function
#End Region

#Region "AccountReporting"
    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>generate account report</summary>
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Friend Function GenerateAccountReport(ByVal bPrint As Boolean) As Boolean
        ' Every account in the client's collection becomes one row, with no filter; with an empty
        ' collection no summary is produced and the function name keeps its default False.
        Dim oBrokerage As New EvmeRen.CBrokerage(moClient.Name)
        Dim oDS As New DataSet
        oBrokerage.GetAccountDataSchema(oDS)

        Dim oTable As DataTable
        Dim oRow As DataRow

        Dim oAccount As IAccount

        oTable = oDS.Tables("Accounts")

        For Each oAccount In moClient.AccountCollection.Accounts
            oRow = oTable.NewRow

            oRow("AccountName") = oAccount.AccountName
            oRow("AccountNumber") = oAccount.AccountNumber
            ' Margin is scaled by 100 for display, so 0.5 is written as 50.
            oRow("Margin") = oAccount.Margin * 100
            oRow("Cash") = oAccount.CurrentCash
            oRow("Equity") = oAccount.CurrentEquity
            oRow("BuyingPower") = oAccount.CurrentBP
            oRow("RealizedPL") = oAccount.RealizedPL
            oTable.Rows.Add(oRow)
        Next

        ' Assigning to the function name sets the return value; without rows it stays False and
        ' GenerateAccountSummary is never called.
        If oTable.Rows.Count > 0 Then
            oBrokerage.GenerateAccountSummary(oDS, bPrint)

            GenerateAccountReport = True
        End If

        ' Disposed whether or not a summary was produced.
        oBrokerage.Dispose()

    End Function
#End Region

#Region "OpenPositionsReporting"
    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>Generate open positions report</summary>
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Friend Function GenerateOpenPositionsReport(ByVal sAccountName As String, ByVal bPrint As Boolean) As Boolean
        ' Reads the open collection for one account; each position manager can hold several
        ' positions, and all of them are flattened into one Positions table.
        Dim oBrokerage As New EvmeRen.CBrokerage(moClient.Name)
        Dim oDS As New DataSet
        oBrokerage.GetPositionDataSchema(oDS)

        Dim oManagers As List(Of IPositionManager)
        Dim oManager As IPositionManager
        Dim oPosition As IPosition
        Dim oTable As DataTable
        Dim oRow As DataRow

        oTable = oDS.Tables("Positions")

        ' Process all open positions
        oManagers = moClient.OpenPositionCollection.PositionsByAccount(sAccountName)

        For Each oManager In oManagers
            For Each oPosition In oManager.Positions
                ' Positions with an entry price of zero or less are left out of the report and do
                ' not count toward a True result.
                If oPosition.EntryPrice > 0 Then
                    oRow = oTable.NewRow()

                    oRow("AccountName") = oPosition.AccountName
                    oRow("AccountNumber") = oPosition.AccountName
                    oRow("Symbol") = oPosition.Symbol
                    oRow("Country") = oPosition.Country
                    oRow("Exchange") = oPosition.Exchange
                    oRow("SymbolType") = oPosition.SymbolType
                    oRow("EntryDate") = oPosition.EntryDate
                    oRow("ExitDate") = oPosition.ExitDate
                    oRow("EntryPrice") = oPosition.EntryPrice
                    ' For a position that is still open, the current LastPrice fills the ExitPrice
                    ' column.
                    oRow("ExitPrice") = oPosition.LastPrice
                    oRow("Quantity") = oPosition.CloseableQuantity
                    ' PL adds the commission back onto CurrentPL, while Net PL is CurrentPL
                    ' itself: a CurrentPL of 90 with a commission of 10 shows PL 100 and Net PL
                    ' 90.
                    oRow("PL") = oPosition.CurrentPL + oPosition.CurrentCommission
                    oRow("Commission") = oPosition.CurrentCommission
                    oRow("Net PL") = oPosition.CurrentPL
                    ' The side comes from the sign of CloseableQuantity; a positive quantity shows
                    ' Buy, and zero or a negative quantity shows Sell.
                    oRow("Buy/Sell") = CType(IIf(oPosition.CloseableQuantity > 0, "Buy", "Sell"), String)
                    oRow("Memo") = oPosition.Memo

                    oTable.Rows.Add(oRow)
                End If
            Next
        Next

        ' The summary is requested only when at least one position passed the entry-price test;
        ' otherwise the result stays False.
        If oTable.Rows.Count > 0 Then
            oBrokerage.GenerateOpenPositionSummary(oDS, sAccountName, bPrint)

            GenerateOpenPositionsReport = True
        End If

        oBrokerage.Dispose()

    End Function
#End Region

#Region "ClosedPositionsReporting"
    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>generate closed positions report</summary>
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Friend Function GenerateClosedPositionsReport(ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bPrint As Boolean) As Boolean
        Dim oBrokerage As New EvmeRen.CBrokerage(moClient.Name)
        Dim oDS As New DataSet
        Dim oTable As DataTable

        oBrokerage.GetPositionDataSchema(oDS)

        oTable = oDS.Tables("Positions")

        'Process all closed positions
        Dim oManagers As List(Of IPositionManager) = moClient.HistPositionCollection.PositionsByAccount(sAccountName)

        ' Historical positions for the account are filtered only by entry date, so a position
        ' entered inside the range but exited after dEndDate is still listed.
        For Each oManager As IPositionManager In oManagers
            For Each oPosition As IPosition In oManager.Positions
                ' Both bounds are inclusive and compare full Date values, so a dEndDate at
                ' midnight excludes entries made later that same day.
                If (oPosition.EntryDate >= dBeginDate) And (oPosition.EntryDate <= dEndDate) Then
                    Dim oRow As DataRow = oTable.NewRow

                    oRow("AccountName") = oPosition.AccountName
                    oRow("AccountNumber") = oPosition.AccountName
                    oRow("Symbol") = oPosition.Symbol
                    oRow("Country") = oPosition.Country
                    oRow("Exchange") = oPosition.Exchange
                    oRow("SymbolType") = oPosition.SymbolType
                    oRow("EntryDate") = oPosition.EntryDate
                    oRow("ExitDate") = oPosition.ExitDate
                    oRow("EntryPrice") = oPosition.EntryPrice
                    oRow("ExitPrice") = oPosition.ExitPrice
                    oRow("Quantity") = oPosition.CloseableQuantity
                    ' Same PL arrangement as the open report, but built from RealizedPL; ExitPrice
                    ' is the recorded exit price rather than the last price.
                    oRow("PL") = oPosition.RealizedPL + oPosition.CurrentCommission
                    oRow("Commission") = oPosition.CurrentCommission
                    oRow("Net PL") = oPosition.RealizedPL
                    oRow("Buy/Sell") = CType(IIf(oPosition.CloseableQuantity > 0, "Buy", "Sell"), String)
                    oRow("Memo") = oPosition.Memo

                    oTable.Rows.Add(oRow)
                End If
            Next
        Next

        ' Computed once so that the summary call and the return value always agree.
        Dim bRowsAdded As Boolean = (oTable.Rows.Count > 0)

        If bRowsAdded Then
            oBrokerage.GenerateClosedPositionSummary(oDS, sAccountName, dBeginDate, dEndDate, bPrint)
        End If

        oBrokerage.Dispose()

        Return bRowsAdded

    End Function
#End Region

#Region "OpenOrdersReporting"
    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>Open orders reporting</summary>
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Friend Function GenerateOpenOrdersReport(ByVal sAccountName As String, ByVal bPrint As Boolean) As Boolean
        Dim oBrokerage As New EvmeRen.CBrokerage(moClient.Name)
        Dim oDS As New DataSet
        oBrokerage.GetOrderDataSchema(oDS)

        Dim oOrder As IOrder
        Dim oOrders As List(Of IOrder)
        Dim oTable As DataTable
        Dim oRow As DataRow

        oTable = oDS.Tables("Orders")

        'Process all open orders
        oOrders = moClient.OpenOrderCollection.OrdersByAccount(sAccountName)

        ' Every open order of the account becomes a row, with no date or status filter.
        For Each oOrder In oOrders
            oRow = oTable.NewRow()

            oRow("AccountName") = oOrder.AccountName
            oRow("AccountNumber") = oOrder.AccountName
            oRow("OrderNumber") = oOrder.OrderNumber
            oRow("Symbol") = oOrder.Symbol
            oRow("Country") = oOrder.Country
            oRow("Exchange") = oOrder.Exchange
            oRow("SymbolType") = oOrder.SymbolType
            oRow("Date") = oOrder.OrderDate
            ' Action, type and event codes are converted to display text by PelviLix.COrderUtils,
            ' so the table holds strings rather than enum values.
            oRow("OrderAction") = PelviLix.COrderUtils.OrderActionToString(oOrder.OrderAction)
            oRow("OrderType") = PelviLix.COrderUtils.OrderTypeToString(oOrder.OrderType)
            oRow("Quantity") = oOrder.Quantity
            ' The order's ExecutionPrice fills the Price column.
            oRow("Price") = oOrder.ExecutionPrice
            oRow("StopPrice") = oOrder.StopPrice
            oRow("OrderEvent") = PelviLix.COrderUtils.OrderEventToString(oOrder.OrderEvent)

            oTable.Rows.Add(oRow)
        Next

        Dim bRowsAdded As Boolean = (oTable.Rows.Count > 0)

        If bRowsAdded Then
            oBrokerage.GenerateOpenOrdersSummary(oDS, sAccountName, bPrint)
        End If

        oBrokerage.Dispose()

        Return bRowsAdded
    End Function
#End Region

#Region "ScheduleDReporting"
    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>Schedule D Reporting</summary>
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Friend Function GenerateScheduleDReport(ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
        Dim oBrokerage As New EvmeRen.CBrokerage(moClient.Name)
        Dim oDS As New DataSet
        Dim oTable As DataTable
        Dim oRow As DataRow
        Dim oPosition As IPosition
        Dim oManagers As List(Of IPositionManager)
        Dim oManager As IPositionManager
        Dim sReport As String

        ' Uses the same Positions schema as the open and closed reports, so one table layout
        ' serves both Schedule D variants.
        oBrokerage.GetPositionDataSchema(oDS)

        oTable = oDS.Tables("Positions")

        'Process all closed positions
        oManagers = moClient.HistPositionCollection.PositionsByAccount(sAccountName)

        For Each oManager In oManagers
            ' The entry date must fall inside the inclusive range. The holding period is then
            ' counted by DateDiff in day boundaries from entry to exit: 365 days or fewer goes to
            ' the short-term report and 366 or more to the long-term one, so each position
            ' qualifies for exactly one variant.
            For Each oPosition In oManager.Positions
                'If the position was entered within the requested time-frame
                If (oPosition.EntryDate >= dBeginDate) And (oPosition.EntryDate <= dEndDate) Then
                    'If we are looking for short term, hold < 365 days
                    'OR if we are looking for long term, > than 365 days
                    If (bShortTerm And (DateDiff(DateInterval.Day, oPosition.EntryDate, oPosition.ExitDate) <= 365)) Or (Not bShortTerm And (DateDiff(DateInterval.Day, oPosition.EntryDate, oPosition.ExitDate) > 365)) Then
                        oRow = oTable.NewRow

                        oRow("AccountNumber") = oPosition.AccountName
                        oRow("AccountName") = oPosition.AccountName
                        oRow("Symbol") = oPosition.Symbol
                        oRow("Country") = oPosition.Country
                        oRow("Exchange") = oPosition.Exchange
                        oRow("SymbolType") = oPosition.SymbolType
                        oRow("EntryDate") = oPosition.EntryDate
                        oRow("ExitDate") = oPosition.ExitDate
                        oRow("EntryPrice") = oPosition.EntryPrice
                        oRow("ExitPrice") = oPosition.ExitPrice
                        ' Only identity, dates, prices and Net PL are filled; the Quantity, PL and
                        ' Commission columns stay unset in these rows.
                        oRow("Net PL") = oPosition.RealizedPL

                        oTable.Rows.Add(oRow)
                    End If
                End If
            Next
        Next

        ' The title passed to GenerateScheduleD follows bShortTerm and is the only thing that
        ' tells the two outputs apart.
        sReport = CStr(IIf(bShortTerm, "Short Term Positions", "Long Term Positions"))

        Dim bRowsAdded As Boolean = (oTable.Rows.Count > 0)

        If bRowsAdded Then
            oBrokerage.GenerateScheduleD(oDS, sAccountName, dBeginDate, dEndDate, sReport, bPrint)
        End If

        oBrokerage.Dispose()

        Return bRowsAdded
    End Function
#End Region

#Region "GenerateTransactionReport"
    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>generate transactions</summary>
    '''<history>
    ''' 	2/1/2010	Created
    '''</history>
    Private Function AddTransactions(ByVal sAccountName As String, ByVal bHistorical As Boolean, ByVal bCash As Boolean, ByRef nCount As Integer, ByRef aoOrders() As CEquityOrder, ByRef dMinDate As Date, ByRef dMaxDate As Date) As Boolean

        ' Appends entries for one account to aoOrders starting at index nCount, grows the array by
        ' one element per entry and advances nCount. It also widens dMinDate and dMaxDate over the
        ' dates it reads. With bCash set it reads the account's cash transactions; otherwise it
        ' reads historical or open positions. It returns True when there was something to read,
        ' even if no entry resulted.
        Dim aoTransactions() As IAccount.TypeAccountTransaction = Nothing
        Dim oTransaction As IAccount.TypeAccountTransaction
        Dim oManagers As List(Of IPositionManager) = Nothing
        Dim oManager As IPositionManager
        Dim oPosition As IPosition
        Dim nIndex As Integer
        Dim nIndex2 As Integer
        Dim fPositionQuantity As Single
        Dim oPosTransaction As IPosition.TypePositionTransaction

        ' In the cash case oManagers stays Nothing, and in the position case aoTransactions stays
        ' Nothing, so the second If must test the same flag as this one.
        If bCash Then
            aoTransactions = moClient.AccountCollection.Account(sAccountName).Transactions
        Else
            If bHistorical Then
                oManagers = moClient.HistPositionCollection.PositionsByAccount(sAccountName)
            Else
                oManagers = moClient.OpenPositionCollection.PositionsByAccount(sAccountName)
            End If
        End If

        If bCash Then
            'Process all transactions or positions
            If aoTransactions.Length > 1 Then 'Transfer occurred?
                nIndex = 0
                For Each oTransaction In aoTransactions
                    If nIndex > 0 Then
                        'Expand the order array
                        ReDim Preserve aoOrders(nCount)
                        'Get the next index
                        aoOrders(nCount) = New CEquityOrder
                        'Set the next order in the array
                        aoOrders(nCount).sSymbol = ""
                        aoOrders(nCount).sCountry = ""
                        aoOrders(nCount).sExchange = ""
                        ' Cash entries carry no symbol, a symbol type of -1, a margin of 1 and
                        ' zero prices, so they stand only for money moving in or out.
                        aoOrders(nCount).nSymbolType = -1
                        aoOrders(nCount).dPriceFactor = 0
                        aoOrders(nCount).dMargin = 1
                        aoOrders(nCount).bLong = True
                        aoOrders(nCount).bNewPosition = (nIndex = 0)
                        aoOrders(nCount).bCash = True
                        aoOrders(nCount).fCurrentPrice = 0
                        aoOrders(nCount).fCommissions = 0
                        aoOrders(nCount).dDate = oTransaction.dTransDate

                        ' Credits and earned interest add the amount; debits, commissions and paid
                        ' interest subtract it, so a commission of 100 gives an fInvestment of
                        ' -100. Any other transaction type leaves fInvestment unassigned.
                        Select Case oTransaction.nTransType
                            Case IAccount.enuTransactionType.kTransferCredit, IAccount.enuTransactionType.kCashInterestEarned
                                aoOrders(nCount).fInvestment = CSng(oTransaction.dAmount)
                            Case IAccount.enuTransactionType.kTransferDebit, IAccount.enuTransactionType.kCommission, IAccount.enuTransactionType.kCashInterestPaid
                                aoOrders(nCount).fInvestment = -CSng(oTransaction.dAmount)
                        End Select

                        ' Only the dates of cash entries actually added widen the range.
                        If oTransaction.dTransDate < dMinDate Then dMinDate = oTransaction.dTransDate
                        If oTransaction.dTransDate > dMaxDate Then dMaxDate = oTransaction.dTransDate

                        nCount += 1
                    End If

                    nIndex += 1
                Next

                AddTransactions = True
            Else
                'nothing in the account
            End If
        Else
            ' A collection with no managers returns False; managers and positions are walked
            ' without any date filter.
            If oManagers.Count > 0 Then
                'Process all transactions or positions
                For Each oManager In oManagers
                    For Each oPosition In oManager.Positions
                        ' The range also widens over each position's own entry and exit dates, not
                        ' only over its transaction dates.
                        If oPosition.EntryDate < dMinDate Then dMinDate = oPosition.EntryDate
                        If oPosition.ExitDate > dMaxDate Then dMaxDate = oPosition.ExitDate

                        ' nIndex counts transactions within the current position and is reset for
                        ' each position, so it moves in step with nIndex2.
                        nIndex = 0
                        For nIndex2 = 0 To oPosition.NumTransactions - 1
                            oPosTransaction = oPosition.Transactions(nIndex2)
                            ' The first transaction's absolute quantity is the base for every
                            ' quantity in this position.
                            If nIndex2 = 0 Then
                                fPositionQuantity = System.Math.Abs(oPosTransaction.fQuantity)
                            End If
                            'Expand the order array
                            ReDim Preserve aoOrders(nCount)
                            'Get the next index
                            aoOrders(nCount) = New CEquityOrder
                            'Set the next order in the array
                            aoOrders(nCount).sSymbol = oPosition.Symbol
                            aoOrders(nCount).sCountry = oPosition.Country
                            aoOrders(nCount).sExchange = oPosition.Exchange
                            aoOrders(nCount).nSymbolType = oPosition.SymbolType
                            aoOrders(nCount).dPriceFactor = oPosition.PriceFactor
                            aoOrders(nCount).dMargin = oPosition.Margin
                            ' The side is taken per transaction from the sign of its quantity, so
                            ' a closing sell on a long position is marked as not long.
                            aoOrders(nCount).bLong = oPosTransaction.fQuantity > 0
                            aoOrders(nCount).nADV = oPosition.Advisor
                            ' Only the first transaction of each position starts a new position.
                            aoOrders(nCount).bNewPosition = (nIndex = 0)
                            ' Exit is flagged only on the last transaction of a historical
                            ' position; entries from open positions never set it.
                            If bHistorical Then
                                aoOrders(nCount).bExit = (nIndex = oPosition.NumTransactions - 1)
                            End If
                            ' Quantities become fractions of the opening size: with an opening
                            ' quantity of 200, a later -100 gives -0.5, and the opening entry
                            ' itself gives 1 (or -1 for a short open).
                            aoOrders(nCount).fQuantity = oPosTransaction.fQuantity / fPositionQuantity
                            If nIndex > 0 Then
                                ' The previous price comes from the preceding transaction of the
                                ' same position, so the opening entry gets none.
                                aoOrders(nCount).fPreviousPrice = CSng(oPosition.Transactions(nIndex - 1).dPrice)
                            End If
                            aoOrders(nCount).fCurrentPrice = CSng(oPosTransaction.dPrice)
                            aoOrders(nCount).fCommissions = CSng(oPosTransaction.dCommission)
                            aoOrders(nCount).dDate = oPosTransaction.dTransDate
                            aoOrders(nCount).fInvestment = CSng(oPosTransaction.dAmount)

                            If oPosTransaction.dTransDate < dMinDate Then dMinDate = oPosTransaction.dTransDate
                            If oPosTransaction.dTransDate > dMaxDate Then dMaxDate = oPosTransaction.dTransDate

                            ' nCount is ByRef, so the caller's next AddTransactions call continues
                            ' appending after these entries.
                            nCount += 1
                            nIndex += 1
                        Next
                    Next
                Next

                AddTransactions = True
            Else
                'nothing in the account
            End If
        End If

    End Function

    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>generate transactions report</summary>
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Friend Function GenerateTransactionReport(ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bPrint As Boolean) As Boolean
        ' Collects account cash transactions, then open-position transactions, then
        ' historical-position transactions into one Transactions table. Each is filtered by the
        ' same inclusive range on transaction date, and rows keep that order because this method
        ' does not sort them.
        Dim oBrokerage As New EvmeRen.CBrokerage(moClient.Name)
        Dim oDS As New DataSet
        Dim oAccount As IAccount
        Dim oPosition As IPosition
        Dim oManagers As List(Of IPositionManager)
        Dim oManager As IPositionManager
        Dim oTransaction As IAccount.TypeAccountTransaction
        Dim oPosTransaction As IPosition.TypePositionTransaction
        Dim oTable As DataTable

        oBrokerage.GetTransactionDataSchema(oDS)
        oTable = oDS.Tables("Transactions")

        'Iterate through all account transactions
        oAccount = moClient.AccountCollection.Account(sAccountName)

        ' The account looked up by name supplies both the number and the name for every cash row.
        For Each oTransaction In oAccount.Transactions
            If (oTransaction.dTransDate >= dBeginDate) And (oTransaction.dTransDate <= dEndDate) Then
                AddTransaction(oTable, oAccount.AccountNumber, oAccount.AccountName, oTransaction)
            End If
        Next

        'Iterate through all open/closed position transactions
        oManagers = moClient.OpenPositionCollection.PositionsByAccount(sAccountName)
        ' Historical positions are read as well, so closed trades inside the range appear
        ' alongside open ones.
        Dim oCloseManagers As List(Of IPositionManager) = moClient.HistPositionCollection.PositionsByAccount(sAccountName)

        For Each oManager In oManagers
            For Each oPosition In oManager.Positions
                For Each oPosTransaction In oPosition.Transactions
                    If (oPosTransaction.dTransDate >= dBeginDate) And (oPosTransaction.dTransDate <= dEndDate) Then
                        AddTransaction(oTable, oPosition, oPosTransaction)
                    End If
                Next
            Next
        Next

        For Each oManager In oCloseManagers
            For Each oPosition In oManager.Positions
                For Each oPosTransaction In oPosition.Transactions
                    If (oPosTransaction.dTransDate >= dBeginDate) And (oPosTransaction.dTransDate <= dEndDate) Then
                        AddTransaction(oTable, oPosition, oPosTransaction)
                    End If
                Next
            Next
        Next

        Dim bRowsAdded As Boolean = (oTable.Rows.Count > 0)

        If bRowsAdded Then
            ' The report title uses the looked-up account's name rather than the sAccountName
            ' argument.
            oBrokerage.GenerateTransactionSummary(oDS, oAccount.AccountName, dBeginDate, dEndDate, bPrint)
        End If

        oBrokerage.Dispose()

        Return bRowsAdded
    End Function

    '******************************************************************************************
    '******************************************************************************************
    ''' <summary>add a transaction to the grid</summary>
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Private Overloads Sub AddTransaction(ByVal dtTransactions As DataTable, ByVal sAccountNumber As String, ByVal sAccountName As String, ByVal tTransaction As IAccount.TypeAccountTransaction)
        Dim oRow As DataRow

        oRow = dtTransactions.NewRow

        oRow("AccountNumber") = sAccountNumber
        oRow("AccountName") = sAccountName
        ' Cash rows have no instrument, so symbol, action and type get the localized dash and
        ' quantity is 0.
        oRow("Symbol") = CallaRo.modLocalize.TL("-")
        oRow("OrderAction") = CallaRo.modLocalize.TL("-")
        oRow("OrderType") = CallaRo.modLocalize.TL("-")
        oRow("Quantity") = 0
        oRow("TransactionDate") = tTransaction.dTransDate
        ' The type text comes from QuariRex.CAccountUtils, while position rows use a fixed label.
        oRow("TransactionType") = QuariRex.CAccountUtils.TransactionTypeToString(tTransaction.nTransType)
        oRow("TransactionAmount") = tTransaction.dAmount
        oRow("Memo") = tTransaction.sMemo

        dtTransactions.Rows.Add(oRow)
    End Sub

    '******************************************************************************************
    '******************************************************************************************
    '''<history>
    ''' 	4/3/2006	Created
    '''</history>
    Private Overloads Sub AddTransaction(ByVal dtTransactions As DataTable, ByVal oPosition As IPosition, ByVal tTransaction As IPosition.TypePositionTransaction)
        Dim oRow As DataRow

        oRow = dtTransactions.NewRow
        oRow("AccountName") = oPosition.AccountName
        oRow("AccountNumber") = oPosition.AccountName
        oRow("Symbol") = oPosition.Symbol
        oRow("Country") = oPosition.Country
        oRow("Exchange") = oPosition.Exchange
        oRow("SymbolType") = oPosition.SymbolType
        oRow("TransactionDate") = tTransaction.dTransDate
        ' Every position row gets the same localized type label; the order action and type come
        ' from the transaction itself.
        oRow("TransactionType") = CallaRo.modLocalize.TL("Position Action")
        oRow("OrderAction") = PelviLix.COrderUtils.OrderActionToString(tTransaction.nOrderAction)
        oRow("OrderType") = PelviLix.COrderUtils.OrderTypeToString(tTransaction.nOrderType)
        oRow("Quantity") = tTransaction.fQuantity
        oRow("TransactionAmount") = tTransaction.dAmount
        ' The memo is the position's rather than the transaction's, so every transaction of one
        ' position shows the same memo.
        oRow("Memo") = oPosition.Memo

        dtTransactions.Rows.Add(oRow)
    End Sub
#End Region

End Class
#End Region
