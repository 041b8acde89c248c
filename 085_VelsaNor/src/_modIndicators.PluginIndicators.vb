' Publishes plugin indicators as functions tagged for the scripting language, each described by a
' CProperty attribute. Most wrappers pack their arguments into a Single array and pass it, with
' the indicator's registered name and a Boolean, to PluginData. The score and GA value wrappers go
' through PluginAIScore and PluginGAValue instead. Those helpers look the name up in
' CLanguageLib.mcolIndicators, create the indicator with gdelCreatePlottable, set its numeric and
' string parameters, load its strategy block, and return the long or short series from
' GetEntryFilterData. One GuppyCBL overload computes its line directly through
' moIndicators.indGuppyCBL. On their failure paths the helpers call _SetVBAFailure(True) and
' return a zero-filled array.
Imports CallaRo
Imports Editor
Imports GartaRa
Imports PelviLix

Partial Public Module _modIndicators

#Region "Indicator Support Library"

#End Region

#Region " NSHurstCycleTrader "

#Region "--- Shifted Moving Average Envelope"
  ''' <summary>
  ''' This five-argument lower envelope has no projection argument, so it fills the sixth slot with
  ''' -1. A call with (20, 0.5, 0, 3, 1) therefore sends {20, 0.5, 0, 3, 1, -1}. The six-argument
  ''' overload below forwards the caller's nShowProjection instead.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("HSMA_Lower", "NSHurstCycleTrader.CShiftedMA", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function HurstShiftedMA_Lower(ByVal nPeriods As Integer, ByVal fShift As Single, ByVal fOffset As Single, ByVal nInterpolationBars As Integer, ByVal nType As Integer) As Single()
    Return PluginData("Shifted Moving Average Envelope", False, {nPeriods, fShift, fOffset, nInterpolationBars, nType, -1})
  End Function
  ''' <summary>
  ''' The upper envelope is the only HSMA entry tagged Long, and it passes True. Both lower
  ''' overloads are tagged Short and pass False. All three use the same indicator name, so the
  ''' Boolean and the attribute are what tell the bands apart.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("HSMA_Upper", "NSHurstCycleTrader.CShiftedMA", "Plugins", , , , CProperty.enuLongsShorts.Long)>
  Public Function HurstShiftedMA_Upper(ByVal nPeriods As Integer, ByVal fShift As Single, ByVal fOffset As Single, ByVal nInterpolationBars As Integer, ByVal nType As Integer, ByVal nShowProjection As Integer) As Single()
    Return PluginData("Shifted Moving Average Envelope", True, {nPeriods, fShift, fOffset, nInterpolationBars, nType, nShowProjection})
  End Function
  ''' <summary>
  ''' VB picks this overload for a six-argument call and the earlier one for a five-argument call.
  ''' Both overloads must keep the same CProperty name and parameter order as the upper band.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("HSMA_Lower", "NSHurstCycleTrader.CShiftedMA", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function HurstShiftedMA_Lower(ByVal nPeriods As Integer, ByVal fShift As Single, ByVal fOffset As Single, ByVal nInterpolationBars As Integer, ByVal nType As Integer, ByVal nShowProjection As Integer) As Single()
    Return PluginData("Shifted Moving Average Envelope", False, {nPeriods, fShift, fOffset, nInterpolationBars, nType, nShowProjection})
  End Function
#End Region

#End Region

#Region " ValdeDor "

  ''' <summary>
  ''' Bad Bar packs the multiplier first, then the ATR period count. The Integer is widened to
  ''' Single, so both values reach the plugin as Singles in that order.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("BB", "ValdeDor.CBadBar", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function BadBar(ByVal fMultiplier As Single, ByVal nATRPeriods As Integer) As Single()
    Return PluginData("Bad Bar", True, New Single() {fMultiplier, nATRPeriods})
  End Function

  ''' <summary>
  ''' No parameters are passed here. Nothing is handed over rather than an empty array, whereas the
  ''' option-support wrappers further down pass empty arrays.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("MTI", "ValdeDor.CMarketIndicator", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function MarketTimingIndicator() As Single()
    Return PluginData("Market Timing Indicator", True, Nothing)
  End Function

  ''' <summary>
  ''' The long and short higher-low lines share one indicator name and one five-value layout. Only
  ''' the Boolean and the Long/Short tag differ (True here, False in HigherLow_Short), so the array
  ''' order must stay the same in both.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("HLLH_Long", "ValdeDor.CHigherLow", "Plugins", , , , CProperty.enuLongsShorts.Long)>
  Public Function HigherLow_Long(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal fAnchor As Single, ByVal nLookback As Integer, ByVal fMinimumHump As Single) As Single()
    Return PluginData("Higher Low Indicator", True, New Single() {fSensitivity, nATRPeriods, fAnchor, nLookback, fMinimumHump})
  End Function

  <COTLanguageFunctions()>
  <CProperty("HLLH_Short", "ValdeDor.CHigherLow", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function HigherLow_Short(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal fAnchor As Single, ByVal nLookback As Integer, ByVal fMinimumHump As Single) As Single()
    Return PluginData("Higher Low Indicator", False, New Single() {fSensitivity, nATRPeriods, fAnchor, nLookback, fMinimumHump})
  End Function

  ''' <summary>
  ''' The Boolean here is False under a Combined tag. Most Combined wrappers in this module pass
  ''' True, but the gap-trader wrappers also pass False.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("R2VRatio", "ValdeDor.CR2VRatio", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function R2V(ByVal nPeriods As Integer) As Single()
    Return PluginData("R2V Ratio", False, New Single() {nPeriods})
  End Function

#Region "--- Scores"
  ''' <summary>
  ''' The three score families (NN, CB and GA Rules) each have a long and a short wrapper. All six
  ''' route through PluginAIScore with the indicator's registered name, the caller's numeric ID and
  ''' strategy name, and True for long or False for short.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("NNS_Long", "ValdeDor.CIndicatorNNScore", "Plugins", , , , CProperty.enuLongsShorts.Long)>
  Public Function NNS_Long(ByVal nNNScoreID As Integer, ByVal sStrategy As String) As Single()
    Return PluginAIScore("NN Score", nNNScoreID, sStrategy, True)
  End Function
  <COTLanguageFunctions()>
  <CProperty("NNS_Short", "ValdeDor.CIndicatorNNScore", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function NNS_Short(ByVal nNNScoreID As Integer, ByVal sStrategy As String) As Single()
    Return PluginAIScore("NN Score", nNNScoreID, sStrategy, False)
  End Function
  <COTLanguageFunctions()>
  <CProperty("CBS_Long", "ValdeDor.CIndicatorCBScore", "Plugins", , , , CProperty.enuLongsShorts.Long)>
  Public Function CBS_Long(ByVal nConsensusID As Integer, ByVal sStrategy As String) As Single()
    Return PluginAIScore("CB Score", nConsensusID, sStrategy, True)
  End Function
  <COTLanguageFunctions()>
  <CProperty("CBS_Short", "ValdeDor.CIndicatorCBScore", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function CBS_Short(ByVal nConsensusID As Integer, ByVal sStrategy As String) As Single()
    Return PluginAIScore("CB Score", nConsensusID, sStrategy, False)
  End Function
  <COTLanguageFunctions()>
  <CProperty("GAR_Long", "ValdeDor.CIndicatorGARules", "Plugins", , , , CProperty.enuLongsShorts.Long)>
  Public Function GAR_Long(ByVal nGASignalsID As Integer, ByVal sStrategy As String) As Single()
    Return PluginAIScore("GA Rules", nGASignalsID, sStrategy, True)
  End Function
  <COTLanguageFunctions()>
  <CProperty("GAR_Short", "ValdeDor.CIndicatorGARules", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function GAR_Short(ByVal nGASignalsID As Integer, ByVal sStrategy As String) As Single()
    Return PluginAIScore("GA Rules", nGASignalsID, sStrategy, False)
  End Function
  ''' <summary>
  ''' Builds the named indicator from its registered code, configures it, loads its strategy block
  ''' and returns one side of its entry filter data. Order matters: the parameters and strategy name
  ''' are set on the fresh instance before gdelLoadPlottableStrategyBlock receives it. The instance
  ''' that call returns then replaces oInd for the data request.
  ''' </summary>
  Private Function PluginAIScore(ByVal sIndicatorName As String, ByVal nScoreID As Integer, ByVal sStrategy As String, ByVal bLong As Boolean) As Single()
    ' Two slots: index 0 carries the score ID and index 1 keeps its default of 0. An indicator
    ' reporting two numeric parameters is therefore given {ID, 0} by the copy loop.
    Dim afP(1) As Single
    Dim oInd As CIndicatorBase
    Dim sCode As String
    Dim nCount As Integer
    Dim afLong, afShort As Single()
    Dim bFlip As Boolean

    afP(0) = nScoreID

    ' Looks the name up in the registered-indicator collection. When the name is absent, none of
    ' the creation steps run and control falls straight through to the failure path below.
    If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
      sCode = CLanguageLib.mcolIndicators(sIndicatorName)
      oInd = gdelCreatePlottable(sCode)
      ' Copies afP into the instance by position, once for each numeric parameter the instance
      ' reports. afP holds indices 0 and 1.
      For nCount = 0 To oInd.NumParameters - 1
        oInd.ParameterValue(nCount) = afP(nCount)
      Next
      ' The strategy name goes into string parameter index 1 after the numeric values are set, so
      ' the strategy block loaded next sees both.
      oInd.ParameterValueString(1) = sStrategy
      oInd = gdelLoadPlottableStrategyBlock(oInd)
      ' GetEntryFilterData fills afLong and afShort for the current symbol's bars and returns True
      ' on success. bLong then picks which series is passed through CIndicatorLib.CleanData and
      ' returned.
      If oInd.GetEntryFilterData(SymbolData, New CIndicatorLib(), afLong, afShort, bFlip) Then
        If bLong Then
          Call CIndicatorLib.CleanData(afLong)
          Return afLong
        Else
          Call CIndicatorLib.CleanData(afShort)
          Return afShort
        End If
      End If
    End If
    ' Reached when the name is not registered or GetEntryFilterData returns False. The failure
    ' flag is raised and a zero array with one slot per bar is returned. With 500 records, the
    ' caller gets indices 0 to 499, all 0, on the requested side.
    _SetVBAFailure(True)
    If bLong Then
      ReDim afLong(SymbolData.NumRec - 1)
      Return afLong
    Else
      ReDim afShort(SymbolData.NumRec - 1)
      Return afShort
    End If
  End Function
#End Region

#Region "--- GA Values"
  ''' <summary>
  ''' The GA Value wrappers put a statistic index and a rule index in front of the GA signals ID.
  ''' Long and short differ only in the Boolean passed to PluginGAValue.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("GAV_Long", "ValdeDor.CIndicatorGAValue", "Plugins", , , , CProperty.enuLongsShorts.Long)>
  Public Function GAV_Long(ByVal nStat As Integer, ByVal nRule As Integer, ByVal nGASignalsID As Integer, ByVal sStrategy As String) As Single()
    Return PluginGAValue("GA Value", nStat, nRule, nGASignalsID, sStrategy, True)
  End Function
  <COTLanguageFunctions()>
  <CProperty("GAV_Short", "ValdeDor.CIndicatorGAValue", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function GAV_Short(ByVal nStat As Integer, ByVal nRule As Integer, ByVal nGASignalsID As Integer, ByVal sStrategy As String) As Single()
    Return PluginGAValue("GA Value", nStat, nRule, nGASignalsID, sStrategy, False)
  End Function
  ''' <summary>
  ''' Follows the same create, configure, load and read sequence as PluginAIScore. The differences
  ''' are three numeric parameters and the strategy name going into string parameter index 3 rather
  ''' than 1.
  ''' </summary>
  Private Function PluginGAValue(ByVal sIndicatorName As String, ByVal nStat As Integer, ByVal nRule As Integer, ByVal nScoreID As Integer, ByVal sStrategy As String, ByVal bLong As Boolean) As Single()
    ' Four slots: stat, rule and ID fill indices 0 to 2, and index 3 stays 0. So nStat 2, nRule 5
    ' and ID 7 give {2, 5, 7, 0} to the copy loop.
    Dim afP(3) As Single
    Dim oInd As CIndicatorBase
    Dim sCode As String
    Dim nCount As Integer
    Dim afLong, afShort As Single()
    Dim bFlip As Boolean

    afP(0) = nStat
    afP(1) = nRule
    afP(2) = nScoreID

    If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
      sCode = CLanguageLib.mcolIndicators(sIndicatorName)
      oInd = gdelCreatePlottable(sCode)
      For nCount = 0 To oInd.NumParameters - 1
        oInd.ParameterValue(nCount) = afP(nCount)
      Next
      ' The strategy name is stored after the numeric copy and before the strategy block loads,
      ' the same ordering PluginAIScore uses.
      oInd.ParameterValueString(3) = sStrategy
      oInd = gdelLoadPlottableStrategyBlock(oInd)
      If oInd.GetEntryFilterData(SymbolData, New CIndicatorLib(), afLong, afShort, bFlip) Then
        If bLong Then
          Call CIndicatorLib.CleanData(afLong)
          Return afLong
        Else
          Call CIndicatorLib.CleanData(afShort)
          Return afShort
        End If
      End If
    End If
    ' Same fallback as PluginAIScore: the failure flag is raised and a zero-filled array sized to
    ' SymbolData.NumRec is returned on the requested side.
    _SetVBAFailure(True)
    If bLong Then
      ReDim afLong(SymbolData.NumRec - 1)
      Return afLong
    Else
      ReDim afShort(SymbolData.NumRec - 1)
      Return afShort
    End If
  End Function

#End Region

#End Region

#Region " NSDalnoTia "

  ''' <summary>
  ''' The last-high and last-low wrappers share the layout {sensitivity, ATR periods, count}. The
  ''' zigzag below takes only the first two values.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("WT_LH", "NSDalnoTia.CDevLastHigh", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function WT_LH(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCount As Integer) As Single()
    Return PluginData("DalnoTia Last High", True, New Single() {fSensitivity, nATRPeriods, nCount})
  End Function

  <COTLanguageFunctions()>
  <CProperty("WT_LL", "NSDalnoTia.CDevLastLow", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function WT_LL(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCount As Integer) As Single()
    Return PluginData("DalnoTia Last Low", True, New Single() {fSensitivity, nATRPeriods, nCount})
  End Function

  <COTLanguageFunctions()>
  <CProperty("WT_ZZ", "NSDalnoTia.CWTZigZag", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function WT_ZZ(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer) As Single()
    Return PluginData("DalnoTia ZigZag", True, New Single() {fSensitivity, nATRPeriods})
  End Function

#End Region

#Region " NSVolumeSystemsTwo "

  ''' <summary>
  ''' Period count comes first, then smoothing. Both Integers are widened to Single in the array.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("VFO", "NSVolumeSystemsTwo.CVolumeFlowOscillator", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function VFO(ByVal nPeriods As Integer, ByVal nSmoothing As Integer) As Single()
    Return PluginData("Volume Flow Oscillator", True, New Single() {nPeriods, nSmoothing})
  End Function

  ''' <summary>
  ''' A fixed 0 is appended as a fourth value after the bandwidth, so (14, 3, 2.5) is sent as {14,
  ''' 3, 2.5, 0}. Callers cannot set that slot.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("VHI", "NSVolumeSystemsTwo.CVolumeHeatIndicator", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function VHI(ByVal nPeriods As Integer, ByVal nSmoothing As Integer, ByVal fBandwidth As Single) As Single()
    Return PluginData("Volume Heat Indicator", True, New Single() {nPeriods, nSmoothing, fBandwidth, 0})
  End Function

  <COTLanguageFunctions()>
  <CProperty("VWMA", "NSVolumeSystemsTwo.CVolWeightedMA", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function VWMA(ByVal nPeriods As Integer) As Single()
    Return PluginData("Volume Weighted Moving Average", True, New Single() {nPeriods})
  End Function

  ''' <summary>
  ''' Short period count comes first, then long, and the plugin receives them in that order.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("VWMACD", "NSVolumeSystemsTwo.CVolWeightedMACD", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function VWMACD(ByVal nShortPeriods As Integer, ByVal nLongPeriods As Integer) As Single()
    Return PluginData("Volume Weighted MACD", True, New Single() {nShortPeriods, nLongPeriods})
  End Function

#End Region

#Region " LanmeRio "

  ''' <summary>
  ''' This overload gets its prices through PluginData. The overload below takes caller-supplied
  ''' close, high and low arrays, declared by the "C,H,L" attribute argument, and computes the line
  ''' itself.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("G_CBL", "LanmeRio.CGuppyCBL", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function GuppyCBL(ByVal nCount As Integer) As Single()
    Return PluginData("Guppy CBL", True, New Single() {nCount})
  End Function
  <COTLanguageFunctions()>
  <CProperty("G_CBL", "LanmeRio.CGuppyCBL", "Plugins", , , "C,H,L", CProperty.enuLongsShorts.Combined)>
  Public Function GuppyCBL(ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nCount As Integer) As Single()
    Dim afCBL() As Single
    Dim anOrder(), anFanValue() As Integer
    Dim nRec As Integer = 0
    ' The record count comes from afClose alone and is passed for all three price arrays. afHigh
    ' and afLow therefore need at least that many elements.
    Dim nNumRec As Integer = afClose.Length

    ' indGuppyCBL fills afCBL plus an order array and a fan-value array. Only afCBL is returned to
    ' the caller.
    If moIndicators.indGuppyCBL(nCount, afClose, afHigh, afLow, nNumRec, afCBL, anOrder, anFanValue) Then
      ' If CleanData reports False, the failure flag is raised but afCBL is still returned as it
      ' stands.
      If Not CIndicatorLib.CleanData(afCBL) Then
        _SetVBAFailure(True)
      End If
      Return afCBL
    Else
      _SetVBAFailure(True)
      ' When the calculation reports failure, the result is a zero array matching afClose's
      ' length, so 300 closes give 300 zeros.
      ReDim afCBL(afClose.Length - 1)
      Return afCBL
    End If

  End Function

#End Region

#Region " NSPairTrader "

  ''' <summary>
  ''' Both pair-trader legs use the single "Pair Trader Indicator" name with no parameters. True
  ''' gives the Long-tagged first leg and False the Short-tagged second leg.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("PairTrader_1", "NSPairTrader.CPairTrader", "Plugins", , "Pair Trader Indicator", , CProperty.enuLongsShorts.Long)>
  Public Function PairTrader_1() As Single()
    Return PluginData("Pair Trader Indicator", True, Nothing)
  End Function

  <COTLanguageFunctions()>
  <CProperty("PairTrader_2", "NSPairTrader.CPairTrader", "Plugins", , "Pair Trader Indicator", , CProperty.enuLongsShorts.Short)>
  Public Function PairTrader_2() As Single()
    Return PluginData("Pair Trader Indicator", False, Nothing)
  End Function

  <COTLanguageFunctions()>
  <CProperty("PairTraderRatio", "NSPairTrader.CPairTraderRatio", "Plugins", , "Pair Trader Ratio Indicator", , CProperty.enuLongsShorts.Combined)>
  Public Function PairTraderRatio() As Single()
    Return PluginData("Pair Trader Ratio", True, Nothing)
  End Function

  ''' <summary>
  ''' bNormalized is stored in a Single array, and VB converts True to -1 and False to 0. So (20,
  ''' True) is sent as {20, -1}.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("PairCorrelation", "NSPairTrader.CPairCorrelation", "Plugins", , "Pair Trader Correlation Indicator", , CProperty.enuLongsShorts.Combined)>
  Public Function PairCorrelation(ByVal nPeriod As Integer, ByVal bNormalized As Boolean) As Single()
    Return PluginData("Pair Correlation", True, New Single() {nPeriod, bNormalized})
  End Function

#End Region

#Region " NSDynamicTarget "

  ''' <summary>
  ''' bAllCycles lands in slot 3 as -1 for True or 0 for False. The upper and lower targets share
  ''' the name and the five-value layout, differing only in the Boolean and the Long/Short tag.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("DPT_Upper", "NSDynamicTarget.CPivotTarget", "Plugins", , "Upper Dynamic Pivot Target Indicator", , CProperty.enuLongsShorts.Long)>
  Public Function DPT_Upper(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCycles As Integer, ByVal bAllCycles As Boolean, ByVal fTarget As Single) As Single()
    Return PluginData("Pivot Target Indicator", True, New Single() {fSensitivity, nATRPeriods, nCycles, bAllCycles, fTarget})
  End Function

  <COTLanguageFunctions()>
  <CProperty("DPT_Lower", "NSDynamicTarget.CPivotTarget", "Plugins", , "Lower Dynamic Pivot Target Indicator", , CProperty.enuLongsShorts.Short)>
  Public Function DPT_Lower(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCycles As Integer, ByVal bAllCycles As Boolean, ByVal fTarget As Single) As Single()
    Return PluginData("Pivot Target Indicator", False, New Single() {fSensitivity, nATRPeriods, nCycles, bAllCycles, fTarget})
  End Function

  <COTLanguageFunctions()>
  <CProperty("DTPD", "NSDynamicTarget.CPivotDirection", "Plugins", , "Dynamic Target Pivot Direction Indicator", , CProperty.enuLongsShorts.Combined)>
  Public Function DTPD(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer) As Single()
    Return PluginData("Pivot Direction Indicator", True, New Single() {fSensitivity, nATRPeriods})
  End Function

#End Region

#Region " NSOptionSupportTwo "

  ''' <summary>
  ''' bInTheMoney occupies slot 0 as -1 for True or 0 for False, followed by strike, expiration and
  ''' roll. PutValue below uses the same layout.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("CALLVAL", "NSOptionSupportTwo.CCallValue", "Plugins", , "Call Value", , CProperty.enuLongsShorts.Combined)>
  Public Function CallValue(ByVal bInTheMoney As Boolean, ByVal nStrike As Integer, ByVal nExpiration As Integer, ByVal nRoll As Integer) As Single()
    Return PluginData("Call Value", True, New Single() {bInTheMoney, nStrike, nExpiration, nRoll})
  End Function

  <COTLanguageFunctions()>
  <CProperty("PUTTH", "NSOptionSupportTwo.CTheoreticalPut", "Plugins", , "Theoretical Put", , CProperty.enuLongsShorts.Combined)>
  Public Function TheoreticalPut(ByVal nDaysToExpiration As Integer) As Single()
    Return PluginData("Theoretical Put", True, New Single() {nDaysToExpiration})
  End Function

  <COTLanguageFunctions()>
  <CProperty("CALLTH", "NSOptionSupportTwo.CTheoreticalCall", "Plugins", , "Theoretical Call", , CProperty.enuLongsShorts.Combined)>
  Public Function TheoreticalCall(ByVal nDaysToExpiration As Integer) As Single()
    Return PluginData("Theoretical Call", True, New Single() {nDaysToExpiration})
  End Function

  <COTLanguageFunctions()>
  <CProperty("PUTVAL", "NSOptionSupportTwo.CPutValue", "Plugins", , "Put Value", , CProperty.enuLongsShorts.Combined)>
  Public Function PutValue(ByVal bInTheMoney As Boolean, ByVal nStrike As Integer, ByVal nExpiration As Integer, ByVal nRoll As Integer) As Single()
    Return PluginData("Put Value", True, New Single() {bInTheMoney, nStrike, nExpiration, nRoll})
  End Function

  ''' <summary>
  ''' The parameterless option-support wrappers pass an empty Single array here, whereas the earlier
  ''' no-argument wrappers pass Nothing.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("IMPVOL", "NSOptionSupportTwo.CImpliedVolatility", "Plugins", , "Implied Volatility", , CProperty.enuLongsShorts.Combined)>
  Public Function ImpliedVolatility() As Single()
    Return PluginData("Implied Volatility", True, New Single() {})
  End Function

  <COTLanguageFunctions()>
  <CProperty("HISTVOL", "NSOptionSupportTwo.CHistoricalVolatility", "Plugins", , "Historical Volatility", , CProperty.enuLongsShorts.Combined)>
  Public Function HistoricalVolatility() As Single()
    Return PluginData("Historical Volatility", True, New Single() {})
  End Function

  <COTLanguageFunctions()>
  <CProperty("CALLV", "NSOptionSupportTwo.CCallVolume", "Plugins", , "Call Volume", , CProperty.enuLongsShorts.Combined)>
  Public Function CallVolume() As Single()
    Return PluginData("Call Volume", True, New Single() {})
  End Function

  <COTLanguageFunctions()>
  <CProperty("PUTV", "NSOptionSupportTwo.CPutVolume", "Plugins", , "Put Volume", , CProperty.enuLongsShorts.Combined)>
  Public Function PutVolume() As Single()
    Return PluginData("Put Volume", True, New Single() {})
  End Function

  <COTLanguageFunctions()>
  <CProperty("CALLOI", "NSOptionSupportTwo.CCallOI", "Plugins", , "Call Open Interest", , CProperty.enuLongsShorts.Combined)>
  Public Function CallOpenInterest() As Single()
    Return PluginData("Call Open Interest", True, New Single() {})
  End Function

  <COTLanguageFunctions()>
  <CProperty("PUTOI", "NSOptionSupportTwo.CPutOI", "Plugins", , "Put Open Interest", , CProperty.enuLongsShorts.Combined)>
  Public Function PutOpenInterest() As Single()
    Return PluginData("Put Open Interest", True, New Single() {})
  End Function

  <COTLanguageFunctions()>
  <CProperty("PCRATIO", "NSOptionSupportTwo.CPutCallRatio", "Plugins", , "Put Call Ratio", , CProperty.enuLongsShorts.Combined)>
  Public Function PutCallRatio() As Single()
    Return PluginData("Put Call Ratio", True, New Single() {})
  End Function

#End Region

#Region " NSAdvancedCycleTrader "

  ''' <summary>
  ''' The adaptive wrappers all start with the minimum and maximum period bounds. The Bollinger
  ''' bands add a deviation, Market Mode adds a trend level and smoothing, and Spectrum uses a
  ''' period count and a cycle limit instead.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("AADX", "NSAdvancedCycleTrader.CAdaptADX", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function AADX(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer) As Single()
    Return PluginData("Adaptive ADX", True, New Single() {nMinPeriods, nMaxPeriods})
  End Function

  ''' <summary>
  ''' The upper and lower adaptive bands share one name and one three-value array. True selects the
  ''' Long-tagged upper band and False the Short-tagged lower band.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("ABOL_Upper", "NSAdvancedCycleTrader.CAdaptBollingerBands", "Plugins", , , , CProperty.enuLongsShorts.Long)>
  Public Function ABOL_Upper(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer, ByVal fDeviation As Single) As Single()
    Return PluginData("Adaptive Bollinger Bands", True, New Single() {nMinPeriods, nMaxPeriods, fDeviation})
  End Function

  <COTLanguageFunctions()>
  <CProperty("ABOL_Lower", "NSAdvancedCycleTrader.CAdaptBollingerBands", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function ABOL_Lower(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer, ByVal fDeviation As Single) As Single()
    Return PluginData("Adaptive Bollinger Bands", False, New Single() {nMinPeriods, nMaxPeriods, fDeviation})
  End Function

  <COTLanguageFunctions()>
  <CProperty("ACCI", "NSAdvancedCycleTrader.CAdaptCCI", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function ACCI(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer) As Single()
    Return PluginData("Adaptive CCI", True, New Single() {nMinPeriods, nMaxPeriods})
  End Function

  <COTLanguageFunctions()>
  <CProperty("ARSI", "NSAdvancedCycleTrader.CAdaptRelStrengthIndex", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function ARSI(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer) As Single()
    Return PluginData("Adaptive RSI", True, New Single() {nMinPeriods, nMaxPeriods})
  End Function

  <COTLanguageFunctions()>
  <CProperty("MMI", "NSAdvancedCycleTrader.CMarketMode", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function MMI(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer, ByVal fTrendLevel As Single, ByVal nSmoothing As Integer) As Single()
    Return PluginData("Market Mode", True, New Single() {nMinPeriods, nMaxPeriods, fTrendLevel, nSmoothing})
  End Function

  <COTLanguageFunctions()>
  <CProperty("SPECTRUM", "NSAdvancedCycleTrader.CSpectrumIndicator", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function SPECTRUM(ByVal nPeriods As Integer, ByVal nMaxCycles As Integer) As Single()
    Return PluginData("Spectrum", True, New Single() {nPeriods, nMaxCycles})
  End Function

#End Region

#Region " NSVelveZo "

  <COTLanguageFunctions()>
  <CProperty("MFLO", "NSVelveZo.CMFLO", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function MFLO(ByVal nPeriods As Integer) As Single()
    Return PluginData("MFLO", True, New Single() {nPeriods})
  End Function

#End Region

#Region " NSOTUPatterns101 "

  <COTLanguageFunctions()>
  <CProperty("SRBreak", "NSOTUPatterns101.COTUSRBreak", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function SRBreak(ByVal nPeriods As Integer, ByVal fDivisor As Single) As Single()
    Return PluginData("SRBreak", True, New Single() {nPeriods, fDivisor})
  End Function

  ''' <summary>
  ''' The one-argument SRBreak fills the divisor with 4.0, so SRBreak(20) sends the same array as
  ''' SRBreak(20, 4).
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("SRBreak", "NSOTUPatterns101.COTUSRBreak", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function SRBreak(ByVal nPeriods As Integer) As Single()
    Return PluginData("SRBreak", True, New Single() {nPeriods, 4.0F})
  End Function

#End Region

#Region " NSGapTrader "

  ''' <summary>
  ''' The gap-trader wrappers all pass False under a Combined tag. Open-range lower and upper are
  ''' separate indicator names rather than one name split by the Boolean.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("GAP_DIST", "NSGapTrader.CIndicatorGapDistance", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function GapDistance() As Single()
    Return PluginData("Gap Distance", False, New Single() {})
  End Function

  <COTLanguageFunctions()>
  <CProperty("GAP_SIZE", "NSGapTrader.CIndicatorGapSize", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function GapSize() As Single()
    Return PluginData("Gap Size", False, New Single() {})
  End Function

  <COTLanguageFunctions()>
  <CProperty("GAP_FL", "NSGapTrader.CIndicatorGapFillLevel", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function GapFillLevel(ByVal fPartialPercentage As Single) As Single()
    Return PluginData("Gap Fill Level", False, New Single() {fPartialPercentage})
  End Function

  ''' <summary>
  ''' The hour comes before the minute, both widened to Single.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("GAP_RNG_DOWN", "NSGapTrader.CIndicatorOpenRangeLower", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function GapOpenRangeLower(ByVal nAfterHour As Integer, ByVal nAfterMin As Integer) As Single()
    Return PluginData("Open Range Lower", False, New Single() {nAfterHour, nAfterMin})
  End Function

  <COTLanguageFunctions()>
  <CProperty("GAP_RNG_UP", "NSGapTrader.CIndicatorOpenRangeUpper", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function GapOpenRangeUpper(ByVal nAfterHour As Integer, ByVal nAfterMin As Integer) As Single()
    Return PluginData("Open Range Upper", False, New Single() {nAfterHour, nAfterMin})
  End Function

#End Region

#Region " NSIntrinsicTrend v46 "

  ''' <summary>
  ''' All three trend-line wrappers share the name "Intrinsic Trend Line" and leave the third slot
  ''' at 0. The center line passes 0 for the bandwidth whatever fBandwidth is, while the lower and
  ''' upper lines forward it. So IntrinsicTrend(1.5, 2) sends {1.5, 0, 0} and
  ''' IntrinsicTrendUpper(1.5, 2) sends {1.5, 2, 0}, both with True.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("IT_CENTER", "NSIntrinsicTrend.CIntrinsicTrendIndLine", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function IntrinsicTrend(ByVal fMajorPivotSense As Single, ByVal fBandwidth As Single) As Single()
    Return PluginData("Intrinsic Trend Line", True, New Single() {fMajorPivotSense, 0, 0})
  End Function
  <COTLanguageFunctions()>
  <CProperty("IT_LOWER", "NSIntrinsicTrend.CIntrinsicTrendIndLine", "Plugins", , , , CProperty.enuLongsShorts.Short)>
  Public Function IntrinsicTrendLower(ByVal fMajorPivotSense As Single, ByVal fBandwidth As Single) As Single()
    Return PluginData("Intrinsic Trend Line", False, New Single() {fMajorPivotSense, fBandwidth, 0})
  End Function
  <COTLanguageFunctions()>
  <CProperty("IT_UPPER", "NSIntrinsicTrend.CIntrinsicTrendIndLine", "Plugins", , , , CProperty.enuLongsShorts.Long)>
  Public Function IntrinsicTrendUpper(ByVal fMajorPivotSense As Single, ByVal fBandwidth As Single) As Single()
    Return PluginData("Intrinsic Trend Line", True, New Single() {fMajorPivotSense, fBandwidth, 0})
  End Function

  <COTLanguageFunctions()>
  <CProperty("IT_LENGTH", "NSIntrinsicTrend.CIntrinsicTrendIndLength", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function IntrinsicTrendLength(ByVal fMajorPivotSense As Single) As Single()
    Return PluginData("Intrinsic Trend Length", True, New Single() {fMajorPivotSense})
  End Function

  <COTLanguageFunctions()>
  <CProperty("IT_SMOOTH", "NSIntrinsicTrend.CIntrinsicTrendIndSmoothness", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function IntrinsicTrendSmooth(ByVal fMajorPivotSense As Single) As Single()
    Return PluginData("Intrinsic Trend Smoothness", True, New Single() {fMajorPivotSense})
  End Function

  ''' <summary>
  ''' The quality wrapper takes pivot sensitivity, bandwidth and periods. The slope and strength
  ''' wrappers below drop the bandwidth and send only sensitivity and periods.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("IT_QUALITY", "NSIntrinsicTrend.CIntrinsicTrendIndTrendQuality", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function IntrinsicTrendQuality(ByVal fMajorPivotSense As Single, ByVal fBandwidth As Single, ByVal nPeriods As Integer) As Single()
    Return PluginData("Intrinsic Trend Quality", True, New Single() {fMajorPivotSense, fBandwidth, nPeriods})
  End Function

  <COTLanguageFunctions()>
  <CProperty("IT_SLOPE", "NSIntrinsicTrend.CIntrinsicTrendIndTrendSlope", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function IntrinsicTrendSlope(ByVal fMajorPivotSense As Single, ByVal nPeriods As Integer) As Single()
    Return PluginData("Intrinsic Trend Slope", True, New Single() {fMajorPivotSense, nPeriods})
  End Function

  <COTLanguageFunctions()>
  <CProperty("IT_STRENGTH", "NSIntrinsicTrend.CIntrinsicTrendIndStrength", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function IntrinsicTrendStrength(ByVal fMajorPivotSense As Single, ByVal nPeriods As Integer) As Single()
    Return PluginData("Intrinsic Trend Strength", True, New Single() {fMajorPivotSense, nPeriods})
  End Function

#End Region

#Region " NSIchiCloud "

  ''' <summary>
  ''' The conversion and base lines each take only a period count, under separate indicator names.
  ''' </summary>
  <COTLanguageFunctions()>
  <CProperty("IC_CONV", "NSIchiCloud.CConversionLine", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function ConversionLine(ByVal nPeriods As Integer) As Single()
    Return PluginData("Ichi Conversion Line", True, New Single() {nPeriods})
  End Function

  <COTLanguageFunctions()>
  <CProperty("IC_BASE", "NSIchiCloud.CBaseLine", "Plugins", , , , CProperty.enuLongsShorts.Combined)>
  Public Function BaseLine(ByVal nPeriods As Integer) As Single()
    Return PluginData("Ichi Base Line", True, New Single() {nPeriods})
  End Function

#End Region


End Module
