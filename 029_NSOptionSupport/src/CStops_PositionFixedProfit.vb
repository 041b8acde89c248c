Imports System.Collections.Generic
Imports System.Drawing
Imports CallaRo
Imports NorriVo
Imports PelviLix
Imports PelviLix.modUtility
Imports PelviLix.modOptionsUtils
Imports CallaRo.modLocalize
Imports CallaRo.CNSDPBase
Imports CallaRo.CIndicatorLibBase
Imports CallaRo.CSignalsBase
Imports CallaRo.CPositionInfo
Imports CallaRo.clsConvert
Imports NSOptionSupport.modPlotting

''' <summary>
''' Exits a position-based trade when the position value rises to its entry value plus a fixed
''' offset. The offset comes from parameter 0 in the unit held in mnUnit, and PositionValueToPrice
''' converts the target value to an underlying price level.
''' </summary>
Public Class CStops_PositionFixedProfit
    Inherits CStopBase

    Public Sub New()
        Dim strDesc As String = TL("Signals an exit when price moves to the profit side of a fixed stop level based on position value.")
        Dim pDefLineColor(0) As Color
        pDefLineColor(0) = Color.Green
        Dim penDefLineStyle(0) As enuLineStyle

        Dim astrParamName(2) As String
        Dim aenuStopParamType(2) As enuParamType
        Dim asngDefault(2) As Single

        'Parameter #1
        astrParamName(0) = "Profit Level"
        aenuStopParamType(0) = enuParamType.Level
        asngDefault(0) = 50

        'Parameter #2
        astrParamName(1) = "ATR Periods"
        aenuStopParamType(1) = enuParamType.Lookback
        asngDefault(1) = 14

        'Parameter #3
        astrParamName(2) = "Time Limit"
        aenuStopParamType(2) = enuParamType.Lookback
        asngDefault(2) = 0

        ' Optimization parameters
        Dim optMin As Single() = {10, 6, 0}
        Dim optMax As Single() = {100, 22, 10}
        Dim optStep As Single() = {10, 4, 1}
        Dim optEnabled As Boolean() = {True, True, False}

        ' Parameter display settings
        Dim dispMin As Single() = {1, 6, 0}
        Dim dispMax As Single() = {100, 22, 10}
        Dim dispEnabled As Boolean() = {True, False, False}

        ' Percent is the default unit. The loss stop differs only in the second argument.
        Call InitializeStop(False, False, enuPriceUnit.Percent, False, True, False, INorriVo.enuEntryCalcOptions.Optimize, False)
        Call InitializeDescription("Position Fixed Profit Stop", "Position Fixed Profit", strDesc, "PFP")
        Call InitializeDisplaySettings(pDefLineColor.Length, Nothing, pDefLineColor, penDefLineStyle, Nothing, Nothing)
        Call InitializeParameters(astrParamName.Length, astrParamName, aenuStopParamType, asngDefault)
        Call InitializeParameterDisplaySettings(dispMin, dispMax, dispEnabled, Nothing, Nothing, Nothing)
        Call InitializeOptimization(optMin, optMax, optStep, optEnabled)
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            If (mnUnit = enuPriceUnit.Points) Then
                Return "Position Fixed Profit Stop with a stop of " + mafParamValue(0).ToString + " points."

            ElseIf (mnUnit = enuPriceUnit.Percent) Then
                Return "Position Fixed Profit Stop with a stop of " + mafParamValue(0).ToString + " percent."

            ElseIf (mnUnit = enuPriceUnit.ATR) Then
                Return "Position Fixed Profit Stop with a stop of " + mafParamValue(0).ToString + " ATR."

            ElseIf (mnUnit = enuPriceUnit.PIP) Then
                Return "Position Fixed Profit Stop with a stop of " + mafParamValue(0).ToString + " PIPs."

            Else
                Return "Position Fixed Profit Stop with a stop of " + mafParamValue(0).ToString + "."
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only parameter 0, the profit level, is reported as adjustable.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return nParamIndex = 0
        End Get
    End Property

    Public Overrides ReadOnly Property PositionBased() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase,
                                       ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean,
                                       ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(),
                                       ByVal aoPositions() As CPositionInfo, ByRef tExitInfo As TypeExitInfo)
        ' Sized to every record so levels can be stored by bar. CalculateExit does not use them
        ' afterwards.
        Dim afStopLevels(oDP.NumRec - 1) As Single
        Dim colPositions As List(Of CPositionInfo)

        ' With no positions colPositions stays Nothing, and CalculateExitEx returns with only
        ' bActive set.
        If Not aoPositions Is Nothing Then
            colPositions = New List(Of CPositionInfo)
            For Each pInfoIn As CPositionInfo In aoPositions
                colPositions.Add(pInfoIn)
            Next
        End If

        CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, colPositions, tExitInfo, afStopLevels)
    End Sub

    Private Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CNSDPBase,
                                ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer,
                                ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean,
                                ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(),
                                ByVal colPositions As List(Of CPositionInfo), ByRef tExitInfo As TypeExitInfo,
                                ByRef afStopLevels() As Single)
        Dim fPriceSeriesHigh As Single()
        Dim fPriceSeriesLow As Single()
        Dim fExitPrice As Single
        Dim dEntryPositionValue As Double
        Dim nExitBar As Integer

        Dim i As Integer
        Dim bIsShares As Boolean
        Dim dExpirationDate As DateTime
        Dim fOffset As Single

        'set it for the stop that exited
        tExitInfo.bActive = True

        'Get out if we have no positions
        If colPositions Is Nothing OrElse colPositions.Count <= 0 Then Exit Sub

        'Stop should get hit on the day after the entry, not on the entry day, so we start
        'counting from day after entry.
        If lEntryRec <= 0 Then Exit Sub
        ' bActive is already True, so every early return still reports the stop as active. A
        ' negative close before entry ends with no stop.
        If oDP Is Nothing OrElse oDP.Close(lEntryRec - 1) < 0 Then Exit Sub

        If mnUnit = enuPriceUnit.ATR Then
            ' ATR periods are rounded by CInt, and zero or fewer leaves no stop.
            If CInt(mafParamValue(1)) <= 0 Then Exit Sub
        End If

        'Determine our exit bar
        If mafParamValue(2) > 0 Then
            ' The time limit caps the loop. Entry 100 with limit 5 and signal exit 120 ends at
            ' 105, while an exit at 103 stays 103.
            If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
                nExitBar = lEntryRec + CInt(mafParamValue(2))
            Else
                nExitBar = tExitInfo.nExitBar
            End If
        Else
            nExitBar = tExitInfo.nExitBar
        End If

        ' With closes on both sides, only a close beyond the level triggers.
        If bCloseThruStop Then
            fPriceSeriesHigh = oDP.ArrClose
            fPriceSeriesLow = oDP.ArrClose
        Else
            fPriceSeriesHigh = oDP.ArrHigh
            fPriceSeriesLow = oDP.ArrLow
        End If

        'Calculate our position value delta
        dExpirationDate = oDP.Date(oDP.NumRec - 1).AddDays(1)
        ' The start is one day past the last bar, so a position without options never expires
        ' inside the data. Any option lowers this to the earliest expiration.
        For i = 0 To colPositions.Count - 1
            With colPositions.Item(i)
                If .SymbolType = enuSymbolType.Option Then
                    If (.Contract.ExpirationDate < dExpirationDate) Then
                        dExpirationDate = .Contract.ExpirationDate
                    End If
                End If
            End With
        Next
        dEntryPositionValue = CTradeStats.PositionValueAtEntry(colPositions)
        ' Target position value at the profit level. With Percent, margin 2000 and parameter 50,
        ' the offset is 1000, so an entry value of 3000 gives 4000.
        fOffset = dEntryPositionValue + CalculateOffset(colPositions, oDP, lEntryRec)
        ' The target keeps its sign but is never closer to zero than 0.001, so 0 becomes 0.001.
        If Math.Abs(fOffset) <= 0.001F Then
            fOffset = 0.001F * TIIf(fOffset < 0, -1.0F, 1.0F)
        End If

        ' bIsShares is True when any position is an option. Only then is the level recomputed each
        ' bar from the previous level; otherwise it stays fixed.
        For i = 0 To colPositions.Count - 1
            bIsShares = bIsShares OrElse (colPositions.Item(i).SymbolType = enuSymbolType.Option)
        Next

        'For the entry record, we should use the closing price of the record to get the correct entry value
        'Negative values will result in negative stock prices if this is an option position
        'This will cause the convergence loop to get stuck.
        Dim bHitTargetPositionValue As Boolean
        If (lEntryRec = oDP.NumRec - 1) Then
            If Not PositionValueToPrice(fOffset, colPositions, oDP, lEntryRec, oDP.Close(lEntryRec),
                                        True, fExitPrice, bHitTargetPositionValue) Then
                Exit Sub
            End If
        Else
            ' Otherwise the search starts from the bar before entry and its close.
            If Not PositionValueToPrice(fOffset, colPositions, oDP, lEntryRec - 1, oDP.Close(lEntryRec - 1),
                                        True, fExitPrice, bHitTargetPositionValue) Then
                Exit Sub
            End If
        End If
        ' Levels are snapped to the tick size here and after each per-bar recompute.
        fExitPrice = RoundLevel(fExitPrice, oDP.TickSize)
        tExitInfo.fNextProfitLevel = fExitPrice
        tExitInfo.fCurrentProfitLevel = tExitInfo.fNextProfitLevel

        'Loop from entry bar to the exit bar
        For nExitBar = lEntryRec To nExitBar
            'If our position has options, then the position expires unless ALL options are within the expiration period
            'This will close out a position if any of the backtest is past the expiration date, since that makes the 
            'trade invalid.
            If oDP.Date(nExitBar) >= dExpirationDate Then
                ' Leaving here keeps the caller's nExitBar and sets no nSigExit, so expiry reports
                ' no profit exit.
                Exit Sub
            End If

            'If our position has stocks, then we just keep trading provided the date is ahead of the stock
            'data we have available

            'Set the current profit level
            tExitInfo.fCurrentProfitLevel = tExitInfo.fNextProfitLevel
            ' Only bars from entry to the exit or expiry are written. Other bars keep earlier
            ' trades' values.
            afStopLevels(nExitBar) = tExitInfo.fCurrentProfitLevel

            'See if we hit our stop
            If bHitTargetPositionValue Then
                ' The sides are the reverse of the loss stop. True needs the high (or close) to
                ' reach the level, False the low. There is no separate last-bar test and no
                ' bActive check.
                If fPriceSeriesHigh(nExitBar) >= tExitInfo.fCurrentProfitLevel Then
                    'Set the exit info
                    tExitInfo.nExitBar = nExitBar
                    tExitInfo.bDirection = bHitTargetPositionValue
                    tExitInfo.nSigExit = enuStops.PositionFixedProfit
                    Exit For
                End If
            Else
                If fPriceSeriesLow(nExitBar) <= tExitInfo.fCurrentProfitLevel Then
                    'Set the exit info
                    tExitInfo.nExitBar = nExitBar
                    tExitInfo.bDirection = bHitTargetPositionValue
                    tExitInfo.nSigExit = enuStops.PositionFixedProfit
                    Exit For
                End If
            End If

            'Find our actual price level for our next stop
            If bIsShares Then
                If Not PositionValueToPrice(fOffset, colPositions, oDP,
                                    nExitBar, tExitInfo.fNextProfitLevel,
                                    True, fExitPrice, bHitTargetPositionValue) Then
                    Exit Sub
                End If
                fExitPrice = RoundLevel(fExitPrice, oDP.TickSize)
                tExitInfo.fCurrentProfitLevel = fExitPrice
            End If

            'Update our next stop based on the current price and the fixed change in value
            tExitInfo.fNextProfitLevel = fExitPrice
            ' Direction is stored every bar, so tExitInfo holds the last side found even without
            ' an exit.
            tExitInfo.bDirection = bHitTargetPositionValue
        Next nExitBar
    End Sub

    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, ByVal aoPositions() As CPositionInfo)
        Dim fOffset As Single
        Dim dPrice As Double
        Dim pInfoIn As CPositionInfo
        Dim colPositions As List(Of CPositionInfo)

        If Not aoPositions Is Nothing Then
            colPositions = New List(Of CPositionInfo)
            For Each pInfoIn In aoPositions
                colPositions.Add(pInfoIn)
            Next
        End If

        ' Position value at lEndRec with fStopLevel. The offset is that value minus entry value,
        ' the reverse sign of the loss stop.
        dPrice = CTradeStats.PositionValue(colPositions, oDP, oDP.Date(lEndRec), oDP.Date(lEndRec), fStopLevel)
        fOffset = dPrice - CTradeStats.PositionValueAtEntry(colPositions)

        ' Stores the offset back as parameter 0 in the current unit.
        mafParamValue(0) = CalculateParamFromOffset(colPositions, oDP, lEntryRec, fOffset)
    End Sub

    '*********************************************************
    'PURPOSE: Plots a series of fixed profit stops
    'PARAMETERS: 
    '   oDP - reference to the datapanel object we will be running on
    '   oSignals - stop, and entry positions generated when the backtest was run.
    '   oIndicators - collection of indicators we may need to calculate our
    '                exit stops
    '   oPlot - object where our stop will get plotted
    '   anLongAdvisor - array of Buy/Sell/None trading advisor signals used to enter and close out LONG positions
    '               ENTRIES can be bought on a BUY only.
    '               POSITIONS must be closed on a SELL and covered on a BUY.
    '               Note that when a signal is generated on a bar, trades are executed
    '               at the OPEN of the following bar. These advisor signals are implied to be on
    '               the same bar as the trade.
    '   anShortAdvisor - array of Buy/Sell/None trading advisor signals used to enter and close out SHORT positions
    '*********************************************************
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase,
                              ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase,
                              ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim afStopLevels(oDP.NumRec - 1) As Single
        Dim aoPositions() As CPositionInfo
        Dim afPlotX()() As Single
        Dim afPlotY()() As Single
        Dim pXType() As Integer
        Dim pYType() As Short
        Dim lNumSeries As Integer

        Dim tExitInfo As TypeExitInfo
        Dim lEntryBar As Integer, lExitBar As Integer, lTradeNumber As Integer, lTradeLength As Integer
        Dim fPrice As Single, bLong As Boolean
        Dim bFound As Boolean

        bFound = oSignals.GetNextTrade(0, lEntryBar, lExitBar, lTradeNumber, lTradeLength, fPrice, bLong, aoPositions)

        ' A trade entering at bar 0 ends the loop, since the starting level needs the bar before
        ' entry.
        While bFound And (lEntryBar > 0)
            ' Reset per trade so levels do not carry over. The signal's exit bar bounds the stop
            ' loop.
            tExitInfo = Nothing
            tExitInfo.nExitBar = lExitBar
            Dim colPositions As List(Of CPositionInfo) = Nothing
            If Not aoPositions Is Nothing Then
                colPositions = New List(Of CPositionInfo)
                For Each pInfoIn As CPositionInfo In aoPositions
                    colPositions.Add(pInfoIn)
                Next
            End If

            ' Passing False plots against high and low rather than closes.
            CalculateExitEx(bLong, oDP, oIndicators, lEntryBar, fPrice, False, anLongAdvisor, anShortAdvisor, colPositions, tExitInfo, afStopLevels)
            'calculate our stops and the arrays which may be used to plot the stops
            PlotPolyLine(lEntryBar, lExitBar, afStopLevels, 0, afPlotX, afPlotY, pXType, pYType, lNumSeries)
            bFound = oSignals.GetNextTrade(lTradeNumber, lEntryBar, lExitBar, lTradeNumber, lTradeLength, fPrice, bLong, aoPositions)
        End While

        'call the plot function of our plotting object
        PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, afPlotX, afPlotY, pXType, pYType, lNumSeries, manLineColor, manLineStyle, manLineWidth)
    End Sub

    '*********************************************************
    'PURPOSE: Given a stop parameter, get the offset in dollars
    'PARAMETERS: 
    '   oDP  - reference to the datapanel object we will be running on
    '   lEntryRec - entry record for the trade
    '*********************************************************
    Private Function CalculateOffset(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer) As Single
        Dim fOffset As Single

        ' Units not listed leave the offset at 0.
        Select Case mnUnit
            Case enuPriceUnit.Percent
                ' Margin 2000 with parameter 50 gives 2000 × 50 × 0.01 = 1000.
                fOffset = CTradeStats.Margin(colPositions, 1) * mafParamValue(0) * 0.01

            Case enuPriceUnit.Points
                fOffset = mafParamValue(0)

            Case enuPriceUnit.ATR
                Dim fATR As Single
                ' ATR is taken on the bar before entry with the rounded period count.
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
                fOffset = fATR * mafParamValue(0)

            Case enuPriceUnit.PIP
                ' Only stock data scales by the pip value; other symbol types use the parameter as
                ' is.
                If oDP.SymbolType = enuSymbolType.Stock Then
                    fOffset = oDP.ProfitData.Pip * mafParamValue(0)
                Else
                    fOffset = mafParamValue(0)
                End If

            Case enuPriceUnit.None
                fOffset = 0

        End Select

        Return fOffset
    End Function

    ''' <summary>
    ''' Inverse of CalculateOffset. An offset of 1000 on margin 2000 gives 50 percent.
    ''' </summary>
    Private Function CalculateParamFromOffset(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fOffset As Single) As Single
        Dim fParam As Single
        Dim fMargin As Double

        Select Case mnUnit
            Case enuPriceUnit.Percent
                fMargin = CTradeStats.Margin(colPositions, 1)
                ' With zero margin the current parameter is kept instead of dividing.
                If fMargin <> 0.0 Then
                    fParam = fOffset * 100.0F / fMargin
                Else
                    fParam = mafParamValue(0)
                End If

            Case enuPriceUnit.Points
                fParam = fOffset

            Case enuPriceUnit.ATR
                Dim fATR As Single
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
                ' An ATR of zero or less, or at or beyond ±1e38, keeps the current parameter.
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    fParam = fOffset / fATR
                Else
                    fParam = mafParamValue(0)
                End If

            Case enuPriceUnit.PIP
                If oDP.SymbolType = enuSymbolType.Stock Then
                    fParam = fOffset / CSng(oDP.ProfitData.Pip)
                Else
                    fParam = fOffset
                End If

            Case enuPriceUnit.None
                fParam = 0

        End Select

        Return fParam
    End Function

End Class
