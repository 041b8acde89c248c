' Exposes plugin indicators as formula-language functions. Each public function carries attributes
' with a short code, a namespace-qualified class name and a long, short or other tag. It forwards
' to the shared PluginData routine, or to one of five private helpers, passing the registered
' indicator name, a Boolean and its parameters. The helpers handle indicators that also need a
' text parameter (a reference symbol or TradeScope name). Each helper looks the name up in
' mcolIndicators, builds the indicator, copies in numbers and then the string, and computes
' against SymbolData. On any miss they call _SetVBAFailure(True) and return zeros, one per record.
Imports System.Math
Imports NSIndi.CIndicatorLib
Imports GartaRa
Imports CallaRo
Imports CallaRo.CFileInfoColumn
Imports CallaRo.CSubActionCollection
Imports CallaRo.CRuleCollection
Imports CallaRo.CRule
Imports VelsaNor.CLanguageLib
Imports System.ComponentModel
Imports System.CLSCompliantAttribute

Partial Public Module _modIndicators

    '------------------------------------ PLUGINS --------------------------------------
    <Editor.COTLanguageFunctions(), Editor.CProperty("IC_LSA", "NSIchiCloud.CIchiCloud", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuLong)>
    Public Function LeadingSpanA(ByVal nConversionPeriods As Integer, ByVal nBasePeriods As Integer, ByVal nSpanBPeriods As Integer, ByVal nLeadShift As Integer) As Single()
        ' The four Ichi Cloud periods go in declaration order with True. LeadingSpanB sends the
        ' identical array with False, so the two functions differ only in that flag and in their
        ' enuLong versus enuShort attribute tag.
        Return PluginData("Ichi Cloud", True, {nConversionPeriods, nBasePeriods, nSpanBPeriods, nLeadShift})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("IC_LSB", "NSIchiCloud.CIchiCloud", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuShort)>
    Public Function LeadingSpanB(ByVal nConversionPeriods As Integer, ByVal nBasePeriods As Integer, ByVal nSpanBPeriods As Integer, ByVal nLeadShift As Integer) As Single()
        Return PluginData("Ichi Cloud", False, {nConversionPeriods, nBasePeriods, nSpanBPeriods, nLeadShift})
    End Function

    '---  Snap Analyzer Plugins

    '-- SA STRENGTH
    <Editor.COTLanguageFunctions(), Editor.CProperty("SSTR", "NSSnapAnalyzer.CStrength", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function SAStrength() As Single()
        ' Nothing stands in the parameter position, as in the other four Snap Analyzer wrappers,
        ' because none of them takes arguments from the formula.
        Return PluginData("SA Strength", True, Nothing)
    End Function

    '-- SA GROUP STRENGTH
    <Editor.COTLanguageFunctions(), Editor.CProperty("SGSTR", "NSSnapAnalyzer.CGroupStrength", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function SAGroupStrength() As Single()
        Return PluginData("SA Group Strength", True, Nothing)
    End Function

    '-- SA MARKET STRENGTH
    <Editor.COTLanguageFunctions(), Editor.CProperty("SMSTR", "NSSnapAnalyzer.CMarketStrength", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function SAMarketStrength() As Single()
        Return PluginData("SA Market Strength", True, Nothing)
    End Function

    '-- SA Tradability
    <Editor.COTLanguageFunctions(), Editor.CProperty("SAT", "NSSnapAnalyzer.CSATradability", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function SATradability() As Single()
        Return PluginData("SA Tradability", True, Nothing)
    End Function

    '-- Snap Potential
    <Editor.COTLanguageFunctions(), Editor.CProperty("SNAP", "NSSnapAnalyzer.CSnapPotential", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function SnapPotential() As Single()
        Return PluginData("Snap Potential", True, Nothing)
    End Function

    '- Focusedccitrader

    <Editor.COTLanguageFunctions(), Editor.CProperty("FCCI", "NSAdvancedCycleTraderTwo.CFocusedCCI", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function FCCI(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer) As Single()
        ' Minimum periods come first and maximum second; FRSI below uses the same two-value
        ' layout.
        Return PluginData("Focused CCI", True, {nMinPeriods, nMaxPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("FRSI", "NSAdvancedCycleTraderTwo.CFocusedRelStrengthIndex", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function FRSI(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer) As Single()
        Return PluginData("Focused RSI", True, {nMinPeriods, nMaxPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("OSF", "NSAdvancedCycleTraderTwo.COptiSmooth", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function OSF(ByVal nPeriods As Integer) As Single()
        ' A single period count is the whole parameter array.
        Return PluginData("OptiSmooth Filter", True, {nPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("SmoothD", "NSAdvancedCycleTraderTwo.CSmoothD", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function SmoothD(ByVal nShortPeriods As Integer, ByVal nMaxPeriods As Integer, ByVal nTriggerPeriods As Integer) As Single()
        ' The order is short periods, maximum periods, then trigger periods, matching the argument
        ' list.
        Return PluginData("SmoothD", True, {nShortPeriods, nMaxPeriods, nTriggerPeriods})
    End Function

    '---  Relative Strength Transforms Plugins
    <Editor.COTLanguageFunctions(), Editor.CProperty("RSS", "NSRS1.CRS1SmoothStrength", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function RSS(ByVal nPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nUnits As Integer, ByVal sRefSymbol As String) As Single()
        ' The reference symbol is a String and cannot travel in a numeric parameter array, so this
        ' function uses PluginDataRS1, which sets it as a string parameter.
        Return PluginDataRS1("RS1 Smooth Strength", nPeriods, nSmoothingPeriods, nUnits, sRefSymbol)
    End Function

    ''' <summary>
    ''' Builds the RS1 Smooth Strength plugin directly. Parameters 0 to 2 receive periods, smoothing
    ''' periods and units, and parameter 3 receives the reference symbol as a string. On success it
    ''' returns the primary series after CleanData; otherwise it reports failure and returns zeros.
    ''' </summary>
    Private Function PluginDataRS1(ByVal sIndicatorName As String, ByVal nPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nUnits As Integer, ByVal sRefSymbol As String) As Single()

        Dim snValues() As Single
        Dim snSplit() As Single
        ' The trailing 0 gives index 3 a numeric value inside the copy loop. The same index then
        ' gets sRefSymbol through ParameterValueString(3).
        Dim snParams() As Single = {nPeriods, nSmoothingPeriods, nUnits, 0}
        Dim bIsColumn As Boolean = True
        Dim lInd As CIndicatorBase

        ' mcolIndicators is keyed by the display name passed in. An unregistered name skips
        ' straight to the failure path at the end.
        If mcolIndicators.Contains(sIndicatorName) Then
            'Get a plugin indicator
            Dim sIndNamespaceClass As String = CStr(mcolIndicators.Item(sIndicatorName))
            ' The stored value is the namespace-qualified class name used to build the indicator.
            ' The loop that follows indexes snParams by lInd.NumParameters, so this array must
            ' hold at least that many entries.
            lInd = gdelCreatePlottable(sIndNamespaceClass)

            'Set the parameters with the ones from the formula
            For nPar As Integer = 0 To lInd.NumParameters - 1
                'Apply the parameter
                lInd.ParameterValue(nPar) = snParams(nPar)
            Next

            'Apply the ref symbol
            lInd.ParameterValueString(3) = sRefSymbol

            'Remember to override using the settings for each indicator
            If lInd.GetEntryFilterData(SymbolData, New CIndicatorLib(), snValues, snSplit, False) Then
                ' GetEntryFilterData fills both snValues and snSplit and returns whether it
                ' succeeded. Only snValues is used here; it is passed through CleanData before
                ' being returned.
                CleanData(snValues)
                Return snValues
            End If

        End If

        ' Control reaches this point when the name is not registered or GetEntryFilterData returns
        ' False. The caller is flagged through _SetVBAFailure(True) instead of receiving an
        ' exception.
        _SetVBAFailure(True)
        ' ReDim makes a fresh zero-filled array of NumRec entries. For example, 250 records give
        ' indices 0 to 249, all 0, so callers still get one value per record. With NumRec of 0 the
        ' upper bound is -1 and the array is empty.
        ReDim snValues(SymbolData.NumRec - 1)
        Return snValues

    End Function

    '---  Relative Momentum
    <Editor.COTLanguageFunctions(), Editor.CProperty("MF", "NSIndi.CIndMoneyFlow", "Indicator", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function MF(ByVal nPeriods As Integer) As Single()
        ' Money Flow is filed under the "Indicator" category with an NSIndi class, yet it goes
        ' through the same PluginData path as the plugins.
        Return PluginData("Money Flow", True, {nPeriods})
    End Function

    '--- 
    <Editor.COTLanguageFunctions(), Editor.CProperty("RelMom", "NSIndi.CIndRelativeMomentum", "Indicator", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function RelMom(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' The reference symbol is text, so this function uses the dedicated helper rather than
        ' PluginData.
        Return PluginDataRelMom("Relative Momentum", nPeriods, sRefSymbol)
    End Function

    ''' <summary>
    ''' Follows the same sequence as PluginDataRS1 with only two slots: index 0 takes the periods
    ''' and index 1 takes the reference symbol as a string.
    ''' </summary>
    Private Function PluginDataRelMom(ByVal sIndicatorName As String, ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()

        Dim snValues() As Single
        Dim snSplit() As Single
        ' The 0 gives index 1 a numeric value in the copy loop before ParameterValueString(1) sets
        ' its text.
        Dim snParams() As Single = {nPeriods, 0}
        Dim bIsColumn As Boolean = True
        Dim lInd As CIndicatorBase

        If mcolIndicators.Contains(sIndicatorName) Then
            'Get a plugin indicator
            Dim sIndNamespaceClass As String = CStr(mcolIndicators.Item(sIndicatorName))
            lInd = gdelCreatePlottable(sIndNamespaceClass)

            'Set the parameters with the ones from the formula
            For nPar As Integer = 0 To lInd.NumParameters - 1
                'Apply the parameter
                lInd.ParameterValue(nPar) = snParams(nPar)
            Next

            'Apply the ref symbol
            lInd.ParameterValueString(1) = sRefSymbol

            'Remember to override using the settings for each indicator
            If lInd.GetEntryFilterData(SymbolData, New CIndicatorLib(), snValues, snSplit, False) Then
                ' Only the primary series is returned; the split series from the same call is
                ' discarded.
                CleanData(snValues)
                Return snValues
            End If

        End If

        _SetVBAFailure(True)
        ' Gives the same zero-filled, NumRec-length fallback as the other helpers.
        ReDim snValues(SymbolData.NumRec - 1)
        Return snValues

    End Function

    '--- 
    <Editor.COTLanguageFunctions(), Editor.CProperty("TSB", "NSTradeScope.CTradeScopeBias", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function TSB(ByVal bSymbol As Boolean, ByVal sTradeScopeName As String) As Single()
        ' The Boolean and the TradeScope name are passed through unchanged; the helper converts
        ' the Boolean to a number.
        Return PluginTradeScopeBias("TradeScope Bias", bSymbol, sTradeScopeName)
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("TSP_Upper", "NSTradeScope.CTradeScopeProbability", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuLong)>
    Public Function TSP_Upper(ByVal bSymbol As Boolean, ByVal nSegment As Integer, ByVal sTradeScopeName As String) As Single()
        ' Upper and lower come from the same "TradeScope Probability" plugin. The final True makes
        ' the helper return snValues, and TSP_Lower passes False to get snSplit.
        Return PluginTradeScopeProbability("TradeScope Probability", bSymbol, nSegment, sTradeScopeName, True)
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("TSP_Lower", "NSTradeScope.CTradeScopeProbability", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuShort)>
    Public Function TSP_Lower(ByVal bSymbol As Boolean, ByVal nSegment As Integer, ByVal sTradeScopeName As String) As Single()
        Return PluginTradeScopeProbability("TradeScope Probability", bSymbol, nSegment, sTradeScopeName, False)
    End Function

    ''' <summary>
    ''' Runs the TradeScope Probability plugin once and returns one of the two series that
    ''' GetEntryFilterData produces. bUpper decides which one. Index 0 takes bSymbol, index 1 the
    ''' segment, and index 2 the TradeScope name as a string.
    ''' </summary>
    Private Function PluginTradeScopeProbability(ByVal sIndicatorName As String, ByVal bSymbol As Boolean, ByVal nSegment As Integer, ByVal sTradeScopeName As String, ByVal bUpper As Boolean) As Single()

        Dim snValues() As Single
        Dim snSplit() As Single
        ' CSng on a Boolean yields -1 for True and 0 for False, so the plugin sees bSymbol as -1
        ' or 0. The trailing 0 fills index 2 before its string is set.
        Dim snParams() As Single = {CSng(bSymbol), nSegment, 0}
        Dim bIsColumn As Boolean = True
        Dim lInd As CIndicatorBase

        If mcolIndicators.Contains(sIndicatorName) Then
            'Get a plugin indicator
            Dim sIndNamespaceClass As String = CStr(mcolIndicators.Item(sIndicatorName))
            lInd = gdelCreatePlottable(sIndNamespaceClass)

            'Set the parameters with the ones from the formula
            For nPar As Integer = 0 To lInd.NumParameters - 1
                'Apply the parameter
                lInd.ParameterValue(nPar) = snParams(nPar)
            Next

            'Apply the ref symbol
            lInd.ParameterValueString(2) = sTradeScopeName

            'Remember to override using the settings for each indicator
            If lInd.GetEntryFilterData(SymbolData, New CIndicatorLib(), snValues, snSplit, False) Then
                ' Both arrays are filled by the one call. bUpper only chooses which array is
                ' cleaned and returned; the other is dropped.
                If bUpper Then
                    CleanData(snValues)
                    Return snValues
                Else
                    CleanData(snSplit)
                    Return snSplit
                End If
            End If

        End If

        ' The fallback mirrors the requested side. Either branch returns NumRec zeros, so callers
        ' of TSP_Upper and TSP_Lower get the same shape on failure.
        _SetVBAFailure(True)
        If bUpper Then
            ReDim snValues(SymbolData.NumRec - 1)
            Return snValues
        Else
            ReDim snSplit(SymbolData.NumRec - 1)
            Return snSplit
        End If

    End Function

    ''' <summary>
    ''' Uses the same lookup, build, parameter and compute sequence with two slots: bSymbol as -1 or
    ''' 0 at index 0 and the TradeScope name as a string at index 1. It returns the primary series
    ''' only.
    ''' </summary>
    Private Function PluginTradeScopeBias(ByVal sIndicatorName As String, ByVal bSymbol As Boolean, ByVal sTradeScopeName As String) As Single()

        Dim snValues() As Single
        Dim snSplit() As Single
        ' The 0 gives index 1 a numeric value before the TradeScope name is applied to it as text.
        Dim snParams() As Single = {CSng(bSymbol), 0}
        Dim bIsColumn As Boolean = True
        Dim lInd As CIndicatorBase

        If mcolIndicators.Contains(sIndicatorName) Then
            'Get a plugin indicator
            Dim sIndNamespaceClass As String = CStr(mcolIndicators.Item(sIndicatorName))
            lInd = gdelCreatePlottable(sIndNamespaceClass)

            'Set the parameters with the ones from the formula
            For nPar As Integer = 0 To lInd.NumParameters - 1
                'Apply the parameter
                lInd.ParameterValue(nPar) = snParams(nPar)
            Next

            'Apply the ref symbol
            lInd.ParameterValueString(1) = sTradeScopeName

            'Remember to override using the settings for each indicator
            If lInd.GetEntryFilterData(SymbolData, New CIndicatorLib(), snValues, snSplit, False) Then
                ' Only snValues is cleaned and returned; snSplit is ignored for the bias.
                CleanData(snValues)
                Return snValues
            End If

        End If

        _SetVBAFailure(True)
        ReDim snValues(SymbolData.NumRec - 1)
        Return snValues

    End Function

    ' --- ZenreFen
    <Editor.COTLanguageFunctions(), Editor.CProperty("Fib", "BraleTec.CIndFibLevel", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function Fib(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal fLevel As Single) As Single()
        ' Sensitivity and level are Singles and the ATR periods an Integer, all carried in one
        ' numeric array in argument order.
        Return PluginData("Fibonacci Level", True, {fSensitivity, nATRPeriods, fLevel})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("HRI", "BraleTec.CIndHarmonicRetracement", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function HRI(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal bUseMinorLevels As Boolean) As Single()
        ' CSng turns bUseMinorLevels into -1 or 0. A trailing 0 makes the array four entries long
        ' although the function takes three arguments.
        Return PluginData("Harmonic Retracement", True, {fSensitivity, nATRPeriods, CSng(bUseMinorLevels), 0})
    End Function

    ' --- Ultimate Indicators Suite

    '--- MVX-15
    <Editor.COTLanguageFunctions(), Editor.CProperty("MVX15", "NSMVX15.CMVX15Indicator", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function MVX15(ByVal fSensitivity As Single) As Single()
        ' Sensitivity is the only value passed.
        Return PluginData("MVX-15 Indicator", True, {fSensitivity})
    End Function

    'Double Stochastic
    <Editor.COTLanguageFunctions(), Editor.CProperty("DStoch", "NSUltimateIndicatorSuite.CIndicatorDoubleStochastic", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuLong)>
    Public Function DStoch(ByVal nRangePeriods As Integer, ByVal nEMAPeriods As Integer) As Single()
        ' DSTrigger below sends the same two periods to the same plugin with False. The flag and
        ' the enuLong/enuShort tag are all that separate the two.
        Return PluginData("Double Stochastic", True, {nRangePeriods, nEMAPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("DSTrigger", "NSUltimateIndicatorSuite.CIndicatorDoubleStochastic", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuShort)>
    Public Function DSTrigger(ByVal nRangePeriods As Integer, ByVal nEMAPeriods As Integer) As Single()
        ' This is the False side of "Double Stochastic", paired with DStoch's True.
        Return PluginData("Double Stochastic", False, {nRangePeriods, nEMAPeriods})
    End Function

    'Hull Moving Average
    <Editor.COTLanguageFunctions(), Editor.CProperty("HullMA", "NSUltimateIndicatorSuite.CIndicatorHullMA", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function HullMA(ByVal nPeriods As Integer) As Single()
        ' A single period count is passed.
        Return PluginData("Hull Moving Average", True, {nPeriods})
    End Function

    'Manfield Relative Strength
    <Editor.COTLanguageFunctions(), Editor.CProperty("MRPS", "NSUltimateIndicatorSuite.CIndicatorMansfieldRelPerf", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function MRS(ByVal nPeriod As Integer, ByVal sRefSymbol As String) As Single()
        ' The reference symbol is text, so this function goes through PluginMRS, which also runs
        ' the extra loading step the other helpers skip.
        Return PluginMRS("Mansfield Relative Strength", nPeriod, sRefSymbol)
    End Function

    ''' <summary>
    ''' Follows the same sequence as PluginDataRelMom: periods at index 0 and the reference symbol
    ''' as a string at index 1. The difference is that the configured indicator is passed through
    ''' gdelLoadPlottableStrategyBlock before it computes.
    ''' </summary>
    Private Function PluginMRS(ByVal sIndicatorName As String, ByVal nPeriod As Integer, ByVal sRefSymbol As String) As Single()

        Dim snValues() As Single
        Dim snSplit() As Single
        ' The 0 gives index 1 a numeric value in the copy loop before sRefSymbol is written to it
        ' as a string.
        Dim snParams() As Single = {nPeriod, 0}
        Dim lInd As CIndicatorBase

        If mcolIndicators.Contains(sIndicatorName) Then
            'Get a plugin indicator
            Dim sIndNamespaceClass As String = CStr(mcolIndicators.Item(sIndicatorName))
            lInd = gdelCreatePlottable(sIndNamespaceClass)

            'Set the parameters with the ones from the formula
            For nPar As Integer = 0 To lInd.NumParameters - 1
                'Apply the parameter
                lInd.ParameterValue(nPar) = snParams(nPar)
            Next

            'Apply the ref symbol
            lInd.ParameterValueString(1) = sRefSymbol

            ' The object returned here replaces lInd, and that object's GetEntryFilterData
            ' produces the result. The numeric and string parameters were set earlier, on the
            ' instance passed in.
            lInd = gdelLoadPlottableStrategyBlock(lInd)


            'Remember to override using the settings for each indicator
            If lInd.GetEntryFilterData(SymbolData, New CIndicatorLib(), snValues, snSplit, False) Then
                CleanData(snValues)
                Return snValues
            End If

        End If

        ' The failure path is the same as the other helpers: flag through _SetVBAFailure(True) and
        ' return NumRec zeros.
        _SetVBAFailure(True)
        ReDim snValues(SymbolData.NumRec - 1)
        Return snValues

    End Function

    '--- ConnorsRSI
    <Editor.COTLanguageFunctions(), Editor.CProperty("CSTO", "NSConnorsRSI.CConnorsStoch", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function CSTO(ByVal nKPeriods As Integer, ByVal nKLongPeriods As Integer, ByVal nStreakPeriods As Integer, ByVal nPercentilePeriods As Integer) As Single()
        ' The four periods are passed in argument order: K, long K, streak, percentile.
        Return PluginData("Connors Stochastics", True, {nKPeriods, nKLongPeriods, nStreakPeriods, nPercentilePeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("CRSI", "NSConnorsRSI.CConnorsRSI", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function CRSI(ByVal nPeriods As Integer, ByVal nStreakPeriods As Integer, ByVal nPercentilePeriods As Integer) As Single()
        ' Three values in order: periods, streak periods, percentile periods.
        Return PluginData("Connors RSI", True, {nPeriods, nStreakPeriods, nPercentilePeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("CWillR", "NSConnorsRSI.CConnorsWilliamsR", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function CWillR(ByVal nPeriods As Integer, ByVal nStreakPeriods As Integer, ByVal nPercentilePeriods As Integer) As Single()
        ' Uses the same three-value layout as CRSI, with a different registered name.
        Return PluginData("Connors Williams % R", True, {nPeriods, nStreakPeriods, nPercentilePeriods})
    End Function

    ' Squeeze Trader

    <Editor.COTLanguageFunctions(), Editor.CProperty("BBB", "NSSqueezeTrader.CBBBandwidth", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function BollingerBandwidth(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        ' Deviations is a Single, so fractional multipliers pass through unchanged in the second
        ' slot.
        Return PluginData("BB Bandwidth", True, {nPeriods, fDeviations})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("HATrend", "NSSqueezeTrader.CHATrend", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function HATrend(ByVal nPeriods As Integer) As Single()
        Return PluginData("HA Trend", True, {nPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("KBSqueeze", "NSSqueezeTrader.CKBSqueeze", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function KBSqueeze(ByVal nMomentumPeriods As Integer, ByVal nMomentumSMA As Integer) As Single()
        ' Only the last two entries come from the caller. Slots 0 to 4 are always 20, 2, 20, 10
        ' and 2, so formulas cannot change those settings.
        Return PluginData("KB Squeeze", True, {20, 2, 20, 10, 2, nMomentumPeriods, nMomentumSMA})
    End Function

    'iZones
    <Editor.COTLanguageFunctions(), Editor.CProperty("iZD_Bottom", "NSiZones.CIndDemand", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuLong)>
    Public Function iZD_Bottom(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nPivotTolerance As Integer, ByVal nProjection As Integer, ByVal nExcursionTolerance As Integer) As Single()
        ' iZD_Top sends the same five values to "iZones Demand" with False. Here True is paired
        ' with the enuLong tag and the name Bottom.
        Return PluginData("iZones Demand", True, {fSensitivity, nATRPeriods, nPivotTolerance, nProjection, nExcursionTolerance})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("iZD_Top", "NSiZones.CIndDemand", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuShort)>
    Public Function iZD_Top(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nPivotTolerance As Integer, ByVal nProjection As Integer, ByVal nExcursionTolerance As Integer) As Single()
        ' This is the False side of "iZones Demand", tagged enuShort.
        Return PluginData("iZones Demand", False, {fSensitivity, nATRPeriods, nPivotTolerance, nProjection, nExcursionTolerance})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("iZS_Top", "NSiZones.CIndSupply", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuLong)>
    Public Function iZS_Top(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nPivotTolerance As Integer, ByVal nProjection As Integer, ByVal nExcursionTolerance As Integer) As Single()
        ' For "iZones Supply", True is paired with the name Top and the enuLong tag, the reverse
        ' of the demand naming above.
        Return PluginData("iZones Supply", True, {fSensitivity, nATRPeriods, nPivotTolerance, nProjection, nExcursionTolerance})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("iZS_Bottom", "NSiZones.CIndSupply", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuShort)>
    Public Function iZS_Bottom(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nPivotTolerance As Integer, ByVal nProjection As Integer, ByVal nExcursionTolerance As Integer) As Single()
        ' This is the False side of "iZones Supply", tagged enuShort and named Bottom.
        Return PluginData("iZones Supply", False, {fSensitivity, nATRPeriods, nPivotTolerance, nProjection, nExcursionTolerance})
    End Function

    'Vortex
    <Editor.COTLanguageFunctions(), Editor.CProperty("Vortex_Plus", "NSVortex.CVortex", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuLong)>
    Public Function Vortex_Plus(ByVal nPeriods As Integer) As Single()
        ' Vortex_Minus passes the same period to "Vortex" with False; this function takes the True
        ' side.
        Return PluginData("Vortex", True, {nPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("Vortex_Minus", "NSVortex.CVortex", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuShort)>
    Public Function Vortex_Minus(ByVal nPeriods As Integer) As Single()
        ' This is the False side of "Vortex", tagged enuShort.
        Return PluginData("Vortex", False, {nPeriods})
    End Function


    <Editor.COTLanguageFunctions(), Editor.CProperty("Vortex_Spread", "NSVortex.CVortexSpread", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function Vortex_Spread(ByVal nPeriods As Integer) As Single()
        ' The spread uses its own registered name, "VortexSpread", rather than the "Vortex" entry.
        Return PluginData("VortexSpread", True, {nPeriods})
    End Function

    'Twelve Days Trader
    <Editor.COTLanguageFunctions(), Editor.CProperty("SRelMomInd", "NS12Days.CIndSRelMom", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function SRelMomInd(ByVal nPeriods As Integer, ByVal nSmoothing As Integer) As Single()
        ' Periods and smoothing are passed in that order.
        Return PluginData("Smoothed Relative Momentum Indicator", True, {nPeriods, nSmoothing})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("SumRSIInd", "NS12Days.CIndSumRSI", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function SumRSIInd(ByVal nPeriods As Integer, ByVal nSumPeriods As Integer) As Single()
        ' RSI periods come first, then the summing periods.
        Return PluginData("Sum RSI Indicator", True, {nPeriods, nSumPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("BasingInd", "NS12Days.CIndBasingInd", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function BasingInd(ByVal nLookBack As Integer, ByVal fDivisor As Single, ByVal nSmoothing As Integer) As Single()
        ' fDivisor is a Single, so it passes as a fractional value in the middle slot.
        Return PluginData("Basing Indicator", True, {nLookBack, fDivisor, nSmoothing})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("ETIInd", "NS12Days.CIndETIInd", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function ETIInd(ByVal nPeriods As Integer, ByVal nSmoothing As Integer, ByVal nLookBack As Single) As Single()
        ' Three values are passed in argument order: periods, smoothing, lookback.
        Return PluginData("ETI Indicator", True, {nPeriods, nSmoothing, nLookBack})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("MACDTurnInd", "NS12Days.CIndMACDTurnInd", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function MACDTurnInd(ByVal nShortMA As Integer, ByVal nLongMA As Integer, ByVal nTrigger As Integer, ByVal nDepth As Integer) As Single()
        ' Four values are passed in argument order: short MA, long MA, trigger, depth.
        Return PluginData("MACD Turn Indicator", True, {nShortMA, nLongMA, nTrigger, nDepth})
    End Function

    'True Strength Index
    <Editor.COTLanguageFunctions(), Editor.CProperty("TSIndex", "NSVATS.CIndicatorTSI", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function TSIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        ' The two period counts are passed in argument order.
        Return PluginData("True Strength Index Indicator", True, {nPeriods1, nPeriods2})
    End Function

    'Market Pulse
    <Editor.COTLanguageFunctions(), Editor.CProperty("MPAweOsc", "NSMarketPulse.CAwesomeOscillator", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function MPAweOsc(ByVal nLongPeriods As Integer, ByVal nShortPeriods As Integer) As Single()
        ' Long periods precede short periods in this array, as in MPAweOscNorm and the two
        ' acceleration functions below.
        Return PluginData("Market Pulse Awesome Oscillator", True, {nLongPeriods, nShortPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("MPAweOscNorm", "NSMarketPulse.CAwesomeOscillatorNorm", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function MPAweOscNorm(ByVal nLongPeriods As Integer, ByVal nShortPeriods As Integer, ByVal fMultiplier As Single) As Single()
        ' Same two periods as MPAweOsc, with the multiplier appended as a third Single.
        Return PluginData("Market Pulse Awesome Oscillator Normalized", True, {nLongPeriods, nShortPeriods, fMultiplier})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("Gappiness", "NSMarketPulse.CGappiness", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function Gappiness(ByVal nPeriods As Integer, ByVal fAmplifier As Single) As Single()
        Return PluginData("Gappiness", True, {nPeriods, fAmplifier})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("HLR", "NSMarketPulse.CHighLowRange", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function HLR(ByVal nPeriods As Integer) As Single()
        ' A single period count is passed.
        Return PluginData("High Low Range", True, {nPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("MPAcc", "NSMarketPulse.CMarketPulseAcceleration", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function MPAcc(ByVal nLongPeriods As Integer, ByVal nShortPeriods As Integer, ByVal nTriggerLine As Integer) As Single()
        ' Three values in order: long periods, short periods, trigger line.
        Return PluginData("Market Pulse Acceleration", True, {nLongPeriods, nShortPeriods, nTriggerLine})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("MPAccNorm", "NSMarketPulse.CMarketPulseAccelNorm", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function MPAccNorm(ByVal nLongPeriods As Integer, ByVal nShortPeriods As Integer, ByVal nTriggerLine As Integer, ByVal fMultiplier As Single) As Single()
        ' Same first three values as MPAcc, with the multiplier added as a fourth entry.
        Return PluginData("Market Pulse AccelNorm", True, {nLongPeriods, nShortPeriods, nTriggerLine, fMultiplier})
    End Function

    ' Ultimate Indicators Suite Two
    <Editor.COTLanguageFunctions(), Editor.CProperty("Coppock", "NSUltimateIndicatorSuiteTwo.CIndicatorCoppock", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function Coppock(ByVal nROC1Periods As Integer, ByVal nROC2Periods As Integer, ByVal nWMAPeriods As Integer) As Single()
        ' The two ROC lengths come before the WMA length.
        Return PluginData("Coppock Curve", True, {nROC1Periods, nROC2Periods, nWMAPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("Derivative", "NSUltimateIndicatorSuiteTwo.CIndicatorDerivative", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function Derivative(ByVal nRSIPeriods As Integer, ByVal nEMA1Periods As Integer, ByVal nEMA2Periods As Integer, ByVal nSMAPeriods As Integer) As Single()
        ' RSI periods come first, then the two EMA lengths and the SMA length.
        Return PluginData("Derivative", True, {nRSIPeriods, nEMA1Periods, nEMA2Periods, nSMAPeriods})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("LRF_Upper", "NSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionForecast", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuLong)>
    Public Function LRFUpper(ByVal nSMAPeriods As Integer, ByVal nRegressionPeriods As Integer, ByVal nForecastPeriods As Integer, ByVal fStDevMultiplier As Single) As Single()
        ' LRFLower sends the same four values to "Linear Regression Forecast" with False. This is
        ' the True side, tagged enuLong.
        Return PluginData("Linear Regression Forecast", True, {nSMAPeriods, nRegressionPeriods, nForecastPeriods, fStDevMultiplier})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("LRF_Lower", "NSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionForecast", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuShort)>
    Public Function LRFLower(ByVal nSMAPeriods As Integer, ByVal nRegressionPeriods As Integer, ByVal nForecastPeriods As Integer, ByVal fStDevMultiplier As Single) As Single()
        ' This is the False side of the forecast, tagged enuShort.
        Return PluginData("Linear Regression Forecast", False, {nSMAPeriods, nRegressionPeriods, nForecastPeriods, fStDevMultiplier})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("LRF", "NSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionForecast", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function LRF(ByVal nSMAPeriods As Integer, ByVal nRegressionPeriods As Integer, ByVal nForecastPeriods As Integer) As Single()
        ' Uses the same registered name and False flag as LRFLower, but fixes the fourth value at
        ' 0. So LRF equals LRFLower called with a zero multiplier.
        Return PluginData("Linear Regression Forecast", False, {nSMAPeriods, nRegressionPeriods, nForecastPeriods, 0})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("LRO", "NSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionOscillator", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function LRO(ByVal nSMAPeriods As Integer, ByVal nRegressionPeriods As Integer) As Single()
        ' Passes False with two values, unlike most single-output wrappers here, which pass True.
        Return PluginData("Linear Regression Oscillator", False, {nSMAPeriods, nRegressionPeriods})
    End Function

    '--- Rhino Suite Plugins
    <Editor.COTLanguageFunctions(), Editor.CProperty("RhinoFP", "NSRhinoSuite.CRhinoFirstPrint", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function RhinoFP(ByVal fPriceChange As Single) As Single()
        ' A constant -1 follows the price change as the second entry on every call.
        Return PluginData("Rhino First Print", True, {fPriceChange, -1})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("RhinoHarmonic", "NSRhinoSuite.CRhinoHarmonic", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function RhinoHarmonic(ByVal nEODBOundary As Integer) As Single()
        ' As with RhinoFP, -1 is appended as the second entry after the caller's boundary value.
        Return PluginData("Rhino Harmonic", True, {nEODBOundary, -1})
    End Function

    <Editor.COTLanguageFunctions(), Editor.CProperty("RhinoSScore", "NSRhinoSuite.CRhinoSummary", "Plugins", , , , Editor.CProperty.enuLongsShorts.enuOther)>
    Public Function RhinoSScore() As Single()
        ' Passes an empty array, where the Snap Analyzer wrappers pass Nothing. Code that handles
        ' this argument must accept both forms.
        Return PluginData("Rhino Summary", True, {})
    End Function

    '------------------------------------
End Module
