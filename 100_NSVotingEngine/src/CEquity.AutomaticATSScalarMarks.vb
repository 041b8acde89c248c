' Scores simulated equity curves and trades inside a date window, picks the best symbol, formula
' and strategy combinations for each period, turns those picks into date-gated market states, and
' writes CSV logs of scores and trades. The scoring functions are Shared and work only on the
' arrays passed to them. The selection step returns a date-keyed list of picked keys, and
' AutomaticATS_SetCombinations consumes that list. Each key holds the symbol and formula joined by
' ":", then Chr(1), then the strategy name. CalculateStats refills the shared moTrades list on
' every call.
Imports CallaRo
Imports PrilaVikStoreAPI.DataStoreBASE

Partial Public Class CEquity
    Implements IDisposable, IDPCache

#Region " Class Level Declarations "

    ''' <summary>
    ''' Maps each enabled method's name to the trades found for it by the last CalculateStats call.
    ''' It is cleared at the start of each call, and Add throws if two methods share a name.
    ''' </summary>
    Private moTrades As Generic.SortedList(Of String, CTradeInfo())

#End Region

#Region "Automatic ATS related functions"


#Region "   Member functions related to Automatic ATS to calculate scalar marks"

    ''' <summary>
    ''' Calculate scalar marks
    ''' </summary>
    ''' <param name="oEquityRunDetails">The equity </param>
    ''' <param name="dStartDate">The start date from which to calculate scalar mark</param>
    ''' <param name="dEndDate">The end date at which to calculate scalar mark</param>
    ''' <returns>The scalar mark</returns>
    ''' <remarks></remarks>
    Private Shared Function AutomaticATS_CalculateScalarStability(ByVal oEquityRunDetails As CEquityRunDetails, ByVal dStartDate As Date, ByVal dEndDate As Date) As Single
        ' A 20-bar period gives an EMA multiplier of 2 / 21, about 0.095.
        Dim iEMAPeriod As Integer
        iEMAPeriod = 20

        With oEquityRunDetails
            Dim sEMAMult As Single
            Dim sEMA As Single
            Dim sEquityPeak As Single
            Dim sTotalDiff As Single
            Dim sTotalPeak As Single

            ' A missing or empty equity array scores 0. adSimDates must be at least as long as
            ' afEquity, because both are indexed by the same bar number.
            If (.afEquity Is Nothing) OrElse (.afEquity.Length = 0) Then Return (0)

            sEMAMult = CDec(2 / (iEMAPeriod + 1))
            ' Seeding the EMA with the first equity value leaves it unchanged on bar 0, so bar 0
            ' never counts as above the EMA.
            sEMA = .afEquity(0)

            ' The EMA and the running peak are updated on every bar, including bars outside the
            ' window. Earlier history therefore shapes the window's result, and only the two sums
            ' are limited to the window.
            For iEquityNum = 0 To .afEquity.Length - 1

                sEMA = sEMAMult * (.afEquity(iEquityNum)) + (1 - sEMAMult) * (sEMA)

                ' Adds up how far equity sits above its EMA on window bars.
                If .afEquity(iEquityNum) > sEMA AndAlso
                               .adSimDates(iEquityNum) >= dStartDate AndAlso .adSimDates(iEquityNum) <= dEndDate Then

                    sTotalDiff = sTotalDiff + .afEquity(iEquityNum) - sEMA
                End If

                ' The peak starts at 0, so equity that never rises above 0 never sets a peak. A
                ' bar equal to the peak falls through to the Else branch and adds nothing.
                If .afEquity(iEquityNum) > sEquityPeak Then
                    sEquityPeak = .afEquity(iEquityNum)
                Else

                    ' Adds up the distance below the running peak on window bars.
                    If .adSimDates(iEquityNum) >= dStartDate AndAlso .adSimDates(iEquityNum) <= dEndDate Then

                        sTotalPeak = sTotalPeak + sEquityPeak - .afEquity(iEquityNum)
                    End If

                End If
            Next

            ' The result equals sTotalDiff / (sTotalDiff + sTotalPeak), so it lies between 0 and
            ' 1. For example, an above-EMA total of 30 and a below-peak total of 10 give 1 - 10 /
            ' 40 = 0.75. A window with neither kind of bar returns 0.
            If sTotalDiff + sTotalPeak > 0.0 Then
                Dim sngAllBarsStability As Single
                sngAllBarsStability = 1.0! - (sTotalPeak / (sTotalDiff + sTotalPeak))
                Return (sngAllBarsStability)

            Else
                Return (0.0!)
            End If

        End With

    End Function

    ''' <summary>
    ''' Calculate scalar marks
    ''' </summary>
    ''' <param name="dStartDate">The start date from which to calculate scalar mark</param>
    ''' <param name="dEndDate">The end date at which to calculate scalar mark</param>
    ''' <returns>The scalar mark</returns>
    ''' <remarks></remarks>
    Private Shared Function AutomaticATS_CalculateScalarMark(ByVal adSimDates As Date(), ByVal afEquity As Single(), ByVal aoTrades() As CTradeInfo,
                                                       ByVal dStartDate As Date, ByVal dEndDate As Date) As Single
        ' sTradesPerDay is filled later with the mean drawdown over all window bars, not with a
        ' count of trades.
        Dim sWinRate As Single
        Dim sTradesPerDay As Single
        Dim sDDMean As Single
        Dim sStart As Single
        Dim sEnd As Single
        Dim sPeak As Single
        Dim iNum As Integer
        Dim sDD As Single
        Dim sTPD As Single
        Dim iNumberTradingDays As Integer
        Dim sDDMeanAbsoluteDeviation As Single
        Dim iStartBar As Integer = -1
        Dim iEndBar As Integer = -1
        Dim sDDMin As Single
        Dim iTotalTrades As Integer
        Dim iWinningTrades As Integer

        ' A trade counts only when both its entry and its exit fall inside the window. Trades with
        ' zero net profit count as wins.
        For Each oTrade In aoTrades
            If oTrade.dEntryDate >= dStartDate AndAlso oTrade.dEntryDate <= dEndDate AndAlso
                        oTrade.dExitDate >= dStartDate AndAlso oTrade.dExitDate <= dEndDate Then

                iTotalTrades = iTotalTrades + 1

                If oTrade.dblNetProfit >= 0.0! Then
                    iWinningTrades = iWinningTrades + 1
                End If

                ' sTPD sums each trade's return, net profit divided by total invested. Trades with
                ' no positive investment still count in the totals but add no return.
                If oTrade.dblTotalInvest > 0.0! Then
                    sTPD = sTPD + CSng(oTrade.dblNetProfit / oTrade.dblTotalInvest)
                End If

            End If

        Next

        If iTotalTrades > 0 Then
            sWinRate = iWinningTrades / iTotalTrades
        Else
            sWinRate = 0.0!

        End If

        ' First pass. It finds the first and last window bars and measures each bar's drawdown
        ' from the window's own running peak as a negative fraction. For example, a peak of 100
        ' and equity of 90 give -0.1. At least one bar must fall in the window, because iStartBar
        ' is used directly as an index afterwards.
        For iEquityNum = 0 To adSimDates.Length - 1
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then
                If iStartBar = -1 Then iStartBar = iEquityNum
                iEndBar = iEquityNum

                If afEquity(iEquityNum) > sPeak Then
                    sPeak = afEquity(iEquityNum)
                    sDD = 0.0!
                Else
                    ' Only bars at or below the peak feed sDDMin (the deepest drawdown) and
                    ' sDDMean, so new-peak bars do not dilute the mean.
                    sDD = (afEquity(iEquityNum) - sPeak) / sPeak
                    If sDD < sDDMin Then sDDMin = sDD
                    sDDMean = sDDMean + sDD
                    iNumberTradingDays += 1
                End If

            End If
        Next

        sStart = afEquity(iStartBar)
        sEnd = afEquity(iEndBar)

        If iNumberTradingDays > 0 Then
            sDDMean = sDDMean / iNumberTradingDays
        Else
            sDDMean = 0.0!
        End If

        ' The peak is reset so the second pass measures drawdowns from scratch within the window.
        sPeak = 0.0!

        ' Second pass. It averages the drawdown over every window bar, counting new-peak bars as
        ' 0. This differs from sDDMean, which skips those bars.
        For iEquityNum = 0 To adSimDates.Length - 1
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then

                If afEquity(iEquityNum) > sPeak Then
                    sPeak = afEquity(iEquityNum)
                    sDD = 0.0!
                Else
                    sDD = (afEquity(iEquityNum) - sPeak) / sPeak
                End If

                sTradesPerDay = sTradesPerDay + sDD
                iNum += 1
            End If
        Next

        If iNum > 0 Then
            sTradesPerDay = sTradesPerDay / iNum
        Else
            sTradesPerDay = 0.0!
        End If

        iNum = 0
        sPeak = 0.0!
        ' Third pass. It computes the mean absolute deviation of each bar's drawdown around the
        ' all-bar mean from the second pass.
        For iEquityNum = 0 To adSimDates.Length - 1
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then

                If afEquity(iEquityNum) > sPeak Then
                    sPeak = afEquity(iEquityNum)
                    sDD = 0.0!
                Else
                    sDD = (afEquity(iEquityNum) - sPeak) / sPeak
                End If

                sDDMeanAbsoluteDeviation = sDDMeanAbsoluteDeviation + Math.Abs(sDD - sTradesPerDay)
                iNum += 1
            End If
        Next
        sDDMeanAbsoluteDeviation = sDDMeanAbsoluteDeviation / iNum


        ' Both drawdown terms are squared, so their signs drop out and the sign of the score
        ' follows sTPD. Example: sTPD 0.5, sDDMean -0.05, 10 trades, end/start 1.2, sDDMin -0.2,
        ' win rate 0.6 and deviation 0.02 give 200 × (1e4 × 1e6 × 1.2 × 1e-25 / 0.04) × 30 ≈
        ' 1.8e-10.
        If sDDMean <> 0.0! AndAlso sStart > 0.0! AndAlso Math.Pow(Math.Abs(sDDMin), 2.0) > 0.0 AndAlso
                    sTradesPerDay <> 0.0! Then
            Dim sngScore = sTPD / Math.Pow(sDDMean, 2.0) * (Math.Pow(iTotalTrades, 4.0) * 1000000.0 * (sEnd / sStart) * 1.0E-25 / Math.Pow(sDDMin, 2.0)) _
                    * (sWinRate / sDDMeanAbsoluteDeviation)

            Return (sngScore)
        Else
            Return (0.0!)
        End If

    End Function

    ''' <summary>
    ''' Calculate scalar marks
    ''' </summary>
    ''' <param name="dStartDate">The start date from which to calculate scalar mark</param>
    ''' <param name="dEndDate">The end date at which to calculate scalar mark</param>
    ''' <returns>The scalar mark</returns>
    ''' <remarks></remarks>
    Private Shared Function AutomaticATS_CalculateScalarMark1(ByVal adSimDates As Date(), ByVal afEquity As Single(), ByVal aoTrades() As CTradeInfo,
                                                       ByVal dStartDate As Date, ByVal dEndDate As Date) As Single
        ' Repeats the passes of AutomaticATS_CalculateScalarMark exactly. Only the scale constant
        ' in the final formula differs.
        Dim sWinRate As Single
        Dim sTradesPerDay As Single
        Dim sDDMean As Single
        Dim sStart As Single
        Dim sEnd As Single
        Dim sPeak As Single
        Dim iNum As Integer
        Dim sDD As Single
        Dim sTPD As Single
        Dim iNumberTradingDays As Integer
        Dim sDDMeanAbsoluteDeviation As Single
        Dim iStartBar As Integer = -1
        Dim iEndBar As Integer = -1
        Dim sDDMin As Single
        Dim iTotalTrades As Integer
        Dim iWinningTrades As Integer

        For Each oTrade In aoTrades
            If oTrade.dEntryDate >= dStartDate AndAlso oTrade.dEntryDate <= dEndDate AndAlso
                        oTrade.dExitDate >= dStartDate AndAlso oTrade.dExitDate <= dEndDate Then

                iTotalTrades = iTotalTrades + 1

                If oTrade.dblNetProfit >= 0.0! Then
                    iWinningTrades = iWinningTrades + 1
                End If

                If oTrade.dblTotalInvest > 0.0! Then
                    sTPD = sTPD + CSng(oTrade.dblNetProfit / oTrade.dblTotalInvest)
                End If

            End If

        Next

        If iTotalTrades > 0 Then
            sWinRate = iWinningTrades / iTotalTrades
        Else
            sWinRate = 0.0!

        End If

        For iEquityNum = 0 To adSimDates.Length - 1
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then
                If iStartBar = -1 Then iStartBar = iEquityNum
                iEndBar = iEquityNum

                If afEquity(iEquityNum) > sPeak Then
                    sPeak = afEquity(iEquityNum)
                    sDD = 0.0!
                Else
                    sDD = (afEquity(iEquityNum) - sPeak) / sPeak
                    If sDD < sDDMin Then sDDMin = sDD
                    sDDMean = sDDMean + sDD
                    iNumberTradingDays += 1
                End If

            End If
        Next

        sStart = afEquity(iStartBar)
        sEnd = afEquity(iEndBar)

        If iNumberTradingDays > 0 Then
            sDDMean = sDDMean / iNumberTradingDays
        Else
            sDDMean = 0.0!
        End If

        sPeak = 0.0!

        For iEquityNum = 0 To adSimDates.Length - 1
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then

                If afEquity(iEquityNum) > sPeak Then
                    sPeak = afEquity(iEquityNum)
                    sDD = 0.0!
                Else
                    sDD = (afEquity(iEquityNum) - sPeak) / sPeak
                End If

                sTradesPerDay = sTradesPerDay + sDD
                iNum += 1
            End If
        Next

        If iNum > 0 Then
            sTradesPerDay = sTradesPerDay / iNum
        Else
            sTradesPerDay = 0.0!
        End If

        iNum = 0
        sPeak = 0.0!
        For iEquityNum = 0 To adSimDates.Length - 1
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then

                If afEquity(iEquityNum) > sPeak Then
                    sPeak = afEquity(iEquityNum)
                    sDD = 0.0!
                Else
                    sDD = (afEquity(iEquityNum) - sPeak) / sPeak
                End If

                sDDMeanAbsoluteDeviation = sDDMeanAbsoluteDeviation + Math.Abs(sDD - sTradesPerDay)
                iNum += 1
            End If
        Next
        sDDMeanAbsoluteDeviation = sDDMeanAbsoluteDeviation / iNum


        If sDDMean <> 0.0! AndAlso sStart > 0.0! AndAlso Math.Pow(Math.Abs(sDDMin), 2.0) > 0.0 AndAlso
                    sTradesPerDay <> 0.0! Then
            ' The 1.0E-19 factor makes every score here 1e6 times the score from
            ' AutomaticATS_CalculateScalarMark for the same inputs.
            Dim sngScore = sTPD / Math.Pow(sDDMean, 2.0) * (Math.Pow(iTotalTrades, 4.0) * 1000000.0 * (sEnd / sStart) * 1.0E-19 / Math.Pow(sDDMin, 2.0)) _
                    * (sWinRate / sDDMeanAbsoluteDeviation)

            Return (sngScore)
        Else
            Return (0.0!)
        End If

    End Function

    ''' <summary>
    ''' Write the header line of the scalar mark log
    ''' </summary>
    ''' <param name="oLogScalarCalc">The log to write to</param>
    ''' <remarks></remarks>
    Private Shared Sub AutomaticATS_CalculateScalarMark2LogHeader(ByVal oLogScalarCalc As IO.StreamWriter)
        ' The columns must stay in the same order as the row written by
        ' AutomaticATS_CalculateScalarMark2. Every field is quoted and followed by a comma, so
        ' each line ends with a trailing comma.
        oLogScalarCalc.Write("""StartDate"",")
        oLogScalarCalc.Write("""BTEndDate"",")
        oLogScalarCalc.Write("""EndDate"",")

        oLogScalarCalc.Write("""StartingEquity"",")
        oLogScalarCalc.Write("""BTEquity"",")
        oLogScalarCalc.Write("""EndingEquity"",")

        oLogScalarCalc.Write("""NumTrades"",")
        oLogScalarCalc.Write("""HR"",")
        oLogScalarCalc.Write("""CARAll"",")
        oLogScalarCalc.Write("""CARBT"",")
        oLogScalarCalc.Write("""CARFT"",")

        oLogScalarCalc.Write("""AvgVarianceAll"",")
        oLogScalarCalc.Write("""AvgVarianceBT"",")
        oLogScalarCalc.Write("""AvgVarianceFT"",")

        oLogScalarCalc.Write("""Score"",")

        oLogScalarCalc.WriteLine("")
    End Sub

    ''' <summary>
    ''' Calculate scalar marks
    ''' </summary>
    ''' <param name="oMethod"></param>
    ''' <param name="dStartDate">The start date from which to calculate scalar mark</param>
    ''' <param name="dEndDate">The end date at which to calculate scalar mark</param>
    ''' <returns>The scalar mark</returns>
    ''' <remarks></remarks>
    Private Shared Function AutomaticATS_CalculateScalarMark2(ByVal oMethod As CITSMethod, ByVal adSimDates As Date(), ByVal afEquity As Single(), ByVal aoTrades() As CTradeInfo,
                                                       ByVal dStartDate As Date, ByVal dEndDate As Date, colParam As Generic.SortedList(Of String, Single),
                                                       ByVal oLogScalarCalc As IO.StreamWriter) As Single
        ' The number of final window bars held back as the forward-test segment. The bars before
        ' it form the back-test segment.
        Dim iMWSBars = oMethod.AutoMark2InternalFTBars
        Dim iStart As Integer = -1
        Dim iNumTrades As Integer
        Dim iNumWinningTrades As Integer
        Dim iEndMWS As Integer
        Dim iEnd As Integer

        ' iStart and iEnd become the first and last bars whose dates fall in the window.
        For iEquityNum = 0 To adSimDates.Length - 1
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then
                If iStart = -1 Then iStart = iEquityNum
                iEnd = iEquityNum
            End If
        Next

        ' The split bar is iEnd minus the held-back bars, but never earlier than 20% of the way
        ' into the window. For example, with iStart 0 and iEnd 1000, 250 held-back bars split at
        ' 750, while 900 would give 100 and is raised to 200.
        iEndMWS = iEnd - iMWSBars
        If iEndMWS < CInt((iEnd - iStart) * 0.2) + iStart Then iEndMWS = CInt((iEnd - iStart) * 0.2) + iStart
        Dim dCurBTEndDate = adSimDates(iEndMWS)

        Dim sStartEquity As Single = afEquity(iStart)
        ' Annualised growth assumes 250 bars per year. For example, 100 growing to 121 over 500
        ' bars gives 1.21^0.5 - 1 = 0.10. Unlike the Dradefen score, the bar count here is iEnd -
        ' iStart, not iEnd - iStart + 1.
        Dim sAllBarsCARAnn As Single = ((1.0! + (afEquity(iEnd) - afEquity(iStart)) / afEquity(iStart)) ^ (250 / (iEnd - iStart))) - 1.0
        ' Back-test growth is annualised over iStart to iEndMWS, and forward-test growth over
        ' iEndMWS to iEnd. Both use the same 250-bars-per-year rule as the all-bars figure.
        Dim sBTBarsCARAnn As Single = ((1.0! + (afEquity(iEndMWS) - afEquity(iStart)) / afEquity(iStart)) ^ (250 / (iEndMWS - iStart))) - 1.0
        Dim sFTBarsCARAnn As Single = ((1.0! + (afEquity(iEnd) - afEquity(iEndMWS)) / afEquity(iEndMWS)) ^ (250 / (iEnd - iEndMWS))) - 1.0

        ' Trades are counted only if they lie wholly inside the back-test segment, so iNumTrades
        ' and sHR describe that segment alone.
        For Each oTrade In aoTrades
            If oTrade.dEntryDate >= dStartDate AndAlso oTrade.dEntryDate <= dCurBTEndDate AndAlso
                            oTrade.dExitDate >= dStartDate AndAlso oTrade.dExitDate <= dCurBTEndDate Then
                iNumTrades += 1
                If oTrade.dblNetProfit >= 0.0! Then
                    iNumWinningTrades += 1
                End If
            End If
        Next

        Dim sHR As Single

        If iNumTrades > 0 Then
            sHR = iNumWinningTrades / iNumTrades
        Else
            sHR = 0.0!
        End If

        Dim sExpectedEquity As Single
        Dim sBarDD As Single

        Dim sBTBarsDDSum = 0.0!
        Dim sFTBarsDDSum = 0.0!
        Dim sAllBarsDDSum = 0.0!

        For iEquityNum = iStart To iEnd
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then

                ' Each bar is compared with a smooth curve that compounds the back-test growth
                ' rate from the starting equity. For example, start 100 and rate 0.10 give 110
                ' after 250 bars, so equity of 99 deviates by 11 / 110 = 0.1.
                sExpectedEquity = sStartEquity * CSng((1.0! + sBTBarsCARAnn) ^ ((iEquityNum - iStart) / 250.0))
                sBarDD = Math.Abs((afEquity(iEquityNum) - sExpectedEquity) / sExpectedEquity)

                sAllBarsDDSum = sAllBarsDDSum + sBarDD

                ' The split bar itself belongs to the back-test sums.
                If iEquityNum <= iEndMWS Then
                    sBTBarsDDSum = sBTBarsDDSum + sBarDD
                Else
                    sFTBarsDDSum = sFTBarsDDSum + sBarDD
                End If

            End If

        Next

        Dim sBTBarsDDAvg As Single
        Dim sFTBarsDDAvg As Single
        Dim sAllBarsDDAvg As Single

        ' Each sum is divided by its segment's bar count: iEnd - iStart + 1 for all bars, iEndMWS
        ' - iStart + 1 for the back test and iEnd - iEndMWS for the forward test.
        sAllBarsDDAvg = sAllBarsDDSum / (iEnd - iStart + 1)
        sBTBarsDDAvg = sBTBarsDDSum / (iEndMWS - iStart + 1)
        sFTBarsDDAvg = sFTBarsDDSum / (iEnd - (iEndMWS + 1) + 1)

        Dim sScore As Single

        ' Score = trades × hit rate × (all-bars growth / all-bars deviation) × (back-test plus
        ' forward-test growth / back-test plus forward-test deviation). If either denominator is
        ' zero, the score is Single.MinValue, so it ranks below any real score.
        If sAllBarsDDAvg <> 0.0! AndAlso (sBTBarsDDAvg + sFTBarsDDAvg) <> 0.0! Then
            sScore = iNumTrades * sHR * (sAllBarsCARAnn / sAllBarsDDAvg) * ((sBTBarsCARAnn + sFTBarsCARAnn) / (sBTBarsDDAvg + sFTBarsDDAvg))
        Else
            sScore = Single.MinValue
        End If

        ' One row per call, with values converted to text by default string concatenation, in the
        ' header's column order.
        oLogScalarCalc.Write("""" & dStartDate & """,")
        oLogScalarCalc.Write("""" & dCurBTEndDate & """,")
        oLogScalarCalc.Write("""" & dEndDate & """,")

        oLogScalarCalc.Write("""" & afEquity(iStart) & """,")
        oLogScalarCalc.Write("""" & afEquity(iEndMWS) & """,")
        oLogScalarCalc.Write("""" & afEquity(iEnd) & """,")

        oLogScalarCalc.Write("""" & iNumTrades & """,")
        oLogScalarCalc.Write("""" & sHR & """,")
        oLogScalarCalc.Write("""" & sAllBarsCARAnn & """,")
        oLogScalarCalc.Write("""" & sBTBarsCARAnn & """,")
        oLogScalarCalc.Write("""" & sFTBarsCARAnn & """,")

        oLogScalarCalc.Write("""" & sAllBarsDDAvg & """,")
        oLogScalarCalc.Write("""" & sBTBarsDDAvg & """,")
        oLogScalarCalc.Write("""" & sFTBarsDDAvg & """,")

        oLogScalarCalc.Write("""" & sScore & """,")

        oLogScalarCalc.WriteLine("")
        Return (sScore)

    End Function


    ''' <summary>
    ''' Calculate scalar marks
    ''' </summary>
    ''' <param name="oMethod"></param>
    ''' <param name="dStartDate">The start date from which to calculate scalar mark</param>
    ''' <param name="dEndDate">The end date at which to calculate scalar mark</param>
    ''' <returns>The scalar mark</returns>
    ''' <remarks></remarks>
    Private Shared Function AutomaticATS_CalculateScalarDradefen(ByVal oMethod As CITSMethod, ByVal adSimDates As Date(), ByVal afEquity As Single(), ByVal aoTrades() As CTradeInfo,
                                                       ByVal dStartDate As Date, ByVal dEndDate As Date, colParam As Generic.SortedList(Of String, Single)) As Single
        ' This starting value is replaced by the method's setting before it is used.
        Dim AutoSmoothMaxDD As Single = 0.1
        Dim sRunningPeak As Single
        Dim iPeakBarNum As Integer
        Dim iPhaseNum As Integer
        Dim iNumUnderwater As Integer
        Dim iStart As Integer = -1
        Dim iEnd As Integer = -1


        Dim iPhaseTimeLengthAdj As Integer

        Dim sUnderwaterScalar As Single
        Dim sEnd As Single
        Dim sStart As Single
        Dim sCAR As Single
        Dim sCARTarget As Single
        Dim sCARFactor As Single

        sCARTarget = oMethod.AutoSmoothTargetCAR
        AutoSmoothMaxDD = oMethod.AutoSmoothMaxDD 'Max dd above peak before panic

        ' The loop starts at bar 1 because each bar is compared with the bar before it, so bar 0
        ' is never counted even if its date is in the window. iPeakBarNum counts window bars.
        For iEquityNum = 1 To adSimDates.Length - 1
            If adSimDates(iEquityNum) >= dStartDate AndAlso adSimDates(iEquityNum) <= dEndDate Then

                If afEquity(iEquityNum) > afEquity(iEquityNum - 1) Then
                    iPhaseNum += 1
                End If
                iPeakBarNum += 1

                If afEquity(iEquityNum) > sRunningPeak Then
                    sRunningPeak = (afEquity(iEquityNum))
                Else
                    ' A bar is underwater when its drop below the running peak, divided by the
                    ' current equity rather than the peak, exceeds the limit, or when equity is 0.
                    ' For example, with a limit of 0.1 and a peak of 110, equity of 100 gives
                    ' exactly 0.1 and does not count, while 95 gives about 0.158 and does.
                    If afEquity(iEquityNum) = 0.0! OrElse ((sRunningPeak - afEquity(iEquityNum)) / afEquity(iEquityNum)) > AutoSmoothMaxDD Then
                        iNumUnderwater += 1
                    End If
                End If

                If iStart = -1 Then iStart = iEquityNum
                iEnd = iEquityNum
            End If
        Next
        ' Windows with fewer than two counted bars score 0.
        If iPeakBarNum < 2 Then
            Return (0.0!)
        End If


        If iStart >= 0 AndAlso iEnd >= 0 Then
            sStart = afEquity(iStart)
            sEnd = afEquity(iEnd)
        Else
            Return (0.0!)
        End If

        ' Endpoint equity must be positive, both for the growth ratio and for the later phase
        ' ratios.
        If sStart <= 0.0! OrElse sEnd <= 0.0! Then Return (0.0!)

        If sStart > 0.0! Then
            ' Unlike AutomaticATS_CalculateScalarMark2, the bar count here is 1 + iEnd - iStart.
            ' So 100 growing to 121 with iEnd - iStart = 500 gives 1.21^(250/501) - 1 ≈ 0.0998.
            ' The growth factor is capped at 1 once growth exceeds the target: growth of 0.05
            ' against a target of 0.10 gives 0.5.
            sCAR = (((sEnd - sStart) / sStart + 1.0!) ^ (250.0 / (1 + iEnd - iStart))) - 1.0!
            If sCAR > sCARTarget Then
                sCARFactor = 1.0!
            Else
                sCARFactor = sCAR / sCARTarget
            End If

        End If

        ' Non-positive growth returns NaN, and the selection step skips NaN scores.
        If sCAR <= 0.0! Then Return (Single.NaN)

        ' The fraction of counted bars that were not underwater, with a floor of 0.1.
        sUnderwaterScalar = (iPeakBarNum - iNumUnderwater) / iPeakBarNum
        If sUnderwaterScalar < 0.1 Then
            sUnderwaterScalar = 0.1
        End If

        ' The phase length is a tenth of the window span, rounded, then held between 1 and 125
        ' bars (10 * 250 \ 20). For example, a span of 500 gives 50, 5000 gives 125, and 5 gives
        ' 0.5, which rounds to 0 and is raised to 1.
        iPhaseTimeLengthAdj = (iEnd - iStart) / 10
        iPhaseTimeLengthAdj = If(iPhaseTimeLengthAdj > 10 * 250 \ 20, 10 * 250 \ 20, If(iPhaseTimeLengthAdj < 1, 1, iPhaseTimeLengthAdj))

        Dim sEndEquity As Single
        Dim sStartEquity As Single
        Dim sPhaseCAR As Single
        Dim sUnderwaterCARTotal As Single
        Dim iNumUnderwaterItems As Integer
        Dim sngBC As Single

        ' Walks backward from the last bar in steps of the phase length. The phase length never
        ' exceeds iEnd - iStart, so at least one phase is measured and the division below is never
        ' by zero. The stop value keeps each phase's start bar at or after iStart.
        For iEquityNum = iEnd To iStart + iPhaseTimeLengthAdj Step -iPhaseTimeLengthAdj
            If (afEquity(iEquityNum - iPhaseTimeLengthAdj)) > 0.0! Then
                sEndEquity = afEquity(iEquityNum)
                sStartEquity = afEquity(iEquityNum - iPhaseTimeLengthAdj)

                sPhaseCAR = (((sEndEquity - sStartEquity) / sStartEquity + 1.0!) ^ (250.0 / (1 + iEquityNum - (iEquityNum - iPhaseTimeLengthAdj))) - 1.0!)
                ' Each phase that grows more slowly than the whole window adds a shortfall of 1 -
                ' phase growth / window growth, or a full 1 when phase growth is not positive. For
                ' example, window growth 0.10 with phase growth 0.05 adds 0.5, and phase growth
                ' -0.02 adds 1.
                If sPhaseCAR < sCAR And sCAR > 0.0! Then
                    sUnderwaterCARTotal += 1 - If(sPhaseCAR > 0.0!, sPhaseCAR / sCAR, 1.0!)
                End If
            Else
                ' Any phase starting at non-positive equity makes the whole score NaN.
                Return (Single.NaN)
            End If

            iNumUnderwaterItems += 1
        Next
        ' One minus the mean phase shortfall, with a floor of 0.1.
        sngBC = 1.0! - sUnderwaterCARTotal / iNumUnderwaterItems

        If sngBC < 0.1 Then
            sngBC = 0.1
        End If

        ' The three factors are each at most 1, so the score is at most 1. For example, 0.5 × 0.8
        ' × 0.9 = 0.36.
        Return (sCARFactor * sUnderwaterScalar * sngBC)

    End Function

    ''' <summary>
    ''' For each period end date, this picks up to three top-scoring keys with different strategy
    ''' parts. It writes every score to the CSV, marking each pick with V, and returns the picks per
    ''' date for AutomaticATS_SetCombinations.
    ''' </summary>
    Private Function AutomaticATS_SelectFinalCombinations_Dradefen(ByVal oScalarFile As IO.StreamWriter,
                                                         colScalarStats As Generic.SortedList(Of Date, Generic.SortedList(Of String, Single))) As Generic.SortedList(Of Date, Generic.SortedList(Of String, String))
        Dim colBest = New Generic.SortedList(Of Date, Generic.SortedList(Of String, String))

        For Each dEndDate In colScalarStats.Keys
            ' The training label is one year before the day after the end date.
            Dim dTrainMonth = dEndDate.AddDays(1).AddYears(-1)

            ' An end date with no scores gets no entry in the result and no CSV lines.
            If colScalarStats(dEndDate).Count > 0 Then
                Dim colBestPerMonth As New Generic.SortedList(Of String, String)
                colBest.Add(dEndDate, colBestPerMonth)

                Dim colUsedStrategies = New Generic.SortedList(Of String, String)

                ' Three selection rounds. Each round takes the best key still eligible.
                For iSearchTimes = 0 To 2
                    Dim sMaxKey = ""
                    Dim sMaxStrategy As String
                    Dim sngMax As Single

                    For Each sKey In colScalarStats(dEndDate).Keys
                        ' The strategy part follows Chr(1). A key is skipped if its strategy was
                        ' already picked, so each strategy is picked at most once per date.
                        sMaxStrategy = sKey.Substring(1 + sKey.IndexOf(Chr(1)))

                        Dim sngScalar = colScalarStats(dEndDate)(sKey)
                        ' While sMaxKey is empty, the first eligible non-NaN key is taken whatever
                        ' its value. After that, only strictly higher scores replace it, so ties
                        ' keep the key that comes first in sort order.
                        If Not Single.IsNaN(sngScalar) AndAlso ((sngScalar > sngMax) Or sMaxKey = "") AndAlso
                            Not colBestPerMonth.ContainsKey(sKey) AndAlso Not colUsedStrategies.ContainsKey(sMaxStrategy) Then
                            sMaxKey = sKey
                            sngMax = colScalarStats(dEndDate)(sKey)
                        End If
                    Next

                    ' A round adds nothing once no eligible key remains, so a date can end up with
                    ' fewer than three picks.
                    If Not sMaxKey = "" AndAlso Not colBestPerMonth.ContainsKey(sMaxKey) AndAlso Not Single.IsNaN(sngMax) Then
                        sMaxStrategy = sMaxKey.Substring(1 + sMaxKey.IndexOf(Chr(1)))

                        colBestPerMonth.Add(sMaxKey, sMaxKey)
                        colUsedStrategies.Add(sMaxStrategy, sMaxStrategy)
                    End If
                Next

                For Each sKey In colScalarStats(dEndDate).Keys
                    oScalarFile.WriteLine(Format(dTrainMonth, "MM/dd/yyyy") & "," & Format(dEndDate, "MM/dd/yyyy") & ",""" & sKey & """,""" &
                                          colScalarStats(dEndDate)(sKey) & """," & If(colBestPerMonth.ContainsKey(sKey), "V", ""))
                Next

            End If
        Next

        Return colBest

    End Function


    Private Sub AutomaticATS_SetCombinations(ByVal oMethod As CITSMethod, ByVal colBest As Generic.SortedList(Of Date, Generic.SortedList(Of String, String)))
        Dim sTradedStrategies As New Generic.List(Of String)

        ' The Default market state is switched off with a formula that is always false, then used
        ' as the template for every clone.
        Dim oMarketState As CITSMarketState = oMethod.GetMarketState("Default")
        oMarketState.Formula = "1<0"
        oMarketState.Symbol = "$SPX"

        For Each dDate In colBest.Keys
            Dim iMonthNum = 0
            For Each sSymbolStrategy In colBest(dDate).Keys
                Dim oCurMarketState As CITSMarketState = AutomaticATS_CloneMarketState(oMethod, oMarketState)

                ' The name covers the month ending at the end date. An index is added when the
                ' date has more than one pick, to keep names distinct.
                oCurMarketState.Name = Format(dDate.AddDays(1).AddMonths(-1), "yyyyMMdd") & " - " & Format(dDate, "yyyyMMdd") & If(colBest(dDate).Count > 1, " - " & iMonthNum, "")
                oCurMarketState.StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuUserSelection
                ' Splits the key. The strategy follows Chr(1), the symbol comes before ":" and the
                ' formula comes after it. Every key must contain both separators, because
                ' Substring is given their positions directly.
                Dim sStrategyToTrade As String = sSymbolStrategy.Substring(1 + sSymbolStrategy.IndexOf(Chr(1))).Trim
                sSymbolStrategy = sSymbolStrategy.Substring(0, sSymbolStrategy.IndexOf(Chr(1))).Trim
                oCurMarketState.Symbol = sSymbolStrategy.Substring(0, sSymbolStrategy.IndexOf(":")).Trim
                oCurMarketState.Formula = sSymbolStrategy.Substring(1 + sSymbolStrategy.IndexOf(":")).Trim
                ' The formula is limited to bars from the day after the end date up to, but not
                ' including, one month later. Bar dates are packed into an eight-digit yyyyMMdd
                ' integer so that plain integer comparison orders them.
                Dim dTrainStartDate As Date = dDate.AddDays(1)
                Dim dTrainEndDate As Date = dTrainStartDate.AddMonths(1)
                oCurMarketState.Formula = "((BarYear * 10000 + BarMonth*100 + BarDayOfMonth)>=" & Format(dTrainStartDate, "yyyyMMdd") & ")" &
                    " AND ((BarYear * 10000 + BarMonth*100 + BarDayOfMonth)<" & Format(dTrainEndDate, "yyyyMMdd") & ")" & " AND (" & oCurMarketState.Formula & ")"

                ' Every strategy is disabled, then only the picked one is enabled, or added if the
                ' clone does not already have it.
                For Each oStrategy In oCurMarketState.Strategies
                    oStrategy.Enabled = False
                Next

                Dim colSelectedStrat = From s In oCurMarketState.Strategies Where s.Name = sStrategyToTrade
                If colSelectedStrat.Count = 0 Then
                    oCurMarketState.Strategies.Add(New CITSMarketState.CStrategyRecord(sStrategyToTrade, True, True))
                Else
                    colSelectedStrat.First.Enabled = True
                End If

                oMethod.AddMarketState(oCurMarketState)
                iMonthNum += 1
            Next

        Next

    End Sub

    ''' <summary>
    ''' Writes one quoted CSV line per trade. Trades with zero entry shares are skipped, which also
    ''' keeps the per-share profit division away from zero.
    ''' </summary>
    Private Sub AutomaticATS_LogTrades(ByVal oMarketState As CITSMarketState, ByVal sStrategyName As String, ByVal oCurPeriodTP As INSTradePeriodPC,
                                            ByVal aoTrades() As CTradeInfo, ByVal oLogFile As IO.StreamWriter)
        If Not aoTrades Is Nothing Then
            For iTradeNum = 0 To aoTrades.Length - 1
                If Not aoTrades(iTradeNum).dblEntryShares = 0.0 Then
                    Dim iDollarEquityChange As Integer
                    ' The difference between the exit and entry dates after both are converted by
                    ' ConvertDateToTBO.
                    iDollarEquityChange = oCurPeriodTP.ConvertDateToTBO(aoTrades(iTradeNum).dExitDate) - oCurPeriodTP.ConvertDateToTBO(aoTrades(iTradeNum).dEntryDate)
                    ' Commas are removed from the text fields before they are quoted. The
                    ' per-share profit uses the absolute share count, so short positions keep the
                    ' sign of their net profit.
                    oLogFile.WriteLine("""" & oMarketState.Name.Replace(",", "") & """," &
                                            """" & oMarketState.Symbol.Replace(",", "") & """," &
                                       """" & sStrategyName.Replace(",", "") & """," &
                                       """" & aoTrades(iTradeNum).sSymbol.Replace(",", "") & """," &
                                       """" & Format(aoTrades(iTradeNum).dEntryDate, "MM/dd/yyyy") & """," &
                                       """" & Format(aoTrades(iTradeNum).dExitDate, "MM/dd/yyyy") & """," &
                                       """" & iDollarEquityChange & """," &
                                       """" & Format(aoTrades(iTradeNum).dblEntryPrice, "Currency") & """," &
                                       """" & Format(aoTrades(iTradeNum).dblNetProfit / Math.Abs(aoTrades(iTradeNum).dblEntryShares), "currency") & """," &
                                       """" & Format(aoTrades(iTradeNum).dblEntryShares, "0.##") & """")
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same columns as AutomaticATS_LogTrades without the market-state fields, plus the caller's
    ''' symbol. That symbol is written without comma removal.
    ''' </summary>
    Private Sub AutomaticATS_LogTradesStrategySymbol(ByVal sStrategyName As String, ByVal sSymbol As String, ByVal oCurPeriodTP As INSTradePeriodPC,
                                            ByVal aoTrades() As CTradeInfo, ByVal oLogFile As IO.StreamWriter)
        If Not aoTrades Is Nothing Then
            For iTradeNum = 0 To aoTrades.Length - 1
                If Not aoTrades(iTradeNum).dblEntryShares = 0.0 Then
                    Dim iDollarEquityChange As Integer
                    iDollarEquityChange = oCurPeriodTP.ConvertDateToTBO(aoTrades(iTradeNum).dExitDate) - oCurPeriodTP.ConvertDateToTBO(aoTrades(iTradeNum).dEntryDate)
                    oLogFile.WriteLine("""" & sStrategyName.Replace(",", "") & """," &
                                       """" & sSymbol & """," &
                                       """" & aoTrades(iTradeNum).sSymbol.Replace(",", "") & """," &
                                       """" & Format(aoTrades(iTradeNum).dEntryDate, "MM/dd/yyyy") & """," &
                                       """" & Format(aoTrades(iTradeNum).dExitDate, "MM/dd/yyyy") & """," &
                                       """" & iDollarEquityChange & """," &
                                       """" & Format(aoTrades(iTradeNum).dblEntryPrice, "Currency") & """," &
                                       """" & Format(aoTrades(iTradeNum).dblNetProfit / Math.Abs(aoTrades(iTradeNum).dblEntryShares), "currency") & """," &
                                       """" & Format(aoTrades(iTradeNum).dblEntryShares, "0.##") & """")
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Combines the market-state fields of AutomaticATS_LogTrades with the caller's symbol column
    ''' of AutomaticATS_LogTradesStrategySymbol.
    ''' </summary>
    Private Sub AutomaticATS_LogTradesMarketStateStrategySymbol(ByVal oMarketState As CITSMarketState, ByVal sStrategyName As String, ByVal sSymbol As String, ByVal oCurPeriodTP As INSTradePeriodPC,
                                            ByVal aoTrades() As CTradeInfo, ByVal oLogFile As IO.StreamWriter)
        If Not aoTrades Is Nothing Then
            For iTradeNum = 0 To aoTrades.Length - 1
                If Not aoTrades(iTradeNum).dblEntryShares = 0.0 Then
                    Dim iDollarEquityChange As Integer
                    iDollarEquityChange = oCurPeriodTP.ConvertDateToTBO(aoTrades(iTradeNum).dExitDate) - oCurPeriodTP.ConvertDateToTBO(aoTrades(iTradeNum).dEntryDate)
                    oLogFile.WriteLine("""" & oMarketState.Name.Replace(",", "") & """," &
                                       """" & oMarketState.Symbol.Replace(",", "") & """," &
                                       """" & sStrategyName.Replace(",", "") & """," &
                                       """" & sSymbol.Replace(",", "") & """," &
                                       """" & aoTrades(iTradeNum).sSymbol.Replace(",", "") & """," &
                                       """" & Format(aoTrades(iTradeNum).dEntryDate, "MM/dd/yyyy") & """," &
                                       """" & Format(aoTrades(iTradeNum).dExitDate, "MM/dd/yyyy") & """," &
                                       """" & iDollarEquityChange & """," &
                                       """" & Format(aoTrades(iTradeNum).dblEntryPrice, "Currency") & """," &
                                       """" & Format(aoTrades(iTradeNum).dblNetProfit / Math.Abs(aoTrades(iTradeNum).dblEntryShares), "currency") & """," &
                                       """" & Format(aoTrades(iTradeNum).dblEntryShares, "0.##") & """")
                End If
            Next
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Walks mcolMethods by index, so aoStats and aoBestEquity need at least as many elements as
    ''' there are methods. Returns the same aoStats array it was given, now filled in.
    ''' </summary>
    Private Function CalculateStats(ByVal aoBestEquity() As CEquityRunDetails, ByVal oParameters As CEquityParameters, ByRef aoStats() As CEquityStatistics,
                                    ByRef dsEquityData As DataSet) As CEquityStatistics()
        Dim iMethodNum As Integer
        Dim oMethod As CITSMethod
        Dim aoTrades() As CTradeInfo

        moTrades.Clear()
        For iMethodNum = 0 To mcolMethods.Count - 1
            ' Each method gets a fresh empty array before CalculateStat fills it, so the array
            ' stored in moTrades is never reused for another method.
            ReDim aoTrades(-1)
            oMethod = mcolMethods(iMethodNum)
            aoStats(iMethodNum).dRunDate = Now
            aoStats(iMethodNum).sMethodName = oMethod.Name

            ' Disabled methods still get a run date and a name in their statistics, but they get
            ' no calculation and no moTrades entry.
            If oMethod.Enabled Then
                CalculateStat(aoBestEquity(iMethodNum), oMethod, oParameters, mcolEquityOrdersBytradeID, aoStats(iMethodNum), aoTrades)
                moTrades.Add(oMethod.Name, aoTrades)
            End If

        Next

        ' The combined trade data is handed back through the ByRef dataset after every method has
        ' been processed.
        dsEquityData = CombineTrades(aoBestEquity, oParameters)

        Return aoStats

    End Function
#End Region

End Class
