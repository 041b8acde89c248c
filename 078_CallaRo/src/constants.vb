''' <summary>
''' Shared enumerations for plots, symbol attributes, text alignment, statistics, neural network
''' fields, drawing modes, Fibonacci levels, portfolio and backtest slots, and other settings.
''' Members without an explicit value count up from zero or from the previous member. Several enums
''' end with a marker whose value equals the count of members before it, such as enuCPTypeEnd = 4 or
''' enumNumBtest = 7. In enuPlot the values are explicit: enuPlotOscC and enuPlotLastChart share 20,
''' and 12, 13, 19 and 21 to 23 are unused.
''' </summary>
Public Enum enuPlot
    enuPlotPrice = 0
    enuPlotVolume = 1
    enuPlotOscillator = 2
    enuPlotIndicator = 3
    enuPlotVoHigh = 4
    enuPlotVoLow = 5
    enuPlotVoOpen = 6
    enuPlotVoClose = 7
    enuPlotVoVol = 8
    enuPlotVoOpenInt = 9
    enuPlotNews = 10
    enuPlotVBand = 11
    enuPlotOscA = 14
    enuPlotOscB = 15
    enuPlotOscC = 20
    enuPlotLastChart = 20
    enuPlotComboA = 16
    enuPlotFundamental = 17
    enuPlotUserZone = 18
    enuPlotStudy = 24
    enuPlotChild = 25
End Enum
''' <summary>
''' Shift and Ctrl are separate bits, so both together give 1 Or 2 = 3.
''' </summary>
Public Enum enuKeyCodes
    enuKeyShift = 1
    enuKeyCtrl = 2
End Enum
''' <summary>
''' Each member is a distinct power of two from 1 to 2048, so attributes combine with Or and are
''' tested with And. For example, enuSymbolAnalyze Or enuSymbolSignal gives 10, and 10 And
''' enuSymbolPattern gives 0.
''' </summary>
Public Enum enumSymbolAttribute
    enuSymbolDisable = 1
    enuSymbolAnalyze = 2
    enuSymbolPattern = 4
    enuSymbolSignal = 8
    enuSymbolEquities = 16
    enuSymbolForex = 32
    enuSymbolFutures = 64
    enuSymbolCommodities = 128
    enuNewsSymbolCompany = 256
    enuNewsSymbolCountry = 512
    enuSymbolStocks = 1024
    enuSymbolIndexes = 2048
End Enum
''' <summary>
''' The two values are distinct bits, so EOD Or IntraDay gives 3.
''' </summary>
Public Enum enumSymbolTF
    enuTimeFrameEOD = 1
    enuTimeFrameIntraDay = 2
End Enum
Public Enum enumTradeScopeAttrib
    enumDisplayTraderScopes = 0
    enumDisplayImportProfile = 1
    enumDisplayMarketScan = 2
End Enum
''' <summary>
''' Left, Right and Center are the bits 4, 16 and 32, none of which overlaps the mask value 3.
''' </summary>
Public Enum enumTextAlignConstants
    efTextAlignMask = 3
    efTextAlignLeft = 4
    efTextAlignCenter = 32
    efTextAlignRight = 16
End Enum
''' <summary>
''' Both values have the sign bit set, so they are negative as Integer and stay apart from every
''' zero or positive value.
''' </summary>
Public Enum enumForeGround
    enuUseParentFont = -2147483632
    enuUseParentForeColor = -2147483640
End Enum
''' <summary>
''' The explicit values run from 0 to 34 without a gap, in declaration order.
''' </summary>
Public Enum enumStatsType
    enuStatsTradeHit = 0
    enuStatsTradeMiss = 1
    enuStatsTrade = 2
    enuStatsTradeValue = 3
    enuStatsTradeProbability = 4
    enuStatsTradeExpectedValue = 5
    enuStatsTradeExpectedReturn = 6
    enuStatsTradeExpvalExpreturn = 7
    enuStatsTradePositive = 8
    enuStatsTradeNegative = 9
    enuStatsLongTrade = 10
    enuStatsLongTradeValue = 11
    enuStatsLongTradePositive = 12
    enuStatsLongTradeNegative = 13
    enuStatsShortTrade = 14
    enuStatsShortTradeValue = 15
    enuStatsShortTradePositive = 16
    enuStatsShortTradeNegative = 17
    enuStatsNeutralTrade = 18
    enuStatsNeutralTradeValue = 19
    enuStatsNeutralTradePositive = 20
    enuStatsNeutralTradeNegative = 21
    enuStatsGlobalProfit = 22
    enuStatsGlobalLoss = 23
    enuStatsGlobalProfitOverGlobalLoss = 24
    enuStatsGlobalProfitOverBuyAndHold = 25
    enuStatsGlobalBuyAndHold = 26
    enuStatsGlobalDrawDown = 27
    enuStatsGlobalUtilization = 28
    enuStatsGlobalCashAdded = 29
    enuStatsLastMethodSettings = 30
    enuStatsLastCostumerSummary = 31
    enuStatsCustomerDataItem = 32
    enuStatsLastDetailMethod = 33
    enuStatsEndMethodSettings = 34
End Enum
''' <summary>
''' enumNeuNetFieldEndMarker is 16, the number of field members before it, so 0 to 15 cover the
''' fields.
''' </summary>
Public Enum enumNeuNetFieldType
    enumHiddenLayerNodes = 0
    enumOutputLayerNodes = 1
    enumPeriodTotal = 2
    enumLearningRate = 3
    enumMomentumRate = 4
    enumRMSRequired = 5
    enumWeightStart = 6
    enumWeightEnd = 7
    enumTraining = 8
    enumTrained = 9
    enumTestRMS = 10
    enumVerification = 11
    enumVerified = 12
    enumVerifyRMS = 13
    enumNumberOfOutputs = 14
    enumSigmoid = 15
    enumNeuNetFieldEndMarker = 16
End Enum
''' <summary>
''' enuCPTypeEnd = 4 follows the four types numbered 0 to 3.
''' </summary>
Public Enum enumCPType
    enuCPTypeV = 0
    enuCPTypeH = 1
    enuCPTypeCC = 2
    enuCPTypeCS = 3
    enuCPTypeEnd = 4
End Enum
Public Enum enumAddRemove
    enuRemoveItem = 0
    enuAddItem = 1
    enuChangeItem = 2
End Enum
''' <summary>
''' No values are given, so the members count from 0 and enumMatrixFirstRec is 8.
''' </summary>
Public Enum enumCmd
    enumInitializTest
    enumPreviewInit
    enumGetDPArrays
    enumBeginDirectory
    enumEndDirectory
    enumMatrixInit
    enumMatrixNumRec
    enumMatrixDays
    enumMatrixFirstRec
End Enum
Public Enum enuFillStyle
    enuFSSolid = 0
    enuFSTransparent = 1
    enuFSHorizontalLine = 2
    enuFSVerticalLine = 3
    enuFSUpLigneDiagonal = 4
    enuFSDownLigneDiagonal = 5
    enuFSCrossLine = 6
    enuFSDiagonalCrossLine = 7
End Enum
Public Enum enumDLLValue
    enumDLLAdd
    enumDLLDirectory
End Enum
Public Enum enumDirectory
    enumDelete
    enumSave
    enumLoad
End Enum
Public Enum enumGridItemValue
    enuItemTrack
    enuItemSigAnalysis
    enuItemValueEMA
    enuItemValueRSI
    enuItemValueMACD
    enuItemValueCCI
    enuItemValueADX
    enuItemValueMOM
    enuItemValueSTO
    enuItemValueR2
    enuItemValueDI
    enuItemValueDM
    enuItemValueADO
    enuItemValueSAR
    enuItemValuePPS
    enuItemValueWEpmNet
    enuItemValueWEpmGross
    enuItemValuePEpmNet
    enuItemValuePEpmGross
    enuItemValueIPS
End Enum
Public Enum enumUsageType
    enumWEpmNet
    enumPEpmNet
    enumWEpmGross
    enumPEpmGross
    enumW_Istdev
    enumP_Istdev
End Enum
''' <summary>
''' The members count from 0, so enumFib50 is 1 and enumNextFib is 11, one past enumfib182 at 10.
''' </summary>
Public Enum enumFibanacci
    enumFib32
    enumFib50
    enumfib60
    enumfib68
    enumfib82
    enumFib100
    enumfib136
    enumFib150
    enumfib160
    enumfib168
    enumfib182
    enumNextFib
End Enum
Public Enum enuAutoFibonacciMode
    enuAutoFibonacci
    enuAutoFibonacciV2
End Enum
Public Enum enuFibonacciType
    enuClassicFibonacci
    enuCAPFibonacci
End Enum
''' <summary>
''' enuFibNumNextItem is 16, one past enuFibNum4618 at 15. enuFibNumCapNextItem is set to 79
''' explicitly, leaving 17 to 78 unassigned.
''' </summary>
Public Enum enuSigAnalysisFibNums
    enuFibNum50
    enuFibNum1236
    enuFibNum15
    enuFibNum236
    enuFibNum382
    enuFibNum618
    enuFibNum764
    enuFibNum100
    enuFibNum200
    enuFibNum300
    enuFibNum400
    enuFibNum500
    enuFibNum1618
    enuFibNum2618
    enuFibNum3618
    enuFibNum4618
    enuFibNumNextItem
    enuFibNumCapNextItem = 79
End Enum
''' <summary>
''' enuPCDGraphModeSelection takes 0, and enuPCDGraphModeNextMode is fixed at 999.
''' </summary>
Public Enum enumPCDGraphMode
    enuPCDGraphModeSelection
    enuPCDGraphModeNextMode = 999
End Enum
''' <summary>
''' The explicit values cover 0 to 18 once each. ModeDrawFibanaciFan = 8 is declared before
''' ModeDrawFibanaciTime = 6 and ModeDrawSupportLine = 7, so line order does not give the value.
''' </summary>
Public Enum enumGraphDrawModes
    ModeSelectScroll = 0
    ModeSelectZoom = 1
    ModeDrawLine = 2
    ModeDrawText = 3
    ModeDrawBitmap = 4
    ModeDrawFibanaci = 5
    ModeDrawFibanaciFan = 8
    ModeDrawFibanaciTime = 6
    ModeDrawSupportLine = 7
    ModeDrawVLine = 9
    ModeDrawDrawning = 10
    ModeDrawOHLCText = 11
    ModeDrawTriangle = 12
    ModeDrawRectangle = 13
    ModeDrawPolygon = 14
    ModeDrawEllipse = 15
    ModeDrawArc = 16
    ModeDrawSineWave = 17
    ModeDrawSquare = 18
End Enum
Public Enum enuPriceScalePosition
    enuPriceScalePositionEx
    enuPriceScalePositionSingleRight
    enuPriceScalePositionSingleLeft
End Enum
Public Enum enuTextOrieantation
    enuTxtOriHorizontal = 0
    enuTxtOriVertical = 1
End Enum
Public Enum enumTestRows
    enumTestBuy
    enumTestSell
    enumTestPerformance
    enumTestUtilization
    enumTestDrawDown
    enumTestNumRecs
End Enum
Public Enum enumTestCols
    enumTestBH
    enumTestAvg
    enumTestRange
End Enum
''' <summary>
''' enumEventTypeCnt is 6, one past the six array kinds numbered 0 to 5.
''' </summary>
Public Enum enumEventArray
    enumBarChartArr
    enumLineChartArr
    enumVTLineArr
    enumBarAndLineArr
    enumCompanyKeyed
    enumCountryKeyed
    enumEventTypeCnt
End Enum
Public Enum enumERDataType
    enumSymbolDetailsEx
    enumEODDataEx
    enumIntradayDataEx
End Enum
Public Enum enumChartSettingsType
    enumOTChild
    enumOTChart
End Enum
Public Enum enuChartMouseMode
    enuMouseModeDraw
End Enum
Public Enum enumChartAttributes
    enumChartBeingBuilt
    enumAllowContainorChartUpdate
End Enum
''' <summary>
''' The members count from 0, so enumOTDaily is 0 and enumOTSessiony is 5.
''' </summary>
Public Enum enumChartPeriodicity
    enumOTDaily
    enumOTWeekly
    enumOTMonthly
    enumOTIntraday
    enumOTFiveDays
    enumOTSessiony
End Enum
Public Enum enumChartSettingFlag
    enuGraphSettings = 1
End Enum
Public Enum enumPositioningStats
    enumProfitLoss
    enumFracMisses
    enumFracWins
    enumBuyPrice
    enumSellPrice
    enumDaysPositioned
End Enum
Public Enum enuPVPeriodicity
    enuPVDaily
    enuPVWeekly
    enuPVMonthly
    enu5MinInter
    enu10DayInter
End Enum
''' <summary>
''' enumFibNumCalcInfo is 6, the count of the members 0 to 5 before it.
''' </summary>
Public Enum enumFibCalcInfo
    enumFibLow
    enumFibHigh
    enumFibHighOpen
    enumFibHighClose
    enumFibLowOpen
    enumFibLowClose
    enumFibNumCalcInfo
End Enum
Public Enum enumParishSRType
    enumParishSRPivot
    enumParishSRR1
    enumParishSRR2
    enumParishSRR3
    enumParishSRS1
    enumParishSRS2
    enumParishSRS3
End Enum
''' <summary>
''' enuPSBoth = 3 equals enuPSFib Or enuPSPivots (1 Or 2). enuPS38Days = 4 is a separate bit, so 38
''' days with both gives 7.
''' </summary>
Public Enum enuParishSettings
    enuPSFib = 1
    enuPSPivots = 2
    enuPSBoth = 3
    enuPS38Days = 4
End Enum
Public Enum enumPortfolio
    enumPortCash
    enumPortValue
End Enum
Public Enum enumPortItem
    enumPortSymbol
    enumPortNetProfit
    enumPortGrossLoss
End Enum
''' <summary>
''' The members count from 0 in three blocks of six: long 0 to 5, short 6 to 11 and neutral 12 to
''' 17, each ending in a Last member. Short and neutral list Sell before Buy, so Buy sits at offset
''' 4 in those blocks but at 3 in the long block. Equity, cash and position members follow from 18
''' up to enumPortLastMargin at 29.
''' </summary>
Public Enum enumPortType
    enumPortLongNetProfit
    enumPortLongGrossLoss
    enumPortLongPositioned
    enumPortLongBuy
    enumPortLongSell
    enumPortLastLong
    enumPortShortNetProfit
    enumPortShortGrossLoss
    enumPortShortPositioned
    enumPortShortSell
    enumPortShortBuy
    enumPortLastShort
    enumPortNeutralNetProfit
    enumPortNeutralGrossLoss
    enumPortNeutralPositioned
    enumPortNeutralSell
    enumPortNeutralBuy
    enumPortLastNeutral
    enumPortOpenEquity
    enumPortOpenLongEquity
    enumPortOpenShortEquity
    enumPortCashAvailable
    enumPortCashShare
    enumPortValueAvailable
    enumPortValueShare
    enumPortLongOpenPosition
    enumPortLongClosePosition
    enumPortShortOpenPosition
    enumPortShortClosePosition
    enumPortLastMargin
End Enum
''' <summary>
''' The members count from 0, ending with enumShares at 11.
''' </summary>
Public Enum enumTempPortfolio
    enumNetProfit
    enumGrossLoss
    enumCashAvailable
    enumCashInvested
    enumCashInvestedEx
    enumValueAvailable
    enumValueInvested
    enumValueInvestedEx
    enumOpenEquity
    enumOpenLongEquity
    enumOpenShortEquity
    enumShares
End Enum
Public Enum enumPortOptions
    enumPortNONE
    enumPortSHARES
    enumPortVALUE
End Enum
Public Enum enumStatusLines
    enumStatusSymbol
    enumStatusName
    enumStatusCountry
    enumStatusExchange
    enumStatusAdditional
    enumStatusOpen
    enumStatusHigh
    enumStatusLow
    enumStatusClose
    enumStatusVolume
    enumStatusChange
    enumStatusTime
End Enum
Public Enum enumLegendSignal
    enumLegendShift
    enumLegendStats
    enumLegendPriority
    enumLegendText
    enumLegendValues
    enumLegendID
End Enum
''' <summary>
''' Only the first member has a value, so enumLegendDownArrowScale takes 2.
''' </summary>
Public Enum enumLegendTradeDirection
    enumLegendUpArrowScale = 1
    enumLegendDownArrowScale
End Enum
Public Enum enumMAType
    enumBandSMA
    enumBandSMA2
    enumBandEma
    enumBandEMA2
    enumBandTMA
End Enum
Public Enum enumOSCType
    enumOscEMA
    enumOsc2EMAForce
    enumOSCSma
End Enum
Public Enum enumOSCBandType
    enumOscBandsNone
    enumOscBandsHV
    enumOscBandsBLSM
End Enum
Public Enum enumOscBand2LineType
    enuAshBand
    enuBandWidthOscillator
    enuBollingerBand
    enuDMA
    enuEnvelope
    enuIntradayMomentum
    enumBandLine2Candles
End Enum
Public Enum enuVolumeOscType
    enuVolumeOscTypeI
    enuVolumeOscTypeII
End Enum
Public Enum enuHypeType
    enuHypeTypeOscillator
    enuHypeTypeDifferential
    enuHypeTypeAxial
End Enum
Public Enum enuAxialType
    enuAxialTypeMaxMin
    enuAxialTypeSink
    enuAxialTypeShift
End Enum
Public Enum enumStudyType
    enumMA
    enumOSC
End Enum
Public Enum enumOHLCBarTypes
    enumOHLC
    enumCandle
End Enum
Public Enum enumOHLCBarTicks
    enumHighLow
    enumClose
    enumOpen
End Enum
''' <summary>
''' enumNumBtest is 7, the count of the summary members 0 to 6 before it.
''' </summary>
Public Enum enumBtestSummary
    enumBtest_BuyAndHold
    enumBtest_Positioned
    enumBtest_Trades
    enumBtest_Utilization
    enumBtest_Profit
    enumBtest_Stdev
    enumBtest_MaxDD
    enumNumBtest
End Enum
Public Enum enumPriceMarkerText
    enumDoNotChange
End Enum
Public Enum enuPCDPercentFormat
    enuPCDPercentResult = 0
    enuPCDPercentSymbol = 1
End Enum
Public Enum enuArrowTypes
    enuArrowHL
    enuArrowOC
    enuArrowSigOC
End Enum
''' <summary>
''' enuArrowSizeNone is 0, and the three sizes follow at 1 to 3.
''' </summary>
Public Enum enuArrowSize
    enuArrowSizeNone
    enuArrowSizeSmall
    enuArrowSizeMedium
    enuArrowSizeLarge
End Enum
Public Enum enuPCDChartControlState
    enuPCDChartControlStateNormal
    enuPCDChartControlStateMaximize
    enuPCDChartControlStateMinimize
    enuPCDChartControlStateClose
End Enum
Public Enum enuFibPivotLength
    enuFIBPivotEnd = 2
End Enum
''' <summary>
''' enuOHLCCustomNone is -1, so the next member, enuOHLCCustomDoubleInside3, takes 0.
''' </summary>
Public Enum enuOHLCCustomIndicator
    enuOHLCCustomNone = -1
    enuOHLCCustomDoubleInside3
End Enum
''' <summary>
''' The members count from 0 to 4. enuUpdateTick, enuUpdateBars and enuUpdateChange share their
''' names with IOTDataNotify's NotifyTick, NotifyBars and NotifyChange.
''' </summary>
Public Enum enuRealTimeUpdate
    enuUpdateTick
    enuUpdateBars
    enuUpdateChange
    enuUpdateLastTick
    enuUpdateChartList
End Enum
Public Enum enuOTFractalType
    enuOTFractalTypeMin
    enuOTFractalTypeMax
End Enum
Public Enum enuOTLineType
    enuOTLineTypeMin
    enuOTLineTypeMax
End Enum
''' <summary>
''' Same member values 0 and 1 as enuAutoFibonacciMode, but declared as a separate type.
''' </summary>
Public Enum enumAutoFibonacciMode
    enumAutoFibonacci
    enumAutoFibonacciV2
End Enum
''' <summary>
''' enumTQPriceAdjMax is 3, one past the three adjustment kinds 0 to 2.
''' </summary>
Public Enum enumTQPriceAdjType
    enumTQPriceAdjNone
    enumTQPriceAdjFXTrd
    enumTQPriceAdjFX
    enumTQPriceAdjMax
End Enum
''' <summary>
''' enuPortfolioSimMax is 3, one past the three simulations 0 to 2.
''' </summary>
Public Enum enuPortfolioSim
    enuPortfolioSimOmniToxic
    enuPortfolioSimOmniSpy
    enuPortfolioSimOmni3
    enuPortfolioSimMax
End Enum
