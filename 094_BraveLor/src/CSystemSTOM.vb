' Signals a buy when %K crosses up through %D with the crossing below the lower level, and a sell
' when it crosses down through %D above the upper level. The constructor registers the five
' stochastic parameters. CreateSignals and CreatePlot both go through RunSignals, which computes
' %K and %D with indStochastic, passes them to GenerateSignalsSTOM and, for plots, draws both
' levels, both lines and the signals on a fixed 0 to 100 scale. CalcCrossLevel supplies the
' interpolated height of each crossing.
Option Explicit On
Imports CallaRo

Public Class CSystemSTOM
    Inherits CSystemBase

    Public Sub New()
        Dim sDescr As String = "The STO-M system generates a buy signal when %K crosses up through %D below the lower level, " & _
                               "and a sell signal when %K crosses down through %D above the upper level."
        Dim aoPltColors As Color() = {Color.Green, Color.Red}
        Dim aePltStyles(1) As enuLineStyle
        Dim asPltNames As String() = {"%K", "%D"}
        Dim asParmLbls As String() = {"%K Periods", "%D Periods", "Slowing", "Lower Level", "Upper Level"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger, enuParamType.lInteger, enuParamType.lInteger, enuParamType.fAny, enuParamType.fAny}
        Dim afDefVals As Single() = {14, 3, 3, 20, 80}
        Dim afLVals As Single() = {5, 3, 3, 10, 60}
        Dim afHVals As Single() = {21, 3, 3, 40, 90}
        Dim afSVals As Single() = {4, 1, 1, 10, 10}
        Dim abOptFlags As Boolean() = {True, False, False, False, False}

        InitializeSystem(enuSystemClass.Crossover)
        InitializeDescription("Stochastic %D Moving Average Crossover", "STO-M", sDescr)
        InitializeDisplaySettings(2, asPltNames, aoPltColors, aePltStyles)
        InitializeParameters(5, asParmLbls, aeParmTypes, afDefVals)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

#Region " Public Properties "
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Stochastic %D Moving Average Crossover"
        End Get
    End Property
#End Region

#Region " Public Methods and functions "

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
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
        Dim lKPeriods As Integer
        Dim lDPeriods As Integer
        Dim lSlowing As Integer
        Dim fLevel1 As Single
        Dim fLevel2 As Single
        Dim pafDataK() As Single
        Dim pafDataD() As Single

        Dim lDataLength As Integer

        Dim lNonMissingDataIndex As Integer
        Dim lRec As Integer

        Dim pafplot(3) As Single
        Dim pastrDescription(3) As String

        Dim pafMin() As Single
        Dim pafMax() As Single

        ' An inverted range exits before any parameter is read.
        If lEndRec < lStartRec Then
            Exit Sub
        End If

        lDataLength = lEndRec - lStartRec + 1

        lKPeriods = mafParamValue(0)
        lDPeriods = mafParamValue(1)
        lSlowing = mafParamValue(2)
        fLevel1 = mafParamValue(3)
        fLevel2 = mafParamValue(4)

        If lDataLength <= 0 Or lKPeriods < 1 Or lSlowing < 1 Or lDPeriods < 1 Then Exit Sub

        ' At least %K + slowing + %D records (20 at the defaults) and %K no shorter than %D are
        ' needed.
        If lDataLength < lKPeriods + lSlowing + lDPeriods Then Exit Sub
        If lKPeriods < lDPeriods Then Exit Sub

        If Not oIndicators.indStochastic(lStartRec, lDataLength, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lKPeriods, lSlowing, lDPeriods, pafDataK, pafDataD) Then Exit Sub

        ' Returns the record of the first valid %K; with lStartRec 0 in plot mode, the lines start
        ' there.
        lNonMissingDataIndex = GenerateSignalsSTOM(fLevel1, fLevel2, lKPeriods, pafDataK, pafDataD, oSignals, lStartRec, lEndRec)

        If bPlot Then

            ' Bounds are fixed at 0 and 100, and the levels are captioned as whole numbers.
            ReDim pafMin(lEndRec)
            ReDim pafMax(lEndRec)
            For lRec = lStartRec To lEndRec
                pafMax(lRec) = 100
            Next lRec
            pafplot(0) = fLevel1
            pastrDescription(0) = Format(fLevel1, "0")
            pafplot(1) = fLevel2
            pastrDescription(1) = Format(fLevel2, "0")
            oPlot.PlotFullScaleCustom(2, pafplot, pastrDescription, pafMin, pafMax, True, oPlot.Palette(CType(2, enuPCDPalette)))
            oPlot.PlotFullIndicator(lStartRec + lNonMissingDataIndex, lEndRec, pafDataK, manLineColor(0), manLineStyle(0), manLineWidth(0), pafMin, pafMax)
            oPlot.PlotFullIndicator(lStartRec + lNonMissingDataIndex, lEndRec, pafDataD, manLineColor(1), manLineStyle(1), manLineWidth(1), pafMin, pafMax)
            oPlot.PlotFullSignals(oSignals, pafMin, pafMax)
        End If
    End Sub

    ''' <summary>
    ''' Scans from the first %K after its warmup that is not Single.MinValue, the missing marker,
    ''' and compares each bar with the one before. A buy needs the previous %K below the lower
    ''' level, %K at or above %D now after being below it, and a crossing height below the lower
    ''' level. A sell is the mirror above the upper level and also requires the previous %D to be
    ''' present. Signals sit at %K's value in chart zone -2; returns the first valid record, or 0
    ''' when none exists.
    ''' </summary>
    Private Overloads Shared Function GenerateSignalsSTOM(ByVal fLevel1 As Single, ByVal flevel2 As Single, ByVal lKPeriods As Integer, ByRef afDataK() As Single, ByRef afDataD() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Integer
        Dim lNonMissingDataIndex As Integer = 0
        Dim lRec As Integer = lStartRec + lKPeriods - 1
        For lRec = lRec To lEndRec
            If afDataK(lRec) <> Single.MinValue Then
                Exit For
            End If
        Next lRec
        If lRec <= lEndRec Then
            lNonMissingDataIndex = lRec
            lRec = lRec + 1
        End If
        Do While lRec <= lEndRec
            ' Example with lower level 20: %K goes from 15 to 25 while %D goes from 20 to 22. The
            ' first three tests pass, but the lines meet at 21.25, which is not below 20, so no
            ' buy is posted.
            If (afDataK(lRec - 1) < fLevel1) AndAlso (afDataK(lRec) >= afDataD(lRec)) AndAlso (afDataK(lRec - 1) < afDataD(lRec - 1)) AndAlso (CalcCrossLevel(afDataK, afDataD, lRec) < fLevel1) Then
                oSignals.AddSignalToPlot(enuSignals.SIGNAL_LONG_OPEN, lRec, afDataK(lRec), CType(-2, enuPCDChartZone))
            ElseIf (afDataK(lRec - 1) > flevel2) AndAlso (afDataK(lRec) <= afDataD(lRec)) AndAlso (afDataD(lRec - 1) <> Single.MinValue) AndAlso (afDataK(lRec - 1) > afDataD(lRec - 1)) AndAlso (CalcCrossLevel(afDataK, afDataD, lRec) > flevel2) Then
                oSignals.AddSignalToPlot(enuSignals.SIGNAL_SHORT_OPEN, lRec, afDataK(lRec), CType(-2, enuPCDChartZone))
            End If
            lRec = lRec + 1
        Loop
        Return lNonMissingDataIndex
    End Function

    ''' <summary>
    ''' Returns the height at which the straight segments of the two series between lX - 1 and lX
    ''' meet, using each series' change d = y(lX - 1) - y(lX): height = y1(lX) + d1 × (y2(lX) -
    ''' y1(lX)) / (d1 - d2). Equal changes (parallel segments) or lX = 0 return 0, which passes the
    ''' buy's below-level test for a positive level and fails the sell's above-level test.
    ''' </summary>
    Private Shared Function CalcCrossLevel(ByRef afY1() As Single, ByRef afY2() As Single, ByVal lX As Integer) As Single

        Dim dValue As Double
        Dim fSlope1 As Single, fSlope2 As Single, fB1 As Single, fB2 As Single, fCrossX As Single
        dValue = 0
        If lX > 0 Then
            fSlope1 = afY1(lX - 1) - afY1(lX)
            fSlope2 = afY2(lX - 1) - afY2(lX)
            fB1 = afY1(lX) - fSlope1 * lX
            fB2 = afY2(lX) - fSlope2 * lX
            If fSlope1 <> fSlope2 Then
                fCrossX = (fB2 - fB1) / (fSlope1 - fSlope2)
                dValue = fSlope1 * fCrossX + fB1
            End If
        End If
        CalcCrossLevel = dValue

    End Function

#End Region

End Class
