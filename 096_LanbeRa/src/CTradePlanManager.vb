' Builds and submits one combined multi-leg broker order for a trade plan step, with helpers that
' resolve a leg's option contract, wait for a fill, cancel leftover orders from earlier steps and
' restore adjusted offsets. ProcessOrderMultiLeg handles each plan order as a leg in turn. It
' resolves the leg's contract through GetContractFromOrder, prices the leg and picks its buy or
' sell direction against the open position, then adds signed quantity-times-price amounts to
' running cost totals. It then reduces the leg quantities by their common divisor, derives a limit
' price from those totals and places everything in one broker call. The outcome is written back to
' every leg. All methods rely on the broker client field, and ProcessOrderMultiLeg returns False
' at once when that field is Nothing.
Imports System.Windows.Forms
Imports CallaRo
Imports PelviLix
Imports QuariRex
Imports NSIndicators
Imports C1.Win.C1TrueDBGrid
Imports BelleTec


Partial Public Class CTradePlanManager
    Implements ITradePlanManager
    Implements IOrderEventsNotify
    Implements IPositionEventsNotify
    Implements IOTDataNotify
    Implements IOTDataNotifyTicks
    Implements INSAnalyzeNotify

    ''' <summary>
    ''' Passed to COrderUtils.GetOptionPrice when a leg's option comes from a real chain.
    ''' </summary>
    Private moDataManager As CallaRo.IDataManager
    ''' <summary>
    ''' Broker client through which positions, open orders, cancellations and order placement are
    ''' reached.
    ''' </summary>
    Private moClient As IBrokerClient
    ''' <summary>
    ''' Receives the order-submission error report built when a leg is not submitted.
    ''' </summary>
    Private moOTUtility As CallaRo.IOTUtility

    ''' <summary>
    ''' Returns True without placing anything when any leg is already filled, submitted or partially
    ''' filled, or is still open at the broker. Returns False when contract lookup or a pre-order
    ''' cancel fails. Otherwise returns the broker's submit result. When oDP is Nothing or has no
    ''' records, or nStepStartRec is outside the series, the result is the default False and no
    ''' order is sent.
    ''' </summary>
    Private Function ProcessOrderMultiLeg(ByVal sAccountName As String,
                                          ByVal fInitialQuantity As Single,
                                          ByVal nStepStartRec As Integer,
                                          ByVal nCurrentRec As Integer,
                                          ByVal bLossType As Boolean,
                                          ByVal nNextStep As Integer,
                                          ByVal oTradePlan As ITradePlan,
                                          ByVal oOrdersToSubmit As List(Of ITradePlanOrder),
                                          ByVal oCondition As ITradeCondition,
                                          ByVal oDP As CNSDPBase,
                                          ByVal bFromUI As Boolean) As Boolean

        Dim bSubmitted As Boolean
        Dim fOrderQty As Single

        Dim sSymbol As String
        Dim eSymbolType As enuSymbolType
        Dim osPosition As IPosition
        Dim oOption As IOption
        Dim oTPOrder As ITradePlanOrder
        Dim osToken As String
        Dim sOrderToken As String

        Dim nLegIndex As Integer
        ' Signed running totals across legs: buy legs add |quantity × price| and sell legs
        ' subtract it, so a positive total is a net debit and a negative total is a net credit.
        Dim dTotalLastCost As Double, dTotalOpenCost As Double
        Dim fTotalOrderQty As Single

        Dim dFairValue As Double
        Dim dATR As Double, dBaseCost As Double
        Dim fLimitLevel As Single


        ' Entry cost takes the ask for buy legs and the bid for sell legs, and exit cost takes the
        ' opposite side. The Spread direction later measures the gap between the two.
        Dim dTotalEntryCost As Double, dTotalExitCost As Double, dTotalFairValue As Double
        Dim dLastEntryPrice As Double, dLastPrice As Double, dLegStepOpenPrice As Double
        Dim dLegEntryPrice As Double, dLegExitPrice As Double
        Dim adLegPrices() As Double
        Dim oOptionContract As IOptionContract

        Dim oOrderParams As New CTypePlaceOrderDetails

        Dim sUIMsg As String
        Dim oPosMgr As IPositionManager
        ' Per-leg quantity and action arrays, indexed by nLegIndex in the same order as
        ' oOrdersToSubmit, and sent to the broker as the leg ratios.
        Dim afAdjustedOrderQty() As Single
        Dim eAdjustedAction As IOrder.enuOrderAction

        Dim aeOrderAction() As IOrder.enuOrderAction

        Dim nMinQty As Integer
        ' Largest whole number that divides every leg quantity. It becomes the order quantity, and
        ' the leg quantities are divided by it.
        Dim nGCD As Integer
        Dim bAllDivisible As Boolean
        Dim sOrderSummary As String
        Dim bLockChecked As Boolean

        Dim asMultiLegSymbols() As String
        Dim aeMultiLegSymbolTypes() As CallaRo.enuSymbolType
        Dim aoMultiLegOptionContracts() As IOption
        Dim aoPositionInfo As List(Of CPositionInfo)
        Dim oDP1 As CNSDPBase
        Dim nDP1Rec As Integer
        Dim dtDate As DateTime
        Dim fClose As Single, fATR As Single 'Underlier close and ATR


        If moClient Is Nothing Then
            ProcessOrderMultiLeg = False
            Exit Function
        End If

        'First make sure that no order is open or still needs to be opened for this step
        If oDP IsNot Nothing Then
            ' An empty series does nothing, and the function falls through with its default False.
            If oDP.NumRec <= 0 Then
            Else
                ' Any leg that is already filled, submitted or partially filled means this step
                ' was handled, so True is returned to avoid placing a duplicate order.
                For Each oTPOrder In oOrdersToSubmit
                    If oTPOrder.OrderFilled Then
                        ProcessOrderMultiLeg = True
                        Exit Function
                    End If

                    If oTPOrder.OrderSubmitted Then
                        ProcessOrderMultiLeg = True
                        Exit Function
                    End If
                    If oTPOrder.OrderEvent = IOrder.enuOrderEvent.OrderPartialFill Then
                        ProcessOrderMultiLeg = True
                        Exit Function
                    End If
                Next
                ' Uses Exit Function without assigning a result, so an out-of-range step start
                ' returns False.
                If nStepStartRec < 0 Or nStepStartRec > (oDP.NumRec - 1) Then
                    Exit Function
                End If

                ' One slot per leg; every array here is filled at nLegIndex while the loop below
                ' walks the orders.
                ReDim asMultiLegSymbols(0 To oOrdersToSubmit.Count - 1)
                ReDim aeMultiLegSymbolTypes(0 To oOrdersToSubmit.Count - 1)
                ReDim aoMultiLegOptionContracts(0 To oOrdersToSubmit.Count - 1)

                ReDim adLegPrices(0 To oOrdersToSubmit.Count - 1)
                ReDim afAdjustedOrderQty(0 To oOrdersToSubmit.Count - 1)
                ReDim aeOrderAction(0 To oOrdersToSubmit.Count - 1)

                ' The lock flag is set only when the level unit is neither Dollar nor Expression
                ' and the direction is LockLoss or LockProfit. It turns on fair-value accumulation
                ' for the LockLoss/LockProfit base cost.
                If oCondition.MultiLegOrderLevelUnit <> IOrder.enuOffsetUnit.Dollar AndAlso
        oCondition.MultiLegOrderLevelUnit <> IOrder.enuOffsetUnit.Expression Then
                    bLockChecked = (oCondition.MultiLegOffsetDirection = IOrder.enuOffsetDirection.LockLoss) OrElse
            (oCondition.MultiLegOffsetDirection = IOrder.enuOffsetDirection.LockProfit)
                End If

                For Each oTPOrder In oOrdersToSubmit
                    ' Per-leg prices are reset so a leg whose contract has no quote does not
                    ' inherit the previous leg's values.
                    dLastEntryPrice = 0
                    dLastPrice = 0
                    oOption = Nothing
                    osPosition = Nothing
                    dLegStepOpenPrice = 0
                    dLegEntryPrice = 0
                    dLegExitPrice = 0

                    If oTPOrder.OrderClass = IOrder.enuOrderClass.OptionBased OrElse
            oTPOrder.OrderClass = IOrder.enuOrderClass.OptionSpreadBased Then
                        oOption = Nothing

                        ' A leg whose contract cannot be resolved aborts the whole combined order
                        ' with False.
                        If GetContractFromOrder(oTPOrder, oTradePlan, oDP, nCurrentRec, oOption) = False Then
                            ProcessOrderMultiLeg = False
                            Exit Function
                        End If


                        If oOption IsNot Nothing Then
                            oOptionContract = oDP.OptionData.GetOptionContract(oOption.Symbol)
                            If oOptionContract IsNot Nothing Then
                                ' For option legs the bid is held as the entry price and the ask
                                ' as the exit price. The cost totals below pick between them
                                ' according to the leg's action.
                                dLegEntryPrice = oOptionContract.Bid
                                dLegExitPrice = oOptionContract.Ask
                                ' Real-chain contracts get open and last prices from the quoted
                                ' chain; the values come back by reference. Other contracts use
                                ' the historical open and close at the current record.
                                If oOption.IsFromRealChain Then
                                    COrderUtils.GetOptionPrice(oTPOrder.OrderAction = IOrder.enuOrderAction.Buy OrElse oTPOrder.OrderAction = IOrder.enuOrderAction.BuyToCover,
                                                               oOption.Symbol,
                                                               oDP.Country,
                                                               oDP.Exchange,
                                                               IOTOption.enuSymbolType.OptionContract,
                                                               oOptionContract,
                                                               dLegStepOpenPrice,
                                                               0,
                                                               0,
                                                               dLastPrice,
                                                               moDataManager)
                                Else
                                    If oDP.NumRec > 0 Then
                                        dLastPrice = oOptionContract.HistClose(oDP, nCurrentRec)
                                        dLegStepOpenPrice = oOptionContract.HistOpen(oDP, nCurrentRec)
                                    End If
                                End If

                                ' The prior bar's close serves as the last entry price; on the
                                ' first record it stays 0 and is raised to the tick size below.
                                If nCurrentRec > 0 Then
                                    dLastEntryPrice = oOptionContract.HistClose(oDP, nCurrentRec - 1)
                                End If
                            End If
                        End If
                    Else
                        ' Non-option legs are priced from the series close, so entry, exit and
                        ' last prices are all the same value.
                        If oDP.NumRec > 0 Then
                            dLastPrice = oDP.Close(nCurrentRec)
                            dLegEntryPrice = dLastPrice
                            dLegExitPrice = dLastPrice
                            dLegStepOpenPrice = oDP.Open(nCurrentRec)
                            If nCurrentRec > 0 Then dLastEntryPrice = oDP.Close(nCurrentRec - 1)
                        End If
                    End If

                    ' Floors both prices at one tick so a missing quote never gives a zero price;
                    ' with a tick of 0.01, a price of 0 becomes 0.01.
                    If dLastPrice < oDP.TickSize Then dLastPrice = oDP.TickSize
                    If dLastEntryPrice < oDP.TickSize Then dLastEntryPrice = oDP.TickSize
                    ' The floored last price per leg is sent to the broker as the leg's last
                    ' price.
                    adLegPrices(nLegIndex) = dLastPrice

                    ' Chooses the leg symbol and the position manager. Stock legs use the main
                    ' series, pair legs use the matching pair series, and option legs use the
                    ' contract symbol with the underlying's position manager.
                    Select Case oTPOrder.OrderClass
                        Case IOrder.enuOrderClass.StockBased
                            sSymbol = oDP.Symbol
                            eSymbolType = oDP.SymbolType
                            oPosMgr = moClient.OpenPositionCollection.Position(sAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                        Case IOrder.enuOrderClass.PairPrimary
                            sSymbol = oDP.PairDP1.Symbol
                            eSymbolType = oDP.PairDP1.SymbolType
                            oPosMgr = moClient.OpenPositionCollection.Position(sAccountName, oDP.PairDP1.Symbol, oDP.PairDP1.Country, oDP.PairDP1.Exchange, oDP.PairDP1.SymbolType)
                        Case IOrder.enuOrderClass.PairSecondary
                            sSymbol = oDP.PairDP2.Symbol
                            eSymbolType = oDP.PairDP2.SymbolType
                            oPosMgr = moClient.OpenPositionCollection.Position(sAccountName, oDP.PairDP2.Symbol, oDP.PairDP2.Country, oDP.PairDP2.Exchange, oDP.PairDP2.SymbolType)
                        Case Else
                            ' Relies on oOption having been set by the option branch above, since
                            ' only option classes fall through to here.
                            sSymbol = oOption.Symbol
                            eSymbolType = IOTOption.enuSymbolType.OptionContract
                            oPosMgr = moClient.OpenPositionCollection.Position(sAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
                    End Select

                    'Save the series symbols and open option (if applicable)
                    asMultiLegSymbols(nLegIndex) = sSymbol
                    aeMultiLegSymbolTypes(nLegIndex) = eSymbolType
                    aoMultiLegOptionContracts(nLegIndex) = oOption
                    ' The leg's existing position for its own symbol and type; it stays Nothing
                    ' when there is no position manager.
                    If oPosMgr IsNot Nothing Then
                        osPosition = oPosMgr.Position(sSymbol, eSymbolType)
                    End If

                    ' Option legs send the underlying symbol as the order symbol, while the
                    ' contracts travel separately in aoMultiLegOptionContracts.
                    If oTPOrder.OrderClass = IOrder.enuOrderClass.OptionBased OrElse
                        oTPOrder.OrderClass = IOrder.enuOrderClass.OptionSpreadBased Then
                        oOrderParams.sSymbol = oDP.Symbol
                    Else
                        oOrderParams.sSymbol = sSymbol
                    End If

                    'Flip the action if it is an Add-to Order
                    'and the original Initial Order action is short
                    eAdjustedAction = oTPOrder.OrderAction

                    ' A submitted leg whose order is still open at the broker counts as already
                    ' handled.
                    If oTPOrder.OrderSubmitted AndAlso moClient.OpenOrderCollection.ContainsOrder(oTPOrder.OrderNumber) Then
                        ProcessOrderMultiLeg = True
                        Exit Function
                    End If


                    ' Percent of the initial quantity, divided by the contract unit for options
                    ' and truncated. For example, 50% of 1000 with unit 100 gives 5 contracts, and
                    ' 25% of 150 shares gives 37.5, which truncates to 37.
                    If oOption IsNot Nothing Then
                        fOrderQty = Fix(oTPOrder.QuantityPercent / 100 * fInitialQuantity / oTPOrder.OptionContract.Unit)
                    Else
                        fOrderQty = Fix((fInitialQuantity * (oTPOrder.QuantityPercent) / 100))
                    End If


                    ' Direction follows the current position: Buy against a short position becomes
                    ' BuyToCover, and Sell with no position or a flat or short one becomes
                    ' SellShort.
                    If (eAdjustedAction = IOrder.enuOrderAction.Buy) Then

                        If osPosition IsNot Nothing AndAlso osPosition.AggregateQuantity < 0 Then
                            eAdjustedAction = IOrder.enuOrderAction.BuyToCover
                        End If
                    ElseIf eAdjustedAction = IOrder.enuOrderAction.Sell Then
                        If osPosition Is Nothing OrElse osPosition.AggregateQuantity <= 0 Then
                            eAdjustedAction = IOrder.enuOrderAction.SellShort
                        End If
                    End If

                    'Adjust the order quantity of the Add-to order to survival Quantity
                    If nNextStep = 0 AndAlso osPosition IsNot Nothing Then
                        If fOrderQty <> Math.Abs(osPosition.AggregateQuantity) Then
                            fOrderQty = Math.Abs(osPosition.AggregateQuantity)
                        End If
                    End If

                    'Get the smallest order quantity. If multi-leg, this small order quantity should be an integer multiple.
                    If nMinQty = 0 Then
                        nMinQty = CInt(fOrderQty)
                    Else
                        nMinQty = CInt(Math.Min(nMinQty, fOrderQty))
                    End If
                    afAdjustedOrderQty(nLegIndex) = fOrderQty
                    aeOrderAction(nLegIndex) = eAdjustedAction

                    ' Market orders first cancel any open orders on the leg symbol; if that cancel
                    ' fails, the combined order is abandoned with False.
                    If COrderUtils.IsMarketOrder(oCondition.MultiLegOrderType) Then
                        If moClient.CancelOrders(sAccountName, sSymbol, oDP.Country, oDP.Exchange, eSymbolType, "") = False Then
                            ProcessOrderMultiLeg = False
                            Exit Function
                        End If
                    End If

                    ' Buys add to the totals and sells subtract. For example, buying 2 at 3.00 and
                    ' selling 2 at 1.50 leaves a last-price total of 6.00 − 3.00 = 3.00.
                    If eAdjustedAction = IOrder.enuOrderAction.Buy _
                        OrElse eAdjustedAction = IOrder.enuOrderAction.BuyToCover Then
                        oOrderParams.dLastPrice += Math.Abs(fOrderQty * dLastPrice)

                        dTotalLastCost += Math.Abs(fOrderQty * dLastPrice)
                        dTotalOpenCost += Math.Abs(fOrderQty * dLegStepOpenPrice)
                        dTotalEntryCost += Math.Abs(fOrderQty * dLegExitPrice)
                        dTotalExitCost += Math.Abs(fOrderQty * dLegEntryPrice)

                        ' Fair value is read for oOptionContract, the contract most recently
                        ' looked up in this loop.
                        If bLockChecked Then
                            dFairValue = oDP.OptionData.GetFairValue(oOptionContract, True)
                            dTotalFairValue += Math.Abs(fOrderQty * dFairValue)
                        End If

                        CLogUtils.LogIt($"{sSymbol}: Action: {COrderUtils.OrderActionToString(eAdjustedAction)}, Quantity: {fOrderQty}, Ask (entry) price: {dLegExitPrice}, Bid Price: {dLegEntryPrice}, Last Price: {dLastPrice}, Open Price: {dLegStepOpenPrice}, Fair Value: {dFairValue})", CLogUtils.enuLogFrequency.Always)
                    Else
                        oOrderParams.dLastPrice -= Math.Abs(fOrderQty * dLastPrice)

                        dTotalLastCost -= Math.Abs(fOrderQty * dLastPrice)
                        dTotalOpenCost -= Math.Abs(fOrderQty * dLegStepOpenPrice)
                        dTotalEntryCost -= Math.Abs(fOrderQty * dLegEntryPrice)
                        dTotalExitCost -= Math.Abs(fOrderQty * dLegExitPrice)

                        If bLockChecked Then
                            dFairValue = oDP.OptionData.GetFairValue(oOptionContract, False)
                            dTotalFairValue -= Math.Abs(fOrderQty * dFairValue)
                        End If
                        CLogUtils.LogIt($"{sSymbol}: Action: {COrderUtils.OrderActionToString(eAdjustedAction)}, Quantity: {fOrderQty}, Ask price: {dLegExitPrice}, Bid (entry) Price: {dLegEntryPrice}, Last Price: {dLastPrice}, Open Price: {dLegStepOpenPrice}, Fair Value: {dFairValue})", CLogUtils.enuLogFrequency.Always)
                    End If

                    ' The leg index advances only here, so at the end it equals the number of legs
                    ' processed.
                    fTotalOrderQty += Math.Abs(fOrderQty)
                    nLegIndex += 1
                Next

                oOrderParams.sAccountName = sAccountName
                oOrderParams.bMultiLeg = oCondition.MultiLegOrder

                'Compute the common multiplier for the multi-leg orders

                For i As Integer = 1 To nMinQty
                    ' Trial division from 1 to the smallest quantity keeps the largest divisor
                    ' shared by all legs. With legs of 4 and 6, nMinQty is 4: 1 and 2 divide both,
                    ' while 3 and 4 do not, so nGCD is 2. When nMinQty is 0 the loop does not run
                    ' and nGCD stays 0.
                    bAllDivisible = True
                    For ii As Integer = 0 To afAdjustedOrderQty.Length - 1
                        bAllDivisible = bAllDivisible AndAlso (System.Math.IEEERemainder(afAdjustedOrderQty(ii), i) = 0)
                    Next
                    If bAllDivisible Then nGCD = i
                Next

                ' Divides each leg by the common divisor, so 4 and 6 become the ratio 2:3, and
                ' builds an action/quantity/symbol summary per leg joined by " | ".
                For ii As Integer = 0 To afAdjustedOrderQty.Length - 1
                    If nGCD > 1 Then
                        afAdjustedOrderQty(ii) = CInt(afAdjustedOrderQty(ii) / nGCD)
                    End If
                    If ii > 0 Then sOrderSummary = sOrderSummary & " | "
                    sOrderSummary = sOrderSummary & COrderUtils.OrderActionToString(aeOrderAction(ii)) & " " & afAdjustedOrderQty(ii).ToString & " "
                    sOrderSummary = sOrderSummary & If(aoMultiLegOptionContracts(ii) Is Nothing, oOrderParams.sSymbol, aoMultiLegOptionContracts(ii).Symbol)
                Next

                ' Scales the totals to one unit of the ratio; a net 600 with a divisor of 2
                ' becomes 300 per combination.
                If nGCD > 1 Then
                    oOrderParams.dLastPrice /= nGCD
                    dTotalLastCost /= nGCD
                    dTotalOpenCost /= nGCD
                    dTotalEntryCost /= nGCD
                    dTotalExitCost /= nGCD
                    If bLockChecked Then dTotalFairValue /= nGCD
                End If

                CLogUtils.LogIt(
                    $"{sOrderSummary}: Quantity Multiplier: {nGCD}, Entry cost: {dTotalEntryCost}, Exit cost: {dTotalExitCost}, Last Price: {oOrderParams.dLastPrice}, Open Price: {dTotalOpenCost}, Total Fair Value: {dTotalFairValue})", CLogUtils.enuLogFrequency.Always)

                ' The order quantity is the multiplier, and the per-leg quantities above are the
                ' ratio applied to it.
                oOrderParams.fQuantity = nGCD

                oOrderParams.asMultiLegSymbols = asMultiLegSymbols
                oOrderParams.anMutliLegSymbolTypes = aeMultiLegSymbolTypes
                oOrderParams.adMultiLegLastPrices = adLegPrices
                oOrderParams.nNumLegs = nLegIndex
                oOrderParams.afMultiLegQuantities = afAdjustedOrderQty
                oOrderParams.aoMultiLegOptionContracts = aoMultiLegOptionContracts

                ' Calculated periods report their base periodicity and compression rather than the
                ' derived ones.
                If oDP.Period.Calculated = True Then
                    oOrderParams.nPeriodicity = oDP.Period.BasePeriodicity
                    oOrderParams.nCompression = oDP.Period.BaseCompression
                Else
                    oOrderParams.nPeriodicity = oDP.Period.Periodicity
                    oOrderParams.nCompression = oDP.Period.Compression
                End If

                oOrderParams.anMultiLegOrderActions = aeOrderAction

                oOrderParams.nOrderType = oCondition.MultiLegOrderType
                ' The offset unit and direction are recorded on oTPOrder, which after the loop
                ' refers to the last leg in the list.
                If COrderUtils.IsLimitOrder(oOrderParams.nOrderType) = True Then
                    oTPOrder.LimitOffsetUnit = oCondition.MultiLegOrderLevelUnit
                    oTPOrder.LimitOffsetDirection = oCondition.MultiLegOffsetDirection

                    'Get the correct cost depending on the offset direction...
                    Select Case oCondition.MultiLegOffsetDirection
                        Case IOrder.enuOffsetDirection.Spread
                            dBaseCost = Math.Abs(dTotalExitCost - dTotalEntryCost)
                        Case IOrder.enuOffsetDirection.PreviousAsk,
                    IOrder.enuOffsetDirection.PreviousBid
                            dBaseCost = oOrderParams.dLastPrice
                        Case IOrder.enuOffsetDirection.Bid,
                    IOrder.enuOffsetDirection.Offer
                            dBaseCost = dTotalLastCost
                        Case IOrder.enuOffsetDirection.Ask,
                    IOrder.enuOffsetDirection.PercentPrior
                            dBaseCost = dTotalOpenCost
                        Case IOrder.enuOffsetDirection.LockLoss,
                    IOrder.enuOffsetDirection.LockProfit
                            dBaseCost = dTotalFairValue
                    End Select

                    'Get the level and convert to the correct value depending on the offset unit
                    If oCondition.MultiLegOrderLevelUnit = IOrder.enuOffsetUnit.Dollar Then
                        oOrderParams.dLimitPrice = oCondition.MultiLegOrderLevel
                    ElseIf oCondition.MultiLegOrderLevelUnit = IOrder.enuOffsetUnit.Expression Then
                        aoPositionInfo = GetPositionInfo(oTradePlan, oDP)
                        If aoPositionInfo IsNot Nothing Then
                            ' A daily series with compression 1 is used directly; any other period
                            ' looks up the daily series record for the current date. If no such
                            ' record exists, the limit price is left unchanged.
                            If oDP.Periodicity = enuPeriodicity.Daily AndAlso oDP.Compression = 1 Then
                                oDP1 = oDP
                                nDP1Rec = nCurrentRec
                                dtDate = oDP.Date(nCurrentRec)
                                fClose = oDP.Close(nDP1Rec)
                                fATR = oDP.ATR(nDP1Rec)
                            Else
                                nDP1Rec = -1
                                oDP1 = CType(oDP.GetDP(enuDPConfirmation.None, enuPeriodicity.Daily, 1), COTDPBase)
                                If oDP1 IsNot Nothing Then
                                    nDP1Rec = oDP1.FindRecordByDate(oDP.Date(nCurrentRec))
                                    If nDP1Rec >= 0 Then
                                        dtDate = oDP1.Date(nDP1Rec)
                                        fClose = oDP1.Close(nDP1Rec)
                                        fATR = oDP1.ATR(nDP1Rec)
                                    End If
                                End If
                            End If
                            If nDP1Rec >= 0 Then
                                fLimitLevel = CSng(fClose + oCondition.MultiLegOrderLevel * fATR)
                                oOrderParams.dLimitPrice = CTradeStats.PositionValue(aoPositionInfo, oDP, dtDate, dtDate, fLimitLevel) / 100
                                If nGCD > 1 Then oOrderParams.dLimitPrice /= nGCD
                                oOrderParams.dLimitPrice = Math.Round(oOrderParams.dLimitPrice, 2)
                                CLogUtils.LogIt(
                                    $"{sOrderSummary}: Underlier Price: {fClose}, Underlier ATR: {fATR}, Limit Level: {oCondition.MultiLegOrderLevel}, Position Value at Underlier Level: {oOrderParams.dLimitPrice})", CLogUtils.enuLogFrequency.Always)
                            End If
                        End If
                    Else
                        ' FixedCashAmount takes the level as a cash offset, and ATR takes the
                        ' level as a percent of the base cost. For example, a level of 10 with a
                        ' base of 300 gives an offset of 30.
                        If oCondition.MultiLegOrderLevelUnit = IOrder.enuOffsetUnit.FixedCashAmount Then
                            dATR = oCondition.MultiLegOrderLevel
                        ElseIf oCondition.MultiLegOrderLevelUnit = IOrder.enuOffsetUnit.ATR Then
                            dATR = oCondition.MultiLegOrderLevel / 100 * dBaseCost
                        End If


                        ' Spread adds the offset to the entry total, while other directions
                        ' subtract or add |offset| from the base cost. With a base of 300 and an
                        ' offset of 30, LockProfit gives 270 and LockLoss gives 330.
                        Select Case oCondition.MultiLegOffsetDirection
                            Case IOrder.enuOffsetDirection.Spread
                                oOrderParams.dLimitPrice = dTotalEntryCost + dATR
                            Case IOrder.enuOffsetDirection.PreviousBid,
                    IOrder.enuOffsetDirection.Offer,
                    IOrder.enuOffsetDirection.Ask,
                    IOrder.enuOffsetDirection.LockProfit
                                oOrderParams.dLimitPrice = dBaseCost - Math.Abs(dATR)
                            Case IOrder.enuOffsetDirection.PreviousAsk,
                    IOrder.enuOffsetDirection.Bid,
                    IOrder.enuOffsetDirection.PercentPrior,
                    IOrder.enuOffsetDirection.LockLoss
                                oOrderParams.dLimitPrice = dBaseCost + Math.Abs(dATR)
                            Case Else
                                oOrderParams.dLimitPrice = dBaseCost
                        End Select
                    End If

                    ' Every limit price is rounded to two decimals before submission.
                    oOrderParams.dLimitPrice = Math.Round(oOrderParams.dLimitPrice, 2)
                End If

                oOrderParams.nOrderTIF = oCondition.MultiLegOrderTIF
                oOrderParams.sOrderRoute = "Default"

                ' Progress text is shown while the order is placed and cleared right after.
                goProcess.ProcessMajor = TL("Placing '%1' multi-leg order for '%2'.", COrderUtils.OrderTypeToString(oCondition.MultiLegOrderType), sOrderSummary)

                Dim bElite As Boolean
                ' The Elite check uses the last leg's symbol type. On rejection, osToken receives
                ' the text that is stored on each leg.
                bElite = goBrokerManager.EliteSupportsOrder(moClient.DefaultAccount.AccountName, oOrderParams.nOrderType, sOrderSummary, eSymbolType, osToken)

                If bElite = True Then
                    ' A single PlaceOrder call sends all legs; the broker token comes back by
                    ' reference.
                    bSubmitted = moClient.PlaceOrder(oOrderParams, sOrderToken, oOrdersToSubmit)
                End If

                goProcess.ProcessMajor = ""

                ' The one submit result is copied to every leg, so all legs succeed or fail
                ' together.
                For Each oTPOrder In oOrdersToSubmit
                    If bElite = True Then
                        oTPOrder.OrderSubmitted = bSubmitted
                        ' The broker token is stored only for accounts that are not paper based.
                        If moClient.PaperBased = False Then
                            CType(oTPOrder, CTradePlanOrder).msOrderToken = sOrderToken
                        End If
                    Else
                        oTPOrder.OrderSubmitted = False
                        oTPOrder.OrderEvent = IOrder.enuOrderEvent.EliteOrderReject
                        CType(oTPOrder, CTradePlanOrder).msOrderToken = osToken
                    End If

                    ' Error flag is the inverse of the submitted flag, which
                    ' WaitForOrderToComplete checks.
                    oTPOrder.OrderError = Not oTPOrder.OrderSubmitted
                    If oTPOrder.OrderError Then
                        ' A stand-alone order built from the underlying and the shared parameters
                        ' carries the details to the error report.
                        Dim oBrokerOrder As IOrder = New COrder
                        oBrokerOrder.Symbol = oDP.Symbol
                        oBrokerOrder.Country = oDP.Country
                        oBrokerOrder.Exchange = oDP.Exchange
                        oBrokerOrder.SymbolType = oDP.SymbolType
                        oBrokerOrder.OptionContract = oOrderParams.OptionContract
                        oBrokerOrder.Periodicity = oOrderParams.nPeriodicity
                        oBrokerOrder.Compression = oOrderParams.nCompression
                        oBrokerOrder.OrderAction = oOrderParams.nOrderAction
                        oBrokerOrder.OrderType = oOrderParams.nOrderType
                        oBrokerOrder.TimeInForce = oOrderParams.nOrderTIF
                        oBrokerOrder.Route = oOrderParams.sOrderRoute
                        oBrokerOrder.StopPrice = oOrderParams.dStopPrice
                        oBrokerOrder.LimitPrice = oOrderParams.dLimitPrice
                        oBrokerOrder.TrailOffset = oOrderParams.dTrailOffset
                        ' The leg's order token is shown as the failure reason, which for Elite
                        ' rejections is the text from osToken.
                        sUIMsg = TL("Processing multi-leg order for '%1' failed for reason: '%2'.", sOrderSummary, oTPOrder.OrderToken)
                        moOTUtility.OrderSubmissionError(oBrokerOrder, sUIMsg)
                        If bFromUI Then MessageBox.Show(sUIMsg,
                            TL("Order Submission Error"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

                    End If

                Next
                ' Success and failure are logged with type, TIF and token.
                If bSubmitted Then
                    CLogUtils.LogIt(
                        $"{sOrderSummary}, {oDP.Exchange}: Trade Plan multi-leg order submitted (Type: {COrderUtils.OrderTypeToString(oCondition.MultiLegOrderType)}, TIF: {COrderUtils.OrderTIFToString(oCondition.MultiLegOrderTIF)}, Token: {sOrderToken})", CLogUtils.enuLogFrequency.Always)
                Else
                    CLogUtils.LogIt(
                        $"{sOrderSummary}, {oDP.Exchange}: Trade Plan multi-leg order failed (Type: {COrderUtils.OrderTypeToString(oCondition.MultiLegOrderType)}, TIF: {COrderUtils.OrderTIFToString(oCondition.MultiLegOrderTIF)}, Token: {sOrderToken})", CLogUtils.enuLogFrequency.Always)
                End If

                ProcessOrderMultiLeg = bSubmitted
            End If
        End If

    End Function


    ''' <summary>
    ''' Resolves a leg's option contract and stores it on the order. A prior step's leg with the
    ''' same LegID wins first. Next comes a contract already on the order, then the prior leg again,
    ''' then a search. Returns False only when none of these yields a contract.
    ''' </summary>
    Private Function GetContractFromOrder(oTPOrder As ITradePlanOrder,
                                                         oTradePlan As CallaRo.ITradePlan,
                                                         oDP As CNSDPBase,
                                                         nCurrentRec As Integer,
                                                         ByRef oOption As IOption) As Boolean
        Dim nLegID As Integer = oTPOrder.LegID
        ' After the first step, a leg reuses the contract its counterpart held earlier, so later
        ' steps trade the same series.
        If oTradePlan.CurrentStep > 0 Then
            oOption = oTradePlan.GetOptionFromPriorLegOrder(nLegID)
            If oOption IsNot Nothing Then
                oTPOrder.OptionContract = oOption
                Return True
            End If
        End If


        If oTPOrder.OptionContract Is Nothing Then
            oOption = oTradePlan.GetOptionFromPriorLegOrder(nLegID)
            If oOption Is Nothing Then
                ' For a period that is not time based, with option-space search on, the search
                ' runs on the base-period series. The current record maps to that series' last
                ' record or to the record matching the current date.
                If CPeriod.IsTimeBased(oDP.Period.Periodicity) = False AndAlso oTradePlan.OptionSearchSettings.SearchOptionSpace = True Then
                    Dim oDP1 As CNSDPBase = oDP.GetDPEx(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                    Dim nDP1Rec As Integer

                    ' The newest record maps to the newest base record so a live bar searches with
                    ' the latest data.
                    If nCurrentRec = oDP.NumRec - 1 Then
                        nDP1Rec = oDP1.NumRec - 1
                    Else
                        nDP1Rec = oDP1.FindRecordByDate(oDP.Date(nCurrentRec))
                    End If

                    oOption = oTPOrder.GetOptionContract(oDP1, nDP1Rec)
                Else
                    oOption = oTPOrder.GetOptionContract(oDP, nCurrentRec)
                End If
            End If

            ' A found contract is stored on the order so later calls return it directly.
            If oOption IsNot Nothing Then
                oTPOrder.OptionContract = oOption
            Else
                Return False
            End If
        Else
            oOption = oTPOrder.OptionContract
        End If
        Return True
    End Function

    ''' <summary>
    ''' Polls the leg every millisecond while calling DoEvents, so UI and broker events can still
    ''' update OrderFilled. Returns False with a reason on application exit, execution error or 30
    ''' seconds elapsed. On a fill it returns True and sets oCompletionTime; the Finally block
    ''' always restores the cursor.
    ''' </summary>
    Private Function WaitForOrderToComplete(oTPOrder As ITradePlanOrder, ByRef oCompletionTime As TimeSpan, ByRef sError As String) As Boolean
        Dim oStopWatch As Stopwatch = New Stopwatch
        Cursor.Current = Cursors.WaitCursor
        Try
            oStopWatch.Start()
            Do While oTPOrder.OrderFilled = False
                If goGlobals.gbExit Then
                    sError = "Application is exiting."
                    Return False
                End If
                If oTPOrder.OrderError Then
                    sError = "Execution error."
                    Return False
                End If
                If oStopWatch.Elapsed.TotalSeconds > 30 Then
                    sError = "Timeout while waiting for completion. Order still may execute at a later time."
                    Return False
                End If
                Application.DoEvents()
                System.Threading.Thread.Sleep(1)
            Loop
        Finally
            Cursor.Current = Cursors.Default
        End Try
        oCompletionTime = oStopWatch.Elapsed
        Return True
    End Function


    ''' <summary>
    ''' A completed plan cancels every open order on its symbol. Otherwise only unfilled open orders
    ''' on the underlyer that belong to a step before the current one are cancelled. Failures raise
    ''' an alert window and are logged, and the method continues.
    ''' </summary>
    Private Sub CancelOrdersFromPriorSteps(oTradePlan As ITradePlan)
        Dim osError As String
        Dim oOrdersToCancel As List(Of IOrder)
        Dim oOrder As IOrder
        Dim oFrm As BelleTec.frmAlert
        Dim nStepIndex As Integer, nOrderIndex As Integer, nLegIndex As Integer

        If oTradePlan.Completed Then
            With oTradePlan
                If moClient.CancelOrders(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, osError) = False Then
                    oFrm = New BelleTec.frmAlert()
                    oFrm.ShowAlert(TL("Canceling Orders Failed!"), TL("Canceling Trade Plan Orders for '%1' failed with reason: '%2'.", .Symbol, LTrim(osError)), 60)
                    CLogUtils.LogIt($"{.Symbol}, {.Exchange}: Canceling orders failed for reason '{osError}'.", CLogUtils.enuLogFrequency.Always)
                End If
            End With
        Else
            'Cancel prior step open orders...
            With oTradePlan

                oOrdersToCancel = moClient.OpenOrderCollection.OrdersByUnderlyer(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
            End With

            ' Filled orders are skipped because there is nothing left to cancel.
            For Each oOrder In oOrdersToCancel
                If oOrder.OrderEvent = IOrder.enuOrderEvent.OrderFilled Then
                    'Do not worry about cancelation if the Order Event is Filled already
                Else
                    ' The order is first looked up in the plan by its token and then by its order
                    ' number; the step index found drives the check below.
                    If Not FindOrderEx(oTradePlan, oOrder.Token, True, nStepIndex, nOrderIndex, nLegIndex) Then
                        FindOrderEx(oTradePlan, oOrder.OrderNumber, False, nStepIndex, nOrderIndex, nLegIndex)
                    End If
                    ' Only orders from earlier steps are cancelled, so orders of the current step
                    ' stay working.
                    If nStepIndex >= 0 AndAlso nStepIndex < oTradePlan.CurrentStep Then
                        If moClient.CancelOrder(oOrder.OrderNumber, osError) = False Then
                            oFrm = New BelleTec.frmAlert()
                            oFrm.ShowAlert(TL("Canceling Order Failed!"), TL("Canceling Trade Plan Order for '%1' failed with reason: '%2'.", oTradePlan.Symbol, LTrim(osError)), 60)
                            CLogUtils.LogIt($"{oTradePlan.Symbol}, {oTradePlan.Exchange}: Order '{oOrder.OrderNumber}' failed to cancel for reason '{osError}'.", CLogUtils.enuLogFrequency.Always)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies AdjustedOffset back into the order's offsets. The limit offset is restored only for
    ''' limit orders when bStopPrice is False, while stop and trailing orders always get their stop
    ''' offset restored whatever the flag.
    ''' </summary>
    Private Sub RevertAdjustedLevels(oOrder As ITradePlanOrder, bStopPrice As Boolean)

        If COrderUtils.IsLimitOrder(oOrder.OrderType) And bStopPrice = False Then
            oOrder.LimitOffset = oOrder.AdjustedOffset
        End If


        If COrderUtils.IsStopOrder(oOrder.OrderType) OrElse
            COrderUtils.IsTrailingOrder(oOrder.OrderType) Then
            oOrder.StopOffset = oOrder.AdjustedOffset
        End If


    End Sub


End Class
