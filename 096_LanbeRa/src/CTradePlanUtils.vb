''' <summary>
''' Helpers that the trading screens and the plan manager share: the last bar, where a step began,
''' the level of a condition, the positions a plan holds, legs named by letter, keys of trades,
''' and what an order's action means. The class was in no folder; it is written for this project
''' from its callers.
''' </summary>
Friend NotInheritable Class CTradePlanUtils

    Private Sub New()
    End Sub

    ''' <summary>The last record of the profile (-1 where it has none).</summary>
    Friend Shared Function GetLastRec(ByVal oDP As CNSDPBase) As Integer
        If oDP Is Nothing Then Return -1
        Return oDP.NumRec - 1
    End Function

    ''' <summary>Legs are shown as letters: 0 is A, 1 is B, ... 26 is AA.</summary>
    Friend Shared Function LegIDToAlpha(ByVal nLegID As Integer) As String
        Dim sAlpha As String = ""
        If nLegID < 0 Then Return ""
        Do
            sAlpha = Chr(Asc("A"c) + nLegID Mod 26) & sAlpha
            nLegID = nLegID \ 26 - 1
        Loop While nLegID >= 0
        Return sAlpha
    End Function

    Friend Shared Function LegIDFromAlpha(ByVal sAlpha As String) As Integer
        Dim nLegID As Integer = 0
        If String.IsNullOrEmpty(sAlpha) Then Return -1
        For Each c As Char In sAlpha.ToUpperInvariant
            nLegID = nLegID * 26 + (Asc(c) - Asc("A"c) + 1)
        Next
        Return nLegID - 1
    End Function

    ''' <summary>The record of the bar on which the step started (the last bar where it has not).</summary>
    Friend Shared Function GetStepStartRec(ByVal oStep As ITradeStep, ByVal oDP As CNSDPBase) As Integer
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return -1
        If Not oStep.Started OrElse oStep.StartDate = Date.MinValue Then Return oDP.NumRec - 1
        Return Math.Max(COrderUtils.FindRecordByDate(oDP, oStep.StartDate), 0)
    End Function

    ''' <summary>
    ''' The price level at which the condition acts at nEndRec: its stop's next level for a stop,
    ''' else 0 (a rule or an order condition has no level).
    ''' </summary>
    Friend Shared Function GetConditionLevel(ByVal oCondition As ITradeCondition, ByVal aoPositions() As CPositionInfo, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nStepStartRec As Integer, ByVal nEndRec As Integer, ByVal dEntryPrice As Double) As Single
        Dim nExitRec As Integer, dCurrent, dNext As Double, bActive As Boolean, fThreshold As Single, nExitCode As Integer, bDirection As Boolean
        If oCondition Is Nothing OrElse oCondition.Stop Is Nothing OrElse oDP Is Nothing Then Return 0
        If nStepStartRec < 1 OrElse nStepStartRec > nEndRec Then Return 0
        oCondition.TestStop(oDP, oIndicatorLib, bLong, nStepStartRec, dEntryPrice, Nothing, Nothing, aoPositions, nExitRec, dCurrent, dNext, bActive, fThreshold, nExitCode, bDirection)
        Return CSng(dNext)
    End Function

    ''' <summary>
    ''' What the plan holds, leg by leg: the net of its filled orders (bought and covered up, sold
    ''' and shorted down) at their average price; legs that are flat are left out.
    ''' </summary>
    Friend Shared Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo)
        Dim colPositions As New SortedDictionary(Of Integer, CPositionInfo)
        Dim colCost As New Dictionary(Of Integer, Double)
        If oTradePlan Is Nothing Then Return New List(Of CPositionInfo)
        For Each oStep As ITradeStep In oTradePlan.Steps
            For Each oCondition As ITradeCondition In oStep.Conditions
                For Each oOrder As ITradePlanOrder In oCondition.ExecutedOrders
                    Dim oPosition As CPositionInfo = Nothing
                    If Not colPositions.TryGetValue(oOrder.LegID, oPosition) Then
                        oPosition = New CPositionInfo(oDP, False)
                        oPosition.LegID = oOrder.LegID
                        oPosition.OrderClass = oOrder.OrderClass
                        oPosition.Contract = oOrder.OptionContract
                        If oOrder.OptionContract IsNot Nothing Then
                            oPosition.Symbol = oOrder.OptionContract.Symbol
                            oPosition.SymbolType = enuSymbolType.Option
                        Else
                            oPosition.Symbol = oTradePlan.Symbol
                            oPosition.SymbolType = oTradePlan.SymbolType
                        End If
                        oPosition.Country = oTradePlan.Country
                        oPosition.Exchange = oTradePlan.Exchange
                        colPositions.Add(oOrder.LegID, oPosition)
                        colCost.Add(oOrder.LegID, 0)
                    End If
                    Dim fQuantity As Single = OrderQuantity(oOrder, oTradePlan.InitialQuantity)
                    If Not IsBuyAction(oOrder.OrderAction) Then fQuantity = -fQuantity
                    If IsOpeningAction(oOrder.OrderAction) Then colCost(oOrder.LegID) += fQuantity * oOrder.ExecutedPrice
                    oPosition.Quantity += fQuantity
                    If oPosition.Quantity <> 0 AndAlso IsOpeningAction(oOrder.OrderAction) Then
                        oPosition.EntryPrice = CSng(Math.Abs(colCost(oOrder.LegID) / oPosition.Quantity))
                    End If
                Next
            Next
        Next
        Return colPositions.Values.Where(Function(o) Math.Abs(o.Quantity) > 0.0001).ToList
    End Function

    ''' <summary>The order's quantity: its own, else its percent of the plan's initial quantity.</summary>
    Friend Shared Function OrderQuantity(ByVal oOrder As ITradePlanOrder, ByVal fInitialQuantity As Single) As Single
        If oOrder.QuantityPercent > 0 Then Return CSng(Math.Round(fInitialQuantity * oOrder.QuantityPercent / 100.0!))
        Return oOrder.Quantity
    End Function

    ''' <summary>The key of one trade of a basket or throttle: broker, account and symbol.</summary>
    Friend Shared Function CreateKey(ByVal sBroker As String, ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return String.Join("|", sBroker, sAccount, sSymbol, sCountry, sExchange, CInt(nSymbolType).ToString)
    End Function

    ''' <summary>
    ''' Brings the symbol's option data up to date through the options data manager; False (and why
    ''' in sError) where there is none or it failed.
    ''' </summary>
    Friend Shared Function UpdateOptionsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByRef sError As String) As Boolean
        If modUtilityMain.goOptionsDataManager Is Nothing Then
            sError = TL("No options data is available.")
            Return False
        End If
        Try
            Return modUtilityMain.goOptionsDataManager.UpdateOptionable(sSymbol, sCountry, sExchange, nSymbolType, bChain, bModeledData, False)
        Catch ex As Exception
            sError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An order that closes what the order's leg holds at step nStep (sell a long, cover a short),
    ''' its whole percent; where the leg holds nothing, one that opens on the plan's side.
    ''' </summary>
    Friend Shared Sub SetOrderAction(ByVal oTradePlan As ITradePlan, ByVal oOrder As ITradePlanOrder, ByVal nStep As Integer)
        Dim fHeld As Single = oTradePlan.GetExpectedLegQuantity(oOrder.LegID, nStep)
        If fHeld > 0 Then
            oOrder.OrderAction = IOrder.enuOrderAction.Sell
        ElseIf fHeld < 0 Then
            oOrder.OrderAction = IOrder.enuOrderAction.BuyToCover
        Else
            oOrder.OrderAction = If(oTradePlan.LongSide, IOrder.enuOrderAction.Buy, IOrder.enuOrderAction.SellShort)
        End If
        If oOrder.QuantityPercent <= 0 AndAlso oOrder.Quantity <= 0 Then
            oOrder.QuantityPercent = If(fHeld <> 0 AndAlso oTradePlan.InitialQuantity > 0, Math.Abs(fHeld) / oTradePlan.InitialQuantity * 100.0!, 100.0!)
        End If
    End Sub

    ''' <summary>Buy and cover add to a position's side (long up); sell and short take from it.</summary>
    Friend Shared Function IsBuyAction(ByVal nAction As IOrder.enuOrderAction) As Boolean
        Return nAction = IOrder.enuOrderAction.enuBuy OrElse nAction = IOrder.enuOrderAction.enuCover
    End Function

    ''' <summary>Buy and sell short open a position; sell and cover close one.</summary>
    Friend Shared Function IsOpeningAction(ByVal nAction As IOrder.enuOrderAction) As Boolean
        Return nAction = IOrder.enuOrderAction.enuBuy OrElse nAction = IOrder.enuOrderAction.enuSellShort
    End Function

    ''' <summary>The same kind of action (opening or closing) for a long or a short plan.</summary>
    Friend Shared Function ActionForSide(ByVal nAction As IOrder.enuOrderAction, ByVal bLong As Boolean) As IOrder.enuOrderAction
        If nAction = IOrder.enuOrderAction.enuNoAction Then Return nAction
        If IsOpeningAction(nAction) Then
            Return If(bLong, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSellShort)
        Else
            Return If(bLong, IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuCover)
        End If
    End Function

    ''' <summary>
    ''' The contract the order's option settings pick from the profile's chain at nRec (its
    ''' GetContractsByInTheMoney with the close and date of that bar).
    ''' </summary>
    Friend Shared Function FindOptionContract(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption
        Dim oContract As IOptionContract
        If nRec < 0 OrElse nRec >= oDP.NumRec Then nRec = oDP.NumRec - 1
        If nRec < 0 Then Return Nothing
        oContract = oDP.OptionData.GetContractsByInTheMoney(oOrder.OptionOffsetAmount, oOrder.OptionITM, oOrder.OptionOffset, oOrder.OptionRoll, oOrder.OptionExpiration,
                                                             oOrder.OrderClass = IOrder.enuOrderClass.enuCall, oDP.Close(nRec), oDP.Date(nRec), oDP.Symbol, oOrder.UseWeeklyOptions, nRec = oDP.NumRec - 1, False)
        If oContract Is Nothing Then Return Nothing
        Return oContract.Contract
    End Function

End Class
