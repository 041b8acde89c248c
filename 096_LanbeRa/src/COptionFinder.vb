''' <summary>
''' The option finder's search: for each option template to test, its long or short plan (as the
''' direction asks) is turned into positions on the profile's option chain (each option order of
''' the plan's first step picks its contract from the chain by its settings, as a plan does when it
''' trades: IOptionable.GetContractsByInTheMoney), sized to the quantity, filtered by the settings'
''' limits, and valued: the money paid or taken in at entry (ask to buy, bid to sell), the value at
''' the target price at the first expiration of the positions (options expiring then at their
''' intrinsic value, later ones at their Black-Scholes value with their own volatility), the gain,
''' the worst loss over prices from 0 to twice the close (the risk), reward to risk, and the margin.
''' The results are ranked by the settings' objective. The class was in no folder; it is written
''' for this project from ctlOptionFinder's and the plan manager's calls.
''' </summary>
Friend Class COptionFinder

    Private ReadOnly moTradePlanManager As ITradePlanManager
    Private ReadOnly moDP As CNSDPBase

    Friend Sub New(ByVal oTradePlanManager As ITradePlanManager, ByVal oDP As CNSDPBase)
        moTradePlanManager = oTradePlanManager
        moDP = oDP
    End Sub

    ''' <summary>The rank-by choice as the lists show it.</summary>
    Friend Shared Function RankByToShortString(ByVal nObjective As IOptionSearchSettings.enuOptionSearchObjective) As String
        Select Case nObjective
            Case IOptionSearchSettings.enuOptionSearchObjective.enuMargin : Return TL("Margin")
            Case IOptionSearchSettings.enuOptionSearchObjective.enuGainPercent : Return TL("Gain %")
            Case IOptionSearchSettings.enuOptionSearchObjective.enuGainDollar : Return TL("Gain $")
            Case IOptionSearchSettings.enuOptionSearchObjective.enuRiskDollar : Return TL("Risk $")
            Case IOptionSearchSettings.enuOptionSearchObjective.enuRiskPercent : Return TL("Risk %")
            Case IOptionSearchSettings.enuOptionSearchObjective.enuRewardRisk : Return TL("Reward/Risk")
            Case Else : Return TL("Total Value")
        End Select
    End Function

    ''' <summary>
    ''' The result's value that an objective ranks by, and whether more is better (less margin and
    ''' less risk are better).
    ''' </summary>
    Friend Shared Function RankValue(ByVal oResult As COptionFinderResult, ByVal nObjective As IOptionSearchSettings.enuOptionSearchObjective, ByRef bHighestBest As Boolean) As Double
        bHighestBest = True
        Select Case nObjective
            Case IOptionSearchSettings.enuOptionSearchObjective.enuMargin : bHighestBest = False : Return oResult.Margin
            Case IOptionSearchSettings.enuOptionSearchObjective.enuGainPercent : Return oResult.GainPercent
            Case IOptionSearchSettings.enuOptionSearchObjective.enuGainDollar : Return oResult.GainDollar
            Case IOptionSearchSettings.enuOptionSearchObjective.enuRiskDollar : bHighestBest = False : Return oResult.RiskDollar
            Case IOptionSearchSettings.enuOptionSearchObjective.enuRiskPercent : bHighestBest = False : Return oResult.RiskPercent
            Case IOptionSearchSettings.enuOptionSearchObjective.enuRewardRisk : Return oResult.RewardRisk
            Case Else : Return oResult.TotalValue
        End Select
    End Function

    ''' <summary>The results in rank order by the objective (the best first).</summary>
    Friend Shared Function Rank(ByVal listResults As List(Of COptionFinderResult), ByVal nObjective As IOptionSearchSettings.enuOptionSearchObjective) As List(Of COptionFinderResult)
        Dim bHighestBest As Boolean
        If listResults.Count > 0 Then RankValue(listResults(0), nObjective, bHighestBest)
        If bHighestBest Then Return listResults.OrderByDescending(Function(r) RankValue(r, nObjective, bHighestBest)).ToList
        Return listResults.OrderBy(Function(r) RankValue(r, nObjective, bHighestBest)).ToList
    End Function

    ''' <summary>
    ''' The direction of a target: bullish where its last price is above the close, bearish below,
    ''' neutral at it; without a target, the settings' direction.
    ''' </summary>
    Friend Shared Function GetDirection(ByVal afTargetPoints() As PointF, ByVal oDP As CNSDPBase, ByVal oSettings As COptionFinderSettings, ByVal nLastRec As Integer) As IOptionFinderSettings.enuOptionFinderDirection
        Dim fClose As Single
        If afTargetPoints Is Nothing OrElse afTargetPoints.Length = 0 OrElse nLastRec < 0 Then Return oSettings.OptionFinderDirection
        fClose = oDP.Close(nLastRec)
        Select Case afTargetPoints(afTargetPoints.Length - 1).Y
            Case Is > fClose : Return IOptionFinderSettings.enuOptionFinderDirection.Bullish
            Case Is < fClose : Return IOptionFinderSettings.enuOptionFinderDirection.Bearish
            Case Else : Return IOptionFinderSettings.enuOptionFinderDirection.Neutral
        End Select
    End Function

    ''' <summary>
    ''' The target: the chart's points where there are any; else the settings' target (X the days
    ''' ahead, Y the price) for its type: a point, a range of two points, a double range of four
    ''' prices. Each setting is a number, or the name of a target script compiled by the settings
    ''' (UserAppPath\VBA\OptionTargets) whose value at the last bar is taken. Nothing where a value
    ''' cannot be had.
    ''' </summary>
    Friend Shared Function GetTargetPoints(ByVal bAdjust As Boolean, ByVal oDP As CNSDPBase, ByVal oSettings As COptionFinderSettings, ByVal afPoints() As PointF, ByVal nLastRec As Integer, ByVal nDirection As IOptionFinderSettings.enuOptionFinderDirection, ByVal bStrategy As Boolean) As PointF()
        Dim afValues() As Single
        If afPoints IsNot Nothing AndAlso afPoints.Length > 0 Then Return afPoints
        If nLastRec < 0 Then Return Nothing
        Select Case oSettings.TargetType
            Case IOptionFinderSettings.enuOptionTargetType.enuPoint
                afValues = TargetValues(oDP, nLastRec, {"PointTime", oSettings.PointTime, "PointPrice", oSettings.PointPrice})
                If afValues Is Nothing Then Return Nothing
                Return {New PointF(afValues(0), afValues(1))}
            Case IOptionFinderSettings.enuOptionTargetType.enuRange
                afValues = TargetValues(oDP, nLastRec, {"RangeTime1", oSettings.RangeTime1, "RangePrice1", oSettings.RangePrice1, "RangeTime2", oSettings.RangeTime2, "RangePrice2", oSettings.RangePrice2})
                If afValues Is Nothing Then Return Nothing
                Return {New PointF(afValues(0), afValues(1)), New PointF(afValues(2), afValues(3))}
            Case IOptionFinderSettings.enuOptionTargetType.enuDoubleRange
                afValues = TargetValues(oDP, nLastRec, {"DoubleRangeTime1", oSettings.DoubleRangeTime1, "DoubleRangePrice1", oSettings.DoubleRangePrice1, "DoubleRangeTime2", oSettings.DoubleRangeTime2, "DoubleRangePrice2", oSettings.DoubleRangePrice2,
                                                        "DoubleRangeTime2", oSettings.DoubleRangeTime2, "DoubleRangePrice3", oSettings.DoubleRangePrice3, "DoubleRangeTime2", oSettings.DoubleRangeTime2, "DoubleRangePrice4", oSettings.DoubleRangePrice4})
                If afValues Is Nothing Then Return Nothing
                Return {New PointF(afValues(0), afValues(1)), New PointF(afValues(2), afValues(3)), New PointF(afValues(4), afValues(5)), New PointF(afValues(6), afValues(7))}
            Case Else
                ' At expiration: the point's price, on the day the positions expire
                afValues = TargetValues(oDP, nLastRec, {"PointPrice", oSettings.PointPrice})
                If afValues Is Nothing Then Return Nothing
                Return {New PointF(0, afValues(0))}
        End Select
    End Function

    ''' <summary>Pairs of (script name, setting): each setting's value at nLastRec.</summary>
    Private Shared Function TargetValues(ByVal oDP As CNSDPBase, ByVal nLastRec As Integer, ByVal asNamesAndSettings() As String) As Single()
        Dim afValues(asNamesAndSettings.Length \ 2 - 1) As Single
        Dim fValue As Single
        For nIndex As Integer = 0 To afValues.Length - 1
            Dim sSetting As String = If(asNamesAndSettings(nIndex * 2 + 1), "").Trim
            If Single.TryParse(sSetting, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fValue) Then
                afValues(nIndex) = fValue
            ElseIf sSetting.Length > 0 AndAlso ScriptValue(oDP, nLastRec, asNamesAndSettings(nIndex * 2), fValue) Then
                afValues(nIndex) = fValue
            Else
                Return Nothing
            End If
        Next
        Return afValues
    End Function

    Private Shared Function ScriptValue(ByVal oDP As CNSDPBase, ByVal nLastRec As Integer, ByVal sName As String, ByRef fValue As Single) As Boolean
        Dim afData() As Single = Nothing
        Dim oFunction As New CALMEVIA.CVBAFuncFloat(UserAppPath & "\VBA\OptionTargets\" & sName)
        Try
            If Not oFunction.Compiled OrElse Not oFunction.GetFloatData(oDP, Nothing, afData) OrElse afData Is Nothing OrElse nLastRec >= afData.Length Then Return False
            fValue = afData(nLastRec)
            Return Not Single.IsNaN(fValue)
        Finally
            oFunction.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Searches the templates: one result for each plan that can be made on the chain and passes
    ''' the limits, ranked by the settings' objective. The quantity is fInitialQuantity (shares,
    ''' 100 a contract), or where a trade size is given, the contracts it buys (a fixed number with
    ''' bUseFixedTradeSize, else the money over the cost of one set of contracts).
    ''' </summary>
    Friend Function Find(ByVal listTemplates As List(Of ITradePlanTemplate), ByVal oSettings As COptionFinderSettings, ByVal afTargetPoints() As PointF, ByVal nDirection As IOptionFinderSettings.enuOptionFinderDirection,
                         ByVal fInitialQuantity As Single, ByVal bUseFixedTradeSize As Boolean, ByVal dTradeSizeParam As Double, ByVal ptParent As IntPtr) As List(Of COptionFinderResult)
        Dim listResults As New List(Of COptionFinderResult)
        Dim nLastRec As Integer = CTradePlanUtils.GetLastRec(moDP)
        If nLastRec < 0 OrElse moDP.OptionData Is Nothing Then Return listResults
        If afTargetPoints Is Nothing Then afTargetPoints = GetTargetPoints(True, moDP, oSettings, Nothing, nLastRec, nDirection, False)
        For Each oTemplate As ITradePlanTemplate In listTemplates
            For Each bLong As Boolean In {True, False}
                If bLong AndAlso nDirection = IOptionFinderSettings.enuOptionFinderDirection.Bearish Then Continue For
                If Not bLong AndAlso nDirection = IOptionFinderSettings.enuOptionFinderDirection.Bullish Then Continue For
                Dim oPlan As ITradePlan = If(bLong, oTemplate.LongPlan, oTemplate.ShortPlan)
                If oPlan Is Nothing OrElse oPlan.Steps.Count = 0 Then Continue For
                Dim listPositions As List(Of CPositionInfo) = PositionsFromPlan(oPlan, nLastRec, 1)
                If listPositions Is Nothing OrElse listPositions.Count = 0 Then Continue For
                If oSettings.ApplyFilters AndAlso Not PassesFilters(listPositions, oSettings) Then Continue For
                Dim fContracts As Single = ContractsToTrade(listPositions, fInitialQuantity, bUseFixedTradeSize, dTradeSizeParam)
                If fContracts <= 0 Then Continue For
                For Each oPosition As CPositionInfo In listPositions
                    oPosition.Quantity *= fContracts
                Next
                Dim oResult As COptionFinderResult = BuildResult(oTemplate, moDP, moDP, oSettings, afTargetPoints, listPositions, True)
                If oResult Is Nothing Then Continue For
                oResult.LongPlan = bLong
                oResult.CalculatorQuantity = fContracts
                If oResult.Margin > oSettings.CalcMarginMax OrElse oResult.RiskDollar > oSettings.CalcRiskMax Then Continue For
                listResults.Add(oResult)
            Next
        Next
        Dim nObjective As IOptionSearchSettings.enuOptionSearchObjective = IOptionSearchSettings.enuOptionSearchObjective.ExpectedProfit
        If listTemplates.Count > 0 AndAlso listTemplates(0).LongPlan IsNot Nothing AndAlso listTemplates(0).LongPlan.OptionSearchSettings IsNot Nothing Then nObjective = listTemplates(0).LongPlan.OptionSearchSettings.SearchObjective
        Return Rank(listResults, nObjective)
    End Function

    ''' <summary>
    ''' The positions of one set of the plan's opening orders (its first step): a contract from
    ''' the chain for each option order, the underlying for the others, at the price paid (ask to
    ''' buy, bid to sell); Nothing where a contract is not in the chain.
    ''' </summary>
    Friend Function PositionsFromPlan(ByVal oPlan As ITradePlan, ByVal nLastRec As Integer, ByVal fSets As Single) As List(Of CPositionInfo)
        Dim listPositions As New List(Of CPositionInfo)
        Dim fClose As Single = moDP.Close(nLastRec)
        For Each oCondition As ITradeCondition In oPlan.Steps(0).Conditions
            For Each oOrder As ITradePlanOrder In oCondition.Orders
                Dim oPosition As New CPositionInfo(moDP, False)
                Dim bBuy As Boolean = CTradePlanUtils.IsBuyAction(oOrder.OrderAction)
                Dim fUnits As Single = If(oOrder.QuantityPercent > 0, oOrder.QuantityPercent / 100.0!, Math.Max(oOrder.Quantity, 1))
                oPosition.LegID = oOrder.LegID
                oPosition.OrderClass = oOrder.OrderClass
                oPosition.Country = moDP.Country
                oPosition.Exchange = moDP.Exchange
                If oOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuPut Then
                    Dim oContract As IOptionContract = moDP.OptionData.GetContractsByInTheMoney(oOrder.OptionOffsetAmount, oOrder.OptionITM, oOrder.OptionOffset, oOrder.OptionRoll, oOrder.OptionExpiration,
                                                                                                   oOrder.OrderClass = IOrder.enuOrderClass.enuCall, fClose, moDP.Date(nLastRec), moDP.Symbol, oOrder.UseWeeklyOptions, True, False)
                    If oContract Is Nothing Then Return Nothing
                    oPosition.Contract = oContract.Contract
                    oPosition.Symbol = oContract.Contract.Symbol
                    oPosition.SymbolType = enuSymbolType.Option
                    oPosition.Bid = oContract.Bid
                    oPosition.Ask = oContract.Ask
                    oPosition.Last = oContract.Last
                    oPosition.Volume = oContract.Volume
                    oPosition.EntryPrice = If(bBuy, oContract.Ask, oContract.Bid)
                    oPosition.Quantity = fUnits * fSets * oContract.Contract.Unit * If(bBuy, 1, -1)
                Else
                    oPosition.Symbol = moDP.Symbol
                    oPosition.SymbolType = moDP.SymbolType
                    oPosition.Bid = fClose : oPosition.Ask = fClose : oPosition.Last = fClose
                    oPosition.EntryPrice = fClose
                    oPosition.Quantity = fUnits * fSets * 100 * If(bBuy, 1, -1)
                End If
                oPosition.StockPriceAtEntry = fClose
                listPositions.Add(oPosition)
            Next
            If oCondition.Orders.Count > 0 Then Exit For
        Next
        Return listPositions
    End Function

    ''' <summary>Each option contract within the settings' price, volume, spread and volatility limits.</summary>
    Private Function PassesFilters(ByVal listPositions As List(Of CPositionInfo), ByVal oSettings As COptionFinderSettings) As Boolean
        For Each oPosition As CPositionInfo In listPositions
            If oPosition.Contract Is Nothing Then Continue For
            Dim fSpread As Single = oPosition.Ask - oPosition.Bid
            Dim oContract As IOptionContract = moDP.OptionData.GetOptionContract(oPosition.Contract.Symbol)
            Dim fIV As Single = If(oContract Is Nothing, 0, oContract.IV)
            If oPosition.EntryPrice < oSettings.PriceMin OrElse oPosition.EntryPrice > oSettings.PriceMax Then Return False
            If oPosition.Volume < oSettings.VolumeMin OrElse oPosition.Volume > oSettings.VolumeMax Then Return False
            If fSpread < oSettings.BidAskSpreadMin OrElse fSpread > oSettings.BidAskSpreadMax Then Return False
            If fIV < oSettings.IVMin OrElse fIV > oSettings.IVMax Then Return False
        Next
        Return True
    End Function

    ''' <summary>The sets of contracts to trade (see Find).</summary>
    Private Shared Function ContractsToTrade(ByVal listPositions As List(Of CPositionInfo), ByVal fInitialQuantity As Single, ByVal bUseFixedTradeSize As Boolean, ByVal dTradeSizeParam As Double) As Single
        Dim dCostOfSet As Double = Math.Abs(listPositions.Sum(Function(p) CDbl(p.Quantity) * p.EntryPrice))
        If bUseFixedTradeSize AndAlso dTradeSizeParam > 0 Then Return CSng(Math.Floor(dTradeSizeParam))
        If Not bUseFixedTradeSize AndAlso dTradeSizeParam > 0 AndAlso dCostOfSet > 0 Then Return CSng(Math.Max(Math.Floor(dTradeSizeParam / dCostOfSet), 0))
        Return CSng(Math.Max(Math.Floor(fInitialQuantity / 100.0!), 1))
    End Function

    ''' <summary>
    ''' The value of the positions at the stock price fPrice on the day dDate: an option that has
    ''' expired by then at its intrinsic value, one that has not at its Black-Scholes value with its
    ''' volatility (its intrinsic value where it has none), the underlying at the price.
    ''' </summary>
    Friend Shared Function PositionsValue(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal fPrice As Single, ByVal dDate As Date) As Double
        Dim dValue As Double, fOptionValue As Single
        For Each oPosition As CPositionInfo In colPositions
            If oPosition.Contract Is Nothing Then
                dValue += oPosition.Quantity * fPrice
            Else
                Dim oContract As IOptionContract = If(oDP IsNot Nothing AndAlso oDP.OptionData IsNot Nothing, oDP.OptionData.GetOptionContract(oPosition.Contract.Symbol), Nothing)
                Dim fIV As Single = If(oContract Is Nothing, 0, oContract.IV)
                If dDate.Date >= oPosition.Contract.ExpirationDate.Date OrElse fIV <= 0 Then
                    modOptionsUtils.OptionValueatExpiration(oPosition.Contract.Call, fPrice, oPosition.Contract.StrikePrice, fOptionValue)
                Else
                    modOptionsUtils.CalculateOptionValue(oPosition.Contract.Call, fPrice, oPosition.Contract.StrikePrice, 0, fIV, dDate, oPosition.Contract.ExpirationDate, fOptionValue)
                End If
                dValue += oPosition.Quantity * fOptionValue
            End If
        Next
        Return dValue
    End Function

    ''' <summary>
    ''' The result of holding the positions (see the class): valued at the target's last price
    ''' (the close where there is no target) at the first expiration among them.
    ''' </summary>
    Friend Shared Function BuildResult(ByVal oTemplate As ITradePlanTemplate, ByVal oDailyDP As CNSDPBase, ByVal oDP As CNSDPBase, ByVal oSettings As COptionFinderSettings, ByVal afPoints() As PointF, ByVal colPositions As List(Of CPositionInfo), ByVal bLimitLossLevels As Boolean) As COptionFinderResult
        Dim oResult As New COptionFinderResult
        Dim nLastRec As Integer = CTradePlanUtils.GetLastRec(oDP)
        Dim fClose, fTarget As Single
        Dim dValueAtEntry, dTargetValue, dWorst, dBest, dValue As Double
        Dim dExpiration As Date

        If colPositions Is Nothing OrElse colPositions.Count = 0 OrElse nLastRec < 0 Then Return oResult
        fClose = oDP.Close(nLastRec)
        fTarget = If(afPoints IsNot Nothing AndAlso afPoints.Length > 0, afPoints(afPoints.Length - 1).Y, fClose)
        Dim listExpirations As List(Of Date) = colPositions.Where(Function(p) p.Contract IsNot Nothing).Select(Function(p) p.Contract.ExpirationDate).ToList
        dExpiration = If(listExpirations.Count > 0, listExpirations.Min, oDP.Date(nLastRec))

        dValueAtEntry = colPositions.Sum(Function(p) CDbl(p.Quantity) * p.EntryPrice)
        dTargetValue = PositionsValue(colPositions, oDP, fTarget, dExpiration)
        dWorst = Double.MaxValue : dBest = Double.MinValue
        For nStep As Integer = 0 To 200
            dValue = PositionsValue(colPositions, oDP, fClose * nStep / 100.0!, dExpiration) - dValueAtEntry
            dWorst = Math.Min(dWorst, dValue)
            dBest = Math.Max(dBest, dValue)
        Next

        With oResult
            .Template = oTemplate
            .Positions.AddRange(colPositions)
            .TargetPoints = afPoints
            .IsLongBias = PositionsValue(colPositions, oDP, fClose * 1.01!, dExpiration) >= PositionsValue(colPositions, oDP, fClose * 0.99!, dExpiration)
            .ValueAtEntry = dValueAtEntry
            .TotalValue = dTargetValue
            .GainDollar = dTargetValue - dValueAtEntry
            .GainPercent = If(dValueAtEntry <> 0, .GainDollar / Math.Abs(dValueAtEntry) * 100, 0)
            .RiskDollar = Math.Max(-dWorst, 0)
            .RiskPercent = If(dValueAtEntry <> 0, .RiskDollar / Math.Abs(dValueAtEntry) * 100, 0)
            .RewardRisk = If(.RiskDollar > 0, .GainDollar / .RiskDollar, 0)
            .Margin = Math.Max(.RiskDollar, Math.Max(dValueAtEntry, 0))
            .ProfitLevel = CSng(dBest)
            .LossLevel = CSng(If(bLimitLossLevels AndAlso oSettings IsNot Nothing AndAlso oSettings.RiskFixedLoss, Math.Max(dWorst, -oSettings.LossAmount), dWorst))
            .CurrentRec = nLastRec
            .DailyRecord = If(oDailyDP IsNot Nothing, CTradePlanUtils.GetLastRec(oDailyDP), nLastRec)
            .MultiplierDate = dExpiration
            For Each oPosition As CPositionInfo In colPositions
                Dim oContract As IOptionContract = If(oPosition.Contract Is Nothing OrElse oDP.OptionData Is Nothing, Nothing, oDP.OptionData.GetOptionContract(oPosition.Contract.Symbol))
                If oContract Is Nothing Then
                    If oPosition.Contract Is Nothing Then .Delta += oPosition.Quantity
                Else
                    .Delta += oPosition.Quantity * oContract.Delta
                    .Gamma += oPosition.Quantity * oContract.Gamma
                    .Theta += oPosition.Quantity * oContract.Theta
                    .Vega += oPosition.Quantity * oContract.Vega
                    .TheoreticalLast += oPosition.Quantity * oContract.Last
                End If
            Next
        End With
        Return oResult
    End Function

End Class
