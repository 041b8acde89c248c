' Works out margin requirements and money values for a set of trading positions mixing stocks,
' futures, bonds and options, and finds the underlying price at which that set reaches a target
' value. Each of the three outer Margin overloads turns its own input (live positions, equity
' orders or step-zero trade-plan rows) into a list of CPositionInfo legs and hands it to the list
' overload. That overload starts from the sum of single-leg margins. It then tries splitting the
' legs into a group of two, three or four plus the rest, and keeps the lowest positive total that
' the MarginEx pattern rules accept. The valuation helpers price legs at entry, at bid/ask, from a
' data-series record, or through an option model with adjusted implied volatility, and BinSearch
' repeatedly calls PositionValueWithIV to bracket a target value. All members are Shared, and the
' only outside state read is goGlobals' mode and its OT_Now.
Imports CallaRo

Public Class CTradeStats
    ''' <summary>
    ''' Builds one CPositionInfo per open position and prices margin at the current market: each
    ''' position's LastPrice takes the place of the entry price, and all option legs share the
    ''' single fUnderlyerPrice passed in.
    ''' </summary>
    Public Shared Function Margin(ByVal oPositionMgr As IPositionManager, ByVal fStocksLeverage As Single, ByVal fUnderlyerPrice As Single) As Double
        ' A missing manager or one with no positions gives zero margin without building any legs.
        If oPositionMgr Is Nothing OrElse oPositionMgr.NumPositions = 0 Then
            Return 0
        End If

        Dim colPositionsIn As List(Of CPositionInfo) = New List(Of CPositionInfo)
        Dim oContract As IOption
        Dim sCallPut As String
        Dim oPositionInfo As CPositionInfo

        For Each oPosition As IPosition In oPositionMgr.Positions
            With oPosition
                oPositionInfo = New CPositionInfo(Nothing, True)
                oPositionInfo.Symbol = .Symbol
                oPositionInfo.Country = .Country
                oPositionInfo.Exchange = .Exchange
                oPositionInfo.SymbolType = .SymbolType
                ' LastPrice is narrowed to Single with CSng, so margins from this overload follow
                ' the latest price rather than the original fill.
                oPositionInfo.EntryPrice = CSng(.LastPrice)
                ' The closeable quantity is the size used for margin, and its sign decides long
                ' versus short in every MarginEx rule.
                oPositionInfo.Quantity = .CloseableQuantity
                If oPositionInfo.SymbolType = enuSymbolType.kOption Then
                    oContract = New COption
                    ' The symbol, and the new contract's call flag, expiration date and strike,
                    ' are handed to ParseOptionSymbol. Nothing else in this method sets those
                    ' contract fields, and sCallPut is only scratch output that is never read.
                    ParseOptionSymbol(oPositionInfo.Symbol, oContract.Call, sCallPut, oContract.ExpirationDate, oContract.StrikePrice)
                    oPositionInfo.Contract = oContract
                    ' Every option in the portfolio gets the same underlyer price. MarginEx1's
                    ' short-option rule and MarginEx2's out-of-the-money amount both read
                    ' StockPriceAtEntry.
                    oPositionInfo.StockPriceAtEntry = fUnderlyerPrice
                Else
                    oPositionInfo.Contract = Nothing
                    ' Only non-option legs carry a stored per-share margin, which MarginEx1 uses
                    ' for the bond, interest-rate, option-strip and CDS types.
                    oPositionInfo.Margin = .Margin
                    oPositionInfo.StockPriceAtEntry = .LastPrice
                End If

                colPositionsIn.Add(oPositionInfo)
            End With
        Next

        ' The actual netting of legs happens in the list overload; this overload only maps fields.
        Return Margin(colPositionsIn, fStocksLeverage)
    End Function
    ''' <summary>
    ''' Converts equity orders to legs. It prefers each order's trade-on symbol and margin price,
    ''' and takes the underlyer price from each order instead of one shared value.
    ''' </summary>
    Public Shared Function Margin(ByVal aoEquityOrders() As CEquityOrder, ByVal fStocksLeverage As Single) As Double
        If aoEquityOrders Is Nothing OrElse aoEquityOrders.Length = 0 Then
            Return 0
        End If

        Dim colPositionsIn As List(Of CPositionInfo) = New List(Of CPositionInfo)
        Dim oContract As IOption
        Dim sCallPut As String
        Dim oPositionInfo As CPositionInfo

        For lIndex As Integer = 0 To aoEquityOrders.Length - 1
            With aoEquityOrders(lIndex)
                oPositionInfo = New CPositionInfo(Nothing, True)
                ' When an order trades through another symbol, all four identity fields come from
                ' that symbol. The symbol type decides below whether the leg is treated as an
                ' option.
                If .oTradeOnSymbolX Is Nothing Then
                    oPositionInfo.Symbol = .sSymbol
                    oPositionInfo.Country = .sCountry
                    oPositionInfo.Exchange = .sExchange
                    oPositionInfo.SymbolType = .nSymbolType
                Else
                    oPositionInfo.Symbol = .oTradeOnSymbolX.sSymbol
                    oPositionInfo.Country = .oTradeOnSymbolX.sCountry
                    oPositionInfo.Exchange = .oTradeOnSymbolX.sExchange
                    oPositionInfo.SymbolType = .oTradeOnSymbolX.nSymbolType
                End If
                ' A margin price of zero counts as unset. For example, fMarginPrice 0 with
                ' fCurrentPrice 42.5 gives an entry price of 42.5, while fMarginPrice 40 gives 40.
                If .fMarginPrice <> 0 Then
                    oPositionInfo.EntryPrice = .fMarginPrice
                Else
                    oPositionInfo.EntryPrice = .fCurrentPrice
                End If
                oPositionInfo.Quantity = .fQuantity
                If oPositionInfo.SymbolType = enuSymbolType.kOption Then
                    oContract = New COption
                    ParseOptionSymbol(oPositionInfo.Symbol, oContract.Call, sCallPut, oContract.ExpirationDate, oContract.StrikePrice)
                    oPositionInfo.Contract = oContract
                    ' Each option order carries its own underlyer price, so options on different
                    ' orders can be margined against different stock prices.
                    oPositionInfo.StockPriceAtEntry = .fUnderlyerPrice
                Else
                    oPositionInfo.Contract = Nothing
                    ' The non-option per-share margin comes from the order's dMargin and the stock
                    ' price at entry from its current price.
                    oPositionInfo.Margin = .dMargin
                    oPositionInfo.StockPriceAtEntry = .fCurrentPrice
                End If

                colPositionsIn.Add(oPositionInfo)
            End With
        Next

        Return Margin(colPositionsIn, fStocksLeverage)
    End Function
    ''' <summary>
    ''' Converts trade-plan rows into legs, using only rows whose nStep is zero. The symbol, country
    ''' and exchange parameters act as defaults for rows that have no trade-on symbol.
    ''' </summary>
    Public Shared Function Margin(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal fStocksLeverage As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Double
        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then
            Return 0
        End If

        Dim lIndex As Integer
        Dim lIndexNew As Integer = 0
        For lIndex = 0 To aoOrderTradePlan.Length - 1
            If aoOrderTradePlan(lIndex).nStep = 0 Then
                lIndexNew = lIndexNew + 1
            End If
        Next

        Dim colPositionsIn As List(Of CPositionInfo) = New List(Of CPositionInfo)
        Dim oContract As IOption
        Dim sCallPut As String
        Dim oPositionInfo As CPositionInfo
        lIndexNew = 0
        For lIndex = 0 To aoOrderTradePlan.Length - 1
            With aoOrderTradePlan(lIndex)
                ' Rows with any other step value add nothing, so a plan whose rows are all at
                ' later steps ends in the list overload with an empty list and a margin of zero.
                If .nStep = 0 Then
                    oPositionInfo = New CPositionInfo(Nothing, True)
                    oPositionInfo.EntryPrice = .fPrice
                    oPositionInfo.Quantity = .fQuantity
                    ' With a trade-on symbol, the margin comes from that symbol and the stock
                    ' price at entry from the row's fUnderlyerPrice. Without one, the plan-level
                    ' symbol is used, and the row's own dMargin and fPrice fill those two fields.
                    If Not .oTradeOnSymbolX Is Nothing Then
                        oPositionInfo.Symbol = .oTradeOnSymbolX.sSymbol
                        oPositionInfo.Country = .oTradeOnSymbolX.sCountry
                        oPositionInfo.Exchange = .oTradeOnSymbolX.sExchange
                        oPositionInfo.SymbolType = .oTradeOnSymbolX.nSymbolType
                        oPositionInfo.Margin = .oTradeOnSymbolX.dblMargin
                        oPositionInfo.StockPriceAtEntry = .fUnderlyerPrice
                    Else
                        oPositionInfo.Symbol = sSymbol
                        oPositionInfo.Country = sCountry
                        oPositionInfo.Exchange = sExchange
                        oPositionInfo.SymbolType = .nSymbolType
                        oPositionInfo.Margin = .dMargin
                        oPositionInfo.StockPriceAtEntry = .fPrice
                    End If
                    ' Whether the leg is an option is decided only after the symbol is chosen, so
                    ' ParseOptionSymbol reads the trade-on symbol when there is one.
                    If oPositionInfo.SymbolType = enuSymbolType.kOption Then
                        oContract = New COption
                        ParseOptionSymbol(oPositionInfo.Symbol, oContract.Call, sCallPut, oContract.ExpirationDate, oContract.StrikePrice)
                        oPositionInfo.Contract = oContract
                    Else
                        oPositionInfo.Contract = Nothing
                    End If

                    colPositionsIn.Add(oPositionInfo)
                    lIndexNew = lIndexNew + 1
                End If
            End With
        Next

        Return Margin(colPositionsIn, fStocksLeverage)
    End Function
    ''' <summary>
    ''' Starts with the sum of every leg margined alone. It then enumerates each pair, triple and
    ''' quadruple of legs, margining the group through MarginEx and the remaining legs as one more
    ''' group. A split's total replaces the running result only when it is lower and above zero, so
    ''' the result never exceeds the plain per-leg sum. An empty list returns zero.
    ''' </summary>
    Public Shared Function Margin(ByVal colPositionsSrc As List(Of CPositionInfo), ByVal fStocksLeverage As Single) As Double
        Dim colPositions As List(Of CPositionInfo)
        Dim colPositions1 As List(Of CPositionInfo)
        Dim dMargin As Double = 0
        Dim dMargin1 As Double = 0
        Dim dMarginCur As Double = 0
        Dim fMinQuantity As Single = 0
        Dim bSomeOptionsHedged As Boolean = False

        For i As Integer = 0 To colPositionsSrc.Count - 1
            ' fMinQuantity becomes the smallest absolute quantity, seeded from the first leg. For
            ' legs of 100, -300 and 200 it ends at 100.
            If i = 0 OrElse Math.Abs(colPositionsSrc(i).Quantity) < fMinQuantity Then
                fMinQuantity = Math.Abs(colPositionsSrc(i).Quantity)
            End If
            colPositions = New List(Of CPositionInfo)
            colPositions.Add(colPositionsSrc(i))
            ' MarginEx1 always returns True, so every leg adds to this baseline. The baseline is
            ' taken before any flattening below.
            If MarginEx(colPositions, fStocksLeverage, dMarginCur) Then
                dMargin = dMargin + dMarginCur
            End If
        Next

        If colPositionsSrc.Count >= 2 Then
            For i As Integer = 0 To colPositionsSrc.Count - 1
                ' Flattening happens only when some option leg's size differs from the smallest
                ' leg. Pair and group rules need matching sizes: MarginEx2, MarginEx3 and MarginEx4
                ' need equal absolute quantities. For example, legs of
                ' 100 and -300 become 100, -100, -100, -100, so a pairing can match.
                bSomeOptionsHedged = bSomeOptionsHedged OrElse (Not colPositionsSrc(i).Contract Is Nothing AndAlso Math.Abs(colPositionsSrc(i).Quantity) <> fMinQuantity)
            Next
            ' Because colPositionsSrc is passed ByVal into this method, FlattenPositions' ByRef
            ' reassignment only repoints this method's local variable, and the caller's list
            ' object is not modified. The pair, triple and quadruple searches then run over the
            ' flattened legs.
            If bSomeOptionsHedged Then
                FlattenPositions(colPositionsSrc, fMinQuantity)
            End If
            For i As Integer = 0 To colPositionsSrc.Count - 1
                ' For each pair, the remaining legs form the second group. MarginEx rejects groups
                ' of more than four, so with seven or more legs no pair split can be accepted, and
                ' with exactly two legs the rest is empty and margins to zero.
                For i1 As Integer = i + 1 To colPositionsSrc.Count - 1
                    colPositions = New List(Of CPositionInfo)
                    colPositions1 = New List(Of CPositionInfo)
                    colPositions.Add(colPositionsSrc(i))
                    colPositions.Add(colPositionsSrc(i1))
                    For j As Integer = 0 To colPositionsSrc.Count - 1
                        If j <> i AndAlso j <> i1 Then
                            colPositions1.Add(colPositionsSrc(j))
                        End If
                    Next

                    ' AndAlso short-circuits, so the rest is only margined when the group matched
                    ' a rule. Both must succeed for the split to be considered.
                    If MarginEx(colPositions, fStocksLeverage, dMarginCur) _
                    AndAlso MarginEx(colPositions1, fStocksLeverage, dMargin1) Then
                        ' Worked case: a baseline of 5000 from two singles and a covered pair of
                        ' 3000 plus an empty rest of 0 gives 3000, which replaces 5000. A split
                        ' totalling zero or less is ignored.
                        If dMarginCur + dMargin1 < dMargin AndAlso dMarginCur + dMargin1 > 0 Then
                            dMargin = dMarginCur + dMargin1
                        End If
                    End If
                Next
            Next

            ' Triples are tried only with at least three legs, and their complement must itself be
            ' margined by MarginEx with four or fewer legs, for example a triple out of seven legs
            ' is always rejected.
            If colPositionsSrc.Count >= 3 Then
                For i As Integer = 0 To colPositionsSrc.Count - 1
                    For i1 As Integer = i + 1 To colPositionsSrc.Count - 1
                        For i2 As Integer = i1 + 1 To colPositionsSrc.Count - 1
                            colPositions = New List(Of CPositionInfo)
                            colPositions1 = New List(Of CPositionInfo)
                            colPositions.Add(colPositionsSrc(i))
                            colPositions.Add(colPositionsSrc(i1))
                            colPositions.Add(colPositionsSrc(i2))
                            For j As Integer = 0 To colPositionsSrc.Count - 1
                                If j <> i AndAlso j <> i1 AndAlso j <> i2 Then
                                    colPositions1.Add(colPositionsSrc(j))
                                End If
                            Next

                            If MarginEx(colPositions, fStocksLeverage, dMarginCur) _
                            AndAlso MarginEx(colPositions1, fStocksLeverage, dMargin1) Then
                                If dMarginCur + dMargin1 < dMargin AndAlso dMarginCur + dMargin1 > 0 Then
                                    dMargin = dMarginCur + dMargin1
                                End If
                            End If
                        Next
                    Next
                Next

                ' Quadruples are tried last, giving the four-leg spread rules in MarginEx4 a
                ' chance. The same lower-and-positive test decides whether the result improves.
                If colPositionsSrc.Count >= 4 Then
                    For i As Integer = 0 To colPositionsSrc.Count - 1
                        For i1 As Integer = i + 1 To colPositionsSrc.Count - 1
                            For i2 As Integer = i1 + 1 To colPositionsSrc.Count - 1
                                For i3 As Integer = i2 + 1 To colPositionsSrc.Count - 1
                                    colPositions = New List(Of CPositionInfo)
                                    colPositions1 = New List(Of CPositionInfo)
                                    colPositions.Add(colPositionsSrc(i))
                                    colPositions.Add(colPositionsSrc(i1))
                                    colPositions.Add(colPositionsSrc(i2))
                                    colPositions.Add(colPositionsSrc(i3))
                                    For j As Integer = 0 To colPositionsSrc.Count - 1
                                        If j <> i AndAlso j <> i1 AndAlso j <> i2 AndAlso j <> i3 Then
                                            colPositions1.Add(colPositionsSrc(j))
                                        End If
                                    Next

                                    If MarginEx(colPositions, fStocksLeverage, dMarginCur) _
                                    AndAlso MarginEx(colPositions1, fStocksLeverage, dMargin1) Then
                                        If dMarginCur + dMargin1 < dMargin AndAlso dMarginCur + dMargin1 > 0 Then
                                            dMargin = dMarginCur + dMargin1
                                        End If
                                    End If
                                Next
                            Next
                        Next
                    Next
                End If
            End If
        End If

        Return dMargin
    End Function
    ''' <summary>
    ''' Dispatches on group size and zeroes dMargin first, so a False result always leaves zero. An
    ''' empty group counts as valid with zero margin, which lets a whole list form a single group.
    ''' </summary>
    Private Shared Function MarginEx(ByVal colPositions As List(Of CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
        dMargin = 0
        Select Case colPositions.Count
            Case 0
                Return True
            Case 1
                Return MarginEx1(colPositions, fStockLeverage, dMargin)
            Case 2
                Return MarginEx2(colPositions, fStockLeverage, dMargin)
            Case 3
                Return MarginEx3(colPositions, fStockLeverage, dMargin)
            Case 4
                Return MarginEx4(colPositions, fStockLeverage, dMargin)
            ' Groups of five or more legs have no rule, and the caller's split is then skipped.
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Margins a single leg as absolute quantity times a per-share amount chosen by symbol type,
    ''' and always returns True.
    ''' </summary>
    Private Shared Function MarginEx1(ByVal colPositions As List(Of CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
        Dim fMarginPerShare As Double
        Dim positioninfo As CPositionInfo = colPositions(0)
        Select Case positioninfo.SymbolType
            Case enuSymbolType.kFutures, enuSymbolType.kETF, enuSymbolType.kETN, enuSymbolType.kETFL, enuSymbolType.kETFS, enuSymbolType.kCfd, enuSymbolType.kDWCfd, enuSymbolType.kSpotFX
                ' Leveraged types need entry price divided by leverage. For example, an ETF at 50
                ' with leverage 2 needs 25 per share, so 100 shares need 2500. A leverage of zero
                ' would make this a division by zero.
                fMarginPerShare = positioninfo.EntryPrice / fStockLeverage
            Case enuSymbolType.kBonds, enuSymbolType.kBonds_Con, enuSymbolType.kInterestRate, enuSymbolType.kOptionStrip, enuSymbolType.kCDS
                ' These types use the per-share margin stored on the leg, which the conversion
                ' overloads copy only for non-option legs.
                fMarginPerShare = positioninfo.Margin
            Case enuSymbolType.kOption, enuSymbolType.kEquityOption
                If positioninfo.Quantity >= 0 Then
                    ' A long option needs only its premium: 100 contracts-worth at 3.0 gives 300.
                    fMarginPerShare = positioninfo.EntryPrice
                Else
                    ' Find margin on 1 option
                    Dim dOTM As Double = Math.Max(0, TIIf(positioninfo.Contract.Call, 1, -1) * (positioninfo.Contract.StrikePrice - positioninfo.StockPriceAtEntry))
                    Dim iTmp1 As Double = 0.2 * positioninfo.StockPriceAtEntry - dOTM
                    Dim iTmp2 As Double = 0.1 * If(positioninfo.Contract.Call, positioninfo.StockPriceAtEntry, positioninfo.Contract.StrikePrice)
                    ' The short option needs its premium plus the larger of 20% of the stock less
                    ' the out-of-money amount, and 10% of the stock for calls or of the strike for
                    ' puts. For the call above with premium 3: max(20 - 10, 10) = 10, so 13 per
                    ' share, and -100 gives 1300.
                    fMarginPerShare = positioninfo.EntryPrice + Math.Max(iTmp1, iTmp2)
                End If
            Case Else
                ' Any type not listed, including plain stocks, needs the full entry price per
                ' share, with no leverage applied.
                fMarginPerShare = positioninfo.EntryPrice
        End Select

        ' The absolute value makes short legs produce a positive margin just like long ones.
        dMargin = Math.Abs(positioninfo.Quantity) * fMarginPerShare
        Return True
    End Function
    ''' <summary>
    ''' Tries the two-leg rules in order: the underlying with one option, then two options on the
    ''' same underlying (opposite-signed calls, opposite-signed puts, or two short puts). Any other
    ''' pair returns False so the caller keeps its current best.
    ''' </summary>
    Private Shared Function MarginEx2(ByVal colPositions As List(Of CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
        Dim fMargin As Single
        Dim positioninfoUnderl, positioninfoCall As CPositionInfo
        Dim positioninfoSell, positioninfoBuy As CPositionInfo
        Dim dOTM As Double
        Dim colPositionsTmp As List(Of CPositionInfo)

        dMargin = 0

        ' Both legs must have the same absolute size, which the flattening step in Margin makes
        ' more likely.
        If Math.Abs(colPositions(0).Quantity) <> Math.Abs(colPositions(1).Quantity) Then
            Return False
        End If

        ' positioninfoCall holds whichever leg is the option, call or put, and positioninfoUnderl
        ' the non-option leg. If both or neither are options, both stay Nothing and the
        ' option-pair rules below are tried instead.
        If colPositions(0).SymbolType <> enuSymbolType.kOption AndAlso colPositions(1).SymbolType = enuSymbolType.kOption Then
            positioninfoUnderl = colPositions(0)
            positioninfoCall = colPositions(1)
        ElseIf colPositions(1).SymbolType <> enuSymbolType.kOption AndAlso colPositions(0).SymbolType = enuSymbolType.kOption Then
            positioninfoUnderl = colPositions(1)
            positioninfoCall = colPositions(0)
        End If

        If Not positioninfoUnderl Is Nothing AndAlso Not positioninfoCall Is Nothing Then
            ' The non-option leg must be the option's own underlying, as reported by the
            ' contract's UnderlyingSymbol.
            If positioninfoUnderl.Symbol <> positioninfoCall.Contract.UnderlyingSymbol Then
                Return False
            End If

            ' Long stock with a short call, or short stock with a long put: the stock's single
            ' margin plus the out-of-money amount per share. For example, 100 shares at 50 with
            ' leverage 2 gives 2500, and a short call struck at 55 with the stock at 50 adds 100 ×
            ' 5, for 3000.
            If (positioninfoUnderl.Quantity > 0 AndAlso positioninfoCall.Contract.Call AndAlso positioninfoCall.Quantity < 0) _
            OrElse (positioninfoUnderl.Quantity < 0 AndAlso Not positioninfoCall.Contract.Call AndAlso positioninfoCall.Quantity > 0) Then
                dOTM = Math.Max(0, TIIf(positioninfoCall.Contract.Call, 1, -1) * (positioninfoCall.Contract.StrikePrice - positioninfoCall.StockPriceAtEntry))

                colPositionsTmp = New List(Of CPositionInfo)
                colPositionsTmp.Add(positioninfoUnderl)
                MarginEx1(colPositionsTmp, fStockLeverage, dMargin)
                dMargin = dMargin + Math.Abs(positioninfoCall.Quantity) * dOTM
                Return True
            End If

            ' Long stock with a long put, or short stock with a long call: the stock's single
            ' margin plus the option's premium cost, quantity times entry price.
            If (positioninfoUnderl.Quantity > 0 AndAlso Not positioninfoCall.Contract.Call AndAlso positioninfoCall.Quantity > 0) _
            OrElse (positioninfoUnderl.Quantity < 0 AndAlso positioninfoCall.Contract.Call AndAlso positioninfoCall.Quantity > 0) Then
                colPositionsTmp = New List(Of CPositionInfo)
                colPositionsTmp.Add(positioninfoUnderl)
                MarginEx1(colPositionsTmp, fStockLeverage, dMargin)
                dMargin = dMargin + positioninfoCall.Quantity * positioninfoCall.EntryPrice
                Return True
            End If

        End If

        ' From here both legs must be options. A stock-plus-option pair that fit neither rule
        ' above ends here as False.
        If Not (colPositions(0).SymbolType = enuSymbolType.kOption AndAlso colPositions(1).SymbolType = enuSymbolType.kOption) Then
            Return False
        End If

        If colPositions(0).Contract.UnderlyingSymbol <> colPositions(1).Contract.UnderlyingSymbol Then
            Return False
        End If

        ' Two calls of opposite sign: the positive-quantity leg goes in positioninfoSell and the
        ' negative one in positioninfoBuy.
        If colPositions(0).Contract.Call AndAlso colPositions(1).Contract.Call _
        AndAlso ((colPositions(0).Quantity > 0 AndAlso colPositions(1).Quantity < 0) OrElse (colPositions(0).Quantity < 0 AndAlso colPositions(1).Quantity > 0)) Then
            'Find which one is for selling and which one for buying
            If colPositions(0).Quantity > 0 Then
                positioninfoSell = colPositions(0)
                positioninfoBuy = colPositions(1)
            Else
                positioninfoSell = colPositions(1)
                positioninfoBuy = colPositions(0)
            End If

            ' The rule applies only when the positive leg expires no earlier than the other.
            ' Otherwise control falls to the put rules, which cannot match two calls, and the pair
            ' is rejected.
            If positioninfoSell.Contract.ExpirationDate >= positioninfoBuy.Contract.ExpirationDate Then
                ' Margin = StrikeSellCall - StrikeBuyCall (we initiate a strangle based on the buy option)
                fMargin = Math.Max(positioninfoSell.Contract.StrikePrice - positioninfoBuy.Contract.StrikePrice, 0)
                ' Worked case: the positive leg is 100 at strike 105 with entry 2, and the
                ' negative leg is -100 at strike 100 with entry 5. fMargin = 5, so 500 + 200 - 500
                ' = 200.
                dMargin = positioninfoSell.Quantity * fMargin + positioninfoSell.Quantity * positioninfoSell.EntryPrice + positioninfoBuy.Quantity * positioninfoBuy.EntryPrice
                Return True
            End If
        End If

        If Not colPositions(0).Contract.Call AndAlso Not colPositions(1).Contract.Call _
        AndAlso ((colPositions(0).Quantity > 0 AndAlso colPositions(1).Quantity < 0) OrElse (colPositions(0).Quantity < 0 AndAlso colPositions(1).Quantity > 0)) Then
            'Find which one is for selling and which one for buying
            If colPositions(0).Quantity > 0 Then
                positioninfoSell = colPositions(0)
                positioninfoBuy = colPositions(1)
            Else
                positioninfoSell = colPositions(1)
                positioninfoBuy = colPositions(0)
            End If

            If positioninfoSell.Contract.ExpirationDate >= positioninfoBuy.Contract.ExpirationDate Then
                ' Margin = StrikeBuyPut - StrikeSellPut (we initiate a strangle based on the buy option)
                fMargin = Math.Max(positioninfoBuy.Contract.StrikePrice - positioninfoSell.Contract.StrikePrice, 0)
                ' Two puts of opposite sign: the strike gap is taken the other way round. Positive
                ' 100 at strike 95 with entry 1 and negative -100 at strike 100 with entry 3 give
                ' max(100 - 95, 0) = 5, so 500 + 100 - 300 = 300.
                dMargin = positioninfoSell.Quantity * fMargin + positioninfoSell.Quantity * positioninfoSell.EntryPrice + positioninfoBuy.Quantity * positioninfoBuy.EntryPrice
                Return True
            End If
        End If

        If Not colPositions(0).Contract.Call AndAlso Not colPositions(1).Contract.Call _
        AndAlso colPositions(0).Quantity < 0 AndAlso colPositions(1).Quantity < 0 Then
            ' 2 option spreads - find margin for each option - covered short. 
            ' Find the max margin

            Dim dMargin0 As Double
            Dim dMargin1 As Double

            colPositionsTmp = New List(Of CPositionInfo)
            colPositionsTmp.Add(colPositions(0))
            ' Each short put is margined by the single short-option rule in MarginEx1, and only
            ' the larger of the two counts.
            MarginEx1(colPositionsTmp, fStockLeverage, dMargin0)

            colPositionsTmp = New List(Of CPositionInfo)
            colPositionsTmp.Add(colPositions(1))
            MarginEx1(colPositionsTmp, fStockLeverage, dMargin1)

            dMargin = Math.Max(dMargin0, dMargin1)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Margins the underlying plus two options on it with the same expiry and equal absolute sizes.
    ''' It first normalises the order so that positioninfoContract1 is the non-option leg, whichever
    ''' position it held.
    ''' </summary>
    Private Shared Function MarginEx3(ByVal colPositions As List(Of CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
        Dim positioninfoContract1, positioninfoContract2, positioninfoContract3 As CPositionInfo
        Dim positioninfoCall, positioninfoPut As CPositionInfo

        dMargin = 0
        ' Exactly one of the three legs may be a non-option. Any other mix returns False.
        If colPositions(0).SymbolType <> enuSymbolType.kOption AndAlso colPositions(1).SymbolType = enuSymbolType.kOption AndAlso colPositions(2).SymbolType = enuSymbolType.kOption Then
            positioninfoContract1 = colPositions(0)
            positioninfoContract2 = colPositions(1)
            positioninfoContract3 = colPositions(2)
        ElseIf colPositions(0).SymbolType = enuSymbolType.kOption AndAlso colPositions(1).SymbolType <> enuSymbolType.kOption AndAlso colPositions(2).SymbolType = enuSymbolType.kOption Then
            positioninfoContract1 = colPositions(1)
            positioninfoContract2 = colPositions(0)
            positioninfoContract3 = colPositions(2)
        ElseIf colPositions(0).SymbolType = enuSymbolType.kOption AndAlso colPositions(1).SymbolType = enuSymbolType.kOption AndAlso colPositions(2).SymbolType <> enuSymbolType.kOption Then
            positioninfoContract1 = colPositions(2)
            positioninfoContract2 = colPositions(0)
            positioninfoContract3 = colPositions(1)
        Else
            Return False
        End If

        ' Both options must share an expiration date and an underlying, and that underlying must
        ' be the stock leg's symbol.
        If positioninfoContract2.Contract.ExpirationDate <> positioninfoContract3.Contract.ExpirationDate Then
            Return False
        End If

        If positioninfoContract2.Contract.UnderlyingSymbol <> positioninfoContract3.Contract.UnderlyingSymbol OrElse positioninfoContract2.Contract.UnderlyingSymbol <> positioninfoContract1.Symbol Then
            Return False
        End If

        ' All three absolute quantities must match, for example 100, 100 and -100.
        If Math.Abs(positioninfoContract1.Quantity) <> Math.Abs(positioninfoContract2.Quantity) OrElse Math.Abs(positioninfoContract1.Quantity) <> Math.Abs(positioninfoContract3.Quantity) Then
            Return False
        End If

        ' The positive-quantity option is stored in positioninfoCall and the negative one in
        ' positioninfoPut, whatever their actual type. Two options with the same sign return
        ' False.
        If positioninfoContract2.Quantity > 0 AndAlso positioninfoContract3.Quantity < 0 Then
            positioninfoCall = positioninfoContract2
            positioninfoPut = positioninfoContract3
        ElseIf positioninfoContract3.Quantity > 0 AndAlso positioninfoContract2.Quantity < 0 Then
            positioninfoCall = positioninfoContract3
            positioninfoPut = positioninfoContract2
        Else
            Return False
        End If

        If positioninfoContract1.Quantity > 0 AndAlso Not positioninfoCall.Contract.Call AndAlso positioninfoPut.Contract.Call _
        AndAlso positioninfoCall.Contract.StrikePrice <= positioninfoPut.Contract.StrikePrice Then
            ' Long stock, a long put and a short call with the put strike at or below the call
            ' strike: the margin is the net entry value. For example, 100 shares at 50 with a put
            ' at 1 and a call at 2 give 5000 + 100 - 200 = 4900.
            dMargin = positioninfoContract1.Quantity * positioninfoContract1.EntryPrice + positioninfoCall.Quantity * positioninfoCall.EntryPrice + positioninfoPut.Quantity * positioninfoPut.EntryPrice
            Return True
        ElseIf positioninfoContract1.Quantity < 0 AndAlso positioninfoCall.Contract.Call AndAlso Not positioninfoPut.Contract.Call _
        AndAlso positioninfoCall.Contract.StrikePrice = positioninfoPut.Contract.StrikePrice Then
            ' Short stock, a long call and a short put at the same strike: half the stock's entry
            ' value plus the strike's excess over the stock entry price, plus the net option
            ' premiums.
            dMargin = 0.5 * -positioninfoContract1.Quantity * positioninfoContract1.EntryPrice + Math.Max(positioninfoPut.Contract.StrikePrice - positioninfoContract1.EntryPrice, 0) _
                      + positioninfoCall.Quantity * positioninfoCall.EntryPrice + positioninfoPut.Quantity * positioninfoPut.EntryPrice
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Four options on the same underlying with the same expiry and the same absolute quantity.
    ''' Positive-quantity legs fill the first two slots and negative ones fill the last two.
    ''' </summary>
    Private Shared Function MarginEx4(ByVal colPositions As List(Of CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean
        ' Margin rules run in this order: same-type legs with equal short strikes and symmetric
        ' long strikes, same-type legs with equal long strikes and symmetric short strikes, then
        ' one long and one short of each type.
        Dim positioninfoLongCall1, positioninfoLongCall2, positioninfoShortCall1, positioninfoShortCall2 As CPositionInfo
        Dim positioninfoLongPut, positioninfoLongCall, positioninfoShortPut, positioninfoShortCall As CPositionInfo

        dMargin = 0
        ' Every leg must be an option, and the expiry, underlying and absolute-size checks below
        ' all compare against leg 0.
        If colPositions(0).SymbolType <> enuSymbolType.kOption OrElse colPositions(1).SymbolType <> enuSymbolType.kOption OrElse colPositions(2).SymbolType <> enuSymbolType.kOption _
        OrElse colPositions(3).SymbolType <> enuSymbolType.kOption Then
            Return False
        End If

        If colPositions(0).Contract.ExpirationDate <> colPositions(1).Contract.ExpirationDate OrElse colPositions(0).Contract.ExpirationDate <> colPositions(2).Contract.ExpirationDate _
        OrElse colPositions(0).Contract.ExpirationDate <> colPositions(3).Contract.ExpirationDate Then
            Return False
        End If

        If colPositions(0).Contract.UnderlyingSymbol <> colPositions(1).Contract.UnderlyingSymbol OrElse colPositions(0).Contract.UnderlyingSymbol <> colPositions(2).Contract.UnderlyingSymbol _
        OrElse colPositions(0).Contract.UnderlyingSymbol <> colPositions(3).Contract.UnderlyingSymbol Then
            Return False
        End If

        If Math.Abs(colPositions(0).Quantity) <> Math.Abs(colPositions(1).Quantity) OrElse Math.Abs(colPositions(0).Quantity) <> Math.Abs(colPositions(2).Quantity) OrElse Math.Abs(colPositions(0).Quantity) <> Math.Abs(colPositions(3).Quantity) Then
            Return False
        End If

        ' Legs with quantity zero fill no slot. A third positive leg overwrites the second slot,
        ' which leaves a short slot empty and fails the check below.
        For i As Integer = 0 To colPositions.Count - 1
            If colPositions(i).Quantity > 0 Then
                If positioninfoLongCall1 Is Nothing Then
                    positioninfoLongCall1 = colPositions(i)
                Else
                    positioninfoLongCall2 = colPositions(i)
                End If
            ElseIf colPositions(i).Quantity < 0 Then
                If positioninfoShortCall1 Is Nothing Then
                    positioninfoShortCall1 = colPositions(i)
                Else
                    positioninfoShortCall2 = colPositions(i)
                End If
            End If
        Next

        If positioninfoLongCall1 Is Nothing OrElse positioninfoLongCall2 Is Nothing OrElse positioninfoShortCall1 Is Nothing OrElse positioninfoShortCall2 Is Nothing Then
            Return False
        End If

        If positioninfoLongCall1.Contract.Call = positioninfoLongCall2.Contract.Call AndAlso positioninfoLongCall1.Contract.Call = positioninfoShortCall1.Contract.Call _
        AndAlso positioninfoLongCall1.Contract.Call = positioninfoShortCall2.Contract.Call AndAlso positioninfoShortCall1.Contract.StrikePrice = positioninfoShortCall2.Contract.StrikePrice _
        AndAlso (positioninfoLongCall1.Contract.StrikePrice > positioninfoShortCall1.Contract.StrikePrice AndAlso positioninfoLongCall2.Contract.StrikePrice < positioninfoShortCall1.Contract.StrikePrice _
        OrElse positioninfoLongCall1.Contract.StrikePrice < positioninfoShortCall1.Contract.StrikePrice AndAlso positioninfoLongCall2.Contract.StrikePrice > positioninfoShortCall1.Contract.StrikePrice) _
        AndAlso positioninfoShortCall1.Contract.StrikePrice - positioninfoLongCall1.Contract.StrikePrice = positioninfoLongCall2.Contract.StrikePrice - positioninfoShortCall1.Contract.StrikePrice Then
            ' Short strikes equal with the long strikes evenly either side, for example longs at
            ' 95 and 105 and two shorts at 100: the margin is just the net entry value of the four
            ' legs.
            dMargin = positioninfoLongCall1.Quantity * positioninfoLongCall1.EntryPrice + positioninfoLongCall2.Quantity * positioninfoLongCall2.EntryPrice + positioninfoShortCall1.Quantity * positioninfoShortCall1.EntryPrice + positioninfoShortCall2.Quantity * positioninfoShortCall2.EntryPrice
            Return True
        ElseIf positioninfoLongCall1.Contract.Call = positioninfoLongCall2.Contract.Call AndAlso positioninfoLongCall1.Contract.Call = positioninfoShortCall1.Contract.Call _
        AndAlso positioninfoLongCall1.Contract.Call = positioninfoShortCall2.Contract.Call AndAlso positioninfoLongCall1.Contract.StrikePrice = positioninfoLongCall2.Contract.StrikePrice _
        AndAlso (positioninfoShortCall1.Contract.StrikePrice > positioninfoLongCall1.Contract.StrikePrice AndAlso positioninfoShortCall2.Contract.StrikePrice < positioninfoLongCall1.Contract.StrikePrice _
        OrElse positioninfoShortCall1.Contract.StrikePrice < positioninfoLongCall1.Contract.StrikePrice AndAlso positioninfoShortCall2.Contract.StrikePrice > positioninfoLongCall1.Contract.StrikePrice) _
        AndAlso positioninfoLongCall1.Contract.StrikePrice - positioninfoShortCall1.Contract.StrikePrice = positioninfoShortCall2.Contract.StrikePrice - positioninfoLongCall1.Contract.StrikePrice Then
            ' Long strikes equal with the shorts evenly either side: the strike distance, for
            ' example |100 - 95| = 5, is added to the net entry value.
            dMargin = Math.Abs(positioninfoLongCall1.Contract.StrikePrice - positioninfoShortCall1.Contract.StrikePrice) + positioninfoLongCall1.Quantity * positioninfoLongCall1.EntryPrice + positioninfoLongCall2.Quantity * positioninfoLongCall2.EntryPrice + positioninfoShortCall1.Quantity * positioninfoShortCall1.EntryPrice + positioninfoShortCall2.Quantity * positioninfoShortCall2.EntryPrice
            Return True
        Else
            Dim dMargin1 As Double
            Dim dMargin2 As Double

            ' Otherwise the legs are re-sorted by real call or put type. A second leg of the same
            ' type and sign overwrites the first, so the all-four check below needs exactly one
            ' long call, one long put, one short call and one short put.
            If positioninfoLongCall1.Contract.Call Then
                positioninfoLongCall = positioninfoLongCall1
            Else
                positioninfoLongPut = positioninfoLongCall1
            End If
            If positioninfoLongCall2.Contract.Call Then
                positioninfoLongCall = positioninfoLongCall2
            Else
                positioninfoLongPut = positioninfoLongCall2
            End If
            If positioninfoShortCall1.Contract.Call Then
                positioninfoShortCall = positioninfoShortCall1
            Else
                positioninfoShortPut = positioninfoShortCall1
            End If
            If positioninfoShortCall2.Contract.Call Then
                positioninfoShortCall = positioninfoShortCall2
            Else
                positioninfoShortPut = positioninfoShortCall2
            End If

            If Not positioninfoLongCall Is Nothing AndAlso Not positioninfoLongPut Is Nothing AndAlso Not positioninfoShortCall Is Nothing AndAlso Not positioninfoShortPut Is Nothing Then
                If positioninfoLongCall.Contract.StrikePrice = positioninfoShortPut.Contract.StrikePrice AndAlso positioninfoLongPut.Contract.StrikePrice = positioninfoShortCall.Contract.StrikePrice _
                AndAlso positioninfoLongCall.Contract.StrikePrice < positioninfoShortCall.Contract.StrikePrice Then
                    ' Long call and short put at the lower strike, with long put and short call at
                    ' the higher one, for example 100 and 110: the margin is the net entry value.
                    dMargin = positioninfoLongCall1.Quantity * positioninfoLongCall1.EntryPrice + positioninfoLongCall2.Quantity * positioninfoLongCall2.EntryPrice + positioninfoShortCall1.Quantity * positioninfoShortCall1.EntryPrice + positioninfoShortCall2.Quantity * positioninfoShortCall2.EntryPrice
                    Return True
                ElseIf positioninfoLongCall.Contract.StrikePrice = positioninfoShortPut.Contract.StrikePrice AndAlso positioninfoLongPut.Contract.StrikePrice = positioninfoShortCall.Contract.StrikePrice _
                AndAlso positioninfoLongCall.Contract.StrikePrice > positioninfoShortCall.Contract.StrikePrice Then
                    ' The same strike pairing but with the long call above the short call: the
                    ' larger of 1.02 times the net entry value and the long call's quantity times
                    ' the strike gap. With 100 × (110 - 100) = 1000 against a net entry value of
                    ' 800, that is 816 against 1000, so 1000.
                    dMargin1 = 1.02 * (positioninfoLongCall1.Quantity * positioninfoLongCall1.EntryPrice + positioninfoLongCall2.Quantity * positioninfoLongCall2.EntryPrice +
                            positioninfoShortCall1.Quantity * positioninfoShortCall1.EntryPrice + positioninfoShortCall2.Quantity * positioninfoShortCall2.EntryPrice)
                    dMargin2 = positioninfoLongCall.Quantity * (positioninfoLongCall.Contract.StrikePrice - positioninfoShortCall.Contract.StrikePrice)
                    dMargin = Math.Max(dMargin1, dMargin2)
                    Return True
                Else
                    ' Any other strike layout is margined as the long call's quantity times the
                    ' sum of the long strikes less the short strikes, which is also returned as
                    ' valid.
                    dMargin = positioninfoLongCall.Quantity * (positioninfoLongCall.Contract.StrikePrice + positioninfoLongPut.Contract.StrikePrice - positioninfoShortCall.Contract.StrikePrice - positioninfoShortPut.Contract.StrikePrice)
                    Return True
                End If
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Splits every leg into pieces of fMinQuantity that keep the leg's sign, so that the
    ''' equal-size pattern rules can pair them. The result replaces the list only when it has ten
    ''' legs or fewer.
    ''' </summary>
    Private Shared Sub FlattenPositions(ByRef colPositionsSrc As List(Of CPositionInfo), ByVal fMinQuantity As Single)
        Dim colPositions As List(Of CPositionInfo) = New List(Of CPositionInfo)
        Dim fQuantity As Single
        Dim fQuantityLeft As Single
        Dim positioninfo As CPositionInfo
        ' A zero or negative piece size would never finish the loop, so the list is left as it
        ' was.
        If fMinQuantity <= 0 Then
            Exit Sub
        End If
        For i As Integer = 0 To colPositionsSrc.Count - 1
            fQuantity = colPositionsSrc(i).Quantity
            fQuantityLeft = Math.Abs(colPositionsSrc(i).Quantity)
            ' Splitting stops once less than 5% of a piece remains. With fMinQuantity 100, a leg
            ' of 302 yields three pieces and the last 2 are dropped.
            While fQuantityLeft >= fMinQuantity * 0.05F
                positioninfo = colPositionsSrc(i).Clone()
                ' Remainders above 95% of a piece are rounded up to a full piece. With
                ' fMinQuantity 100, a leg of -296 becomes -100, -100 and -100. A leg of 250
                ' becomes 100, 100 and a smaller 50, and legs of 100 and -300 become four pieces.
                positioninfo.Quantity = TIIf(fQuantityLeft > fMinQuantity * 0.95F, TIIf(fQuantity > 0, fMinQuantity, -fMinQuantity), TIIf(fQuantity > 0, fQuantityLeft, -fQuantityLeft))
                colPositions.Add(positioninfo)
                fQuantityLeft = fQuantityLeft - fMinQuantity
                ' The count covers all legs built so far. Reaching eleven pieces ends both loops,
                ' and the original list is kept.
                If colPositions.Count > 10 Then
                    Exit While
                End If
            End While
            If colPositions.Count > 10 Then
                Exit For
            End If
        Next

        If colPositions.Count <= 10 Then
            colPositionsSrc = colPositions
        End If
    End Sub
    ''' <summary>
    ''' Sums quantity times entry price over all legs, so short legs subtract. A null list gives
    ''' zero, and an empty one gives zero from the function's default return value.
    ''' </summary>
    Public Shared Function PositionValueAtEntry(ByVal colPositions As List(Of CPositionInfo)) As Double
        If colPositions Is Nothing Then
            Return 0
        End If

        Dim oPositionInfo As CPositionInfo
        For i As Integer = 0 To colPositions.Count - 1
            oPositionInfo = colPositions(i)
            PositionValueAtEntry = PositionValueAtEntry + oPositionInfo.Quantity * oPositionInfo.EntryPrice
        Next
    End Function
    ''' <summary>
    ''' Marks each leg at the price it could be closed at, with fallbacks: the last trade, then for
    ''' options the option model on fPriceUnderlier with the leg's interest and IV at nDPRec, and
    ''' for anything else the underlier price itself.
    ''' </summary>
    Public Shared Function PositionValueAtBidAsk(ByVal colPositions As List(Of CPositionInfo), ByVal nDPRec As Integer, ByVal dDate As Date, ByVal fPriceUnderlier As Single) As Double
        If colPositions Is Nothing Then
            Return 0
        End If

        Dim fPriceForAccounting As Single
        Dim oPositionInfo As CPositionInfo
        For i As Integer = 0 To colPositions.Count - 1
            oPositionInfo = colPositions(i)

            ' value at trade price.
            If oPositionInfo.Quantity > 0 Then
                fPriceForAccounting = oPositionInfo.Bid
            Else
                fPriceForAccounting = oPositionInfo.Ask
            End If
            ' A zero quote counts as missing, so a leg with no bid or ask falls back to its last
            ' price.
            If fPriceForAccounting = 0 Then
                fPriceForAccounting = oPositionInfo.Last
            End If
            If fPriceForAccounting = 0 Then
                If oPositionInfo.SymbolType = enuSymbolType.kOption Then
                    ' Only legs of type kOption reach the model, which receives the call flag,
                    ' strike, expiry, the leg's interest and IV for record nDPRec, and dDate.
                    CalculateOptionValue(oPositionInfo.Contract.Call, fPriceUnderlier, oPositionInfo.Contract.StrikePrice, oPositionInfo.Interest(nDPRec), oPositionInfo.IV(nDPRec), dDate, oPositionInfo.Contract.ExpirationDate, fPriceForAccounting)
                Else
                    fPriceForAccounting = fPriceUnderlier
                End If
            End If
            PositionValueAtBidAsk = PositionValueAtBidAsk + oPositionInfo.Quantity * fPriceForAccounting
        Next
    End Function
    ''' <summary>
    ''' Values the legs at record nRec of a data series. Options are valued from OptionLast on the
    ''' base series, and other legs at the series' close, which requires every non-option leg to be
    ''' the series' own symbol.
    ''' </summary>
    Public Shared Function PositionValue(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Double
        If colPositions Is Nothing Then
            Return 0
        End If

        Dim dDate As Date = oDP.Date(nRec)

        ' In the two on-the-market modes, a record date later than OT_Now is pulled back to OT_Now
        ' before the base record is looked up.
        If goGlobals.Mode = enuMode.kOnTheMarket OrElse goGlobals.Mode = enuMode.kOnTheMarketWithHistory Then
            If dDate > goGlobals.OT_Now Then
                dDate = goGlobals.OT_Now
            End If
        End If

        Dim oDPBase As CNSDPBase = oDP.GetDP
        Dim nBaseRec As Integer = oDPBase.FindRecordByDate(dDate)

        ' A negative index from FindRecordByDate means no base record was found for the date, and
        ' the whole value is zero.
        If nBaseRec < 0 Then
            Return 0
        End If

        Dim oPositionInfo As CPositionInfo
        For i As Integer = 0 To colPositions.Count - 1
            oPositionInfo = colPositions(i)
            ' value at trade price.
            If oPositionInfo.SymbolType = enuSymbolType.kOption Then
                PositionValue = PositionValue + oPositionInfo.Quantity * oPositionInfo.OptionLast(oDPBase, nBaseRec)
            Else
                If oDP.Symbol = colPositions(i).Symbol Then
                    ' Non-option legs use oDP.Close at the requested nRec, not at the clipped base
                    ' record.
                    PositionValue = PositionValue + oPositionInfo.Quantity * oDP.Close(nRec)
                Else
                    ' A non-option leg on any other symbol throws instead of returning a partial
                    ' value.
                    Throw New NotImplementedException("Positions not based on underlyer!")
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Values the legs as though the underlying trades at fPrice on dTargetDate. The record found
    ''' for dDate supplies only each option's interest and IV for the option model.
    ''' </summary>
    Public Shared Function PositionValue(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal dDate As Date, ByVal dTargetDate As Date, ByVal fPrice As Single) As Double
        If colPositions Is Nothing Then
            Return 0
        End If

        ' Get the value of the portfolio as of fTargetDate; For that we simply asssume that each positions is invested in the stock in proportion with the 
        ' quantity the market value of the position at dateTo

        ' Value at dTargetDate
        Dim fValue As Single
        Dim oDPBase As CNSDPBase = oDP.GetDP
        Dim nBaseRec As Integer = oDPBase.FindRecordByDate(dDate)

        If goGlobals.Mode = enuMode.kOnTheMarket OrElse goGlobals.Mode = enuMode.kOnTheMarketWithHistory Then
            If dDate > goGlobals.OT_Now Then
                ' In on-the-market modes a date beyond OT_Now uses the record for OT_Now, so the
                ' latest interest and IV are used.
                nBaseRec = oDPBase.FindRecordByDate(goGlobals.OT_Now)
            End If
        End If

        If nBaseRec < 0 Then
            Return 0
        End If

        Dim oPositionInfo As CPositionInfo
        For i As Integer = 0 To colPositions.Count - 1
            oPositionInfo = colPositions(i)
            ' value at trade price.
            If oPositionInfo.SymbolType = enuSymbolType.kOption Then
                ' fValue is handed to CalculateOptionValue after the call flag, fPrice, strike,
                ' interest, IV, target date and expiry, and the leg then adds quantity times
                ' fValue.
                CalculateOptionValue(oPositionInfo.Contract.Call, fPrice, oPositionInfo.Contract.StrikePrice, oPositionInfo.Interest(nBaseRec), oPositionInfo.IV(nBaseRec), dTargetDate, oPositionInfo.Contract.ExpirationDate, fValue)
                PositionValue = PositionValue + oPositionInfo.Quantity * fValue
            Else
                PositionValue = PositionValue + oPositionInfo.Quantity * fPrice
            End If
        Next
    End Function
    ''' <summary>
    ''' Prices every option leg through the option model at fTargetPrice on dDate. Its volatility is
    ''' implied from the leg's current quote when there is one, then scaled by fIVMultiplier
    ''' according to how far dDate lies toward dMultiplierDate. Non-option legs count quantity times
    ''' fTargetPrice.
    ''' </summary>
    Public Shared Function PositionValueWithIV(ByVal colPositions As List(Of CPositionInfo), _
                                                  ByVal nDPRec As Integer, ByVal fIVMultiplier As Single, ByVal dCurrentDate As Date, _
                                                  ByVal dDate As Date, ByVal dMultiplierDate As Date, _
                                                  ByVal fPriceUnderlier As Single, ByVal fTargetPrice As Single, _
                                                  ByVal fCommissionsPerContract As Single) As Single
        ' Value of positions given price, date ( assuming some market value for IVMult base on historical/horizon/samehorizon data.
        ' dDate can be > then no adjustments will be made on the IV
        Dim fValue As Single
        Dim fValueTmp As Single
        Dim fCommissions As Single
        Dim fIVMultRatio As Single
        Dim dExpirationDateEarliest As New Date(621356832000000000)
        Dim dIVOption As Double
        Dim dIVOptionSeed As Double
        Dim dT As Double
        Dim dDelta As Single
        Dim dGamma As Single
        Dim nIterations As Integer

        ' Commissions are worked out only when a per-contract rate is given, and are subtracted at
        ' the end.
        If fCommissionsPerContract <> 0 Then
            fCommissions = CalcOptionCommissions(colPositions, fCommissionsPerContract)
        End If

        ' Find expiration date of today's contract
        For i As Integer = 0 To colPositions.Count - 1
            If colPositions(i).SymbolType = enuSymbolType.kOption Then
                If colPositions(i).Contract.ExpirationDate > dExpirationDateEarliest _
                OrElse dExpirationDateEarliest = New Date(621356832000000000) Then
                    dExpirationDateEarliest = colPositions(i).Contract.ExpirationDate
                End If
            End If
        Next

        Dim positioninfo As CPositionInfo
        For i As Integer = 0 To colPositions.Count - 1
            positioninfo = colPositions(i)

            If positioninfo.SymbolType = enuSymbolType.kOption Then
                ' Calculate implied vol
                If positioninfo.Bid = 0 And positioninfo.Ask = 0 Then
                    ' With no bid and no ask, the stored IV for record nDPRec is used and the
                    ' solver is skipped.
                    dIVOption = positioninfo.IV(nDPRec)
                Else
                    ' A long leg's volatility comes from its bid and a short leg's from its ask. A
                    ' non-positive quote is raised to 0.001 so the solver gets a positive price.
                    fValueTmp = CSng(IIf(positioninfo.Quantity > 0, positioninfo.Bid, positioninfo.Ask))
                    If fValueTmp <= 0 Then
                        fValueTmp = 0.001
                    End If

                    ' Time to expiry is in whole days over a 360-day year, so 90 days gives 0.25.
                    dT = positioninfo.Contract.ExpirationDate.Subtract(dCurrentDate).Days / 360
                    If positioninfo.Contract.Call Then
                        dIVOptionSeed = SeedCall(fValueTmp, fPriceUnderlier, positioninfo.Contract.StrikePrice, positioninfo.Interest(nDPRec), dT)
                    Else
                        dIVOptionSeed = SeedPut(fValueTmp, fPriceUnderlier, positioninfo.Contract.StrikePrice, positioninfo.Interest(nDPRec), dT)
                    End If

                    ' A seed that is not a finite number skips the solver, leaving zero, which
                    ' falls back to the stored IV just below.
                    If Double.IsNaN(dIVOptionSeed) OrElse Double.IsInfinity(dIVOptionSeed) Then
                        dIVOption = 0
                    Else
                        dIVOption = ImpliedVolatility(dIVOptionSeed, positioninfo.Contract.Call, CDbl(fValueTmp), fPriceUnderlier, positioninfo.Contract.StrikePrice, positioninfo.Interest(nDPRec), dCurrentDate, positioninfo.Contract.ExpirationDate, dT, dDelta, dGamma, nIterations)
                    End If
                End If

                If dIVOption = 0 Then
                    dIVOption = positioninfo.IV(nDPRec)
                Else
                    ' The ratio is the share of the span to dMultiplierDate still remaining at
                    ' dDate. With current day 0, multiplier day 10 and dDate day 5 it is 0.5, and
                    ' fIVMultiplier 0.2 then scales IV by 1 + 0.5 × 0.2 = 1.1. At dDate = current
                    ' date the factor is 1, and once either date reaches the multiplier date the
                    ' ratio is zero and the full multiplier applies.
                    If dCurrentDate < dMultiplierDate And dDate < dMultiplierDate Then
                        fIVMultRatio = CSng(((dMultiplierDate - dDate).TotalSeconds) / ((dMultiplierDate - dCurrentDate).TotalSeconds))
                    Else
                        fIVMultRatio = 0
                    End If
                End If

                ' Volatility on trading day - would go to zero if trade date is passed iv mult date
                dIVOption = CSng(dIVOption * (1 + (1 - fIVMultRatio) * fIVMultiplier))

                ' The model output goes into fValueTmp, replacing the quote it held, and is
                ' weighted by signed quantity so short legs subtract.
                CalculateOptionValue(positioninfo.Contract.Call, fTargetPrice, positioninfo.Contract.StrikePrice, positioninfo.Interest(nDPRec), dIVOption, dDate, positioninfo.Contract.ExpirationDate, fValueTmp)
                fValue = fValue + positioninfo.Quantity * fValueTmp
            Else
                fValue = fValue + positioninfo.Quantity * fTargetPrice
            End If
        Next
        ' The commission is charged twice, so three 100-lot option legs at 1.5 per contract take 9
        ' off the value.
        Return fValue - fCommissions * 2
    End Function
    ''' <summary>
    ''' Compares the model value, run with zero IV multiplier and no commissions, against the value
    ''' at entry prices. A positive result means the model values the legs higher than they were
    ''' entered. dMultiplierDate is passed as Nothing, the default Date, which leaves the IV ratio
    ''' at zero, and with a zero multiplier the IV is then left unscaled.
    ''' </summary>
    Public Shared Function ErrorAtEntry(ByVal colPositions As List(Of CPositionInfo), _
                                                    ByVal nDPRec As Integer, ByVal dCurrentDate As Date, ByVal dDate As Date, _
                                                    ByVal fPriceUnderlier As Single, ByVal bHistorical As Boolean) As Single
        Dim fEstimatedValue As Single

        fEstimatedValue = PositionValueWithIV(colPositions, nDPRec, 0, dCurrentDate, dDate, Nothing, fPriceUnderlier, 0, 0)

        ErrorAtEntry = fEstimatedValue - CSng(PositionValueAtEntry(colPositions))
    End Function
    ''' <summary>
    ''' Same model value as ErrorAtEntry, minus the bid/ask value instead of the entry value, both
    ''' using nDPRec and dDate.
    ''' </summary>
    Public Shared Function ErrorCurrent(ByVal colPositions As List(Of CPositionInfo), _
                                                    ByVal nDPRec As Integer, ByVal dCurrentDate As Date, ByVal dDate As Date, _
                                                    ByVal fPriceUnderlier As Single, ByVal bHistorical As Boolean) As Single
        Dim fEstimatedValue As Single

        fEstimatedValue = PositionValueWithIV(colPositions, nDPRec, 0, dCurrentDate, dDate, Nothing, fPriceUnderlier, 0, 0)

        ErrorCurrent = fEstimatedValue - CSng(PositionValueAtBidAsk(colPositions, nDPRec, dDate, fPriceUnderlier))
    End Function
    ''' <summary>
    ''' Sums (ask - bid) × |quantity| over every leg, of any type. Bid 2.0, ask 2.2 and quantity
    ''' -300 adds 60.
    ''' </summary>
    Public Shared Function CalcOptionBidAskSpread(ByVal colPositions As List(Of CPositionInfo)) As Single
        For i As Integer = 0 To colPositions.Count - 1
            CalcOptionBidAskSpread = CalcOptionBidAskSpread + (colPositions(i).Ask - colPositions(i).Bid) * Math.Abs(colPositions(i).Quantity)
        Next
    End Function
    ''' <summary>
    ''' Counts contracts as option shares over 100, rounded by CInt to the nearest whole number with
    ''' halves going to the even one. So 150 shares count 2, 250 count 2 and 40 count 0, and
    ''' non-option legs count none.
    ''' </summary>
    Public Shared Function CalcOptionCommissions(ByVal colPositions As List(Of CPositionInfo), ByVal fCommissionPerContract As Single) As Single
        Dim nContracts As Integer
        For i As Integer = 0 To colPositions.Count - 1
            If colPositions(i).SymbolType = enuSymbolType.kOption Then
                nContracts = nContracts + CInt(Math.Abs(colPositions(i).Quantity) / 100)
            End If
        Next
        CalcOptionCommissions = fCommissionPerContract * nContracts
    End Function
    ''' <summary>
    ''' Values the legs at both ends of the price range and hands them to BinSearch at depth 0. The
    ''' search finds a price only if the value at fMin and the value at fMax straddle fTargetValue,
    ''' or if one of its zero-target or near-match fallbacks applies.
    ''' </summary>
    Public Shared Function PositionValueToPriceBinSearch(ByVal colPositions As List(Of CPositionInfo), _
                                                ByVal fTargetValue As Single, _
                                                ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, _
                                                ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
                                                ByVal nDPRec As Integer, ByVal dTickSize As Double, _
                                                ByVal dDate As Date, _
                                                ByVal fMin As Single, ByVal fMax As Single, ByVal bHistorical As Boolean, _
                                                ByVal dCurrentDate As Date, ByVal dMultiplierDate As Date, ByVal fPriceUnderlier As Single, _
                                                ByRef fPrice As Single) As Boolean
        Dim fValue1 As Single
        Dim fValue2 As Single

        ' obtain values at extremes of range.
        fValue1 = PositionValueWithIV(colPositions, nDPRec, fIVMultiplier, dCurrentDate, dDate, dMultiplierDate, fPriceUnderlier, fMin, fCommissionPerContract)
        fValue2 = PositionValueWithIV(colPositions, nDPRec, fIVMultiplier, dCurrentDate, dDate, dMultiplierDate, fPriceUnderlier, fMax, fCommissionPerContract)

        Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fMin, fValue1, fMax, fValue2, 0, bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)
    End Function
    ''' <summary>
    ''' Recursively halves the price interval, keeping the half whose end values straddle the
    ''' target, and sets fPrice to the midpoint once it accepts a match. Each level calls
    ''' PositionValueWithIV once, at the midpoint.
    ''' </summary>
    Private Shared Function BinSearch(ByVal colPositions As List(Of CPositionInfo), _
                                            ByVal fTargetValue As Single, _
                                            ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, _
                                            ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
                                            ByVal nDPRec As Integer, ByVal dTickSize As Double, ByVal dDate As Date, _
                                            ByVal fPrice1 As Single, ByVal fValue1 As Single, _
                                            ByVal fPrice2 As Single, ByVal fValue2 As Single, _
                                            ByVal nDepth As Integer, _
                                            ByVal bHistorical As Boolean, _
                                            ByVal dCurrentDate As Date, ByVal dMultiplierDate As Date, ByVal fPriceUnderlier As Single, _
                                            ByRef fPrice As Single) As Boolean
        Dim fPriceMid As Single        ' Price.
        Dim fValueMid As Single
        Dim bFound As Boolean

        ' Midpoint between prices
        fPriceMid = (fPrice2 + fPrice1) * 0.5!

        ' Obtain value at midpoint
        fValueMid = PositionValueWithIV(colPositions, nDPRec, fIVMultiplier, dCurrentDate, dDate, dMultiplierDate, fPriceUnderlier, fPriceMid, fCommissionPerContract)

        ' If difference is 1 cent, consider it a match..
        If Math.Abs(fTargetValue - fValueMid) >= 0.01 Then
            ' once the price range is narrower than a tick the values match. If not..
            If Not (Math.Abs(fPrice1 - fPrice2) < dTickSize) OrElse nDepth <= 0 Then
                ' Away from the target, a match is still accepted at depth 0 or on a wide interval
                ' when the target is zero and the midpoint value is within half a tick of zero.
                bFound = (fTargetValue = 0 AndAlso Math.Abs(fValueMid) < dTickSize * 0.5)
            Else
                ' Below depth 0, an interval narrower than one tick counts as converged even if
                ' the value misses by a cent or more.
                bFound = True
            End If
        Else
            ' A midpoint value within 0.01 of the target is accepted outright. With target 1000
            ' and a midpoint value of 999.995, the midpoint price is returned.
            bFound = True
        End If

        If bFound Then
            fPrice = fPriceMid
            Return True
        Else
            ' Recursion is limited to depth 25. With a range from 90 to 110, that narrows the
            ' interval to about 20 / 2^25 before the search gives up.
            If nDepth > 25 Then
                Return False
            ElseIf (fTargetValue > fValue1) <> (fTargetValue > fValueMid) Then
                ' if the target value lies between the lower extreme and the center, then search at the lower half.
                Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, _
                nDPRec, dTickSize, dDate, fPrice1, fValue1, fPriceMid, fValueMid, nDepth + 1, _
                bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)
            ElseIf (fTargetValue > fValueMid) <> (fTargetValue > fValue2) Then
                ' if the target value lies between the center and the upper extreme then search at the upper half
                Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, _
                nDPRec, dTickSize, dDate, fPriceMid, fValueMid, fPrice2, fValue2, nDepth + 1, _
                bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)
            ElseIf fTargetValue = 0 AndAlso fValue1 < fValue2 Then
                ' if the target value is zero and the value rises with the price then search at the lower half
                Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, _
                nDPRec, dTickSize, dDate, fPrice1, fValue1, fPriceMid, fValueMid, nDepth + 1, _
                bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)
            ElseIf fTargetValue = 0 AndAlso fValue2 < fValue1 Then
                ' if the target value is zero and the value falls with the price then search at the upper half
                Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, _
                nDPRec, dTickSize, dDate, fPriceMid, fValueMid, fPrice2, fValue2, nDepth + 1, _
                bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)
            ElseIf Math.Abs(fValueMid - fTargetValue) < 0.001 * Math.Abs(fValue1 - fTargetValue) Then
                ' if the value at the center is much closer to the target than the lower extreme search at lower half
                Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, _
                nDPRec, dTickSize, dDate, fPrice1, fValue1, fPriceMid, fValueMid, nDepth + 1, _
                bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)
            ElseIf Math.Abs(fValueMid - fTargetValue) < 0.001 * Math.Abs(fValue2 - fTargetValue) Then
                ' if the value at the center is much closer to the target than the upper extreme search at upper half
                Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, _
                nDPRec, dTickSize, dDate, fPriceMid, fValueMid, fPrice2, fValue2, nDepth + 1, _
                bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)
            Else
                ' No bracket and no fallback applies, for example when both ends lie above a
                ' nonzero target, so no price is returned.
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Averages transaction prices as a plain mean, not weighted by quantity. Prices 10 and 12 give
    ''' 11 whatever the sizes.
    ''' </summary>
    Public Shared Function AvgEntryPrice(ByVal oPosition As IPosition) As Double
        ' With no transaction list or fewer than two transactions, the position's own entry price
        ' is returned unchanged.
        If oPosition.Transactions Is Nothing OrElse oPosition.NumTransactions < 2 Then
            Return oPosition.EntryPrice
        End If

        Dim oTransaction As IPosition.TypePositionTransaction
        For Each oTransaction In oPosition.Transactions
            AvgEntryPrice = AvgEntryPrice + oTransaction.dPrice
        Next
        ' The sum is divided by NumTransactions, so the result is a true mean only when that count
        ' matches the number of items enumerated.
        AvgEntryPrice = AvgEntryPrice / oPosition.NumTransactions
    End Function
End Class
