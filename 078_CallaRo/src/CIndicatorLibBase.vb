' Defines an abstract base that meets the INSIndicatorLib interface by binding each interface
' member to a MustOverride declaration. A concrete subclass must supply every calculation before
' it can be instantiated, and callers can hold either the base type or the interface. The class
' also owns three nested enums that select market-breadth series, exchanges and trend methods, and
' importing the class itself lets those nested names appear unqualified in the file. Most
' calculations share one calling shape: a starting record plus a record count or an end record,
' Single input arrays, period lengths, ByRef output arrays and a Boolean result. A few members
' work from a data-provider object instead, and the pivot members take one bar's High, Low and
' Close with pivot state held in the caller's ByRef variables.
Imports CallaRo.CIndicatorLibBase


''' <summary>
''' MustInherit with no fields, constructors or bodies of its own, so all state and behaviour
''' belongs to the subclass. Each member below names its interface member in its own Implements
''' clause, which is how the class satisfies INSIndicatorLib without any code.
''' </summary>
Public MustInherit Class CIndicatorLibBase
   Implements INSIndicatorLib
#Region "Enumerators"
   ''' <summary>
   ''' The enu-prefixed members run from 0 to 13 in listed order, and every later name is an alias
   ''' set equal to one of them. For example, enuAbove50MA, p_MA50 and PercentStocksAbove50dayMA are
   ''' all 0, and enuVIX, p_VIXEX and VIXIndex are all 13.
   ''' </summary>
   Public Enum enuMarketBreadthIndicator
      ''' <summary>
      ''' enuAbove50MA takes 0 because no member is given an explicit value. Each following base
      ''' member is one more than the one before it.
      ''' </summary>
      enuAbove50MA
      enuAbove150MA
      enuAbove200MA
      enu2W
      enu4W
      ''' <summary>
      ''' enuAdvanceDecline is 5, and both AdvanceDeclineLine and p_AD resolve to it.
      ''' </summary>
      enuAdvanceDecline
      ''' <summary>
      ''' enuTRIN is 6, and both ARMSIndex and p_ADR resolve to it.
      ''' </summary>
      enuTRIN
      enuBullishPercentIndex
      ''' <summary>
      ''' enuMcClellanOscillator is 8 and enuMcClellanSummationIndex is 9, and each has a long alias
      ''' and a p_ alias below.
      ''' </summary>
      enuMcClellanOscillator
      enuMcClellanSummationIndex
      ''' <summary>
      ''' The three put/call members are 10, 11 and 12, and each has a long alias and a p_PCR alias.
      ''' </summary>
      enuPutCallRatioEquities
      enuPutCallRatioIndexes
      enuPutCallRatioTotal
      ''' <summary>
      ''' enuVIX is the last base value, 13. A new base member belongs after it, because inserting
      ''' one earlier shifts every later base value and, through them, every alias that refers to
      ''' them.
      ''' </summary>
      enuVIX
      ''' <summary>
      ''' The aliases refer to base members rather than literals, so they always follow the base
      ''' values. Because several names share one value, ToString or Enum.GetName on such a value
      ''' may return any one of those names, so the text is no reliable key for storage or display.
      ''' </summary>
      AdvanceDeclineLine = enuAdvanceDecline
      ARMSIndex = enuTRIN
      BullishPercentIndex = enuBullishPercentIndex
      ''' <summary>
      ''' HiLoRatio2W resolves to 3 and HiLoRatio4W to 4, the same integers as enu2W and enu4W.
      ''' </summary>
      HiLoRatio2W = enu2W
      HiLoRatio4W = enu4W
      McClellanOscillator = enuMcClellanOscillator
      McClellanSummationIndex = enuMcClellanSummationIndex
      ''' <summary>
      ''' Over150DayMA and Over200DayMA resolve to 1 and 2. The 50-day base value has no Over alias;
      ''' its only aliases are p_MA50 and PercentStocksAbove50dayMA.
      ''' </summary>
      Over150DayMA = enuAbove150MA
      Over200DayMA = enuAbove200MA
      ''' <summary>
      ''' The p_ names form a second alias set that covers all fourteen base values. p_2WHIGH is 3
      ''' and p_4WHIGH is 4.
      ''' </summary>
      p_2WHIGH = enu2W
      p_4WHIGH = enu4W
      p_AD = enuAdvanceDecline
      ''' <summary>
      ''' p_ADR resolves to 6, the same value as enuTRIN and ARMSIndex.
      ''' </summary>
      p_ADR = enuTRIN
      p_BP = enuBullishPercentIndex
      p_MA150 = enuAbove150MA
      p_MA200 = enuAbove200MA
      p_MA50 = enuAbove50MA
      ''' <summary>
      ''' p_MI resolves to 9, the summation index, and p_MO on the next line resolves to 8, the
      ''' oscillator.
      ''' </summary>
      p_MI = enuMcClellanSummationIndex
      p_MO = enuMcClellanOscillator
      p_PCRE = enuPutCallRatioEquities
      p_PCRI = enuPutCallRatioIndexes
      p_PCRT = enuPutCallRatioTotal
      ''' <summary>
      ''' p_VIXEX is 13, the same as enuVIX and VIXIndex.
      ''' </summary>
      p_VIXEX = enuVIX
      ''' <summary>
      ''' PercentStocksAbove50dayMA is 0. A variable of this enum left at its default value
      ''' therefore selects the 50-day series.
      ''' </summary>
      PercentStocksAbove50dayMA = enuAbove50MA
      PutCallRatioEquities = enuPutCallRatioEquities
      PutCallRatioIndexes = enuPutCallRatioIndexes
      PutCallRatioTotal = enuPutCallRatioTotal
      VIXIndex = enuVIX
   End Enum

   ''' <summary>
   ''' The base values are enuGlobal 0, enuNYSE 1, enuNASDAQ 2 and enuAMEX 3, and every remaining
   ''' member is an alias of one of them. A variable of this type left at its default is 0 and so
   ''' selects enuGlobal.
   ''' </summary>
   Public Enum enuMarketBreadthExchange
      enuGlobal
      enuNYSE
      enuNASDAQ
      enuAMEX
      ' The eMB_ names are those of an alphabetical numbering (AMEX, CBOE, NASDAQ, NYSE = 0..3),
      ' as indMarketBreadth's symbol prefixes ("$", "$NY", "$NQ", "$AX") and volatility symbols
      ' (VIX, VXO, VXN, VXD) for the choices Global, NYSE, NASDAQ, AMEX show.
      eMB_AMEX = enuGlobal
      ''' <summary>
      ''' eMB_CBOE resolves to 1, the same integer as enuNYSE and the NYSE alias.
      ''' </summary>
      eMB_CBOE = enuNYSE
      ''' <summary>
      ''' eMB_NASDAQ resolves to 2. It is the only eMB_ name whose value matches the base member
      ''' with the same exchange name.
      ''' </summary>
      eMB_NASDAQ = enuNASDAQ
      ''' <summary>
      ''' eMB_NYSE resolves to 3, the value of enuAMEX, while the NYSE alias below resolves to 1.
      ''' The two NYSE-named members are therefore not equal, and code that passes or compares them
      ''' must use the numbering it expects.
      ''' </summary>
      eMB_NYSE = enuAMEX
      ''' <summary>
      ''' NYSE resolves to 1, the same as enuNYSE and eMB_CBOE.
      ''' </summary>
      NYSE = enuNYSE
   End Enum

   ''' <summary>
   ''' Five plain values with no aliases, enuRecent 0 through enuFirst 4. A default-initialized
   ''' variable of this type is enuRecent.
   ''' </summary>
   Public Enum enuDynamicTrendMethod
      enuRecent
      enuChange
      enuAverage
      enuMedian
      enuFirst
   End Enum
#End Region

   ''' <summary>
   ''' Each subclass supplies this read-only Integer, and the base class stores no value for it.
   ''' </summary>
   Public MustOverride ReadOnly Property CustomerNumber() As Integer Implements INSIndicatorLib.CustomerNumber
   ''' <summary>
   ''' Shows the usual shape: lStartRec and lNumRec select the records, and the four input series
   ''' come in ByRef. afAccumDist receives the results, and the Boolean reports success as each
   ''' implementation defines it. Because the output is ByRef, an implementation may ReDim or
   ''' replace the caller's array, and the caller sees the new array.
   ''' </summary>
   Public MustOverride Function indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afAccumDist() As Single) As Boolean Implements INSIndicatorLib.indAccumDist
   ''' <summary>
   ''' Takes open, high, low and close plus lPeriod and fLimitMove. indSwingIndex takes the same
   ''' series and fLimitMove without lPeriod.
   ''' </summary>
   Public MustOverride Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean Implements INSIndicatorLib.indAccumulationSwingIndex
   ''' <summary>
   ''' Fills four outputs in one call: afADX, afADXR, afPlusDIp and afMinusDIp.
   ''' indDirectionalIndexPlus and indDirectionalIndexMinus each return one side only, and they take
   ''' an end record rather than a count.
   ''' </summary>
   Public MustOverride Function indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, ByRef afMinusDIp() As Single) As Boolean Implements INSIndicatorLib.indADX
   ''' <summary>
   ''' Produces three outputs from one input series and one lPeriod: afAroonUp, afAroonDown and
   ''' afAroonOsc.
   ''' </summary>
   Public MustOverride Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean Implements INSIndicatorLib.indAroonOscillator
   Public MustOverride Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean Implements INSIndicatorLib.indBalanceOfPower
   Public MustOverride Function indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBearPower() As Single) As Boolean Implements INSIndicatorLib.indBearPower
   ''' <summary>
   ''' nPeriods comes before the arrays here, unlike most members. afTargetClose and
   ''' afReferenceClose are the same pair of input names that indRelativeStrength and
   ''' indCorrelationNormalized take, and afBeta is the output.
   ''' </summary>
   Public MustOverride Function indBeta(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean Implements INSIndicatorLib.indBeta
   ''' <summary>
   ''' Fills four generic outputs, afDest1 to afDest4. The signature does not say which result goes
   ''' in which array, so callers must follow the order of the implementing subclass.
   ''' </summary>
   Public MustOverride Function indBollingerBands(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean Implements INSIndicatorLib.indBollingerBands
   Public MustOverride Function indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBullPower() As Single) As Boolean Implements INSIndicatorLib.indBullPower
   Public MustOverride Function indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afCCI() As Single) As Boolean Implements INSIndicatorLib.indCCI
   ''' <summary>
   ''' Takes the same series as indCCI and writes the same output name, afCCI. Only the period
   ''' parameter's name and the prefixes of the record arguments differ.
   ''' </summary>
   Public MustOverride Function indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean Implements INSIndicatorLib.indCCIDalriza
   Public MustOverride Function indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afChaikinOsc() As Single) As Boolean Implements INSIndicatorLib.indChaikinOsc
   Public MustOverride Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean Implements INSIndicatorLib.indChaikinVolatility
   Public MustOverride Function indChoppiness(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afChoppiness() As Single) As Boolean Implements INSIndicatorLib.indChoppiness
   ''' <summary>
   ''' Mixes two Double inputs, dMargin and dPriceFactor, with a Single fCommision and nPeriods, and
   ''' writes afCommSelIndex.
   ''' </summary>
   Public MustOverride Function indCommoditySelectionIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal nPeriods As Integer, ByVal fCommision As Single, ByRef afCommSelIndex() As Single) As Boolean Implements INSIndicatorLib.indCommoditySelectionIndex
   Public MustOverride Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean Implements INSIndicatorLib.indDetrendedPriceOscillator
   ''' <summary>
   ''' Takes close before high and low, while indDonchianChannels takes only high and low. Both
   ''' accept nOffset alongside nPeriods.
   ''' </summary>
   Public MustOverride Function indDonchianChannelDirection(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByRef afDirection() As Single) As Boolean Implements INSIndicatorLib.indDonchianChannelDirection
   ''' <summary>
   ''' Writes two outputs, afHighResult and afLowResult, with the same output names and order as
   ''' indPriceEnvelopes.
   ''' </summary>
   Public MustOverride Function indDonchianChannels(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean Implements INSIndicatorLib.indDonchianChannels
   Public MustOverride Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean Implements INSIndicatorLib.indEaseOfMovement
   Public MustOverride Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean Implements INSIndicatorLib.indExpMovAvg
   ''' <summary>
   ''' anPeaks and anValleys are Integer arrays of the same type that indZigZag and indZigZagOld
   ''' return through their own anPeaks and anValleys. The five Single outputs follow them, from
   ''' afUpperLevel through afFiveEights.
   ''' </summary>
   Public MustOverride Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean Implements INSIndicatorLib.indFibonacciRetracements
   Public MustOverride Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean Implements INSIndicatorLib.indForceIndex
   Public MustOverride Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean Implements INSIndicatorLib.indHighestHigh
   ''' <summary>
   ''' Takes only a close series and has no period argument, so the caller cannot choose a window
   ''' length through this call.
   ''' </summary>
   Public MustOverride Function indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afHistoricalVolatility() As Single) As Boolean Implements INSIndicatorLib.indHistoricalVolatility
   ''' <summary>
   ''' Takes four price series, nPeriods, fValue with an enuPriceUnit, nATRPeriods and two Boolean
   ''' flags for up and down gaps, and writes afCount. The signature accepts False for both flags,
   ''' and what that yields is up to the implementation.
   ''' </summary>
   Public MustOverride Function indGapCounter(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean Implements INSIndicatorLib.indGapCounter
   ''' <summary>
   ''' nStdDevs is an Integer, unlike the Single fDeviations of indBollingerBands, so a fractional
   ''' count cannot be passed here. nRVIPeriods and nMovAvgPeriods are separate lengths.
   ''' </summary>
   Public MustOverride Function indInertia(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, ByVal nMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean Implements INSIndicatorLib.indInertia
   ''' <summary>
   ''' Takes one lPeriod and writes afKeltnerChUp and afKeltnerChDown.
   ''' </summary>
   Public MustOverride Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean Implements INSIndicatorLib.indKeltnerChannel
   ''' <summary>
   ''' Adds lATRPeriods and a Single fWidth to the indKeltnerChannel inputs and writes the same two
   ''' output names.
   ''' </summary>
   Public MustOverride Function indKeltnerChannelClassic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lATRPeriods As Integer, ByVal fWidth As Single, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean Implements INSIndicatorLib.indKeltnerChannelClassic
   Public MustOverride Function indLinearRegressionCurve(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionCurve
   ''' <summary>
   ''' Its output is named afLinRegCurve, as in indLinearRegressionCurve, and its period argument is
   ''' lPeriods while the record arguments use the n prefix.
   ''' </summary>
   Public MustOverride Function indLinearRegressionLine(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionLine
   Public MustOverride Function indLinearRegressionMovingAverage(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionMovingAverage
   ''' <summary>
   ''' Takes three lengths, nPeriods plus nMAPeriods1 and nMAPeriods2, and writes one histogram
   ''' array.
   ''' </summary>
   Public MustOverride Function indLinearRegressionSlopeHistogram(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionSlopeHistogram
   Public MustOverride Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean Implements INSIndicatorLib.indLowestLow
   ''' <summary>
   ''' The single input is named afHigh, but the signature accepts any Single series. lPeriod1 and
   ''' lPeriod2 are the two lengths, and indMACDHistogram adds lPeriod3.
   ''' </summary>
   Public MustOverride Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afMACD() As Single) As Boolean Implements INSIndicatorLib.indMACD
   Public MustOverride Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean Implements INSIndicatorLib.indMACDHistogram
   Public MustOverride Function indMarketFacilitationIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean Implements INSIndicatorLib.indMarketFacilitationIndex
   Public MustOverride Function indMassIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nMAPeriods As Integer, ByVal nMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean Implements INSIndicatorLib.indMassIndex
   ''' <summary>
   ''' Returns a Single directly instead of a Boolean with an output array. indMin has the same
   ''' shape.
   ''' </summary>
   Public MustOverride Function indMax(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single Implements INSIndicatorLib.indMax
   ''' <summary>
   ''' Takes two input arrays and returns a Single array as the function result instead of filling a
   ''' ByRef output. indMinArray mirrors this shape.
   ''' </summary>
   Public MustOverride Function indMaxArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single() Implements INSIndicatorLib.indMaxArray
   ''' <summary>
   ''' Pairs lStartRec with nNumRec and adds lLookBack beside lPeriod, writing afMAXOverCountValues.
   ''' </summary>
   Public MustOverride Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean Implements INSIndicatorLib.indMACrossOverCount
   ''' <summary>
   ''' Puts nPeriods before the data and returns the result array instead of filling an output.
   ''' afValues is its only array, and since it is ByRef an implementation could reassign it.
   ''' </summary>
   Public MustOverride Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afValues() As Single) As Single() Implements INSIndicatorLib.indMovingMaximum
   Public MustOverride Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean Implements INSIndicatorLib.indMedianPrice
   Public MustOverride Function indMin(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single Implements INSIndicatorLib.indMin
   Public MustOverride Function indMinArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single() Implements INSIndicatorLib.indMinArray
   ''' <summary>
   ''' Mirrors indMovingMaximum: period first, one ByRef input, and a returned Single array.
   ''' </summary>
   Public MustOverride Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afValues() As Single) As Single() Implements INSIndicatorLib.indMovingMinimum
   Public MustOverride Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afMomentum() As Single) As Boolean Implements INSIndicatorLib.indMomentum
   Public MustOverride Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByRef afMOneyFlow() As Single) As Boolean Implements INSIndicatorLib.indMoneyFlowIndex
   ''' <summary>
   ''' Takes three period lengths, nFastPeriods, nSlowPeriods and nEffPeriods, over one price
   ''' series.
   ''' </summary>
   Public MustOverride Function indMovingAverageAdaptive(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afPrice() As Single, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer, ByVal nEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean Implements INSIndicatorLib.indMovingAverageAdaptive
   ''' <summary>
   ''' fPctAbove and fPctBelow are separate values, so the two envelope sides can differ.
   ''' indPriceEnvelopes takes a single fPercent.
   ''' </summary>
   Public MustOverride Function indMovingAverageEnvelope(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nMAPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean Implements INSIndicatorLib.indMovingAverageEnvelope
   Public MustOverride Function indMovingSum(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afMovingSum() As Single) As Boolean Implements INSIndicatorLib.indMovingSum
   Public MustOverride Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean Implements INSIndicatorLib.indNegVolumeIndex
   ''' <summary>
   ''' The output is named afNegVolume, and indPosVolumeIndexExp uses the same name for its own
   ''' output.
   ''' </summary>
   Public MustOverride Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean Implements INSIndicatorLib.indNegVolumeIndexExp
   Public MustOverride Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOBVolume() As Single) As Boolean Implements INSIndicatorLib.indOnBalanceVol
   ''' <summary>
   ''' fSARStep and fSARMax are Single parameters that follow the three price series.
   ''' </summary>
   Public MustOverride Function indParabolicSAR(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean Implements INSIndicatorLib.indParabolicSAR
   Public MustOverride Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean Implements INSIndicatorLib.indPercentageVolumeOscillator
   Public MustOverride Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean Implements INSIndicatorLib.indPosVolumeIndex
   ''' <summary>
   ''' Its output is also named afNegVolume, so the parameter name does not tell this result apart
   ''' from indNegVolumeIndexExp.
   ''' </summary>
   Public MustOverride Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean Implements INSIndicatorLib.indPosVolumeIndexExp
   Public MustOverride Function indPriceEnvelopes(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean Implements INSIndicatorLib.indPriceEnvelopes
   Public MustOverride Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodsShort As Integer, ByVal lPeriodsLong As Integer, ByRef afPriceOscillator() As Single) As Boolean Implements INSIndicatorLib.indPriceOscillator
   Public MustOverride Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afROC() As Single) As Boolean Implements INSIndicatorLib.indPriceRateOfChange
   ''' <summary>
   ''' nLBMin and nLBMax bound a range of look-back values, and three outputs are written:
   ''' afRWIHigh, afRWILow and afRWISum.
   ''' </summary>
   Public MustOverride Function indRandomWalk(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nLBMin As Integer, ByVal nLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean Implements INSIndicatorLib.indRandomWalk
   ''' <summary>
   ''' anTBO is an Integer array passed before the close series. The two outputs are afSlope and
   ''' afIntercept.
   ''' </summary>
   Public MustOverride Function indLeastSquaresFit(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anTBO() As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean Implements INSIndicatorLib.indLeastSquaresFit
   ''' <summary>
   ''' nPeriods and an enuUnitType come before the two input arrays, and afRelativeStrength is
   ''' written last.
   ''' </summary>
   Public MustOverride Function indRelativeStrength(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean Implements INSIndicatorLib.indRelativeStrength
   ''' <summary>
   ''' Takes two lengths, lPeriods and lStdDevPeriods, over one close series.
   ''' </summary>
   Public MustOverride Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean Implements INSIndicatorLib.indRelativeVolatilityIndex
   Public MustOverride Function indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afRSI() As Single) As Boolean Implements INSIndicatorLib.indRelStrengthIndex
   Public MustOverride Function indRunningAveragePrice(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean Implements INSIndicatorLib.indRunningAveragePrice
   Public MustOverride Function indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afMovAvg() As Single) As Boolean Implements INSIndicatorLib.indSimpleMovAvg
   ''' <summary>
   ''' Writes three outputs in the order afLower, afMid and afUpper, driven by nLRPeriods,
   ''' nSmoothingPeriods and nOffset.
   ''' </summary>
   Public MustOverride Function indStandardErrorBands(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afPrice() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean Implements INSIndicatorLib.indStandardErrorBands
   ''' <summary>
   ''' indStdDev and indStdDevSample have identical signatures and even the same output name,
   ''' afStdDev. A call compiles against either, so a swap between them is invisible to the
   ''' compiler.
   ''' </summary>
   Public MustOverride Function indStdDev(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean Implements INSIndicatorLib.indStdDev
   Public MustOverride Function indStdDevSample(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean Implements INSIndicatorLib.indStdDevSample
   Public MustOverride Function indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdErr() As Single) As Boolean Implements INSIndicatorLib.indStdErrReg
   ''' <summary>
   ''' Three lengths, lPeriodK, lPeriodKslow and lPeriodD, feed two outputs, afKPerc and afDPerc.
   ''' </summary>
   Public MustOverride Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKslow As Integer, ByVal lPeriodD As Integer, ByRef afKPerc() As Single, ByRef afDPerc() As Single) As Boolean Implements INSIndicatorLib.indStochastic
   Public MustOverride Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean Implements INSIndicatorLib.indSwingIndex
   ''' <summary>
   ''' Takes lPeriod1 and lPeriod2 over high, low and close, and writes afTCI.
   ''' </summary>
   Public MustOverride Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean Implements INSIndicatorLib.indTradingChannelIndex
   Public MustOverride Function indTradingRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean Implements INSIndicatorLib.indTradingRange
   ''' <summary>
   ''' Like indTradingRange, but it also takes afClose. Both write an output named afTradingRange.
   ''' </summary>
   Public MustOverride Function indTradingRangeToClose(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean Implements INSIndicatorLib.indTradingRangeToClose
   Public MustOverride Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean Implements INSIndicatorLib.indTrendIntensityIndex
   Public MustOverride Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean Implements INSIndicatorLib.indTriangularMovingAverage
   Public MustOverride Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrix() As Single) As Boolean Implements INSIndicatorLib.indTrix
   Public MustOverride Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrixMomentum() As Single) As Boolean Implements INSIndicatorLib.indTrixMomentum
   Public MustOverride Function indTrueRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean Implements INSIndicatorLib.indTrueRange
   Public MustOverride Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean Implements INSIndicatorLib.indTypicalPrice
   ''' <summary>
   ''' Takes three lengths over high, low and close, and writes one afUltimateOsc array.
   ''' </summary>
   Public MustOverride Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean Implements INSIndicatorLib.indUltimateOscillator
   Public MustOverride Function indVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afVariance() As Single) As Boolean Implements INSIndicatorLib.indVariance
   ''' <summary>
   ''' Both data arrays are ByVal here and in the two correlation members. An implementation
   ''' therefore cannot make the caller's variable point to another array, though it can still
   ''' change the elements. The output stays ByRef.
   ''' </summary>
   Public MustOverride Function indCoVariance(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afCoVariance() As Single) As Boolean Implements INSIndicatorLib.indCoVariance
   Public MustOverride Function indCorrelation(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean Implements INSIndicatorLib.indCorrelation
   ''' <summary>
   ''' Takes the same parameter shape as indCorrelation but uses the target and reference names seen
   ''' in indBeta.
   ''' </summary>
   Public MustOverride Function indCorrelationNormalized(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afTargetClose() As Single, ByVal afReferenceClose() As Single, ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean Implements INSIndicatorLib.indCorrelationNormalized
   Public MustOverride Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean Implements INSIndicatorLib.indVerticalHorizontalFilter
   ''' <summary>
   ''' lType is a plain Integer rather than an enum, so its valid values are whatever the
   ''' implementation accepts. It takes all five series plus lPeriods.
   ''' </summary>
   Public MustOverride Function indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afVolAccumulation() As Single) As Boolean Implements INSIndicatorLib.indVolAccumulation
   ''' <summary>
   ''' Takes two lengths, lPeriodsATR and lPeriodsMedian, over open, high, low and close.
   ''' </summary>
   Public MustOverride Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean Implements INSIndicatorLib.indVolatilityBreakout
   ''' <summary>
   ''' Writes three outputs, afUpper, afLower and afRange, from lPeriods and a Single fRange.
   ''' </summary>
   Public MustOverride Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean Implements INSIndicatorLib.indVolatilityBreakoutRange
   Public MustOverride Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean Implements INSIndicatorLib.indVolatilityPriceRatio
   Public MustOverride Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean Implements INSIndicatorLib.indVolatilityRatio
   ''' <summary>
   ''' The output of this volume oscillator is named afVariance, the same name that indVariance
   ''' uses.
   ''' </summary>
   Public MustOverride Function indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afVariance() As Single) As Boolean Implements INSIndicatorLib.indVolOsc
   Public MustOverride Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean Implements INSIndicatorLib.indVolumePriceTrend
   Public MustOverride Function indWeightedClose(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean Implements INSIndicatorLib.indWeightedClose
   Public MustOverride Function indWeightedMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afWeightedMovAvg() As Single) As Boolean Implements INSIndicatorLib.indWeightedMovAvg
   Public MustOverride Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean Implements INSIndicatorLib.indWildersVolatility
   Public MustOverride Function indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWILLR() As Single) As Boolean Implements INSIndicatorLib.indWillR
   Public MustOverride Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean Implements INSIndicatorLib.indZeroLagExponentialMovingAverage
   ''' <summary>
   ''' Takes high and low ByVal with nPeriods, while indZigZagOld takes them ByRef with a
   ''' percentage. Both return peak and valley positions through ByRef Integer arrays.
   ''' </summary>
   Public MustOverride Function indZigZag(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean Implements INSIndicatorLib.indZigZag
   Public MustOverride Function indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean Implements INSIndicatorLib.indZigZagOld
   ''' <summary>
   ''' nPeriods comes before the data, and two outputs are written, afSlope and afLinRegression.
   ''' </summary>
   Public MustOverride Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afData() As Single, ByRef afSlope() As Single, ByRef afLinRegression() As Single) As Boolean Implements INSIndicatorLib.indLinearRegressionSlope
   ''' <summary>
   ''' nPeriods comes before the four series, and afChaikinMoney is written last.
   ''' </summary>
   Public MustOverride Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean Implements INSIndicatorLib.indChaikinMoneyFlow
   ''' <summary>
   ''' From here through indLog10 the second argument is lEndRec, an end record, rather than the
   ''' record count the earlier members take. Passing a count from the other convention would mean
   ''' something different here, so do not mix the two.
   ''' </summary>
   Public MustOverride Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean Implements INSIndicatorLib.indChandeMomentumOscillator
   Public MustOverride Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean Implements INSIndicatorLib.indDirectionalIndexMinus
   Public MustOverride Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean Implements INSIndicatorLib.indDirectionalIndexPlus
   ''' <summary>
   ''' Takes two lengths and writes two outputs, afForecastOscillator and afTrigger.
   ''' </summary>
   Public MustOverride Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean Implements INSIndicatorLib.indForecastOscillator
   ''' <summary>
   ''' Takes four series and one lPeriods, and writes afKlingerOscillator together with afTrigger.
   ''' </summary>
   Public MustOverride Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean Implements INSIndicatorLib.indKlingerOscillator
   Public MustOverride Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean Implements INSIndicatorLib.indTimeSeriesForecast
   ''' <summary>
   ''' Takes lPeriods, while indCumulativeSum below has no period argument.
   ''' </summary>
   Public MustOverride Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean Implements INSIndicatorLib.indSummation
   Public MustOverride Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean Implements INSIndicatorLib.indCumulativeSum
   Public MustOverride Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean Implements INSIndicatorLib.indFracPortion
   ''' <summary>
   ''' The only member in this group whose output is an Integer array, anInteger, rather than
   ''' Single.
   ''' </summary>
   Public MustOverride Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean Implements INSIndicatorLib.indInteger
   Public MustOverride Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean Implements INSIndicatorLib.indLog
   Public MustOverride Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean Implements INSIndicatorLib.indAbsoluteValue
   Public MustOverride Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean Implements INSIndicatorLib.indExponential
   ''' <summary>
   ''' dblPow is a Double that comes before the data array, and afResult receives the output.
   ''' </summary>
   Public MustOverride Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean Implements INSIndicatorLib.indRaiseToPower
   Public MustOverride Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean Implements INSIndicatorLib.indRoundTheArray
   ''' <summary>
   ''' Takes lPeriods before the data, like indSummation, and writes afMid.
   ''' </summary>
   Public MustOverride Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean Implements INSIndicatorLib.indMidPoint
   Public MustOverride Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean Implements INSIndicatorLib.indNegateTheArray
   Public MustOverride Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean Implements INSIndicatorLib.indSquareRoot
   Public MustOverride Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean Implements INSIndicatorLib.indSine
   Public MustOverride Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean Implements INSIndicatorLib.indCoSine
   Public MustOverride Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean Implements INSIndicatorLib.indTan
   ''' <summary>
   ''' indAddArrays through indRemainder share one shape: two ByRef inputs and one ByRef output over
   ''' a start record and an end record. Only the member name tells them apart.
   ''' </summary>
   Public MustOverride Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean Implements INSIndicatorLib.indAddArrays
   Public MustOverride Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean Implements INSIndicatorLib.indSubtractArrays
   Public MustOverride Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean Implements INSIndicatorLib.indMultiplyArrays
   Public MustOverride Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean Implements INSIndicatorLib.indDivideArrays
   Public MustOverride Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean Implements INSIndicatorLib.indRemainder
   ''' <summary>
   ''' nType is a plain Integer without an enum, and it comes after nPeriods and before the data.
   ''' </summary>
   Public MustOverride Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal nPeriods As Integer, ByVal nType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean Implements INSIndicatorLib.indMode
   Public MustOverride Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean Implements INSIndicatorLib.indACoSine
   Public MustOverride Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean Implements INSIndicatorLib.indASine
   Public MustOverride Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean Implements INSIndicatorLib.indATan
   ''' <summary>
   ''' Takes two input arrays in the order afData1, afData2, unlike the one-input trigonometric
   ''' members around it.
   ''' </summary>
   Public MustOverride Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean Implements INSIndicatorLib.indATan2
   Public MustOverride Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean Implements INSIndicatorLib.indCoSineH
   Public MustOverride Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean Implements INSIndicatorLib.indSineH
   Public MustOverride Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean Implements INSIndicatorLib.indTanH
   Public MustOverride Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean Implements INSIndicatorLib.indLog10
   ''' <summary>
   ''' Works from a CNSDPBase data provider with no record range, so which records are read is
   ''' decided by the implementation and the provider.
   ''' </summary>
   Public MustOverride Function indR2VRatio(ByVal oDP As CNSDPBase, ByVal nPeriods As Integer, ByRef afR2V() As Single) As Boolean Implements INSIndicatorLib.indR2VRatio
   ''' <summary>
   ''' The indicator and exchange arguments are typed with the nested enums, so any alias in them is
   ''' accepted. Besides afIndicator, nOffSet and nNumRec are ByRef and can report back where the
   ''' data starts and how many records were produced.
   ''' </summary>
   Public MustOverride Function indMarketBreadth(ByVal nMarketBreadth As enuMarketBreadthIndicator, ByVal nExchange As enuMarketBreadthExchange, ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByRef nOffSet As Integer, ByRef nNumRec As Integer) As Boolean Implements INSIndicatorLib.indMarketBreadth
   ''' <summary>
   ''' afTPOPriceScale is ByVal input with the same type as the ByRef output of indMoneyZoneScale.
   ''' The value-area low, point of control and value-area high come back both as prices and as
   ''' indexes.
   ''' </summary>
   Public MustOverride Function indMoneyZoneData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOCount() As Single, ByRef fValueAreaLow As Single, ByRef fPointOfControl As Single, ByRef fValueAreaHigh As Single, ByRef nValueAreaLowIndex As Integer, ByRef nPOCIndex As Integer, ByRef nValueAreaHighIndex As Integer) As Boolean Implements INSIndicatorLib.indMoneyZoneData
   ''' <summary>
   ''' Takes the same price scale as indMoneyZoneData and returns per-level volume in afTPOVolume.
   ''' The maximum volume, its price and its index come back through ByRef scalars.
   ''' </summary>
   Public MustOverride Function indMoneyZoneVolumeData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afTPOPriceScale() As Single, ByRef afTPOVolume() As Single, ByRef fMaxVolumePrice As Single, ByRef nMVIndex As Integer, ByRef fMaxVolume As Single) As Boolean Implements INSIndicatorLib.indMoneyZoneVolumeData
   ''' <summary>
   ''' Produces afTPOPriceScale from a record range, an fTPOIncrement and an enuMoneyZoneUnit. That
   ''' array has the type that indMoneyZoneData and indMoneyZoneVolumeData take as input.
   ''' </summary>
   Public MustOverride Function indMoneyZoneScale(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fTPOIncrement As Single, ByVal nUnit As enuMoneyZoneUnit, ByRef afTPOPriceScale() As Single) As Boolean Implements INSIndicatorLib.indMoneyZoneScale
   ''' <summary>
   ''' A Sub that returns its result only through ByRef nStartRec and nEndRec. It takes a COTDPBase,
   ''' while the other Money Zone members take a CNSDPBase.
   ''' </summary>
   Public MustOverride Sub indDetermineMoneyZoneRecordRange(ByVal oDP As COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByRef nStartRec As Integer, ByRef nEndRec As Integer) Implements INSIndicatorLib.indDetermineMoneyZoneRecordRange
   ''' <summary>
   ''' Adds an enuMoneyZoneBoundaries argument to the inputs of indDetermineMoneyZoneRecordRange and
   ''' returns the range the same way.
   ''' </summary>
   Public MustOverride Sub indDetermineMoneyZoneRecordRange2(ByVal oDP As COTDPBase, ByVal nLookback As Integer, ByVal nHistorical As enuMoneyZoneHistorical, ByVal nNumRec As Integer, ByVal nBoundary As enuMoneyZoneBoundaries, ByRef nStartRec As Integer, ByRef nEndRec As Integer) Implements INSIndicatorLib.indDetermineMoneyZoneRecordRange2

   ''' <summary>
   ''' Every pivot-state parameter here is ByRef except PivotCount and nStart, so the caller's
   ''' variables receive whatever state an implementation sets up. The same state names and types
   ''' reappear in indWTPivots.
   ''' </summary>
   Public MustOverride Function indInitializeWTPivots(ByRef afHigh() As Single, _
                                                      ByRef afLow() As Single, _
                                                      ByRef afClose() As Single, _
                                                      ByRef nPivotType As Integer, _
                                                      ByRef fNewPivot As Single, _
                                                      ByRef nNewPivotBar As Integer, _
                                                      ByRef anLowBar() As Integer, _
                                                      ByRef afLowPivot() As Single, _
                                                      ByRef anHighBar() As Integer, _
                                                      ByRef afHighPivot() As Single, _
                                                      ByRef bSignalOK As Boolean, _
                                                      ByVal PivotCount As Integer, _
                                                      ByVal nStart As Integer) As Boolean Implements INSIndicatorLib.indInitializeWTPivots


   ''' <summary>
   ''' Takes one bar's fHigh, fLow and fClose with nRec and fPivotSense. It shares the ByRef pivot
   ''' state of indInitializeWTPivots and adds afMeasure and afATR as ByRef arrays.
   ''' </summary>
   Public MustOverride Function indWTPivots(ByVal fHigh As Single,
                             ByVal fLow As Single,
                             ByVal fClose As Single,
                             ByRef afMeasure() As Single,
                             ByVal nRec As Integer,
                             ByRef nPivotType As Integer,
                             ByRef fNewPivot As Single,
                             ByRef nNewPivotBar As Integer,
                             ByRef anLowBar() As Integer,
                             ByRef afLowPivot() As Single,
                             ByRef anHighBar() As Integer,
                             ByRef afHighPivot() As Single,
                             ByVal fPivotSense As Single,
                             ByRef bSignalOK As Boolean,
                            ByRef afATR() As Single) As Boolean Implements INSIndicatorLib.indWTPivots


   ''' <summary>
   ''' Has the same parameters as indWTPivots except afATR, with the pivot state again passed ByRef.
   ''' </summary>
   Public MustOverride Function indPercentPivots(ByVal fHigh As Single,
                              ByVal fLow As Single,
                              ByVal fClose As Single,
                              ByRef afMeasure() As Single,
                              ByVal nRec As Integer,
                              ByRef nPivotType As Integer,
                              ByRef fNewPivot As Single,
                              ByRef nNewPivotBar As Integer,
                              ByRef anLowBar() As Integer,
                              ByRef afLowPivot() As Single,
                              ByRef anHighBar() As Integer,
                              ByRef afHighPivot() As Single,
                              ByVal fPivotSense As Single,
                              ByRef bSignalOK As Boolean) As Boolean Implements INSIndicatorLib.indPercentPivots

   ''' <summary>
   ''' Takes a data provider and a ByVal data array. Its scaling is set by bAutomaticScaling,
   ''' nAutomaticBars and the minimum and maximum scale values, and afTSI receives the output.
   ''' </summary>
   Public MustOverride Function indTSA(ByVal oDP As CNSDPBase, _
                                       ByVal afData() As Single, _
                                       ByVal nPeriodicity As Integer, _
                                       ByVal nSegments As Integer, _
                                       ByVal nMethod As Integer, _
                                       ByVal bAutomaticScaling As Boolean, _
                                       ByVal nAutomaticBars As Integer, _
                                       ByVal fMinimumScale As Single, _
                                       ByVal fMaximumScale As Single, _
                                       ByVal nSegmentsBack As Integer, _
                                       ByRef afTSI() As Single) As Boolean Implements INSIndicatorLib.indTSA


   ''' <summary>
   ''' nPeriods comes first and nNumRec after the three ByVal price arrays. The three ByRef outputs
   ''' are afIndicator plus parallel Integer arrays of pivot records and directions.
   ''' </summary>
   Public MustOverride Function indGuppyCBL(ByVal nPeriods As Integer,
                             ByVal afClose() As Single,
                             ByVal afHigh() As Single,
                             ByVal afLow() As Single,
                             ByVal nNumRec As Integer,
                             ByRef afIndicator As Single(),
                             ByRef anPivotRec As Integer(),
                             ByRef anPivotDir As Integer()) As Boolean Implements INSIndicatorLib.indGuppyCBL


   ''' <summary>
   ''' Takes one data series and writes afCAR. indMaxDrawDown and indCalmar below share this exact
   ''' shape.
   ''' </summary>
   Public MustOverride Function indCAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afCAR() As Single) As Boolean Implements INSIndicatorLib.indCAR


   Public MustOverride Function indMaxDrawDown(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afMaxDrawDown() As Single) As Boolean Implements INSIndicatorLib.indMaxDrawDown


   Public MustOverride Function indCalmar(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afCalmar() As Single) As Boolean Implements INSIndicatorLib.indCalmar


   ''' <summary>
   ''' Takes a data series and a volume series with nPeriods, and writes afValues.
   ''' </summary>
   Public MustOverride Function indCalculateMoneyFlow(ByVal lStartRec As Integer,
                                     ByVal lNumRec As Integer,
                                     ByRef afData() As Single,
                                     ByRef afVolume() As Single,
                                     ByVal nPeriods As Integer,
                                     ByRef afValues() As Single) As Boolean Implements INSIndicatorLib.indCalculateMoneyFlow

   ''' <summary>
   ''' Takes a data provider, a record range, a scan name as a String and nPeriods, and writes
   ''' afValues.
   ''' </summary>
   Public MustOverride Function indScanCount(ByVal oDP As CNSDPBase,
                              ByVal lStartRec As Integer,
                              ByVal lNumRec As Integer,
                              ByVal sScanName As String,
                              ByVal nPeriods As Integer,
                              ByRef afValues() As Single) As Boolean Implements INSIndicatorLib.indScanCount

End Class
