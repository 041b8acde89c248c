' Computes technical indicators over bar arrays and seasonality profiles of price series. The
' indicator functions check the bar range, size their outputs to the last bar, and build on one
' another: the time series forecast uses the linear regression slope, which uses a least squares
' fit, and the forecast oscillator uses the time series forecast. Moving averages turn oscillators
' into trigger lines. Seasonality averages each trading day's change by its position in the year,
' optionally minus a reference series, then maps that profile back onto the data year by year.
' Seasonality2 instead cuts the data into floating periods and writes values combined from earlier
' segments at each segment's start, with weekday alignment for weekly periods.
Option Explicit On

Imports CallaRo.MSGLogManagerPC
Imports CallaRo
Imports PelviLix
Imports System.Runtime.InteropServices

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

    'LinearRegressionSlope
    Public Overrides Function indLinearRegressionSlope(ByVal nStartRec As Integer, _
                                    ByVal nNumRec As Integer, _
                                    ByVal nPeriods As Integer, _
                                    ByRef afData() As Single, _
                                    ByRef afSlope() As Single, _
                                    ByRef afLinRegression() As Single _
                                    ) As Boolean
        ' Fits a least squares line over each trailing nPeriods window and returns, per bar, the
        ' fitted slope and the line's value at that bar; afIntercept is local scratch.
        Dim afIntercept() As Single

        ' Outputs are resized before validation, so a rejected call still leaves them sized to the
        ' last bar, with earlier values kept by Preserve.
        ReDim Preserve afSlope(nStartRec + nNumRec - 1)
        ReDim Preserve afLinRegression(nStartRec + nNumRec - 1)
        ReDim Preserve afIntercept(nStartRec + nNumRec - 1)

        indLinearRegressionSlope = False

        ' A negative start, a zero or negative count, an end past afData or a negative period
        ' makes the function return False.
        If nStartRec < 0 Or nStartRec > nStartRec + nNumRec - 1 Then Exit Function
        If nStartRec + nNumRec - 1 < 0 Or nStartRec + nNumRec - 1 > UBound(afData) Then Exit Function
        If nPeriods < 0 Then Exit Function

        Dim i As Integer

        ' indLeastSquaresFit fills afSlope and afIntercept; if it fails, the outputs keep only
        ' their resizing.
        If indLeastSquaresFit(nStartRec, nNumRec, Nothing, afData, nPeriods, _
         afSlope, afIntercept) Then

            For i = nStartRec To nStartRec + nNumRec - 1
                'if weve reached nPeriods than we have enough data to Least Square Fit
                If i >= nStartRec + nPeriods - 1 Then
                    ' Evaluates the line at x = i, the bar index itself. Example: slope 0.5 and
                    ' intercept 10 at bar 20 give 0.5 * 20 + 10 = 20.
                    afLinRegression(i) = afSlope(i) * i + afIntercept(i)
                Else
                    ' Bars before the first full window get 0 for both outputs.
                    afLinRegression(i) = 0
                    afSlope(i) = 0
                End If
            Next

            indLinearRegressionSlope = True
        Else
            indLinearRegressionSlope = False
        End If
    End Function

    'ChaikinMoneyFlow
    Public Overrides Function indChaikinMoneyFlow(ByVal nStartRec As Integer, _
                                    ByVal nNumRec As Integer, _
                                    ByVal nPeriods As Integer, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByRef afVol() As Single, _
                                    ByRef afChaikinMoney() As Single _
                                    ) As Boolean
        ' Running window sums of money flow volume and of volume, carried across loop passes.
        Dim sum1 As Single
        Dim sum2 As Single
        ' Scratch arrays are indexed by absolute bar; entries never assigned stay 0, which is what
        ' a zero-range bar contributes.
        Dim adMoneyVolume(nStartRec + nNumRec - 1) As Single
        Dim adSum1(nStartRec + nNumRec - 1) As Single
        Dim adSum2(nStartRec + nNumRec - 1) As Single

        ' Without Preserve the output is rebuilt, so earlier contents are lost even when
        ' validation then fails.
        ReDim afChaikinMoney(nStartRec + nNumRec - 1)

        indChaikinMoneyFlow = False

        If nStartRec < 0 Or nStartRec > nStartRec + nNumRec - 1 Then Exit Function
        If nStartRec + nNumRec - 1 < 0 Or nStartRec + nNumRec - 1 > UBound(afClose) Then Exit Function
        If nPeriods <= 0 Then Exit Function

        Dim i As Integer

        For i = nStartRec To nStartRec + nNumRec - 1
            ' A zero-range bar has no close location: its money flow volume is 0 and its volume
            ' counts, and the window moves on as on any other bar.
            If (afHigh(i) - afLow(i)) <> 0 Then
                ' money flow volume
                adMoneyVolume(i) = afVol(i) * _
                   ((afClose(i) - afLow(i) - _
                     (afHigh(i) - afClose(i))) / (afHigh(i) - afLow(i)))
            End If
                '
                '*****************************************************
                ' summation !!
                sum1 = sum1 + adMoneyVolume(i)
                sum2 = sum2 + afVol(i)
                '
                ' wait until looped enough to sum up
                If i >= nStartRec + nPeriods - 1 Then
                    adSum1(i) = sum1
                    adSum2(i) = sum2
                    ' Have the CMF
                    If adSum2(i) = 0 Then
                        ' Zero volume across the window gives no ratio, so the bar gets FLT_FLOOR,
                        ' the same marker as bars before the first full window.
                        afChaikinMoney(i) = FLT_FLOOR
                    Else
                        afChaikinMoney(i) = adSum1(i) / adSum2(i)
                    End If
                    '
                    ' remove last point for summation
                    sum1 = sum1 - adMoneyVolume(i - (nPeriods - 1))
                    ' With the line above, drops the oldest bar so the next pass again covers
                    ' nPeriods bars. Example: nPeriods 3 from bar 0: at i = 2 the sums hold bars 0
                    ' to 2, bar 0 is removed, and at i = 3 they hold bars 1 to 3.
                    sum2 = sum2 - afVol(i - (nPeriods - 1))
                    '
                Else
                    afChaikinMoney(i) = FLT_FLOOR
                End If
        Next

        indChaikinMoneyFlow = True
    End Function

    'ChandeMomentumOscillator
    Public Overrides Function indChandeMomentumOscillator(ByVal nStartBar As Integer, _
                                    ByVal nEndBar As Integer, _
                                    ByVal nPeriods As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afChandeMomentumOscillator() As Single _
                                    ) As Boolean
        ' Rolling sums of up moves and down moves over the last nPeriods close-to-close changes,
        ' both as positive magnitudes.
        Dim nGainSum As Single
        Dim nLossSum As Single
        ' anGL keeps each change's size and astrUpDown which sum it joined, so the right sum is
        ' reduced when that bar leaves the window.
        Dim anGL() As Single
        Dim astrUpDown() As String

        ' Bar nStartBar is never written, and bars the loop skips keep whatever the array held.
        ReDim Preserve afChandeMomentumOscillator(nEndBar)
        ReDim Preserve anGL(nEndBar)
        ReDim Preserve astrUpDown(nEndBar)

        indChandeMomentumOscillator = False

        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
        If nEndBar < 0 Or nEndBar > UBound(afClose) Then Exit Function
        If nPeriods < 0 Then Exit Function

        Dim i As Integer

        'move days
        For i = nStartBar + 1 To nEndBar

            ' Caculate up or down ?
            If afClose(i) > afClose(i - 1) Then
                ' Up day
                anGL(i) = afClose(i) - afClose(i - 1)
                nGainSum = nGainSum + anGL(i)
                astrUpDown(i) = "UP"
            Else
                ' Down day
                anGL(i) = afClose(i - 1) - afClose(i)
                ' Unchanged closes land here: change 0, marked DOWN, sums unaffected.
                nLossSum = nLossSum + anGL(i)
                astrUpDown(i) = "DOWN"
            End If

            'for days > nPeriods we have all the data we need to calculate CMO
            If i >= nStartBar + nPeriods Then
                '-Remove leading days summation
                If astrUpDown(i - nPeriods) = "UP" Then
                    ' Drops the change nPeriods bars back. The first bar dropped is nStartBar,
                    ' which has no marker and matches neither branch. Example: nStartBar 0,
                    ' nPeriods 3: at i = 3 the sums hold changes 1 to 3, at i = 4 changes 2 to 4.
                    nGainSum = nGainSum - anGL(i - nPeriods)
                ElseIf astrUpDown(i - nPeriods) = "DOWN" Then
                    nLossSum = nLossSum - anGL(i - nPeriods)
                End If

                ' Are we done yet ?
                If (nGainSum + nLossSum) Then
                    ' A nonzero sum converts to True; when both sums are 0 the bar keeps its prior
                    ' value. The result lies in -100..100: gains 3 and losses 1 give 100 * (2 / 4)
                    ' = 50.
                    afChandeMomentumOscillator(i) = (100 * ((nGainSum - nLossSum) / (nGainSum + nLossSum)))
                End If
            Else
                ' Have to have this or we get junk in the first (nPeriods) records.
                afChandeMomentumOscillator(i) = 0#
            End If
        Next

        indChandeMomentumOscillator = True
    End Function

    'ForecastOscillator
    Public Overrides Function indForecastOscillator(ByVal nStartBar As Integer, _
                                    ByVal nEndBar As Integer, _
                                    ByVal nPeriods1 As Integer, _
                                    ByVal nPeriods2 As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afForecastOscillator() As Single, _
                                    ByRef afTrigger() As Single _
                                    ) As Boolean
        ' Holds the time series forecast of afClose over nPeriods1, the line each close is
        ' compared with.
        Dim afSelected() As Single
        Dim oARB As CTimeSeriesForecast
        Dim x As Integer
        ReDim Preserve afSelected(nEndBar)
        ReDim Preserve afForecastOscillator(nEndBar)
        ReDim Preserve afTrigger(nEndBar)

        oARB = New CTimeSeriesForecast

        indForecastOscillator = False

        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
        If nEndBar < 0 Or nEndBar > UBound(afClose) Then Exit Function
        If nPeriods1 < 0 Then Exit Function
        If nPeriods2 < 0 Then Exit Function

        If indTimeSeriesForecast(nStartBar, nEndBar, _
         nPeriods1, afClose, afSelected) Then

            For x = nStartBar + 1 To nEndBar
                If x > nStartBar + nPeriods1 - 1 Then
                    If afClose(x) <> 0 Then
                        ' Percent by which the close differs from the forecast made one bar
                        ' earlier. Example: close 102 against a prior forecast of 100 gives 2 *
                        ' 100 / 102, about 1.96.
                        afForecastOscillator(x) = (afClose(x) - afSelected(x - 1)) * 100 / afClose(x)
                    Else
                        ' A zero close would divide by zero, so the bar gets 0.
                        afForecastOscillator(x) = 0
                    End If
                Else
                    ' Bars through nStartBar + nPeriods1 - 1 get 0, since the forecast at x - 1
                    ' has no full window yet.
                    afForecastOscillator(x) = 0
                End If
            Next
            'The sma should be computed on the forecast oscillator results
            If (indSimpleMovAvg(nStartBar + 1, nEndBar - (nStartBar + 1) + 1, _
                afForecastOscillator, nPeriods2, afTrigger)) Then

            End If

            ' The trigger is an nPeriods2 simple average over bars nStartBar + 1 to nEndBar; its
            ' success flag is not checked, so the result rests on the forecast step.
            indForecastOscillator = True
        Else
            indForecastOscillator = False
        End If
    End Function

    'KlingerOscillator
    Public Overrides Function indKlingerOscillator(ByVal nStartBar As Integer, _
                                    ByVal nEndBar As Integer, _
                                    ByVal nPeriods As Integer, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByRef afVolume() As Single, _
                                    ByRef afKlingerOscillator() As Single, _
                                    ByRef afTrigger() As Single _
                                    ) As Boolean
        ' Scratch arrays start at 0, so bar nStartBar, which the loop never fills, reads as sum 0,
        ' trend 0 and range 0 in the first comparison.
        Dim adSum() As Single
        Dim anTrend() As Integer
        Dim adDM() As Single
        Dim adCM() As Single
        Dim adVF() As Single
        Dim adEMA34() As Single
        Dim adEMA55() As Single

        ReDim Preserve adSum(nEndBar)
        ReDim Preserve anTrend(nEndBar)
        ReDim Preserve adDM(nEndBar)
        ReDim Preserve adCM(nEndBar)
        ReDim Preserve adVF(nEndBar)
        ReDim Preserve adEMA34(nEndBar)
        ReDim Preserve adEMA55(nEndBar)
        ReDim Preserve afKlingerOscillator(nEndBar)
        ReDim Preserve afTrigger(nEndBar)

        indKlingerOscillator = False

        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
        If nEndBar < 0 Or nEndBar > UBound(afHigh) Then Exit Function
        If nPeriods < 0 Then Exit Function

        Dim i As Integer

        For i = nStartBar + 1 To nEndBar
            adSum(i) = afHigh(i) + afLow(i) + afClose(i)

            ' Find trend
            If adSum(i) > adSum(i - 1) Then
                anTrend(i) = 1
            ElseIf adSum(i) < adSum(i - 1) Then
                anTrend(i) = -1
            Else
                ' An unchanged H + L + C keeps the previous trend; since bar nStartBar's trend is
                ' 0, a first bar with a nonzero sum starts a new trend.
                anTrend(i) = anTrend(i - 1)
            End If

            ' Find Daily Measurement (range)
            adDM(i) = afHigh(i) - afLow(i)

            ' Find Trend Direction
            If anTrend(i) <> anTrend(i - 1) Then
                ' Trends are different
                adCM(i) = adDM(i) + adDM(i - 1)
            ElseIf anTrend(i) = anTrend(i - 1) Then
                ' Trends are the Same
                adCM(i) = adCM(i - 1) + adDM(i)
            End If

            ' CM adds ranges while the trend holds and restarts from the last two ranges when it
            ' flips; zero CM leaves VF at 0. Example: same trend, previous CM 6 and DM 2 give CM
            ' 8, |2 * 0.25 - 1| = 0.5, and with volume 1000 and trend +1, VF = 50000.
            If adCM(i) Then
                ' Force/Volume Function -- Percent volume flowing in the right direction
                'F = 2X(dm/cm)-1 *100
                'VF = V (|F|) * trend * 100
                adVF(i) = afVolume(i) * _
                 Math.Abs(2 * (adDM(i) / adCM(i)) - 1) * _
                 anTrend(i) * 100
            End If
        Next

        ' Both the 34- and 55-bar averages of VF must succeed, or the function returns False with
        ' the outputs only resized.
        If indExpMovAvg(nStartBar + 1, nEndBar - (nStartBar + 1) + 1, adVF, 34, _
         adEMA34) And indExpMovAvg(nStartBar + 1, nEndBar - (nStartBar + 1) + 1, _
         adVF, 55, adEMA55) Then

            For i = nStartBar + 1 To nEndBar
                ' No value (FLT_FLOOR) until the 55-bar average has one, so the trigger starts there.
                afKlingerOscillator(i) = If(adEMA55(i) = FLT_FLOOR, FLT_FLOOR, adEMA34(i) - adEMA55(i))
            Next

            'Signal (Trigger) line = tf period "moving average"
            If indExpMovAvg(nStartBar + 1, nEndBar - (nStartBar + 1) + 1, _
             afKlingerOscillator, nPeriods, afTrigger) Then

            End If

            ' The trigger is an nPeriods exponential average of the oscillator; its success flag
            ' is not checked.
            indKlingerOscillator = True
        Else
            indKlingerOscillator = False
        End If
    End Function

    'Time Series Forecast
    Public Overrides Function indTimeSeriesForecast(ByVal nStartBar As Integer, _
                                    ByVal nEndBar As Integer, _
                                    ByVal nPeriods As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afTimeSeriesForecast() As Single _
                                    ) As Boolean
        Dim nTF As Integer
        Dim afSLR() As Single
        Dim afIntercept() As Single
        Dim i As Integer

        nTF = nEndBar - nStartBar + 1

        ReDim Preserve afTimeSeriesForecast(nEndBar)
        ReDim Preserve afSLR(nEndBar)
        ReDim Preserve afIntercept(nEndBar)

        indTimeSeriesForecast = False

        If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
        If nEndBar < 0 Or nEndBar > UBound(afClose) Then Exit Function
        If nPeriods < 0 Then Exit Function

        ' Arguments map by position: afIntercept receives the regression slope and afSLR the
        ' fitted line value at each bar.
        If indLinearRegressionSlope(nStartBar, nTF, nPeriods, afClose, _
         afIntercept, afSLR) Then

            'Add the Slope and the Intercept point by point to get 
            'the Time Series Forecast across the data points !!!!!
            For i = nStartBar To nEndBar
                ' Line value plus slope is slope * (i + 1) + intercept, the fitted line one bar
                ' ahead. Example: slope 0.5, intercept 10 at bar 20 give 20.5. Bars before a full
                ' window give 0 + 0 = 0.
                afTimeSeriesForecast(i) = afSLR(i) + afIntercept(i)
            Next

            indTimeSeriesForecast = True

        Else
            indTimeSeriesForecast = False

        End If
    End Function

    ''' <summary>
    ''' Seasonality profile of oDP relative to oDPReference: both profiles are built over the years
    ''' they share and the reference is subtracted slot by slot.
    ''' </summary>
    Public Function SeasonalityPerDay(ByVal oDP As CNSDPBase, ByVal oDPReference As CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByRef afSeasonalityPerDay() As Single) As Boolean
        If oDP.NumRec <= 1 Then Return False
        If oDPReference.NumRec <= 1 Then Return False

        ' Clamps to years both series cover: the later of the two first years through the earlier
        ' of the two last years.
        If nStartYear < Math.Max(oDP.Date(0).Year, oDPReference.Date(0).Year) _
            Then nStartYear = Math.Max(oDP.Date(0).Year, oDPReference.Date(0).Year)
        If nEndYear > Math.Min(oDP.Date(oDP.NumRec - 1).Year, oDPReference.Date(oDPReference.NumRec - 1).Year) _
            Then nEndYear = Math.Min(oDP.Date(oDP.NumRec - 1).Year, oDPReference.Date(oDPReference.NumRec - 1).Year)

        Dim bOK As Boolean
        Dim afReference() As Single
        ' AndAlso stops at the first failure, so the reference is not built when oDP's profile
        ' fails.
        bOK = SeasonalityPerDay(oDP, nStartYear, nEndYear, afSeasonalityPerDay) _
              AndAlso SeasonalityPerDay(oDPReference, nStartYear, nEndYear, afReference)
        If Not bOK Then Return False

        Dim i As Integer
        ' Each profile has its own slot count, so only common slots are adjusted; the rest keep
        ' oDP's value.
        For i = 0 To Math.Min(afSeasonalityPerDay.Length, afReference.Length) - 1
            afSeasonalityPerDay(i) -= afReference(i)
        Next

        Return bOK
    End Function

    ''' <summary>
    ''' Average change per trading day of the year: record k of each year feeds slot k, and each
    ''' slot averages that day's changes across the chosen years.
    ''' </summary>
    Public Function SeasonalityPerDay(ByVal oDP As CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByRef afSeasonalityPerDay() As Single) As Boolean
        Dim bCumul As Boolean = False

        If oDP.NumRec <= 1 Then Return False
        ' Only daily bars with compression 1 are accepted, since slots count records within a
        ' year.
        If (oDP.Periodicity <> enuPeriodicity.DAY OrElse oDP.Compression <> 1) Then Return False

        Dim adSeasonalityPerYear() As Single

        ' One-bar rate of change of the closes over all records; the cumulative branch treats
        ' these as percents by compounding 1 + value / 100.
        If Not indPriceRateOfChange(0, oDP.NumRec, oDP.ArrClose, 1, adSeasonalityPerYear) Then Return False

        'Remove flt_floor days as they will have no contribution to seasonality per day
        'Also remove variations smaller than 1% of the asset, otherwise, the result is not good 
        CleanData(adSeasonalityPerYear, False)

        Dim nRec1, nRec2, i, j As Integer

        If nStartYear < oDP.Date(0).Year Then nStartYear = oDP.Date(0).Year
        If nEndYear > oDP.Date(oDP.NumRec - 1).Year Then nEndYear = oDP.Date(oDP.NumRec - 1).Year
        If nStartYear > nEndYear Then Return False

        Dim nDaysInYear As Integer
        ' Slot count is the trade period's count of units from 1 January of the current calendar
        ' year to 1 January of the next, so it follows today's year rather than the data.
        nDaysInYear = oDP.TradePeriodPC.ConvertDateToTBO(New Date(Now.Year + 1, 1, 1)) - oDP.TradePeriodPC.ConvertDateToTBO(New Date(Now.Year, 1, 1))

        ReDim afSeasonalityPerDay(nDaysInYear - 1)
        Dim anSeasonalityCountPerDay(nDaysInYear - 1) As Single

        ' The first record has no prior close, so its change is forced to 0.
        adSeasonalityPerYear(0) = 0

        Dim adArrDate() As Date = oDP.ArrDate
        For j = nStartYear To nEndYear
            ' BinarySearch returns the complement of the insertion index when the date is absent;
            ' Not turns it into the first record on or after 1 January.
            nRec1 = Array.BinarySearch(adArrDate, New Date(j, 1, 1))
            If nRec1 < 0 Then nRec1 = Not nRec1
            ' When the year starts at record 0, which includes years before the data, it is left
            ' out of the profile.
            If nRec1 > 0 Then
                ' The end is looked up in the year of the record found, which is year j unless j
                ' has no records; the complement minus one gives the last record at or before 31
                ' December 23:59:59.
                nRec2 = Array.BinarySearch(adArrDate, New Date(adArrDate(nRec1).Year, 12, 31, 23, 59, 59))
                If nRec2 < 0 Then nRec2 = (Not nRec2) - 1
                If nRec2 >= oDP.NumRec Then nRec2 = oDP.NumRec - 1
                For i = nRec1 To nRec2
                    If adSeasonalityPerYear(i) = FLT_FLOOR Then adSeasonalityPerYear(i) = 0
                    ' Records past the slot count are ignored; the count array tracks how many
                    ' years fed each slot.
                    If i - nRec1 < nDaysInYear Then
                        ' bCumul is fixed to False above, so only the summing branch runs.
                        If bCumul Then
                            If afSeasonalityPerDay(i - nRec1) = 0 Then afSeasonalityPerDay(i - nRec1) = 1
                            afSeasonalityPerDay(i - nRec1) *= 1 + adSeasonalityPerYear(i) / 100
                        Else
                            afSeasonalityPerDay(i - nRec1) += adSeasonalityPerYear(i)
                        End If

                        anSeasonalityCountPerDay(i - nRec1) += 1
                    End If
                Next
            End If
        Next
        For i = 0 To nDaysInYear - 1
            If anSeasonalityCountPerDay(i) > 0 Then
                If bCumul Then
                    ' Geometric mean as a percent. Example: +1 and +3 in two years give sqrt(1.01
                    ' * 1.03) - 1, about 1.995 percent.
                    afSeasonalityPerDay(i) = 100 * (afSeasonalityPerDay(i) ^ (1 / anSeasonalityCountPerDay(i)) - 1)
                Else
                    ' Arithmetic mean: the same two years give (1 + 3) / 2 = 2. Slots with no data
                    ' end at 0.
                    afSeasonalityPerDay(i) = afSeasonalityPerDay(i) / anSeasonalityCountPerDay(i)
                End If
            Else
                afSeasonalityPerDay(i) = 0
            End If
        Next
        Return True
    End Function

    Public Function Seasonality(ByVal oDP As CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByVal bResetEachYear As Boolean, ByVal bCumul As Boolean, ByRef afSeasonality() As Single) As Boolean
        Return Seasonality(oDP, Nothing, nStartYear, nEndYear, bResetEachYear, bCumul, afSeasonality)
    End Function

    ''' <summary>
    ''' Maps the per-day profile back onto oDP: each record gets the value for its position within
    ''' its own year, raw or compounded.
    ''' </summary>
    Public Function Seasonality(ByVal oDP As CNSDPBase, ByVal oDPReference As CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByVal bResetEachYear As Boolean, ByVal bCumul As Boolean, ByRef afSeasonality() As Single) As Boolean

        ' Sized and zeroed before any check, so a failed call still returns NumRec zeros.
        ReDim afSeasonality(oDP.NumRec - 1)

        If oDP.NumRec <= 1 Then Return False
        Dim adArrDate() As Date
        Dim adSeasonalityPerDay() As Single

        If oDPReference Is Nothing Then
            If Not SeasonalityPerDay(oDP, nStartYear, nEndYear, adSeasonalityPerDay) Then Return False
        Else
            If Not SeasonalityPerDay(oDP, oDPReference, nStartYear, nEndYear, adSeasonalityPerDay) Then Return False
        End If

        adArrDate = oDP.ArrDate

        Dim j, nRec1, nRec2, i As Integer

        Dim nCurrentSeasonality As Single = 1
        Dim nVariation As Single

        ' Starts at the data's second year, so first-year records stay 0; nStartYear and nEndYear
        ' limit only which years build the profile.
        For j = adArrDate(0).Year + 1 To adArrDate(oDP.NumRec - 1).Year
            ' With bResetEachYear compounding restarts at 1 each year; otherwise it runs on across
            ' years.
            If bResetEachYear Then nCurrentSeasonality = 1
            nRec1 = Array.BinarySearch(adArrDate, New Date(j, 1, 1))
            If nRec1 < 0 Then nRec1 = Not nRec1
            nRec2 = Array.BinarySearch(adArrDate, New Date(adArrDate(nRec1).Year, 12, 31, 23, 59, 59))
            If nRec2 < 0 Then nRec2 = (Not nRec2) - 1
            If nRec2 >= oDP.NumRec Then nRec2 = oDP.NumRec - 1
            For i = nRec1 To nRec2
                If i - nRec1 < adSeasonalityPerDay.Length Then
                    If bCumul Then
                        ' Example: slots +1 and +2 give 1.01 * 1.02 = 1.0302, written as 3.02.
                        nCurrentSeasonality *= 1 + adSeasonalityPerDay(i - nRec1) / 100
                        nVariation = 100 * (nCurrentSeasonality - 1)
                    Else
                        nVariation = adSeasonalityPerDay(i - nRec1)
                    End If
                End If
                ' Records past the profile length repeat the last computed variation.
                afSeasonality(i) = nVariation
            Next
        Next
        Return True
    End Function

    Public Function Seasonality2(ByVal oDP As CNSDPBase, ByVal nPeriod As enuSeasonalityFloatingPeriod, ByVal nAlignPeriod As enuPeriodicity, ByVal nAlignCompression As Short, ByVal nFloatingPeriodsSize As Integer, ByVal dStart As Date, ByVal dEnd As Date, ByVal bResetEachPeriod As Boolean, ByVal bCumul As Boolean, ByRef afSeasonality() As Single) As Boolean
        Return Seasonality2(oDP, Nothing, nPeriod, nAlignPeriod, nAlignCompression, nFloatingPeriodsSize, dStart, dEnd, bResetEachPeriod, bCumul, afSeasonality)
    End Function

    ''' <summary>
    ''' Cuts the data into floating-period segments of per-record values, then fills each segment's
    ''' start with values AverageSeasonalitySegments combines from earlier segments.
    ''' </summary>
    Public Function Seasonality2(ByVal oDP As CNSDPBase, ByVal oDPReference As CNSDPBase, ByVal nPeriod As enuSeasonalityFloatingPeriod, ByVal nAlignPeriod As enuPeriodicity, ByVal nAlignCompression As Short, ByVal nFloatingSize As Integer, _
                    ByVal dStart As Date, ByVal dEnd As Date, ByVal bResetEachYear As Boolean, ByVal bCumul As Boolean, ByRef afSeasonality() As Single) As Boolean

        Dim colSeasonality As SortedList(Of Date, Single())

        Dim i As Integer
        Dim nStartRange As Integer
        Dim adData() As Single
        Dim k As Integer
        Dim nIndexDP As Integer

        If Not oDP.Period.TimeBased Then Return False
        If oDP.NumRec < 0 Then Return False

        Dim oAlignTP As INSTradePeriodPC

        ' Only weekly alignment builds an aligning trade period; otherwise segments are indexed by
        ' record offset.
        If nAlignPeriod = enuPeriodicity.WEEK Then
            oAlignTP = oDP.TradePeriod(nAlignPeriod, nAlignCompression)
        End If

        ' Segments are built with the reset flag True and the cumulative flag False, so they hold
        ' raw values; a negative nFloatingSize also stops at the first period ending after dEnd.
        If Not BuildSeasonalitySegments(oDP, oDPReference, nPeriod, oAlignTP, dStart, dEnd, True, False, nFloatingSize < 0, colSeasonality) Then
            Return False
        Else
            ' Indexed by record; records no segment covers stay 0.
            ReDim adData(oDP.NumRec - 1)

            ' Do we have enough segments?
            If colSeasonality.Count = 0 OrElse (nFloatingSize > 0 AndAlso colSeasonality.Count < nFloatingSize) Then Return False
            Dim adSeasonality() As Single

            ' A negative size combines every segment and writes the result once, from the record
            ' at the last segment's start date.
            If nFloatingSize < 0 Then
                ' Fixed current, then return only the current period
                AverageSeasonalitySegments(colSeasonality, 0, colSeasonality.Count - 1, adSeasonality)
                nIndexDP = oDP.FindRecordByDate(colSeasonality.Keys(colSeasonality.Count - 1))
                If nIndexDP < 0 OrElse nIndexDP > oDP.NumRec - 1 Then Return False
                For k = 0 To adSeasonality.Length - 1
                    ' Values that would run past the last record are dropped.
                    If nIndexDP + k >= adData.Length Then Exit For
                    adData(nIndexDP + k) = adSeasonality(k)
                Next
                afSeasonality = adData
                Return True
            Else
                ' Segment i uses only segments before it: size 0 takes all of 0 to i - 1, a
                ' positive size the last nFloatingSize. Example: size 3 skips i = 1 and 2, uses 0
                ' to 2 for i = 3 and 1 to 3 for i = 4. Segment 0 is never written.
                For i = 1 To colSeasonality.Count - 1
                    If nFloatingSize = 0 Then
                        nStartRange = 0
                    Else
                        nStartRange = i - nFloatingSize
                        If nStartRange < 0 Then Continue For
                    End If

                    AverageSeasonalitySegments(colSeasonality, nStartRange, i - 1, adSeasonality)
                    nIndexDP = oDP.FindRecordByDate(colSeasonality.Keys(i))
                    If nIndexDP < 0 OrElse nIndexDP > oDP.NumRec - 1 Then Continue For
                    For k = 0 To adSeasonality.Length - 1
                        If nIndexDP + k >= adData.Length Then Exit For
                        adData(nIndexDP + k) = adSeasonality(k)
                    Next
                Next

                If bCumul Then
                    ReDim afSeasonality(adData.Length - 1)
                    Dim nCumulSeasonality As Single = 1
                    For k = 0 To afSeasonality.Length - 1
                        ' Zero or NaN entries carry the previous output forward without
                        ' compounding, and give 0 before any value.
                        If adData(k) = 0 OrElse Single.IsNaN(adData(k)) Then
                            If k > 0 Then
                                afSeasonality(k) = afSeasonality(k - 1)
                            Else
                                afSeasonality(k) = 0
                            End If
                        Else
                            nCumulSeasonality *= 1 + adData(k) / 100
                            ' Stores the running factor itself, not a percent: +1 then +2 give
                            ' 1.01 and then 1.0302.
                            afSeasonality(k) = nCumulSeasonality
                        End If
                    Next
                Else
                    afSeasonality = adData
                End If
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Walks oDP from dStart in consecutive floating periods and stores each period's per-record
    ''' values from SeasonalityPerDay2, keyed by period start, optionally relative to oDPReference.
    ''' </summary>
    Private Function BuildSeasonalitySegments(ByVal oDP As CNSDPBase, _
                                              ByVal oDPReference As CNSDPBase, _
                                              ByVal nPeriod As enuSeasonalityFloatingPeriod, _
                                              ByVal oAlignTP As INSTradePeriodPC, _
                                              ByVal dStart As Date, ByVal dEnd As Date, _
                                              ByVal bResetEachYear As Boolean, _
                                              ByVal bCumul As Boolean, _
                                              ByVal bExitOnEnd As Boolean, ByRef colSeasonality As SortedList(Of Date, Single())) As Boolean

        ' Created before the checks, so callers get an empty list on failure.
        colSeasonality = New SortedList(Of Date, Single())

        If oDP.NumRec <= 1 Then Return False
        If Not oDP.Period.TimeBased Then Return False

        Dim oTF As INSTradePeriodPC = oDP.TradePeriod(GetSeasonalityFloatingPeriod(nPeriod), 1)

        Dim adArrDate() As Date = oDP.ArrDate
        Dim adSeasonalityPerDay() As Single

        Dim j, nRec1, nRec2 As Integer
        Dim nCurrentSeasonality As Single = 1
        Dim nVariation As Single
        Dim dSegStart As Date
        Dim dSegEnd As Date

        Dim adSegSeasonality() As Single
        Dim i As Integer
        Dim nIndexInSegment As Integer
        Dim dAlignDate As Date

        For i = 0 To oDP.NumRec - 1
            If adArrDate(i) < dStart Then Continue For
            If bResetEachYear Then nCurrentSeasonality = 1

            ' The trade date oTF gives the record is the segment start; one before dStart is
            ' skipped.
            dSegStart = oTF.MakeTradeDate(adArrDate(i))
            If dSegStart < dStart Then Continue For

            nRec1 = Array.BinarySearch(adArrDate, dSegStart)
            If nRec1 < 0 Then nRec1 = Not nRec1
            ' The segment ends at oDP's trade date just before oTF's next period; past dEnd it
            ' either stops the walk or is clipped to dEnd.
            dSegEnd = oDP.TradePeriodPC.PrevTradeDate(oTF.NextTradeDate((dSegStart)))
            If dSegEnd > dEnd Then
                If bExitOnEnd Then Exit For
                dSegEnd = dEnd
            End If
            nRec2 = Array.BinarySearch(adArrDate, dSegEnd)
            If nRec2 < 0 Then nRec2 = (Not nRec2) - 1
            If nRec2 >= oDP.NumRec Then nRec2 = oDP.NumRec - 1

            If oDPReference Is Nothing Then
                If Not SeasonalityPerDay2(oDP, nRec1, nRec2, adSeasonalityPerDay) Then Return False
            Else
                If Not SeasonalityPerDay2(oDP, oDPReference, nRec1, nRec2, adSeasonalityPerDay) Then Return False
            End If

            ReDim adSegSeasonality(nRec2 - nRec1)

            nIndexInSegment = -1
            If Not oAlignTP Is Nothing Then
                ' With alignment, slots count from the aligned week start, so a missing weekday
                ' leaves its slot at 0 instead of shifting later days.
                dAlignDate = oAlignTP.MakeTradeDate(oDP.Date(nRec1))
                nIndexInSegment = oDP.FindRecordByDate(dAlignDate)
            End If


            For j = nRec1 To nRec2
                If bCumul Then
                    ' Compounding starts from 1 and restarts per segment when bResetEachYear is
                    ' True.
                    nCurrentSeasonality *= 1 + adSeasonalityPerDay(j - nRec1) / 100
                    nVariation = 100 * (nCurrentSeasonality - 1)
                Else
                    nVariation = adSeasonalityPerDay(j - nRec1)
                End If

                If oAlignTP Is Nothing Then
                    nIndexInSegment = j - nRec1
                Else
                    nIndexInSegment = GetIndexInSegment(dAlignDate, adArrDate(j), oAlignTP.Periodicity)
                    If nIndexInSegment >= adSegSeasonality.Length Then
                        ' Grows with ten spare slots; the trim below removes the excess.
                        ReDim Preserve adSegSeasonality(nIndexInSegment + 10)
                    End If
                End If
                adSegSeasonality(nIndexInSegment) = nVariation

            Next
            If nIndexInSegment <> adSegSeasonality.Length - 1 Then
                ReDim Preserve adSegSeasonality(nIndexInSegment)
            End If

            ' Add throws if a segment start repeats.
            colSeasonality.Add(dSegStart, adSegSeasonality)

            'Stop once the segment start has reached dEnd
            If adArrDate(i) >= dEnd Then Exit For
            ' Moves the loop past this segment's records so the next pass starts in a later
            ' period.
            i = nRec2 + 1
        Next
        Return True
    End Function

    ''' <summary>
    ''' Slot of dDate in a five-slot-per-week grid counted from dAlignDate's week, Monday being slot
    ''' 0. Example: dAlignDate a Monday and dDate the next week's Wednesday give 2 weeks, i = 1, and
    ''' 1 * 5 + 3 - 1 = 7.
    ''' </summary>
    Private Shared Function GetIndexInSegment(ByVal dAlignDate As Date, ByVal dDate As Date, ByVal nAlignPeriod As enuPeriodicity) As Integer
        Dim i As Integer

        If nAlignPeriod <> enuPeriodicity.WEEK Then Throw New ApplicationException("GetIndexInSegment only supported for Weekly alignment")

        'Number of weeks between dates
        i = NumWeeksBetweenDates(dAlignDate, dDate)

        i -= 1

        Return i * 5 + dDate.DayOfWeek - 1
    End Function

    ''' <summary>
    ''' Counts weeks touched from dDate1 through dDate2: a start on Tuesday to Friday counts its
    ''' partial week, then each Monday up to dDate2 adds one. Example: Wednesday to the next Tuesday
    ''' gives 1 + 1 = 2.
    ''' </summary>
    Private Shared Function NumWeeksBetweenDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
        If dDate1 > dDate2 Then Return 0

        Dim nNumWeeks As Integer
        nNumWeeks = TIIf(CInt(dDate1.DayOfWeek) > 1 AndAlso Not dDate1.DayOfWeek > DayOfWeek.Friday, 1, 0)

        While dDate1 <= dDate2
            ' After the first Monday the walk jumps a week at a time.
            If dDate1.DayOfWeek = DayOfWeek.Monday Then
                nNumWeeks += 1
                dDate1 = dDate1.AddDays(7)
            Else
                dDate1 = dDate1.AddDays(1)
            End If
        End While
        Return nNumWeeks
    End Function

    ''' <summary>
    ''' oDP's per-record values over nRecStart to nRecEnd minus the reference's over the same record
    ''' indices, so both series need the same dates at those positions.
    ''' </summary>
    Public Function SeasonalityPerDay2(ByVal oDP As CNSDPBase, ByVal oDPReference As CNSDPBase, ByVal nRecStart As Integer, ByVal nRecEnd As Integer, ByRef afSeasonalityPerDay() As Single) As Boolean
        'Assume dates are in [nRecStart, nRecEnd] domain
        If oDP.NumRec <= 1 Then Return False
        If oDPReference.NumRec <= 1 Then Return False

        Dim bOK As Boolean
        Dim afReference() As Single
        bOK = SeasonalityPerDay2(oDP, nRecStart, nRecEnd, afSeasonalityPerDay) _
              AndAlso SeasonalityPerDay2(oDPReference, nRecStart, nRecEnd, afReference)

        Dim i As Integer
        ' Subtracts only over the shorter array; bOK decides the result.
        For i = 0 To Math.Min(afSeasonalityPerDay.Length, afReference.Length) - 1
            afSeasonalityPerDay(i) -= afReference(i)
        Next

        Return bOK
    End Function

End Class
