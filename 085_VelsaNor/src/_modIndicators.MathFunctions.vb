' Exposes market-breadth series, time segmented analysis, element-wise math transforms and
' plugin-backed indicators as functions that return arrays. Each function carries Editor
' attributes with a short name and, depending on the method, a class name and a category. Most
' methods hand their input to a moIndicators routine, which fills an output array through its last
' argument and returns a Boolean for success. On success the array goes through
' GartaRa.CIndicatorLib.CleanData. On failure _SetVBAFailure(True) is called and a zero-filled
' array replaces the output: NumRec long for breadth, input-length long for math and TSA.
' Overloads without a data argument use SymbolData.ArrClose, and the plugin wrappers pass a
' display name, a Boolean and their numeric arguments packed as Single to PluginData.
Imports CallaRo
Imports GartaRa
Imports NSCy
Imports NSUtil

Partial Public Module _modIndicators

#Region "Private Declarations"
#End Region 'Private Declarations

#Region "Market Breadth"

    ''' <summary>
    ''' Fetches breadth series code 9 for the exchange the caller picks; the other breadth wrappers
    ''' all fix the exchange to NYSE. With no source array as input, the result length is tied to
    ''' SymbolData.NumRec.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MB_MSI", "NSIndi.CMarketBreadthMSI", "Market Breadth")>
    Public Function MB_McClellanSummationIndex(nExchange As CIndicatorLibBase.enuMarketBreadthExchange) As Single()
        'Parameters:
        '   nExchange, Market Breadth Source (NYSE or NASDAQ)  [in]
        'Return Value(s):
        '   fMB_SummationIndex, Result   [out]
        ' 
        'Plot Unit(s):
        '   Market Breadth
        Const MARKET_BREADTH_MSI As Integer = 9

        Dim fMB_SummationIndex() As Single
        Dim nSlot As Integer
        Dim nSegment As Integer
        ' nSlot and nSegment are passed into the call but not read afterwards in this method. The
        ' put/call wrappers below are the ones that pass them on to the moving average.
        If Not (moIndicators.indMarketBreadth(MARKET_BREADTH_MSI, _
                                              nExchange, _
                                              SymbolData, _
                                              fMB_SummationIndex, _
                                              nSlot, _
                                              nSegment)) Then
            ' On failure the output becomes NumRec zeros, so its length still matches the symbol's
            ' records. For example, NumRec = 250 gives indices 0 to 249, all 0.0.
            _SetVBAFailure(True)
            ReDim fMB_SummationIndex(SymbolData.NumRec - 1)
        Else
            ' In the breadth wrappers the Boolean from CleanData is not examined, so a False there
            ' does not raise the failure flag. The math and TSA wrappers do check it.
            GartaRa.CIndicatorLib.CleanData(fMB_SummationIndex)
            ' A series shorter than the record count is padded at the end by ReDim Preserve with
            ' Single zeros. For example, 480 values against NumRec 500 leaves indices 480 to 499
            ' at 0.0. A longer series is returned at its full length, not trimmed.
            If fMB_SummationIndex.Length < SymbolData.NumRec Then
                ReDim Preserve fMB_SummationIndex(SymbolData.NumRec - 1)
            End If
        End If
        Return fMB_SummationIndex
    End Function 'MB_McClellanSummationIndex

    ''' <summary>
    ''' Fetches breadth code 10 from NYSE, then smooths it with a simple moving average over
    ''' nPeriods before cleaning and padding.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MB_PCRE", "NSIndi.CMarketBreadthPCRE", "Market Breadth")>
    Public Function MB_PutCallRatioEquities(nPeriods As Integer) As Single()
        'Parameters:
        '   nPeriods, Number of Periods to Average (range: -32767 to 32767, no 0)  [in]
        'Return Value(s):
        '   fResult, Result   [out]
        ' 
        'Plot Unit(s):
        '   Market Breadth

        Const MARKET_BREADTH_PCRE As Integer = 10

        Dim fResult() As Single
        Dim fPRData() As Single
        Dim nSlot As Integer
        Dim nSegment As Integer
        ' AndAlso short-circuits: indSimpleMovAvg runs only after indMarketBreadth returns True.
        ' It reads the raw series fPRData together with the nSlot and nSegment values as the first
        ' call left them. A False from either call takes the failure branch.
        If (moIndicators.indMarketBreadth _
                         (MARKET_BREADTH_PCRE, _
                         CIndicatorLibBase.enuMarketBreadthExchange.NYSE, _
                         SymbolData, _
                         fPRData, _
                         nSlot, _
                         nSegment) AndAlso _
            moIndicators.indSimpleMovAvg(nSlot, nSegment, fPRData, nPeriods, fResult)) Then
            GartaRa.CIndicatorLib.CleanData(fResult)
            ' The padding check uses the averaged output's length, which comes from
            ' indSimpleMovAvg, not from the raw fPRData.
            If fResult.Length < SymbolData.NumRec Then
                ReDim Preserve fResult(SymbolData.NumRec - 1)
            End If

        Else
            ' A failure in either step discards fPRData entirely, so the caller gets only NumRec
            ' zeros plus the failure flag.
            _SetVBAFailure(True)
            ReDim fResult(SymbolData.NumRec - 1)
        End If

        Return fResult
    End Function 'MB_PutCallRatioEquities

    ''' <summary>
    ''' Same two-step path as MB_PutCallRatioEquities, but with breadth code 11: the NYSE series,
    ''' then a simple moving average over nPeriods, padded to NumRec.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MB_PCRI", "NSIndi.CMarketBreadthPCRI", "Market Breadth")>
    Public Function MB_PutCallRatioIndexes(nPeriods As Integer) As Single()
        'Parameters:
        '   nPeriods, Number of Periods to Average (range: -32767 to 32767, no 0)  [in]
        'Return Value(s):
        '   fResult, Result   [out]
        ' 
        'Plot Unit(s):
        '   Market Breadth

        Const MARKET_BREADTH_PCI As Integer = 11

        Dim fResult() As Single
        Dim fPRData() As Single
        Dim nSlot As Integer
        Dim nSegment As Integer
        If (moIndicators.indMarketBreadth _
                         (MARKET_BREADTH_PCI, _
                         CIndicatorLibBase.enuMarketBreadthExchange.NYSE, _
                         SymbolData, _
                         fPRData, _
                         nSlot, _
                         nSegment) AndAlso _
            moIndicators.indSimpleMovAvg(nSlot, nSegment, fPRData, nPeriods, fResult)) Then
            GartaRa.CIndicatorLib.CleanData(fResult)
            If fResult.Length < SymbolData.NumRec Then
                ReDim Preserve fResult(SymbolData.NumRec - 1)
            End If

        Else
            _SetVBAFailure(True)
            ReDim fResult(SymbolData.NumRec - 1)
        End If

        Return fResult
    End Function 'MB_PutCallRatioIndexes

    ''' <summary>
    ''' Same two-step path as the other put/call wrappers, with breadth code 12: the NYSE series is
    ''' averaged over nPeriods, then cleaned and padded.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MB_PCRT", "NSIndi.CMarketBreadthPCRT", "Market Breadth")>
    Public Function MB_PutCallRatioTotal(nPeriods As Integer) As Single()
        'Parameters:
        '   nPeriods, Number of Periods to Average (range: -32767 to 32767, no 0)  [in]
        'Return Value(s):
        '   fResult, Result   [out]
        ' 
        'Plot Unit(s):
        '   Market Breadth

        Const MARKET_BREADTH_PCRT As Integer = 12

        Dim fResult() As Single
        Dim fPRData() As Single
        Dim nSlot As Integer
        Dim nSegment As Integer
        If (moIndicators.indMarketBreadth _
                         (MARKET_BREADTH_PCRT, _
                         CIndicatorLibBase.enuMarketBreadthExchange.NYSE, _
                         SymbolData, _
                         fPRData, _
                         nSlot, _
                         nSegment) AndAlso _
            moIndicators.indSimpleMovAvg(nSlot, nSegment, fPRData, nPeriods, fResult)) Then
            GartaRa.CIndicatorLib.CleanData(fResult)
            If fResult.Length < SymbolData.NumRec Then
                ReDim Preserve fResult(SymbolData.NumRec - 1)
            End If

        Else
            _SetVBAFailure(True)
            ReDim fResult(SymbolData.NumRec - 1)
        End If

        Return fResult
    End Function 'MB_PutCallRatioTotal

    ''' <summary>
    ''' Takes no parameters and fetches breadth code 13 from NYSE.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MB_VIX", "NSIndi.CMarketBreadthVIX", "Market Breadth")>
    Public Function MB_VolatilityIndex() As Single()
        'Parameters:
        'Return Value(s):
        '   fMB_Volatility, Result   [out]
        ' 
        'Plot Unit(s):
        '   Market Breadth

        Const MARKET_BREADTH_VIX As Integer = 13

        Dim fMB_Volatility() As Single
        Dim nSlot As Integer
        Dim nSegment As Integer
        ' There is no averaging step, so the raw breadth series is returned after cleaning and
        ' padding, the same as in MB_McClellanSummationIndex.
        If (moIndicators.indMarketBreadth(MARKET_BREADTH_VIX, _
                                          CIndicatorLibBase.enuMarketBreadthExchange.NYSE, _
                                          SymbolData, _
                                          fMB_Volatility, _
                                          nSlot, _
                                          nSegment)) Then
            GartaRa.CIndicatorLib.CleanData(fMB_Volatility)
            If fMB_Volatility.Length < SymbolData.NumRec Then
                ReDim Preserve fMB_Volatility(SymbolData.NumRec - 1)
            End If
        Else
            _SetVBAFailure(True)
            ReDim fMB_Volatility(SymbolData.NumRec - 1)
        End If

        Return fMB_Volatility
    End Function 'MB_VolatilityIndex

#End Region 'Market Breadth

#Region "Indicators"

    ''' <summary>
    ''' Only this overload passes True as indTSA's sixth argument, together with the caller's
    ''' nAutomaticBars and a fixed scale of 0 to 100. The other two overloads pass False with a
    ''' constant 1000 bars.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TSA", "NSIndi.CDynamicTrend", "Indicator", , , "C")>
    Public Function TimeSegmentedAnalysis(ByVal afData() As Single, _
                                          ByVal nSegmentPeriod As Integer, _
                                          ByVal nPeriodsInSegments As Integer, _
                                          ByVal nMethod As Integer, _
                                          ByVal nSegmentsLookback As Integer, _
                                          nAutomaticBars As Integer) As Single()
        'Parameters:
        '   afData, Source data  [in]
        '   nSegmentPeriod, Trend Segment Period [10..365)  [in] (CMinMax)
        '   nPeriodsInSegments, Number of periods in segment [1..10)  [in] (CMinMax)
        '   nMethod, Average method  [in] (Enumeration)
        '              SMA, Simple Moving Average (0)
        '              EMA, Exponential Moving  Average (1)
        '              WMA, Weighted Moving Average (2)
        '              DEMA, Double Exponential Moving  Average (3)
        '   nSegmentsLookback, Number of segments to lookback [0..10)  [in] (CMinMax)
        '   nAutomaticBars, Value used instead of NumRec for isauto = true  [in]
        'Return Value(s):
        '   fTSA, Result array  [out]
        ' 
        'Plot Unit(s):
        '   Indicator
        Dim fTSA() As Single
        ' The scale bounds are fixed here. The overload that takes fMinimumScale and fMaximumScale
        ' forwards the caller's values instead.
        Const nMinScale As Single = 0.0
        Const nMaxScale As Single = 100.0

        ' Argument order matters. nSegmentsLookback comes after the two scale bounds rather than
        ' next to the other segment settings, and fTSA is the final output slot. indTSA also
        ' receives SymbolData alongside afData.
        If Not (moIndicators.indTSA(SymbolData, afData, nSegmentPeriod, nPeriodsInSegments, nMethod, True, _
                                    nAutomaticBars, nMinScale, nMaxScale, nSegmentsLookback, fTSA)) Then
            ' The fallback is sized from afData.Length rather than NumRec, so an empty afData
            ' gives ReDim fTSA(-1), which is a zero-length array.
            _SetVBAFailure(True)
            ReDim fTSA(afData.Length - 1)
        Else
            ' A False from CleanData raises the failure flag, but the cleaned fTSA is still
            ' returned, so only the flag shows the problem.
            If Not (GartaRa.CIndicatorLib.CleanData(fTSA)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fTSA
    End Function 'TimeSegmentedAnalysis

    ''' <summary>
    ''' Passes False, fixes the bars argument at 1000, and forwards fMinimumScale and fMaximumScale
    ''' to indTSA unchanged.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TSA", "NSIndi.CDynamicTrend", "Indicator", , , "C")>
    Public Function TimeSegmentedAnalysis(ByVal afData() As Single, _
                                          ByVal nSegmentPeriod As Integer, _
                                          ByVal nPeriodsInSegment As Integer, _
                                          ByVal nMethod As Integer, _
                                          ByVal nSegmentsLookback As Integer, _
                                          fMinimumScale As Single, _
                                          fMaximumScale As Single) As Single()
        'Parameters:
        '   afData, Source data  [in]
        '   nSegmentPeriod, Trend Segment Period [10..365)  [in] (CMinMax)
        '   nPeriodsInSegment, Number of periods in segment [1..10)  [in] (CMinMax)
        '   nMethod, Average method  [in] (Enumeration)
        '              SMA, Simple Moving Average (0)
        '              EMA, Exponential Moving  Average (1)
        '              WMA, Weighted Moving Average (2)
        '              DEMA, Double Exponential Moving  Average (3)
        '   nSegmentsLookback, Number of segments to lookback [0..10)  [in] (CMinMax)
        '   fMinimumScale, Minimum value plotted [in]
        '   fMaximumScale, Maximum value plotted [in]
        'Return Value(s):
        '   fTSA, Result array  [out]
        ' 
        'Plot Unit(s):
        '   Indicator
        Dim fTSA() As Single
        ' Fixed at 1000 whatever the sizes of SymbolData.NumRec or afData.
        Const nAutomaticBars As Integer = 1000
        If Not (moIndicators.indTSA(SymbolData, afData, nSegmentPeriod, nPeriodsInSegment, nMethod, False, _
                                    nAutomaticBars, fMinimumScale, fMaximumScale, nSegmentsLookback, fTSA)) Then
            _SetVBAFailure(True)
            ReDim fTSA(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fTSA)) Then
                _SetVBAFailure(True)
            End If
        End If

        Return fTSA
    End Function 'TimeSegmentedAnalysis

    ''' <summary>
    ''' Same call as the scaled overload, but with bars fixed at 1000 and both scale bounds fixed
    ''' here.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TSA", "NSIndi.CDynamicTrend", "Indicator", , , "C")>
    Public Function TimeSegmentedAnalysis(ByVal afData() As Single, _
                                          ByVal nSegmentPeriod As Integer, _
                                          ByVal nPeriodsInSegment As Integer, _
                                          ByVal nMethod As Integer, _
                                          ByVal nSegmentsLookback As Integer) As Single()
        'Parameters:
        '   afData, Source data  [in]
        '   nSegmentPeriod, Trend Segment Period [10..365)  [in] (CMinMax)
        '   nPeriodsInSegment, Number of periods in segment [1..10)  [in] (CMinMax)
        '   nMethod, Average method  [in] (Enumeration)
        '              SMA, Simple Moving Average (0)
        '              EMA, Exponential Moving  Average (1)
        '              WMA, Weighted Moving Average (2)
        '              DEMA, Double Exponential Moving  Average (3)
        '   nSegmentsLookback, Number of segments to lookback [0..10)  [in] (CMinMax)
        'Return Value(s):
        '   fTSA, Result array  [out]
        ' 
        'Plot Unit(s):
        '   Indicator
        Dim fTSA() As Single
        Const nAutomaticBars As Integer = 1000
        ' Both bounds are 0.0, so indTSA receives an equal minimum and maximum, unlike the 0 to
        ' 100 pair in the first overload.
        Const nMinScale As Single = 0.0
        Const nMaxScale As Single = 0.0
        If Not (moIndicators.indTSA(SymbolData, afData, nSegmentPeriod, nPeriodsInSegment, nMethod, False, _
                                    nAutomaticBars, nMinScale, nMaxScale, nSegmentsLookback, fTSA)) Then
            _SetVBAFailure(True)
            ReDim fTSA(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fTSA)) Then
                _SetVBAFailure(True)
            End If
        End If

        Return fTSA
    End Function 'TimeSegmentedAnalysis

#End Region 'Indicators

#Region "Math Functions"

    ''' <summary>
    ''' Runs the whole array, index 0 to Length - 1, through indAbsoluteValue. Every single-array
    ''' math wrapper below repeats the same range, call, zero fallback and CleanData check, changing
    ''' only the routine.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("ABS", , "Math")>
    Public Function Absolute(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fAbsolute, 
        'Plot Unit(s):
        '   Math
        Dim fAbsolute() As Single
        ' For an empty array nStop is -1, so the routine gets an empty range and any fallback is
        ' zero-length. A Nothing afData throws NullReferenceException at .Length before any
        ' routine runs.
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1
        If Not (moIndicators.indAbsoluteValue(nStart, nStop, afData, fAbsolute)) Then
            _SetVBAFailure(True)
            ReDim fAbsolute(afData.Length - 1)
        Else
            ' A False from CleanData raises the failure flag but still returns the array, so the
            ' flag, not the array contents, signals trouble.
            If Not (GartaRa.CIndicatorLib.CleanData(fAbsolute)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fAbsolute
    End Function 'Absolute

    ''' <summary>
    ''' Forwards the full range to indACoSine. Whatever that routine produces then passes through
    ''' the same CleanData check.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("ACOS", , "Math")>
    Public Function Acosine(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fArcCoSine, 
        'Plot Unit(s):
        '   Math
        Dim fArcCoSine() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indACoSine(nStart, nStop, afData, fArcCoSine)) Then
            _SetVBAFailure(True)
            ReDim fArcCoSine(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fArcCoSine)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fArcCoSine
    End Function 'ArcCoSine

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("ASIN", , "Math")>
    Public Function Asine(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fArcSine, 
        'Plot Unit(s):
        '   Math
        Dim fArcSine() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1
        If Not (moIndicators.indASine(nStart, nStop, afData, fArcSine)) Then
            _SetVBAFailure(True)
            ReDim fArcSine(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fArcSine)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fArcSine
    End Function 'ArcSine

    ''' <summary>
    ''' Single-input arctangent via indATan; the two-array form is Atangent2 below.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("ATAN", , "Math")>
    Public Function Atangent(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fArcTangent, 
        'Plot Unit(s):
        '   Math
        Dim fArcTangent() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indATan(nStart, nStop, afData, fArcTangent)) Then
            _SetVBAFailure(True)
            ReDim fArcTangent(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fArcTangent)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fArcTangent
    End Function 'ArcTangent

    ''' <summary>
    ''' Both arrays go to indATan2, but nStop and the fallback length come from afData1 alone.
    ''' afData2's length plays no part in this method, so the range always follows the first array.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("ATAN2", , "Math")>
    Public Function Atangent2(ByVal afData1() As Single, ByVal afData2() As Single) As Single()
        'Parameters:
        '   afData1, The Data  [in]
        '   afData2, The Data  [in]
        'Return Value(s):
        '   fArcTangent2, 
        'Plot Unit(s):
        '   Math
        Dim fArcTangent2() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData1.Length - 1
        If Not (moIndicators.indATan2(nStart, nStop, afData1, afData2, fArcTangent2)) Then
            _SetVBAFailure(True)
            ReDim fArcTangent2(afData1.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fArcTangent2)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fArcTangent2
    End Function 'ArcTangent2

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("COS", , "Math")>
    Public Function CoSine(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fCoSine, 
        'Plot Unit(s):
        '   Math
        Dim fCoSine() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indCoSine(nStart, nStop, afData, fCoSine)) Then
            _SetVBAFailure(True)
            ReDim fCoSine(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fCoSine)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fCoSine
    End Function 'CoSine

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("COSH", , "Math")>
    Public Function CoSineH(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fCoSineH, 
        'Plot Unit(s):
        '   Math
        Dim fCoSineH() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indCoSineH(nStart, nStop, afData, fCoSineH)) Then
            _SetVBAFailure(True)
            ReDim fCoSineH(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fCoSineH)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fCoSineH
    End Function 'CoSineH

    ''' <summary>
    ''' The parameterless form runs the cumulative sum over SymbolData.ArrClose through the array
    ''' overload below.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("CUMSUM", , "Math")>
    Public Function CumulativeSum() As Single()
        Return CumulativeSum(SymbolData.ArrClose)
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("CUMSUM", , "Math")>
    Public Function CumulativeSum(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fCumSum, 
        'Plot Unit(s):
        '   Math
        Dim fCumSum() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indCumulativeSum(nStart, nStop, afData, fCumSum)) Then
            _SetVBAFailure(True)
            ReDim fCumSum(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fCumSum)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fCumSum
    End Function 'CumulativeSum

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("EXP", , "Math")>
    Public Function Exponential(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fExponential, 
        'Plot Unit(s):
        '   Math
        Dim fExponential() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indExponential(nStart, nStop, afData, fExponential)) Then
            _SetVBAFailure(True)
            ReDim fExponential(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fExponential)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fExponential
    End Function 'Exponential

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("FRAC", , "Math")>
    Public Function Fraction(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fFrac, 
        'Plot Unit(s):
        '   Math
        Dim fFrac() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indFracPortion(nStart, nStop, afData, fFrac)) Then
            _SetVBAFailure(True)
            ReDim fFrac(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fFrac)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fFrac
    End Function 'Fraction

    ''' <summary>
    ''' This is the only wrapper here that returns Integer(). It skips CleanData, so the failure
    ''' flag depends on indInteger alone, and the fallback is Length Integer zeros.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("INT", , "Math")>
    Public Function GetInt(ByVal afData() As Single) As Integer()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fInteger, 
        'Plot Unit(s):
        '   Math
        Dim fInteger() As Integer
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indInteger(nStart, nStop, afData, fInteger)) Then
            _SetVBAFailure(True)
            ReDim fInteger(afData.Length - 1)
        End If
        Return fInteger
    End Function 'GetInt

    ''' <summary>
    ''' Shares its structure with Logarithm10. Only the routine differs: indLog here, indLog10
    ''' there.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("LOG", , "Math")>
    Public Function Logarithm(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fLog, 
        'Plot Unit(s):
        '   Math
        Dim fLog() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indLog(nStart, nStop, afData, fLog)) Then
            _SetVBAFailure(True)
            ReDim fLog(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fLog)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fLog
    End Function 'Logarithm

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("LOG10", , "Math")>
    Public Function Logarithm10(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fLog10, 
        'Plot Unit(s):
        '   Math
        Dim fLog10() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indLog10(nStart, nStop, afData, fLog10)) Then
            _SetVBAFailure(True)
            ReDim fLog10(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fLog10)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fLog10
    End Function 'Logarithm10

    ''' <summary>
    ''' Defaults the data to SymbolData.ArrClose and forwards nPeriods unchanged.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MID", , "Math")>
    Public Function MidPoint(nPeriods As Integer) As Single()
        Return MidPoint(SymbolData.ArrClose, nPeriods)
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MID", , "Math")>
    Public Function MidPoint(ByVal afData() As Single, _
                             ByVal nPeriods As Integer) As Single()
        'Parameters:
        '   nPeriods, Number of periods  [in]
        '   afData, The Data  [in]
        'Return Value(s):
        '   fMidPoint, 
        'Plot Unit(s):
        '   Math
        Dim fMidPoint() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1
        ' indMidPoint takes nPeriods before afData, the reverse of this method's own parameter
        ' order. Keep the routine's order when editing the call.
        If Not (moIndicators.indMidPoint(nStart, nStop, nPeriods, afData, fMidPoint)) Then
            _SetVBAFailure(True)
            ReDim fMidPoint(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fMidPoint)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fMidPoint
    End Function 'MidPoint

    ''' <summary>
    ''' Defaults the data to SymbolData.ArrClose and forwards nPeriods and nType unchanged.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MODE", , "Math")>
    Public Function Mode(nPeriods As Integer, ByVal nType As Integer) As Single()
        Return Mode(SymbolData.ArrClose, nPeriods, nType)
    End Function 'Mode

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("MODE", , "Math")>
    Public Function Mode(ByVal afData() As Single, _
                         ByVal nPeriods As Integer, ByVal nType As Integer) As Single()
        'Parameters:
        '   nPeriods, Number of periods  [in]
        '   nType Type of separation [in]
        '   afData, The Data  [in]
        'Return Value(s):
        '   fMode, 
        'Plot Unit(s):
        '   Math
        Dim fMode() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1
        ' nPeriods and nType sit between the range and the data, and nType is forwarded here
        ' without any check.
        If Not (moIndicators.indMode(nStart, nStop, nPeriods, nType, afData, fMode)) Then
            _SetVBAFailure(True)
            ReDim fMode(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fMode)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fMode
    End Function 'Mode

    ''' <summary>
    ''' dblExponent stays a Double while the data and result are Single; it goes straight to
    ''' indRaiseToPower.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("POWER", , "Math")>
    Public Function Power(ByVal afData() As Single, _
                          ByVal dblExponent As Double) As Single()
        'Parameters:
        '   dblExponent, Exponent  [in]
        '   afData, The Data  [in]
        'Return Value(s):
        '   fPower, 
        'Plot Unit(s):
        '   Math
        Dim fPower() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indRaiseToPower(nStart, nStop, dblExponent, _
                                             afData, fPower)) Then
            _SetVBAFailure(True)
            ReDim fPower(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fPower)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fPower
    End Function 'Power

    ''' <summary>
    ''' Rounds element by element through indRoundTheArray. The result keeps the Single type rather
    ''' than switching to Integer as GetInt does.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("ROUND", , "Math")>
    Public Function Round(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fRound, 
        'Plot Unit(s):
        '   Math
        Dim fRound() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1
        If Not (moIndicators.indRoundTheArray(nStart, nStop, afData, fRound)) Then
            _SetVBAFailure(True)
            ReDim fRound(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fRound)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fRound
    End Function 'Round

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("SIN", , "Math")>
    Public Function Sine(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fSine, 
        'Plot Unit(s):
        '   Math
        Dim fSine() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indSine(nStart, nStop, afData, fSine)) Then
            _SetVBAFailure(True)
            ReDim fSine(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fSine)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fSine
    End Function 'Sine

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("SINH", , "Math")>
    Public Function SineH(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fSinH, 
        'Plot Unit(s):
        '   Math
        Dim fSinH() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1
        If Not (moIndicators.indSineH(nStart, nStop, afData, fSinH)) Then
            _SetVBAFailure(True)
            ReDim fSinH(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fSinH)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fSinH
    End Function 'SineH

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("SQRT", , "Math")>
    Public Function SquareRoot(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fSqrt, 
        'Plot Unit(s):
        '   Math
        Dim fSqrt() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1
        If Not (moIndicators.indSquareRoot(nStart, nStop, afData, fSqrt)) Then
            _SetVBAFailure(True)
            ReDim fSqrt(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fSqrt)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fSqrt
    End Function 'SquareRoot

    ''' <summary>
    ''' Defaults the data to SymbolData.ArrClose and forwards nPeriods unchanged.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("SUM", , "Math")>
    Public Function Summation(nPeriods As Integer) As Single()
        Return Summation(SymbolData.ArrClose, nPeriods)
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("SUM", , "Math")>
    Public Function Summation(ByVal afData() As Single, _
                              ByVal nPeriods As Integer) As Single()
        'Parameters:
        '   nPeriods, Number of periods in sum  [in]
        '   afData, The Data  [in]
        'Return Value(s):
        '   fSum, 
        'Plot Unit(s):
        '   Math
        Dim fSum() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        ' As with indMidPoint, nPeriods comes before afData in the routine's argument list.
        If Not (moIndicators.indSummation(nStart, nStop, nPeriods, afData, fSum)) Then
            _SetVBAFailure(True)
            ReDim fSum(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fSum)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fSum
    End Function 'Summation

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TAN", , "Math")>
    Public Function Tangent(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fTangent, 
        'Plot Unit(s):
        '   Math
        Dim fTangent() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indTan(nStart, nStop, afData, fTangent)) Then
            _SetVBAFailure(True)
            ReDim fTangent(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fTangent)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fTangent
    End Function 'Tangent

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TANH", , "Math")>
    Public Function Tangenth(ByVal afData() As Single) As Single()
        'Parameters:
        '   afData, The Data  [in]
        'Return Value(s):
        '   fTanH, 
        'Plot Unit(s):
        '   Math
        Dim fTanH() As Single
        Dim nStart As Integer = 0
        Dim nStop As Integer = afData.Length - 1

        If Not (moIndicators.indTanH(nStart, nStop, afData, fTanH)) Then
            _SetVBAFailure(True)
            ReDim fTanH(afData.Length - 1)
        Else
            If Not (GartaRa.CIndicatorLib.CleanData(fTanH)) Then
                _SetVBAFailure(True)
            End If
        End If
        Return fTanH
    End Function 'Tangenth

#End Region 'Math Functions

#Region "Various Indicators"
    ''' <summary>
    ''' Packs nPeriod into a one-element Single array and passes it to PluginData with the name "TB
    ''' Indicator". The name string has to match exactly what PluginData looks up.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TB", "NSTrendBreak.CTBIndicator", "Plugins")>
    Public Function TrendBreak(nPeriod As Integer) As Single()
        ' The Integer widens implicitly to Single in the array literal; integers beyond 16,777,216
        ' in magnitude cannot all be held exactly in a Single.
        Return PluginData("TB Indicator", True, New Single() {nPeriod})
    End Function

    ''' <summary>
    ''' Position in the packed array is the only thing identifying each argument, nPoint first and
    ''' then nPriceType, so reordering the parameters changes what the plugin receives.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("PRT", "TradabilityIndex.CPriceRetracement", "Plugins")>
    Public Function PriceRetracement(nPoint As Integer, nPriceType As Integer) As Single()
        Return PluginData("Price Retracement", True, New Single() {nPoint, nPriceType})
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("RET", "TradabilityIndex.CRetracement", "Plugins")>
    Public Function Retracement(nTerm As Integer, nPoint As Integer) As Single()
        Return PluginData("Retracement", True, New Single() {nTerm, nPoint})
    End Function

    ''' <summary>
    ''' Combines three Integer periods and the Single fTILevel in one Single array. fTILevel is
    ''' placed last and needs no conversion.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TI", "TradabilityIndex.CTradabilityIndex", "Plugins")>
    Public Function TradabilityIndex(nLookbackPeriod As Integer, nShortPeriod As Integer, nLongPeriod As Integer, fTILevel As Single) As Single()
        Return PluginData("Tradability Index Filter", True, New Single() {nLookbackPeriod, nShortPeriod, nLongPeriod, fTILevel})
    End Function

    ''' <summary>
    ''' The six values are packed in declaration order: the four ROC periods, then the two SMA
    ''' periods.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("KST", "NSWelvovex.CIndKnowSureThing", "Plugins")>
    Public Function KnowSureThing(nROCPeriod1 As Integer, nROCPeriod2 As Integer, nROCPeriod3 As Integer, nROCPeriod4 As Integer, nSMAPeriod1 As Integer, nSMAPeriod2 As Integer) As Single()
        Return PluginData("Know Sure Thing", True, New Single() {nROCPeriod1, nROCPeriod2, nROCPeriod3, nROCPeriod4, nSMAPeriod1, nSMAPeriod2})
    End Function

    ''' <summary>
    ''' Packs the six values that KnowSureThing sends, in the same order, followed by the two
    ''' histogram periods, eight values in all.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("KSTH", "NSWelvovex.CIndKnowSureThingHistogram", "Plugins")>
    Public Function KnowSureThingHistogram(nROCPeriod1 As Integer, nROCPeriod2 As Integer, nROCPeriod3 As Integer, nROCPeriod4 As Integer, nSMAPeriod1 As Integer,
                                           nSMAPeriod2 As Integer, nHistPeriod1 As Integer, nHistPeriod2 As Integer) As Single()
        Return PluginData("Know Sure Thing Histogram", True, New Single() {nROCPeriod1, nROCPeriod2, nROCPeriod3, nROCPeriod4, nSMAPeriod1, nSMAPeriod2, nHistPeriod1, nHistPeriod2})
    End Function

#End Region 'Various Indicators

#Region "GMMA Plugins"

    ''' <summary>
    ''' No parameter array is passed, only the name and True, so PluginData receives nothing beyond
    ''' those two arguments.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("GAMSOsc", "NSGMMA.CGAMSOInd", "Plugins")>
    Public Function GAMSOscillator() As Single()
        Return PluginData("GAMS Oscillator", True)
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("GASep", "NSGMMA.CGASepInd", "Plugins")>
    Public Function GASeparation(nPeriod1 As Integer, nPeriod2 As Integer, nPeriod3 As Integer) As Single()
        Return PluginData("GA Separation", True, New Single() {nPeriod1, nPeriod2, nPeriod3})
    End Function

    ''' <summary>
    ''' The upper and lower wrappers share the name "GMMAD Indicator" and differ only in the
    ''' Boolean: True here, False in GMMADivergence_Lower. Their CProperty attributes also differ,
    ''' Longs against Shorts.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("GMMAD_Upper", "NSGMMA.CGMMADInd", "Plugins", , , , Editor.CProperty.enuLongsShorts.Longs)>
    Public Function GMMADivergence_Upper() As Single()
        Return PluginData("GMMAD Indicator", True)
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("GMMAD_Lower", "NSGMMA.CGMMADInd", "Plugins", , , , Editor.CProperty.enuLongsShorts.Shorts)>
    Public Function GMMADivergence_Lower() As Single()
        Return PluginData("GMMAD Indicator", False)
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("GMMAOsc", "NSGMMA.CGMMAOscilattor", "Plugins")>
    Public Function GMMAOscillator(nPeriod As Integer) As Single()
        Return PluginData("GMMA Oscillator", True, New Single() {nPeriod})
    End Function

    ''' <summary>
    ''' Takes no parameters. Its CProperty gives a short name and class name but no category.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("GMMA", "NSGMMA.CGMMAInd")>
    Public Function GMMA() As Single()
        Return PluginData("GMMA", True)
    End Function

#End Region 'GMMA Plugins

#Region "Darvas Box Plugins"

    ''' <summary>
    ''' This wrapper and the next two pass True with fWarningLinePercent as the only packed value.
    ''' Their CProperty attributes give no category.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("DarvasDalriza", "TelbeTor.CDANInd")>
    Public Function DarvasDalriza(fWarningLinePercent As Single) As Single()
        Return PluginData("Darvas Box Dalriza", True, New Single() {fWarningLinePercent})
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("DarvasClassic", "TelbeTor.CDARInd")>
    Public Function DarvasClassic(fWarningLinePercent As Single) As Single()
        Return PluginData("Darvas Box Classic", True, New Single() {fWarningLinePercent})
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("DBCSR", "TelbeTor.CDSRInd")>
    Public Function DarvasClassicSR(fWarningLinePercent As Single) As Single()
        ' VB does not treat the backslash as an escape, so the name sent to PluginData contains a
        ' literal backslash between Support and Resistance.
        Return PluginData("Darvas Box Classic Support\Resistance", True, New Single() {fWarningLinePercent})
    End Function

    ''' <summary>
    ''' The resistance and support wrappers pass False, unlike the three Darvas wrappers above them,
    ''' and their attributes give "Plugins" as the category.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("DBCR", "TelbeTor.CDSRIndResistance", "Plugins")>
    Public Function DarvasBoxClassicResistance(fWarningLinePercent As Single) As Single()
        Return PluginData("Darvas Box Classic Resistance", False, New Single() {fWarningLinePercent})
    End Function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("DBCS", "TelbeTor.CDSRIndSupport", "Plugins")>
    Public Function DarvasBoxClassicSupport(fWarningLinePercent As Single) As Single()
        Return PluginData("Darvas Box Classic Support", False, New Single() {fWarningLinePercent})
    End Function

#End Region 'Darvas Box Plugins

#Region "FVE Plugins"
    ''' <summary>
    ''' Passes False with nPeriods packed as a one-element Single array.
    ''' </summary>
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("FVEO", "NSFVE.CFVEOscillator", "Plugins")>
    Public Function FVEOscillator(nPeriods As Integer) As Single()
        Return PluginData("FVE Oscillator", False, New Single() {nPeriods})
    End Function

#End Region ' FVE Plugins

End Module
