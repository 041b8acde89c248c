' Searches stochastic %K for turns against a lower and an upper level, with the search done by
' GenericPeak, which receives oSignals. CreateSignals and CreatePlot both call RunSignals, which
' reads the five parameters, checks them against the range and computes %K and %D with
' indStochastic. It then hands %K and both levels to GenericPeak and, for plots, draws the level
' lines, %K, %D and the signals.
Imports CallaRo

Public Class CSystemSTOP
    Inherits CSystemBase

    Public Sub New()
        Dim sDescr As String = "The STO-P system generates a buy signal when %K turns up below the lower level, " & _
                               "and a sell signal when %K turns down above the upper level."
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
        InitializeDescription("Stochastic Peaks", "STO-P", sDescr)
        InitializeDisplaySettings(2, asPltNames, aoPltColors, aePltStyles)
        InitializeParameters(5, asParmLbls, aeParmTypes, afDefVals)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

#Region " Public Properties "
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Stochastic Peak"
        End Get
    End Property
#End Region

#Region " Public Methods and functions "

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Warmup is %K + %D + slowing, 20 records at the defaults.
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
        Dim fLevel1 As Single
        Dim fLevel2 As Single
        Dim pafPlot(5) As Single
        Dim pastrDescription(5) As String

        Dim lKPeriods As Integer
        Dim lDPeriods As Integer
        Dim lSlowing As Integer
        Dim lDataLength As Integer

        Dim lRec As Integer
        Dim fMinLevel As Single
        Dim fMaxLevel As Single
        Dim pafMin() As Single
        Dim pafMax() As Single

        lKPeriods = mafParamValue(0)
        lDPeriods = mafParamValue(1)
        lSlowing = mafParamValue(2)
        fLevel1 = mafParamValue(3)
        fLevel2 = mafParamValue(4)

        lDataLength = lEndRec - lStartRec + 1

        If lDataLength <= 0 Or lKPeriods < 1 Or lSlowing < 1 Or lDPeriods < 1 Then Exit Sub
        ' Each period must be at least 1, the range must hold %K + slowing + %D records and %K may
        ' not be shorter than %D; otherwise nothing is produced.
        If lDataLength < lKPeriods + lSlowing + lDPeriods Or lKPeriods < lDPeriods Then Exit Sub

        If Not oIndicators.indStochastic(lStartRec, lDataLength, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lKPeriods, lSlowing, lDPeriods, pafDataK, pafDataD) Then Exit Sub

        ' Signals are searched only from lStartRec + K + the larger of D and slowing, e.g. 17 records
        ' in for 14 and 3, past the stochastic's warmup.
        GenericPeak(lStartRec + lKPeriods + Math.Max(lDPeriods, lSlowing), lEndRec, fLevel1, fLevel2, pafDataK, oSignals)

        If bPlot Then
            ' The 0 and 100 bounds are passed with %K and then with %D to indMinArray and
            ' indMaxArray, each result replacing the previous bounds, so both series feed the
            ' panel's scale.
            ReDim pafMin(lEndRec)
            ReDim pafMax(lEndRec)
            For lRec = lStartRec To lEndRec
                pafMax(lRec) = 100
            Next lRec
            pafMin = oIndicators.indMinArray(lStartRec, lDataLength, pafMin, pafDataK)
            pafMax = oIndicators.indMaxArray(lStartRec, lDataLength, pafMax, pafDataK)
            pafMin = oIndicators.indMinArray(lStartRec, lDataLength, pafMin, pafDataD)
            pafMax = oIndicators.indMaxArray(lStartRec, lDataLength, pafMax, pafDataD)
            lRec = GetStartIndex(pafDataK)
            fMinLevel = oIndicators.indMin(lStartRec + lRec, lDataLength - lRec, pafDataK)
            fMaxLevel = oIndicators.indMax(lStartRec, lDataLength, pafDataK)
            If fMinLevel = fMaxLevel Then
                fMinLevel = fMinLevel - 1
                fMaxLevel = fMaxLevel + 1
            End If
            pafPlot(0) = fLevel1
            ' Captions use CStr, so a level of 22.5 shows as 22.5 rather than being rounded.
            pastrDescription(0) = CStr(fLevel1)
            pafPlot(1) = fLevel2
            pastrDescription(1) = CStr(fLevel2)
            oPlot.PlotFullScaleCustom(2, pafPlot, pastrDescription, pafMin, pafMax, True, oPlot.Palette(CType(2, enuPCDPalette)))
            oPlot.PlotFullIndicator(lStartRec + lRec, lEndRec, pafDataK, manLineColor(0), manLineStyle(0), manLineWidth(0), pafMin, pafMax)
            ' %D is drawn from its own GetStartIndex offset, which may differ from %K's.
            lRec = GetStartIndex(pafDataD)
            oPlot.PlotFullIndicator(lStartRec + lRec, lEndRec, pafDataD, manLineColor(1), manLineStyle(1), manLineWidth(1), pafMin, pafMax)
            oPlot.PlotFullSignals(oSignals, pafMin, pafMax)
        End If
    End Sub

#End Region

End Class
