Option Explicit On

Imports CallaRo
Imports PelviLix


''' <summary>
''' Profit-target exit that closes a trade when price reaches a chosen VWAP band. The target is
''' moved toward price by an ATR cushion.
''' </summary>
Public Class CVWAPProfitStop
    Inherits CStopBase

    Public Sub New()
        ' 8 parameters in the order the methods below read them (mafParamValue(0) to
        ' mafParamValue(7)) and 1 plot lines in the order they read manLineColor.
        Dim asPlotLabel() As String = {"Profit Level"}
        Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Green}
        Dim anLineStyle(0) As enuLineStyle
        Dim anLineWidth() As Short = {1}
        Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Band Method", "Target Band", "Deviation Periods", "Deviation Factor", "Cushion (ATR)", "ATR Periods"}
        Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim afParamDefault() As Single = {1, 1, 1, 1, 20, 1, 0.5F, 14}
        Dim afParamMin() As Single = {1, 1, 1, 0, 2, 0.5F, 0, 1}
        Dim afParamMax() As Single = {4, 10, 3, 3, 100, 3, 5, 100}
        Dim afParamIncrement() As Single = {1, 1, 1, 1, 1, 0.5F, 0.25F, 1}
        Dim abIncludeInOptimization(7) As Boolean
        Dim anNumEnumValues(7) As Integer
        Dim anEnumValue(7)() As Integer
        Dim asFieldEnumLabel(7)() As String
        anNumEnumValues(0) = 4
        anEnumValue(0) = New Integer() {1, 2, 3, 4}
        asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        anNumEnumValues(2) = 3
        anEnumValue(2) = New Integer() {1, 2, 3}
        asFieldEnumLabel(2) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}
        anNumEnumValues(3) = 4
        anEnumValue(3) = New Integer() {0, 1, 2, 3}
        asFieldEnumLabel(3) = New String() {"0 - VWAP", "1 - VWAP +/-1", "2 - VWAP +/-2", "3 - VWAP +/-3"}

        InitializeStop(False, False, enuPriceUnit.ATR, False, True, False, INorriVo.enuEntryCalcOptions.enuEntry, False)
        InitializeDescription("VWAP Profit Target", "VWAP-PT", "Profit target at a chosen VWAP band less an ATR cushion")
        InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
        InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
        InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean,
                               ByVal oDP As CNSDPBase,
                               ByVal oIndicators As CIndicatorLibBase,
                               ByVal lEntryRec As Integer,
                               ByVal fEntryValue As Single,
                               ByVal bCloseThruStop As Boolean,
                               ByVal anLongAdvisor() As Short,
                               ByVal anShortAdvisor() As Short,
                               ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim nEndRec As Integer
        Dim afBands(6)() As Single

        ' An entry at record 0 is skipped because the cushion reads ATR from the record before
        ' each tested bar.
        If lEntryRec <= 0 Then Return

        If mafParamValue(7) <= 0 AndAlso mnUnit = enuPriceUnit.DOLLAR Then
            'SPS value and UNIT from optimzer is 0, or a unit calibration exit (-100)--the optimizer does NOT MEAN to exit here but we want to
            'calibrate this indicator since it has a required input.
            Return
        End If

        ' Parameter 3 is not passed to the bands because it selects the target band. Parameters 6
        ' and 7 are the cushion multiple and the ATR period.
        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, mafParamValue(0) + 1,
                                                CInt(mafParamValue(1)), mafParamValue(2), mafParamValue(4),
                                                mafParamValue(5), oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow,
                                                oDP.ArrClose, oDP.ArrVolume, afBands(0), afBands(1), afBands(2),
                                                afBands(3), afBands(4), afBands(5), afBands(6), Nothing) Then Return

        'We start the check at the start of the next bar after the entry bar (lEntryRec) so set the end rec 
        'to end-1 for the first bar we look at.
        nEndRec = oDP.NumRec - 1
        ' Only bars up to an exit already found are searched, so this target can only move that
        ' exit earlier.
        If nEndRec > tExitInfo.nExitBar Then nEndRec = tExitInfo.nExitBar

        ' No plot or plot arrays are passed; those arrays are only touched when oPlot is set.
        CalcExitInternal(bLong, oDP, oIndicators, Nothing, lEntryRec, nEndRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, afBands, Nothing, Nothing, tExitInfo)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase,
                              ByVal oSignals As CSignalsBase,
                              ByVal oIndicators As CIndicatorLibBase,
                              ByVal oPlot As CSystemPlotBase,
                              ByVal anLongAdvisor() As Short,
                              ByVal anShortAdvisor() As Short)

        Dim lEntryRec As Integer
        Dim lExitRec As Integer
        Dim lExitTradeRec As Integer
        Dim nTradeAction As Integer
        Dim fEntryValue As Single
        Dim bActive As Boolean
        Dim bLong As Boolean
        Dim afBands(6)() As Single
        Dim anRecsForPlot() As Integer
        Dim afValsForPlot() As Single

        If oDP.NumRec <= 0 Then Return

        If mafParamValue(7) <= 0 AndAlso mnUnit = enuPriceUnit.DOLLAR Then
            'SPS value and UNIT from optimzer is 0, or a unit calibration exit (-100)--the optimizer does NOT MEAN to exit here but we want to
            'calibrate this indicator since it has a required input.
            Return
        End If

        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, mafParamValue(0) + 1,
                                                CInt(mafParamValue(1)), mafParamValue(2), mafParamValue(4),
                                                mafParamValue(5), oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow,
                                                oDP.ArrClose, oDP.ArrVolume, afBands(0), afBands(1), afBands(2),
                                                afBands(3), afBands(4), afBands(5), afBands(6), Nothing) Then Return

        'Create array of recs to plot and values to plot.
        ReDim afValsForPlot(oDP.NumRec - 1)
        ReDim anRecsForPlot(oDP.NumRec - 1)

        'Get the first position entry and first position exit.  After that, the exit becomes the
        'next enty so we need to get the exit from the last position entry/exit.
        bActive = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lExitTradeRec, nTradeAction, fEntryValue, bLong)
        ' A trade with entry record 0 is skipped, matching the guard in CalculateExit. The exit
        ' info passed for each trade is a discarded default, so only the drawn line remains.
        While bActive

            'Exit stop after the entry bar--set to false to avoid problems with optimizer (BarTrac cannot
            'handle a NSStop exit on the same bar it was entered).
            If lEntryRec > 0 Then Call CalcExitInternal(bLong, oDP, oIndicators, oPlot, lEntryRec, lExitRec, fEntryValue, False, anLongAdvisor, anShortAdvisor, afBands, anRecsForPlot, afValsForPlot, Nothing)
            bActive = oSignals.GetNextTrade(lExitTradeRec, lEntryRec, lExitRec, lExitTradeRec, nTradeAction, fEntryValue, bLong)
        End While

    End Sub

    ''' <summary>
    ''' Walks from the entry bar to nEndRec, setting the profit level on each bar and marking the
    ''' first bar whose price reaches it. With no hit, nExitBar keeps its prior value. A missing
    ''' band puts the exit on the entry bar.
    ''' </summary>
    Private Sub CalcExitInternal(ByVal bLong As Boolean,
                               ByVal oDP As CNSDPBase,
                               ByVal oIndicators As CIndicatorLibBase,
                               ByVal oPlot As CSystemPlotBase,
                               ByVal lEntryRec As Integer,
                               ByVal nEndRec As Integer,
                               ByVal fEntryValue As Single,
                               ByVal bCloseThruStop As Boolean,
                               ByVal anLongAdvisor() As Short,
                               ByVal anShortAdvisor() As Short,
                               ByVal afBands()() As Single,
                               ByVal anRecsForPlot() As Integer,
                               ByVal afValsForPlot() As Single,
                               ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim afLongPrices() As Single
        Dim afShortPrices() As Single
        Dim nRec As Integer
        Dim nRecForPlot As Integer

        Dim afVWAPBand() As Single = Nothing
        Dim nTargetBandToUse As Integer = CInt(mafParamValue(3))
        'Overall target band selected--this function will determine which band to use.

        If nTargetBandToUse = 0 Then
            afVWAPBand = afBands(3)
        Else
            ' Selector 0 targets the VWAP for both sides. Any other selector n targets the band n
            ' steps above the VWAP for longs and n steps below for shorts. n must be 0 to 3 to
            ' stay within afBands(0 to 6).
            If Not GetVWAPBand(bLong, lEntryRec, oDP, afBands, nTargetBandToUse, afVWAPBand) Then
                tExitInfo.nExitBar = lEntryRec
                tExitInfo.nSigExit = enuStops.PROFIT_TGT_VWAP_BAND
                Return
            End If
        End If
        tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel
        tExitInfo.bActive = True

        ' Close-through needs the close to reach the level. Otherwise an intrabar touch by the
        ' high (long) or the low (short) counts.
        If bCloseThruStop Then
            afLongPrices = oDP.ArrClose
            afShortPrices = oDP.ArrClose
        Else
            afLongPrices = oDP.ArrHigh
            afShortPrices = oDP.ArrLow
        End If

        'Walk from entry rec and calc the Stop for each bar until Stop is hit.
        If bLong Then
            ' The level is recomputed on every bar, including the entry bar, so it follows the
            ' band rather than staying at its entry value.
            For nRec = lEntryRec To nEndRec
                'Calc the current day's stop level based on it's entry bar.  It should remain
                'unchanged until the next bar is Open-To-Close...
                tExitInfo.fCurrentProfitLevel = GetStop(oDP, bLong, nRec, afVWAPBand, mafParamValue)
                If oPlot IsNot Nothing Then
                    anRecsForPlot(nRecForPlot) = nRec
                    afValsForPlot(nRecForPlot) = tExitInfo.fCurrentProfitLevel
                    nRecForPlot += 1
                End If
                tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel
                tExitInfo.bActive = True
                ' The cushion places a long target below its band, so it fills before price
                ' reaches the band itself.
                If afLongPrices(nRec) >= tExitInfo.fCurrentProfitLevel Then
                    ' The target line is drawn only for a trade whose target is hit.
                    If oPlot IsNot Nothing Then _
                        oPlot.PlotPricePolyLine(anRecsForPlot, afValsForPlot, nRecForPlot, manLineColor(0), manLineStyle(0), manLineWidth(0))
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.PROFIT_TGT_VWAP_BAND
                    nRecForPlot = 0
                    Return
                End If
            Next
        Else
            For nRec = lEntryRec To nEndRec
                'Calc the current day's stop level based on it's entry bar.  It should remain
                'unchanged until the next bar is Open-To-Close...
                tExitInfo.fCurrentProfitLevel = GetStop(oDP, bLong, nRec, afVWAPBand, mafParamValue)
                If oPlot IsNot Nothing Then
                    anRecsForPlot(nRecForPlot) = nRec
                    afValsForPlot(nRecForPlot) = tExitInfo.fCurrentProfitLevel
                    nRecForPlot += 1
                End If
                tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel
                tExitInfo.bActive = True
                ' A short target sits above its band, and it fills when the low, or the close,
                ' falls to it.
                If afShortPrices(nRec) <= tExitInfo.fCurrentProfitLevel Then
                    If oPlot IsNot Nothing Then _
                        oPlot.PlotPricePolyLine(anRecsForPlot, afValsForPlot, nRecForPlot, manLineColor(0), manLineStyle(0), manLineWidth(0))
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.PROFIT_TGT_VWAP_BAND
                    nRecForPlot = 0
                    Exit For
                End If
            Next
        End If

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            ' We define here the summary to display while in Optimization run
            Select Case mnUnit
                Case enuPriceUnit.NONE
                    Return "Profit Target Loss Stop based on VWAP bands"
                Case enuPriceUnit.TICKS
                    Return "Profit Target Loss Stop based on VWAP bands"
                Case enuPriceUnit.DOLLAR
                    Return "Profit Target Loss Stop based on VWAP bands"
                Case enuPriceUnit.POINTS
                    Return "Profit Target Loss Stop based on VWAP bands"
                Case Else
                    Return "Profit Target Loss Stop based on VWAP bands"
            End Select
        End Get
    End Property

    '  - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    Private Function GetStop(ByVal oDp As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal afVWAPBand() As Single, ByVal afParams() As Single) As Single

        Dim fDayOpen As Single = afVWAPBand(nEntryRec)
        Return CalcStop(oDp, bLong, fDayOpen, CInt(afParams(7)), afParams(6), nEntryRec)

    End Function

    '  - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    Private Function CalcStop(ByVal oDp As CNSDPBase, ByVal bLong As Boolean, ByVal fVWAPBandLevel As Single, ByVal nATRPeriod As Integer, ByVal fCushionSize As Single, ByVal nEntryRec As Integer) As Single

        Dim fATR As Single
        Dim fTgtCushion As Single

        ' ATR is read at the record before the tested bar, so nEntryRec must be at least 1.
        fATR = oDp.ATREx(nEntryRec - 1, nATRPeriod)
        ' Only a finite, positive ATR is used; otherwise the cushion falls back to 1% of the band.
        ' For example, ATR 2 with cushion 0.5 gives 1.0, so a band at 100 yields a long target of
        ' 99 and a short target of 101 before tick rounding.
        If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
            fTgtCushion = fATR * fCushionSize
        Else
            fTgtCushion = fVWAPBandLevel * 0.01F
        End If
        Return RoundLevel(fVWAPBandLevel + CType(IIf(bLong, -fTgtCushion, fTgtCushion), Single), oDp.TickSize)

    End Function

    '  - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    Private Function GetVWAPBand(ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal oDP As CNSDPBase, ByVal afBands()() As Single, ByVal nBandToUse As Integer, ByRef afStopBand() As Single) As Boolean
        ' For example, selector 1 gives afBands(4) for a long and afBands(2) for a short. The
        ' function returns False when that band array is Nothing.
        If bLong Then
            afStopBand = afBands(3 + nBandToUse)
        Else
            afStopBand = afBands(3 - nBandToUse)
        End If

        Return Not afStopBand Is Nothing
    End Function

End Class
