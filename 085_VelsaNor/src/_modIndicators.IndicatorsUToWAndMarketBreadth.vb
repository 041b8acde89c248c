' Exposes indicator and market-breadth functions to the script language as thin wrappers over the
' shared moIndicators library and the seasonality and COT objects. Most indicators come in pairs.
' One overload reads the current symbol's series from SymbolData and forwards to an overload that
' takes explicit arrays and calls the library. The array wrappers check the library's Boolean or
' Nothing result and run CIndicatorLib.CleanData on the output. On library failure they call
' _SetVBAFailure(True) and return a zero-filled array sized to the input, so a failed calculation
' still yields one value per bar. Market-breadth functions pick their series with an integer code
' passed to indMarketBreadth and pad short results to SymbolData.NumRec.
Imports System.Math
Imports GartaRa
Imports PelviLix

Partial Public Module _modIndicators


   ''' <summary>
   ''' Only the explicit-array form is shown for this indicator. The bar count handed to the library
   ''' is afHigh.Length starting at index 0, so afLow and afClose are read with that same count.
   ''' </summary>
   <Editor.COTLanguageFunctions,
    Editor.CProperty("ULT", "NSIndi.CUltimateOscillator", "Indicator", "", "", "H,L,C")>
   Public Function UltimateOscillator(ByVal afHigh() As Single, _
                                      ByVal afLow() As Single, _
                                      ByVal afClose() As Single, _
                                      ByVal nPeriods1 As Integer, _
                                      ByVal nPeriods2 As Integer, _
                                      ByVal nPeriods3 As Integer) As Single()

      ' Left unallocated here; on success it holds the array produced by indUltimateOscillator,
      ' and on failure it is allocated below.
      Dim afReturn() As Single
      If (moIndicators.indUltimateOscillator(0, afHigh.Length, afHigh, afLow, afClose, nPeriods1, nPeriods2, nPeriods3, afReturn)) Then
         ' A successful calculation is still flagged as a failure when CleanData returns False,
         ' but the array is returned as it stands rather than being replaced.
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         ' Library failure: flag it, then replace the output with zeros of the input length. For
         ' example, 250 bars gives ReDim afReturn(249), which is 250 zeros, so a chart or
         ' expression still gets a value per bar. An empty input gives ReDim afReturn(-1), an
         ' empty array.
         Call _SetVBAFailure(True)
         ReDim afReturn(afHigh.Length - 1)
      End If

      Return afReturn
   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VHF", "NSIndi.CVerticalHorizontalFilter", "Indicator", "", "", "C")>
    Public Function VerticalHorizontalFilter(nPeriods As Integer) As Single()

        ' Forwards the current symbol's close series. Each parameterless overload in this module
        ' follows the same pattern: read SymbolData arrays and delegate to the array overload.
        Return VerticalHorizontalFilter(SymbolData.ArrClose, nPeriods)

    End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("VHF", "NSIndi.CVerticalHorizontalFilter", "Indicator", "", "", "C")>
   Public Function VerticalHorizontalFilter(ByVal afData() As Single, _
                                            ByVal nPeriods As Integer) As Single()

      Dim afReturn() As Single
      ' Single-series indicator: the count, the data and the period go straight to the library,
      ' with the same failure and CleanData handling as above.
      If (moIndicators.indVerticalHorizontalFilter(0, afData.Length, afData, nPeriods, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afData.Length - 1)
      End If

      Return afReturn
   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VTY_BREAK", "NSIndi.CVolatilityBreakout", "Indicator", "", "", "O,H,L,C")>
   Public Function VolatilityBreakout(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

      ' The only indicator here that reads all four open, high, low and close series from
      ' SymbolData.
      Return VolatilityBreakout(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)

   End Function


   <Editor.COTLanguageFunctions,
    Editor.CProperty("VTY_BREAK", "NSIndi.CVolatilityBreakout", "Indicator", "", "", "O,H,L,C")>
   Public Function VolatilityBreakout(ByVal afOpen() As Single, _
                                      ByVal afHigh() As Single, _
                                      ByVal afLow() As Single, _
                                      ByVal afClose() As Single, _
                                      ByVal nPeriods1 As Integer, _
                                      ByVal nPeriods2 As Integer) As Single()

      Dim afReturn() As Single
      ' The count comes from afOpen.Length, so the open series decides how many bars of high, low
      ' and close are read.
      If (moIndicators.indVolatilityBreakout(0, afOpen.Length, afOpen, afHigh, afLow, afClose, nPeriods1, nPeriods2, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afOpen.Length - 1)
      End If

      Return afReturn
   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VTYB_LOWER", "NSIndi.CVolatilityBreakoutBands", "Indicator", "", "", "H,L,C", 1)>
   Public Function VolatilityBreakoutLower(ByVal nPeriods As Integer, ByVal fPercent As Single) As Single()

      ' The argument named fPercent here is passed positionally into the fRange parameter of the
      ' array overload.
      Return VolatilityBreakoutLower(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fPercent)

   End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("VTYB_LOWER", "NSIndi.CVolatilityBreakoutBands", "Indicator", "", "", "H,L,C", 1)>
    Public Function VolatilityBreakoutLower(ByVal afHigh() As Single, _
                                              ByVal afLow() As Single, _
                                              ByVal afClose() As Single, _
                                              ByVal nPeriods As Integer, _
                                              ByVal fRange As Single) As Single()

      ' One range calculation fills both band arrays; this overload keeps only afLower and
      ' discards afUpper.
      Dim afUpper() As Single, afLower() As Single
      ' Nothing is passed for the last argument, and only the two band outputs are used
      ' afterwards.
      If (moIndicators.indVolatilityBreakoutRange(0, afHigh.Length, afHigh, afLow, afClose, nPeriods, fRange, afUpper, afLower, Nothing)) Then
         If Not CIndicatorLib.CleanData(afLower) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ' On failure only the lower band is replaced with zeros, since it is the only array
         ' returned.
         ReDim afLower(afHigh.Length - 1)
      End If

      Return afLower
   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VTYB_UPPER", "NSIndi.CVolatilityBreakoutBands", "Indicator", "", "", "H,L,C", 0)>
    Public Function VolatilityBreakoutUpper(ByVal nPeriods As Integer, ByVal fRange As Single) As Single()

        ' Forwards high, low and close from SymbolData with the range value unchanged.
        Return VolatilityBreakoutUpper(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fRange)

    End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("VTYB_UPPER", "NSIndi.CVolatilityBreakoutBands", "Indicator", "", "", "H,L,C", 0)>
    Public Function VolatilityBreakoutUpper(ByVal afHigh() As Single, _
                                              ByVal afLow() As Single, _
                                              ByVal afClose() As Single, _
                                              ByVal nPeriods As Integer, _
                                              ByVal fRange As Single) As Single()

      Dim afUpper() As Single, afLower() As Single
      ' Same call as the lower-band overload. Each band computes both arrays and returns one, so
      ' asking for both bands runs the range calculation twice.
      If (moIndicators.indVolatilityBreakoutRange(0, afHigh.Length, afHigh, afLow, afClose, nPeriods, fRange, afUpper, afLower, Nothing)) Then
         If Not CIndicatorLib.CleanData(afUpper) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ' On failure only afUpper is zero-filled to the input length; afLower is never returned
         ' from this overload.
         ReDim afUpper(afHigh.Length - 1)
      End If

      Return afUpper
   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VTY_PRICE", "NSIndi.CVolatilityPriceRatio", "Indicator", "", "", "H,L,C")>
   Public Function VolatilityPriceRatio(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

      ' Both period arguments are passed through in order to the array overload.
      Return VolatilityPriceRatio(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VTY_PRICE", "NSIndi.CVolatilityPriceRatio", "Indicator", "", "", "H,L,C")>
   Public Function VolatilityPriceRatio(ByVal afHigh() As Single, _
                                                ByVal afLow() As Single, _
                                                ByVal afClose() As Single, _
                                                ByVal nPeriods1 As Integer, _
                                                ByVal nPeriods2 As Integer) As Single()

      Dim afReturn() As Single
      ' Two periods go to the library in the order received; the count is taken from afHigh.
      If (moIndicators.indVolatilityPriceRatio(0, afHigh.Length, afHigh, afLow, afClose, nPeriods1, nPeriods2, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afHigh.Length - 1)
      End If

      Return afReturn
   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VTY_RATIO", "NSIndi.CVolatilityRatio", "Indicator", "", "", "H,L,C")>
   Public Function VolatilityRatio(ByVal nPeriods As Integer) As Single()

      ' Forwards high, low and close with a single period.
      Return VolatilityRatio(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VTY_RATIO", "NSIndi.CVolatilityRatio", "Indicator", "", "", "H,L,C")>
   Public Function VolatilityRatio(ByVal afHigh() As Single, _
                                           ByVal afLow() As Single, _
                                           ByVal afClose() As Single, _
                                           ByVal nPeriods As Integer) As Single()

      Dim afReturn() As Single
      ' Same wrapper shape as above: a Boolean result from the library, a CleanData check, and a
      ' zero-array fallback.
      If (moIndicators.indVolatilityRatio(0, afHigh.Length, afHigh, afLow, afClose, nPeriods, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afHigh.Length - 1)
      End If

      Return afReturn
   End Function
   
   <Editor.COTLanguageFunctions,
    Editor.CProperty("VACC", "NSIndi.CVolAccumulation", "Indicator", "", "", "O,H,L,C,V")>
   Public Function VolumeAccumulation(ByVal nPeriods As Integer) As Single()

      ' The widest input of the module: open, high, low, close and volume from SymbolData.
      Return VolumeAccumulation(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VACC", "NSIndi.CVolAccumulation", "Indicator", "", "", "O,H,L,C,V")>
   Public Function VolumeAccumulation(ByVal afOpen() As Single, _
                                      ByVal afHigh() As Single, _
                                      ByVal afLow() As Single, _
                                      ByVal afClose() As Single, _
                                      ByVal afVolume() As Single, _
                                      ByVal nPeriods As Integer) As Single()
      Dim afReturn() As Single
      ' The literal 0 between nPeriods and afReturn is passed as is. The bar count comes from
      ' afOpen.Length, which governs how much of the four other series is read.
      If (moIndicators.indVolAccumulation(0, afOpen.Length, afOpen, afHigh, afLow, afClose, afVolume, nPeriods, 0, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afOpen.Length - 1)
      End If

      Return afReturn
   End Function
   
   <Editor.COTLanguageFunctions,
    Editor.CProperty("VOSC", "NSIndi.CVolOsc", "Indicator", "", "", "V")>
   Public Function VolumeOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

      ' Works on the volume series alone.
      Return VolumeOscillator(SymbolData.ArrVolume, nPeriods1, nPeriods2)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VOSC", "NSIndi.CVolOsc", "Indicator", "", "", "V")>
   Public Function VolumeOscillator(ByVal afData() As Single, _
                                                ByVal nPeriods1 As Integer, _
                                                ByVal nPeriods2 As Integer) As Single()

      Dim afReturn() As Single
      ' Two periods go to the library in the order received, over the single volume series.
      If (moIndicators.indVolOsc(0, afData.Length, afData, nPeriods1, nPeriods2, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afData.Length - 1)
      End If

      Return afReturn
   End Function
   
   <Editor.COTLanguageFunctions,
    Editor.CProperty("VPTR", "NSIndi.CVolPriceTrend", "Indicator", "", "", "C,V")>
   Public Function VolumePriceTrend(ByVal nPeriods As Integer) As Single()

      ' Pairs the close and volume series.
      Return VolumePriceTrend(SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("VPTR", "NSIndi.CVolPriceTrend", "Indicator", "", "", "C,V")>
   Public Function VolumePriceTrend(ByVal afClose() As Single, _
                                    ByVal afVolume() As Single, _
                                    ByVal nPeriods As Integer) As Single()

      Dim afReturn() As Single
      ' The count comes from afClose.Length, which decides how much of afVolume is read.
      If (moIndicators.indVolumePriceTrend(0, afClose.Length, afClose, afVolume, nPeriods, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afClose.Length - 1)
      End If

      Return afReturn
   End Function
   
   <Editor.COTLanguageFunctions,
    Editor.CProperty("WCLOSE", "NSIndi.CWeightedClose", "Indicator", "", "", "H,L,C")>
   Public Function WeightedClose() As Single()

      ' Takes no period; the result depends only on each bar's high, low and close.
      Return WeightedClose(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("WCLOSE", "NSIndi.CWeightedClose", "Indicator", "", "", "H,L,C")>
   Public Function WeightedClose(ByVal afHigh() As Single, _
                                 ByVal afLow() As Single, _
                                 ByVal afClose() As Single) As Single()

      Dim afReturn() As Single
      ' No period argument, so failure of the library call depends only on the three input arrays.
      If (moIndicators.indWeightedClose(0, afHigh.Length, afHigh, afLow, afClose, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afHigh.Length - 1)
      End If

      Return afReturn
   End Function
   
   <Editor.COTLanguageFunctions,
    Editor.CProperty("ATR", "NSIndi.CWildersVolatility", "Indicator", "", "", "H,L,C")>
   Public Function WildersVolatility(ByVal nPeriods As Integer) As Single()

      ' Registered under the short name ATR while calling indWildersVolatility.
      Return WildersVolatility(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("ATR", "NSIndi.CWildersVolatility", "Indicator", "", "", "H,L,C")>
   Public Function WildersVolatility(ByVal afHigh() As Single, _
                                                ByVal afLow() As Single, _
                                                ByVal afClose() As Single, _
                                                ByVal nPeriods As Integer) As Single()

      Dim afReturn() As Single
      ' Same wrapper shape: a Boolean result, a CleanData check, and a zero-filled array of
      ' afHigh.Length on failure.
      If (moIndicators.indWildersVolatility(0, afHigh.Length, afHigh, afLow, afClose, nPeriods, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afHigh.Length - 1)
      End If

      Return afReturn
   End Function
   
   <Editor.COTLanguageFunctions,
    Editor.CProperty("WILR", "NSIndi.CWILLR", "Indicator", "", "", "H,L,C")>
   Public Function WilliamsPercentR(ByVal nPeriods As Integer) As Single()

      Return WilliamsPercentR(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("WILR", "NSIndi.CWILLR", "Indicator", "", "", "H,L,C")>
   Public Function WilliamsPercentR(ByVal afHigh() As Single, _
                                    ByVal afLow() As Single, _
                                    ByVal afClose() As Single, _
                                    ByVal nPeriods As Integer) As Single()

      Dim afReturn() As Single
      ' The count comes from afHigh.Length; the period is passed last before the output.
      If (moIndicators.indWillR(0, afHigh.Length, afHigh, afLow, afClose, nPeriods, afReturn)) Then
         If Not CIndicatorLib.CleanData(afReturn) Then
            Call _SetVBAFailure(True)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(afHigh.Length - 1)
      End If

      Return afReturn
   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("MAX", "", "Indicator", "250", "", "H")>
   Public Function Maximum(ByVal nDaysBack As Integer) As Single()

      Return Maximum(SymbolData.ArrClose, nDaysBack)

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("MAX", "", "Indicator", "250", "", "H")>
    Public Function Maximum(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()
        Dim returnData As Single()

        ' Unlike the Boolean-returning routines above, indMovingMaximum returns the result array
        ' directly and signals failure with Nothing. The check is therefore on the reference, and
        ' nDaysBack comes before the data in the argument list.
        returnData = moIndicators.indMovingMaximum(0, afData.Length, nDaysBack, afData)
        If returnData Is Nothing Then
            ' Zero fallback of the input length, so a 100-bar input yields 100 zeros alongside the
            ' failure flag.
            ReDim returnData(afData.Length - 1)
            Call _SetVBAFailure(True)
        Else
            ' CleanData is checked only when a real array came back, so it never runs on the
            ' fallback zeros.
            If Not CIndicatorLib.CleanData(returnData) Then
                Call _SetVBAFailure(True)
            End If
        End If
        Return returnData
    End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("MIN", "", "Indicator", "250", "", "L")>
    Public Function Minimum(ByVal nDaysBack As Integer) As Single()

        Return Minimum(SymbolData.ArrClose, nDaysBack)

    End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("MIN", "", "Indicator", "250", "", "L")>
    Public Function Minimum(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()
        Dim returnData As Single()

        ' Same direct-return convention as Maximum: Nothing means failure.
        returnData = moIndicators.indMovingMinimum(0, afData.Length, nDaysBack, afData)
        If returnData Is Nothing Then
            Call _SetVBAFailure(True)
            ' Here the failure is flagged before the reallocation, the reverse of Maximum; the two
            ' steps are independent, so the result is the same.
            ReDim returnData(afData.Length - 1)
        Else
            If Not CIndicatorLib.CleanData(returnData) Then
                Call _SetVBAFailure(True)
            End If
        End If
        Return returnData
    End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("AVG", "NSIndi.CSimpleMovAvg", "Indicator", "", "", "C", 3)>
    Public Function Average(ByVal nDaysBack As Integer) As Single()

        ' Forwards the close series and the look-back unchanged.
        Return Average(SymbolData.ArrClose, nDaysBack)

    End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("AVG", "NSIndi.CSimpleMovAvg", "Indicator", "", "", "C", 3)>
    Public Function Average(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()


        ' Delegates to MovingAverageSimple, so this wrapper adds no CleanData call or failure
        ' handling of its own.
        Return MovingAverageSimple(afData, nDaysBack)

    End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("SEAFUT", "NSIndi.CSeasonalityIndicator", "Indicator")>
    Public Function SeasonalityFutures() As Single()
        Dim afReturn() As Single
        ' abEntry and abExit are outputs of GetEntryFilterData that this function discards; only
        ' afReturn is returned.
        Dim abEntry() As Single
        Dim abExit As Boolean

        ' AndAlso short-circuits, so for a non-futures symbol GetEntryFilterData is never called.
        ' That case takes the flagged zero fallback.
        If (SymbolData.SymbolType = CallaRo.enuSymbolType.FUTURES) AndAlso _
           (moSeasonality.GetEntryFilterData(SymbolData, moIndicators, afReturn, abEntry, abExit)) Then
            ' The result of CleanData is ignored here, so a False from it does not flag failure,
            ' unlike the array-indicator wrappers.
            Call CIndicatorLib.CleanData(afReturn)
        Else
            Call _SetVBAFailure(True)
            ' No input array is passed, so the fallback length is taken from the symbol's high
            ' series.
            ReDim afReturn(SymbolData.ArrHigh.Length - 1)
        End If
        Return afReturn

    End Function
    
    <Editor.COTLanguageFunctions,
    Editor.CProperty("COT_INDEX", "NSIndi.CCOTIndex", "Indicator")>
   Public Function COTIndex(ByVal nPeriods As Integer) As Single()
      Dim afReturn() As Single
      Dim abEntry() As Single
      Dim abExit As Boolean

      ' Written into the shared moCOTIndex before the futures check. The period therefore stays
      ' set on that object for later calls, even when the symbol is not futures.
      moCOTIndex.ParameterValue(0) = nPeriods
      If (SymbolData.SymbolType = CallaRo.enuSymbolType.FUTURES) AndAlso _
           (moCOTIndex.GetEntryFilterData(SymbolData, moIndicators, afReturn, abEntry, abExit)) Then
         ' The result of CleanData is not checked, so only the gate and GetEntryFilterData decide
         ' whether failure is flagged.
         Call CIndicatorLib.CleanData(afReturn)
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(SymbolData.ArrHigh.Length - 1)
      End If
      Return afReturn

   End Function
   
   <Editor.COTLanguageFunctions,
    Editor.CProperty("COT_NET", "NSIndi.CCOTNetLongs", "Indicator")>
    Public Function COTNetLongs() As Single()
        Dim afReturn() As Single
        Dim abEntry() As Single
        Dim abExit As Boolean

        ' Takes no parameter and sets nothing on moNetLongs, so the object's current settings are
        ' used as they stand.
        If (SymbolData.SymbolType = CallaRo.enuSymbolType.FUTURES) AndAlso _
           (moNetLongs.GetEntryFilterData(SymbolData, moIndicators, afReturn, abEntry, abExit)) Then
            Call CIndicatorLib.CleanData(afReturn)
        Else
            Call _SetVBAFailure(True)
            ' The fallback is sized from ArrHigh, matching the other futures-only functions.
            ReDim afReturn(SymbolData.ArrHigh.Length - 1)
        End If
        Return afReturn

    End Function

    <Editor.COTLanguageFunctions,
   Editor.CProperty("MB_AD", "NSIndi.CMarketBreadthAD", "Market Breadth")>
   Public Function MB_AdvanceDeclineLine(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange) As Single()

      Dim afReturn() As Single
      Dim nStart As Integer
      ' nStart and nNumric are filled by the breadth call but unused here; only MB_TradersIndex
      ' consumes them.
      Dim nNumric As Integer
      ' Selector 5 picks the series this function exposes. The single-series breadth wrappers
      ' below differ only in this code: 0, 1, 2, 3, 4, 7 and 8. The data comes from the shared
      ' SymbolData rather than from an input array.
      If (moIndicators.indMarketBreadth(5, nExchange, SymbolData, afReturn, nStart, nNumric)) Then
         ' The result of CleanData is ignored, so a successful breadth call is never flagged as
         ' failed afterwards.
         Call CIndicatorLib.CleanData(afReturn)
         ' When the breadth series is shorter than the symbol, ReDim Preserve keeps the existing
         ' values and zero-fills the tail. For example, 80 values with NumRec 100 keeps indexes 0
         ' to 79 and zeros indexes 80 to 99. A result of NumRec or more bars is returned
         ' untouched.
         If (afReturn.Length < SymbolData.NumRec) Then
            ReDim Preserve afReturn(SymbolData.NumRec - 1)
         End If
      Else
         Call _SetVBAFailure(True)
         ' The failure fallback is sized from SymbolData.NumRec, since no input array exists to
         ' size from.
         ReDim afReturn(SymbolData.NumRec - 1)
      End If

      Return afReturn

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("MB_50MA", "NSIndi.CMarketBreadth50", "Market Breadth")>
   Public Function MB_Above50MA(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange) As Single()

      Dim afReturn() As Single
      Dim nStart As Integer
      Dim nNumric As Integer
      ' Selector 0, with the same padding and fallback handling as the other breadth wrappers.
      If (moIndicators.indMarketBreadth(0, nExchange, SymbolData, afReturn, nStart, nNumric)) Then
         Call CIndicatorLib.CleanData(afReturn)
         If (afReturn.Length < SymbolData.NumRec) Then
            ReDim Preserve afReturn(SymbolData.NumRec - 1)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(SymbolData.NumRec - 1)
      End If

      Return afReturn

   End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("MB_150MA", "NSIndi.CMarketBreadth150", "Market Breadth")>
    Public Function MB_Above150MA(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim afReturn() As Single
        Dim nStart As Integer
        Dim nNumric As Integer
        ' Selector 1; otherwise identical to the other breadth wrappers.
        If (moIndicators.indMarketBreadth(1, nExchange, SymbolData, afReturn, nStart, nNumric)) Then
            Call CIndicatorLib.CleanData(afReturn)
            If (afReturn.Length < SymbolData.NumRec) Then
                ReDim Preserve afReturn(SymbolData.NumRec - 1)
            End If
        Else
            Call _SetVBAFailure(True)
            ReDim afReturn(SymbolData.NumRec - 1)
        End If

        Return afReturn

    End Function

    <Editor.COTLanguageFunctions,
    Editor.CProperty("MB_200MA", "NSIndi.CMarketBreadth200", "Market Breadth")>
    Public Function MB_Above200MA(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim afReturn() As Single
        Dim nStart As Integer
        Dim nNumric As Integer
        ' Selector 2; otherwise identical to the other breadth wrappers.
        If (moIndicators.indMarketBreadth(2, nExchange, SymbolData, afReturn, nStart, nNumric)) Then
            Call CIndicatorLib.CleanData(afReturn)
            If (afReturn.Length < SymbolData.NumRec) Then
                ReDim Preserve afReturn(SymbolData.NumRec - 1)
            End If
        Else
            Call _SetVBAFailure(True)
            ReDim afReturn(SymbolData.NumRec - 1)
        End If

        Return afReturn

    End Function

    <Editor.COTLanguageFunctions,
   Editor.CProperty("MB_HL2WK", "NSIndi.CMarketBreadth2W", "Market Breadth")>
   Public Function MB_HighLowRatio2Week(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange) As Single()

      Dim afReturn() As Single
      Dim nStart As Integer
      Dim nNumric As Integer
      ' Selector 3; otherwise identical to the other breadth wrappers.
      If (moIndicators.indMarketBreadth(3, nExchange, SymbolData, afReturn, nStart, nNumric)) Then
         Call CIndicatorLib.CleanData(afReturn)
         If (afReturn.Length < SymbolData.NumRec) Then
            ReDim Preserve afReturn(SymbolData.NumRec - 1)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(SymbolData.NumRec - 1)
      End If

      Return afReturn

   End Function

   <Editor.COTLanguageFunctions,
   Editor.CProperty("MB_HL4WK", "NSIndi.CMarketBreadth4W", "Market Breadth")>
   Public Function MB_HighLowRatio4Week(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange) As Single()

      Dim afReturn() As Single
      Dim nStart As Integer
      Dim nNumric As Integer
      ' Selector 4; otherwise identical to the other breadth wrappers.
      If (moIndicators.indMarketBreadth(4, nExchange, SymbolData, afReturn, nStart, nNumric)) Then
         Call CIndicatorLib.CleanData(afReturn)
         If (afReturn.Length < SymbolData.NumRec) Then
            ReDim Preserve afReturn(SymbolData.NumRec - 1)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(SymbolData.NumRec - 1)
      End If

      Return afReturn

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("MB_TRIN", "NSIndi.CMarketBreadthARMS", "Market Breadth")>
   Public Function MB_TradersIndex(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange, _
                                   ByVal nPeriods As Integer) As Single()

      Dim afReturn() As Single, afARMS() As Single
      Dim nStart As Integer
      Dim nNumric As Integer
      ' A two-step calculation. Selector 6 fills afARMS, and only if that succeeds does AndAlso
      ' run the simple moving average over it. If either step fails, the flagged zero fallback of
      ' NumRec bars is returned.
      If (moIndicators.indMarketBreadth(6, nExchange, SymbolData, afARMS, nStart, nNumric)) AndAlso _
         (moIndicators.indSimpleMovAvg(nStart, nNumric, afARMS, nPeriods, afReturn)) Then
         Call CIndicatorLib.CleanData(afReturn)
         ' The averaged result is padded to NumRec in the same way as the raw breadth series.
         If (afReturn.Length < SymbolData.NumRec) Then
            ReDim Preserve afReturn(SymbolData.NumRec - 1)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(SymbolData.NumRec - 1)
      End If

      Return afReturn

   End Function

   <Editor.COTLanguageFunctions,
    Editor.CProperty("MB_BPI", "NSIndi.CMarketBreadthBPI", "Market Breadth")>
   Public Function MB_BullishPercentIndex(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange) As Single()

      Dim afReturn() As Single
      Dim nStart As Integer
      Dim nNumric As Integer
      ' Selector 7; otherwise identical to the other breadth wrappers.
      If (moIndicators.indMarketBreadth(7, nExchange, SymbolData, afReturn, nStart, nNumric)) Then
         Call CIndicatorLib.CleanData(afReturn)
         If (afReturn.Length < SymbolData.NumRec) Then
            ReDim Preserve afReturn(SymbolData.NumRec - 1)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(SymbolData.NumRec - 1)
      End If

      Return afReturn

   End Function

   <Editor.COTLanguageFunctions,
   Editor.CProperty("MB_MCO", "NSIndi.CMarketBreadthMCO", "Market Breadth")>
   Public Function MB_McClellanOscillator(ByVal nExchange As CallaRo.CIndicatorLibBase.enuMarketBreadthExchange) As Single()

      Dim afReturn() As Single
      Dim nStart As Integer
      Dim nNumric As Integer
      ' Selector 8, the last breadth code used here.
      If (moIndicators.indMarketBreadth(8, nExchange, SymbolData, afReturn, nStart, nNumric)) Then
         Call CIndicatorLib.CleanData(afReturn)
         ' Zero-pads a short result to the symbol's record count so the output lines up bar for
         ' bar with the chart.
         If (afReturn.Length < SymbolData.NumRec) Then
            ReDim Preserve afReturn(SymbolData.NumRec - 1)
         End If
      Else
         Call _SetVBAFailure(True)
         ReDim afReturn(SymbolData.NumRec - 1)
      End If

      Return afReturn

   End Function

End Module
