' Exposes indicator functions to the scripting layer, mostly as overload pairs: one reads the
' current symbol's series from SymbolData, and the other takes explicit arrays. Each array
' overload passes the whole range, 0 to the array length, to a routine on moIndicators. That
' routine fills the output array argument and returns a success flag. On success the output goes
' through CIndicatorLib.CleanData, and a False result there only raises the script failure flag
' while the computed array is still returned. On a library failure, _SetVBAFailure is raised and a
' zero-filled array as long as the driving input is returned instead.
Imports CallaRo
Imports GartaRa

Partial Public Module _modIndicators
#Region "Indicator Library Interface"
#Region "M"

	''' <summary>
	''' Trigger line built in two passes: indMACD first produces a difference series from nPeriods1
	''' and nPeriods2, then indExpMovAvg smooths that series over nPeriods3. With the attribute's
	''' 12,26,9, the series built from 12 and 26 is averaged over 9 bars.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MACD_Trigger", "", "Indicator", "12,26,9", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageConvergenceDivergenceTrigger(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
		' Intermediate series written by indMACD and used only as the input of the smoothing pass.
		Dim afDiff() As Single
		Dim afTrig() As Single
		Dim lBegin As Integer = 0
		' lEnd is the full length, so the range covers every bar rather than a window; the same
		' pattern is used by every array overload below.
		Dim lEnd As Integer = afData.Length
		Dim bOK As Boolean = moIndicators.indMACD(lBegin, lEnd, afData, nPeriods1, nPeriods2, afDiff)
		' AndAlso skips the smoothing pass when indMACD fails, so afDiff.Length is not read from
		' an array the first call may not have filled. The second pass runs from 0 over afDiff's
		' own length, not over afData's range.
		bOK = bOK AndAlso moIndicators.indExpMovAvg(0, afDiff.Length, afDiff, nPeriods3, afTrig)
		If bOK Then
			' A CleanData failure flags the script but still returns the computed series, so
			' callers see values and a raised flag together.
			If Not CIndicatorLib.CleanData(afTrig) Then _SetVBAFailure(True)
			Return afTrig
		Else
			_SetVBAFailure(True)
			' ReDim to Length - 1 gives an array of exactly the input's length filled with zeros.
			' An empty afData gives a zero-length array, because an upper bound of -1 is allowed.
			ReDim afTrig(afData.Length - 1)
			Return afTrig
		End If
	End Function

	''' <summary>
	''' Both MACrossOverCount overloads are aliases that forward to MAXoverCount, so the count is
	''' computed in one place. This form uses closing prices.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MACrossOverCount(ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
		Return MAXoverCount(SymbolData.ArrClose, nPeriods, nLookBack)
	End Function

	''' <summary>
	''' Explicit-array alias; behaves exactly like calling MAXoverCount with the same arguments.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MACrossOverCount(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
		Return MAXoverCount(afData, nPeriods, nLookBack)
	End Function

	''' <summary>
	''' Close-price form of the crossover count, the same in effect as the first MACrossOverCount
	''' overload.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MAXoverCount(ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
		Return MAXoverCount(SymbolData.ArrClose, nPeriods, nLookBack)
	End Function

	''' <summary>
	''' Does the actual work for all four crossover-count entries. nPeriods and nLookBack go to
	''' indMACrossOverCount unchanged; the attribute suggests 14 and 100.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MAXoverCount(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim afMACD() As Single
        Dim lBegin As Integer = 0
        Dim lEnd As Integer = afData.Length
		' The result array is named afMACD, but it holds whatever indMACrossOverCount writes, not
		' a MACD series.
		If moIndicators.indMACrossOverCount(lBegin, lEnd, afData, nPeriods, nLookBack, afMACD) Then
            If Not CIndicatorLib.CleanData(afMACD) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' The fallback is sized by afData, which is the same length used as lEnd for the call.
            ReDim afMACD(afData.Length - 1)
        End If
        Return afMACD
    End Function

	''' <summary>
	''' Histogram comes from a single library call that takes all three periods. The trigger
	''' function above chains two calls instead.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MACD_HIST", "GartaRa.CMACDHistogram", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageConvergenceDivergenceHistogram(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
		' Uses closing prices, matching the "C" series letter in the attribute.
		Return MovingAverageConvergenceDivergenceHistogram(SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("MACD_HIST", "GartaRa.CMACDHistogram", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageConvergenceDivergenceHistogram(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
		Dim afHist() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afData.Length
		Dim bOK As Boolean = moIndicators.indMACDHistogram(lBegin, lEnd, afData, nPeriods1, nPeriods2, nPeriods3, afHist)
		If bOK Then
			If Not CIndicatorLib.CleanData(afHist) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afHist(afData.Length - 1)
		End If
		Return afHist
	End Function

	''' <summary>
	''' Needs no parameters; the parameterless form reads high, low and volume, matching the "H,L,V"
	''' letters in the attribute.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MAFI", "GartaRa.CMarketFacilitationIndex", "Indicator", "", "", "H,L,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MarketFacilitationIndex() As Single()
		Return MarketFacilitationIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrVolume)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("MAFI", "GartaRa.CMarketFacilitationIndex", "Indicator", "", "", "H,L,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MarketFacilitationIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single) As Single()
        Dim afMAFI() As Single
        Dim lBegin As Integer = 0
        ' lEnd comes from afHigh alone. afLow and afVolume are passed without a length check, so
        ' they should be aligned bar for bar with afHigh and be at least as long.
        Dim lEnd As Integer = afHigh.Length
		If moIndicators.indMarketFacilitationIndex(lBegin, lEnd, afHigh, afLow, afVolume, afMAFI) Then
            If Not CIndicatorLib.CleanData(afMAFI) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' The fallback is sized by afHigh, the same array that set the computed range.
            ReDim afMAFI(afHigh.Length - 1)
        End If
        Return afMAFI
    End Function

	''' <summary>
	''' Uses high and low only; nPeriods1 and nPeriods2 reach indMassIndex unchanged.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MASSI", "GartaRa.CMassIndex", "Indicator", "", "", "H,L", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MassIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Return MassIndex(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods1, nPeriods2)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("MASSI", "GartaRa.CMassIndex", "Indicator", "", "", "H,L", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MassIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim afMassIndex() As Single
		Dim lBegin As Integer = 0
		' Range taken from afHigh; afLow should have the same length.
		Dim lEnd As Integer = afHigh.Length
		Dim bOK As Boolean = moIndicators.indMassIndex(lBegin, lEnd, afHigh, afLow, nPeriods1, nPeriods2, afMassIndex)
		If bOK Then
			If Not CIndicatorLib.CleanData(afMassIndex) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afMassIndex(afHigh.Length - 1)
		End If
		Return afMassIndex
	End Function

	''' <summary>
	''' Needs no parameters; high and low are the only inputs.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MP", "GartaRa.CMedianPrice", "Indicator", "", "", "H,L", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MedianPrice() As Single()
		Return MedianPrice(SymbolData.ArrHigh, SymbolData.ArrLow)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("MP", "GartaRa.CMedianPrice", "Indicator", "", "", "H,L", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MedianPrice(ByVal afHigh() As Single, ByVal afLow() As Single) As Single()
        Dim afMedPrice() As Single
        Dim lBegin As Integer = 0
        ' lEnd comes from afHigh, so a shorter afLow is not caught here.
        Dim lEnd As Integer = afHigh.Length
		If moIndicators.indMedianPrice(lBegin, lEnd, afHigh, afLow, afMedPrice) Then
            If Not CIndicatorLib.CleanData(afMedPrice) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afMedPrice(afHigh.Length - 1)
        End If
        Return afMedPrice
    End Function

	''' <summary>
	''' Close-price form; nPeriods is the only setting.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MOM", "GartaRa.CMomentum", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function Momentum(ByVal nPeriods As Integer) As Single()
		Return Momentum(SymbolData.ArrClose, nPeriods)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("MOM", "GartaRa.CMomentum", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function Momentum(ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
		Dim afMom() As Single
		Dim lBegin As Integer = 0
		' The range and the fallback length both come from afClose.
		Dim lEnd As Integer = afClose.Length
		Dim bOK As Boolean = moIndicators.indMomentum(lBegin, lEnd, afClose, nPeriods, afMom)
		If bOK Then
			If Not CIndicatorLib.CleanData(afMom) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afMom(afClose.Length - 1)
		End If
		Return afMom
	End Function

	''' <summary>
	''' Reads four series from SymbolData in the order high, low, close, volume, which the array
	''' overload expects positionally.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("MFI", "GartaRa.CMoneyFlowIndex", "Indicator", "", "", "H,L,C,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MoneyFlowIndex(ByVal nPeriods As Integer) As Single()
		Return MoneyFlowIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("MFI", "GartaRa.CMoneyFlowIndex", "Indicator", "", "", "H,L,C,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MoneyFlowIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
		Dim afMoneyFlowIndex() As Single
		Dim lBegin As Integer = 0
		' Only afHigh sets the range. afLow, afClose and afVolume should match it in length,
		' because a mismatch would reach the library unchecked.
		Dim lEnd As Integer = afHigh.Length
		Dim bOK As Boolean = moIndicators.indMoneyFlowIndex(lBegin, lEnd, afHigh, afLow, afClose, afVolume, nPeriods, afMoneyFlowIndex)
		If bOK Then
			If Not CIndicatorLib.CleanData(afMoneyFlowIndex) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afMoneyFlowIndex(afHigh.Length - 1)
		End If
		Return afMoneyFlowIndex
	End Function

	''' <summary>
	''' Dispatches to a moving-average type chosen by a one-letter code. The attribute default is
	''' written with doubled quotes, so its text is "S" including the quote marks.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("MOV", "GartaRa.CSimpleMovAvg", "Indicator", """S""", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
	Public Function MovingAverage(ByVal nPeriods As Integer, ByVal sType As String) As Single()
		Return MovingAverage(SymbolData.ArrClose, nPeriods, sType)
	End Function

	<Editor.COTLanguageFunctions(), Editor.CProperty("MOV", "GartaRa.CSimpleMovAvg", "Indicator", """S""", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
	Public Function MovingAverage(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sType As String) As Single()
		' Matching is exact: only the single letters E, S, T, W and Z, in either case, are
		' accepted. Values such as "EMA", " s" or an empty string fall through to Case Else. For
		' example, ("z", 10) returns MovingAverageZeroLagExponential(afData, 10).
		Select Case sType
            Case "E", "e"
                ' Each branch returns the array overload's result directly, so failure flagging
                ' and zero-filled fallbacks come from that overload, not from this method.
                Return MovingAverageExponential(afData, nPeriods)
            Case "S", "s"
                Return MovingAverageSimple(afData, nPeriods)
            Case "T", "t"
                Return MovingAverageTriangular(afData, nPeriods)
            Case "W", "w"
                Return MovingAverageWeighted(afData, nPeriods)
            Case "Z", "z"
                Return MovingAverageZeroLagExponential(afData, nPeriods)
            ' An unknown code raises the failure flag and returns zeros of the input's length
            ' without calling any library routine.
            Case Else ' set failure
                _SetVBAFailure(True)
                Dim afRet(afData.Length - 1) As Single
                Return afRet
        End Select
    End Function

	''' <summary>
	''' The public parameter order is efficiency, fast, slow; the array overload keeps that order.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("AMA", "", "Indicator", "14, 14, 14", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageAdaptive(ByVal nEffPeriods As Integer, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer) As Single()
        Return MovingAverageAdaptive(SymbolData.ArrClose, nEffPeriods, nFastPeriods, nSlowPeriods)
    End Function

    ''' <summary>
    ''' Adaptive average computed by a single indMovingAverageAdaptive call over the whole input.
    ''' </summary>
    <Editor.COTLanguageFunctions(), Editor.Cproperty("AMA", "", "Indicator", "14, 14, 14", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
    Public Function MovingAverageAdaptive(ByVal afData() As Single, ByVal nEffPeriods As Integer, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer) As Single()
        Dim vAdaptive() As Single
        Dim lBegin As Integer = 0
        Dim lEnd As Integer = afData.Length
		' The library call receives the periods in the order fast, slow, efficiency, not in this
		' method's parameter order. Calling with (10, 2, 30) passes 2, 30, 10. Keep this mapping
		' if either signature changes.
		If moIndicators.indMovingAverageAdaptive(lBegin, lEnd, afData, nFastPeriods, nSlowPeriods, nEffPeriods, vAdaptive) Then
            If Not CIndicatorLib.CleanData(vAdaptive) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' The zero fallback is sized by afData; the periods do not affect its length.
            ReDim vAdaptive(afData.Length - 1)
        End If
        Return vAdaptive
    End Function

    ''' <summary>
    ''' Lower envelope band built from high and low. The attribute offers 9,1,1,0 for periods,
    ''' offset and the two percentages.
    ''' </summary>
    <Editor.COTLanguageFunctions(), Editor.Cproperty("ENV_LOWER", "", "Indicator", "9,1,1,0", "", "H,L", Editor.Cproperty.enuLongsShorts.Longs)> _
    Public Function MovingAverageEnvelopeLower(ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single) As Single()
        Return MovingAverageEnvelopeLower(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, nOffset, fPctAbove, fPctBelow)
    End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("ENV_LOWER", "", "Indicator", "9,1,1,0", "", "H,L", Editor.Cproperty.enuLongsShorts.Longs)> _
	Public Function MovingAverageEnvelopeLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single) As Single()
        ' indMovingAverageEnvelope fills both bands, so both arrays are declared even though only
        ' one is returned.
        Dim afEnvU() As Single, afEnvL() As Single
        Dim lBegin As Integer = 0
        Dim lEnd As Integer = afHigh.Length
		' nOffset and both percentages go through unchanged. fPctAbove still shapes the call even
		' though only the lower band is kept.
		If moIndicators.indMovingAverageEnvelope(lBegin, lEnd, afHigh, afLow, nPeriods, nOffset, fPctAbove, fPctBelow, afEnvU, afEnvL) Then
            ' Only the returned lower band is cleaned; afEnvU is dropped as produced.
            If Not CIndicatorLib.CleanData(afEnvL) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afEnvL(afHigh.Length - 1)
        End If
        ' Asking for both bands means two separate calls, and the envelope is computed once for
        ' each.
        Return afEnvL
    End Function

    ''' <summary>
    ''' Upper-band counterpart of MovingAverageEnvelopeLower; it has the same inputs and makes the
    ''' same library call.
    ''' </summary>
    <Editor.COTLanguageFunctions(), Editor.Cproperty("ENV_UPPER", "", "Indicator", "9,1,1,0", "", "H,L", Editor.Cproperty.enuLongsShorts.None)> _
    Public Function MovingAverageEnvelopeUpper(ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single) As Single()
        Return MovingAverageEnvelopeUpper(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, nOffset, fPctAbove, fPctBelow)
    End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("ENV_UPPER", "", "Indicator", "9,1,1,0", "", "H,L", Editor.Cproperty.enuLongsShorts.None)> _
	Public Function MovingAverageEnvelopeUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single) As Single()
        Dim afEnvU() As Single, afEnvL() As Single
        Dim lBegin As Integer = 0
        Dim lEnd As Integer = afHigh.Length
		' The same call as the lower-band version; here afEnvL is the one thrown away.
		If moIndicators.indMovingAverageEnvelope(lBegin, lEnd, afHigh, afLow, nPeriods, nOffset, fPctAbove, fPctBelow, afEnvU, afEnvL) Then
            ' Cleans only the upper band that is returned.
            If Not CIndicatorLib.CleanData(afEnvU) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim afEnvU(afHigh.Length - 1)
        End If
        Return afEnvU
    End Function

	''' <summary>
	''' Exponential average of closes; MovingAverage also reaches the array overload for the codes E
	''' and e.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("EMA", "GartaRa.CExpMovAvg", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageExponential(ByVal nPeriods As Integer) As Single()
		Return MovingAverageExponential(SymbolData.ArrClose, nPeriods)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("EMA", "GartaRa.CExpMovAvg", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageExponential(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		Dim afExpMovAvg() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afData.Length
		' Range spans all of afData, so every bar is handed to indExpMovAvg.
		Dim bOK As Boolean = moIndicators.indExpMovAvg(lBegin, lEnd, afData, nPeriods, afExpMovAvg)
		If bOK Then
			If Not CIndicatorLib.CleanData(afExpMovAvg) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afExpMovAvg(afData.Length - 1)
		End If
		Return afExpMovAvg
	End Function

	''' <summary>
	''' Simple average of closes; MovingAverage routes the codes S and s to the array overload.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("SMA", "GartaRa.CSimpleMovAvg", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageSimple(ByVal nPeriods As Integer) As Single()
		Return MovingAverageSimple(SymbolData.ArrClose, nPeriods)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("SMA", "GartaRa.CSimpleMovAvg", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageSimple(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		Dim afSimMovAvg() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afData.Length
		' indSimpleMovAvg receives the full range and nPeriods unchanged.
		Dim bOK As Boolean = moIndicators.indSimpleMovAvg(lBegin, lEnd, afData, nPeriods, afSimMovAvg)
		If bOK Then
			If Not CIndicatorLib.CleanData(afSimMovAvg) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afSimMovAvg(afData.Length - 1)
		End If
		Return afSimMovAvg
	End Function

	''' <summary>
	''' Triangular average of closes; this is the target of MovingAverage for T and t.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("TMA", "GartaRa.CTriangularMovingAverage", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageTriangular(ByVal nPeriods As Integer) As Single()
		Return MovingAverageTriangular(SymbolData.ArrClose, nPeriods)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("TMA", "GartaRa.CTriangularMovingAverage", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageTriangular(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		Dim afTriMovAvg() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afData.Length
		' Single library call over the whole input with nPeriods passed through.
		Dim bOK As Boolean = moIndicators.indTriangularMovingAverage(lBegin, lEnd, afData, nPeriods, afTriMovAvg)
		If bOK Then
			If Not CIndicatorLib.CleanData(afTriMovAvg) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afTriMovAvg(afData.Length - 1)
		End If
		Return afTriMovAvg
	End Function

	''' <summary>
	''' Weighted average of closes; MovingAverage routes W and w here.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("WMA", "GartaRa.CWeightedMovAvg", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageWeighted(ByVal nPeriods As Integer) As Single()
		Return MovingAverageWeighted(SymbolData.ArrClose, nPeriods)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("WMA", "GartaRa.CWeightedMovAvg", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageWeighted(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		Dim afWeigMovAvg() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afData.Length
		' indWeightedMovAvg fills afWeigMovAvg over the range 0 to afData.Length.
		Dim bOK As Boolean = moIndicators.indWeightedMovAvg(lBegin, lEnd, afData, nPeriods, afWeigMovAvg)
		If bOK Then
			If Not CIndicatorLib.CleanData(afWeigMovAvg) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afWeigMovAvg(afData.Length - 1)
		End If
		Return afWeigMovAvg
	End Function

	''' <summary>
	''' Zero-lag exponential average of closes; this is the target of MovingAverage for Z and z.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("ZMA", "GartaRa.CZeroLagExpMovAvg", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageZeroLagExponential(ByVal nPeriods As Integer) As Single()
		Return MovingAverageZeroLagExponential(SymbolData.ArrClose, nPeriods)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("ZMA", "GartaRa.CZeroLagExpMovAvg", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function MovingAverageZeroLagExponential(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		Dim afZLEMA() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afData.Length
		' The full range and nPeriods are passed directly to the library routine.
		Dim bOK As Boolean = moIndicators.indZeroLagExponentialMovingAverage(lBegin, lEnd, afData, nPeriods, afZLEMA)
		If bOK Then
			If Not CIndicatorLib.CleanData(afZLEMA) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afZLEMA(afData.Length - 1)
		End If
		Return afZLEMA
	End Function

	''' <summary>
	''' Uses close and volume with no period setting.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("NVI", "GartaRa.CNegVolIndex", "Indicator", "", "", "C,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function NegativeVolumeIndex() As Single()
		Return NegativeVolumeIndex(SymbolData.ArrClose, SymbolData.ArrVolume)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("NVI", "GartaRa.CNegVolIndex", "Indicator", "", "", "C,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function NegativeVolumeIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
		Dim afNegVolumeIndex() As Single
		Dim lBegin As Integer = 0
		' The range comes from afClose; afVolume should be aligned with it.
		Dim lEnd As Integer = afClose.Length
		Dim bOK As Boolean = moIndicators.indNegVolumeIndex(lBegin, lEnd, afClose, afVolume, afNegVolumeIndex)
		If bOK Then
			If Not CIndicatorLib.CleanData(afNegVolumeIndex) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afNegVolumeIndex(afClose.Length - 1)
		End If
		Return afNegVolumeIndex
	End Function

	''' <summary>
	''' On-balance volume from close and volume; no parameters.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("OBV", "GartaRa.COnBalanceVolume", "Indicator", "", "", "C,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function OnBalanceVolume() As Single()
		Return OnBalanceVolume(SymbolData.ArrClose, SymbolData.ArrVolume)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("OBV", "GartaRa.COnBalanceVolume", "Indicator", "", "", "C,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function OnBalanceVolume(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
		Dim afOBV() As Single
		Dim lBegin As Integer = 0
		' Sized by afClose; afVolume is passed unchecked and should match it in length.
		Dim lEnd As Integer = afClose.Length
		Dim bOK As Boolean = moIndicators.indOnBalanceVol(lBegin, lEnd, afClose, afVolume, afOBV)
		If bOK Then
			If Not CIndicatorLib.CleanData(afOBV) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afOBV(afClose.Length - 1)
		End If
		Return afOBV
	End Function
#End Region
#Region "P"
	''' <summary>
	''' Reads high, low and close. fSARStep and fSARMax are Singles and are passed to the library
	''' without validation.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("SAR", "GartaRa.CParabolicSAR", "Indicator", "", "", "H,L,C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function ParabolicSAR(ByVal fSARStep As Single, ByVal fSARMax As Single) As Single()
		Return ParabolicSAR(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, fSARStep, fSARMax)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("SAR", "GartaRa.CParabolicSAR", "Indicator", "", "", "H,L,C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function ParabolicSAR(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single) As Single()
		' indParabolicSAR fills this one output array, and this array is returned.
		Dim afSARLong() As Single
		Dim lBegin As Integer = 0
		' lEnd is taken from afHigh, so afLow and afClose should be at least that long.
		Dim lEnd As Integer = afHigh.Length
		Dim bOK As Boolean = moIndicators.indParabolicSAR(lBegin, lEnd, afHigh, afLow, afClose, fSARStep, fSARMax, afSARLong)
		If bOK Then
			If Not CIndicatorLib.CleanData(afSARLong) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afSARLong(afHigh.Length - 1)
		End If
		Return afSARLong
	End Function

	''' <summary>
	''' Works on volume alone, so the range is set by afVolume rather than by a price series.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("PCTVOL", "GartaRa.CPercVolOscillator", "Indicator", "", "", "V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function PercentageVolumeOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Return PercentageVolumeOscillator(SymbolData.ArrVolume, nPeriods1, nPeriods2)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("PCTVOL", "GartaRa.CPercVolOscillator", "Indicator", "", "", "V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function PercentageVolumeOscillator(ByVal afVolume() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim afPercVolOsc() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afVolume.Length
		' Both periods are forwarded in the order they are received.
		Dim bOK As Boolean = moIndicators.indPercentageVolumeOscillator(lBegin, lEnd, afVolume, nPeriods1, nPeriods2, afPercVolOsc)
		If bOK Then
			If Not CIndicatorLib.CleanData(afPercVolOsc) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afPercVolOsc(afVolume.Length - 1)
		End If
		Return afPercVolOsc
	End Function

	''' <summary>
	''' Positive-volume counterpart of NegativeVolumeIndex, with the same close and volume inputs.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("PVI", "GartaRa.CPosVolIndex", "Indicator", "", "", "C,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function PositiveVolumeIndex() As Single()
		Return PositiveVolumeIndex(SymbolData.ArrClose, SymbolData.ArrVolume)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("PVI", "GartaRa.CPosVolIndex", "Indicator", "", "", "C,V", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function PositiveVolumeIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
		Dim afPosVolumeIndex() As Single
		Dim lBegin As Integer = 0
		' The range and the fallback length both follow afClose.
		Dim lEnd As Integer = afClose.Length
		Dim bOK As Boolean = moIndicators.indPosVolumeIndex(lBegin, lEnd, afClose, afVolume, afPosVolumeIndex)
		If bOK Then
			If Not CIndicatorLib.CleanData(afPosVolumeIndex) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afPosVolumeIndex(afClose.Length - 1)
		End If
		Return afPosVolumeIndex
	End Function

	''' <summary>
	''' Price oscillator over closes, using two periods passed through unchanged.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("PRO", "GartaRa.CPriceOscillator", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function PriceOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Return PriceOscillator(SymbolData.ArrClose, nPeriods1, nPeriods2)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("PRO", "GartaRa.CPriceOscillator", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function PriceOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim afOsc() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afData.Length
		' A single call covers the whole series, so no intermediate array is kept.
		Dim bOK As Boolean = moIndicators.indPriceOscillator(lBegin, lEnd, afData, nPeriods1, nPeriods2, afOsc)
		If bOK Then
			If Not CIndicatorLib.CleanData(afOsc) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afOsc(afData.Length - 1)
		End If
		Return afOsc
	End Function

	''' <summary>
	''' Rate of change over closes, using one period setting.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("ROC", "GartaRa.CPriceRateChange", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function PriceRateOfChange(ByVal nPeriods As Integer) As Single()
		Return PriceRateOfChange(SymbolData.ArrClose, nPeriods)
	End Function

	<Editor.COTLanguageFunctions(), Editor.Cproperty("ROC", "GartaRa.CPriceRateChange", "Indicator", "", "", "C", Editor.Cproperty.enuLongsShorts.Shorts)> _
	Public Function PriceRateOfChange(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		Dim afROC() As Single
		Dim lBegin As Integer = 0
		Dim lEnd As Integer = afData.Length
		' The range is 0 to afData.Length, and nPeriods is passed unchanged.
		Dim bOK As Boolean = moIndicators.indPriceRateOfChange(lBegin, lEnd, afData, nPeriods, afROC)
		If bOK Then
			If Not CIndicatorLib.CleanData(afROC) Then _SetVBAFailure(True)
		Else
			_SetVBAFailure(True)
			ReDim afROC(afData.Length - 1)
		End If
		Return afROC
	End Function
#End Region
#Region "R"

	''' <summary>
	''' High-side random-walk value. The parameterless form forwards high, low and close with the
	''' lookback bounds nLBMin and nLBMax to the array overload of RandomWalkHigh.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.Cproperty("RWI_HIGH", "GartaRa.CRandomWalk", "Indicator", "", "", "H,L,C", Editor.Cproperty.enuLongsShorts.None)> _
	Public Function RandomWalkHigh(ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
		Return RandomWalkHigh(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nLBMin, nLBMax)
	End Function

#End Region
#End Region
End Module
