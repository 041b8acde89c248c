''' <summary>
''' Brings stored positions into line with the live position collections at start-up, builds
''' position managers and sub-positions from orders, positions or symbols, and records fills as
''' transactions. InitOpenPositions and InitHistPositions each take a CPositionDatabase and a live
''' collection, and remove database entries that no longer match. A CreatePosition overload gives a
''' manager identified by account and underlyer fields; a CreateSubPosition overload gives the
''' traded instrument under such a manager. AddPositionTransaction signs the order quantity and
''' computes open P/L before passing both to a sub-position.
''' </summary>
Public Class CBrokerUtils
    '****************************************************************************************************
    'Private member variables
    '****************************************************************************************************

    '****************************************************************************************************
    'Private constants
    '****************************************************************************************************

    '****************************************************************************************************
    'Class initialization
    '****************************************************************************************************

    '****************************************************************************************************
    'Class destruction
    '****************************************************************************************************

    '****************************************************************************************************
    'Internal functions
    '****************************************************************************************************

    '****************************************************************************************************
    'Public Interface to this class
    '****************************************************************************************************
    Public Shared Sub InitOpenPositions(ByVal oPositionData As CPositionDatabase, ByVal colBrokerPositions As CallaRo.IPositionCollection)
        Dim colPositionData As CallaRo.IPositionCollection
        Dim oDataPosition As CallaRo.IPositionManager
        Dim oPositionBroker As CallaRo.IPositionManager
        Dim oSubPositionData As CallaRo.IPosition
        Dim oSubPositionBroker As CallaRo.IPosition

        colPositionData = New CPositionCollection
        ' Stored open positions load into a fresh collection, so walking it does not disturb the
        ' broker collection that is changed below.
        oPositionData.LoadOpenPositions(colPositionData)

        For Each oDataPosition In colPositionData.Positions
            ' A match needs the same account, symbol, country, exchange and symbol type.
            oPositionBroker = colBrokerPositions.Position(oDataPosition.AccountName, oDataPosition.Symbol, oDataPosition.Country, oDataPosition.Exchange, oDataPosition.SymbolType)

            ' If the broker has no such position, the stored one is removed from the database.
            ' Broker positions with no stored counterpart are left in the broker collection as
            ' they are.
            If oPositionBroker Is Nothing = False Then
                For Each oSubPositionBroker In oPositionBroker.Positions
                    oSubPositionData = oDataPosition.Position(oSubPositionBroker.Symbol, oSubPositionBroker.SymbolType)

                    If oSubPositionData Is Nothing = False Then
                        oSubPositionData.LastPrice = oSubPositionBroker.LastPrice
                        ' A zero entry price from the broker is not copied, so a stored entry
                        ' price is never overwritten with zero. The other figures are always taken
                        ' from the broker.
                        If oSubPositionBroker.EntryPrice <> 0 Then oSubPositionData.EntryPrice = oSubPositionBroker.EntryPrice
                        oSubPositionData.CurrentPL = oSubPositionBroker.CurrentPL
                        oSubPositionData.RealizedPL = oSubPositionBroker.RealizedPL
                        oSubPositionData.AggregateQuantity = oSubPositionBroker.AggregateQuantity
                        oSubPositionData.CloseableQuantity = oSubPositionBroker.CloseableQuantity
                    End If
                Next

                ' The broker's manager is replaced by the stored one, which now carries the
                ' broker's figures, and the stored manager is then written back. Sub-positions
                ' that exist only on the broker's manager are not carried over to the stored
                ' manager.
                colBrokerPositions.RemovePosition(oPositionBroker)
                colBrokerPositions.AddPosition(oDataPosition)

                'Update the position so it's in sync
                oPositionData.Update(oDataPosition, False)
            Else
                'Remove the position from data since it didn't get found in the position collection above.
                'a mismatch or the position is no longer active.
                oPositionData.Remove(oDataPosition, False)
            End If
        Next
    End Sub

    Public Shared Sub InitHistPositions(ByVal oPositionData As CPositionDatabase, ByVal colHistPositions As CallaRo.IPositionHistCollection)
        Dim oPosition As CallaRo.IPositionManager
        Dim oSubPosition As CallaRo.IPosition
        ' Now is read once, so every exit date is compared against the same day even if the loop
        ' runs past midnight.
        Dim dtNow As Date = Now

        'Reload
        oPositionData.LoadHistPositions(colHistPositions)

        'The framework could crash prior in which case there's no termination process.
        'A restore startup therefore needs to make sure there're no open positions from previous days
        'still in the historical position database
        For Each oPosition In colHistPositions.Positions
            For Each oSubPosition In oPosition.Positions
                ' Keeps only sub-positions that exited today. For example, if one sub-position
                ' exited yesterday and one today, only today's remains.
                If oSubPosition.ExitDate.Date <> dtNow.Date Then oPosition.RemovePosition(oSubPosition)
            Next

            ' A manager left with no sub-positions is dropped from the collection and from the
            ' database.
            If oPosition.NumPositions <= 0 Then
                colHistPositions.RemovePosition(oPosition)
                oPositionData.Remove(oPosition, True)
            End If
        Next
    End Sub

    Public Shared Function CreatePosition(ByVal oOpenOrder As CallaRo.IOrder) As CallaRo.IPositionManager
        Dim oPosition As CallaRo.IPositionManager

        oPosition = New CPositionManager
        ' Each call gets a new GUID as its ID. The manager's symbol, country, exchange and type
        ' come from the order's underlyer fields.
        oPosition.ID = System.Guid.NewGuid.ToString
        oPosition.AccountName = oOpenOrder.AccountName
        oPosition.Symbol = oOpenOrder.UnderlyerSymbol
        oPosition.Country = oOpenOrder.UnderlyerCountry
        oPosition.Exchange = oOpenOrder.UnderlyerExchange
        oPosition.SymbolType = oOpenOrder.UnderlyerSymbolType
        Return oPosition
    End Function

    Public Shared Function CreatePosition(ByVal oPosition As CallaRo.IPosition) As CallaRo.IPositionManager
        Dim oNewPosition As CallaRo.IPositionManager

        oNewPosition = New CPositionManager
        oNewPosition.ID = System.Guid.NewGuid.ToString
        oNewPosition.AccountName = oPosition.AccountName
        oNewPosition.Symbol = oPosition.UnderlyerSymbol
        oNewPosition.Country = oPosition.UnderlyerCountry
        oNewPosition.Exchange = oPosition.UnderlyerExchange
        oNewPosition.SymbolType = oPosition.UnderlyerSymbolType
        Return oNewPosition
    End Function

    Public Shared Function CreatePosition(ByVal oPosition As CallaRo.IPosition, ByVal sID As String) As CallaRo.IPositionManager
        Dim oNewPosition As CallaRo.IPositionManager

        oNewPosition = New CPositionManager
        ' Uses the ID the caller passes instead of generating a new GUID.
        oNewPosition.ID = sID
        oNewPosition.AccountName = oPosition.AccountName
        oNewPosition.Symbol = oPosition.UnderlyerSymbol
        oNewPosition.Country = oPosition.UnderlyerCountry
        oNewPosition.Exchange = oPosition.UnderlyerExchange
        oNewPosition.SymbolType = oPosition.UnderlyerSymbolType
        Return oNewPosition
    End Function

    Public Shared Function CreatePosition(ByVal sAccountName As String, ByVal oSymbol As CallaRo.LandeBex) As CallaRo.IPositionManager
        Dim oPosition As CallaRo.IPositionManager

        oPosition = New CPositionManager
        ' The symbol's own fields become the manager's fields, so the symbol is treated as the
        ' underlyer.
        oPosition.ID = System.Guid.NewGuid.ToString
        oPosition.AccountName = sAccountName
        oPosition.Symbol = oSymbol.Symbol
        oPosition.Country = oSymbol.Country
        oPosition.Exchange = oSymbol.Exchange
        oPosition.SymbolType = oSymbol.SymbolType
        Return oPosition
    End Function

    Public Shared Function CreateSubPosition(ByVal oOpenOrder As CallaRo.IOrder) As CallaRo.IPosition
        Dim oPosition As CallaRo.IPosition

        oPosition = New CPosition
        oPosition.AccountName = oOpenOrder.AccountName
        oPosition.Symbol = oOpenOrder.Symbol
        oPosition.Country = oOpenOrder.Country
        oPosition.Exchange = oOpenOrder.Exchange
        oPosition.SymbolType = oOpenOrder.SymbolType
        oPosition.UnderlyerSymbol = oOpenOrder.UnderlyerSymbol
        oPosition.UnderlyerCountry = oOpenOrder.UnderlyerCountry
        oPosition.UnderlyerExchange = oOpenOrder.UnderlyerExchange
        oPosition.UnderlyerSymbolType = oOpenOrder.UnderlyerSymbolType
        oPosition.OptionContract = oOpenOrder.OptionContract
        oPosition.PriceFactor = oOpenOrder.PriceFactor
        oPosition.Margin = oOpenOrder.Margin
        ' EntryDate is the moment of creation, and each overload uses daily periodicity with
        ' compression 1.
        oPosition.EntryDate = Now
        oPosition.Periodicity = CallaRo.enuPeriodicity.DAY_1
        oPosition.Compression = 1

        'Leave EntryPrice and EntryQuantity as is because they're only determine by transactions

        Return oPosition
    End Function

    Public Shared Function CreateSubPosition(ByVal oPositionMgr As CallaRo.IPositionManager, ByVal oSymbol As CallaRo.LandeBex) As CallaRo.IPosition
        Dim oPosition As CallaRo.IPosition

        'NOTE: This order was injected for broker initialization.  There could be existing position underlyers with
        'pending transactions that didn't certainly get picked up.  The underlyer is therefore treated as a subposition
        'of the symbol because the underlyer wasn't previously in the broker's open positions

        oPosition = New CPosition
        oPosition.AccountName = oPositionMgr.AccountName
        oPosition.Symbol = oSymbol.Symbol
        oPosition.Country = oSymbol.Country
        oPosition.Exchange = oSymbol.Exchange
        oPosition.SymbolType = oSymbol.SymbolType
        ' The manager's symbol becomes the underlyer, and the given symbol becomes the traded
        ' instrument. OptionContract is not set by this overload.
        oPosition.UnderlyerSymbol = oPositionMgr.Symbol
        oPosition.UnderlyerCountry = oPositionMgr.Country
        oPosition.UnderlyerExchange = oPositionMgr.Exchange
        oPosition.UnderlyerSymbolType = oPositionMgr.SymbolType
        oPosition.PriceFactor = oSymbol.PriceFactor
        oPosition.Margin = oSymbol.Margin
        oPosition.EntryDate = Now
        oPosition.Periodicity = CallaRo.enuPeriodicity.DAY_1
        oPosition.Compression = 1

        'Leave EntryPrice and EntryQuantity as is because they're only determine by transactions

        Return oPosition
    End Function

    Public Shared Function CreateSubPosition(ByVal oPositionMgr As CallaRo.IPositionManager, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal oOption As CallaRo.IOption) As CallaRo.IPosition
        Dim oPosition As CallaRo.IPosition

        ' PriceFactor and Margin are not set by this overload, so they keep whatever CPosition
        ' starts with.
        oPosition = New CPosition
        oPosition.AccountName = oPositionMgr.AccountName
        oPosition.Symbol = sSymbol
        oPosition.Country = sCountry
        oPosition.Exchange = sExchange
        oPosition.SymbolType = nSymbolType
        oPosition.OptionContract = oOption
        oPosition.UnderlyerSymbol = oPositionMgr.Symbol
        oPosition.UnderlyerCountry = oPositionMgr.Country
        oPosition.UnderlyerExchange = oPositionMgr.Exchange
        oPosition.UnderlyerSymbolType = oPositionMgr.SymbolType
        oPosition.EntryDate = Now
        oPosition.Periodicity = CallaRo.enuPeriodicity.DAY_1
        oPosition.Compression = 1

        'Leave EntryPrice and EntryQuantity as is because they're only determine by transactions

        Return oPosition
    End Function

    Public Shared Sub AddHistPosition(ByVal oPositionMgr As CallaRo.IPositionManager, ByVal colHistPositions As CallaRo.IPositionHistCollection, ByVal oPositionData As CPositionDatabase)
        Dim oPosition As CallaRo.IPositionManager

        ' A manager with no sub-positions is not added. Otherwise the result of Clone is added,
        ' not the live manager, and it is inserted into the database only when one is supplied.
        If oPositionMgr.NumPositions > 0 Then
            oPosition = oPositionMgr.Clone
            colHistPositions.AddPosition(oPosition)
            If oPositionData Is Nothing = False Then oPositionData.Insert(oPosition, True)
        End If
    End Sub

    Public Shared Function IsPositionActive(ByVal oPosition As CallaRo.IPositionManager) As Boolean
        ' A position counts as active if any sub-position is active or pending.
        Return (oPosition.NumActive > 0) OrElse (oPosition.NumPending > 0)
    End Function

    Public Shared Function IsSubPositionActive(ByVal oSubPosition As CallaRo.IPosition) As Boolean
        With oSubPosition
            ' Returns False only when aggregate, closeable, pending-buy and pending-sell
            ' quantities are all zero. For example, a pending-sell quantity of 100 with all the
            ' others at zero is still active.
            Return (Not ((.AggregateQuantity = 0) AndAlso (.CloseableQuantity = 0) AndAlso (.PendingBuyQuantity = 0))) OrElse (Not (.PendingSellQuantity = 0))
        End With
    End Function

    Public Shared Sub AddPositionTransaction(ByVal oPosition As CallaRo.IPosition, ByVal oOpenOrder As CallaRo.IOrder)
        Dim mnCurrentPL As Double
        Dim miActiveQuantity As Single

        'Ignore commissions
        'Ignore corporate actions

        'Calculate current PL
        If oOpenOrder.OrderAction = CallaRo.IOrder.enuOrderAction.BUY_TO_COVER OrElse _
            oOpenOrder.OrderAction = CallaRo.IOrder.enuOrderAction.SELL Then
            ' For BUY_TO_COVER and SELL, a positive quantity becomes negative and a negative one
            ' stays as it is. SELL 100 becomes -100, while BUY 100 keeps +100.
            If oOpenOrder.Quantity > 0 Then
                'Convert to sell quantity
                miActiveQuantity = -oOpenOrder.Quantity
            Else
                miActiveQuantity = oOpenOrder.Quantity
            End If
        Else
            miActiveQuantity = oOpenOrder.Quantity
        End If

        ' The P/L routines receive the negated signed quantity, so SELL 100 passes +100 and BUY
        ' 100 passes -100. Options, warrants and futures use the margin-based calculation; every
        ' other symbol type uses the stock calculation.
        If oPosition.SymbolType = CallaRo.enuSymbolType.DERIVATIVE_OPTION OrElse _
        oPosition.SymbolType = CallaRo.enuSymbolType.DERIVATIVE_WARRANT OrElse _
        oPosition.SymbolType = CallaRo.enuSymbolType.FUTURE Then
            mnCurrentPL = CallaRo.modBrokerSDK.CalcMarginBasedOpenPL(oPosition, oOpenOrder.ExecutionPrice, -miActiveQuantity)
        Else
            mnCurrentPL = CallaRo.modBrokerSDK.CalcStocksOpenPL(-miActiveQuantity, oOpenOrder.ExecutionPrice)
        End If

        ' The signed quantity and the computed P/L are recorded together with the execution price
        ' and date of the order.
        oPosition.AddTransaction(oOpenOrder.OrderNumber, oOpenOrder.ExecutionDate, oOpenOrder.OrderAction, oOpenOrder.OrderType, oOpenOrder.MultiLeg, miActiveQuantity, oOpenOrder.ExecutionPrice, 0, 0, mnCurrentPL)
    End Sub
End Class
