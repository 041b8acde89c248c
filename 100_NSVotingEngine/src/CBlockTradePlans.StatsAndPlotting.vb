' Computes per-trade return statistics for trade-plan positions and strategy orders, draws
' trade-step and fulcrum overlays on a chart, and builds the order records that a trade plan
' attaches to a strategy order. CalculateTradeStats and CalculateTradePlanOrders both measure
' returns against either margin or entry price, with a zero bar count raised to one. PlotTradeStep
' builds a short-lived signal list for each condition and hands it to the condition's own Plot.
' PlotFulcrums collects line coordinates and styles across all orders and draws them in one final
' multi-line call. The two AppendOrder overloads write into the order's aoOrderTradePlan array at
' a ByRef counter and then advance that counter.
Imports System.Runtime.Serialization
Imports CallaRo
Imports CallaRo.GlobalSettings
Imports CallaRo.Indicators
Imports CallaRo.NSPlotting.CPlottableBase
Imports CallaRo.NSPlotting
Imports PrilaVikStoreAPI
Imports CallaRo.Systems
Imports CallaRo.OSBlocks
Imports CallaRo.Profits
Imports CallaRo.Stops
Imports CallaRo.TradePlans
Imports CallaRo.Data
Imports CallaRo.Settings
Imports CallaRo.VBA
Imports EvmeRen.CTrade
Imports PelviLix
Imports PelviLix.modProfit
Imports PelviLix.CNSConsts
Imports PelviLix.modSignals


Partial Public Class CBlockTradePlans

   Inherits CallaRo.CStrategyBlockBase

   Implements ISerializable

   ''' <summary>
   ''' Records the annualized returns of one exit in a position's four parallel arrays, all at slot
   ''' nNumPlanExits, and then advances that counter. Example for a stock: gross 5, commission 1,
   ''' entry value 100, 10 bars, 250 bars a year gives net (5-1)/100/10*250 = 1.0, gross 1.25 and
   ''' time width 0.04.
   ''' </summary>
   Private Sub CalculateTradeStats(ByVal oPosition As CTradePlanPosition, _
                                   ByVal nEntryRec As Integer, _
                                   ByVal nExitRec As Integer, _
                                   ByVal fEntryValue As Single, _
                                   ByVal fExitValue As Single, _
                                   ByVal anTBO() As Integer, _
                                   ByVal oProfitData As IProfitData, _
                                   ByVal tCommissions As TypeTradeCommissions, _
                                   ByVal nBarsInTrade As Integer, _
                                   ByVal nNumBarsPerYear As Integer)

      Dim dMargin As Double
      Dim fGrossProfit As Single

      ' validate the bars in trade. 
      If nBarsInTrade = 0 Then nBarsInTrade = 1

      ' This profit-data object is updated with the entry and exit before the commission and
      ' margin reads below take values from it.
      oProfitData.Calculate(nEntryRec, fEntryValue, nExitRec, fExitValue)
      ' The trade counts as long when the position's closable quantity is positive, and the gross
      ' profit uses the position's own profit data rather than the oProfitData argument.
      fGrossProfit = CalculateGrossProfit(oPosition.fClosableQuantity > 0, oPosition.oProfitData, anTBO, nNumBarsPerYear, nEntryRec, fEntryValue, _
                                             nExitRec, fExitValue)
      Dim fCommission As Single = CalculateCommissions(tCommissions, oProfitData, fEntryValue, fExitValue)

      ' Each array is grown to nNumPlanExits + 1 elements so the slot written below exists, and
      ' Preserve keeps the earlier exits. The four arrays stay parallel, with one slot per exit.
      ReDim Preserve oPosition.afReturnNet(oPosition.nNumPlanExits)
      ReDim Preserve oPosition.afReturnGross(oPosition.nNumPlanExits)
      ReDim Preserve oPosition.afTimeWidth(oPosition.nNumPlanExits)
      ReDim Preserve oPosition.afAmountInvested(oPosition.nNumPlanExits)

      ' Futures, forex and CFD returns are measured against margin, and every other symbol type
      ' against the entry price, so the divisor below follows the symbol type.
      If oProfitData.SymbolType = enuSymbolType.SYMBOL_FUTURES OrElse oProfitData.SymbolType = enuSymbolType.SYMBOL_FUTURES OrElse _
         oProfitData.SymbolType = enuSymbolType.SYMBOL_FOREX OrElse oProfitData.SymbolType = enuSymbolType.SYMBOL_CFD Then
         dMargin = oProfitData.Margin
      Else
         dMargin = fEntryValue
      End If

      ' Net return takes out commissions before the same per-bar annualizing as the gross line. A
      ' zero margin or entry value reaches this division unguarded.
      oPosition.afReturnNet(oPosition.nNumPlanExits) = ((fGrossProfit - fCommission) / CSng(dMargin) / nBarsInTrade * nNumBarsPerYear)
      oPosition.afReturnGross(oPosition.nNumPlanExits) = fGrossProfit / CSng(dMargin) / nBarsInTrade * nNumBarsPerYear
      ' Integer / Integer in VB yields a Double, so the fraction is not truncated: 10 bars at 250
      ' a year gives 0.04.
      oPosition.afTimeWidth(oPosition.nNumPlanExits) = nBarsInTrade / nNumBarsPerYear
      ' The absolute quantity is stored, so a short of -300 records 300 invested.
      oPosition.afAmountInvested(oPosition.nNumPlanExits) = Math.Abs(oPosition.fClosableQuantity)

      oPosition.nNumPlanExits += 1

   End Sub

   ''' <summary>
   ''' Returns the profit of a close against an entry, with the sign reversed for shorts.
   ''' PriceFactor scales the result only when it exceeds 1. Example: entry 100, close 105, factor
   ''' 50 gives 250 long and -250 short. With factor 1 the result is 5 long and -5 short.
   ''' </summary>
   Public Function CalculateProfit(fClose As Single, fEntryPrice As Single, oProfitData As IProfitData, bLong As Boolean) As Single
      Dim fProfit As Single
      Dim nMultLong As Integer

      If bLong Then
         nMultLong = 1
      Else
         nMultLong = -1
      End If

      ' A PriceFactor of 1 or below leaves the raw price difference unscaled, so a factor of 0.5
      ' does not halve it.
      If oProfitData.PriceFactor > 1 Then
         If nMultLong > 0 Then
            fProfit = (fClose - fEntryPrice) * oProfitData.PriceFactor * nMultLong
         Else
            fProfit = (fEntryPrice - fClose) * oProfitData.PriceFactor * Math.Abs(nMultLong)
         End If
      Else
         If nMultLong > 0 Then
            fProfit = nMultLong * fClose - nMultLong * fEntryPrice
         Else
            fProfit = Math.Abs(nMultLong) * fEntryPrice - Math.Abs(nMultLong) * fClose
         End If
      End If

      Return fProfit

   End Function

   ''' <summary>
   ''' Delegates to TypeProfit.Calculate with sign +1 for longs and -1 for shorts, and returns its
   ''' gross amount. CalculateGrossProfitPerc below makes the same call and returns the percentage
   ''' field instead.
   ''' </summary>
   Public Function CalculateGrossProfit(bLong As Boolean, _
                                        oProfitData As IProfitData, _
                                        anTBOs() As Integer, _
                                        nNumBarsPerYear As Integer, _
                                        nBarEntry As Integer, _
                                        fPriceEntry As Single, _
                                        nBarExit As Integer, _
                                        fPriceExit As Single) As Single

      Dim sProfits As TypeProfit

      sProfits.Calculate(anTBOs, nNumBarsPerYear, oProfitData, 0, CType(IIf(bLong, 1, -1), enuSigSign), nBarEntry, fPriceEntry, nBarExit, fPriceExit)

      Return sProfits.fGross

   End Function

   ''' <summary>
   ''' Same TypeProfit call as CalculateGrossProfit, returning fPctGross in place of fGross.
   ''' </summary>
   Public Function CalculateGrossProfitPerc(bLong As Boolean, _
                                            oProfitData As IProfitData, _
                                            anTBOs() As Integer, _
                                            nNumBarsPerYear As Integer, _
                                            nBarEntry As Integer, _
                                            fPriceEntry As Single, _
                                            nBarExit As Integer, _
                                            fPriceExit As Single) As Single

      Dim sProfits As TypeProfit

      sProfits.Calculate(anTBOs, nNumBarsPerYear, oProfitData, 0, CType(IIf(bLong, 1, -1), enuSigSign), nBarEntry, fPriceEntry, nBarExit, fPriceExit)

      Return sProfits.fPctGross

   End Function

   ''' <summary>
   ''' Fills gross and net profit percentages and the APR on each of the first nNumOrders orders. An
   ''' order is processed only when its exit record, both executions and both prices are nonzero,
   ''' and any other order keeps its existing values.
   ''' </summary>
   Public Sub CalculateTradePlanOrders(oDP As CNSDPBase, _
                                       ByVal alTBO() As Integer, _
                                       ByVal nNumBarsPerYear As Integer, _
                                       oProfitData As IProfitData, _
                                       aoOrders() As COrderStrategy, _
                                       afAPRNet() As Single, _
                                       afAPRGross() As Single, _
                                       nNumOrders As Integer)

      Dim S As Integer, nBarsInTrade As Integer
      Dim oSignSignal As enuSigSign
      Dim dMargin As Double

      For S = 0 To nNumOrders - 1

         If aoOrders(S).nExitRec <> 0 Then
            If aoOrders(S).nEntryExecution <> 0 And aoOrders(S).nExitExecution <> 0 And aoOrders(S).fEntryValue <> 0.0 _
               And aoOrders(S).fExitValue <> 0.0 Then

               ' The profit data is recalculated for this order's entry and exit before its Margin
               ' is copied onto the order.
               oProfitData.Calculate(aoOrders(S).nEntryRec, aoOrders(S).fEntryValue, aoOrders(S).nExitRec, aoOrders(S).fExitValue)
               aoOrders(S).fMargin = oProfitData.Margin
               ' Bars in trade is the difference of the TBO values at the exit and entry records,
               ' so alTBO must be indexable by both records. Example: TBO 135 at exit and 120 at
               ' entry gives 15.
               nBarsInTrade = alTBO(aoOrders(S).nExitRec) - alTBO(aoOrders(S).nEntryRec)

               'validate the bars in trade. 
               If nBarsInTrade = 0 Then nBarsInTrade = 1

               oSignSignal = CType(IIf(aoOrders(S).bLong = False, -1, 1), enuSigSign)

               ' With UseMargin the basis is the order margin; otherwise it is the entry price. A
               ' zero basis zeroes all three statistics rather than computing them.
               If oProfitData.UseMargin Then
                  dMargin = aoOrders(S).fMargin
               Else
                  dMargin = aoOrders(S).fEntryValue
               End If

               If dMargin = 0.0 Or oSignSignal = 0 Then
                  aoOrders(S).fAPR = 0
                  aoOrders(S).fProfitPctGross = 0
                  aoOrders(S).fProfitPctNet = 0
               Else
                  ' The last argument selects gross (False) or net (True). Each result is stored
                  ' as 100 times the returned value, so 0.035 becomes 3.5.
                  Dim fGross As Single = EvmeRen.COrders.CalculateProfitPercentUnWeighted(aoOrders(S), oDP.Symbol, oDP.Country, _
                                                                                                    oDP.Exchange, oDP.SymbolType, _
                                                                                                    oDP.ProfitData.PriceFactor, aoOrders(S).fMargin, False)
                  aoOrders(S).fProfitPctGross = fGross * 100
                  Dim fNet As Single = EvmeRen.COrders.CalculateProfitPercentUnWeighted(aoOrders(S), oDP.Symbol, oDP.Country, _
                                                                                                  oDP.Exchange, oDP.SymbolType, _
                                                                                                  oDP.ProfitData.PriceFactor, aoOrders(S).fMargin, True)
                  aoOrders(S).fProfitPctNet = fNet * 100
                  ' The APR comes from the caller's net APR array at the same index S, so afAPRNet
                  ' must be aligned with aoOrders.
                  aoOrders(S).fAPR = afAPRNet(S)
               End If

            End If

         End If

      Next

   End Sub

   ''' <summary>
   ''' For a started current step, draws a vertical marker at the step's end record, then lets each
   ''' entry or exit condition that has a stop plot itself against a two-signal list: the entry at
   ''' nEndEntryRec and a close-all at nPlotEndRec. When a condition's Plot returns True and stop
   ''' plot info is present, that info is collected into oStopsPlotInfo.
   ''' </summary>
   Private Sub PlotTradeStep(oData As CTradePlanData, oSystemPlot As CSystemPlotBase, oStopsPlotInfo As CStopsPlotInfo, oDisplaySettings As INSDisplaySettings)
      Dim fEntryValue As Single
      Dim nEndRec As Integer, nEndEntryRec As Integer
      Dim oCondition As ITradeCondition
      Dim nSignal As enuSignals
      Dim oSignals As New CSignals
      Dim nMarkerColor As Integer
      Dim oStopPlotInfo As CStopPlotInfo

      ' With no data provider or no records there is nothing to plot.
      If oData.oDP Is Nothing OrElse oData.oDP.NumRec <= 0 Then Exit Sub

      If oData.oCurrentStep.Started Then
         ' Example: with signal record 50, a start record of 50 plots the entry at 51, while a
         ' start record of 52 stays at 52.
         nEndEntryRec = oData.nStartRec
         If Not nEndEntryRec > oData.nSigRec Then nEndEntryRec += 1            ' Increment by one if the start rec is equal or less than the signal rec. 

         If oData.oTradePlan.LongSide Then
            nSignal = enuSignals.SIG_BUY
         Else
            nSignal = enuSignals.SIG_SELLSHORT
         End If

         If oDisplaySettings IsNot Nothing Then
            ' The marker colour comes from the chart options, with white as the default, and no
            ' marker is drawn without display settings.
            nMarkerColor = oDisplaySettings.LineColor("ChartOptions", "ColorTPMarkersStrategies", Color.White.ToArgb)
            ' nPlotEndRec is used when it lies before nRec or after the entry. Otherwise the later
            ' of nRec and the entry record is used. Example: nRec 40, entry 45, plot end 45 gives
            ' 45.
            If oData.nPlotEndRec < oData.nRec OrElse oData.nPlotEndRec > nEndEntryRec Then
               nEndRec = oData.nPlotEndRec
            Else
               If oData.nRec > nEndEntryRec Then
                  nEndRec = oData.nRec
               Else
                  nEndRec = nEndEntryRec
               End If
            End If
            ' The marker is skipped on the last record unless that record is also nRec.
            If Not nEndRec = oData.oDP.NumRec - 1 OrElse nEndRec = oData.nRec Then
               oSystemPlot.PlotPriceVerticalMarker(nEndRec, oData.oDP.High(nEndRec), oData.oDP.Low(nEndRec), _
                                                       ColorTranslator.ToOle(Color.FromArgb(nMarkerColor)))
            End If
         End If

         For Each oCondition In oData.oCurrentStep.Conditions
            If oCondition.ConditionType = ITradeCondition.enuConditionType.ENTRY_CONDITION OrElse oCondition.ConditionType = ITradeCondition.enuConditionType.EXIT_CONDITION Then

               If oCondition.Stop Is Nothing Then Continue For

               ' Stops are plotted only when the entry record is non-negative and the plot end has
               ' reached it.
               If nEndEntryRec >= 0 And oData.nPlotEndRec >= nEndEntryRec Then

                  ' Position-based stops get the position array with the entry signal. Other stops
                  ' use the underlyer leg's last order price when the step started and ended on
                  ' the same record, and its previous order price otherwise. When that leg is
                  ' absent, fEntryValue keeps whatever it held before.
                  If oCondition.Stop.PositionBased Then
                     oSignals.AddSignal(nSignal, oData.fEntryValue, nEndEntryRec, oData.aoPositions)
                     oSignals.AddSignal(enuSignals.SIG_CLOSE_ALL_POSITIONS, oData.nPlotEndRec)
                  Else
                     If oData.colPositions.ContainsKey(oData.nUnderlyerLegID) Then
                        If oData.nStartRec = oData.nEndRec Then
                           fEntryValue = oData.colPositions(oData.nUnderlyerLegID).fLastOrderPrice
                        Else
                           fEntryValue = oData.colPositions(oData.nUnderlyerLegID).fPrevOrderPrice
                        End If
                     End If
                     oSignals.AddSignal(nSignal, fEntryValue, nEndEntryRec)
                     oSignals.AddSignal(enuSignals.SIG_CLOSE_ALL_POSITIONS, oData.nPlotEndRec)
                  End If

                  If oCondition.Plot(oData.oDP, oSignals, goIndiLib, oSystemPlot, oDisplaySettings, oData.anLongScore, oData.anShortScore, oStopPlotInfo) Then
                     If oStopPlotInfo IsNot Nothing Then
                        oStopsPlotInfo.Stops.Add(oStopPlotInfo)
                     End If
                  End If

                  ' The list is cleared so the next condition starts with no signals.
                  oSignals.Reset()

               End If

            End If

         Next

      End If

   End Sub

#Region "Fulcrums"


   ''' <summary>
   ''' Stores the colour, width and style for line number nNumLines in slot nNumLines - 1. It
   ''' therefore expects the count to already include the line that PlotLine just added. The three
   ''' arrays grow together by 16 slots when needed. Example: with empty arrays and nNumLines 1, the
   ''' size becomes 16 and slot 0 is written.
   ''' </summary>
   Private Sub AddFulcrumDiplayLine(nNumLines As Integer, atFulcrumInfo As CPlottableBase.TypeFulcrumPlotInfo, ByRef anLineColor() As Integer,
                                    ByRef anLineWidth() As Short, ByRef anLineStyle() As enuLineStyle)
      Dim nArraySize As Integer
      If (nNumLines = 0) Then Exit Sub
      If anLineColor IsNot Nothing Then nArraySize = anLineColor.Length
      If nNumLines + 1 > nArraySize Then
         nArraySize += 16
         ReDim Preserve anLineColor(nArraySize - 1)
         ReDim Preserve anLineWidth(nArraySize - 1)
         ReDim Preserve anLineStyle(nArraySize - 1)
      End If
      anLineColor(nNumLines - 1) = atFulcrumInfo.nColor
      anLineWidth(nNumLines - 1) = atFulcrumInfo.nWidth
      anLineStyle(nNumLines - 1) = atFulcrumInfo.nStyle
   End Sub


   ''' <summary>
   ''' Recalculates the fulcrum levels and reads a style for each of four line kinds. For every
   ''' order whose exit lies in the visible window, it adds horizontal lines from the fulcrum record
   ''' to the fulcrum end record, then draws them all in one call. PlotLine fills coordinates,
   ''' colours and widths, while AddFulcrumDiplayLine fills a second, parallel set of colour, width
   ''' and style arrays.
   ''' </summary>
   Private Sub PlotFulcrums(sUniqueID As String, sStrategyName As String, oDP As CNSDPBase, nStartRec As Integer, nNumRec As Integer, oPlot As CSystemPlotExBase, _
                            bFulcrum As Boolean, oFulcrum As IFulcrum, oFulcrumMgr As IFulcrumManager, _
                            nEntryType As ITradePlan.enuEntryType, aoOrders() As COrderStrategy, oDisplaySettings As INSDisplaySettings)

      Dim fFulcrumLevel As Single
      Dim fFulcrumDownLevel As Single
      Dim afStopXVals()() As Single
      Dim afStopYVals()() As Single
      Dim anLineColor() As Integer
      Dim anLineWidth() As Short
      Dim nNumLines As Integer
      Dim nFulcrumRec As Integer
      Dim bPlotLongFulcrum As Boolean
      Dim bPlotShortFulcrum As Boolean
      Dim aoFulcrumLevels() As Single
      Dim aoFulcrumDownLevels() As Single
      Dim bFulcrumLongs As Boolean
      Dim bFulcrumShorts As Boolean
      Dim sFulcrumInfo() As CPlottableBase.TypeFulcrumPlotInfo = New CPlottableBase.TypeFulcrumPlotInfo(3) {}
      Dim anFulcrumPlotColor() As Integer
      Dim anFulcrumPlotWidth() As Short
      Dim aenFulcrumPlotStyle() As enuLineStyle
      Dim nDefaultStyle As Integer
      Dim nLine As Integer

      'If set up for fulcrums, see if the fulcrum point changes.
      If bFulcrum Then
         ' The flag is replaced by the calculation's result, so a failed calculation ends the
         ' routine on the next line.
         bFulcrum = CalculateFulcrumPosition(sStrategyName, sUniqueID, oDP, aoFulcrumLevels, aoFulcrumDownLevels, bFulcrumLongs, bFulcrumShorts)
      End If

      If bFulcrum = False Then Exit Sub

      ' These names also form the display-settings sections, read as "Fulcrum_" followed by the
      ' name.
      sFulcrumInfo(0).sName = "Long Position"
      sFulcrumInfo(1).sName = "Short Position"
      sFulcrumInfo(2).sName = "Trade Cushion"
      sFulcrumInfo(3).sName = "Fulcrum Zone"

      ' Get the display settings. 
      nDefaultStyle = enuLineStyle.LINE_SOLID

      ' The first two kinds default to solid lines. From index 2 onward the default stays dashed,
      ' because nDefaultStyle is never reset.
      For nLine = 0 To sFulcrumInfo.Length - 1
         sFulcrumInfo(nLine).nColor = oDisplaySettings.LineColor("Fulcrum_" & sFulcrumInfo(nLine).sName, "Color", ColorTranslator.ToWin32(Color.Black))
         sFulcrumInfo(nLine).nWidth = oDisplaySettings.LineWidth("Fulcrum_" & sFulcrumInfo(nLine).sName, "Width", CShort(1))
         ' The cushion and zone lines are dashed
         If nLine > 1 Then nDefaultStyle = enuLineStyle.LINE_DASH
         sFulcrumInfo(nLine).nStyle = oDisplaySettings.LineStyle("Fulcrum_" & sFulcrumInfo(nLine).sName, "Style", nDefaultStyle)
      Next

      For Each oOrder As COrderStrategy In aoOrders

         ' The window is inclusive: start 100 with 50 records accepts exits 100 through 149.
         If oOrder.nExitRec >= nStartRec And oOrder.nExitRec <= nStartRec + nNumRec - 1 Then

            nFulcrumRec = oOrder.nFulcrumRec

            ' Orders with no positive fulcrum record are skipped.
            If bFulcrum And nFulcrumRec > 0 Then

               ' Get the fulcrum levels for this order. 
               If bFulcrumLongs Then fFulcrumLevel = aoFulcrumLevels(nFulcrumRec)
               If bFulcrumShorts Then fFulcrumDownLevel = aoFulcrumDownLevels(nFulcrumRec)

               ' Cushion and zone levels are read from oFulcrum after this call, so it must run
               ' before any plotting for this order.
               oFulcrumMgr.EstablishFulcrumLevels(oDP, nFulcrumRec, fFulcrumLevel, fFulcrumDownLevel, oFulcrum)

               ' A long line needs long fulcrums and an entry type other than DIP_SHORT. When the
               ' fulcrum respects signal direction, the order must also be long. The short flag
               ' mirrors this with DIP_LONG and short orders.
               bPlotLongFulcrum = bFulcrumLongs AndAlso nEntryType <> ITradePlan.enuEntryType.DIP_SHORT AndAlso _
                  IIf(oFulcrum.RespectSignalDirection, oOrder.bLong, True)
               bPlotShortFulcrum = bFulcrumShorts AndAlso nEntryType <> ITradePlan.enuEntryType.DIP_LONG AndAlso _
                  IIf(oFulcrum.RespectSignalDirection, CBool(oOrder.bLong = False), True)

               ' Plot the fulcrum. 
               If bPlotLongFulcrum Then
                  PlotLine(nFulcrumRec, fFulcrumLevel, oOrder.nFulcrumEndRec, fFulcrumLevel, nNumLines, afStopXVals, afStopYVals, _
                           anLineColor, anLineWidth, nNumLines)
                  AddFulcrumDiplayLine(nNumLines, sFulcrumInfo(0), anFulcrumPlotColor, anFulcrumPlotWidth, aenFulcrumPlotStyle)
               End If
               If bPlotShortFulcrum Then
                  PlotLine(nFulcrumRec, fFulcrumDownLevel, oOrder.nFulcrumEndRec, fFulcrumDownLevel, nNumLines, afStopXVals, afStopYVals, _
                           anLineColor, anLineWidth, nNumLines)
                  AddFulcrumDiplayLine(nNumLines, sFulcrumInfo(1), anFulcrumPlotColor, anFulcrumPlotWidth, aenFulcrumPlotStyle)
               End If

               ' Plot the trade cushion levels if active. 
               If oFulcrum.TradingCushionActive Then
                  If bPlotLongFulcrum Then
                     PlotLine(nFulcrumRec, oFulcrum.TradingUpperCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.TradingUpperCushionLevel, nNumLines, _
                              afStopXVals, afStopYVals, anLineColor, anLineWidth, nNumLines)
                     AddFulcrumDiplayLine(nNumLines, sFulcrumInfo(2), anFulcrumPlotColor, anFulcrumPlotWidth, aenFulcrumPlotStyle)
                  End If
                  If bPlotShortFulcrum Then
                     PlotLine(nFulcrumRec, oFulcrum.TradingLowerCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.TradingLowerCushionLevel, nNumLines, _
                              afStopXVals, afStopYVals, anLineColor, anLineWidth, nNumLines)
                     AddFulcrumDiplayLine(nNumLines, sFulcrumInfo(2), anFulcrumPlotColor, anFulcrumPlotWidth, aenFulcrumPlotStyle)
                  End If
               End If

               ' Plot the Fulcrum zone if active. 
               If oFulcrum.FulcrumCushionActive Then
                  If bPlotLongFulcrum Then
                     PlotLine(nFulcrumRec, oFulcrum.FulcrumUpperCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.FulcrumUpperCushionLevel, nNumLines, _
                              afStopXVals, afStopYVals, anLineColor, anLineWidth, nNumLines)
                     AddFulcrumDiplayLine(nNumLines, sFulcrumInfo(3), anFulcrumPlotColor, anFulcrumPlotWidth, aenFulcrumPlotStyle)
                  End If
                  If bPlotShortFulcrum Then
                     PlotLine(nFulcrumRec, oFulcrum.FulcrumLowerCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.FulcrumLowerCushionLevel, nNumLines, _
                              afStopXVals, afStopYVals, anLineColor, anLineWidth, nNumLines)
                     AddFulcrumDiplayLine(nNumLines, sFulcrumInfo(3), anFulcrumPlotColor, anFulcrumPlotWidth, aenFulcrumPlotStyle)
                  End If
               End If

            End If

         End If

      Next   ' Every order. 

      ' One call draws every accumulated line across all records, from 0 to NumRec - 1.
      PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afStopXVals, afStopYVals, anLineColor, anLineWidth, nNumLines, _
                         anFulcrumPlotColor, aenFulcrumPlotStyle, anFulcrumPlotWidth)

   End Sub

#End Region

   ''' <summary>
   ''' Looks up an option contract only for option market buy or write orders. Buying passes True to
   ''' the lookup, and any other order class returns Nothing.
   ''' </summary>
   Public Shared Function CreateOptionContractInOrder(oOrder As ITradePlanOrder, oDp As CNSDPBase, nRec As Integer, bForceModeledData As Boolean) As IOptionContract

      Dim oOptionContract As IOptionContract

      With oOrder

         If .OrderClass = IOrder.enuOrderClass.BUY_OPTION_MARKET Or .OrderClass = IOrder.enuOrderClass.WRITE_OPTION_MARKET Then
            oOptionContract = oDp.OptionData.GetContractsByInTheMoney(.OptionOffsetAmount, .OptionITM, .OptionOffset, .OptionRoll, .OptionExpiration,
                  IIf(.OrderClass = IOrder.enuOrderClass.BUY_OPTION_MARKET, True, False), oDp.Close(nRec), oDp.Date(nRec), oDp.Symbol, False, False, bForceModeledData)
         End If

      End With

      Return oOptionContract

   End Function

   ''' <summary>
   ''' A long entry is accepted for BOTH_SIDES or DIP_LONG, and a short entry for BOTH_SIDES or
   ''' DIP_SHORT.
   ''' </summary>
   Private Function IsValidEntry(bLong As Boolean, nCurrentSig As Integer, nEntryType As ITradePlan.enuEntryType) As Boolean
      ' Check the Entry type. Only use entries. 
      IsValidEntry = ((bLong AndAlso nEntryType = ITradePlan.enuEntryType.BOTH_SIDES) Or (bLong AndAlso nEntryType = ITradePlan.enuEntryType.DIP_LONG)) Or
         ((Not bLong AndAlso nEntryType = ITradePlan.enuEntryType.BOTH_SIDES) Or (Not bLong AndAlso nEntryType = ITradePlan.enuEntryType.DIP_SHORT))

      ' The signal must also have none of the bits of the first mask set, or else all the bits of
      ' the second mask set.
      IsValidEntry = IsValidEntry AndAlso (((nCurrentSig And 196608) = 0) Or ((nCurrentSig And 1048576) = 1048576))
   End Function

   ''' <summary>
   ''' For a primary target the exposure is simply the initial quantity. Otherwise it is the largest
   ''' initial quantity times percent / 100 over all entry and exit orders. Example: quantity 200
   ''' with orders at 25% and 60% gives 120. With no such orders, or only negative exposures, the
   ''' result is 0.
   ''' </summary>
   Private Function LargestExposure(oPlan As ITradePlan) As Single

      Dim fExposure As Single, fLargestExposure As Single

      If oPlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.PrimaryTarget Then
         Return CSng(oPlan.InitialQuantity)
      End If

      For Each oStep As ITradeStep In oPlan.Steps
         For Each oCondition As ITradeCondition In oStep.Conditions
            If oCondition.ConditionType = ITradeCondition.enuConditionType.ENTRY_CONDITION Or oCondition.ConditionType = ITradeCondition.enuConditionType.EXIT_CONDITION Then
               For Each oOrder As ITradePlanOrder In oCondition.Orders
                  fExposure = oPlan.InitialQuantity * (oOrder.QuantityPercent / 100)
                  If fExposure > fLargestExposure Then
                     fLargestExposure = fExposure
                  End If
               Next
            End If
         Next
      Next

      Return fLargestExposure

   End Function

   ''' <summary>
   ''' Appends a filled order record at index nNumPlanOrders and advances the ByRef counter. The
   ''' exchange rate is set for this record and fill price first, so the commission and
   ''' exchange-rate reads below use it.
   ''' </summary>
   Private Sub AppendOrder(oOrder As COrderStrategy,
                           oPosition As CTradePlanPosition,
                           oCurrentCondition As ITradeCondition,
                           fQuantity As Single,
                           dStopPrice As Double,
                           dLimitPrice As Double,
                           fFillPrice As Single,
                           nRecord As Integer,
                           dDate As Date,
                           nTBO As Integer,
                           nCurrentStep As Integer,
                           nLegID As Integer,
                           sCondition As String,
                           tCommissions As TypeTradeCommissions,
                           bEntry As Boolean, fUnderlyerPrice As Single,
                           ByRef nNumPlanOrders As Integer)

      ' Example: with length 4 and count 4 the array grows to upper bound 8, giving nine slots.
      If oOrder.aoOrderTradePlan.Length >= nNumPlanOrders Then ReDim Preserve oOrder.aoOrderTradePlan(nNumPlanOrders * 2)

      oPosition.oProfitData.SetExchangeRate(nRecord, fFillPrice)

      oOrder.aoOrderTradePlan(nNumPlanOrders) = New COrderTradePlan
      With oOrder.aoOrderTradePlan(nNumPlanOrders)
         .sSymbol = oPosition.sSymbol
         .sCountry = oPosition.sCountry
         .sExchange = oPosition.sExchange
         .nSymbolType = oPosition.nSymbolType
         .fQuantity = fQuantity
         .dDate = dDate
         ' With no condition, or a leg index beyond the condition's orders, the record falls back
         ' to an active market-on-open order.
         If oCurrentCondition Is Nothing OrElse nLegID >= oCurrentCondition.Orders.Count Then
            .nOrderEvent = IOrder.enuOrderEvent.ACTIVE
            .nOrderType = IOrder.enuOrderType.MARKET_ONOPEN_ORDER
         Else
            .nOrderType = oCurrentCondition.Orders(nLegID).OrderType
            .nOrderEvent = oCurrentCondition.Orders(nLegID).OrderEvent
         End If
         .nTBO = nTBO
         .fPrice = fFillPrice
         .dStopPrice = dStopPrice
         .dLimitPrice = dLimitPrice
         .fUnderlyerPrice = fUnderlyerPrice
         .sCondition = sCondition
         .fCommissions = CalcTradePlanCommissions(tCommissions, oPosition.oProfitData, fFillPrice, fQuantity, bEntry)
         .fExchangeRate = oPosition.oProfitData.ExchangeRate
         .dMargin = oPosition.oProfitData.Margin
         .dPriceFactor = oPosition.oProfitData.PriceFactor
         .nStep = nCurrentStep
         .nLegID = nLegID
         ' A record is marked as on the main symbol only when the position has no alternate
         ' symbol, which is otherwise cloned onto the record.
         .bMainSymbol = oPosition.oSymbolX Is Nothing
         If oPosition.oSymbolX IsNot Nothing Then .oTradeOnSymbolX = oPosition.oSymbolX.Clone
      End With

      nNumPlanOrders += 1

   End Sub

   ''' <summary>
   ''' Builds a pending order record from a plan order at the last bar. The fill price is the last
   ''' close, stop and limit prices come from the order's offsets, and the quantity is one unit,
   ''' signed by the action.
   ''' </summary>
   Private Sub AppendOrder(oOrder As COrderStrategy,
                           oTPOrder As ITradePlanOrder,
                           oDP As CNSDPBase,
                           nCurrentStep As Integer,
                           oCurrentCondition As ITradeCondition,
                           ByRef nNumPlanOrders As Integer)

      Dim oSymbol As IOptionContract

      Dim dStopPrice As Double
      Dim dLimitPrice As Double
      Dim fFillPrice As Single

      ' Example: with length 3 and count 3 the array grows to upper bound 3, so slot 3 exists for
      ' the write below.
      If oOrder.aoOrderTradePlan.Length >= nNumPlanOrders Then ReDim Preserve oOrder.aoOrderTradePlan(nNumPlanOrders)

      fFillPrice = oDP.Close(oDP.NumRec - 1)

      oOrder.aoOrderTradePlan(nNumPlanOrders) = New COrderTradePlan
      With oOrder.aoOrderTradePlan(nNumPlanOrders)
         ' For option orders the contract is looked up with modeled data forced, and its Last
         ' price is taken from the historical close when it is zero. Stop and limit prices are
         ' then computed against the contract. The record's symbol stays the underlying, and the
         ' contract is recorded further down as the trade-on symbol.
         If oTPOrder.OrderClass = IOrder.enuOrderClass.BUY_OPTION_MARKET OrElse oTPOrder.OrderClass = IOrder.enuOrderClass.WRITE_OPTION_MARKET Then
            oSymbol = CreateOptionContractInOrder(oTPOrder, oDP, oDP.NumRec - 1, True)
            If Not oSymbol Is Nothing AndAlso oSymbol.Last = 0 Then oSymbol.Last = oSymbol.HistClose(oDP, oDP.NumRec - 1)
            .sSymbol = oDP.Symbol
            .nSymbolType = oDP.SymbolType
            Dim bIsCall As Boolean = (oTPOrder.OrderClass = IOrder.enuOrderClass.BUY_OPTION_MARKET)
            If oSymbol IsNot Nothing Then
               dStopPrice = PelviLix.COrderUtils.GetPriceFromOffset(oDP, oSymbol.Contract, oDP.NumRec - 1, oTPOrder.ATRPeriods, oTPOrder.StopOffset, _
                                                                     oTPOrder.StopOffsetDirection, oTPOrder.StopOffsetUnit, fFillPrice, bIsCall)
               dLimitPrice = PelviLix.COrderUtils.GetPriceFromOffset(oDP, oSymbol.Contract, oDP.NumRec - 1, oTPOrder.ATRPeriods, oTPOrder.LimitOffset, _
                                                                      oTPOrder.LimitOffsetDirection, oTPOrder.LimitOffsetUnit, fFillPrice, bIsCall)
            End If

         Else
            .sSymbol = oDP.Symbol
            .nSymbolType = oDP.SymbolType
            dStopPrice = PelviLix.COrderUtils.GetPriceFromOffset(oDP, oDP.NumRec - 1, oTPOrder.ATRPeriods, oTPOrder.StopOffset, oTPOrder.StopOffsetDirection, _
                                                                  oTPOrder.StopOffsetUnit, fFillPrice)
            dLimitPrice = PelviLix.COrderUtils.GetPriceFromOffset(oDP, oDP.NumRec - 1, oTPOrder.ATRPeriods, oTPOrder.LimitOffset, oTPOrder.LimitOffsetDirection, _
                                                                   oTPOrder.LimitOffsetUnit, fFillPrice)
         End If
         .sCountry = oDP.Country
         .sExchange = oDP.Exchange
         ' BUY and BUY_TO_COVER give +1, and every other action gives -1.
         .fQuantity = IIf(oTPOrder.OrderAction = IOrder.enuOrderAction.BUY OrElse oTPOrder.OrderAction = IOrder.enuOrderAction.BUY_TO_COVER, 1, -1)
         .dDate = oDP.Date(oDP.NumRec - 1)
         If oCurrentCondition Is Nothing OrElse oTPOrder.LegID >= oCurrentCondition.Orders.Count Then
            .nOrderType = IOrder.enuOrderType.MARKET_ONOPEN_ORDER
            .nOrderEvent = IOrder.enuOrderEvent.ACTIVE
         Else
            .nOrderType = oTPOrder.OrderType
            .nOrderEvent = oTPOrder.OrderEvent
         End If
         ' This cast requires the data provider to be a COTDPBase.
         .nTBO = CType(oDP, COTDPBase).TBO(oDP.NumRec - 1)
         .fPrice = fFillPrice
         .dStopPrice = dStopPrice
         .dLimitPrice = dLimitPrice
         .fUnderlyerPrice = fFillPrice
         If .sCondition Is Nothing Then .sCondition = String.Empty

         .fExchangeRate = oDP.ProfitData.ExchangeRate
         .dMargin = oDP.ProfitData.Margin
         .dPriceFactor = oDP.ProfitData.PriceFactor
         .nStep = nCurrentStep
         .nLegID = oTPOrder.LegID
         .bMainSymbol = oSymbol Is Nothing
         ' The option symbol gets unit price factor, margin and exchange rate, and the record's
         ' price switches from the underlying close to the option's Last.
         If oSymbol IsNot Nothing Then
            .oTradeOnSymbolX = New CSymbolX
            .oTradeOnSymbolX.sSymbol = oSymbol.Contract.Symbol
            .oTradeOnSymbolX.sCountry = oDP.Country
            .oTradeOnSymbolX.sExchange = oDP.Exchange
            .oTradeOnSymbolX.nSymbolType = enuSymbolType.OPTION
            .oTradeOnSymbolX.sUnderlyer = oDP.Symbol
            .oTradeOnSymbolX.dblPriceFactor = 1
            .oTradeOnSymbolX.dblMargin = 1
            .oTradeOnSymbolX.fExchangeRate = 1
            .fPrice = oSymbol.Last
         End If
      End With

      nNumPlanOrders += 1

   End Sub


   ''' <summary>
   ''' Returns the first order whose entry record matches, so the earliest one wins when several
   ''' match. It returns Nothing when the array is Nothing or no order matches.
   ''' </summary>
   Private Function FindOrder(aoOrders() As COrderStrategy, nEntryRec As Integer) As COrderStrategy
      ' Find the order with this entry record. 
      Dim oOrder As COrderStrategy

      If aoOrders Is Nothing Then Return Nothing
      For Each oOrder In aoOrders
         If oOrder.nEntryRec = nEntryRec Then Return oOrder
      Next
      Return Nothing
   End Function
End Class
