' Computes VWAP and three deviation bands on each side through CVWAPBandsIndicator.indVWAPBands,
' then scans the chosen bands for bounce setups and adds long or short signals. The constructor
' registers 14 parameters and 7 plot lines with the base class. CreateSignals and CreatePlot each
' rebuild the bands, pick the bands named by the Band parameter, and call RunSystemSignals once
' per direction and band. RunSystemSignals cuts a band series into runs of constant level and
' hands each run to TestVWAPLevel. TestVWAPLevel looks for ARM bars and checks each one with
' IsValidPenetration, IsValidAnchor and IsPriceAcrossTrigger before it records a signal bar.
Imports CallaRo

Public Class CSystemVWAPBounce
    Inherits CSystemBase

    Public Sub New()
        ' 14 parameters in the order the methods below read them (mafParamValue(0) to
        ' mafParamValue(13)) and 7 plot lines in the order they read manLineColor.
        Dim asPlotLabel() As String = {"VWAP +1", "VWAP +2", "VWAP +3", "VWAP", "VWAP -1", "VWAP -2", "VWAP -3"}
        Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Red, System.Drawing.Color.Red, System.Drawing.Color.Red, System.Drawing.Color.Blue, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Green}
        ' Never filled, so all seven lines keep the default enuLineStyle value.
        Dim anLineStyle(6) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1, 1, 1, 1, 1, 1}
        Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Band", "Band Method", "Deviation Periods", "Anchor Size (ATR)", "Anchor Lookback", "ARM Level (ATR)", "Cushion Size (ATR)", "Trigger Distance (ATR)", "Trigger Time", "ATR Periods", "Deviation Factor", "Plot Bands"}
        Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}
        ' Defaults, in parameter order: daily boundary, VWAP line only, deviation over 20 bars,
        ' anchor 1 ATR within 10 bars, ARM 0.5 ATR, cushion 1 ATR, trigger 0.5 ATR within 5 bars,
        ' 14-bar ATR, factor 1, bands plotted.
        Dim afParamDefault() As Single = {1, 1, 0, 1, 20, 1, 10, 0.5F, 1, 0.5F, 5, 14, 1, 1}
        Dim afParamMin() As Single = {1, 1, 0, 1, 2, 0, 1, 0, 0, 0, 0, 1, 0.5F, 0}
        Dim afParamMax() As Single = {4, 10, 4, 3, 100, 5, 50, 3, 5, 3, 20, 100, 3, 1}
        Dim afParamIncrement() As Single = {1, 1, 1, 1, 1, 0.25F, 1, 0.25F, 0.25F, 0.25F, 1, 1, 0.5F, 1}
        ' Left all False, so no parameter is flagged for optimization even though ranges and steps
        ' are given.
        Dim abIncludeInOptimization(13) As Boolean
        ' Only the enum parameters (indices 0, 2 and 3) get values and labels below; every other
        ' slot stays 0 or Nothing.
        Dim anNumEnumValues(13) As Integer
        Dim anEnumValue(13)() As Integer
        Dim asFieldEnumLabel(13)() As String
        anNumEnumValues(0) = 4
        anEnumValue(0) = New Integer() {1, 2, 3, 4}
        asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        anNumEnumValues(2) = 5
        anEnumValue(2) = New Integer() {0, 1, 2, 3, 4}
        asFieldEnumLabel(2) = New String() {"0 - VWAP", "1 - VWAP +/-1", "2 - VWAP +/-2", "3 - VWAP +/-3", "4 - All"}
        anNumEnumValues(3) = 3
        anEnumValue(3) = New Integer() {1, 2, 3}
        asFieldEnumLabel(3) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}

        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("VWAP Bounce", "VWAP-B", "Enters when price pulls back to a VWAP band (ARM), had reached the anchor within the lookback, and closes through the trigger before breaking the cushion")
        InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
        InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
        InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
    End Sub

    ''' <summary>
    ''' Warmup is the larger of the maximum Deviation Periods and the maximum ATR Periods. With the
    ''' maximums set in the constructor (100 and 100) this gives 100 bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(CInt(afMaxParm(4)), CInt(afMaxParm(11)))
    End Function

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim afVWAPBand As Single() = Nothing
        Dim aafVWAPBandLevels(3)() As Single
        Dim aafOscilatorLevels(3)() As Single
        Dim oDPBase As CNSDPBase = oDP
        Dim oIndLib As CIndicatorLibBase = oIndicators
        Dim nBarIndexStart As Integer = nStartRec
        ' The record range is inclusive, so records 100 to 199 give a count of 100.
        Dim nBarIndexCount As Integer = nEndRec - nStartRec + 1
        ' The Boundary value is raised by one before the cast, so enum choices 1 to 4 become
        ' enuPeriodicity values 2 to 5.
        Dim nVWAPOption As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)
        Dim nStDevOption As Integer = CInt(mafParamValue(3))
        Dim nIgnoreIntradayData As Integer = CInt(mafParamValue(1))
        Dim nCalcHistory As Integer = CInt(mafParamValue(4))
        Dim fADJATRMULT As Single = mafParamValue(12)
        Dim adtBarDate As DateTime() = oDP.ArrDate()
        Dim afHighPrice As Single() = oDP.ArrHigh()
        Dim afLowPrice As Single() = oDP.ArrLow()
        Dim afClosePrice As Single() = oDP.ArrClose()
        Dim afVolume As Single() = oDP.ArrVolume()
        Dim nLineIndex As Integer, aanCrossovers As Integer() = Nothing
        ' The level arrays are declared with four slots, but only slots 0 to 2 are filled here.
        ' The VWAP band outputs go in from index 2 down to 0, and the oscillator outputs go in
        ' from 0 up to 2. If the indicator reports failure, no signals are added.
        If Not CVWAPBandsIndicator.indVWAPBands(oDPBase, oIndLib, nBarIndexStart, nBarIndexCount, nVWAPOption, nIgnoreIntradayData, nStDevOption, nCalcHistory, fADJATRMULT, adtBarDate, afHighPrice, afLowPrice, afClosePrice, afVolume, aafVWAPBandLevels(2), aafVWAPBandLevels(1), aafVWAPBandLevels(0), afVWAPBand, aafOscilatorLevels(0), aafOscilatorLevels(1), aafOscilatorLevels(2), aanCrossovers) Then Exit Sub


        ' Band parameter: 0 tests only the VWAP line, 1 to 3 test one band on each side, and 4
        ' tests the VWAP line and all three bands.
        nLineIndex = CInt(mafParamValue(2))
        If nLineIndex = 4 OrElse nLineIndex = 0 Then
            ' With the VWAP line passed as both filter and level, a long run only continues on
            ' bars whose high reaches VWAP. Arguments map to cushion (8), trigger distance (9),
            ' anchor size (5), anchor lookback (6), trigger time (10), ATR periods (11) and ARM
            ' level (7). Breakout and reversal are both off.
            RunSystemSignals(True, afVWAPBand, afVWAPBand, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3), False, mafParamValue(7), False)
            RunSystemSignals(False, afVWAPBand, afVWAPBand, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3), False, mafParamValue(7), False)
        End If

        If nLineIndex = 4 Then
            ' Long setups are tested against the oscillator outputs (plotted as the +1 to +3
            ' lines) and short setups against the VWAP band outputs (plotted as the -1 to -3
            ' lines).
            For i As Integer = 0 To 2
                RunSystemSignals(True, afVWAPBand, aafOscilatorLevels(i), oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(i), False, mafParamValue(7), False)
                RunSystemSignals(False, afVWAPBand, aafVWAPBandLevels(i), oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3 + i), False, mafParamValue(7), False)
            Next
        ElseIf nLineIndex > 0 Then
            ' Band choice 1 to 3 maps to array index 0 to 2.
            RunSystemSignals(True, afVWAPBand, aafOscilatorLevels(nLineIndex - 1), oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(nLineIndex), False, mafParamValue(7), False)
            RunSystemSignals(False, afVWAPBand, aafVWAPBandLevels(nLineIndex - 1), oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3 + nLineIndex), False, mafParamValue(7), False)
        End If
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim afVWAPBand As Single() = Nothing
        Dim aafVWAPBandLevels(3)() As Single
        Dim aafOscilatorLevels(3)() As Single
        Dim aanCrossovers As Integer()
        Dim nLineIndex As Integer
        Dim nVWAPOption As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)
        ' The bands are recomputed over the whole series from record 0, not over a start/end
        ' range.
        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, nVWAPOption, CInt(mafParamValue(1)), CInt(mafParamValue(3)), CInt(mafParamValue(4)), mafParamValue(12), oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), aafVWAPBandLevels(2), aafVWAPBandLevels(1), aafVWAPBandLevels(0), afVWAPBand, aafOscilatorLevels(0), aafOscilatorLevels(1), aafOscilatorLevels(2), aanCrossovers) Then Exit Sub

        ' Plot Bands is a Boolean parameter stored as a Single, so any nonzero value draws the
        ' lines. Style slot 3 is the VWAP line, slots 4 to 6 are the minus lines and slots 0 to 2
        ' are the plus lines, matching the label order set in the constructor.
        If mafParamValue(13) <> 0 Then
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, afVWAPBand, aanCrossovers, manLineColor(3), manLineStyle(3), manLineWidth(3))
            For i As Integer = 0 To 2
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, aafVWAPBandLevels(i), aanCrossovers, manLineColor(4 + i), manLineStyle(4 + i), manLineWidth(4 + i))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, aafOscilatorLevels(i), aanCrossovers, manLineColor(i), manLineStyle(i), manLineWidth(i))
            Next
        End If

        ' Uses the same band selection as CreateSignals, but passes the plot object with bPlot set
        ' to True.
        nLineIndex = CInt(mafParamValue(2))
        If nLineIndex = 4 OrElse nLineIndex = 0 Then
            RunSystemSignals(True, afVWAPBand, afVWAPBand, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3), False, mafParamValue(7), False)
            RunSystemSignals(False, afVWAPBand, afVWAPBand, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3), False, mafParamValue(7), False)
        End If

        If nLineIndex = 4 Then
            For i As Integer = 0 To 2
                RunSystemSignals(True, afVWAPBand, aafOscilatorLevels(i), oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(i), False, mafParamValue(7), False)
                RunSystemSignals(False, afVWAPBand, aafVWAPBandLevels(i), oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(4 + i), False, mafParamValue(7), False)
            Next
        ElseIf nLineIndex <> 0 Then
            RunSystemSignals(True, afVWAPBand, aafOscilatorLevels(nLineIndex - 1), oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3 + nLineIndex), False, mafParamValue(7), False)
            RunSystemSignals(False, afVWAPBand, aafVWAPBandLevels(nLineIndex - 1), oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3 - nLineIndex), False, mafParamValue(7), False)
        End If
    End Sub

    ''' <summary>
    ''' For each run of equal band values it calls TestVWAPLevel on that run's bar range. It then
    ''' adds one Long or Short signal at the close of every signal bar returned.
    ''' </summary>
    Public Sub RunSystemSignals(ByVal bLong As Boolean, ByVal afVWAP As Single(), ByVal afBandLevel As Single(), ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, ByVal fCushionSize As Single, ByVal fTriggerDistance As Single, ByVal fAnchorSize As Single, ByVal nAnchorLookback As Integer, ByVal nTriggerTime As Integer, ByVal nATRPeriod As Integer, ByVal nLineColor As Integer, ByVal bBreakOutSystem As Boolean, ByVal fARMLevel As Single, ByVal bReversalSystem As Boolean)
        Dim fSRLevel As Single, nSRBarIndex As Integer
        Dim anARMRecord As Integer() = Nothing
        Dim anSignalRecord As Integer() = Nothing
        Dim afTriggerLevel As Single() = Nothing
        Dim afCushionLevel As Single() = Nothing
        Dim fARMValue As Single
        ' A level of zero is treated as undefined, and the first run starts at the first nonzero
        ' level. Example: levels 0,0,5,5,6 make the run start at bar 2 with level 5. Bar 4 then
        ' closes that run over bars 2 to 3.
        fSRLevel = afBandLevel(0)
        nSRBarIndex = 0
        For i As Integer = 1 To afBandLevel.Length - 1
            If fSRLevel = 0 Then
                fSRLevel = afBandLevel(i)
                nSRBarIndex = i
                Continue For
            End If
            ' AndAlso binds tighter than OrElse, so a long skips bars whose high is below VWAP and
            ' a short skips bars whose low is above it. A skipped bar cannot end the current run
            ' even if the band level changed on it.
            If bLong AndAlso oDP.High(i) < afVWAP(i) OrElse Not bLong AndAlso oDP.Low(i) > afVWAP(i) Then Continue For
            If fSRLevel <> afBandLevel(i) Then
                If TestVWAPLevel(bLong, fSRLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nSRBarIndex, i - 1, anARMRecord, anSignalRecord, afTriggerLevel, afCushionLevel, fARMValue, bReversalSystem) Then
                    ' After TestVWAPLevel trims its arrays, their length equals the number of
                    ' signals found.
                    For j As Integer = 0 To anARMRecord.Length - 1
                        If bLong Then
                            oSignals.AddSignalToPlot(enuSignals.Long, anSignalRecord(j), oDP.Close(anSignalRecord(j)), enuPCDChartZone.PRI)
                        Else
                            oSignals.AddSignalToPlot(enuSignals.Short, anSignalRecord(j), oDP.Close(anSignalRecord(j)), enuPCDChartZone.PRI)
                        End If
                    Next
                End If
                fSRLevel = afBandLevel(i)
                nSRBarIndex = i
            End If
        Next
        ' The run still open when the series ends is tested up to the last bar.
        If TestVWAPLevel(bLong, fSRLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nSRBarIndex, afBandLevel.Length - 1, anARMRecord, anSignalRecord, afTriggerLevel, afCushionLevel, fARMValue, bReversalSystem) Then
            For j As Integer = 0 To anARMRecord.Length - 1
                If bLong Then
                    oSignals.AddSignalToPlot(enuSignals.Long, anSignalRecord(j), oDP.Close(anSignalRecord(j)), enuPCDChartZone.PRI)
                Else
                    oSignals.AddSignalToPlot(enuSignals.Short, anSignalRecord(j), oDP.Close(anSignalRecord(j)), enuPCDChartZone.PRI)
                End If
            Next
        End If
    End Sub
    Friend Function TestVWAPLevel(ByVal bLong As Boolean, _
                               ByVal fVWAPLevel As Single, _
                               ByVal oDP As CNSDPBase, _
                               ByVal fCushionSize As Single, _
                               ByVal fTriggerDistance As Single, _
                               ByVal fAnchorSize As Single, _
                               ByVal nAnchorLookback As Integer, _
                               ByVal nTriggerTime As Integer, _
                               ByVal nATRPeriod As Integer, _
                               ByVal bBreakOutSystem As Boolean, _
                               ByVal fARMLevel As Single, _
                               ByVal nStartRec As Integer, _
                               ByVal nEndRec As Integer, _
                               ByRef anARMRec As Integer(), _
                               ByRef anSignalRec As Integer(), _
                               ByRef afTrigger As Single(), _
                               ByRef afCushionValue As Single(), _
                               ByRef fARMValue As Single, _
                               ByVal bReversalSystem As Boolean) As Boolean
        Dim i As Integer
        Dim fATR As Single, fCurATR As Single, fAnchor As Single
        Dim nOutcomeIndex As Integer, nSignalRec As Integer
        Dim fTrigger As Single, fCushion As Single
        Dim bARM As Boolean

        ' Each array starts with 11 slots and grows as outcomes are added.
        anARMRec = New Integer(10) {}
        anSignalRec = New Integer(10) {}
        afTrigger = New Single(10) {}
        afCushionValue = New Single(10) {}

        ' The ATR at the run's first bar sets the ARM offset for the whole run. The cushion,
        ' trigger and anchor use the ATR at each ARM bar instead.
        fATR = oDP.ATREx(nStartRec, nATRPeriod)

        For i = nStartRec To nEndRec
            If bLong Then
                ' In the non-breakout long case, ARM fires when the low dips below the ARM value
                ' after the previous low stayed at or above it. Example: level 100, ARM 0.5 and
                ' ATR 2 give an ARM value of 101. A previous low of 101.5 followed by a low of
                ' 100.8 arms. Breakout mode puts the ARM value on the other side of the level and
                ' watches the high instead.
                fARMValue = fVWAPLevel + fARMLevel * fATR * CInt(IIf(bBreakOutSystem, -1, 1))
                If bBreakOutSystem Then
                    bARM = (i > 0 AndAlso oDP.High(i) - fARMValue > 0 AndAlso oDP.High(i - 1) <= fARMValue)
                Else
                    ' The i > 0 test keeps i - 1 in range on the first bar of the series.
                    bARM = (i > 0 AndAlso oDP.Low(i) - fARMValue < 0 AndAlso oDP.Low(i - 1) >= fARMValue)
                End If
            Else
                ' Shorts mirror the long case: in non-breakout mode the ARM value sits below the
                ' level, and ARM fires when the high rises above it.
                fARMValue = fVWAPLevel - fARMLevel * fATR * CInt(IIf(bBreakOutSystem, -1, 1))
                If bBreakOutSystem Then
                    bARM = (i > 0 AndAlso oDP.Low(i) - fARMValue < 0 AndAlso oDP.Low(i - 1) >= fARMValue)
                Else
                    bARM = (i > 0 AndAlso oDP.High(i) - fARMValue > 0 AndAlso oDP.High(i - 1) <= fARMValue)
                End If
            End If

            If (bARM) Then
                If IsValidPenetration(bLong, oDP, 0, i, nAnchorLookback, fARMValue, bReversalSystem) Then
                    fCurATR = oDP.ATREx(i, nATRPeriod)
                    ' Example for a long with defaults and an ATR of 2 at the ARM bar, level 100:
                    ' cushion 98, trigger 101, anchor 102. The anchor sign also flips in breakout
                    ' mode.
                    fCushion = fVWAPLevel - fCushionSize * fCurATR * CInt(IIf(bLong, 1, -1))
                    fTrigger = fVWAPLevel + fTriggerDistance * fCurATR * CInt(IIf(bLong, 1, -1))
                    fAnchor = fVWAPLevel + fAnchorSize * fCurATR * CInt(IIf(bLong, 1, -1)) * CInt(IIf(bBreakOutSystem, -1, 1))

                    ' The anchor window reaches back from the ARM bar but is clipped only at bar
                    ' 0, so it can start before this run began.
                    If IsValidAnchor(bLong, fAnchor, oDP, nAnchorLookback, 0, i, bBreakOutSystem) Then
                        If IsPriceAcrossTrigger(bLong, fTrigger, oDP, fCushion, nTriggerTime, i, nEndRec, bBreakOutSystem, nSignalRec) Then
                            anSignalRec(nOutcomeIndex) = nSignalRec
                            anARMRec(nOutcomeIndex) = i
                            afTrigger(nOutcomeIndex) = fTrigger
                            afCushionValue(nOutcomeIndex) = fCushion
                            nOutcomeIndex += 1
                            ' The arrays are full once they hold as many outcomes as slots. ReDim
                            ' Preserve to 2n gives 2n+1 slots, so 11 outcomes grow the arrays to
                            ' 23.
                            If nOutcomeIndex = anARMRec.Length Then
                                ReDim Preserve anARMRec(2 * nOutcomeIndex), anSignalRec(2 * nOutcomeIndex), afTrigger(2 * nOutcomeIndex), afCushionValue(2 * nOutcomeIndex)
                            End If
                            ' Jumping to the signal bar means the loop's Next resumes the scan on
                            ' the bar after it, so a single setup never yields two signals.
                            i = nSignalRec
                        End If
                    End If
                End If
            End If
        Next
        If nOutcomeIndex = 0 Then
            Return False
        Else
            ' ReDim to n-1 leaves exactly n elements, so callers can loop on Length.
            If nOutcomeIndex < anARMRec.Length Then
                ReDim Preserve anARMRec(nOutcomeIndex - 1), anSignalRec(nOutcomeIndex - 1), afTrigger(nOutcomeIndex - 1), afCushionValue(nOutcomeIndex - 1)
            End If
            Return True
        End If

    End Function

    Private Function IsValidPenetration(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurRec As Integer, ByVal nLookBack As Integer, ByVal fARMValue As Single, ByVal bReversalSystem As Boolean) As Boolean
        Dim i As Integer
        ' Every call in this class passes bReversalSystem False, so this check passes at once
        ' here.
        If bReversalSystem = False Then Return True
        ' The window is the nLookBack bars before the current bar, but it never starts before
        ' nStartRec. For a long, any low in the window below the ARM value fails the check.
        If nCurRec - nLookBack > nStartRec Then nStartRec = nCurRec - nLookBack
        If bLong Then
            For i = nStartRec To nCurRec - 1
                If oDP.Low(i) - fARMValue < 0 Then Return False
            Next
        Else
            For i = nStartRec To nCurRec - 1
                If oDP.High(i) - fARMValue > 0 Then Return False
            Next
        End If
        Return True
    End Function
    Friend Function IsValidAnchor(ByVal bLong As Boolean, ByVal fAnchor As Single, ByVal oDP As CNSDPBase, ByVal nAnchorLookback As Integer, ByVal nStartRec As Integer, ByVal nCurRec As Integer, ByVal bBreakOutSystem As Boolean) As Boolean
        Dim fOppositeLevel As Single, i As Integer
        ' Example: a current bar of 5 with a lookback of 10 leaves the start at 0, so the window
        ' is bars 0 to 4. The current bar itself is never included.
        If nCurRec - nAnchorLookback > nStartRec Then nStartRec = nCurRec - nAnchorLookback
        If bBreakOutSystem Then
            ' Only the long branch seeds a minimum search with Single.MaxValue. The short side
            ' searches for a maximum starting from the default 0.
            If bLong Then fOppositeLevel = Single.MaxValue
            For i = nStartRec To nCurRec - 1
                If bLong Then
                    If fOppositeLevel > oDP.Low(i) Then fOppositeLevel = oDP.Low(i)
                Else
                    If fOppositeLevel < oDP.High(i) Then fOppositeLevel = oDP.High(i)
                End If
            Next
            If bLong Then Return fOppositeLevel <= fAnchor Else Return fOppositeLevel >= fAnchor
        Else
            ' In non-breakout mode a long needs the highest high in the window to reach the
            ' anchor, and a short needs the lowest low to reach it. Example: anchor 102 and a
            ' window high of 102.4 pass. An empty window leaves 0 or Single.MaxValue, which fails
            ' for any positive anchor.
            If Not bLong Then fOppositeLevel = Single.MaxValue
            For i = nStartRec To nCurRec - 1
                If Not bLong Then
                    If fOppositeLevel > oDP.Low(i) Then fOppositeLevel = oDP.Low(i)
                Else
                    If fOppositeLevel < oDP.High(i) Then fOppositeLevel = oDP.High(i)
                End If
            Next
            If bLong Then Return fOppositeLevel >= fAnchor Else Return fOppositeLevel <= fAnchor
        End If
    End Function
    Friend Function IsPriceAcrossTrigger(ByVal bLong As Boolean, ByVal fTrigger As Single, ByVal oDP As CNSDPBase, ByVal fcushionValue As Single, ByVal nTriggerTime As Integer, ByVal nCurRec As Integer, ByVal nEndRec As Integer, ByVal bBreakOutSystem As Boolean, ByRef nSignalRec As Integer) As Boolean
        Dim i As Integer
        ' The search end is capped at nTriggerTime bars after the ARM bar. The range is inclusive,
        ' so an ARM bar of 50 with a trigger time of 5 checks bars 50 to 55, within the run's end.
        If nCurRec + nTriggerTime < nEndRec Then nEndRec = nCurRec + nTriggerTime

        For i = nCurRec To nEndRec
            If bLong Then
                ' The cushion is checked before the trigger on each bar, so the first bar that
                ' breaks the cushion ends the search with no signal. nSignalRec is written only on
                ' success.
                If oDP.High(i) < fcushionValue Then Exit For
                If oDP.Close(i) > fTrigger Then nSignalRec = i : Return True
            Else
                If oDP.Low(i) > fcushionValue Then Exit For
                If oDP.Close(i) < fTrigger Then nSignalRec = i : Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Keeps a rolling set of at most nNumLevels horizontal two-point segments, each running from
    ''' nStartRec to nEndRec at fValue. nLineIndex counts the filled slots and is updated for the
    ''' caller.
    ''' </summary>
    Overloads Sub AddPlotLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fValue As Single, ByRef afX As Single(,), ByRef afY As Single(,), ByRef anBox As Integer(), ByRef anNumPoints As Integer(), ByRef anStyleIndex As Short(), ByRef anLineColor As Integer(), ByRef anLineStyle As enuLineStyle(), ByRef anLineWidth As Int16(), ByRef nLineIndex As Integer, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Int16, ByVal nNumLevels As Integer)
        Dim nIndex As Integer, nFromIndex As Integer

        ' The arrays are sized only on the first call (nLineIndex 0), so nNumLevels must stay the
        ' same across later calls.
        If nLineIndex = 0 Then
            ReDim afX(nNumLevels - 1, 1), afY(nNumLevels - 1, 1), anBox(nNumLevels - 1), anNumPoints(nNumLevels - 1), anStyleIndex(nNumLevels - 1), anLineColor(nNumLevels - 1), anLineStyle(nNumLevels - 1), anLineWidth(nNumLevels - 1)
        End If
        ' Once all nNumLevels slots are filled, the coordinates shift down one slot, dropping the
        ' oldest line, and the new line is written into the last slot.
        If nLineIndex >= nNumLevels Then
            nFromIndex = nNumLevels - 1
            ' Only the X and Y pairs move down. The box, style, color and width values stay in
            ' their slots, and only the last slot is rewritten below.
            For nIndex = 1 To nFromIndex
                afX(nIndex - 1, 0) = afX(nIndex, 0)
                afX(nIndex - 1, 1) = afX(nIndex, 1)
                afY(nIndex - 1, 0) = afY(nIndex, 0)
                afY(nIndex - 1, 1) = afY(nIndex, 1)
            Next
        Else
            nFromIndex = nLineIndex
        End If
        ' This happens when nNumLevels is 0. The arrays are then empty, nFromIndex becomes -1 and
        ' nothing is written.
        If nFromIndex < 0 Then Return
        afX(nFromIndex, 0) = nStartRec
        afX(nFromIndex, 1) = nEndRec
        afY(nFromIndex, 0) = fValue
        afY(nFromIndex, 1) = fValue
        If anBox IsNot Nothing Then anBox(nFromIndex) = 0
        anNumPoints(nFromIndex) = 2
        If anStyleIndex IsNot Nothing Then anStyleIndex(nFromIndex) = CShort(nFromIndex)
        If anLineColor IsNot Nothing Then anLineColor(nFromIndex) = nLineColor
        If anLineStyle IsNot Nothing Then anLineStyle(nFromIndex) = nLineStyle
        If anLineWidth IsNot Nothing Then anLineWidth(nFromIndex) = nLineWidth
        ' The counter stops at nNumLevels, so later calls keep shifting. With 3 levels, calls 1 to
        ' 3 fill slots 0 to 2, and call 4 shifts and rewrites slot 2.
        If nLineIndex <= nNumLevels - 1 Then
            nLineIndex = nLineIndex + 1
        End If
    End Sub
End Class
