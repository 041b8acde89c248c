Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports CallaRo

''' <summary>
''' RTM7 works in two passes. A 6-period RSI turning inside its 15/85 zones marks setups. Price,
''' trend, gap and volatility filters then decide which setups become signals.
''' </summary>
Public Class CSystemRTM7
    Inherits CSystemBase
#Region "Class Defaults"
    'set defaults to the general settings when possible

    Private mnPeriods As Integer = 5
#End Region

    Sub New()
        Dim sSummary As String = "System generates RTM7 signals"
        Dim asDisplay(-1) As String
        Dim acDisplay(-1) As Color
        Dim aeLines(-1) As enuLineStyle
        Dim anWidth(-1) As Short
        Dim asParamName(-1) As String
        Dim aeParamType(-1) As enuParamType
        Dim afDefault(-1) As Single
        Dim afStart(-1) As Single
        Dim afStop(-1) As Single
        Dim afStep(-1) As Single
        Dim abOptimize(-1) As Boolean
        Dim afMin(-1) As Single
        Dim afMax(-1) As Single

        Call MyBase.InitializeSystem(enuSystemClass.Standalone)
        Call MyBase.InitializeDescription("RTM7", "RTM7", sSummary)
        Call MyBase.InitializeDisplaySettings(asDisplay.Length, asDisplay, acDisplay, aeLines, anWidth)
        Call MyBase.InitializeParameters(asParamName.Length, asParamName, aeParamType, afDefault)
        Call MyBase.InitializeParameterDisplaySettings(afMin, afMax, Nothing, Nothing, Nothing, Nothing)
        Call MyBase.InitializeOptimization(afStart, afStop, afStep, abOptimize)
    End Sub

#Region "Subroutine to Calculate the Warmup"

    ''' <summary>
    ''' Always returns 5 and ignores afMaxParm.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer 'return max periods needed to calculate
        WarmupPeriod = mnPeriods
    End Function

#End Region

#Region "Subroutine to Generate Signals"

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                       ByVal lEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)

        ' Same logic as the plot path, but with no plot object and plotting off.
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

#End Region

#Region "Subroutines to Create Plot and Test Points"

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)

        ' Recomputes every bar from 0 to NumRec-1.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CNSDPBase, _
                           ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As CSystemPlotBase, _
                           ByVal bPlot As Boolean)
        Dim afRSI() As Single
        Dim afParam(3) As Single
        Dim asZones(3) As String
        Dim nNumRec As Integer
        Dim nPeriods As Integer

        nPeriods = 6
        nNumRec = lEndRec - lStartRec + 1
        ' More bars than RSI periods are needed. With 6 periods that means at least 7 records.
        If nNumRec <= 0 Or nPeriods < 1 Or nNumRec <= nPeriods Then Exit Sub

        If oIndicators.indRelStrengthIndex(lStartRec, nNumRec, oDP.ArrClose(), nPeriods, afRSI) = False Then Exit Sub
        ' Signals begin where the RSI first has a value. For example, lStartRec 0 gives a first
        ' bar of 6.
        Call GenerateSignalsRTM7(lStartRec + nPeriods, lEndRec, oDP, oIndicators, afRSI, oSignals)

    End Sub

#End Region

#Region "RTM7 Rule"

    ''' <summary>
    ''' The first loop marks setup bars. The second loop applies the filters and plots signals only
    ''' on those bars.
    ''' </summary>
    Private Sub GenerateSignalsRTM7(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                    ByVal oDP As CNSDPBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByRef afDest() As Single, _
                                    ByVal oSignals As CSignalsBase)
        Dim fPrevDest As Single
        Dim nState As Integer
        Dim x As Integer
        Dim bSetUpF As Boolean
        Dim bWaitBarPat As Boolean
        Dim bWaitTwoBars As Boolean
        Dim bBuyFind As Boolean
        Dim bSellFind As Boolean
        Dim fLimitOversold As Single
        Dim fLimitOverbought As Single
        Dim abBuySetUp() As Boolean
        Dim abSellSetUp() As Boolean
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afHighstHiIndex() As Single
        Dim afLowestLoIndex() As Single
        Dim afTII() As Single
        Dim afUpGaps() As Single
        Dim afDnGaps() As Single
        Dim afSellSmoothVol() As Single
        Dim afBuySmoothVol() As Single

        afClose = oDP.ArrClose()
        afHigh = oDP.ArrHigh()
        afLow = oDP.ArrLow()

        'Highest High
        If oIndicators.indHighestHigh(lStartRec, lEndRec - lStartRec + 1, afHigh, 5, afHighstHiIndex) = False Then Exit Sub

        'Lowest Low
        If oIndicators.indLowestLow(lStartRec, lEndRec - lStartRec + 1, afLow, 3, afLowestLoIndex) = False Then Exit Sub

        'Trend Intensity Index (TII)
        If oIndicators.indTrendIntensityIndex(lStartRec, lEndRec - lStartRec + 1, afClose, 60, 30, afTII) = False Then Exit Sub

        'Gap Counter Up
        If oIndicators.indGapCounter(lStartRec, lEndRec - lStartRec + 1, oDP.ArrOpen, afHigh, afLow, afClose, 2, 1, enuPriceUnit.percent, 14, True, False, afUpGaps) = False Then Exit Sub

        'Gap Counter Down
        If oIndicators.indGapCounter(lStartRec, lEndRec - lStartRec + 1, oDP.ArrOpen, afHigh, afLow, afClose, 2, 1, enuPriceUnit.percent, 14, False, True, afDnGaps) = False Then Exit Sub

        'Smooth True Volatility.
        If oIndicators.indWildersVolatility(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, 14, afSellSmoothVol) = False Then Exit Sub

        'Smooth True Volatility 2.
        If oIndicators.indWildersVolatility(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, 2, afBuySmoothVol) = False Then Exit Sub

        'Assignment of the variables:
        fLimitOversold = 15
        fLimitOverbought = 85
        ' This lets the first crossing of either limit arm a search, whatever nState holds. It is
        ' cleared as soon as any crossing arms one.
        bWaitTwoBars = True
        bBuyFind = False
        bSellFind = False

        'Starts from RSI is avail. To first
        x = lStartRec

        'Initialize Arrays, for setup arrows
        ReDim abBuySetUp(lEndRec)
        ' Sized to lEndRec+1 so both arrays are indexed by absolute record.
        ReDim abSellSetUp(lEndRec)

        'Sees if the RSI was above/below limit on the bar before the first RSI
        If x <= lEndRec Then
            ' The first bar only seeds the previous RSI value. Comparisons start on the next bar.
            fPrevDest = afDest(x)
            x = x + 1
        End If

        'Begin loop
        Do While x <= lEndRec

            'Buy criteria

            ' If a ‘Buy” is being looked For And The RSI Is below the oversold limit on the bar before And the RSI turns up,
            ' then set buy setup on that bar
            If bWaitBarPat = False AndAlso bBuyFind <> False AndAlso fPrevDest < fLimitOversold AndAlso afDest(x) > fPrevDest Then
                ' The setup branches are tested before the limit crossings, so a setup bar never
                ' also re-arms. Buy and sell setups alternate through the find flags.
                bSetUpF = True
                abBuySetUp(x) = True

                nState = 1

                'Set flags
                bBuyFind = False
                bSellFind = True

                'If a ‘Sell” is being looked For And The RSI Is above the overbought limit on the bar before And the RSI turns down,
                'then set sell setup on that bar
            ElseIf bWaitBarPat = False AndAlso bSellFind <> False AndAlso fPrevDest > fLimitOverbought AndAlso afDest(x) < fPrevDest Then
                bSetUpF = True
                abSellSetUp(x) = True

                nState = 2

                'Set flags
                bBuyFind = True
                bSellFind = False

            '***********************************************************************
            'Hit the Limit:
            '***********************************************************************

            'If RSI crosses downwards the oversold limit after a buy setup (or at the start), then change signal to neutral and look for a buy.
            ElseIf fPrevDest > fLimitOversold AndAlso afDest(x) < fLimitOversold Then
                ' A fresh dip below 15 re-arms buying only after a buy setup (nState 1) or at the
                ' start. Resetting nState to 0 allows one re-arm per setup. Touching exactly 15 is
                ' not a crossing.
                If nState = 1 OrElse bWaitTwoBars <> False Then
                    nState = 0
                    bBuyFind = True
                    bWaitTwoBars = False
                End If
                'If RSI crosses upwards the overbought limit after a sell setup (or at the start), then change signal to neutral and look for a sell.
            ElseIf fPrevDest < fLimitOverbought AndAlso afDest(x) > fLimitOverbought Then
                ' Same rule for 85 after a sell setup.
                If nState = 2 OrElse bWaitTwoBars <> False Then
                    nState = 0
                    bSellFind = True
                    bWaitTwoBars = False
                End If
            End If

            'Delay for Signal:
            If bSetUpF Then 'Bar stuff is to account for live trading
                ' Blocks setups on the bar after a setup. Limit crossings on that bar are still
                ' processed, and the block clears at that bar's end.
                bWaitBarPat = True
                bSetUpF = False
            ElseIf bWaitBarPat Then
                bWaitBarPat = False
            End If

            'Sets the previous number to the current number
            fPrevDest = afDest(x)

            'Next bar
            x = x + 1
        Loop

        'Finds RTM7 signals, if setups have been indentified:
        For x = lStartRec To lEndRec
            'Buy condition
            If abBuySetUp(x) Then
                ' Buy filter: the low must sit under the 5-bar highest high less the 14-bar
                ' volatility. TII must exceed 95, and there must be no counted up gaps. The close
                ' must be below the high less a quarter of the 2-bar volatility. For example, a
                ' high of 100 and a 2-bar volatility of 4 require a close under 99.
                If afLow(x) < afHighstHiIndex(x) - afSellSmoothVol(x) AndAlso afTII(x) > 95 AndAlso afUpGaps(x) < 1 _
                        AndAlso afClose(x) < afHigh(x) - (afBuySmoothVol(x) * 0.25) Then _
                    Call oSignals.AddSignalToPlot(enuSignals.RTM7UP, x, afDest(x), enuPCDChartZone.onLONGCurve)
            ElseIf abSellSetUp(x) Then
                'Sell condition
                If afHigh(x) > afLowestLoIndex(x) + afSellSmoothVol(x) AndAlso afTII(x) < 5 _
                        AndAlso afDnGaps(x) < 1 AndAlso afClose(x) > afLow(x) + (afBuySmoothVol(x) * 0.25) Then _
                    Call oSignals.AddSignalToPlot(enuSignals.RTM7DN, x, afDest(x), enuPCDChartZone.onLONGCurve)
            End If
        Next x

    End Sub
#End Region

End Class
