' Evaluates one trade-plan step over a record range and turns the conditions that fire into
' simulated fills on the strategy order. TestVirtualConditions scans entry and exit conditions for
' price-stop or strategy hits and keeps the earliest acceptable one. TestOrderConditions looks for
' the order condition that becomes executable earliest, applying time limits. ProcessOrders or
' ProcessOrdersMultileg then walk the records until the orders fill, through ProcessOrder or
' ProcessOrderMultileg, which price the fill, move the leg's quantity, update trade stats and
' append the order. All state is shared through CTradePlanData: the record cursor nRec and limit
' nEndRec, the per-leg position and option caches, the virtual stop level and flags, and
' oStrategyOrder.
Imports CallaRo
Imports PelviLix
Imports PelviLix.CUtility
Imports PelviLix.COrderUtils
Imports PelviLix.modOptionsUtils
Imports PelviLix.CSortArray
Imports PelviLix.CArraySortInt
Imports PelviLix.CTradeStats
Imports System.Math
Imports System.Collections.Generic

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase

    ' Constants

    Private Function TestVirtualConditions(ByVal oData As CTradePlanData) As ITradeCondition
        Dim oCondition, oVirtualStopCondition As ITradeCondition
        Dim bStopActive, bStopLossType, abStopHitLongList() As Boolean
        Dim bStopDirection As Boolean
        Dim nCondition, nRec, nExitRec, nVirtualExitCode, nNumStops As Integer
        Dim nEndRec, nExecutedRec As Integer
        Dim dPrevVirtualStopLevelD As Double, dStopLevelD, dOpen, dDiff, dDiffPrevLevel As Double
        Dim fUnderlyerAtEntry, fLimitLevel As Single
        Dim bStopHit As Boolean
        Dim nExitPortion As Integer
        ' Test StopLevel Conditions
        nExitRec = oData.nRec
        ' When the current record is the signal record, stop testing starts one bar later, so a
        ' stop cannot fire on the signal bar itself.
        If nExitRec = oData.nSigRec Then nExitRec += 1

        ' Enumerate all conditions for orders
        ReDim oData.oStrategyOrder.asStops(oData.oCurrentStep.Conditions.Count)
        ' The three stop arrays get Count+1 slots, more than the number of entry and exit
        ' conditions can ever fill, and are trimmed to the used size after the loop.
        ReDim oData.oStrategyOrder.afStopLevels(oData.oCurrentStep.Conditions.Count)
        ReDim oData.oStrategyOrder.abStopActive(oData.oCurrentStep.Conditions.Count)
        ' The local nEndRec starts at the plan end and is pulled back each time a hit is accepted,
        ' so a later condition must fire no later than the best hit found so far to replace it.
        nEndRec = oData.nEndRec
        For nCondition = 0 To oData.oCurrentStep.Conditions.Count - 1
            oCondition = oData.oCurrentStep.Conditions.Item(nCondition)
            ' Per-condition results are reset here: nExecutedRec defaults to the current limit and
            ' the level and active outputs start from zero and False.
            nExecutedRec = nEndRec
            bStopActive = False
            bStopLossType = False
            dPrevVirtualStopLevelD = 0
            dStopLevelD = 0
            ' Only Entry and Exit conditions are evaluated here and get a stop slot; Order
            ' conditions are left to TestOrderConditions.
            If (oCondition.ConditionType = ITradeCondition.enuConditionType.Entry Or oCondition.ConditionType = ITradeCondition.enuConditionType.Exit) Then
                If oCondition.VirtualType = ITradeCondition.enuVirtualType.Stop Then
                    ' Evaluate Price Stop conditions
                    If oCondition.Stop.PositionBased Then
                        ' Position-based stops measure from the plan-wide underlyer price at
                        ' entry, which ProcessOrders sets from the filled legs.
                        fUnderlyerAtEntry = oData.fUnderlyerAtEntry
                    Else
                        ' Other stops measure from the last order price of the underlyer leg; if
                        ' that leg has no position yet the variable is left unchanged.
                        If oData.colPositions.ContainsKey(oData.nUnderlyerLegID) Then fUnderlyerAtEntry = oData.colPositions(oData.nUnderlyerLegID).fLastOrderPrice
                    End If
                    ' After this call the code reads nExecutedRec, dPrevVirtualStopLevelD,
                    ' dStopLevelD, bStopActive, nExitPortion and bStopDirection as the results of
                    ' the stop test, alongside the returned hit flag.
                    bStopHit = oCondition.TestStop(oData.oDP, goIndiLib, oData.oTradePlan.LongSide, nExitRec, _
                                                            fUnderlyerAtEntry, oData.anLongScore, oData.anShortScore, oData.aoPositions, _
                                                            nExecutedRec, dPrevVirtualStopLevelD, dStopLevelD, bStopActive, fLimitLevel, nExitPortion, bStopDirection)
                ElseIf oCondition.VirtualType = ITradeCondition.enuVirtualType.Strategy Then
                    ' Evaluate VBA strategy conditions
                    abStopHitLongList = oCondition.TestVBA_Strategy(oData.sStrategyName, oData.sUniqueID & IIf(oData.oTradePlan.LongSide, "_LongPlan", "_ShortPlan"), _
                                                                        oData.oDP, goIndiLib, oData.oTradePlan.CurrentStep, nCondition, _
                                                                        oData.anLongScore, oData.anShortScore)
                    ' The strategy result is one flag per record; the first true record from
                    ' nExitRec to the plan end becomes the execution record, with a fixed exit
                    ' code.
                    For nRec = nExitRec To oData.nEndRec
                        bStopHit = abStopHitLongList(nRec)
                        If bStopHit Then
                            nExecutedRec = nRec
                            nExitPortion = 320
                            Exit For
                        End If
                    Next nRec
                End If
                If bStopHit Then
                    ' A hit later than the current limit is ignored, leaving bStopLossType False
                    ' so the condition is not accepted.
                    If Not nExecutedRec > nEndRec Then
                        If dPrevVirtualStopLevelD > 0 Then
                            ' When both this stop and the stop already held fire on the last
                            ' allowed bar, the one nearer the bar's open wins. Example: open 100,
                            ' this level 98, held level 97 gives differences 2 and 3, so this
                            ' condition replaces the held one.
                            If nExecutedRec = nEndRec And oData.dCurrentVirtualLevel > 0 Then
                                dOpen = oData.oDP.Open(nExecutedRec)
                                dDiff = Abs(dPrevVirtualStopLevelD - dOpen)
                                dDiffPrevLevel = Abs(oData.dCurrentVirtualLevel - dOpen)
                                bStopLossType = (dDiff < dDiffPrevLevel)
                            Else
                                ' A level-based hit on a bar before the current limit is earlier
                                ' than anything held, so it is always accepted.
                                bStopLossType = True
                            End If
                        Else
                            ' Without a level of its own, the hit is accepted only when no virtual
                            ' level is held yet or when it fires on an earlier bar.
                            bStopLossType = (oData.dCurrentVirtualLevel = 0 Or nExecutedRec < nEndRec)
                        End If
                    End If

                    ' An accepted hit becomes the current best: the limit shrinks to its record
                    ' and its record and exit code are published on oData for the caller.
                    If bStopLossType Then
                        oVirtualStopCondition = oCondition
                        nEndRec = nExecutedRec
                        nVirtualExitCode = nExitPortion
                        oData.nVirtualExecutedRec = nEndRec
                        oData.nVirtualExitCode = nVirtualExitCode
                        If oCondition.VirtualType = ITradeCondition.enuVirtualType.Strategy Then
                            ' A strategy hit clears the held level, so any later level-based hit
                            ' on the same bar is compared against nothing.
                            oData.dCurrentVirtualLevel = 0
                        Else
                            ' Price stops store their level, loss and position flags and direction
                            ' on oData; ProcessEntry and ProcessExit later pass these flags to
                            ' GetOrderFillPrice.
                            oData.dCurrentVirtualLevel = dPrevVirtualStopLevelD
                            oData.bLossStop = oCondition.Stop.StopLossType
                            oData.bPositionStop = oCondition.Stop.PositionBased
                            oData.bDirection = bStopDirection
                        End If
                    End If
                End If
                ' Update Stop Conditions
                oData.oStrategyOrder.asStops(nNumStops) = oCondition.StopInfo.sName
                ' Every entry or exit condition fills one slot, hit or not, so the arrays list all
                ' evaluated stops in condition order.
                oData.oStrategyOrder.afStopLevels(nNumStops) = dStopLevelD
                oData.oStrategyOrder.abStopActive(nNumStops) = bStopActive
                nNumStops += 1
            End If
        Next nCondition
        ' The arrays are trimmed to the number of stops used; with none, ReDim to -1 leaves empty
        ' arrays rather than Nothing.
        If nNumStops > 0 Then
            ReDim Preserve oData.oStrategyOrder.asStops(nNumStops - 1)
            ReDim Preserve oData.oStrategyOrder.abStopActive(nNumStops - 1)
            ReDim Preserve oData.oStrategyOrder.afStopLevels(nNumStops - 1)
        Else
            ' Some conditions might be fulfilled before the stop conditions were evaluated!
            ReDim oData.oStrategyOrder.asStops(-1)
            ReDim oData.oStrategyOrder.abStopActive(-1)
            ReDim oData.oStrategyOrder.afStopLevels(-1)
        End If

        ' Returns the last accepted condition, which is the earliest hit under the rules above, or
        ' Nothing when no condition fired.
        Return oVirtualStopCondition
    End Function

    ' Finds the first order condition that has been satisfied
    Private Function TestOrderConditions(ByVal oData As CTradePlanData) As ITradeCondition

        Dim oOrderCondition, oExecutedOrderCondition As ITradeCondition
        Dim oStrategyOrder As ITradePlanOrder
        Dim bMultilegHasExpired As Boolean
        Dim oContract As IOptionContract
        Dim dMultilegOrderClose As Double
        Dim nStartRec As Integer
        Dim fLimitPrice As Single
        Dim nCondition, nRec, nOrderLegID As Integer

        ' the signal record nor begin record cannot be used as order executed reocrd
        nStartRec = oData.nRec
        ' The scan never starts before the signal record.
        If nStartRec < oData.nSigRec Then nStartRec = oData.nSigRec

        ' Orders were not analyzed yet in this trade plan process => set nOrderExecuted to nEndRec
        oData.nOrderExecutedRec = oData.nEndRec

        ' Each order condition is scanned record by record; the earliest execution found so far,
        ' kept in oData.nOrderExecutedRec, bounds the scan of every following condition.
        For nCondition = 0 To oData.oCurrentStep.Conditions.Count - 1
            oOrderCondition = oData.oCurrentStep.Conditions.Item(nCondition)
            ' Only test order conditions
            If oOrderCondition.ConditionType = ITradeCondition.enuConditionType.Order Then
                ' The loop limit is read once when the loop starts, and the check at the end of
                ' each pass also stops the scan as soon as it reaches the current earliest
                ' execution.
                For nRec = nStartRec To oData.nOrderExecutedRec
                    If oOrderCondition.MultiLegOrder Then
                        ' A multileg order has expired when it is not StopOnly, has a positive
                        ' time limit, and the TBO span counted inclusively exceeds that limit.
                        ' Example: TBO 10 at start and 14 now gives 14-10+1=5, which exceeds a
                        ' limit of 4.
                        bMultilegHasExpired = oOrderCondition.MultiLegOrderType <> IOrder.enuOrderType.StopOnly AndAlso _
                                              oOrderCondition.MultiLegTimeLimit > 0 AndAlso _
                                              ((oData.oOTDP.TBO(nRec) - oData.oOTDP.TBO(nStartRec) + 1) > oOrderCondition.MultiLegTimeLimit)
                        If bMultilegHasExpired Then
                            ' An expiry cancels the entry only when the plan has not placed any
                            ' order yet, and the timeout record is kept either way.
                            oData.bCancelledEntry = (oData.nNumPlanOrders = 0)
                            oData.nTimeoutRec = nRec
                        Else
                            If IsMultilegOrderReady(oOrderCondition, oData.oDP, oData.nSigRec, nStartRec, nRec, _
                                                    oData.bAnyOpenPosition, fLimitPrice, oData.dLimitPrice, dMultilegOrderClose) Then
                                ' The test is >=, so a condition that becomes executable on the
                                ' same record as an earlier one replaces it.
                                If oData.nOrderExecutedRec >= nRec Then
                                    oData.nOrderExecutedRec = nRec
                                    oExecutedOrderCondition = oOrderCondition
                                End If
                            End If
                        End If
                    Else
                        ' check if single leg orders can be executed on nRec
                        For Each oStrategyOrder In oOrderCondition.Orders
                            ' Each single-leg order has its own time limit. On expiry the whole
                            ' search returns Nothing at once, so a condition found earlier is not
                            ' returned.
                            bMultilegHasExpired = (oStrategyOrder.TimeLimit > 0 AndAlso _
                                                   (oData.oOTDP.TBO(nRec) - oData.oOTDP.TBO(nStartRec) + 1) > oStrategyOrder.TimeLimit)
                            If bMultilegHasExpired Then
                                oData.bCancelledEntry = (oData.nNumPlanOrders = 0)
                                oData.nTimeoutRec = nRec
                                Return Nothing
                            Else
                                nOrderLegID = oStrategyOrder.LegID
                                ' Get last order price for OCO orders (or 0 otherwise)
                                If oData.colPositions.ContainsKey(nOrderLegID) Then
                                    ' The leg's last order price is passed as the reference price;
                                    ' a leg without a position passes 0.
                                    fLimitPrice = oData.colPositions(nOrderLegID).fLastOrderPrice
                                Else
                                    fLimitPrice = 0
                                End If
                                If oStrategyOrder.OrderClass = IOrder.enuOrderClass.Spread OrElse oStrategyOrder.OrderClass = IOrder.enuOrderClass.CallPut Then
                                    ' Spread and CallPut orders need an option contract resolved
                                    ' from the start record; if none can be created the search
                                    ' ends with Nothing.
                                    oContract = CreateOptionContractInOrder(oStrategyOrder, oData.oDP, nStartRec, False)
                                    If oContract Is Nothing Then Return Nothing
                                End If
                                ' Order on user defined level
                                If IsOrderReady(oStrategyOrder, oData.oDP, oContract, oData.nSigRec, nStartRec, nRec, _
                                                oData.bAnyOpenPosition, fLimitPrice, oData.dStopPrice, oData.dLimitPrice, dMultilegOrderClose) Then
                                    If oData.nOrderExecutedRec >= nRec Then
                                        oData.nOrderExecutedRec = nRec
                                        oExecutedOrderCondition = oOrderCondition
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Once the scan reaches the earliest execution record known so far, records
                    ' beyond it cannot win, so scanning this condition stops.
                    If nRec >= oData.nOrderExecutedRec Then Exit For
                    ' An expired multileg condition stops scanning further records.
                    If oOrderCondition.MultiLegOrder AndAlso bMultilegHasExpired Then Exit For
                Next nRec

            End If
        Next nCondition

        Return oExecutedOrderCondition

    End Function

    ' Sets order's StopOffset dependant on the OrderCondition
    ' Stop orders don't need the explicit StopPrice! Instead, submit StopOffset Price for simulator
    ' If a StopOffset is bigger than the dCurrentVirtualLevel the validication removes the stopoffset
    ' for all stop orders. Therefore, the stopoffset price is need in all order conditions.
    Private Sub SetOrderStopPrice(ByVal oOrderCondition As ITradeCondition, ByVal oOrder As ITradePlanOrder, ByVal oOption As IOptionContract, ByVal oDP As CNSDPBase, _
                                    ByVal nRec As Integer, ByVal dStopPrice As Double)
        Dim fOptionValue As Single
        Dim oIOption As IOption

        ' Swap orders don't have to be adjusted
        If (oOrderCondition.ConditionType = ITradeCondition.enuConditionType.Exit) Then
            ' Only Exit conditions with StopOnly orders and a non-zero stop price get an explicit
            ' stop offset.
            If oOrder.OrderType = IOrder.enuOrderType.StopOnly AndAlso dStopPrice <> 0 Then

                If (oOrder.OrderClass = IOrder.enuOrderClass.CallPut OrElse oOrder.OrderClass = IOrder.enuOrderClass.Spread) Then
                    ' StopOffset for option stop orders are always in option price and point
                    oIOption = oOption.Contract
                    ' For option legs the underlyer stop price is turned into an option value
                    ' using the contract's strike, expiry, and historic interest and IV at nRec;
                    ' if the calculation fails, the offset is left as it was.
                    If CalculateOptionValue(oIOption.Call, CSng(dStopPrice), oIOption.StrikePrice, _
                                            oOption.HistInterest(oDP, nRec), oOption.HistIV(oDP, nRec), oDP.Date(nRec), oIOption.ExpirationDate, _
                                            fOptionValue) Then

                        oOrder.StopOffset = fOptionValue

                    End If
                    ' The contract reference is released after use.
                    oIOption = Nothing
                Else
                    ' The StopOffset can't be in percentage unit. This has been done by the TestStop function already
                    oOrder.StopOffset = dStopPrice
                End If
            End If
            ' Fill the entry or exit price backwards
            If IsAdjustable(oOrder.OrderType) Then
                ' Adjustable orders whose offset unit is Last take the stop price directly as
                ' their limit offset.
                If IsLimitOrder(oOrder.OrderType) AndAlso oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Last Then
                    oOrder.LimitOffset = dStopPrice
                End If
                If IsStopOrder(oOrder.OrderType) AndAlso oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Last Then
                    ' Because this runs after the block above, a stop order with unit Last ends up
                    ' with the raw stop price even when an option value was set.
                    oOrder.StopOffset = dStopPrice
                End If
            End If
        ElseIf (oOrderCondition.ConditionType = ITradeCondition.enuConditionType.Order) Then
            ' Strategy orders don't have to be adjusted
            If oOrder.OrderType = IOrder.enuOrderType.StopOnly Then
                ' StopOnly orders in Order conditions have their stop offset cleared.
                oOrder.StopOffset = 0
            End If
        End If

    End Sub

    ' Returns PositionInfo for the symbol
    Private Function GetPositionInfo(ByVal oData As CTradePlanData) As CPositionInfo()
        Dim oTPPosition As CTradePlanPosition
        Dim arrPositionInfo() As CPositionInfo
        Dim nPos As Integer
        ' With no positions the array is never allocated and Nothing is returned; otherwise there
        ' is one entry per position, in the collection's value order.
        If oData.colPositions.Count > 0 Then
            ReDim arrPositionInfo(oData.colPositions.Count - 1)
            For nPos = 0 To oData.colPositions.Count - 1
                oTPPosition = oData.colPositions.Values(nPos)
                arrPositionInfo(nPos) = CreatePositionInfo(oTPPosition, oData)
            Next nPos
        End If
        Return arrPositionInfo
    End Function

    ' Creates a position info for a Symbol or Option
    Private Shared Function CreatePositionInfo(ByVal oTPPosition As CTradePlanPosition, ByVal oData As CTradePlanData) As CPositionInfo
        Dim oPosInfo As CPositionInfo
        ' A position with a symbol object is an option leg: it gets a daily data provider and its
        ' contract from the option cache for its leg, so GetOptionData must have cached that leg
        ' beforehand.
        If Not oTPPosition.oSymbolX Is Nothing Then
            oPosInfo = New CPositionInfo(oData.oDP.GetDP(enuDPConfirmation.Max, enuPeriodicity.Day1, 1), True)
            oPosInfo.Contract = oData.colOptionData(oTPPosition.nLegID).Contract
            oPosInfo.Symbol = oTPPosition.oSymbolX.sSymbol
            oPosInfo.Country = oTPPosition.oSymbolX.sCountry
            oPosInfo.Exchange = oTPPosition.oSymbolX.sExchange
            oPosInfo.SymbolType = enuSymbolType.FutureInd
        Else
            ' Other positions are described with the data provider's own symbol, country, exchange
            ' and symbol type, and no data provider is passed.
            oPosInfo = New CPositionInfo(Nothing, True)
            oPosInfo.Symbol = oData.oDP.Symbol
            oPosInfo.Country = oData.oDP.Country
            oPosInfo.Exchange = oData.oDP.Exchange
            oPosInfo.SymbolType = oData.oDP.SymbolType
        End If

        ' Entry price is the leg's most recent fill, and quantity is what is still open.
        oPosInfo.EntryPrice = oTPPosition.fLastOrderPrice
        oPosInfo.Quantity = oTPPosition.fClosableQuantity
        oPosInfo.StockPriceAtEntry = oTPPosition.fUnderlyerAtEntry
        Return oPosInfo
    End Function

    Private Function GetOptionData(ByVal oOrder As ITradePlanOrder, ByRef oData As CTradePlanData) As IOptionContract
        ' Cash orders skip this block and the function returns Nothing.
        If oOrder.OrderClass <> IOrder.enuOrderClass.Cash Then
            ' Get Option Info
            If oData.colOptionData.ContainsKey(oOrder.LegID) Then
                ' Contracts are cached per leg ID, so every later order on the same leg reuses the
                ' contract created for the first one.
                Return oData.colOptionData(oOrder.LegID)
            Else
                Dim oOption As IOptionContract = CreateOptionContractInOrder(oOrder, oData.oDP, oData.nStartRec, False)
                ' The contract is created from the plan start record; a failed creation is not
                ' cached, so the next call tries again.
                If Not oOption Is Nothing Then oData.colOptionData.Add(oOrder.LegID, oOption)
                Return oOption
            End If
        End If
    End Function

    Private Function GetPositionData(ByVal oOrder As ITradePlanOrder, ByVal oOption As IOptionContract, ByRef oData As CTradePlanData) As CTradePlanPosition
        Dim oTPPosition As CTradePlanPosition
        ' Positions are created once per leg ID and then shared by every later order and by
        ' CreatePositionInfo.
        If oData.colPositions.ContainsKey(oOrder.LegID) Then
            oTPPosition = oData.colPositions(oOrder.LegID)
        Else
            oTPPosition = New CTradePlanPosition
            If oOrder.OrderClass = IOrder.enuOrderClass.Cash Then
                oTPPosition.sSymbol = oData.oDP.Symbol
                oTPPosition.sCountry = oData.oDP.Country
                oTPPosition.sExchange = oData.oDP.Exchange
                oTPPosition.nSymbolType = oData.oDP.SymbolType
            ElseIf oOrder.OrderClass = IOrder.enuOrderClass.PairDP1 Then
                ' Pair legs take symbol details from the first or second pair data provider
                ' instead of the main one.
                oTPPosition.sSymbol = oData.oDP.PairDP1.Symbol
                oTPPosition.sCountry = oData.oDP.PairDP1.Country
                oTPPosition.sExchange = oData.oDP.PairDP1.Exchange
                oTPPosition.nSymbolType = oData.oDP.PairDP1.SymbolType
            ElseIf oOrder.OrderClass = IOrder.enuOrderClass.PairDP2 Then
                oTPPosition.sSymbol = oData.oDP.PairDP2.Symbol
                oTPPosition.sCountry = oData.oDP.PairDP2.Country
                oTPPosition.sExchange = oData.oDP.PairDP2.Exchange
                oTPPosition.nSymbolType = oData.oDP.PairDP2.SymbolType
            Else
                oTPPosition.sSymbol = oData.oDP.Symbol ' Symbol in CPositionInfo must be underlyer to get the price correctly
                oTPPosition.sCountry = oData.oDP.Country
                oTPPosition.sExchange = oData.oDP.Exchange
                oTPPosition.nSymbolType = oData.oDP.SymbolType
                oTPPosition.oSymbolX = New CSymbolX()
                ' Option legs keep the main symbol as position symbol and carry the option
                ' contract in a separate symbol object built on the same country and exchange.
                oTPPosition.oSymbolX.Initialize(oOption.Contract.Symbol, oData.oDP.Symbol, oData.oDP.Country, oData.oDP.Exchange, enuSymbolType.FutureInd, 1, 0, 1, enuGlobalCurrencyIndicator.FC)
                ' The expiration record is looked up by the contract's expiration date in the main
                ' data series.
                oTPPosition.nExpirationRec = oData.oDP.FindRecordByDate(oOption.Contract.ExpirationDate)
            End If
            oTPPosition.nLegID = oOrder.LegID
            oTPPosition.nLastOrderRec = -1  ' Setting number to -1, otherwise first AppendPositionBar() would be missed, if the number is 0
            oData.colPositions.Add(oOrder.LegID, oTPPosition)
        End If

        ' Update for Pair Trades!
        oTPPosition.nOrderClass = oOrder.OrderClass
        ' Order class and profit data are refreshed on every call, including for existing
        ' positions, so a leg follows the data provider of the order now using it.
        If oTPPosition.nOrderClass = IOrder.enuOrderClass.PairDP1 Then
            oTPPosition.oProfitData = oData.oDP.PairDP1.ProfitData
        ElseIf oTPPosition.nOrderClass = IOrder.enuOrderClass.PairDP2 Then
            oTPPosition.oProfitData = oData.oDP.PairDP2.ProfitData
        Else
            oTPPosition.oProfitData = oData.oDP.ProfitData
        End If

        Return oTPPosition
    End Function

    Private Sub ProcessOrders(ByVal oData As CTradePlanData)
        Dim oOrder As ITradePlanOrder = Nothing
        Dim oTPPosition As CTradePlanPosition
        Dim oOption As IOptionContract
        Dim nCurrentRec, nOrderRec, nOrderEndRec As Integer
        Dim bOrdersFilled As Boolean = True
        Dim fLastOrderPrice As Single
        Dim lstEntryPositionInfo As New List(Of CPositionInfo)
        Dim oPos As CPositionInfo

        ' The step's end record starts at the current record and grows to the latest fill record
        ' among all orders.
        nOrderEndRec = oData.nRec
        For Each oOrder In oData.oCurrentCondition.Orders
            ' Get Option Info
            oOption = GetOptionData(oOrder, oData)

            ' Get Position
            oTPPosition = GetPositionData(oOrder, oOption, oData)

            ' Each order is scanned on its own from the same start record, so orders in one
            ' condition may fill on different records.
            For nCurrentRec = oData.nRec To oData.nEndRec
                If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.Order Then
                    oData.sCondition = COrderUtils.OrderTypeToString(oOrder.OrderType) & " order"
                End If
                If Not oOrder.OrderFilled Then
                    ' The start record passed on is always oData.nRec; nOrderRec is written only
                    ' when the order fills.
                    ProcessOrder(oData, oOrder, oOption, oTPPosition, oData.nRec, nCurrentRec, nOrderRec)
                    If nOrderRec > nOrderEndRec Then nOrderEndRec = nOrderRec
                End If
                If oOrder.OrderFilled Then Exit For
            Next nCurrentRec

            ' The condition counts as satisfied only when every order filled; one unfilled order
            ' marks the whole condition as not satisfied.
            bOrdersFilled = (bOrdersFilled And oOrder.OrderFilled)

            If oOrder.OrderFilled Then
                oPos = CreatePositionInfo(oTPPosition, oData)
                lstEntryPositionInfo.Add(oPos)
            End If

        Next oOrder

        ' When option legs exist, the combined entry value of the filled legs is turned into an
        ' underlyer-equivalent price at the close of the last fill record; this becomes the entry
        ' price used by position-based stops in TestVirtualConditions.
        If Not oData.colOptionData Is Nothing AndAlso oData.colOptionData.Count > 0 Then
            PositionValueToPrice(CTradeStats.PositionValueAtEntry(lstEntryPositionInfo), lstEntryPositionInfo, _
                                 oData.oDP, nOrderEndRec, oData.oDP.Close(nOrderEndRec), True, _
                                 fLastOrderPrice)
            oData.fUnderlyerAtEntry = fLastOrderPrice
        End If

        oData.oCurrentCondition.Satisfied = bOrdersFilled
        ' The cursor moves to the last fill record, so the next step starts where this one ended.
        oData.nRec = nOrderEndRec
    End Sub

    ' Calculates Orderprices for a native multileg order
    Private Sub ProcessOrdersMultileg(ByVal oData As CTradePlanData)
        Dim oOrder As ITradePlanOrder = Nothing
        Dim oOption As IOptionContract
        Dim oTPPosition As CTradePlanPosition
        Dim nCurrentRec, nOrderRec, nOrderEndRec As Integer
        Dim bOrdersFilled As Boolean = True
        Dim fLastOrderPrice As Single
        Dim lstEntryPositionInfo As New List(Of CPositionInfo)
        Dim oPos As CPositionInfo

        nOrderEndRec = oData.nRec
        If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.Order Then
            ' The condition text names the multileg order type and is later stored with each
            ' appended order.
            oData.sCondition = "Multileg " & COrderUtils.OrderTypeToString(oData.oCurrentCondition.MultiLegOrderType) & " order"
        End If

        ' seach for first multileg order condition (and simply take first order of this condition to request the execution record)
        For nCurrentRec = oData.nRec To oData.nEndRec
            ' The first order stands for the whole combination, since ProcessOrderMultileg marks
            ' all legs filled together.
            If Not oData.oCurrentCondition.Orders.Item(0).OrderFilled Then
                ProcessOrderMultileg(oData, oData.nRec, nCurrentRec, nOrderRec)
                If nOrderRec > nOrderEndRec Then nOrderEndRec = nOrderRec
            End If
            If oData.oCurrentCondition.Orders.Item(0).OrderFilled Then Exit For
        Next

        ' This pass only makes sure every leg has its option data and position, then collects the
        ' filled legs for the entry value.
        For Each oOrder In oData.oCurrentCondition.Orders
            ' Get Option Info
            oOption = GetOptionData(oOrder, oData)

            ' get Position
            oTPPosition = GetPositionData(oOrder, oOption, oData)

            bOrdersFilled = (bOrdersFilled And oOrder.OrderFilled)

            If oOrder.OrderFilled Then
                oPos = CreatePositionInfo(oTPPosition, oData)
                lstEntryPositionInfo.Add(oPos)
            End If
        Next oOrder

        If Not oData.colOptionData Is Nothing AndAlso oData.colOptionData.Count > 0 Then
            PositionValueToPrice(CTradeStats.PositionValueAtEntry(lstEntryPositionInfo), lstEntryPositionInfo, _
                                 oData.oDP, nOrderEndRec, oData.oDP.Close(nOrderEndRec), True, _
                                 fLastOrderPrice)
            oData.fUnderlyerAtEntry = fLastOrderPrice
        End If

        oData.oCurrentCondition.Satisfied = bOrdersFilled
        oData.nRec = nOrderEndRec
    End Sub

    ' Calculates OrderPrice and changes the positionquantity by the order quantity
    Private Sub ProcessOrder(ByVal oData As CTradePlanData, ByVal oTPOrder As ITradePlanOrder, ByVal oOption As IOptionContract, ByVal oPosition As CTradePlanPosition, _
                                ByVal nStartRec As Integer, ByVal nRec As Integer, ByRef nExecutedRec As Integer)
        Dim dCurrentPrice As Double
        Dim dCurrentDate As Date
        Dim bLossStop, bPositionStop As Boolean
        Dim dOrderPrice As Double
        Dim fLastOrderPrice As Single

        ' Stop and limit offsets are adjusted from the market stop price before readiness is
        ' tested, so IsOrderReady sees the adjusted order.
        SetOrderStopPrice(oData.oCurrentCondition, oTPOrder, oOption, oData.oDP, nRec, oData.dMarketStopPrice)

        ' Default to a stop, avoiding a likely null ref exception later such as in ProcessEntry()
        If Not oData.oCurrentCondition Is Nothing AndAlso Not oData.oCurrentCondition.Stop Is Nothing Then
            bLossStop = oData.oCurrentCondition.Stop.StopLossType
            bPositionStop = oData.oCurrentCondition.Stop.PositionBased
        End If

        ' Update Quantity (Only with 100% so far!)
        oTPOrder.Quantity = oData.oTradePlan.InitialQuantity * (oTPOrder.QuantityPercent / 100)
        oTPOrder.OrderEvent = IOrder.enuOrderEvent.Submitting
        ' The submitted date is the plan start record's date, not the date of the record being
        ' tested.
        oTPOrder.DateSubmitted = oData.oDP.Date(oData.nStartRec)
        oTPOrder.OrderSubmitted = True ' Indicate that this order was generated!

        If oData.colPositions.ContainsKey(oTPOrder.LegID) Then
            fLastOrderPrice = oData.colPositions(oTPOrder.LegID).fLastOrderPrice
        Else
            fLastOrderPrice = 0
        End If

        If IsOrderReady(oTPOrder, oData.oDP, oOption, oData.nSigRec, nStartRec, nRec, _
                        oData.bAnyOpenPosition, fLastOrderPrice, oData.dStopPrice, oData.dLimitPrice, dOrderPrice) Then
            ' The order opens or adds when its action is Entry or ShortEntry or when the leg holds
            ' nothing; otherwise it reduces the open quantity.
            If oTPOrder.OrderAction = IOrder.enuOrderAction.Entry OrElse oTPOrder.OrderAction = IOrder.enuOrderAction.ShortEntry OrElse oPosition.fClosableQuantity = 0 Then
                ProcessEntry(oData, oTPOrder, oOption, oPosition, nStartRec, nRec, fLastOrderPrice, dCurrentPrice, dCurrentDate)
            Else
                ProcessExit(oData, oTPOrder, oOption, oPosition, nStartRec, nRec, fLastOrderPrice, dCurrentPrice, dCurrentDate)
            End If
            ' Fill results come from ProcessEntry or ProcessExit through dCurrentPrice and
            ' dCurrentDate.
            oTPOrder.OrderEvent = IOrder.enuOrderEvent.Submitted
            oTPOrder.ExecutedPrice = dCurrentPrice
            oTPOrder.DateExecuted = dCurrentDate
            oTPOrder.OrderFilled = True
            oTPOrder.OrderError = (oTPOrder.OrderEvent = IOrder.enuOrderEvent.Rejected)

            ' Set the EntryPrice for the position, which will be used later to calculate the P&L in case of a exit order
            If oPosition.nNumOrders = 0 Then
                ' Only the leg's first order sets its entry price and underlyer at entry; for
                ' option legs the fill is turned into an underlyer price.
                oPosition.dEntryPrice = oTPOrder.ExecutedPrice
                If Not oOption Is Nothing Then
                    oPosition.fUnderlyerAtEntry = ConvertToUnderlyerPrice(oPosition, oData, nRec, dCurrentPrice)
                Else
                    oPosition.fUnderlyerAtEntry = dCurrentPrice
                End If
            End If
            oPosition.nNumOrders += 1
            ' The execution record is reported only when the order filled.
            nExecutedRec = nRec
        End If
    End Sub

    ' Calculates OrderPricess for multileg orders
    Private Sub ProcessOrderMultileg(ByRef oData As CTradePlanData, ByVal nStartRec As Integer, ByVal nRec As Integer, ByRef nExecutedRec As Integer)
        Dim dCurrentPrice As Double
        Dim dCurrentDate As Date
        Dim bLossStop, bPositionStop As Boolean
        Dim dOrderPrice As Double
        Dim fLastOrderPrice As Single

        ' Default to a stop, avoiding a likely null ref exception later such as in ProcessEntry()
        If Not oData.oCurrentCondition Is Nothing AndAlso Not oData.oCurrentCondition.Stop Is Nothing Then
            bLossStop = oData.oCurrentCondition.Stop.StopLossType
            bPositionStop = oData.oCurrentCondition.Stop.PositionBased
        End If

        Dim oTPOrder As ITradePlanOrder
        Dim oOption As IOptionContract
        Dim oTPPosition As CTradePlanPosition
        ' Update Quantitiy
        For Each oTPOrder In oData.oCurrentCondition.Orders
            oTPOrder.Quantity = oData.oTradePlan.InitialQuantity * (oTPOrder.QuantityPercent / 100)
            oTPOrder.OrderEvent = IOrder.enuOrderEvent.Submitting
            oTPOrder.DateSubmitted = oData.oDP.Date(oData.nStartRec)
            oTPOrder.OrderSubmitted = True ' Indicate that this order was generated!

            If oData.colPositions.ContainsKey(oTPOrder.LegID) Then
                fLastOrderPrice = oData.colPositions(oTPOrder.LegID).fLastOrderPrice
            Else
                fLastOrderPrice = 0
            End If
        Next oTPOrder

        ' Readiness is decided for the whole condition, not per leg.
        If IsMultilegOrderReady(oData.oCurrentCondition, oData.oDP, oData.nSigRec, nStartRec, nRec, _
                                oData.bAnyOpenPosition, fLastOrderPrice, oData.dLimitPrice, dOrderPrice) Then

            ' One call prices the combined order, and every leg below gets the same fill price and
            ' date.
            ProcessEntryMultileg(oData, nStartRec, nRec, fLastOrderPrice, dCurrentPrice, dCurrentDate)

            For Each oTPOrder In oData.oCurrentCondition.Orders
                ' Get Option Info
                oOption = GetOptionData(oTPOrder, oData)

                oTPPosition = GetPositionData(oTPOrder, oOption, oData)

                oTPOrder.OrderEvent = IOrder.enuOrderEvent.Submitted
                oTPOrder.ExecutedPrice = dCurrentPrice
                oTPOrder.DateExecuted = dCurrentDate
                oTPOrder.OrderFilled = True
                oTPOrder.OrderError = (oTPOrder.OrderEvent = IOrder.enuOrderEvent.Rejected)

                ' Set the EntryPrice for the position, which will be used later to calculate the P&L in case of a exit order
                If oTPPosition.nNumOrders = 0 Then
                    oTPPosition.dEntryPrice = oTPOrder.ExecutedPrice
                    If Not oOption Is Nothing Then
                        oTPPosition.fUnderlyerAtEntry = ConvertToUnderlyerPrice(oTPPosition, oData, nRec, dCurrentPrice)
                    Else
                        oTPPosition.fUnderlyerAtEntry = dCurrentPrice
                    End If
                End If
                oTPPosition.nNumOrders += 1
            Next oTPOrder

            nExecutedRec = nRec
        End If
    End Sub

    ' calculate and update left quantity if entry order was processed
    Private Sub ProcessEntry(ByVal oData As CTradePlanData, ByVal oTPOrder As ITradePlanOrder, ByVal oOption As IOptionContract, ByVal oPosition As CTradePlanPosition, _
                                ByVal nStartRec As Integer, ByVal nRec As Integer, ByVal fLastOrderPrice As Single, _
                                ByRef dFillPrice As Double, ByRef dCurrentDate As Date)
        Dim fQuantity As Single

        ' The fill price uses the leg's last order record and price plus the loss, position and
        ' direction flags that TestVirtualConditions stored on oData.
        dFillPrice = GetOrderFillPrice(oTPOrder, oData.oDP, oOption, nStartRec, nRec, oPosition.nLastOrderRec, fLastOrderPrice, oPosition.fClosableQuantity, _
                                oData.bLossStop, oData.bPositionStop, oData.bDirection, dCurrentDate)

        ' The order number joins symbol, record and fill price.
        oTPOrder.OrderNumber = oData.oDP.Symbol & "-" & nRec & "-" & dFillPrice
        ' Increase the quantity of stock in hand. Now isinitial quantity will be purchased at the point when the quantity is changed.
        If oTPOrder.OrderAction = IOrder.enuOrderAction.Entry Or oTPOrder.OrderAction = IOrder.enuOrderAction.ReverseEntry Then
            fQuantity = oTPOrder.Quantity
        Else
            fQuantity = -oTPOrder.Quantity
        End If


        ' Set start date and record to utilize for analysis. This must be called before appendorder!
        If oPosition.fClosableQuantity = 0 Then
            oData.oStrategyOrder.sSource = oTPOrder.OrderNumber
            If oData.oDP.Period.Calculated Then
                oData.oStrategyOrder.nEntryRec = oData.oDP.FindRecordByDate(RoundDateToSecond(dCurrentDate))
            Else
                oData.oStrategyOrder.nEntryRec = nRec
            End If
        End If

        ' Calculate TradeStats
        If oPosition.fClosableQuantity <> 0 Then
            CalculateTradeStats(oPosition, oPosition.nLastOrderRec, nRec, oPosition.fLastOrderPrice, dFillPrice, _
                                oData.oOTDP.ArrTBO, oData.oDP.ProfitData, oData.tCommissions, oData.oOTDP.ArrTBO(nRec) - oData.oOTDP.ArrTBO(oPosition.nLastOrderRec), oData.nNumBarsPerYear)
        Else
            ' Intialise the entry value for the first order
            oData.oStrategyOrder.fEntryValue = dFillPrice
        End If

        oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice    ' Record previous value
        oPosition.fLastOrderPrice = dFillPrice
        ' Without a usable previous price, the previous price falls back to the new fill.
        If oPosition.fPrevOrderPrice <= 0 Then oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice

        ' Adjust Quantity in positoin
        oPosition.nLastOrderRec = nRec
        oPosition.fClosableQuantity += fQuantity
        ' A quantity within MIN_QUANTITY of zero counts as flat, and the plan order's exit record
        ' and exit value are set from this fill.
        If Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY Then
            ' Set Stop condition, so the time system can fill the variable!
            If oData.oDP.Period.Calculated Then
                oData.oStrategyOrder.nExitRec = oData.oDP.FindRecordByDate(RoundDateToSecond(dCurrentDate))
            Else
                oData.oStrategyOrder.nExitRec = nRec
            End If
            oData.oStrategyOrder.fExitValue = dFillPrice
        End If
        ' Store the generated order
        AppendOrder(oData.oStrategyOrder, oPosition, oData.oCurrentCondition, fQuantity, oData.dStopPrice, oData.dLimitPrice, CSng(dFillPrice), nRec, dCurrentDate, oData.oOTDP.ArrTBO(nRec), _
                    oData.oTradePlan.CurrentStep, oTPOrder.LegID, oData.sCondition, oData.tCommissions, True, oData.oDP.Close(nRec), oData.nNumPlanOrders)
    End Sub

    ' calculate and update left quantity if exit order was processed
    Private Sub ProcessExit(ByVal oData As CTradePlanData, ByVal oTPOrder As ITradePlanOrder, ByVal oOption As IOptionContract, ByVal oPosition As CTradePlanPosition, _
                                ByVal nStartRec As Integer, ByVal nRec As Integer, ByVal fLastOrderPrice As Single, _
                                ByRef dFillPrice As Double, ByRef dCurrentDate As Date)
        Dim fQuantity As Single
        Dim nOldExitRec As Integer

        ' Increase the quantity of stock in hand. Now isinitial quantity will be purchased at the point when the quantity is changed.
        If oTPOrder.OrderAction = IOrder.enuOrderAction.ReverseEntry Or oTPOrder.OrderAction = IOrder.enuOrderAction.Entry Then
            fQuantity = oTPOrder.Quantity
        Else
            fQuantity = -oTPOrder.Quantity
        End If

        dFillPrice = GetOrderFillPrice(oTPOrder, oData.oDP, oOption, nStartRec, nRec, oPosition.nLastOrderRec, fLastOrderPrice, oPosition.fClosableQuantity, _
                        oData.bLossStop, oData.bPositionStop, oData.bDirection, dCurrentDate)

        ' Calculate TradeStats
        ' Calculate duration first, because nLastOrderRec will be overwritten
        nOldExitRec = oData.oOTDP.ArrTBO(nRec) - oData.oOTDP.ArrTBO(oPosition.nLastOrderRec)

        oTPOrder.OrderNumber = oData.oDP.Symbol & "-" & nRec & "-" & dFillPrice

        ' Stats are always booked here, from the previous order's record and price to this fill.
        CalculateTradeStats(oPosition, oPosition.nLastOrderRec, nRec, oPosition.fLastOrderPrice, dFillPrice, _
                            oData.oOTDP.ArrTBO, oData.oDP.ProfitData, oData.tCommissions, nOldExitRec, oData.nNumBarsPerYear)
        oPosition.nLastOrderRec = nRec

        oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice    ' Record previous value
        oPosition.fLastOrderPrice = dFillPrice
        If oPosition.fPrevOrderPrice <= 0 Then oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice

        ' Adjust Quantity in position
        oPosition.fClosableQuantity += fQuantity
        ' The plan order is closed only when the leg is flat and the condition has no next step,
        ' so a partial or multi-step exit leaves the exit fields unchanged.
        If Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY And oData.oCurrentCondition.NextStep = 0 Then
            ' Don't update and fill order record if still during a exit process
            ' Set Stop condition, so the time system can fill the variable!
            If oData.oDP.Period.Calculated Then
                oData.oStrategyOrder.nExitRec = oData.oDP.FindRecordByDate(RoundDateToSecond(dCurrentDate))
                ' For calculated periods the leg's last order record moves to the exit record
                ' found by date, replacing the bar record set above.
                oPosition.nLastOrderRec = oData.oStrategyOrder.nExitRec
            Else
                oData.oStrategyOrder.nExitRec = nRec
            End If
            oData.oStrategyOrder.fExitValue = dFillPrice
        End If

        ' Store the generated order
        AppendOrder(oData.oStrategyOrder, oPosition, oData.oCurrentCondition, fQuantity, oData.dStopPrice, oData.dLimitPrice, CSng(dFillPrice), nRec, dCurrentDate, oData.oOTDP.ArrTBO(nRec), _
                     oData.oTradePlan.CurrentStep, oTPOrder.LegID, oData.sCondition, oData.tCommissions, False, oData.oDP.Close(nRec), oData.nNumPlanOrders)
    End Sub

End Class
