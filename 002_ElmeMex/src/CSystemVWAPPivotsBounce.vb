Imports System.Drawing
Imports CallaRo
Imports PelviLix

Partial Public Class CSystemVWAPPivotsBounce
    Inherits CSystemBase

    Public Sub New()
        ' 14 parameters in the order the methods below read them (mafParamValue(0) to
        ' mafParamValue(13)) and 3 plot lines in the order they read manLineColor.
        Dim asPlotLabel() As String = {"VWAP Pivot", "VWAP -1 Pivot", "VWAP +1 Pivot"}
        Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Green, System.Drawing.Color.Red}
        Dim anLineStyle(2) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1, 1}
        Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Pivot Level", "Band Method", "Deviation Periods", "Anchor Size (ATR)", "Anchor Lookback", "ARM Level (ATR)", "Cushion Size (ATR)", "Trigger Distance (ATR)", "Trigger Time", "ATR Periods", "Deviation Factor", "Plot Bands"}
        Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}
        Dim afParamDefault() As Single = {1, 1, 0, 1, 20, 1, 10, 0.5F, 1, 0.5F, 5, 14, 1, 1}
        Dim afParamMin() As Single = {1, 1, 0, 1, 2, 0, 1, 0, 0, 0, 0, 1, 0.5F, 0}
        Dim afParamMax() As Single = {4, 10, 1, 3, 100, 5, 50, 3, 5, 3, 20, 100, 3, 1}
        Dim afParamIncrement() As Single = {1, 1, 1, 1, 1, 0.25F, 1, 0.25F, 0.25F, 0.25F, 1, 1, 0.5F, 1}
        Dim abIncludeInOptimization(13) As Boolean
        Dim anNumEnumValues(13) As Integer
        Dim anEnumValue(13)() As Integer
        Dim asFieldEnumLabel(13)() As String
        anNumEnumValues(0) = 4
        anEnumValue(0) = New Integer() {1, 2, 3, 4}
        asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        anNumEnumValues(2) = 2
        anEnumValue(2) = New Integer() {0, 1}
        asFieldEnumLabel(2) = New String() {"0 - VWAP Pivot", "1 - VWAP +/-1 Pivots"}
        anNumEnumValues(3) = 3
        anEnumValue(3) = New Integer() {1, 2, 3}
        asFieldEnumLabel(3) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}

        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("VWAP Pivots Bounce", "VWAP-PB", "Bounce entries on the previous session VWAP pivot levels")
        InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
        InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
        InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
    End Sub

    ''' <summary>
    ''' The warm-up covers the longer of the indicator length and the ATR period.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(CInt(afMaxParm(4)), CInt(afMaxParm(11)))
    End Function

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        ' declare variables
        Dim nPCDBar As Integer
        Dim afPVP() As Single = Nothing
        Dim afUpperVWAP() As Single = Nothing
        Dim afLowerVWAP() As Single = Nothing

        ' Create VWAP line
        If CVWAPPivotsIndicator.indVWAPPivots(oDP, oIndicators, 0, oDP.NumRec, oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, mafParamValue(0) + 1, mafParamValue(1), mafParamValue(3), mafParamValue(4), mafParamValue(12), _
                                -1, afPVP, afUpperVWAP, afLowerVWAP, False, -1, Nothing, Nothing, Nothing, Nothing) = False Then Exit Sub

        ' determine desired location
        nPCDBar = mafParamValue(2)

        ' With nPCDBar zero, both sides test the pivot line itself. Otherwise longs use the lower
        ' VWAP band and shorts use the upper one.
        If nPCDBar = 0 Then
            RunSystemSignals(True, afPVP, afPVP, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(1), False, mafParamValue(7), False)
            RunSystemSignals(False, afPVP, afPVP, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(1), False, mafParamValue(7), False)
        Else
            RunSystemSignals(True, afPVP, afLowerVWAP, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(2), False, mafParamValue(7), False)
            RunSystemSignals(False, afPVP, afUpperVWAP, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(0), False, mafParamValue(7), False)
        End If
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        ' declare variables
        Dim nPCDBar As Integer = mafParamValue(2)
        ' These arrays are filled ByRef by indVWAPPivots and stay Nothing if it fails, which is
        ' why it exits early.
        Dim afPVP() As Single = Nothing
        Dim afUpperVWAP() As Single = Nothing
        Dim afLowerVWAP() As Single = Nothing

        ' Create PivotsVWAP lines
        If CVWAPPivotsIndicator.indVWAPPivots(oDP, oIndicators, 0, oDP.NumRec, oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, mafParamValue(0) + 1, mafParamValue(1), mafParamValue(3), mafParamValue(4), mafParamValue(12), _
                                TIIf(nPCDBar = 0, 1, 4), afPVP, afUpperVWAP, afLowerVWAP, mafParamValue(13) <> 0.0F, Integer.MaxValue, manLineColor, manLineStyle, manLineWidth, oPlot) = False Then Exit Sub

        ' determine desired location
        nPCDBar = mafParamValue(2)

        ' These branches mirror CreateSignals, but here they draw lines, so the two must stay in
        ' step.
        If nPCDBar = 0 Then
            RunSystemSignals(True, afPVP, afPVP, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(0), False, mafParamValue(7), False)
            RunSystemSignals(False, afPVP, afPVP, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(0), False, mafParamValue(7), False)
        Else
            RunSystemSignals(True, afPVP, afLowerVWAP, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(2), False, mafParamValue(7), False)
            RunSystemSignals(False, afPVP, afUpperVWAP, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(1), False, mafParamValue(7), False)
        End If
    End Sub

#Region " Signals calculation "

    Public Sub RunSystemSignals(ByVal bLong As Boolean, ByVal afVWAP() As Single, ByVal afBandLevel() As Single, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, _
                                ByVal fCushionSize As Single, ByVal fTriggerDistance As Single, ByVal fAnchorSize As Single, ByVal nAnchorLookback As Integer, ByVal nTriggerTime As Integer, ByVal nATRPeriod As Integer, ByVal nLineColor As Integer, ByVal bBreakOutSystem As Boolean, ByVal fARMLevel As Single, ByVal bReversalSystem As Boolean)
        ' declare variables
        Dim nStartBandRec, nEndBandRec As Integer
        Dim nCurBandLevel As Single
        Dim nBandRec As Integer
        Dim anARMRec() As Integer = Nothing
        Dim anSignalRec() As Integer = Nothing
        Dim afTrigger() As Single = Nothing
        Dim afCushion() As Single = Nothing
        Dim fARMValue As Single
        Dim nARMYLineRecID As Integer
        Dim nTrigger2YLineRecID As Integer
        Dim nCushion1YLineRecID As Integer
        Dim afX(,) As Single = Nothing
        Dim afY(,) As Single = Nothing
        Dim afX_Trigger2(,) As Single = Nothing
        Dim afY_Trigger2(,) As Single = Nothing
        Dim afX_Cushion1(,) As Single = Nothing
        Dim afY_Cushion1(,) As Single = Nothing
        Dim anBox() As Integer = Nothing
        Dim anBox_Cushion() As Integer = Nothing
        Dim anNumPoints() As Integer = Nothing
        Dim anNumPoints_Trigger2() As Integer = Nothing
        Dim anNumPoints_Cushion1() As Integer = Nothing
        Dim anLineStyleIndex_Trigger() As Int16 = Nothing
        Dim anLineStyleIndex_Cushion() As Int16 = Nothing
        Dim anLineColor() As Integer = Nothing
        Dim anLineColor_Cushion() As Integer = Nothing
        Dim tLineStyle_Trigger() As enuLineStyle = Nothing
        Dim tLineStyle_Cushion() As enuLineStyle = Nothing
        Dim anLineWidth_Trigger() As Int16 = Nothing
        Dim anLineWidth_Cushion() As Int16 = Nothing
        Dim nNumLevels As Integer = 100
        Dim nSignal As Integer

        ' initialize processing variables
        nCurBandLevel = afBandLevel(0)
        nStartBandRec = 0
        ' Consecutive equal values form one band segment, and each segment is tested on its own.
        ' Leading zero values are skipped. For example, levels 0,0,5,5,5,7,7 give a segment of 5
        ' on records 2 to 4 and a segment of 7 on records 5 to 6. Comparison is exact, so any
        ' change in value starts a new segment.
        For nBandRec = 1 To afBandLevel.Length - 1
            If nCurBandLevel = 0 Then
                nCurBandLevel = afBandLevel(nBandRec)
                nStartBandRec = nBandRec
            ElseIf nCurBandLevel <> afBandLevel(nBandRec) Then
                ' Calculate VWAP signals
                nEndBandRec = nBandRec - 1
                If TestVWAPLevel(bLong, nCurBandLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nStartBandRec, nEndBandRec, anARMRec, anSignalRec, afCushion, afTrigger, fARMValue, bReversalSystem) Then
                    ' Assign VWAP signalCreate GFX lines and add points to signal plot
                    For nSignal = 0 To anARMRec.Length - 1
                        If bLong Then
                            oSignals.AddSignalToPlot(enuSignals.BuySignal, anSignalRec(nSignal), oDP.Close(anSignalRec(nSignal)), enuPCDChartZone.enmPriceChartZone)
                        Else
                            oSignals.AddSignalToPlot(enuSignals.Short, anSignalRec(nSignal), oDP.Close(anSignalRec(nSignal)), enuPCDChartZone.enmPriceChartZone)
                        End If

                        ' keep track if we need to plot this VWAP
                        If bPlot Then
                            ' The trigger and cushion lines run from the ARM bar to the signal
                            ' bar.
                            AddPlotLine(anARMRec(nSignal), anSignalRec(nSignal), afTrigger(nSignal), afY_Trigger2, afX_Trigger2, anBox, anNumPoints_Trigger2, anLineStyleIndex_Trigger, anLineColor, tLineStyle_Trigger, anLineWidth_Trigger, nTrigger2YLineRecID, nLineColor, enuLineStyle.DottedLine, 1, nNumLevels)
                            AddPlotLine(anARMRec(nSignal), anSignalRec(nSignal), afCushion(nSignal), afY_Cushion1, afX_Cushion1, anBox_Cushion, anNumPoints_Cushion1, anLineStyleIndex_Cushion, anLineColor_Cushion, tLineStyle_Cushion, anLineWidth_Cushion, nCushion1YLineRecID, nLineColor, enuLineStyle.SolidLine, 1, nNumLevels)
                        End If
                    Next
                End If

                If bPlot Then
                    ' Add VWAP line
                    AddPlotLine(nStartBandRec - 1, nEndBandRec, fARMValue, afY, afX, anBox, anNumPoints, anLineStyleIndex_Trigger, anLineColor, tLineStyle_Trigger, anLineWidth_Trigger, nARMYLineRecID, nLineColor, enuLineStyle.DottedLine, 1, nNumLevels)
                End If

                ' init variables for next VWAP
                nCurBandLevel = afBandLevel(nBandRec)
                nStartBandRec = nBandRec
            End If
        Next

        ' Calculate VWAP signals
        nEndBandRec = afBandLevel.Length - 1
        ' The last run has no later change in value to close it, so it is tested after the loop.
        If TestVWAPLevel(bLong, nCurBandLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nStartBandRec, nEndBandRec, anARMRec, anSignalRec, afCushion, afTrigger, fARMValue, bReversalSystem) Then
            ' Assign VWAP signalCreate GFX lines and add points to signal plot
            For nSignal = 0 To anARMRec.Length - 1
                If bLong Then
                    oSignals.AddSignalToPlot(enuSignals.BuySignal, anSignalRec(nSignal), oDP.Close(anSignalRec(nSignal)), enuPCDChartZone.enmPriceChartZone)
                Else
                    oSignals.AddSignalToPlot(enuSignals.Short, anSignalRec(nSignal), oDP.Close(anSignalRec(nSignal)), enuPCDChartZone.enmPriceChartZone)
                End If

                ' keep track if we need to plot this VWAP
                If bPlot Then
                    AddPlotLine(anARMRec(nSignal), anSignalRec(nSignal), afTrigger(nSignal), afY_Trigger2, afX_Trigger2, anBox, anNumPoints_Trigger2, anLineStyleIndex_Trigger, anLineColor, tLineStyle_Trigger, anLineWidth_Trigger, nTrigger2YLineRecID, nLineColor, enuLineStyle.DottedLine, 1, nNumLevels)
                    AddPlotLine(anARMRec(nSignal), anSignalRec(nSignal), afCushion(nSignal), afY_Cushion1, afX_Cushion1, anBox_Cushion, anNumPoints_Cushion1, anLineStyleIndex_Cushion, anLineColor_Cushion, tLineStyle_Cushion, anLineWidth_Cushion, nCushion1YLineRecID, nLineColor, enuLineStyle.SolidLine, 1, nNumLevels)
                End If
            Next
        End If

        ' Add VWAP line
        If bPlot Then
            AddPlotLine(nStartBandRec - 1, nEndBandRec, fARMValue, afY, afX, anBox, anNumPoints, anLineStyleIndex_Trigger, anLineColor, tLineStyle_Trigger, anLineWidth_Trigger, nARMYLineRecID, nLineColor, enuLineStyle.DottedLine, 1, nNumLevels)

            ' Plot VWAP signal lines
            oPlot.PlotPriceMultiPolyLine(afY, afX, anBox, anNumPoints, anLineStyleIndex_Trigger, nARMYLineRecID, anLineColor, tLineStyle_Trigger, anLineWidth_Trigger)
            ' A line ID above zero means at least one signal line was added. Without one, the line
            ' arrays are never allocated.
            If nTrigger2YLineRecID > 0 Then
                oPlot.PlotPriceMultiPolyLine(afY_Trigger2, afX_Trigger2, anBox, anNumPoints_Trigger2, anLineStyleIndex_Trigger, nTrigger2YLineRecID, anLineColor, tLineStyle_Trigger, anLineWidth_Trigger)
            End If
            If nCushion1YLineRecID > 0 Then
                oPlot.PlotPriceMultiPolyLine(afY_Cushion1, afX_Cushion1, anBox_Cushion, anNumPoints_Cushion1, anLineStyleIndex_Cushion, nCushion1YLineRecID, anLineColor_Cushion, tLineStyle_Cushion, anLineWidth_Cushion)
            End If
        End If
    End Sub

    ''' <summary> Test to see if a specific Pivot level usage for signal </summary>
    ''' <param name="bLong"> Long or short mode </param>
    ''' <param name="fVWAPLevel"> The VWAP level to test </param>
    ''' <param name="oDP"> The data package </param>
    ''' <param name="fCushionSize"> Size of the cushion </param>
    ''' <param name="fTriggerDistance"> Trigger distance </param>
    ''' <param name="fAnchorSize"> Anchor size </param>
    ''' <param name="nAnchorLookback"> Anchore lookback setting </param>
    ''' <param name="nTriggerTime"> Trigger time setting </param>
    ''' <param name="nATRPeriod"> ATR period </param>
    ''' <param name="bBreakOutSystem"> True is breakout system </param>
    ''' <param name="fARMLevel"> ARM level value </param>
    ''' <param name="nStartRec"> Starting record </param>
    ''' <param name="nEndRec"> Ending record </param>
    ''' <param name="anARMRec"> ARM record </param>
    ''' <param name="anSignalRec"> Signal record </param>
    ''' <param name="afTrigger"> Trigger value </param>
    ''' <param name="afCushionValue"> Cushion value </param>
    ''' <param name="fARMValue"> ARM value </param>
    ''' <param name="bReversalSystem"> True if this is a bounce system </param>
    ''' <returns> True if there are valid signals </returns>
    Friend Function TestVWAPLevel(ByVal bLong As Boolean, ByVal fVWAPLevel As Single, ByVal oDP As CNSDPBase, ByVal fCushionSize As Single, ByVal fTriggerDistance As Single, ByVal fAnchorSize As Single, _
                                  ByVal nAnchorLookback As Integer, ByVal nTriggerTime As Integer, ByVal nATRPeriod As Integer, ByVal bBreakOutSystem As Boolean, ByVal fARMLevel As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anARMRec() As Integer, _
                                  ByRef anSignalRec() As Integer, ByRef afTrigger() As Single, ByRef afCushionValue() As Single, ByRef fARMValue As Single, ByVal bReversalSystem As Boolean) As Boolean
        ' declare variables
        Dim nRec As Integer
        Dim nSignalCount As Integer
        Dim bPenetration As Boolean
        Dim fTriggerValue As Single
        Dim fCushion As Single
        Dim fAnchor As Single
        Dim fCurATR As Single
        ' The ATR is taken once at the segment's first bar, so fARMValue is the same for every bar
        ' of a segment.
        Dim fPivotCurATR As Single = oDP.ATREx(nStartRec, nATRPeriod)
        Dim nARMRec As Integer
        Dim nSignalRec As Integer

        ' The arrays start with 11 slots and grow by doubling as signals are found.
        ReDim anARMRec(10)
        ReDim anSignalRec(10)
        ReDim afTrigger(10)
        ReDim afCushionValue(10)

        ' Name high/low outside PCD zone to Pivot
        For nRec = nStartRec To nEndRec
            ' calculate ARM value
            If bLong Then
                ' The ARM line sits on the far side of the level from where price comes from. For
                ' example, with a level of 100, a segment-start ATR of 2 and fARMLevel 0.5, a long
                ' reversal arms at 101 and a long breakout arms at 99.
                fARMValue = fVWAPLevel + fARMLevel * fPivotCurATR * CInt(IIf(bBreakOutSystem, -1, 1))

                ' test for penetration
                If bBreakOutSystem Then
                    ' A penetration is a bar that crosses the ARM line while the previous bar had
                    ' not. The nRec > nStartRec check keeps the previous bar inside the same
                    ' segment.
                    bPenetration = (nRec > nStartRec) AndAlso (oDP.High(nRec) - fARMValue > 0) AndAlso (oDP.High(nRec - 1) <= fARMValue)
                Else
                    bPenetration = (nRec > nStartRec) AndAlso (oDP.Low(nRec) - fARMValue < 0) AndAlso (oDP.Low(nRec - 1) >= fARMValue)
                End If
            Else
                fARMValue = fVWAPLevel - fARMLevel * fPivotCurATR * CInt(IIf(bBreakOutSystem, -1, 1))

                ' test for penetration
                If bBreakOutSystem Then
                    bPenetration = (nRec > nStartRec) AndAlso (oDP.Low(nRec) - fARMValue < 0) AndAlso (oDP.Low(nRec - 1) >= fARMValue)
                Else
                    bPenetration = (nRec > nStartRec) AndAlso (oDP.High(nRec) - fARMValue > 0) AndAlso (oDP.High(nRec - 1) <= fARMValue)
                End If
            End If

            ' see if we meet the penetration requirement
            nARMRec = -1
            ' A bar that passes this test arms the setup, and every later test measures from it.
            If bPenetration AndAlso IsValidPenetration(bLong, oDP, nStartRec, nRec, nAnchorLookback, fARMValue, bReversalSystem) Then
                nARMRec = nRec
            End If

            ' test for ARM penetration
            If nARMRec > 0 Then
                ' calculate signal values
                fCurATR = oDP.ATREx(nARMRec, nATRPeriod)
                ' The cushion and trigger lie on opposite sides of the level and scale with the
                ' ATR at the ARM bar. For example, with a long level of 100, ATR 2, cushion 1 and
                ' trigger 0.5, the cushion is 98 and the trigger is 101.
                fCushion = fVWAPLevel - fCushionSize * fCurATR * CInt(IIf(bLong, 1, -1))
                fTriggerValue = fVWAPLevel + fTriggerDistance * fCurATR * CInt(IIf(bLong, 1, -1))

                ' calculate anchor
                fAnchor = fVWAPLevel + fAnchorSize * fCurATR * CInt(IIf(bLong, 1, -1)) * CInt(IIf(bBreakOutSystem, -1, 1))

                ' check if we meet the anchor test
                If IsValidAnchor(bLong, fAnchor, oDP, nAnchorLookback, nStartRec, nARMRec, bBreakOutSystem) Then
                    ' check if price crossed the trigger
                    bPenetration = IsPriceAcrossTrigger(bLong, fTriggerValue, oDP, fCushion, nTriggerTime, nARMRec, nEndRec, bBreakOutSystem, nSignalRec)
                    If bPenetration Then
                        anSignalRec(nSignalCount) = nSignalRec
                        anARMRec(nSignalCount) = nARMRec
                        afTrigger(nSignalCount) = fTriggerValue
                        afCushionValue(nSignalCount) = fCushion
                        nSignalCount = nSignalCount + 1
                        ' Growth keeps at least one free slot before the next write. For example,
                        ' at 10 signals the upper bound becomes 20, a length of 21.
                        If nSignalCount = anARMRec.Length - 1 Then
                            ReDim Preserve anARMRec(nSignalCount * 2)
                            ReDim Preserve anSignalRec(nSignalCount * 2)
                            ReDim Preserve afTrigger(nSignalCount * 2)
                            ReDim Preserve afCushionValue(nSignalCount * 2)
                        End If

                        ' Move on next Pivot processing when we reach the signal
                        nRec = nSignalRec
                    End If
                End If
            End If
        Next

        ' Assign Pivot signal to price chart if there are signals
        If nSignalCount = 0 Then
            ' no new signals, return
            TestVWAPLevel = False
        Else
            ' Growth always leaves the count below Length, so this always trims. Callers rely on
            ' Length being exactly the number of signals.
            If nSignalCount < anARMRec.Length Then
                ReDim Preserve anARMRec(nSignalCount - 1)
                ReDim Preserve anSignalRec(nSignalCount - 1)
                ReDim Preserve afTrigger(nSignalCount - 1)
                ReDim Preserve afCushionValue(nSignalCount - 1)
            End If
            TestVWAPLevel = True
        End If
    End Function

    ''' <summary> Confirm if PCD does not penetrate cushion for reversal system</summary>
    ''' <param name="bLong"> True if long mode </param>
    ''' <param name="oDP"> Data package </param>
    ''' <param name="nStartRec"> Starting record </param>
    ''' <param name="nCurRec"> Current record </param>
    ''' <param name="nLookBack"> Lookback value </param>
    ''' <param name="fARMValue"> Anchor ARM value </param>
    ''' <param name="bReversalSystem"> True if testing for reversal </param>
    ''' <returns> True if no anchor penetration exist </returns>
    ''' <remarks> Do not apply look back test for breakout systems </remarks>
    Private Function IsValidPenetration(ByVal bLong As Boolean, oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurRec As Integer, ByVal nLookBack As Integer, ByVal fARMValue As Single, ByVal bReversalSystem As Boolean) As Boolean
        ' declare variables
        Dim nRec As Integer

        ' make sure that nStartRec is correct if lookback is used
        If bReversalSystem = False Then Return True
        ' The scan window starts nLookBack bars before the current bar but never before the
        ' segment start. For example, with a lookback of 3, current bar 20 and start 10, bars 17
        ' to 19 are checked.
        If nCurRec - nLookBack > nStartRec Then
            nStartRec = nCurRec - nLookBack
        End If

        If bLong Then
            ' Long mode
            For nRec = nStartRec To nCurRec - 1
                If oDP.Low(nRec) - fARMValue < 0 Then
                    Return False
                End If
            Next
        Else
            ' Short mode
            For nRec = nStartRec To nCurRec - 1
                If oDP.High(nRec) - fARMValue > 0 Then
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary> Confirm if PCD does not penetrate cushion for reversal system</summary>
    ''' <param name="bLong"> True if long mode </param>
    ''' <param name="fAnchor"> Anchor value </param>
    ''' <param name="oDP"> Data package </param>
    ''' <param name="nAnchorLookback"> Anchor lookback value </param>
    ''' <param name="nStartRec"> Starting record </param>
    ''' <param name="nCurRec"> Current record </param>
    ''' <param name="bBreakOutSystem"> True if this is a breakout system </param>
    ''' <returns> True if no anchor penetration exist </returns>
    ''' <remarks> Do not apply look back test for breakout systems </remarks>
    Friend Function IsValidAnchor(ByVal bLong As Boolean, ByVal fAnchor As Single, oDP As CNSDPBase, ByVal nAnchorLookback As Integer, ByVal nStartRec As Integer, ByVal nCurRec As Integer, ByVal bBreakOutSystem As Boolean) As Boolean
        ' declare variables
        Dim fAnchorTest As Single
        Dim nRec As Integer

        ' make sure that nStartRec is correct if lookback is used
        If nCurRec - nAnchorLookback > nStartRec Then
            nStartRec = nCurRec - nAnchorLookback
        End If

        ' calculate anchor penetration tests
        If bBreakOutSystem Then
            ' Breakout System
            If bLong Then
                ' Long mode
                fAnchorTest = Single.MaxValue
            Else
                ' Short mode
                fAnchorTest = 0
            End If

            ' In breakout mode, a long setup needs a low in the window at or below the anchor. A
            ' short setup needs a high at or above it.
            For nRec = nStartRec To nCurRec - 1
                If bLong Then
                    If fAnchorTest > oDP.Low(nRec) Then
                        fAnchorTest = oDP.Low(nRec)
                    End If
                Else
                    If fAnchorTest < oDP.High(nRec) Then
                        fAnchorTest = oDP.High(nRec)
                    End If
                End If
            Next

            ' Test anchor distance for breakout system
            If bLong Then
                ' Long mode
                IsValidAnchor = (fAnchorTest <= fAnchor)
            Else
                ' Short mode
                IsValidAnchor = (fAnchorTest >= fAnchor)
            End If
        Else
            ' Reversal System
            If bLong Then
                ' Long mode
                fAnchorTest = 0
            Else
                ' Short mode
                fAnchorTest = Single.MaxValue
            End If

            ' In reversal mode, a long setup needs a high in the window at or above the anchor. A
            ' short setup needs a low at or below it, meaning price had moved away from the level
            ' before returning.
            For nRec = nStartRec To nCurRec - 1
                If bLong Then
                    If fAnchorTest < oDP.High(nRec) Then
                        fAnchorTest = oDP.High(nRec)
                    End If
                Else
                    If fAnchorTest > oDP.Low(nRec) Then
                        fAnchorTest = oDP.Low(nRec)
                    End If
                End If
            Next

            ' Test anchor distance for reversal system
            If bLong Then
                ' Long mode
                IsValidAnchor = (fAnchorTest >= fAnchor)
            Else
                ' Short mode
                IsValidAnchor = (fAnchorTest <= fAnchor)
            End If
        End If

    End Function

    ''' <summary>Test for trigger penetration</summary>
    ''' <param name="bLong"> Long or short </param>
    ''' <param name="fTrigger"> Trigger value </param>
    ''' <param name="oDP"> Data package </param>
    ''' <param name="fcushionValue"> Cushion value </param>
    ''' <param name="nTriggerTime"> Trigger time</param>
    ''' <param name="nCurRec"> Current record </param>
    ''' <param name="nEndRec"> Ending record </param>
    ''' <param name="bBreakOutSystem"> True if this is a breakout system </param>
    ''' <param name="nSignalRec"> Signal record </param>
    ''' <returns> True if signal can be generated </returns>
    Friend Function IsPriceAcrossTrigger(ByVal bLong As Boolean, ByVal fTrigger As Single, ByVal oDP As CNSDPBase, ByVal fcushionValue As Single, ByVal nTriggerTime As Integer, ByVal nCurRec As Integer, ByVal nEndRec As Integer, ByVal bBreakOutSystem As Boolean, ByRef nSignalRec As Integer) As Boolean
        ' declare variables
        Dim nRec As Integer

        ' The trigger window covers the ARM bar and the next nTriggerTime bars, clipped to the
        ' band segment. For example, an ARM at 40 with a trigger time of 5 and a segment end of
        ' 100 gives bars 40 to 45.
        If nCurRec + nTriggerTime < nEndRec Then
            nEndRec = nCurRec + nTriggerTime
        End If

        ' Test cushion penetration
        If bLong Then
            ' Long mode
            For nRec = nCurRec To nEndRec
                ' check cushion and trigger value
                If oDP.Low(nRec) - fcushionValue < 0 Then
                    ' exit price crossed cushion value
                    Exit For
                ElseIf oDP.Close(nRec) > fTrigger Then
                    ' return True since price crossed the trigger value
                    nSignalRec = nRec
                    Return True
                End If
            Next
        Else
            ' Short mode
            For nRec = nCurRec To nEndRec
                ' check cushion value
                If oDP.High(nRec) - fcushionValue > 0 Then
                    ' exit price crossed cushion value
                    Exit For
                ElseIf oDP.Close(nRec) < fTrigger Then
                    ' return True since price crossed the trigger value
                    nSignalRec = nRec
                    Return True
                End If
            Next
        End If

        ' No trigger value penetration
        Return False
    End Function

#End Region

    ''' <summary> Add a single ARM line to GFX line array </summary>
    ''' <param name="nStartRec"> Start record </param>
    ''' <param name="nEndRec"> End record </param>
    ''' <param name="fValue"> Value </param>
    ''' <param name="afX"> X lines </param>
    ''' <param name="afY"> Y lines </param>
    ''' <param name="anBox"> Boxes </param>
    ''' <param name="anNumPoints"> Number of points </param>
    ''' <param name="anStyleIndex"> Style index </param>
    ''' <param name="anLineColor"> Line colors </param>
    ''' <param name="anLineStyle"> Line styl s</param>
    ''' <param name="anLineWidth"> Line width </param>
    ''' <param name="nLineIndex"> Line index </param>
    ''' <param name="nLineColor"> Line color </param>
    ''' <param name="nLineStyle"> Line style </param>
    ''' <param name="nLineWidth"> Line width </param>
    ''' <param name="nNumLevels"> Number of levels </param>
    Public Sub AddPlotLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fValue As Single, ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef anLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Int16, ByRef nLineIndex As Integer, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Int16, ByVal nNumLevels As Integer)
        Dim nIndex As Integer
        Dim nShift As Integer

        ' Init arrays
        If nLineIndex = 0 Then
            ' The first call allocates every array at nNumLevels slots. Later calls reuse them.
            ReDim afX(nNumLevels - 1, 1)
            ReDim afY(nNumLevels - 1, 1)
            ReDim anBox(nNumLevels - 1)
            ReDim anNumPoints(nNumLevels - 1)
            ReDim anStyleIndex(nNumLevels - 1)
            ReDim anLineColor(nNumLevels - 1)
            ReDim anLineStyle(nNumLevels - 1)
            ReDim anLineWidth(nNumLevels - 1)
        End If

        ' Once the buffer is full, the oldest line is dropped and the rest shift down one slot, so
        ' at most nNumLevels lines are kept. Only X and Y are shifted. The attribute arrays are
        ' rewritten per slot below.
        If nLineIndex >= nNumLevels Then
            ' Shift array to make room for a new line
            nIndex = nNumLevels - 1
            For nShift = 1 To nIndex
                afX(nShift - 1, 0) = afX(nShift, 0)
                afX(nShift - 1, 1) = afX(nShift, 1)
                afY(nShift - 1, 0) = afY(nShift, 0)
                afY(nShift - 1, 1) = afY(nShift, 1)
            Next
        Else
            ' Get next GFX line slot
            nIndex = nLineIndex
        End If
        ' A negative line index writes nothing.
        If nIndex < 0 Then Exit Sub

        ' Add line segment
        afX(nIndex, 0) = nStartRec
        afX(nIndex, 1) = nEndRec
        afY(nIndex, 0) = fValue
        afY(nIndex, 1) = fValue
        If Not anBox Is Nothing Then anBox(nIndex) = 0
        anNumPoints(nIndex) = 2
        If Not anStyleIndex Is Nothing Then anStyleIndex(nIndex) = CShort(nIndex)
        If Not anLineColor Is Nothing Then anLineColor(nIndex) = nLineColor
        If Not anLineStyle Is Nothing Then anLineStyle(nIndex) = nLineStyle
        If Not anLineWidth Is Nothing Then anLineWidth(nIndex) = nLineWidth
        ' The count stops at nNumLevels, which matches the number of filled slots once shifting
        ' starts. The plot calls take it as the line count.
        If nLineIndex <= nNumLevels - 1 Then nLineIndex += 1
    End Sub

End Class
