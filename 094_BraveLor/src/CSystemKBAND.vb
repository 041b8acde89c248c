' Builds bands around an exponential moving average of closes, offset above and below by a
' multiple of the standard error of a regression on closes. It signals when price moves outside a
' band and then comes back inside it. CreateSignals and CreatePlot both route into RunSignals,
' which reads the three current parameter values, computes the two indicator series and hands them
' to GenerateSignalsKBAND. That routine fills the upper and lower band arrays by reference, so
' RunSignals can then draw the middle, upper and lower lines when plotting.
Imports System.Drawing
Imports CallaRo

Public Class CSystemKBAND
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDescr As String = "Kirshenbaum Bands are formed by two lines drawn above and below " & _
                               "the regression line formed from the exponential moving average.  The KBA-C " & _
                               "system generates buy and sell signals when price moves outside the bands, then closes within them."
        Dim aoPltColors As Color() = {Color.DarkGray, Color.Green, Color.Green}
        Dim aePltStyles(2) As enuLineStyle
        Dim asParmLbls As String() = {"Periods", "Deviations", "Regression Periods"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger, enuParamType.fAny, enuParamType.lInteger}
        Dim afDefVals As Single() = {13, 2.5, 7}
        Dim afLVals As Single() = {5, 1.75, 3}
        Dim afHVals As Single() = {25, 3.75, 8}
        Dim afSVals As Single() = {4, 0.25, 1}
        ' Only Periods and Deviations are flagged for optimization; Regression Periods keeps its
        ' value.
        Dim abOptFlags As Boolean() = {True, True, False}

        Dim afOptimizeLowerLimits As Single() = {5, 2, 3}
        Dim afOptimizeUpperLimits As Single() = {100, 5, 30}

        InitializeSystem(enuSystemClass.AlphaNew)
        InitializeDescription("Kirshenbaum Band Crossover", "KBA-C", sDescr)
        InitializeDisplaySettings(3, Nothing, aoPltColors, aePltStyles)
        InitializeParameters(3, asParmLbls, aeParmTypes, afDefVals)
        InitializeParameterDisplaySettings(afOptimizeLowerLimits, afOptimizeUpperLimits)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "a Kirshenbaum Band"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        If afMaxParm(0) >= afMaxParm(2) Then
            Return afMaxParm(0)
        Else
            Return afMaxParm(2)
        End If
    End Function

    Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CallaRo.CNSDPBase, oSignals As CallaRo.CSignalsBase, oIndicators As CallaRo.CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(oDP As CallaRo.CNSDPBase, oSignals As CallaRo.CSignalsBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CallaRo.CNSDPBase, oSignals As CallaRo.CSignalsBase, _
       oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotBase, bPlot As Boolean)

        Dim nPeriods As Integer
        Dim fDev As Single
        Dim nRegPeriods As Integer
        Dim nNumRec As Integer
        Dim afMidBand() As Single
        Dim afStdError() As Single
        Dim afUpperBand() As Single
        Dim afLowerBand() As Single

        nPeriods = mafParamValue(0)
        fDev = mafParamValue(1)
        nRegPeriods = mafParamValue(2)

        nNumRec = lEndRec - lStartRec + 1
        If nNumRec <= 0 Or nPeriods < 1 Then Exit Sub

        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        If Not oIndicators.indExpMovAvg(lStartRec, nNumRec, oDP.ArrClose, nPeriods, afMidBand) Then Exit Sub
        If Not oIndicators.indStdErrReg(lStartRec, nNumRec, oDP.ArrClose, nRegPeriods, afStdError) Then Exit Sub

        ' afUpperBand and afLowerBand are unassigned here; they are allocated inside
        ' GenerateSignalsKBAND through its ByRef parameters.
        GenerateSignalsKBAND(lStartRec, lEndRec, nPeriods, fDev, oDP.ArrHigh, oDP.ArrLow, afMidBand, afStdError, afUpperBand, afLowerBand, oSignals)

        If bPlot Then
            Dim nIndexShift As Integer

            ' Each line starts at lStartRec offset by the index GetStartIndex returns for that
            ' particular array.
            nIndexShift = GetStartIndex(afMidBand)
            oPlot.PlotPriceIndicator(lStartRec + nIndexShift, lEndRec, afMidBand, manLineColor(0), manLineStyle(0), manLineWidth(0))

            nIndexShift = GetStartIndex(afUpperBand)
            oPlot.PlotPriceIndicator(lStartRec + nIndexShift, lEndRec, afUpperBand, manLineColor(1), manLineStyle(1), manLineWidth(1))

            nIndexShift = GetStartIndex(afLowerBand)
            oPlot.PlotPriceIndicator(lStartRec + nIndexShift, lEndRec, afLowerBand, manLineColor(2), manLineStyle(2), manLineWidth(2))
        End If
    End Sub

    ''' <summary>
    ''' afDest1 is the middle band and afDest2 the standard error as passed in. afDest3 and afDest4
    ''' receive the upper and lower bands, sized lEndRec + 1, with Single.MinValue as the no-value
    ''' marker.
    ''' </summary>
    Private Shared Sub GenerateSignalsKBAND( _
       lStartRec As Integer, lEndRec As Integer, lPeriods As Integer, fDeviations As Single, _
       afHigh() As Single, afLow() As Single, _
       ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single, oSignals As CallaRo.CSignalsBase)
        Dim bBandExceededResist As Boolean
        Dim bBandExceededSupport As Boolean
        Dim lRec As Integer

        ReDim afDest3(lEndRec)
        ReDim afDest4(lEndRec)

        ' Records from 0 up to lStartRec + lPeriods - 2 are marked empty so later code can tell
        ' them apart from real band values.
        For lRec = 0 To lEndRec
            If lRec >= (lStartRec + lPeriods - 1) Then
                Exit For
            Else
                afDest3(lRec) = Single.MinValue
                afDest4(lRec) = Single.MinValue
            End If
        Next lRec

        ' Example: middle 100, standard error 2 and 2.5 deviations give an upper band of 105 and a
        ' lower band of 95. A missing input leaves both bands empty for that record.
        For lRec = lStartRec + lPeriods - 1 To lEndRec
            If afDest2(lRec) = Single.MinValue Or afDest1(lRec) = Single.MinValue Then
                afDest3(lRec) = Single.MinValue
                afDest4(lRec) = Single.MinValue
            Else
                afDest3(lRec) = afDest1(lRec) + (fDeviations * afDest2(lRec))
                afDest4(lRec) = afDest1(lRec) - (fDeviations * afDest2(lRec))
            End If
        Next lRec

        ' Skips ahead to the first record after the first full period whose lower band has a
        ' value. If none has one, lRec ends past lEndRec and the While loop never runs.
        For lRec = lStartRec + lPeriods To lEndRec
            If afDest4(lRec) <> Single.MinValue Then Exit For
        Next lRec

        ' The two flags persist across bars until a signal consumes them. A bar that sets a flag
        ' by crossing a band cannot also trigger on it, because the return test needs the opposite
        ' side of the same band. So a signal comes on the next bar at the earliest.
        While Not lRec > lEndRec
            If afHigh(lRec) > afDest3(lRec) Then
                bBandExceededResist = True
            End If
            If afLow(lRec) < afDest4(lRec) Then
                bBandExceededSupport = True
            End If

            ' With the lower band at 95, a low of 94 sets the support flag and a later low of 96
            ' adds a buy placed at 95. The buy is checked first, so both flags pending on one bar
            ' yield only the buy.
            If bBandExceededSupport And afLow(lRec) > afDest4(lRec) Then
                oSignals.AddSignalToPlot(CallaRo.enuSignals.BuyAtStop, lRec, afDest4(lRec), CallaRo.enuPCDChartZone.tUpper)
                bBandExceededSupport = False
            ElseIf bBandExceededResist And afHigh(lRec) < afDest3(lRec) Then
                oSignals.AddSignalToPlot(CallaRo.enuSignals.SellShortAtStop, lRec, afDest3(lRec), CallaRo.enuPCDChartZone.tUpper)
                bBandExceededResist = False
            End If
            lRec = lRec + 1
        End While
    End Sub

End Class
