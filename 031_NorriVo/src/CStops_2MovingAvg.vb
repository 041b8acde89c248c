' Implements a trade exit that trails a stop a cushion away from a short moving average, and arms
' it only after the long moving average turns against the position. GetMovingAvg fetches both
' averages from the data provider's indicator calculations, and callers fill gaps in the short
' average with closing prices before using it. CalculateExit walks one trade bar by bar and
' records the exit bar, signal and loss levels in the caller's TypeExitInfo. CalculateParam works
' backwards from a known stop level to set the cushion parameter, and Plot redraws the averages
' and stop for every trade. Each of these turns the cushion into a price distance through GetStop,
' using the current price unit and the parameter slots filled by the constructor.
Imports CallaRo
Imports CallaRo.modLocalize
Public Class CStops_2MovingAvg
   Inherits CStopBase

   Public Sub New()
      Dim sSummary As String
      ' Three display lines: Plot passes index 0 for the short average and stop after arming,
      ' index 1 for the same before arming, and index 2 for the long average.
      Dim anDefaultLineColor(2) As Color
      Dim anDefaultLineStyle(2) As enuLineStyle
      Dim astrLineName(2) As String
      ' Five parameter slots, indexed the same way throughout the class: 0 long MA periods, 1
      ' short MA periods, 2 time limit in bars, 3 cushion, 4 ATR periods.
      Dim astrParamName(4) As String
      Dim afDefaultValue(4) As Single
      Dim afLowerLimit(4) As Single
      Dim afUpperLimit(4) As Single
      Dim afStepSize(4) As Single
      Dim anOptType(4) As enuParamType
      Dim abOptimized(4) As Boolean
      Dim afOptStart(4) As Single
      Dim afOptStop(4) As Single
      Dim abAdjustable(4) As Boolean
      sSummary = TL("Signals an exit when the price crosses to the loss side of a " & _
                     "(short) moving average, and the longer moving average is moving against the " & _
                     "trade.")

      anDefaultLineColor(0) = Color.Purple
      anDefaultLineStyle(0) = enuLineStyle.Solid
      astrLineName(0) = "Short Moving Average Active Lines"
      anDefaultLineColor(1) = Color.DarkGray
      anDefaultLineStyle(1) = enuLineStyle.Dashed
      astrLineName(1) = "Short Moving Average Inactive Lines"
      anDefaultLineColor(2) = Color.DarkGray
      anDefaultLineStyle(2) = enuLineStyle.Solid
      astrLineName(2) = "Long Moving Average Line"

      astrParamName(0) = "Periods (Long MA)" ' preferably "Long" then "Short" unless dev chart!
      anOptType(0) = enuParamType.Integer
      afDefaultValue(0) = 70
      afLowerLimit(0) = 50
      afUpperLimit(0) = 80
      afStepSize(0) = 10
      abOptimized(0) = True
      afOptStart(0) = 50
      afOptStop(0) = 90
      abAdjustable(0) = False

      astrParamName(1) = "Periods (Short MA)"
      anOptType(1) = enuParamType.Integer
      afDefaultValue(1) = 21
      afLowerLimit(1) = 11
      afUpperLimit(1) = 26
      afStepSize(1) = 5
      abOptimized(1) = True
      afOptStart(1) = 11
      afOptStop(1) = 31
      abAdjustable(1) = False

      astrParamName(2) = "Time Limit"
      anOptType(2) = enuParamType.Integer
      ' A time limit of 0 turns the limit off, because CalculateExit and Plot apply it only when
      ' it is above zero.
      afDefaultValue(2) = 0
      afLowerLimit(2) = 0
      afUpperLimit(2) = 10
      afStepSize(2) = 1
      abOptimized(2) = False
      afOptStart(2) = 0
      afOptStop(2) = 10
      abAdjustable(2) = False

      astrParamName(3) = "Cushion"
      ' The cushion is read by GetStop according to mnUnit, as points, percent of a price, ATR
      ' multiples or pips.
      anOptType(3) = enuParamType.Price
      afDefaultValue(3) = 0
      afLowerLimit(3) = 0
      afUpperLimit(3) = 1
      afStepSize(3) = 0.5
      abOptimized(3) = True
      afOptStart(3) = 0
      afOptStop(3) = 3
      abAdjustable(3) = True

      'add ATR PERIODS parameter
      astrParamName(4) = "ATR Periods"
      anOptType(4) = enuParamType.Integer
      ' Used only under the ATR unit; every entry point returns early when this is zero or below
      ' and the unit is ATR.
      afDefaultValue(4) = 14
      afLowerLimit(4) = 6
      afUpperLimit(4) = 22
      afStepSize(4) = 4
      abOptimized(4) = True
      afOptStart(4) = 6
      afOptStop(4) = 22
      abAdjustable(4) = False

      ' Sets ATR as the price unit and Current as the entry calculation option, the values the
      ' Select Case blocks and GetStop branch on.
      InitializeStop(False, True, enuPriceUnit.Atr, True, False, True, enuEntryCalcOptions.Current, False)
      InitializeDescription("Two Moving Average Stop", _
                            "Two Moving Average Stop", _
                            sSummary, _
                            "MA")
      ' The count 3 matches the three line arrays built above.
      InitializeDisplaySettings(3, astrLineName, anDefaultLineColor, anDefaultLineStyle, Nothing, gofrmPictures.pic2MovingAvg.Image)
      ' The count 5 matches the five parameter arrays.
      InitializeParameters(5, astrParamName, anOptType, afDefaultValue)
      InitializeParameterDisplaySettings(afOptStart, afOptStop, Nothing, Nothing, Nothing, Nothing)
      InitializeOptimization(afLowerLimit, afUpperLimit, afStepSize, abOptimized)
   End Sub

   Public Overrides ReadOnly Property Summary() As String
      Get
         ' For example, periods 70 and 21 with a cushion of 1.5 under ATR give "...using 70 and 21
         ' period moving averages, and a cushion of 1.5 ATR."
         Select Case mnUnit
            Case enuPriceUnit.Point
               Summary = "Two Moving Average Stop using " & mafParamValue(0).ToString _
                         & " and " & mafParamValue(1).ToString _
                         & " period moving averages, and a cushion of " & _
                          mafParamValue(3).ToString & " points."
            Case enuPriceUnit.Pct
               Summary = "Two Moving Average Stop using " & mafParamValue(0).ToString _
                         & " and " & mafParamValue(1).ToString _
                         & " period moving averages, and a cushion of " & _
                          mafParamValue(3).ToString & " percent."
            Case enuPriceUnit.Atr
               Summary = "Two Moving Average Stop using " & mafParamValue(0).ToString _
                         & " and " & mafParamValue(1).ToString _
                         & " period moving averages, and a cushion of " & _
                          mafParamValue(3).ToString & " ATR."
            Case enuPriceUnit.Pip
               Summary = "Two Moving Average Stop using " & mafParamValue(0).ToString _
                         & " and " & mafParamValue(1).ToString _
                         & " period moving averages, and a cushion of " & _
                          mafParamValue(3).ToString & " PIPs."
            Case Else
               ' An unknown unit asserts in debug builds; otherwise the text falls through without
               ' a unit word.
               Debug.Assert(False, "")
               Summary = "Two Moving Average Stop using " & mafParamValue(0).ToString _
                         & " and " & mafParamValue(1).ToString _
                         & " period moving averages, and a cushion of " & _
                          mafParamValue(3).ToString & "."
         End Select
      End Get
   End Property

   ''' <summary>
   ''' tExitInfo.nExitBar comes in as the last bar to scan and is overwritten only when the stop is
   ''' hit, along with nSigExit; the loss levels and arming fields are updated as the scan goes.
   ''' </summary>
   Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(), ByRef tExitInfo As TypeExitInfo)
      Dim fCurrentLossLevel As Single
      Dim lExitBar As Integer
      Dim oExitSignal As enuStops
      Dim fExitValue() As Single
      Dim fPosPrice() As Single
      Dim fMovAvgLong() As Single
      Dim fMovAvgShort() As Single
      Dim bActive As Boolean
      Dim fHighPrice() As Single
      Dim fLowPrice() As Single
      ' Entry bar 0 is rejected because the code reads bar lEntryRec - 1.
      If lEntryRec <= 0 Then Exit Sub
      If mafParamValue(4) <= 0 AndAlso mnUnit = enuPriceUnit.Atr Then Exit Sub
      'initialize output variables
      lExitBar = 0
      oExitSignal = enuStops.None
      bActive = mbActive
      ' When closing through the stop, the close is tested against the stop in place of the bar's
      ' low or high.
      If bCloseThruStop Then
         fHighPrice = oDP.ArrClose
         fLowPrice = oDP.ArrClose
      Else
         fHighPrice = oDP.ArrHigh
         fLowPrice = oDP.ArrLow
      End If
      ' fPosPrice arms long trades and is the base for short trailing stops; fExitValue does the
      ' reverse.
      If mbUseClosePrice Then
         fPosPrice = oDP.ArrClose
         fExitValue = oDP.ArrClose
      Else
         fPosPrice = oDP.ArrHigh
         fExitValue = oDP.ArrLow
      End If

      ' OpenCurrent takes the open of the entry bar; CloseCurrent and BreakoutCurrent read the bar
      ' before it.
      Select Case mnEntryCalcOption
         Case enuEntryCalcOptions.Current
            'Use current signal value, explicitly passed for exits.
         Case enuEntryCalcOptions.OpenCurrent
            'next bar open.
            fEntryValue = oDP.Open(lEntryRec)
         Case enuEntryCalcOptions.CloseCurrent
            'close of the current bar.
            fEntryValue = oDP.Close(lEntryRec - 1)
         Case enuEntryCalcOptions.BreakoutCurrent
            'high/low of the current bar.
            If bLong Then
               fEntryValue = oDP.Low(lEntryRec - 1)
            Else
               fEntryValue = oDP.High(lEntryRec - 1)
            End If
         Case Else
            Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
      End Select

      Call GetMovingAvg(oDP, fMovAvgLong, fMovAvgShort)

      ' If either average is missing, tExitInfo is left as passed in.
      If fMovAvgLong Is Nothing Or fMovAvgShort Is Nothing Then Exit Sub

      Dim lTimeEnd As Integer
      ' Example: entry at bar 100, limit 5 and nExitBar 120 give lTimeEnd 105; with nExitBar 103
      ' the end stays 103.
      If mafParamValue(2) > 0 Then
         If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
            lTimeEnd = lEntryRec + CInt(mafParamValue(2))
         Else
            lTimeEnd = tExitInfo.nExitBar
         End If
      Else
         lTimeEnd = tExitInfo.nExitBar
      End If
      'determine ActiveBar if not set
      Dim lActiveBar = lEntryRec
      ' Values at or beyond ±1E+38 count as missing and are overwritten with the close in the
      ' returned array. lActiveBar ends on the last filled bar, or stays lEntryRec if the entry
      ' bar is already valid; e.g. bars 100 and 101 missing and 102 valid give 101.
      For lExitBar = lEntryRec To lTimeEnd
         If fMovAvgShort(lExitBar) > -1.0E+38 And fMovAvgShort(lExitBar) < 1.0E+38 Then
            Exit For
         Else
            lActiveBar = lExitBar
            fMovAvgShort(lExitBar) = oDP.Close(lExitBar)
         End If
      Next

      ' This guarantees that lActiveBar - 1, read below and in the loops, is a valid index.
      If lActiveBar <= 0 Then
         Exit Sub
      End If

      ' Only in this case is the bar before lActiveBar outside the filling loop above, so it may
      ' still hold a missing value.
      If lActiveBar = lEntryRec Then
         If fMovAvgShort(lActiveBar - 1) <= -1.0E+38 Or fMovAvgShort(lActiveBar - 1) >= 1.0E+38 Then
            fMovAvgShort(lActiveBar - 1) = oDP.Close(lActiveBar - 1)
         End If
      End If

      ' The first stop hangs off the short average of the bar before the scan starts, with the
      ' entry value as base for percent units and the ATR fallback.
      fCurrentLossLevel = GetStop(oDP, lEntryRec, fEntryValue, fMovAvgShort(lActiveBar - 1), bLong)
      tExitInfo.fCurrentLossLevel = fCurrentLossLevel
      tExitInfo.fNextLossLevel = fCurrentLossLevel

      ' Two flags gate the stop. Local bActive starts from mbActive and is set once price reaches
      ' the short average. tExitInfo.bActive is taken as the caller left it and is set once the
      ' long average stops rising. A bar is tested against the stop only when both are set, so the
      ' bar that sets tExitInfo.bActive is not itself tested.
      If bLong Then
         For lExitBar = lActiveBar To lTimeEnd
            If bActive Then
               ' Each bar is tested against the level computed on the bar before, which is
               ' promoted here.
               tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
               If tExitInfo.bActive Then
                  If fLowPrice(lExitBar) <= tExitInfo.fCurrentLossLevel Then
                     tExitInfo.nExitBar = lExitBar
                     tExitInfo.nSigExit = enuStops.MALoss
                     Exit Sub
                  End If
               Else
                  ' A flat or falling long average arms the stop, e.g. 50.2 after 50.3.
                  tExitInfo.bActive = fMovAvgLong(lExitBar) <= fMovAvgLong(lExitBar - 1)
               End If
               If tExitInfo.bActive Then
                  tExitInfo.nActiveBar = lExitBar
               End If
               ' The stop trails this bar's short average, and fExitValue is the base for percent
               ' units and the ATR fallback.
               tExitInfo.fNextLossLevel = GetStop(oDP, lExitBar, fExitValue(lExitBar), fMovAvgShort(lExitBar), True)
            ElseIf Not bActive Then
               ' Arming on this bar only takes effect from the next bar, when the stop starts
               ' being promoted and tested.
               bActive = fPosPrice(lExitBar) >= fMovAvgShort(lExitBar)
            End If
         Next lExitBar
      Else
         ' Mirror of the long loop: it tests highs, arms on a flat or rising long average,
         ' activates when fExitValue is at or below the short average, and GetStop places the stop
         ' above the average.
         For lExitBar = lActiveBar To lTimeEnd
            If bActive Then
               tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
               If tExitInfo.bActive Then
                  If fHighPrice(lExitBar) >= tExitInfo.fCurrentLossLevel Then
                     tExitInfo.nExitBar = lExitBar
                     tExitInfo.nSigExit = enuStops.MALoss
                     ' Leaving the loop ends the method, since nothing follows it.
                     Exit For
                  End If
               Else
                  tExitInfo.bActive = fMovAvgLong(lExitBar) >= fMovAvgLong(lExitBar - 1)
               End If
               If tExitInfo.bActive Then
                  tExitInfo.nActiveBar = lExitBar
               End If
               tExitInfo.fNextLossLevel = GetStop(oDP, lExitBar, fPosPrice(lExitBar), fMovAvgShort(lExitBar), False)
            ElseIf Not bActive Then
               bActive = fExitValue(lExitBar) <= fMovAvgShort(lExitBar)
            End If
         Next lExitBar
      End If
   End Sub

   ''' <summary>
   ''' The two requests differ only in the period in fParam(0). Callers write closing prices
   ''' directly into the returned arrays.
   ''' </summary>
   Private Sub GetMovingAvg(ByVal oDP As CNSDPBase, ByRef afMovAvgLong() As Single, ByRef afMovAvgShort() As Single)
      Dim oCalc As CCalculationsBase
      ' GetDPCalculation is called on COTDPBase, so oDP is converted to that type, which fails at
      ' run time if it is not one.
      Dim oDP2 As COTDPBase = oDP
      Dim fParam(1) As Single

      fParam(0) = mafParamValue(0) 'Period for long Moving Average
      fParam(1) = 4 'CO_MOVAVG
      oCalc = oDP2.GetDPCalculation(enuDPCalculationType.DP_INDICATOR, enuTerm.TT_EXIT, fParam)
      afMovAvgLong = oCalc.ArraySingleData(0)

      fParam(0) = mafParamValue(1) 'Period for short Moving Average
      fParam(1) = 4 'CO_MOVAVG
      oCalc = oDP2.GetDPCalculation(enuDPCalculationType.DP_INDICATOR, enuTerm.TT_EXIT, fParam)
      afMovAvgShort = oCalc.ArraySingleData(0)
   End Sub

   ''' <summary>
   ''' Inverse of GetStop: given the stop level fStopLevel, it measures the cushion GetCushion finds
   ''' and stores it in parameter 3 in the current unit.
   ''' </summary>
   Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
      Dim fCushion As Single
      Dim afHighPrice() As Single
      Dim afLowPrice() As Single
      Dim afMovAvgLong() As Single
      Dim afMovAvgShort() As Single
      Dim bActive As Boolean
      Dim lEntryBar As Integer
      Dim fATR As Single
      If lEntryRec <= 0 Then Exit Sub
      If mafParamValue(4) <= 0 AndAlso mnUnit = enuPriceUnit.Atr Then Exit Sub
      If mbUseClosePrice Then
         afHighPrice = oDP.ArrClose
         afLowPrice = oDP.ArrClose
      Else
         afHighPrice = oDP.ArrHigh
         afLowPrice = oDP.ArrLow
      End If

      Select Case mnEntryCalcOption
         Case enuEntryCalcOptions.Current
            'Use current signal value, explicitly passed for exits.
         Case enuEntryCalcOptions.OpenCurrent
            'next bar open.
            fEntryValue = oDP.Open(lEntryRec)
         Case enuEntryCalcOptions.CloseCurrent
            'close of the current bar.
            fEntryValue = oDP.Close(lEntryRec - 1)
         Case enuEntryCalcOptions.BreakoutCurrent
            'high/low of the current bar.
            If bLong Then
               fEntryValue = oDP.Low(lEntryRec - 1)
            Else
               fEntryValue = oDP.High(lEntryRec - 1)
            End If
         Case Else
            Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
      End Select

      Call GetMovingAvg(oDP, afMovAvgLong, afMovAvgShort)

      If afMovAvgShort Is Nothing Or afMovAvgLong Is Nothing Then Exit Sub

      ' Fills missing short-average values from the bar before entry through lEndRec, so
      ' GetCushion reads only real prices.
      If lEntryRec > 0 Then
         For lEntryBar = lEntryRec - 1 To lEndRec
            If afMovAvgShort(lEntryBar) <= -1.0E+38 Or afMovAvgShort(lEntryBar) >= 1.0E+38 Then afMovAvgShort(lEntryBar) = oDP.Close(lEntryBar)
         Next lEntryBar
      End If

      'Analyze user parameters
      fCushion = GetCushion(lEntryRec, lEndRec, afMovAvgShort, afMovAvgLong, fStopLevel, oDP, bLong, bActive)

      ' Example: a cushion of 1.0 with ATR 0.5 stores 2.0; under percent with entry 50 it stores
      ' 2; with a pip of 0.0001 a cushion of 0.0020 stores 20. An ATR that is missing or not
      ' positive leaves parameter 3 unchanged.
      If mnUnit = enuPriceUnit.Atr Then
         fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(4))
         If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0.0F Then
            mafParamValue(3) = fCushion / fATR
         End If
      ElseIf mnUnit = enuPriceUnit.Pct Then
         mafParamValue(3) = 100 * fCushion / fEntryValue
      ElseIf mnUnit = enuPriceUnit.Pip AndAlso oDP.SymbolType = enuSymbolType.Forex Then
         mafParamValue(3) = fCushion / CSng(oDP.ProfitData.Pip)
      Else
         mafParamValue(3) = fCushion
      End If
   End Sub

   ''' <summary>
   ''' Replays the trade to find the short-average value the stop trailed from when it was hit. It
   ''' returns that value's distance to fStopLevel, positive when the stop lies on the loss side.
   ''' </summary>
   Private Function GetCushion(ByVal lEntry As Integer, _
                               ByVal lEnd As Integer, _
                               ByVal afMovShort() As Single, _
                               ByVal afMovLong() As Single, _
                               ByVal fStopLevel As Single, _
                               ByVal oDP As CNSDPBase, _
                               ByVal bLong As Boolean, _
                               ByRef bActive As Boolean) As Single
      Dim lBarNum As Integer
      Dim afPosHigh() As Single
      Dim afPosLow() As Single
      Dim fPrevMovingAvg As Single

      If mbUseClosePrice Then
         afPosHigh = oDP.ArrClose
         afPosLow = oDP.ArrClose
      Else
         afPosHigh = oDP.ArrHigh
         afPosLow = oDP.ArrLow
      End If

      bActive = False
      ' If the trade never arms, the result uses the average from the bar before entry; if it arms
      ' but is never hit, the average at lEnd - 1.
      fPrevMovingAvg = afMovShort(lEntry - 1)
      For lBarNum = lEntry To lEnd
         If bLong Then
            If bActive Then
               fPrevMovingAvg = afMovShort(lBarNum - 1)
               ' Arming by the long average and the stop touch are tested on the same bar here,
               ' using the bar's own low.
               If afMovLong(lBarNum) <= afMovLong(lBarNum - 1) And oDP.Low(lBarNum) <= fStopLevel Then
                  Exit For
               End If
            Else
               ' Arming compares the previous bar's price with this bar's short average.
               If afPosHigh(lBarNum - 1) >= afMovShort(lBarNum) Then
                  bActive = True
               End If
            End If
         Else
            If bActive Then
               fPrevMovingAvg = afMovShort(lBarNum - 1)
               If afMovLong(lBarNum) >= afMovLong(lBarNum - 1) And oDP.High(lBarNum) >= fStopLevel Then
                  Exit For
               End If
            Else
               If afPosLow(lBarNum - 1) <= afMovShort(lBarNum) Then
                  bActive = True
               End If
            End If
         End If
      Next lBarNum

      ' Example: long with average 50.0 and stop 49.0 gives 1.0; short with average 50.0 and stop
      ' 51.0 also gives 1.0. The Object from IIf is converted to Single.
      Return IIf(bLong, fPrevMovingAvg - fStopLevel, fStopLevel - fPrevMovingAvg)
   End Function

   ''' <summary>
   ''' Example: long, average 50, cushion 1.5, ATR 0.8 gives an offset of 1.2 and a stop of 48.8,
   ''' then rounded to the tick size. ATR is read at the bar before lEntryRec.
   ''' </summary>
   Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single, ByVal bLong As Boolean) As Single
      Dim fATR As Single
      Dim fLevel As Single
      If mnUnit = enuPriceUnit.Atr Then
         fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(4))
         If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0.0F Then
            fLevel = mafParamValue(3) * fATR
         Else
            ' When ATR is missing or not positive, the offset falls back to 1% of fEntryValue.
            fLevel = fEntryValue * 0.01F
         End If
      ElseIf mnUnit = enuPriceUnit.Pct Then
         fLevel = fEntryValue * mafParamValue(3) / 100
      ElseIf mnUnit = enuPriceUnit.Pip AndAlso oDP.SymbolType = enuSymbolType.Forex Then
         fLevel = mafParamValue(3) * CSng(oDP.ProfitData.Pip)
      Else
         ' Points, and pips on a non-forex symbol, use the cushion as a raw price distance.
         fLevel = mafParamValue(3)
      End If
      Return RoundLevel(fValue + CSng(IIf(bLong, -fLevel, fLevel)), oDP.TickSize)
   End Function

   ''' <summary>
   ''' Segments for all trades are gathered into shared polyline arrays and drawn in one call at the
   ''' end.
   ''' </summary>
   Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
      Dim afHigh() As Single
      Dim afLow() As Single
      Dim afMovLong() As Single
      Dim afMovShort() As Single
      Dim afCurrentStop() As Single
      Dim lEntryDate, lExitDate As Integer
      Dim lExitBar As Integer
      Dim lEntryBar As Integer
      Dim fEntryValue As Single
      Dim fCheckValue As Single
      Dim bLong, bRetVal As Boolean
      Dim lPrev, lReturn As Integer
      Dim lEndMark As Integer
      'Plot variables
      Dim afPolyLineX()() As Single
      Dim afPolyLineY()() As Single
      Dim lPolyLineStart() As Integer
      Dim lPlotColor() As Short
      Dim lPolyLineCount As Integer

      If oDP.NumRec <= 0 Then Exit Sub
      If mafParamValue(4) <= 0 AndAlso mnUnit = enuPriceUnit.Atr Then Exit Sub

      If mbUseClosePrice Then
         afHigh = oDP.ArrClose
         afLow = oDP.ArrClose
      Else
         afHigh = oDP.ArrHigh
         afLow = oDP.ArrLow
      End If

      Call GetMovingAvg(oDP, afMovLong, afMovShort)

      If afMovShort Is Nothing Or afMovLong Is Nothing Then Exit Sub

      ' lPrev is the trade cursor, and 0 starts at the first trade; the loop ends when the call
      ' returns False or the entry date is 0.
      bRetVal = oSignals.GetNextTrade(0, lEntryDate, lExitDate, lPrev, lReturn, fEntryValue, bLong)

      While bRetVal And lEntryDate > 0
         ' A fresh zeroed stop array per trade keeps values from one trade out of the next.
         ReDim afCurrentStop(oDP.NumRec - 1)
         lEndMark = -1

         ' Trades longer than the time limit are not drawn, e.g. limit 5, entry 100, exit 106.
         If mafParamValue(2) > 0 Then
            If lExitDate > lEntryDate + mafParamValue(2) Then
               bRetVal = oSignals.GetNextTrade(lPrev, lEntryDate, lExitDate, lPrev, lReturn, fEntryValue, bLong)
               Continue While
            End If
         End If

         ' Trades whose exit bar does not exceed both moving-average periods are not drawn.
         If lExitDate > mafParamValue(1) And lExitDate > mafParamValue(0) Then

            Select Case mnEntryCalcOption
               Case enuEntryCalcOptions.Current
                  'Use current signal value, explicitly passed for exits.
               Case enuEntryCalcOptions.OpenCurrent
                  'next bar open.
                  fEntryValue = oDP.Open(lEntryDate)
               Case enuEntryCalcOptions.CloseCurrent
                  'close of the current bar.
                  fEntryValue = oDP.Close(lEntryDate - 1)
               Case enuEntryCalcOptions.BreakoutCurrent
                  'high/low of the current bar.
                  If bLong Then
                     fEntryValue = oDP.Low(lEntryDate - 1)
                  Else
                     fEntryValue = oDP.High(lEntryDate - 1)
                  End If
               Case Else
                  Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            ' The bar before entry feeds the first stop, so a missing value there is replaced by
            ' the close.
            If afMovShort(lEntryDate - 1) <= -1.0E+38 Or afMovShort(lEntryDate - 1) >= 1.0E+38 Then
               afMovShort(lEntryDate - 1) = oDP.Close(lEntryDate - 1)
            End If

            'Set first stop
            For lEntryBar = lEntryDate To lExitDate
               If afMovShort(lEntryBar) > -1.0E+38 And afMovShort(lEntryBar) < 1.0E+38 Then
                  Exit For
               End If
               afMovShort(lEntryBar) = oDP.Close(lEntryBar)
            Next lEntryBar
            ' Drawing starts on the first bar with a valid short average; if none is valid, the
            ' index ends one past lExitDate.
            lEntryDate = lEntryBar
            'Set first stop point
            afCurrentStop(lEntryDate) = GetStop(oDP, lEntryDate, fEntryValue, afMovShort(lEntryDate - 1), bLong)

            ' Until lEndMark is set the stop holds its first level. After that it trails the
            ' previous bar's short average, with this bar's low (long) or high (short) as the base
            ' for percent units and the ATR fallback.
            For lExitBar = lEntryDate To lExitDate
               fCheckValue = IIf(bLong, afLow(lExitBar), afHigh(lExitBar))
               If lEndMark >= 0 Then
                  afCurrentStop(lExitBar) = GetStop(oDP, lExitBar, fCheckValue, afMovShort(lExitBar - 1), bLong)
               Else
                  afCurrentStop(lExitBar) = GetStop(oDP, lEntryDate, fEntryValue, afMovShort(lEntryDate - 1), bLong)
               End If
               ' lEndMark marks the first bar where the long average turns against the trade, or
               ' the first bar when mbActive is set. That bar still draws the fixed level.
               If ((bLong And afMovLong(lExitBar) <= afMovLong(lExitBar - 1)) _
                  Or (Not bLong And afMovLong(lExitBar) >= afMovLong(lExitBar - 1)) _
                  Or mbActive) And lEndMark < 0 Then
                  lEndMark = lExitBar
               End If
            Next lExitBar
            ' A trade whose long average never turns is drawn as inactive throughout.
            If lEndMark < 0 Then
               lEndMark = lExitDate
            End If

            Call PlotPolyLine(lEntryDate, lExitDate, afMovLong, 2, afPolyLineX, afPolyLineY, lPolyLineStart, lPlotColor, lPolyLineCount)
            Call PlotPolyLine(lEntryDate, lEndMark, afMovShort, 1, afPolyLineX, afPolyLineY, lPolyLineStart, lPlotColor, lPolyLineCount)
            Call PlotPolyLine(lEndMark, lExitDate, afMovShort, 0, afPolyLineX, afPolyLineY, lPolyLineStart, lPlotColor, lPolyLineCount)

            Call PlotPolyLine(lEntryDate, lEndMark, afCurrentStop, 1, afPolyLineX, afPolyLineY, lPolyLineStart, lPlotColor, lPolyLineCount)
            Call PlotPolyLine(lEndMark, lExitDate, afCurrentStop, 0, afPolyLineX, afPolyLineY, lPolyLineStart, lPlotColor, lPolyLineCount)
         End If
         ' Advances from the cursor lPrev to the next trade.
         bRetVal = oSignals.GetNextTrade(lPrev, lEntryDate, lExitDate, lPrev, lReturn, fEntryValue, bLong)
      End While
      'Create PolyLine Arrays and pass to plotting function
      Call PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, afPolyLineX, afPolyLineY, lPolyLineStart, lPlotColor, lPolyLineCount, Me.manLineColor, Me.manLineStyle, Me.manLineWidth)
   End Sub

   ''' <summary>
   ''' Only index 3, the cushion, reports as adjustable; any other index, including ones out of
   ''' range, returns False.
   ''' </summary>
   Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
      Get
         If nParamIndex = 3 Then
            Return True
         End If
         Return False
      End Get
   End Property
End Class
