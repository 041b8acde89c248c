' Computes, checks and draws a trailing stop that moves only on candles that go against the trade.
' For a long, each bar closing below its open sets a candidate level a cushion below that bar's
' low (or close). For a short, each bar closing above its open sets one a cushion above its high
' (or close). GetStop turns the cushion parameter into a price distance in ATR, percent, pip or
' point units, and CalculateParamEx runs that conversion backwards. CalculateExitEx walks the bars
' of one trade to find the exit, while PlotEx replays the same trailing rule for every trade in
' the signals and draws it; all of them read the inherited parameter array, unit and entry option.
Option Strict On
Option Explicit On

Imports CallaRo

Public Class CStopIchiCloud
    Inherits CStopBase

    ''' <summary>
    ''' Declares two parameters: a numeric cushion (default 1, 0.25 to 10 in steps of 0.25) and an
    ''' integer ATR period (default 14, 2 to 100 in steps of 10); the optimisation flags are left
    ''' False, as in any newly sized Boolean array.
    ''' </summary>
    Public Sub New()
        Dim sDescription As String = "Signals an exit based on the Ichimoku cloud"
        Dim anColors() As System.Drawing.Color = {Drawing.Color.Red}
        Dim anLineStyle(0) As CallaRo.enuLineStyle
        Dim asLabels() As String = {"Cushion", "ATR Periods"}
        Dim alParamType() As CallaRo.enuParamType = {enuParamType.Numeric, enuParamType.Integer}
        Dim afDefault() As Single = {1, 14}
        Dim afMin() As Single = {0.25, 2}
        Dim afMax() As Single = {10, 100}
        Dim afStep() As Single = {0.25, 10}
        Dim abOptimize(1) As Boolean

        Dim afptMin() As Single = {0.25, 2}
        Dim afptMax() As Single = {10, 100, 0}
        Dim abDisplay(1) As Boolean

        ' The enumeration arguments pass ATR as the price unit and the current close as the entry
        ' calculation option.
        InitializeStop(True, True, enuPriceUnit.ATRUnit, True, True, False, INorriVo.enuEntryCalcOptions.CurrentClose, False)
        InitializeDescription("ICM Trailing Stop", "ICMT", sDescription)
        InitializeDisplaySettings(1, Nothing, anColors, anLineStyle, Nothing)
        InitializeParameters(asLabels.Length, asLabels, alParamType, afDefault)
        InitializeParameterDisplaySettings(afptMin, afptMax, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afMin, afMax, afStep, abOptimize)
    End Sub

    ''' <summary>
    ''' Builds a one-line text from the name, the cushion value and a suffix for the unit; a cushion
    ''' of 1.5 in ATR units ends in "with a stop of 1.5 ATR.", and an unlisted unit gets no suffix.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sPrefix As String

            Select Case mnUnit
                Case enuPriceUnit.PointUnit
                    sPrefix = msName & " with a stop of " & mafParamValue(0).ToString & " points."
                Case enuPriceUnit.PercentUnit
                    sPrefix = msName & " with a stop of " & mafParamValue(0).ToString & " percent."
                Case enuPriceUnit.ATRUnit
                    sPrefix = msName & " with a stop of " & mafParamValue(0).ToString & " ATR."
                Case enuPriceUnit.PIPUnit
                    sPrefix = msName & " with a stop of " & mafParamValue(0).ToString & " PIP."
                Case Else
                    sPrefix = msName & " with a stop of " & mafParamValue(0).ToString & "."
            End Select

            Summary = sPrefix
        End Get
    End Property

    ''' <summary>
    ''' This override and CalculateParam below only forward their arguments unchanged to the public
    ''' Ex versions.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
    End Sub

    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDp As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        CalculateParamEx(fEntryValue, fStopLevel, oDp, oIndicators, lEntryRec, lEndRec, bLong)
    End Sub

    ''' <summary>
    ''' Measures the distance between entry and stop in the direction that a loss would take: entry
    ''' minus stop for a long and stop minus entry for a short, so a long entry of 100 with a stop
    ''' of 97.5 gives 2.5.
    ''' </summary>
    Private Function GetCushion(ByVal lEntry As Integer, ByVal lEnd As Integer, ByRef fEntryValue As Single, ByVal fStopLevel As Single, ByVal bLong As Boolean) As Single
        Return CSng(IIf(bLong, fEntryValue - fStopLevel, fStopLevel - fEntryValue))
    End Function

    ''' <summary>
    ''' Converts a cushion value into a price distance for the selected unit; in ATR mode the ATR is
    ''' read at index lEntryRec - 1 with parameter 1 as its period, so a cushion of 1 with an ATR of
    ''' 2.5 gives a distance of 2.5.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single) As Single
        Dim fATR As Single
        Dim fStopLevel As Single
        If mnUnit = enuPriceUnit.ATRUnit Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
            ' Values at or beyond ±1E38, zero and negatives are rejected, and the distance then
            ' falls back to 1% of fEntryValue, e.g. 1.0 for an entry of 100.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fStopLevel = fValue * fATR
            Else
                fStopLevel = fEntryValue * 0.01!
            End If
        ElseIf mnUnit = enuPriceUnit.PercentUnit Then
            fStopLevel = fEntryValue * fValue / 100.0!
        ElseIf mnUnit = enuPriceUnit.PIPUnit AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            fStopLevel = fValue * CSng(oDP.ProfitData.Pip)
        Else
            fStopLevel = fValue
        End If

        Return fStopLevel
    End Function

    ''' <summary>
    ''' Both side overrides are off, so each trade uses its own long or short direction.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Call PlotEx(oDP, oSignals, oIndicators, oPlot, anLongAdvisor, anShortAdvisor, False, False)
    End Sub

    ''' <summary>
    ''' Only the cushion at index 0 is adjustable, which matches CalculateParamEx writing back only
    ''' mafParamValue(0).
    ''' </summary>
    Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return nParamIndex = 0
        End Get
    End Property

    ''' <summary>
    ''' Sets tExitInfo.nExitBar and nSigExit on the first bar that breaks the level in force and
    ''' leaves nExitBar at its incoming value otherwise; the two loss levels end at those of the
    ''' last bar visited, and bActive shows whether any reversing candle was seen.
    ''' </summary>
    Public Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        'start by setting the next exit bar to the current exit bar
        'well loop from entry bar plus one through exit bar
        'keep track of the active stop 
        'For each cycle initialize the stop to the stop from last cycle
        'check if the exit criteria is met by checking the opposite price
        'set exit flags 
        'if exit criteria not met, then calculate new stop 

        'if exit criteria was met on first bar evaluated, then exit 
        'if exit critera not met on first bar evaluated, then initialize stop
        'and move on to calculate stops for the rest of the bars 

        Dim fOppositePrice() As Single
        Dim fPrice() As Single
        Dim fOpen() As Single
        Dim fClose() As Single
        Dim fLow() As Single
        Dim fHigh() As Single
        Dim fStopLevel As Single
        Dim fActiveStopLevel As Single
        Dim lCurrentBar As Integer
        Dim lExitBar As Integer

        ' Returns without touching tExitInfo when there is no prior bar to read or when ATR mode
        ' has a period that is not positive.
        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.ATRUnit Then Exit Sub

        ' The break test below runs only once a reversing candle has set this flag, so the
        ' entry-based level alone never ends the trade.
        tExitInfo.bActive = False

        lExitBar = tExitInfo.nExitBar 'exit was checked for history therefore it is the next exit bar
        fOpen = oDP.ArrOpen
        fClose = oDP.ArrClose
        ' With bCloseThruStop only closes are compared to the stop, so a bar that trades through
        ' the level but closes back beyond it does not exit.
        If bCloseThruStop = True Then
            fHigh = oDP.ArrClose
            fLow = oDP.ArrClose
        Else
            fHigh = oDP.ArrHigh
            fLow = oDP.ArrLow
        End If

        ' Picks whether trailing levels are measured from closes or from bar extremes: lows for
        ' longs, highs for shorts.
        If mbUseClosePrice = True Then
            fPrice = oDP.ArrClose
            fOppositePrice = oDP.ArrClose
        Else
            fPrice = oDP.ArrHigh
            fOppositePrice = oDP.ArrLow
        End If

        'set the entry value so that its different for each cycle
        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.CurrentClose
                'current close do nothing for now
            Case INorriVo.enuEntryCalcOptions.CurrentOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.LastClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            ' LastExtreme takes the prior bar's low for a long and its high for a short, so the
            ' first stop sits one distance beyond that extreme.
            Case INorriVo.enuEntryCalcOptions.LastExtreme

                If bLong = True Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
        End Select

        'starting stop calculation
        fStopLevel = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0))
        ' The first level is entry minus the distance, rounded with the tick size; entry 100,
        ' cushion 1 and ATR 2.5 give 97.5.
        If bLong = True Then
            fActiveStopLevel = fEntryValue - fStopLevel
            tExitInfo.fCurrentLossLevel = RoundLevel(fActiveStopLevel, oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
            ' Each bar is tested against the level published on earlier bars before that bar's own
            ' candle can move it, so a bar never changes the level that it is tested against.
            For lCurrentBar = lEntryRec To lExitBar
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel  'for current bar initialize the stop level to the next loss level

                'check if the exit condition is met
                If tExitInfo.bActive = True Then
                    'check if the opposite price breaks the stop
                    If fLow(lCurrentBar) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lCurrentBar
                        tExitInfo.nSigExit = enuStops.ikHardStop
                        Exit For
                    End If
                End If

                'exit condition not met so calculate new stop 
                If fOpen(lCurrentBar) > fClose(lCurrentBar) Then
                    'set the stop level for the next bar 
                    fStopLevel = GetStop(oDP, lCurrentBar, fOppositePrice(lCurrentBar), mafParamValue(0))
                    ' The first reversing candle replaces the candidate outright, even below the
                    ' entry stop, and later ones keep the higher value; lows of 98 then 97 with a
                    ' distance of 2 give 96, then max(95, 96) = 96.
                    If tExitInfo.bActive = True Then
                        fActiveStopLevel = Math.Max(fOppositePrice(lCurrentBar) - fStopLevel, fActiveStopLevel)
                    Else
                        fActiveStopLevel = fOppositePrice(lCurrentBar) - fStopLevel
                    End If
                    tExitInfo.bActive = True
                End If

                ' Only a higher level is published, so the next loss level never falls, even when
                ' the first candidate lay under the entry stop.
                If fActiveStopLevel > tExitInfo.fCurrentLossLevel Then
                    'if the new stop is greater than the previous stop set it as the next loss level
                    tExitInfo.fNextLossLevel = RoundLevel(fActiveStopLevel, oDP.TickSize)
                End If
            Next
        Else
            ' The short side mirrors the long: the stop sits above entry, a high (or close) at or
            ' above it exits, bullish candles set candidates at the high (or close) plus the
            ' distance, and only lower levels are published.
            fActiveStopLevel = fEntryValue + fStopLevel
            tExitInfo.fCurrentLossLevel = RoundLevel(fActiveStopLevel, oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
            For lCurrentBar = lEntryRec To lExitBar
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel  'for current bar initialize the stop level to the next loss level

                'check if the exit condition is met
                If tExitInfo.bActive = True Then
                    'check if the opposite price breaks the stop
                    If fHigh(lCurrentBar) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lCurrentBar
                        tExitInfo.nSigExit = enuStops.ikHardStop
                        Exit For
                    End If
                End If

                'exit condition not met so calculate new stop 
                If fOpen(lCurrentBar) < fClose(lCurrentBar) Then
                    'set the stop level for the next bar 
                    fStopLevel = GetStop(oDP, lCurrentBar, fPrice(lCurrentBar), mafParamValue(0))
                    If tExitInfo.bActive = True Then
                        fActiveStopLevel = Math.Min(fPrice(lCurrentBar) + fStopLevel, fActiveStopLevel)
                    Else
                        fActiveStopLevel = fPrice(lCurrentBar) + fStopLevel
                    End If
                    tExitInfo.bActive = True
                End If

                If fActiveStopLevel < tExitInfo.fCurrentLossLevel Then
                    'if the new stop is lower than the previous stop set it as the next loss level
                    tExitInfo.fNextLossLevel = RoundLevel(fActiveStopLevel, oDP.TickSize)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets the cushion parameter by inverting GetStop: it takes the entry-to-stop distance from
    ''' GetCushion and divides it by the unit. A long entry of 100 with a stop of 97.5 gives 2.5,
    ''' which becomes 1 with an ATR of 2.5, or 2.5 in percent mode.
    ''' </summary>
    Public Sub CalculateParamEx(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fTempCushion As Single
        Dim fATR As Single

        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.ATRUnit Then Exit Sub

        'set the entry value "so that its different for each cycle"
        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.CurrentClose
                'current close do nothing for now
            Case INorriVo.enuEntryCalcOptions.CurrentOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.LastClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.LastExtreme
                If bLong = True Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
        End Select

        If bLong = True Then
            fTempCushion = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
        Else
            fTempCushion = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
        End If

        If mnUnit = enuPriceUnit.ATRUnit Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
            ' Without a valid ATR the parameter keeps its previous value; GetStop's 1% fallback
            ' has no counterpart here.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                mafParamValue(0) = fTempCushion / fATR
            End If
        ElseIf mnUnit = enuPriceUnit.PercentUnit Then
            mafParamValue(0) = 100 * fTempCushion / fEntryValue
        ElseIf mnUnit = enuPriceUnit.PIPUnit AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            mafParamValue(0) = fTempCushion / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(0) = fTempCushion
        End If
    End Sub

    ''' <summary>
    ''' Replays each trade from oSignals.GetNextTrade and collects its trailing line. There is no
    ''' break test, so each line runs to lEndBar, and bAlwaysAbove or bAlwaysBelow forces the short
    ''' or the long rule on every trade.
    ''' </summary>
    Public Sub PlotEx(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal bAlwaysAbove As Boolean, ByVal bAlwaysBelow As Boolean)
        Dim lCurrentBar As Integer
        Dim lEntryBar As Integer
        Dim lEndBar As Integer
        Dim bIsTrading As Boolean
        Dim lStartBar As Integer
        Dim fEntryPrice As Single
        Dim fStop As Single
        Dim fStopLevel As Single
        Dim fActiveStopLevel As Single
        Dim bIsLong As Boolean
        Dim fOppositePrice() As Single
        Dim fPrice() As Single
        Dim fOpen() As Single
        Dim fClose() As Single
        Dim afLastXValues() As Single
        Dim nExitBar As Integer
        Dim lLineWidthE As Integer
        Dim lPrePlotBars As Integer
        Dim alLineColorIndexE() As Integer = New Integer(0) {}
        Dim anLineColors() As Short = New Short(0) {}
        Dim afNewXEValues()() As Single = New Single(0)() {}
        Dim afNewYEValues()() As Single = New Single(0)() {}

        If oDP.NumRec <= 0 Then Exit Sub
        If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.ATRUnit Then Exit Sub

        fOpen = oDP.ArrOpen
        fClose = oDP.ArrClose

        If mbUseClosePrice = True Then
            fPrice = oDP.ArrClose
            fOppositePrice = oDP.ArrClose
        Else
            fPrice = oDP.ArrHigh
            fOppositePrice = oDP.ArrLow
        End If

        ' One value per record is shared by all trades; each PlotPolyLine call gets only its own
        ' trade's bar range.
        ReDim afLastXValues(oDP.NumRec - 1)

        ' The first search starts at bar 0 and each later one at the lStartBar returned before;
        ' the loop ends when no trade is found or the entry bar is 0.
        bIsTrading = oSignals.GetNextTrade(0, lEntryBar, lEndBar, lStartBar, nExitBar, fEntryPrice, bIsLong)
        If bAlwaysAbove = True Then bIsLong = False
        If bAlwaysBelow = True Then bIsLong = True
        While bIsTrading = True And lEntryBar > 0

            'set the entry value so that its different for each cycle
            Select Case mnEntryCalcOption
                Case INorriVo.enuEntryCalcOptions.CurrentClose
                'current close do nothing for now
                Case INorriVo.enuEntryCalcOptions.CurrentOpen
                    fEntryPrice = oDP.Open(lEntryBar)
                Case INorriVo.enuEntryCalcOptions.LastClose
                    fEntryPrice = oDP.Close(lEntryBar - 1)
                Case INorriVo.enuEntryCalcOptions.LastExtreme

                    If bIsLong = True Then
                        fEntryPrice = oDP.Low(lEntryBar - 1)
                    Else
                        fEntryPrice = oDP.High(lEntryBar - 1)
                    End If
            End Select

            fStop = GetStop(oDP, lEntryBar, fEntryPrice, mafParamValue(0))
            fActiveStopLevel = CSng(IIf(bIsLong = True, fEntryPrice - fStop, fEntryPrice + fStop))
            fStopLevel = RoundLevel(fActiveStopLevel, oDP.TickSize)

            afLastXValues(lEntryBar) = fStopLevel
            Dim bActive As Boolean = False
            ' lPrePlotBars ends at the first reversing candle after the entry bar, or stays at the
            ' entry bar when none follows, so the drawn segment starts where the stop begins to
            ' trail.
            lPrePlotBars = lEntryBar

            ' Each bar's value is stored before the bar updates it, so the plotted value is the
            ' level in force on that bar.
            For lCurrentBar = lEntryBar To lEndBar
                'plot the stop value 
                afLastXValues(lCurrentBar) = fStopLevel
                If bIsLong = True Then
                    If fOpen(lCurrentBar) > fClose(lCurrentBar) Then

                        If lPrePlotBars = lEntryBar Then
                            lPrePlotBars = lCurrentBar
                        End If

                        fStop = GetStop(oDP, lCurrentBar, fOppositePrice(lCurrentBar), mafParamValue(0))
                        If bActive = True Then
                            fActiveStopLevel = Math.Max(fOppositePrice(lCurrentBar) - fStop, fActiveStopLevel)
                        Else
                            fActiveStopLevel = fOppositePrice(lCurrentBar) - fStop
                        End If

                        bActive = True

                    End If
                Else
                    If fOpen(lCurrentBar) < fClose(lCurrentBar) Then
                        If lPrePlotBars = lEntryBar Then
                            lPrePlotBars = lCurrentBar
                        End If

                        fStop = GetStop(oDP, lCurrentBar, fPrice(lCurrentBar), mafParamValue(0))
                        If bActive = True Then
                            fActiveStopLevel = Math.Min(fPrice(lCurrentBar) + fStop, fActiveStopLevel)
                        Else
                            fActiveStopLevel = fPrice(lCurrentBar) + fStop
                        End If

                        bActive = True

                    End If
                End If

                ' And binds tighter than Or, so the level only rises for a long and only falls for
                ' a short; the value adopted here is not passed through RoundLevel.
                If bIsLong = True And fActiveStopLevel > fStopLevel Or bIsLong = False And fActiveStopLevel < fStopLevel Then
                    fStopLevel = fActiveStopLevel
                End If
            Next

            'plot the calculated stops
            modStops.PlotPolyLine(lPrePlotBars, lEndBar, afLastXValues, 0, afNewXEValues, afNewYEValues, alLineColorIndexE, anLineColors, lLineWidthE)

            'while loop dependents -> next bar//when exit flag is set
            bIsTrading = oSignals.GetNextTrade(lStartBar, lEntryBar, lEndBar, lStartBar, nExitBar, fEntryPrice, bIsLong)
            If bAlwaysAbove = True Then bIsLong = False
            If bAlwaysBelow = True Then bIsLong = True
        End While

        ' All collected segments are drawn in one call over the full record range with the stored
        ' colour, style and width arrays.
        modStops.PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, afNewXEValues, afNewYEValues, alLineColorIndexE, anLineColors, lLineWidthE, manLineColor, manLineStyle, manLineWidth)
    End Sub

End Class
