' Defines a trading system with one display group and no user parameters that scans price bars and
' emits long and short signals. CreateSignals first asks the indicator library for range and
' moving-average series, then builds seven ratio series over every record. It then requests
' further library series, some of them computed from those ratios. Any library call returning
' False ends the method with no signals. Signals are emitted only from the later of nStartRec and
' the 200-bar warmup onward.
Imports CallaRo

Public Class CNSP35System
    Inherits CallaRo.CSystemBase

    Public Sub New()
        MyBase.New()

        ' With zero system parameters, every parameter array below is declared with upper bound
        ' -1, which VB makes a zero-length array, so the Initialize calls receive empty arrays
        ' rather than Nothing.
        Const nNUM_DISPLAY_GROUPS As Int32 = 1
        Const nNUM_SYSTEM_PARAMETERS As Int32 = 0

        '#Region "Name"
        Dim sNames(nNUM_DISPLAY_GROUPS - 1) As String
        ' System Parameters
        Dim sSysParamNames(nNUM_SYSTEM_PARAMETERS - 1) As String
        '#End Region
        '#Region "Color"
        Dim nColor(nNUM_DISPLAY_GROUPS - 1) As System.Drawing.Color
        ' System Parameters
        Dim nSysParamColor(nNUM_SYSTEM_PARAMETERS - 1) As Single
        '#End Region
        '#Region "Linestyle"
        Dim nLineStyle(nNUM_DISPLAY_GROUPS - 1) As enuLineStyle
        ' System Parameters
        Dim nSysParamLineStyle(nNUM_SYSTEM_PARAMETERS - 1) As Single
        '#End Region
        '#Region "Thickness"
        Dim nThickness(nNUM_DISPLAY_GROUPS - 1) As Int16
        '#End Region
        '#Region "Parameter Type"
        Dim nParamTypes(nNUM_SYSTEM_PARAMETERS - 1) As enuParamType
        '#End Region
        '#Region "Parameter Default"
        Dim fParamDefaults(nNUM_SYSTEM_PARAMETERS - 1) As Single
        '#End Region
        '#Region "Parameter Minimum"
        Dim fParamMin(nNUM_SYSTEM_PARAMETERS - 1) As Single
        '#End Region
        '#Region "Parameter Maximum"
        Dim fParamMax(nNUM_SYSTEM_PARAMETERS - 1) As Single
        '#End Region
        '#Region "Parameter Increment"
        Dim fParamInc(nNUM_SYSTEM_PARAMETERS - 1) As Single
        '#End Region
        '#Region "Parameter Optimized"
        Dim bParamOptimization(nNUM_SYSTEM_PARAMETERS - 1) As Boolean
        '#End Region
        '#Region "Display Parameter On Chart"
        Dim bDisplayOnChart(nNUM_SYSTEM_PARAMETERS - 1) As Boolean
        '#End Region

        Const sSHORT_DESC As String = "NSP35 System"
        Const sLong_DESC As String = "Contoso Labs Proprietary"

        sNames(0) = "Indicator"
        nColor(0) = System.Drawing.Color.Blue
        nLineStyle(0) = enuLineStyle.SOLID
        nThickness(0) = 3

        MakeProperietary()

        InitializeSystem(enuSystemClass.TRADING)
        ' 225 matches the LibraryID returned by CSystemsLib.
        InitializeDescription(225, sSHORT_DESC, "NSP35", sLong_DESC)
        InitializeDisplaySettings(nNUM_DISPLAY_GROUPS, sNames, nColor, nLineStyle, nThickness)
        InitializeParameters(nNUM_SYSTEM_PARAMETERS, sSysParamNames, nParamTypes, fParamDefaults)
        InitializeParameterDisplaySettings(nSysParamColor, nSysParamLineStyle, bDisplayOnChart)
        InitializeOptimization(fParamMin, fParamMax, fParamInc, bParamOptimization)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' No parameters exist, so there is nothing to reject and sErrorDescription is left
        ' untouched.
        ValidParameters = True
    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Int32

        ' Ignores afMaxParam and returns a fixed 200, the longest period requested in
        ' CreateSignals (the EMA over closes).
        Return 200
    End Function

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        Dim i As Int32
        Dim nOffset As Int32

        ' nOffset only picks the first bar that may receive a signal; every series is still
        ' computed from record 0.
        nOffset = WarmupPeriod(mafParamValue)

        If nEndRec < nStartRec Then
            Return
        End If

        ' *** Local Variables ***
        Dim arrHigh() As Single
        Dim arrLow() As Single
        Dim arrClose() As Single
        Dim arrVolume() As Single

        ' *** Grab the pricing array from the database object ***
        arrClose = oDP.ArrClose
        arrHigh = oDP.ArrHigh
        arrLow = oDP.ArrLow
        arrVolume = oDP.ArrVolume

        Dim arrLowestLow5() As Single = Nothing
        ' *** Create indicator values if indicators have already seen this query ***
        If oIndicators.indLowestLow(0, nEndRec + 1, arrLow, 5, arrLowestLow5) = False Then Return

        Dim arrHighestHigh5() As Single = Nothing
        If oIndicators.indHighestHigh(0, nEndRec + 1, arrHigh, 5, arrHighestHigh5) = False Then Return

        Dim arrLowestLow() As Single = Nothing
        If oIndicators.indLowestLow(0, nEndRec + 1, arrLow, 10, arrLowestLow) = False Then Return

        Dim arrHighestHigh() As Single = Nothing
        If oIndicators.indHighestHigh(0, nEndRec + 1, arrHigh, 10, arrHighestHigh) = False Then Return

        Dim arrEMA200() As Single = Nothing
        If oIndicators.indExpMovAvg(0, nEndRec + 1, arrClose, 200, arrEMA200) = False Then Return

        ' Dim x(nEndRec) gives nEndRec + 1 zeroed elements; entries whose divisor is zero or whose
        ' look-back falls before record 0 stay zero.
        Dim arrNSP35Long1(nEndRec) As Single
        Dim arrNSP35Long2(nEndRec) As Single
        Dim arrNSP35Long3(nEndRec) As Single
        Dim arrNSP35Long4(nEndRec) As Single
        Dim arrNSP35Long5(nEndRec) As Single
        Dim arrNSP35Short2(nEndRec) As Single
        Dim arrNSP35Short1(nEndRec) As Single
        ' *** Loop thru each day in the passed in array of Database records ***
        For i = 0 To nEndRec

            If i >= 50 Then
                If arrClose(i - 50) <> 0 Then
                    ' Close over the close 50 bars earlier: 108 against 100 gives 1.08, the value
                    ' the short rule must exceed.
                    arrNSP35Long1(i) = arrClose(i) / arrClose(i - 50)
                End If
            End If


            If i >= 5 Then
                If arrClose(i - 5) <> 0 Then
                    arrNSP35Long2(i) = arrClose(i) / arrClose(i - 5)
                End If
            End If

            If i >= 1 Then
                If arrClose(i - 1) <> 0 Then
                    arrNSP35Long3(i) = arrClose(i) / arrClose(i - 1)
                End If
            End If

            If arrHigh(i) <> arrLow(i) Then
                ' Position of the close in the bar's own range: high 10, low 8 and close 8.3 give
                ' 0.15, which passes the long rule's test of below 0.19.
                arrNSP35Long4(i) = (arrClose(i) - arrLow(i)) / (arrHigh(i) - arrLow(i))
            End If

            If arrLowestLow5(i) <> arrHighestHigh5(i) Then
                ' Same position measure against the two period-5 library series; equal values
                ' would divide by zero, so the entry stays 0.
                arrNSP35Long5(i) = (arrClose(i) - arrLowestLow5(i)) / (arrHighestHigh5(i) - arrLowestLow5(i))
            End If

            If arrLowestLow(i) <> arrHighestHigh(i) Then
                arrNSP35Short1(i) = (arrClose(i) - arrLowestLow(i)) / (arrHighestHigh(i) - arrLowestLow(i))
            End If

            If arrEMA200(i) <> 0 Then
                ' Close over the 200-period EMA: 110 against 100 gives 1.1, the long rule's
                ' boundary.
                arrNSP35Short2(i) = arrClose(i) / arrEMA200(i)
            End If

        Next

        Dim arrHHV10A() As Single = Nothing
        ' Takes the ratio series built in the loop, so it must come after the loop.
        If oIndicators.indHighestHigh(0, nEndRec + 1, arrNSP35Long1, 10, arrHHV10A) = False Then Return

        Dim arrMFI() As Single = Nothing
        If oIndicators.indMoneyFlowIndex(0, nEndRec + 1, arrHigh, arrLow, arrClose, arrVolume, 50, arrMFI) = False Then Return

        Dim arrHHV10FA() As Single = Nothing
        If oIndicators.indHighestHigh(0, nEndRec + 1, arrMFI, 10, arrHHV10FA) = False Then Return

        Dim arrCCI9() As Single = Nothing
        If oIndicators.indCCI(0, nEndRec + 1, arrHigh, arrLow, arrClose, 9, arrCCI9) = False Then Return
        Dim arrMassIndex As Single() = Nothing

        Dim arrK() As Single = Nothing
        ' The mass index (9, 25) fills arrMassIndex; the stochastic call with 5, 3, 3 then fills
        ' arrK and arrD.
        If oIndicators.indMassIndex(0, nEndRec + 1, arrHigh, arrLow, 9, 25, arrMassIndex) = False Then Return
        Dim arrD() As Single = Nothing
        If oIndicators.indStochastic(0, nEndRec + 1, arrHigh, arrLow, arrClose, 5, 3, 3, arrK, arrD) = False Then Return

        ' Math.Max keeps signals off bars below 200, where arrNSP35Long1 is still 0 for indices
        ' under 50; for example, nStartRec 150 still starts at 200.
        For i = Math.Max(nStartRec, nOffset) To nEndRec
            ' Long needs all six tests: a close low in its 5-period range and in its bar, more
            ' than 1.5% below the close five bars back, more than 10% above the EMA, and the
            ' period-10 outputs over the 50-bar ratio and the money flow above 1.1 and 60.
            If arrNSP35Long5(i) < 0.1 AndAlso arrNSP35Short2(i) > 1.1 AndAlso arrHHV10A(i) > 1.1 AndAlso arrHHV10FA(i) > 60 AndAlso arrNSP35Long2(i) < 0.985 AndAlso arrNSP35Long4(i) < 0.19 Then
                oSignals.AddSignal(enuSignals.Long, i)
            ElseIf arrNSP35Long1(i) > 1.08 AndAlso arrCCI9(i) > 105 AndAlso arrNSP35Short1(i) > 0.85 AndAlso arrMassIndex(i) < 24.2246 AndAlso arrNSP35Long3(i) > 1.02 AndAlso arrNSP35Long2(i) > 1.03 AndAlso arrK(i) > 80 Then
                oSignals.AddSignal(enuSignals.Short, i)
            End If
        Next
    End Sub

End Class
