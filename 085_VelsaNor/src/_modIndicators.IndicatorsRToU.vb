' Wraps indicator calculations on the shared moIndicators object as functions that take price
' series and return one Single array per call. Most indicators come as a pair of overloads. The
' short form reads high, low or close arrays from SymbolData, or another symbol's closes through
' GetClose, and passes them to a long form that takes the arrays explicitly. The long form runs
' the calculation over the whole series, passes the chosen output through CIndicatorLib.CleanData,
' and reports problems through _SetVBAFailure instead of throwing. When the calculation itself
' returns False, the caller still gets an all-zero array with one element per input bar.
Option Explicit On
Imports GartaRa
Imports CallaRo
Partial Public Module _modIndicators

    ''' <summary>
    ''' Runs the random walk calculation and returns only its high output. The low and ATR outputs
    ''' are filled by the same call and then discarded. nLBMin and nLBMax go to indRandomWalk
    ''' unchanged as the lookback bounds. The high array's length sets the range for all three
    ''' inputs.
    ''' </summary>
    <Editor.CProperty("RWI_HIGH", "GartaRa.CRandomWalk", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Long), Editor.COTLanguageFunctions()> _
    Public Function RandomWalkHigh(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                                   ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        ' Every wrapper in this module starts at the first bar. The end index is set to the
        ' element count, not to the last valid index.
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        ' The three output arrays start unassigned, and indRandomWalk fills them through its
        ' output parameters. The low and ATR results exist only because the calculation's
        ' signature requires somewhere to write them.
        Dim afRWIHigh() As Single
        Dim afRWILow() As Single
        Dim afRWIATR() As Single

        If moIndicators.indRandomWalk(nStartIdx, nEndIdx, afHigh, afLow, _
                                             afClose, nLBMin, nLBMax, _
                                             afRWIHigh, afRWILow, afRWIATR) Then
            ' Success from the calculation is not the last check. CleanData then runs over the
            ' chosen output, and a False result raises the failure flag. Even then, the array is
            ' returned exactly as CleanData left it.
            If (Not CIndicatorLib.CleanData(afRWIHigh)) Then _SetVBAFailure(True)
        Else
            ' If the calculation reports failure, the flag is raised and a placeholder replaces
            ' whatever was in the output. Callers therefore always get an array rather than
            ' Nothing.
            _SetVBAFailure(True)
            ' ReDim takes an upper bound, so Length - 1 gives one element per input bar, all 0.0.
            ' For example, 250 bars gives ReDim afRWIHigh(249), which is indices 0 to 249. An
            ' empty input gives ReDim(-1), a zero-length array.
            ReDim afRWIHigh(afHigh.Length - 1)
        End If

        Return afRWIHigh
    End Function

    ''' <summary>
    ''' Short form of the low side: it passes the current symbol's high, low and close from
    ''' SymbolData, along with the two lookback bounds, to the array overload.
    ''' </summary>
    <Editor.CProperty("RWI_LOW", "GartaRa.CRandomWalk", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions()> _
    Public Function RandomWalkLow(ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        Return RandomWalkLow(SymbolData.ArrHigh, SymbolData.ArrLow, _
                            SymbolData.ArrClose, _
                            nLBMin, nLBMax)
    End Function

    ''' <summary>
    ''' Returns the low output of the same random walk calculation that RandomWalkHigh uses. A
    ''' script that needs both sides therefore runs the full calculation twice, once per call.
    ''' </summary>
    <Editor.CProperty("RWI_LOW", "GartaRa.CRandomWalk", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions()> _
    Public Function RandomWalkLow(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                                  ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afRWIHigh() As Single
        Dim afRWILow() As Single
        Dim afRWIATR() As Single

        If moIndicators.indRandomWalk(nStartIdx, nEndIdx, afHigh, afLow, _
                                                 afClose, nLBMin, nLBMax, _
                                                 afRWIHigh, afRWILow, afRWIATR) Then
            ' Only afRWILow is cleaned; the high and ATR arrays from this run are dropped
            ' unchecked.
            If (Not CIndicatorLib.CleanData(afRWILow)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' The zero-filled placeholder is sized from the high array, the same length that set
            ' the calculation range.
            ReDim afRWILow(afHigh.Length - 1)
        End If
        Return afRWILow
    End Function

    ''' <summary>
    ''' Relative strength of the current symbol's closes against sRefSymbol. This form has no unit
    ''' argument, so it goes through the overload that fixes the unit to percent.
    ''' </summary>
    <Editor.CProperty("RS", "GartaRa.CRelativeStrength", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function RelativeStrength(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Return RelativeStrength(SymbolData.ArrClose, nPeriods, sRefSymbol)
    End Function

    ''' <summary>
    ''' Compares afData with the closes of sRefSymbol over nPeriods. The result is always expressed
    ''' in enuUnitType.unitPercent. The range and the fallback array are sized from afData alone.
    ''' </summary>
    <Editor.CProperty("RS", "GartaRa.CRelativeStrength", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function RelativeStrength(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afRS() As Single


        ' GetClose is evaluated as an argument on every call, so the reference closes are fetched
        ' again each time this function runs. They are then passed to the calculation right after
        ' afData.
        If moIndicators.indRelativeStrength(nStartIdx, nEndIdx, nPeriods, enuUnitType.unitPercent, afData, GetClose(sRefSymbol), afRS) Then
            If Not CIndicatorLib.CleanData(afRS) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' The placeholder matches afData's length, whatever the length of the reference
            ' series.
            ReDim afRS(afData.Length - 1)
        End If

        Return afRS
    End Function

    ''' <summary>
    ''' Same as the two-argument short form, except that the caller picks the unit through nUnit
    ''' instead of getting percent.
    ''' </summary>
    <Editor.CProperty("RS", "GartaRa.CRelativeStrength", "Indicator", """$SPX""", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function RelativeStrength(ByVal nPeriods As Integer, ByVal sRefSymbol As String, ByVal nUnit As enuUnitType) As Single()
        Return RelativeStrength(SymbolData.ArrClose, nPeriods, sRefSymbol, nUnit)
    End Function

    ''' <summary>
    ''' Identical to the percent overload, except that nUnit is passed through unchanged. Both
    ''' overloads share the same range rules and the same failure handling.
    ''' </summary>
    <Editor.CProperty("RS", "GartaRa.CRelativeStrength", "Indicator", """$SPX""", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function RelativeStrength(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sRefSymbol As String, ByVal nUnit As enuUnitType) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afRS() As Single

        ' The unit argument goes between nPeriods and the data arrays, the position the
        ' fixed-percent overload fills with unitPercent.
        If moIndicators.indRelativeStrength(nStartIdx, nEndIdx, nPeriods, nUnit, afData, GetClose(sRefSymbol), afRS) Then
            If Not CIndicatorLib.CleanData(afRS) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afRS(afData.Length - 1)
        End If

        Return afRS
    End Function


    ''' <summary>
    ''' RSI of the current symbol's closes over nPeriods.
    ''' </summary>
    <Editor.CProperty("RSI", "GartaRa.CRelStrengthIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
       Public Function RelativeStrengthIndex(ByVal nPeriods As Integer) As Single()
        Return RelativeStrengthIndex(SymbolData.ArrClose, nPeriods)
    End Function

    ''' <summary>
    ''' Passes afData and nPeriods to indRelStrengthIndex, then applies the same clean-or-zero-fill
    ''' handling as the other wrappers.
    ''' </summary>
    <Editor.CProperty("RSI", "GartaRa.CRelStrengthIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
   Public Function RelativeStrengthIndex(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afRSI() As Single

        ' Here the data array comes before the period count, unlike indRelativeStrength, which
        ' takes the periods first.
        If moIndicators.indRelStrengthIndex(nStartIdx, nEndIdx, afData, nPeriods, afRSI) Then
            If Not CIndicatorLib.CleanData(afRSI) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afRSI(afData.Length - 1)
        End If

        Return afRSI
    End Function

    ''' <summary>
    ''' Relative volatility index of the current closes. Both period counts are passed through in
    ''' the order given.
    ''' </summary>
    <Editor.CProperty("RVI", "GartaRa.CRelativeVolatilityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
     Public Function RelativeVolatilityIndex(ByVal nPeriods As Integer, ByVal lStdDevPeriods As Integer) As Single()
        Return RelativeVolatilityIndex(SymbolData.ArrClose, nPeriods, lStdDevPeriods)
    End Function

    ''' <summary>
    ''' nPeriods and lStdDevPeriods reach indRelativeVolatilityIndex in that order, after the data
    ''' array. Swapping them at a call site changes the result without any error.
    ''' </summary>
    <Editor.CProperty("RVI", "GartaRa.CRelativeVolatilityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
   Public Function RelativeVolatilityIndex(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal lStdDevPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afRSID() As Single

        If moIndicators.indRelativeVolatilityIndex(nStartIdx, nEndIdx, afData, nPeriods, lStdDevPeriods, afRSID) Then
            If Not CIndicatorLib.CleanData(afRSID) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afRSID(afData.Length - 1)
        End If

        Return afRSID
    End Function


    ''' <summary>
    ''' Running average price of the current closes; it takes no period argument.
    ''' </summary>
    <Editor.CProperty("RAP", "GartaRa.CRunningAveragePrice", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
         Public Function RunningAveragePrice() As Single()
        Return RunningAveragePrice(SymbolData.ArrClose)
    End Function

    ''' <summary>
    ''' The calculation gets only the series and the range, so every output value depends on afData
    ''' alone.
    ''' </summary>
    <Editor.CProperty("RAP", "GartaRa.CRunningAveragePrice", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
     Public Function RunningAveragePrice(ByVal afData() As Single) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afRAP() As Single


        If moIndicators.indRunningAveragePrice(nStartIdx, nEndIdx, afData, afRAP) Then
            If Not CIndicatorLib.CleanData(afRAP) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afRAP(afData.Length - 1)
        End If

        Return afRAP
    End Function

    ''' <summary>
    ''' Correlates the current symbol's closes with those of sSymbol. Note the argument order: this
    ''' form takes nPeriods first, while the array form takes both series first and the period count
    ''' last.
    ''' </summary>
    <Editor.CProperty("CORRNORM", "GartaRa.CCorrelationNormalized", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
      Public Function CorrelationNormalized(ByVal nPeriods As Integer, ByVal sSymbol As String) As Single()
        Return CorrelationNormalized(SymbolData.ArrClose, GetClose(sSymbol), nPeriods)
    End Function

    ''' <summary>
    ''' Normalized correlation of two series over nPeriods. The range and the fallback array both
    ''' come from afData1. afData2 is passed exactly as given, without any length check here.
    ''' </summary>
    <Editor.CProperty("CORRNORM", "GartaRa.CCorrelationNormalized", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function CorrelationNormalized(ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData1.Length
        Dim afCorrN() As Single


        ' The first series is passed before the second, matching the order of the parameters.
        If moIndicators.indCorrelationNormalized(nStartIdx, nEndIdx, afData1, afData2, nPeriods, afCorrN) Then
            If Not CIndicatorLib.CleanData(afCorrN) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afCorrN(afData1.Length - 1)
        End If

        Return afCorrN
    End Function

    ''' <summary>
    ''' Plain correlation has only this array form, so callers must supply both series. The
    ''' calculation range and the zero-filled fallback follow afData1's length.
    ''' </summary>
    <Editor.CProperty("CORR", "", "Indicator", "C, GetClose(""$SPX""), 50", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
   Public Function Correlation(ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData1.Length
        Dim afCorr() As Single

        ' Success here still depends on CleanData returning True for afCorr before the failure
        ' flag is left alone.
        If moIndicators.indCorrelation(nStartIdx, nEndIdx, afData1, afData2, nPeriods, afCorr) Then
            If Not CIndicatorLib.CleanData(afCorr) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afCorr(afData1.Length - 1)
        End If

        Return afCorr
    End Function

    ''' <summary>
    ''' Covariance of two series over nPeriods, with only an array form. Range and fallback follow
    ''' afData1, as in Correlation.
    ''' </summary>
    <Editor.CProperty("COV", "", "Indicator", "C, C, 50", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
   Public Function CoVariance(ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData1.Length
        Dim afCov() As Single

        If moIndicators.indCoVariance(nStartIdx, nEndIdx, afData1, afData2, nPeriods, afCov) Then
            If Not CIndicatorLib.CleanData(afCov) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afCov(afData1.Length - 1)
        End If

        Return afCov
    End Function

    ''' <summary>
    ''' Standard deviation of the current closes over nPeriods.
    ''' </summary>
    <Editor.CProperty("STD", "GartaRa.CStandardDev", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
     Public Function StandardDeviation(ByVal nPeriods As Integer) As Single()
        Return StandardDeviation(SymbolData.ArrClose, nPeriods)
    End Function

    ''' <summary>
    ''' Passes the data and period count to indStdDev and returns its single output, after cleaning
    ''' or zero-filling it.
    ''' </summary>
    <Editor.CProperty("STD", "GartaRa.CStandardDev", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function StandardDeviation(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afSD() As Single


        If moIndicators.indStdDev(nStartIdx, nEndIdx, afData, nPeriods, afSD) Then
            If Not CIndicatorLib.CleanData(afSD) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afSD(afData.Length - 1)
        End If

        Return afSD
    End Function

    ''' <summary>
    ''' Lower standard error band of the current closes. nLRPeriods, nSmoothingPeriods and nOffset
    ''' are forwarded in that order.
    ''' </summary>
    <Editor.CProperty("SEB_LOWER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions()> _
       Public Function StandardErrorBandLower(ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
        Return StandardErrorBandLower(SymbolData.ArrClose, nLRPeriods, nSmoothingPeriods, nOffset)
    End Function

    ''' <summary>
    ''' indStandardErrorBands computes the lower, middle and upper bands in one pass, and this
    ''' function keeps only the lower one. The middle and upper variants repeat the whole
    ''' calculation with the same arguments.
    ''' </summary>
    <Editor.CProperty("SEB_LOWER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions()> _
      Public Function StandardErrorBandLower(ByVal afData() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afLower() As Single
        Dim afMid() As Single
        Dim afUpper() As Single


        ' The three band arrays are filled in lower, middle, upper order. Reordering these
        ' arguments would silently return a different band.
        If moIndicators.indStandardErrorBands(nStartIdx, nEndIdx, afData, nLRPeriods, nSmoothingPeriods, nOffset, afLower, afMid, afUpper) Then
            If Not CIndicatorLib.CleanData(afLower) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afLower(afData.Length - 1)
        End If

        Return afLower
    End Function

    ''' <summary>
    ''' Middle standard error band of the current closes, with the same three period and offset
    ''' arguments as the lower band.
    ''' </summary>
    <Editor.CProperty("SEB_MIDDLE", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
       Public Function StandardErrorBandMid(ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
        Return StandardErrorBandMid(SymbolData.ArrClose, nLRPeriods, nSmoothingPeriods, nOffset)
    End Function

    ''' <summary>
    ''' Same call as the lower-band function, but afMid is the array cleaned and returned.
    ''' </summary>
    <Editor.CProperty("SEB_MIDDLE", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
     Public Function StandardErrorBandMid(ByVal afData() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afLower() As Single
        Dim afMid() As Single
        Dim afUpper() As Single


        ' Only afMid passes through CleanData, so a problem confined to the outer bands does not
        ' raise the failure flag here.
        If moIndicators.indStandardErrorBands(nStartIdx, nEndIdx, afData, nLRPeriods, nSmoothingPeriods, nOffset, afLower, afMid, afUpper) Then
            If Not CIndicatorLib.CleanData(afMid) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afMid(afData.Length - 1)
        End If

        Return afMid
    End Function

    ''' <summary>
    ''' Upper standard error band of the current closes.
    ''' </summary>
    <Editor.CProperty("SEB_UPPER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Long), Editor.COTLanguageFunctions()> _
       Public Function StandardErrorBandUpper(ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
        Return StandardErrorBandUpper(SymbolData.ArrClose, nLRPeriods, nSmoothingPeriods, nOffset)
    End Function

    ''' <summary>
    ''' Returns afUpper from the shared three-band calculation, with the same range and fallback
    ''' rules as the other two band functions.
    ''' </summary>
    <Editor.CProperty("SEB_UPPER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Long), Editor.COTLanguageFunctions()> _
     Public Function StandardErrorBandUpper(ByVal afData() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afLower() As Single
        Dim afMid() As Single
        Dim afUpper() As Single

        If moIndicators.indStandardErrorBands(nStartIdx, nEndIdx, afData, nLRPeriods, nSmoothingPeriods, nOffset, afLower, afMid, afUpper) Then
            If Not CIndicatorLib.CleanData(afUpper) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afUpper(afData.Length - 1)
        End If

        Return afUpper
    End Function


    ''' <summary>
    ''' Stochastic %K line for the current symbol's high, low and close, using the three period
    ''' lengths as given.
    ''' </summary>
    <Editor.CProperty("STO", "GartaRa.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
      Public Function Stochastics(ByVal nPeriodK As Integer, ByVal nPeriodKslow As Integer, ByVal nPeriodD As Integer) As Single()
        Return Stochastics(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriodK, nPeriodKslow, nPeriodD)
    End Function

    ''' <summary>
    ''' indStochastic fills both the K and D arrays. This function cleans and returns only afK, and
    ''' StochasticDPerc returns afD from an identical call.
    ''' </summary>
    <Editor.CProperty("STO", "GartaRa.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
   Public Function Stochastics(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriodK As Integer, ByVal nPeriodKslow As Integer, ByVal nPeriodD As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afK() As Single
        Dim afD() As Single


        ' All three period values go to the calculation even though only K is kept. Changing
        ' nPeriodD can still affect success or failure here.
        If moIndicators.indStochastic(nStartIdx, nEndIdx, afHigh, afLow, afClose, nPeriodK, nPeriodKslow, nPeriodD, afK, afD) Then
            If Not CIndicatorLib.CleanData(afK) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afK(afHigh.Length - 1)
        End If

        Return afK
    End Function

    ''' <summary>
    ''' %D line of the stochastic for the current symbol's bars.
    ''' </summary>
    <Editor.CProperty("STO_D", "GartaRa.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
       Public Function StochasticDPerc(ByVal lPeriodK As Integer, ByVal lPeriodKslow As Integer, ByVal lPeriodD As Integer) As Single()
        Return StochasticDPerc(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, lPeriodK, lPeriodKslow, lPeriodD)
    End Function

    ''' <summary>
    ''' Same calculation as Stochastics, with the same arguments in the same order. The only
    ''' difference is that the D output is returned.
    ''' </summary>
    <Editor.CProperty("STO_D", "GartaRa.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
   Public Function StochasticDPerc(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKslow As Integer, ByVal lPeriodD As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afK() As Single
        Dim afD() As Single


        If moIndicators.indStochastic(nStartIdx, nEndIdx, afHigh, afLow, afClose, lPeriodK, lPeriodKslow, lPeriodD, afK, afD) Then
            ' Only afD is cleaned; the K array from this run is discarded.
            If Not CIndicatorLib.CleanData(afD) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afD(afHigh.Length - 1)
        End If

        Return afD
    End Function

    ''' <summary>
    ''' Time series forecast of the current closes over nPeriods.
    ''' </summary>
    <Editor.CProperty("TSF", "GartaRa.CTimeSeriesForecast", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
        Public Function TimeSeriesForecast(ByVal nPeriods As Integer) As Single()
        Return TimeSeriesForecast(SymbolData.ArrClose, nPeriods)
    End Function

    ''' <summary>
    ''' Passes the period count ahead of the data array, which is a different argument order from
    ''' most calculations in this module.
    ''' </summary>
    <Editor.CProperty("TSF", "GartaRa.CTimeSeriesForecast", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
  Public Function TimeSeriesForecast(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        ' In this wrapper the end index is the last valid index, Length - 1, rather than the
        ' element count used everywhere else. The fallback array below is still sized to the full
        ' length.
        Dim nEndIdx As Integer = afData.Length - 1
        Dim afTSF() As Single


        If moIndicators.indTimeSeriesForecast(nStartIdx, nEndIdx, nPeriods, afData, afTSF) Then
            If Not CIndicatorLib.CleanData(afTSF) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' The placeholder has afData.Length elements, for example 100 zeros for 100 closes,
            ' regardless of the end index passed above.
            ReDim afTSF(afData.Length - 1)
        End If

        Return afTSF
    End Function

    ''' <summary>
    ''' Lower trading band from the current symbol's high and low. The Integer percent is passed
    ''' through as given.
    ''' </summary>
    <Editor.CProperty("TB_LOWER", "GartaRa.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions()> _
       Public Function TradingBandLower(ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()
        Return TradingBandLower(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, fPercent)
    End Function

    ''' <summary>
    ''' indPriceEnvelopes builds the upper and lower envelopes together from high and low over
    ''' nPeriods at fPercent. Only the lower envelope is returned.
    ''' </summary>
    <Editor.CProperty("TB_LOWER", "GartaRa.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions()> _
   Public Function TradingBandLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afPEUpper() As Single
        Dim afPELower() As Single

        ' The upper array is filled before the lower one, so the output order here is the reverse
        ' of the function's focus.
        If moIndicators.indPriceEnvelopes(nStartIdx, nEndIdx, afHigh, afLow, nPeriods, fPercent, afPEUpper, afPELower) Then
            If Not CIndicatorLib.CleanData(afPELower) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afPELower(afHigh.Length - 1)
        End If

        Return afPELower
    End Function

    ''' <summary>
    ''' Upper trading band from the current symbol's high and low.
    ''' </summary>
    <Editor.CProperty("TB_UPPER", "GartaRa.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Long), Editor.COTLanguageFunctions()> _
       Public Function TradingBandUpper(ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()
        Return TradingBandUpper(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, fPercent)
    End Function

    ''' <summary>
    ''' Repeats the envelope calculation used by TradingBandLower with the same arguments and keeps
    ''' afPEUpper.
    ''' </summary>
    <Editor.CProperty("TB_UPPER", "GartaRa.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Long), Editor.COTLanguageFunctions()> _
  Public Function TradingBandUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afPEUpper() As Single
        Dim afPELower() As Single

        If moIndicators.indPriceEnvelopes(nStartIdx, nEndIdx, afHigh, afLow, nPeriods, fPercent, afPEUpper, afPELower) Then
            If Not CIndicatorLib.CleanData(afPEUpper) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afPEUpper(afHigh.Length - 1)
        End If

        Return afPEUpper
    End Function

    ''' <summary>
    ''' Trading channel index of the current symbol's bars, with the two period counts forwarded in
    ''' order.
    ''' </summary>
    <Editor.CProperty("TRCI", "GartaRa.CTradingChannelIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
      Public Function TradingChannelIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Return TradingChannelIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)
    End Function

    ''' <summary>
    ''' Takes high, low and close plus two period counts. The single output array is cleaned and
    ''' returned, or replaced by zeros sized to the high array.
    ''' </summary>
    <Editor.CProperty("TRCI", "GartaRa.CTradingChannelIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function TradingChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afAD() As Single

        ' The result is collected in afAD, the only output the calculation provides here.
        If moIndicators.indTradingChannelIndex(nStartIdx, nEndIdx, afHigh, afLow, afClose, nPeriods1, nPeriods2, afAD) Then
            If Not CIndicatorLib.CleanData(afAD) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afAD(afHigh.Length - 1)
        End If

        Return afAD
    End Function

    ''' <summary>
    ''' Trading range from the current symbol's high and low, with no parameters.
    ''' </summary>
    <Editor.CProperty("TRA", "GartaRa.CTradingRange", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
       Public Function TradingRange() As Single()
        Return TradingRange(SymbolData.ArrHigh, SymbolData.ArrLow)
    End Function

    ''' <summary>
    ''' The output is computed bar by bar from the two series. The range and the fallback follow the
    ''' high array's length.
    ''' </summary>
    <Editor.CProperty("TRA", "GartaRa.CTradingRange", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function TradingRange(ByVal afHigh() As Single, ByVal afLow() As Single) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afTR() As Single

        If moIndicators.indTradingRange(nStartIdx, nEndIdx, afHigh, afLow, afTR) Then
            If Not CIndicatorLib.CleanData(afTR) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afTR(afHigh.Length - 1)
        End If

        Return afTR
    End Function

    ''' <summary>
    ''' Trading range to close for the current symbol's bars, with no parameters.
    ''' </summary>
    <Editor.CProperty("TRC", "GartaRa.CTradingRangeToClose", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
       Public Function TradingRangeToClose() As Single()
        Return TradingRangeToClose(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)
    End Function

    ''' <summary>
    ''' Combines high, low and close into one output array, with the same clean-or-zero-fill
    ''' handling.
    ''' </summary>
    <Editor.CProperty("TRC", "GartaRa.CTradingRangeToClose", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function TradingRangeToClose(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afTRC() As Single


        If moIndicators.indTradingRangeToClose(nStartIdx, nEndIdx, afHigh, afLow, afClose, afTRC) Then
            If Not CIndicatorLib.CleanData(afTRC) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afTRC(afHigh.Length - 1)
        End If

        Return afTRC
    End Function

    ''' <summary>
    ''' Trend intensity index of the current closes, taking two period counts.
    ''' </summary>
    <Editor.CProperty("TRII", "GartaRa.CTrendIntensityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
      Public Function TrendIntensityIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Return TrendIntensityIndex(SymbolData.ArrClose, nPeriods1, nPeriods2)
    End Function

    ''' <summary>
    ''' nPeriods1 and nPeriods2 follow the data array in the call, in the same order as the
    ''' parameters.
    ''' </summary>
    <Editor.CProperty("TRII", "GartaRa.CTrendIntensityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
   Public Function TrendIntensityIndex(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afTRII() As Single


        If moIndicators.indTrendIntensityIndex(nStartIdx, nEndIdx, afData, nPeriods1, nPeriods2, afTRII) Then
            If Not CIndicatorLib.CleanData(afTRII) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afTRII(afData.Length - 1)
        End If

        Return afTRII
    End Function

    ''' <summary>
    ''' Triple exponential average (TRIX) of the current closes over nPeriods.
    ''' </summary>
    <Editor.CProperty("TRIX", "GartaRa.CTrix", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
         Public Function TripleExponentialAverage(ByVal nPeriods As Integer) As Single()
        Return TripleExponentialAverage(SymbolData.ArrClose, nPeriods)
    End Function

    ''' <summary>
    ''' Hands the series and the period count to indTrix and returns its single output.
    ''' </summary>
    <Editor.CProperty("TRIX", "GartaRa.CTrix", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
  Public Function TripleExponentialAverage(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afTA() As Single


        If moIndicators.indTrix(nStartIdx, nEndIdx, afData, nPeriods, afTA) Then
            If Not CIndicatorLib.CleanData(afTA) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afTA(afData.Length - 1)
        End If

        Return afTA
    End Function

    ''' <summary>
    ''' Trix momentum of the current closes over nPeriods.
    ''' </summary>
    <Editor.CProperty("TRIX_MOM", "GartaRa.CTrixMomentum", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
       Public Function TrixMomentum(ByVal nPeriods As Integer) As Single()
        Return TrixMomentum(SymbolData.ArrClose, nPeriods)
    End Function

    ''' <summary>
    ''' Same shape as TripleExponentialAverage, but it calls indTrixMomentum.
    ''' </summary>
    <Editor.CProperty("TRIX_MOM", "GartaRa.CTrixMomentum", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
     Public Function TrixMomentum(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afData.Length
        Dim afTM() As Single


        If moIndicators.indTrixMomentum(nStartIdx, nEndIdx, afData, nPeriods, afTM) Then
            If Not CIndicatorLib.CleanData(afTM) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afTM(afData.Length - 1)
        End If

        Return afTM
    End Function

    ''' <summary>
    ''' Typical price of the current symbol's bars, with no parameters.
    ''' </summary>
    <Editor.CProperty("TYPICAL", "GartaRa.CTypicalPrice", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
        Public Function TypicalPrice() As Single()
        Return TypicalPrice(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)
    End Function

    ''' <summary>
    ''' Builds the typical price from high, low and close. The range and the fallback array are
    ''' sized from the high array.
    ''' </summary>
    <Editor.CProperty("TYPICAL", "GartaRa.CTypicalPrice", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
   Public Function TypicalPrice(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()
        Dim nStartIdx As Integer = 0
        Dim nEndIdx As Integer = afHigh.Length
        Dim afTP() As Single


        If moIndicators.indTypicalPrice(nStartIdx, nEndIdx, afHigh, afLow, afClose, afTP) Then
            If Not CIndicatorLib.CleanData(afTP) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afTP(afHigh.Length - 1)
        End If

        Return afTP
    End Function


    ''' <summary>
    ''' Short form of the ultimate oscillator. It passes the current symbol's high, low and close
    ''' from SymbolData, with the three period lengths in the order received.
    ''' </summary>
    <Editor.CProperty("ULT", "GartaRa.CUltimateOscillator", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
        Public Function UltimateOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Return UltimateOscillator(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)
    End Function
End Module
