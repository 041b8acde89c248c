' Produces stochastic crossover signals: a buy when %K crosses back up through the lower level and
' a sell when it crosses back down through the upper level, each gated by an arming state. The
' constructor registers five parameters and their ranges with the base class. CreateSignals and
' CreatePlot both go through RunSignals, which reads the parameters, gets %K and %D from
' indStochastic, and runs the GenerateSignalsSTOC state machine on %K. For plots it then draws the
' two levels, both lines and the signals on a fixed 0 to 100 scale.
Imports CallaRo

Public Class CSystemSTOC
    Inherits CSystemBase

    Public Sub New()
        Dim sDescr As String = "The STO-C system generates a buy signal when %K crosses back up through the lower level " & _
                               "after it has fallen below it, and a sell signal when %K crosses back down through the upper level " & _
                               "after it has risen above it."
        Dim aoPltColors As Color() = {Color.Green, Color.Red}
        Dim aePltStyles(1) As enuLineStyle
        Dim asPltNames As String() = {"%K", "%D"}
        Dim asParmLbls As String() = {"%K Periods", "%D Periods", "Slowing", "Lower Level", "Upper Level"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger, enuParamType.lInteger, enuParamType.lInteger, enuParamType.fAny, enuParamType.fAny}
        Dim afDefVals As Single() = {14, 3, 3, 20, 80}
        Dim afLVals As Single() = {5, 3, 3, 10, 60}
        Dim afHVals As Single() = {21, 3, 3, 40, 90}
        Dim afSVals As Single() = {4, 1, 1, 10, 10}
        ' Only %K Periods is flagged for optimization.
        Dim abOptFlags As Boolean() = {True, False, False, False, False}

        InitializeSystem(enuSystemClass.Oscillator)
        InitializeDescription("Stochastic Crossover", "STO-C", sDescr)
        InitializeDisplaySettings(2, asPltNames, aoPltColors, aePltStyles)
        InitializeParameters(5, asParmLbls, aeParmTypes, afDefVals)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

#Region " Public Methods and functions "

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Warmup is the sum of the largest %K, %D and slowing periods, e.g. 14 + 3 + 3 = 20
        ' records at the defaults.
        Return CInt(afMaxParm(0)) + CInt(afMaxParm(1)) + CInt(afMaxParm(2))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

#End Region

#Region " Private Methods and functions "

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim pafDataK() As Single
        Dim pafDataD() As Single
        Dim lDataLength As Integer
        Dim lKPeriods As Integer
        Dim lDPeriods As Integer
        Dim lSlowing As Integer
        Dim fLevel1 As Single
        Dim fLevel2 As Single
        Dim pafPlot(2) As Single
        Dim pastrDescription(2) As String

        Dim lRec As Integer
        Dim lNonMissingDataIndex As Integer
        Dim pafMin() As Single
        Dim pafMax() As Single

        ' Inclusive count, so records 0 to 99 give 100.
        lDataLength = lEndRec - lStartRec + 1

        lKPeriods = mafParamValue(0)
        lDPeriods = mafParamValue(1)
        lSlowing = mafParamValue(2)
        fLevel1 = mafParamValue(3)
        fLevel2 = mafParamValue(4)

        If lDataLength <= 0 Or lKPeriods <= 0 Or lDPeriods <= 0 Or lSlowing <= 0 Then Exit Sub
        ' The range must hold at least %K + slowing + %D records (20 at the defaults) and %K may
        ' not be shorter than %D; otherwise nothing is produced.
        If lDataLength < lKPeriods + lSlowing + lDPeriods Or lKPeriods < lDPeriods Then Exit Sub

        ' A False return from indStochastic leaves no signals and no plot.
        If Not oIndicators.indStochastic(lStartRec, lDataLength, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lKPeriods, lSlowing, lDPeriods, pafDataK, pafDataD) Then Exit Sub

        ' The returned value is the record of the first valid %K; in plot mode lStartRec is 0, so
        ' adding it below starts the lines there.
        lNonMissingDataIndex = GenerateSignalsSTOC(fLevel1, fLevel2, lKPeriods, pafDataK, oSignals, lStartRec, lEndRec)

        If bPlot Then
            ' pafMin stays all zero and pafMax is set to 100 over the range, fixing the panel
            ' scale at 0 to 100.
            ReDim pafMin(lEndRec)
            ReDim pafMax(lEndRec)
            For lRec = lStartRec To lEndRec
                pafMax(lRec) = 100
            Next lRec
            ' The two levels become horizontal reference lines captioned as whole numbers, e.g. 20
            ' and 80.
            pafPlot(0) = fLevel1
            pastrDescription(0) = Format(fLevel1, "0")
            pafPlot(1) = fLevel2
            pastrDescription(1) = Format(fLevel2, "0")
            oPlot.PlotFullScaleCustom(2, pafPlot, pastrDescription, pafMin, pafMax, True, oPlot.Palette(CType(2, enuPCDPalette)))
            oPlot.PlotFullIndicator(lStartRec + lNonMissingDataIndex, lEndRec, pafDataK, manLineColor(0), manLineStyle(0), manLineWidth(0), pafMin, pafMax)
            oPlot.PlotFullIndicator(lStartRec + lNonMissingDataIndex, lEndRec, pafDataD, manLineColor(1), manLineStyle(1), manLineWidth(1), pafMin, pafMax)
            oPlot.PlotFullSignals(oSignals, pafMin, pafMax)
        End If
    End Sub

    ''' <summary>
    ''' Scans %K for level crossings and posts signals at the level price in chart zone -2.
    ''' bLongArmed and bShortArmed gate the buy and the sell; nLastSignal is 1 after a buy, 2 after
    ''' a sell and 0 after re-arming, and bFirst lets the first dip or rise arm without a prior
    ''' signal. Returns the record of the first %K value that is not Single.MinValue, or 0 if there
    ''' is none.
    ''' </summary>
    Private Shared Function GenerateSignalsSTOC(ByVal fLevel1 As Single, ByVal flevel2 As Single, ByVal lKPeriods As Integer, ByRef afData() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Integer
        Dim lRec As Integer
        Dim fPrevious As Single
        Dim bLongArmed As Boolean
        Dim bShortArmed As Boolean
        Dim bCrossed As Boolean
        Dim nLastSignal As Integer
        Dim lNonMissingDataIndex As Integer
        Dim bFirst As Boolean = True

        ' Skips the %K warmup and then any Single.MinValue entries, which mark missing values; the
        ' first valid value seeds fPrevious.
        For lRec = lStartRec + lKPeriods - 1 To lEndRec
            If afData(lRec) <> Single.MinValue Then
                Exit For
            End If
        Next lRec
        If lRec <= lEndRec Then
            fPrevious = afData(lRec)
            lNonMissingDataIndex = lRec
            lRec = lRec + 1
        End If
        Do While lRec <= lEndRec
            ' Crossing back up through the lower level posts a buy if long is armed, and that buy
            ' arms the sell side. bCrossed blocks a second crossing-back test on the very next
            ' bar.
            If Not bCrossed AndAlso afData(lRec) > fLevel1 AndAlso fPrevious <= fLevel1 Then
                If bLongArmed Then
                    oSignals.AddSignalToPlot(enuSignals.SIGNAL_LONG_OPEN, lRec, fLevel1, CType(-2, enuPCDChartZone))
                    nLastSignal = 1
                    bShortArmed = True
                End If
                bCrossed = True
            ElseIf Not bCrossed AndAlso afData(lRec) < flevel2 AndAlso fPrevious >= flevel2 Then
                If bShortArmed Then
                    oSignals.AddSignalToPlot(enuSignals.SIGNAL_SHORT_OPEN, lRec, flevel2, CType(-2, enuPCDChartZone))
                    nLastSignal = 2
                    bLongArmed = True
                End If
                bCrossed = True
            ElseIf fPrevious >= fLevel1 AndAlso afData(lRec) < fLevel1 Then
                If nLastSignal = 1 OrElse bFirst Then
                    nLastSignal = 0
                    bLongArmed = True
                    bFirst = False
                End If
                bCrossed = False
            ElseIf fPrevious <= flevel2 AndAlso afData(lRec) > flevel2 Then
                If nLastSignal = 2 OrElse bFirst Then
                    nLastSignal = 0
                    bShortArmed = True
                    bFirst = False
                End If
                bCrossed = False
            Else
                ' Any other bar clears bCrossed.
                bCrossed = False
            End If
            fPrevious = afData(lRec)
            lRec = lRec + 1
        Loop
        Return lNonMissingDataIndex
    End Function

#End Region

End Class
