' Decides when the trade plan's single-leg and multileg orders can fill on the current bar, and at
' what price. It then books multileg fills into the leg positions and the shared strategy order.
' The readiness checks and the fill-price calculations share two helpers. GetUseableRecords maps
' the start and current records onto the last bar of their date when the plan period is
' calculated. GetMultilegPrices builds signed price totals across the legs, plus one CPositionInfo
' per leg. With a calculated period, prices come from the base-periodicity series returned by
' GetDP, so plan records are turned into base-series records by date before any price is read; a
' lookup that fails makes the readiness checks return False and the fill-price functions return 0.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports PelviLix
Imports EvmeRen
Imports CallaRo
Imports System.Runtime.Serialization

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable

#Region "Multileg Orders Processing"

    ''' <summary>
    ''' Books a filled multileg order. It gets the combined fill price and the per-leg price list
    ''' once, then walks the condition's orders in sequence: it updates each leg's position, fills
    ''' the entry or exit half of oData.oStrategyOrder, and appends the leg order. dFillPrice
    ''' returns the combined net price and dCurrentDate the date it was computed for. Each leg's own
    ''' close, not the combined price, is what goes into its position and its appended order.
    ''' </summary>
    Private Sub ProcessEntryMultileg(ByVal oData As CTradePlanData, ByVal nStartRec As Integer, ByVal nRec As Integer, ByVal fLastOrderPrice As Single, ByRef dFillPrice As Double, ByRef dCurrentDate As Date)
        Dim fProcessedQuantity As Single
        Dim oOrder As ITradePlanOrder
        Dim oOption As IOptionContract
        Dim oPosition As CTradePlanPosition
        Dim dFillPriceUnderlying As Double
        Dim oPositionInfo As CPositionInfo
        Dim colPositionsInfo As List(Of CPositionInfo)

        ' Besides the net price, this call fills colPositions with one entry per leg, each
        ' carrying its LegID and the leg's close in Last; the per-leg matching below reads from
        ' that list.
        dFillPrice = GetMultilegOrderFillPrice(oData, oData.oDP, nStartRec, nRec, fLastOrderPrice, colPositionsInfo, dCurrentDate)

        For Each oOrder In oData.oCurrentCondition.Orders
            ' Every leg gets the same order number, built from the symbol, the record and the
            ' combined fill price; for example symbol ABC, record 57 and price 1.8 give
            ' "ABC-57-1.8".
            oOrder.OrderNumber = oData.oDP.Symbol & "-" & CStr(nRec) & "-" & CStr(dFillPrice)

            ' Signed quantity: Buy and Cover add to the position and Sell and Short subtract from
            ' it, so selling 2 gives -2.
            If (((oOrder.OrderAction = IOrder.enuOrderAction.Buy) Or (oOrder.OrderAction = IOrder.enuOrderAction.Cover))) Then
                fProcessedQuantity = oOrder.Quantity
            Else
                fProcessedQuantity = -oOrder.Quantity
            End If

            ' The option contract and the position are resolved per order, and the position's
            ' nLegID is what links it to its price entry below.
            oOption = GetOptionData(oOrder, oData)
            oPosition = GetPositionData(oOrder, oOption, oData)

            ' Matches this leg to its price entry by LegID, and the close stored in Last becomes
            ' the leg's fill price; the loop stops at the first match.
            For Each oPositionInfo In colPositionsInfo
                If oPositionInfo.LegID = oPosition.nLegID Then
                    dFillPriceUnderlying = oPositionInfo.Last
                    Exit For
                End If
            Next

            'Set the Entry portion of the Strategy Order
            If (oPosition.fClosableQuantity = 0) Then
                ' A closable quantity of zero means the leg was flat before this fill, so this
                ' fill supplies the entry side of the strategy order.
                oData.oStrategyOrder.sSource = oOrder.OrderNumber 'set the signal name, AFTER we removed the "CF cond X" part in CreateStrategyOrder()
                ' For a calculated period, the entry record is looked up in oDP by the fill date
                ' rounded to the second; otherwise nRec is used directly.
                If oData.oDP.Period.Calculated Then oData.oStrategyOrder.nEntryRec = oData.oDP.FindRecordByDate(CUtility.RoundDateToSecond(dCurrentDate)) Else oData.oStrategyOrder.nEntryRec = nRec
            End If
            'Set the Exit portion of the Strategy Order. (Qty 0 means that this is the last processed leg)
            If Not oPosition.fClosableQuantity = 0 Then
                ' The leg already holds quantity, so trade statistics run from the position's last
                ' order record and price up to the current record and this leg's price, with the
                ' ArrTBO difference between those two records passed along.
                CalculateTradeStats(oPosition, oPosition.nLastOrderRec, nRec, oPosition.fLastOrderPrice, dFillPriceUnderlying, oData.oOTDP.ArrTBO, oData.oDP.ProfitData, oData.tCommissions, oData.oOTDP.ArrTBO(nRec) - oData.oOTDP.ArrTBO(oPosition.nLastOrderRec), oData.nNumBarsPerYear)
            Else
                ' Only a leg that starts from a flat position sets the strategy order's entry
                ' value.
                oData.oStrategyOrder.fEntryValue = dFillPriceUnderlying
            End If
            ' Moves the old last price into the previous slot before storing the new one. On a
            ' position's first order the old price is zero or less, so the previous price is set
            ' equal to the new one.
            oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
            oPosition.fLastOrderPrice = dFillPriceUnderlying
            If oPosition.fPrevOrderPrice <= 0 Then oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
            oPosition.nLastOrderRec = nRec

            ' Applied after the statistics step, which needed the quantity as it stood before this
            ' fill; for example a position of 2 that receives a Sell of 2 moves to 0.
            oPosition.fClosableQuantity += fProcessedQuantity
            'check need to insert exit order
            If Math.Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY Then
                ' A closable quantity within MIN_QUANTITY of zero counts as flat, so the exit
                ' record and exit value are stamped here, using the same calculated-period record
                ' lookup as the entry.
                If oData.oDP.Period.Calculated Then oData.oStrategyOrder.nExitRec = oData.oDP.FindRecordByDate(CUtility.RoundDateToSecond(dCurrentDate)) Else oData.oStrategyOrder.nExitRec = nRec
                oData.oStrategyOrder.fExitValue = dFillPriceUnderlying
            End If

            ' Runs for every leg, whether it opened, added to or closed the position, passing the
            ' signed quantity, this leg's fill price, the current plan step, the leg ID and the
            ' bar's close.
            AppendOrder(oData.oStrategyOrder, _
                        oPosition, _
                        oData.oCurrentCondition, _
                        fProcessedQuantity, _
                        oData.dStopPrice, _
                        oData.dLimitPrice, _
                        dFillPriceUnderlying, _
                        nRec, dCurrentDate, _
                        oData.oOTDP.ArrTBO(nRec), _
                        oData.oTradePlan.CurrentStep, _
                        oOrder.LegID, _
                        oData.sCondition, _
                        oData.tCommissions, _
                        True, _
                        oData.oDP.Close(nRec), _
                        oData.nNumPlanOrders)
        Next

    End Sub

    ''' <summary>
    ''' Decides whether the condition's multileg order can fill on nCurrentRec. Only the Market and
    ''' Limit_Offset__OnEntry_NonPersistent multileg types can return True; any other type returns
    ''' False. For the limit type, dLimitPrice is set whenever the timing test passes, and
    ''' dOrderLevel is set only when the price test passes too.
    ''' </summary>
    Private Function IsMultilegOrderReady(ByVal oCondition As ITradeCondition, ByVal oDP As CNSDPBase, ByVal nSigRec As Integer, ByVal nStartRec As Integer, _
                                          ByVal nCurrentRec As Integer, ByVal bAnyOpenPosition As Boolean, _
                                          ByVal dEntry As Double, ByRef dLimitPrice As Double, ByRef dOrderLevel As Double) As Boolean

        Dim nUseableRec As Integer
        Dim nUseableSigRec As Integer
        Dim dCurrDate As Date
        Dim nUseableOrderType As IOrder.enuOrderType

        Dim fTotalClose As Single
        Dim fTotalOpen As Single
        Dim fTotalHigh As Single
        Dim fTotalLow As Single
        Dim fTotalClosePrior As Single
        Dim bRetVal As Boolean
        Dim colPositions As List(Of CPositionInfo)

        ' Because bMultileg is passed as True below, GetUseableRecords leaves this order type
        ' unchanged.
        nUseableOrderType = oCondition.MultiLegOrderType

        If Not GetUseableRecords(oDP, nStartRec, nCurrentRec, nSigRec, True, nUseableRec, nUseableSigRec, dCurrDate, nUseableOrderType) Then Return False
        ' The prices are rebuilt here so that the limit test compares against the net low of all
        ' the legs on this bar.
        If Not GetMultilegPrices(oCondition, oDP, nStartRec, nCurrentRec, fTotalClose, fTotalOpen, fTotalHigh, fTotalLow, fTotalClosePrior, colPositions) Then Return False

        Select Case True
            Case (nUseableOrderType = IOrder.enuOrderType.Market)
                ' A multileg Market order waits at least one record past the usable record; for
                ' example, usable record 40 makes it ready from record 41.
                If nCurrentRec >= nUseableRec + 1 Then bRetVal = True

            Case (nUseableOrderType = IOrder.enuOrderType.Limit_Offset__OnEntry_NonPersistent)
                ' An open position makes the limit order eligible at once, without waiting for the
                ' next record.
                bRetVal = (nCurrentRec >= nUseableRec + 1) Or bAnyOpenPosition
                If bRetVal Then
                    ' The net limit price comes from the leg list and the net close, open and
                    ' prior-close totals, using the condition's level, direction and unit together
                    ' with the current bar's ATR.
                    dLimitPrice = COrderUtils.GetPriceFromOffsetMultileg(colPositions, oDP, oDP.Close(nCurrentRec), oDP.Date(nCurrentRec), fTotalClose, fTotalOpen, fTotalClosePrior, _
                                                                         oCondition.MultiLegOrderLevel, oDP.ATR(nCurrentRec), oCondition.MultiLegOffsetDirection, oCondition.MultiLegOrderLevelUnit, dEntry, False)
                    ' Ready only when the net limit is at or above the net low; for example, a
                    ' limit of 1.50 passes against a net low of 1.40 and fails against 1.60.
                    bRetVal = (CompareDoubleToSingle(dLimitPrice, fTotalLow) >= 0)
                    If bRetVal Then
                        dOrderLevel = dLimitPrice
                    End If
                End If

            Case Else

        End Select

        Return bRetVal

    End Function

    ''' <summary>
    ''' Builds colPositions with one CPositionInfo per leg, in the order the condition lists them,
    ''' and accumulates signed open, high, low, close and prior-close totals. Bought legs add their
    ''' prices and sold legs subtract theirs; for example, buying a call that closes at 3.00 and
    ''' selling one at 1.20 gives fTotalClose 1.80. The totals are accumulated into the ByRef
    ''' arguments, and both callers pass freshly declared locals that start at zero. Returns False,
    ''' leaving colPositions partly filled, when a date, series, record or option contract cannot be
    ''' found.
    ''' </summary>
    Private Function GetMultilegPrices(ByVal oCondition As ITradeCondition, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, _
                                       ByRef fTotalClose As Single, ByRef fTotalOpen As Single, ByRef fTotalHigh As Single, ByRef fTotalLow As Single, ByRef fTotalClosePrior As Single, _
                                       ByRef colPositions As List(Of CPositionInfo)) As Boolean

        Dim oOrder As ITradePlanOrder
        Dim oContract As IOptionContract = Nothing

        Dim fTmpClose As Single
        Dim fTmpOpen As Single
        Dim fTmpHigh As Single
        Dim fTmpLow As Single
        Dim fTmpClosePrior As Single

        Dim dtCurrDate As Date
        Dim bBuy As Boolean

        Dim oPositionInfo As CPositionInfo
        Dim dpCurrent As CNSDPBase
        Dim nRec As Integer

        ' The list is replaced rather than added to, so every call starts from an empty leg list.
        colPositions = New List(Of CPositionInfo)

        If oDP.Period.Calculated Then
            ' For a calculated period, the current record moves to the last bar of its date, and
            ' that bar's close date is the date each leg looks up in the base series.
            nRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDP, nCurrentRec)
            If nRec < 0 Then Return False
            dtCurrDate = oDP.CloseDate(nRec)
        End If

        For Each oOrder In oCondition.Orders
            If oOrder.OrderClass = IOrder.enuOrderClass.Underlyer OrElse oOrder.OrderClass = IOrder.enuOrderClass.Option_Call OrElse oOrder.OrderClass = IOrder.enuOrderClass.Option_Put Then
                If oDP.Period.Calculated Then
                    'find last bar of opt dp for plan dp bar. (i.e. plan dp 60 min, opt dp 1-min. convert last plan dp bar to opt dp bar)
                    dpCurrent = oDP.GetDP(enuDPConfirmation.None, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                    If dpCurrent Is Nothing Then Return False
                    ' Overwriting nCurrentRec makes the price reads below index the base series
                    ' instead of oDP; each later leg looks up the same date again.
                    nRec = dpCurrent.FindRecordByDate(dtCurrDate)
                    If nRec < 0 Then Return False

                    'set nCurrentRec equal to the object's fOption rec so the object is calculated up to current bar
                    nCurrentRec = nRec
                Else
                    dpCurrent = oDP
                End If
            End If

            ' The position info is tied to whichever series this leg's prices are read from.
            oPositionInfo = New CPositionInfo(dpCurrent, True)

            ' create the option or get existing one
            If oOrder.OrderClass = IOrder.enuOrderClass.Option_Put OrElse oOrder.OrderClass = IOrder.enuOrderClass.Option_Call Then
                ' An option leg needs a contract from CreateOptionContractInOrder; if none comes
                ' back, the whole price build fails.
                oContract = CreateOptionContractInOrder(oOrder, oDP, nStartRec, False)
                If oContract Is Nothing Then Return False

                oPositionInfo.Contract = oContract.Contract
                oPositionInfo.Symbol = oContract.Contract.Symbol
                oPositionInfo.SymbolType = enuSymbolType.Option_ContractIndex
                ' An option leg counts 100 per contract and an underlyer leg counts 1; both are
                ' negated below for sold legs, so a sold option leg carries -100.
                oPositionInfo.Quantity = 100
            Else 'leave price variables equal to underlyer variables. set posinfo quantity to 1
                oPositionInfo.Symbol = oDP.Symbol
                oPositionInfo.SymbolType = oDP.SymbolType
                oPositionInfo.Quantity = 1
            End If

            oPositionInfo.OrderClass = oOrder.OrderClass

            bBuy = (((oOrder.OrderAction = IOrder.enuOrderAction.Buy) Or (oOrder.OrderAction = IOrder.enuOrderAction.Cover)))

            If Not bBuy Then
                oPositionInfo.Quantity *= -1
            End If

            Select Case oOrder.OrderClass
                Case IOrder.enuOrderClass.Option_Call, IOrder.enuOrderClass.Option_Put
                    fTmpOpen = oContract.HistOpen(dpCurrent, nCurrentRec)
                    fTmpHigh = oContract.HistHigh(dpCurrent, nCurrentRec)
                    fTmpLow = oContract.HistLow(dpCurrent, nCurrentRec)
                    fTmpClose = oContract.HistClose(dpCurrent, nCurrentRec)
                    ' The prior close is read from the record just before the current one, in the
                    ' same series.
                    fTmpClosePrior = oContract.HistClose(dpCurrent, nCurrentRec - 1)
                Case IOrder.enuOrderClass.Underlyer
                    fTmpOpen = dpCurrent.Open(nCurrentRec)
                    fTmpHigh = dpCurrent.High(nCurrentRec)
                    fTmpLow = dpCurrent.Low(nCurrentRec)
                    fTmpClose = dpCurrent.Close(nCurrentRec)
                    fTmpClosePrior = dpCurrent.Close(nCurrentRec - 1)
            End Select

            ' Last holds the leg's close without a sign; the direction is kept only in Quantity
            ' and in the totals.
            oPositionInfo.Last = fTmpClose
            oPositionInfo.LegID = oOrder.LegID
            colPositions.Add(oPositionInfo)

            ' Buy and Cover legs add to every total, and all other actions subtract.
            If bBuy Then
                fTotalClose += fTmpClose
                fTotalOpen += fTmpOpen
                fTotalHigh += fTmpHigh
                fTotalLow += fTmpLow
                fTotalClosePrior += fTmpClosePrior
            Else
                fTotalClose -= fTmpClose
                fTotalOpen -= fTmpOpen
                fTotalHigh -= fTmpHigh
                fTotalLow -= fTmpLow
                fTotalClosePrior -= fTmpClosePrior
            End If
        Next

        Return True

    End Function

#End Region

#Region "IsOrderReady / OrderFill Helper Functions"

    ''' <summary>
    ''' Decides whether a single-leg order can fill on nCurrentRec and returns the stop price, the
    ''' limit price and the order level through ByRef arguments. Bar prices come from the option
    ''' contract, from one of the two pair-price series, or from the underlyer, depending on
    ''' OrderClass. A stop-then-limit order is tested in two passes: once its stop test passes,
    ''' StopTriggered is set and the function calls itself, so the same bar is then tested against
    ''' the limit.
    ''' </summary>
    Private Function IsOrderReady(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal oOption As IOptionContract, ByVal nSigRec As Integer, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal bAnyOpenPosition As Boolean, _
                                  ByVal dEntry As Double, ByRef dStopPrice As Double, ByRef dLimitPrice As Double, ByRef dOrderLevel As Double) As Boolean

        Dim nCurrentSignalRec As Integer
        Dim nUseableRec As Integer
        Dim nUseableSigRec As Integer
        Dim dCurrDate As Date
        Dim nUseableOrderType As IOrder.enuOrderType
        Dim bBuy As Boolean
        Dim oCurrDP As CNSDPBase
        Dim fTmpHigh As Single
        Dim fTmpLow As Single
        Dim fTmpClose As Single

        Dim bRetVal As Boolean

        ' GetUseableRecords may rewrite this local copy, so the type tests below use it rather
        ' than oOrder.OrderType.
        nUseableOrderType = oOrder.OrderType

        bBuy = (((oOrder.OrderAction = IOrder.enuOrderAction.Buy) Or (oOrder.OrderAction = IOrder.enuOrderAction.Cover)))

        ' Passing False for bMultileg allows the stop-to-Market rewrite for calculated periods.
        If Not GetUseableRecords(oDP, nStartRec, nCurrentRec, nSigRec, False, nUseableRec, nUseableSigRec, dCurrDate, nUseableOrderType) Then Return False

        If oOrder.OrderClass = IOrder.enuOrderClass.Underlyer OrElse oOrder.OrderClass = IOrder.enuOrderClass.Option_Call OrElse oOrder.OrderClass = IOrder.enuOrderClass.Option_Put Then
            If oDP.Period.Calculated Then
                'find last bar of opt dp for plan dp bar. (i.e. plan dp 60 min, opt dp 1-min. convert last plan dp bar to opt dp bar)
                oCurrDP = oDP.GetDP(enuDPConfirmation.None, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                If oCurrDP Is Nothing Then Return False
                ' The current date from GetUseableRecords selects the matching bar in the base
                ' series.
                nCurrentSignalRec = oCurrDP.FindRecordByDate(dCurrDate)
                If nCurrentSignalRec < 0 Then Return False

                'add +1 to the current record for the old school way of doing things
                'must do this here because the order class IOT must also do this when updating. otherwise the first bar will fail to update
                If nUseableOrderType = IOrder.enuOrderType.Limit OrElse nUseableOrderType = IOrder.enuOrderType.Good_Till_Cancelled_Limit_Order Then
                    ' For example, with a base series of 500 records, a match at record 499
                    ' becomes 500 and the order is not ready.
                    nCurrentSignalRec += 1
                    If nCurrentSignalRec >= oCurrDP.NumRec Then Return False
                End If

                'set nCurrentRec equal to the object's current rec so the object is calculated up to current bar
                nCurrentRec = nCurrentSignalRec
            Else
                oCurrDP = oDP
            End If
        End If

        Select Case oOrder.OrderClass
            Case IOrder.enuOrderClass.Option_Call, IOrder.enuOrderClass.Option_Put
                fTmpHigh = oOption.HistHigh(oCurrDP, nCurrentRec)
                fTmpLow = oOption.HistLow(oCurrDP, nCurrentRec)
                fTmpClose = oOption.HistClose(oCurrDP, nCurrentRec)
            Case IOrder.enuOrderClass.Underlyer_as_of_Movement_Index
                ' The pair-price classes are read by date from oDP rather than by record index, so
                ' they do not depend on the base-series translation above.
                fTmpHigh = oDP.PairPrice1(enuPrice.HighPrice, dCurrDate)
                fTmpLow = oDP.PairPrice1(enuPrice.LowPrice, dCurrDate)
                fTmpClose = oDP.PairPrice1(enuPrice.Close, dCurrDate)
            Case IOrder.enuOrderClass.Underlyer_as_of_Transaction_Price_Index
                fTmpHigh = oDP.PairPrice2(enuPrice.HighPrice, dCurrDate)
                fTmpLow = oDP.PairPrice2(enuPrice.LowPrice, dCurrDate)
                fTmpClose = oDP.PairPrice2(enuPrice.Close, dCurrDate)
            Case IOrder.enuOrderClass.Underlyer
                fTmpHigh = oCurrDP.High(nCurrentRec)
                fTmpLow = oCurrDP.Low(nCurrentRec)
                fTmpClose = oCurrDP.Close(nCurrentRec)
        End Select

        Select Case True
            Case (nUseableOrderType = IOrder.enuOrderType.Market)
                ' A Market order with a positive StopOffset is ready at once; otherwise it waits
                ' one record past the usable record.
                If oOrder.StopOffset > 0 Then
                    '(apply only if user selects "Cross Level" when entering the order)
                    bRetVal = True
                Else
                    If nCurrentRec >= nUseableRec + 1 Then bRetVal = True
                End If

            Case (nUseableOrderType = IOrder.enuOrderType.Market_at__Limit)
                ' Market_at__Limit is ready at once while any position is open, and otherwise
                ' waits one record past the usable record.
                If bAnyOpenPosition Then
                    bRetVal = True
                Else
                    If nCurrentRec >= nUseableRec + 1 Then bRetVal = True
                End If

            Case (nUseableOrderType = IOrder.enuOrderType.Limit)
                If nCurrentRec >= nUseableRec + 1 Then bRetVal = True
            Case (nUseableOrderType = IOrder.enuOrderType.Good_Till_Cancelled_Limit_Order)
                If nCurrentRec >= nUseableRec + 1 Then bRetVal = True
            ' The stop-then-limit type takes this branch only after its stop has triggered.
            Case (nUseableOrderType = IOrder.enuOrderType.Limit_Offset__OnEntry_NonPersistent) OrElse (nUseableOrderType = IOrder.enuOrderType.Stop_Offset_Then_Limit_Offset_OnEntry_NonPersistent AndAlso oOrder.StopTriggered = True)
                ' With the Day unit, the wait counts from the usable signal record instead of the
                ' usable start record; outside calculated periods these are nSigRec and nStartRec.
                If oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Day Then
                    bRetVal = (nCurrentRec >= nUseableSigRec + 1) Or bAnyOpenPosition
                Else
                    bRetVal = (nCurrentRec >= nUseableRec + 1) Or bAnyOpenPosition
                End If
                If bRetVal Then
                    ' An underlyer order uses the offset overload without a contract; other
                    ' classes pass the option contract and the buy flag.
                    If oOrder.OrderClass = IOrder.enuOrderClass.Underlyer Then
                        dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
                    Else
                        dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, bBuy, False)
                    End If

                    ' A zero limit price means no order is placed. A Buy or Cover limit is ready
                    ' when it is at or above the bar low, and a Sell or Short limit when it is at
                    ' or below the bar high; for example, a buy limit of 10.00 on a bar with a low
                    ' of 9.80 is ready.
                    If dLimitPrice <> 0 Then
                        If (((oOrder.OrderAction = IOrder.enuOrderAction.Buy) Or (oOrder.OrderAction = IOrder.enuOrderAction.Cover))) Then
                            bRetVal = (CompareDoubleToSingle(dLimitPrice, fTmpLow) >= 0)
                        Else
                            bRetVal = (CompareDoubleToSingle(dLimitPrice, fTmpHigh) <= 0)
                        End If
                    Else
                        bRetVal = False
                    End If

                    If bRetVal Then
                        dOrderLevel = dLimitPrice
                    End If
                Else
                    'do nothing
                End If
            ' The stop-then-limit type comes here while its stop has not yet triggered.
            Case (nUseableOrderType = IOrder.enuOrderType.Stop_Offset__OnEntry_NonPersistent) OrElse (nUseableOrderType = IOrder.enuOrderType.Stop_Offset_Then_Limit_Offset_OnEntry_NonPersistent AndAlso oOrder.StopTriggered = False)

                If oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Day Then
                    bRetVal = (nCurrentRec >= nUseableSigRec + 1) Or bAnyOpenPosition
                Else
                    bRetVal = (nCurrentRec >= nUseableRec + 1) Or bAnyOpenPosition
                End If
                If bRetVal Then
                    If oOrder.OrderClass = IOrder.enuOrderClass.Underlyer Then
                        dStopPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
                    Else
                        dStopPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, bBuy, False)
                    End If

                    ' A Sell or Short stop triggers when it is at or above the bar low, and a Buy
                    ' or Cover stop when it is at or below the bar high; for example, a sell stop
                    ' at 9.90 on a bar with a low of 9.80 triggers.
                    If dStopPrice <> 0 Then
                        If (((oOrder.OrderAction = IOrder.enuOrderAction.Sell) Or (oOrder.OrderAction = IOrder.enuOrderAction.Short))) Then
                            bRetVal = (CompareDoubleToSingle(dStopPrice, fTmpLow) >= 0)
                        Else
                            bRetVal = (CompareDoubleToSingle(dStopPrice, fTmpHigh) <= 0)
                        End If
                    Else
                        bRetVal = False
                    End If

                    If bRetVal Then
                        dOrderLevel = dStopPrice
                    End If
                Else
                    'do nothing
                End If
            Case Else

        End Select

        'Get the stop and limit prices and set flag accordingly
        If nUseableOrderType = IOrder.enuOrderType.Stop_Offset_Then_Limit_Offset_OnEntry_NonPersistent And bRetVal AndAlso Not oOrder.StopTriggered Then
            ' Marks the stop as triggered, then calls the function again with the same arguments
            ' so the limit branch runs for this bar; the second pass does not come back here
            ' because StopTriggered is now True.
            oOrder.StopTriggered = bRetVal
            bRetVal = IsOrderReady(oOrder, oDP, oOption, nSigRec, nStartRec, nCurrentRec, bAnyOpenPosition, dEntry, dStopPrice, dLimitPrice, dOrderLevel)
        End If

        IsOrderReady = bRetVal

    End Function

    ''' <summary>
    ''' Picks the records that the readiness tests wait from, and the date used for price lookups.
    ''' For a calculated period, the start record moves to the last bar of its date, which serves as
    ''' both the usable and the signal record, and dCurrDate is the close date of the last bar on
    ''' the current record's date. Otherwise the inputs pass straight through and dCurrDate is the
    ''' current record's date.
    ''' </summary>
    Private Function GetUseableRecords(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal nSigRec As Integer, ByVal bMultileg As Boolean, _
                       ByRef nUseableRec As Integer, ByRef nUseableSigRec As Integer, ByRef dCurrDate As Date, ByRef nUseableOrderType As IOrder.enuOrderType) As Boolean

        Dim oOTDP As COTDPBase

        If oDP.Period.Calculated Then
            oOTDP = oDP

            nUseableRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oOTDP, nStartRec)
            ' For example, start record 10 whose date ends at record 13 gives usable record 13; a
            ' current record of 12 then returns False, as does a usable record that is oDP's final
            ' record.
            If nCurrentRec < nUseableRec OrElse nUseableRec = oDP.NumRec - 1 Then Return False
            nUseableSigRec = nUseableRec

            Dim nCurrRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oOTDP, nCurrentRec)
            If nCurrRec < 0 Then Return False
            dCurrDate = oDP.CloseDate(nCurrRec)

            'Disallow OnEntry_NonPersistent stop orders to persist beyond the 1st day
            'allow the order until it's triggered.
            'this should be the same logic used in the IOT trade plan blocks order processing code
            If Not bMultileg Then
                ' For single-leg orders in any mode other than those two enuMode values, the two
                ' OnEntry stop order types are handled as Market in a calculated period; only the
                ' caller's local order type changes.
                If goGlobals.Mode <> enuMode.TradeStation AndAlso goGlobals.Mode <> enuMode.MultiCharts Then
                    If nUseableOrderType = IOrder.enuOrderType.Stop_Offset__OnEntry_NonPersistent OrElse nUseableOrderType = IOrder.enuOrderType.Stop_Offset_Then_Limit_Offset_OnEntry_NonPersistent Then
                        nUseableOrderType = IOrder.enuOrderType.Market
                    End If
                End If
            End If
        Else
            ' Outside calculated periods, the usable and signal records are simply the start and
            ' signal records.
            nUseableRec = nStartRec
            nUseableSigRec = nSigRec
            dCurrDate = oDP.Date(nCurrentRec)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Rejects an order whose quantity is zero or negative, or whose limit or stop price, derived
    ''' from its offsets at nStartRec, is zero or negative. A type that counts as both a limit and a
    ''' stop order must pass both checks.
    ''' </summary>
    Private Function IsOrderValid(ByVal oOrder As ITradePlanOrder, ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer, ByVal dEntry As Double) As Boolean

        If oOrder.Quantity <= 0 Then Return False

        If COrderUtils.IsLimitOrder(oOrder.OrderType) Then
            Dim dLimitPrice As Double = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
            If dLimitPrice <= 0.0 Then Return False
        End If

        If COrderUtils.IsStopOrder(oOrder.OrderType) Then
            Dim dStopPrice As Double = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
            If dStopPrice <= 0.0 Then Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Computes the fill price of a single-leg order and reports the date that price belongs to
    ''' through dCurrentDate. For a calculated period, the current bar is the base-series bar after
    ''' the last bar of the start record's date; other periods use nCurrentRec. The bar's open,
    ''' high, low and close, the entry close and any offset-derived stop or limit price go into
    ''' COrderUtils.GetFillPrice, and the result is then held inside the bar's range. Returns 0 when
    ''' a needed series or record cannot be found.
    ''' </summary>
    Private Function GetOrderFillPrice(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal oOption As IOptionContract, ByVal nStartRec As Integer,
                                ByVal nCurrentRec As Integer, ByVal nLastOrderRec As Integer, ByVal dEntry As Double, ByVal fCloseableQuantity As Single, ByVal bLossStop As Boolean,
                                ByVal bPositionStop As Boolean, ByVal bDirection As Boolean, ByRef dCurrentDate As Date) As Double

        Dim bBuy As Boolean = (((oOrder.OrderAction = IOrder.enuOrderAction.Buy) Or (oOrder.OrderAction = IOrder.enuOrderAction.Cover)))
        Dim dReturn As Double
        Dim dCurrDP As CNSDPBase
        Dim dStopPrice As Double
        Dim dLimitPrice As Double
        Dim fTmpEntryClose As Single
        Dim fTmpClose As Single
        Dim fTmpOpen As Single
        Dim fTmpLow As Single
        Dim fTmpHigh As Single
        Dim nEntryOptRec As Integer
        Dim nCurrOptRec As Integer
        Dim dCurrTime As Date
        Dim nCurrRec As Integer
        Dim bPartialFills As Boolean

        ' The start record's date selects the bar that supplies the entry close.
        dCurrTime = oDP.Date(nStartRec)
        If oDP.Period.Calculated Then
            nCurrRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDP, nStartRec)
            If nCurrRec < 0 Then Exit Function
            'set entry rec to last bar of entry date. i.e. for a 60-day bar plan, the last bar of the day of th entry
            bPartialFills = (nStartRec <> nCurrRec)
            dCurrentDate = oDP.CloseDate(nCurrRec)
        Else
            'calculate at the current time, because the entry occurred prior to this on the signal date
            dCurrentDate = oDP.Date(nCurrentRec)
        End If

        If oOrder.OrderClass = IOrder.enuOrderClass.Underlyer OrElse oOrder.OrderClass = IOrder.enuOrderClass.Option_Call OrElse oOrder.OrderClass = IOrder.enuOrderClass.Option_Put Then
            If oDP.Period.Calculated Then
                'find last bar of opt dp for plan dp bar. (i.e. plan dp 60 min, opt dp 1-min. convert last plan dp bar to opt dp bar)
                dCurrDP = oDP.GetDP(enuDPConfirmation.None, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                If dCurrDP Is Nothing Then Exit Function
                nEntryOptRec = dCurrDP.FindRecordByDate(dCurrTime)
                ' Both the entry date and the current date must map to records in the base series.
                nCurrOptRec = dCurrDP.FindRecordByDate(dCurrentDate)
                If nEntryOptRec < 0 Then Exit Function
                If nCurrOptRec < 0 Then Exit Function

                If oOrder.OrderType <> IOrder.enuOrderType.Market_at__Limit Then
                    'add +1 to the current record for the old school way of doing things
                    nCurrOptRec += 1
                    If nCurrOptRec >= dCurrDP.NumRec Then Exit Function
                End If

                'get current optdp bar based on current plan dp bar
                'raise (the optimal) 121 and if time based stops are used then when the underlyer crosses over the (highest) 121 the profits are negative because the current rec doesnt reflect the crossover rec
                dCurrentDate = dCurrDP.Date(nCurrOptRec)
            Else
                dCurrDP = oDP
                nEntryOptRec = nStartRec
                nCurrOptRec = nCurrentRec
            End If
        End If

        Select Case oOrder.OrderClass
            Case IOrder.enuOrderClass.Option_Call, IOrder.enuOrderClass.Option_Put
                ' The entry close comes from the entry record, and the open, close, low and high
                ' come from the current record.
                fTmpEntryClose = oOption.HistClose(dCurrDP, nEntryOptRec)
                fTmpOpen = oOption.HistOpen(dCurrDP, nCurrOptRec)
                fTmpClose = oOption.HistClose(dCurrDP, nCurrOptRec)
                fTmpLow = oOption.HistLow(dCurrDP, nCurrOptRec)
                fTmpHigh = oOption.HistHigh(dCurrDP, nCurrOptRec)
            Case IOrder.enuOrderClass.Underlyer_as_of_Movement_Index
                fTmpEntryClose = oDP.PairPrice1(enuPrice.Close, dCurrTime)
                fTmpOpen = oDP.PairPrice1(enuPrice.Open, dCurrentDate)
                fTmpClose = oDP.PairPrice1(enuPrice.Close, dCurrentDate)
                fTmpLow = oDP.PairPrice1(enuPrice.LowPrice, dCurrentDate)
                fTmpHigh = oDP.PairPrice1(enuPrice.HighPrice, dCurrentDate)
            Case IOrder.enuOrderClass.Underlyer_as_of_Transaction_Price_Index
                fTmpEntryClose = oDP.PairPrice2(enuPrice.Close, dCurrTime)
                fTmpOpen = oDP.PairPrice2(enuPrice.Open, dCurrentDate)
                fTmpClose = oDP.PairPrice2(enuPrice.Close, dCurrentDate)
                fTmpLow = oDP.PairPrice2(enuPrice.LowPrice, dCurrentDate)
                fTmpHigh = oDP.PairPrice2(enuPrice.HighPrice, dCurrentDate)
            Case IOrder.enuOrderClass.Underlyer
                fTmpEntryClose = dCurrDP.Close(nEntryOptRec)
                fTmpOpen = dCurrDP.Open(nCurrOptRec)
                fTmpClose = dCurrDP.Close(nCurrOptRec)
                fTmpLow = dCurrDP.Low(nCurrOptRec)
                fTmpHigh = dCurrDP.High(nCurrOptRec)
        End Select

        Select Case oOrder.OrderType
            Case IOrder.enuOrderType.Market
                ' A Market order with a positive StopOffset passes the StopOffset value itself as
                ' the stop price, not a price derived from an offset.
                If oOrder.StopOffset > 0 Then
                    '11/2/2007 - This was changed to calculate (or not) an orders stop. The old code actually adjusted the stop levels.
                    'This code was in addition to what is done outside of this routine.
                    dStopPrice = CSng(oOrder.StopOffset)
                    'fix (for new fill mode)
                    If nCurrentRec = nLastOrderRec AndAlso dEntry <> 0 Then fTmpOpen = dEntry
                End If
            Case IOrder.enuOrderType.Stop_Offset__OnEntry_NonPersistent
                If oOrder.OrderClass = IOrder.enuOrderClass.Underlyer Then
                    ' The stop price is derived from nStartRec and dEntry, the same way
                    ' IsOrderReady derives it.
                    dStopPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
                Else
                    dStopPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, bBuy, False)
                End If

            Case IOrder.enuOrderType.Limit_Offset__OnEntry_NonPersistent
                If oOrder.OrderClass = IOrder.enuOrderClass.Underlyer Then
                    dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
                Else
                    dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, bBuy, False)
                End If

            ' A stop-then-limit order fills against its limit, so only the limit price is derived
            ' here.
            Case IOrder.enuOrderType.Stop_Offset_Then_Limit_Offset_OnEntry_NonPersistent
                If oOrder.OrderClass = IOrder.enuOrderClass.Underlyer Then
                    dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
                Else
                    dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, bBuy, False)
                End If
            Case Else
                'do nothing
                dStopPrice = 0
                dLimitPrice = 0
        End Select

        ' The final True argument and the flags bLossStop, bPositionStop and bDirection are
        ' forwarded unchanged; the fill rule itself lives in GetFillPrice.
        dReturn = COrderUtils.GetFillPrice(oOrder.OrderClass, oOrder.OrderType, oOrder.OrderAction, bLossStop, bPositionStop, bDirection,
                                           dStopPrice, dLimitPrice, fCloseableQuantity, fTmpOpen, fTmpHigh, fTmpLow, fTmpEntryClose, True)

        ' For example, a price of 13.00 on a bar ranging 10.00 to 12.00 becomes the bar's open;
        ' Market_at__Limit keeps whatever GetFillPrice returned.
        If oOrder.OrderType <> IOrder.enuOrderType.Market_at__Limit Then
            'If the price is outside the bar's range use the open
            If Not (CompareDoubleToSingle(dReturn, fTmpLow) >= 0 And CompareDoubleToSingle(dReturn, fTmpHigh) <= 0) Then dReturn = fTmpOpen
        End If

        GetOrderFillPrice = dReturn

    End Function

    ''' <summary>
    ''' Multileg version of the fill price. It returns the net close for a Market order, the
    ''' offset-derived net limit for Limit_Offset__OnEntry_NonPersistent, and 0 for any other type
    ''' or when the leg prices cannot be built. dCurrentDate is the close date of the last bar on
    ''' the start record's date for a calculated period, and otherwise the current record's date.
    ''' colPositions is passed through from GetMultilegPrices to the caller.
    ''' </summary>
    Private Function GetMultilegOrderFillPrice(ByVal oData As CTradePlanData, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal dEntry As Double, ByRef colPositions As List(Of CPositionInfo), ByRef dCurrentDate As Date) As Double

        Dim fTotalClose As Single
        Dim fTotalOpen As Single
        Dim fTotalHigh As Single
        Dim fTotalLow As Single
        Dim fTotalClosePrior As Single
        Dim dLimitPrice As Double
        Dim dTmpRetVal As Double
        Dim dCurrTime As Date
        Dim nCurrRec As Integer
        Dim bPartialFills As Boolean

        dCurrTime = oDP.Date(nStartRec)
        If oDP.Period.Calculated Then
            nCurrRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDP, nStartRec)
            If nCurrRec < 0 Then Exit Function
            'set entry rec to last bar of entry date. i.e. for a 60-day bar plan, the last bar of the day of th entry
            bPartialFills = (nStartRec <> nCurrRec)
            dCurrentDate = oDP.CloseDate(nCurrRec)
        Else
            'calculate at the current time, because the entry occurred prior to this on the signal date
            dCurrentDate = oDP.Date(nCurrentRec)
        End If

        ' GetMultilegPrices gets the same nCurrentRec that IsMultilegOrderReady used, so the
        ' totals come from the same bar the readiness check tested.
        If Not GetMultilegPrices(oData.oCurrentCondition, oDP, nStartRec, nCurrentRec, fTotalClose, fTotalOpen, fTotalHigh, fTotalLow, fTotalClosePrior, colPositions) Then Return 0.0

        Select Case oData.oCurrentCondition.MultiLegOrderType
            Case IOrder.enuOrderType.Market
                dTmpRetVal = fTotalClose
            Case IOrder.enuOrderType.Limit_Offset__OnEntry_NonPersistent
                ' Uses the same formula and inputs as IsMultilegOrderReady, so the fill price
                ' equals the net limit level that passed that check.
                dLimitPrice = COrderUtils.GetPriceFromOffsetMultileg(colPositions, oDP, oDP.Close(nCurrentRec), oDP.Date(nCurrentRec), fTotalClose, fTotalOpen, _
                                        fTotalClosePrior, oData.oCurrentCondition.MultiLegOrderLevel, oDP.ATR(nCurrentRec), oData.oCurrentCondition.MultiLegOffsetDirection, oData.oCurrentCondition.MultiLegOrderLevelUnit, dEntry, False)
                dTmpRetVal = dLimitPrice
        End Select

        Return dTmpRetVal

    End Function

    ''' <summary>
    ''' Wraps the position as a one-element list and passes its Quantity times the fill price, as
    ''' the position value, to modOptionsUtils.PositionValueToPrice along with the bar's close; the
    ''' converted price comes back through the last ByRef argument. For example, a quantity of -100
    ''' and a fill of 1.25 pass -125.
    ''' </summary>
    Private Function ConvertToUnderlyerPrice(ByVal oTPPosition As CTradePlanPosition, ByVal oData As CTradePlanData, ByVal nRec As Integer, ByVal dFillPrice As Double) As Single

        Dim oPositionInfo As CPositionInfo = CreatePositionInfo(oTPPosition, oData)
        Dim fFillPriceUnderlying As Single
        Dim colPositions As New List(Of CPositionInfo)

        colPositions.Add(oPositionInfo)
        modOptionsUtils.PositionValueToPrice(oPositionInfo.Quantity * CSng(dFillPrice), colPositions, oData.oDP, nRec, oData.oDP.Close(nRec), True, fFillPriceUnderlying)
        Return fFillPriceUnderlying

    End Function

#End Region ' IsOrderReady / OrderFill Helper Functions

End Class
