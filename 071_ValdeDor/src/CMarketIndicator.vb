Option Explicit On
Option Strict On

Imports System.Math
Imports CallaRo
Imports PelviLix
Imports NSConsensusMatrixSolver
Public Class CMarketIndicator
    Inherits CIndicatorBase

    ''' <summary>
    ''' There are no parameters, so ValidParameters has nothing to reject.
    ''' </summary>
    Public Sub New()
        Dim strPName As String = "Market Timing Indicator"
        Dim strPType() As String = {"Market Timing"}
        Dim aPColor() As System.Drawing.Color = {System.Drawing.Color.Blue}
        Dim enuLineStyle(0) As CallaRo.enuLineStyle
        Dim enuLineWeight() As Short = {CType(1, Short)}
        InitializeIndicator(enuIndicatorType.Stochastic)
        InitializeDescription(strPName, "MTI", strPName)
        InitializeDisplaySettings(strPType.Length, strPType, aPColor, enuLineStyle, enuLineWeight)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim i As Int32
        Dim SeparateArrays As Boolean
        Dim LongArray() As Single = New Single(oDP.NumRec - 1) {}
        Dim ShortArray() As Single = New Single(oDP.NumRec - 1) {}
        Dim BaseArray() As Single = New Single(oDP.NumRec - 1) {}
        Dim ZenithArray() As Single = New Single(oDP.NumRec - 1) {}

        If Not GetEntryFilterData(oDP, oIndicators, LongArray, ShortArray, SeparateArrays) Then
            Return
        End If

        ' Constant 0 and 100 bands pin the scale to the full score range instead of fitting it to
        ' the data.
        For i = 0 To oDP.NumRec - 1
            BaseArray(i) = 0 ' Min score
            ZenithArray(i) = 100 ' Max score
        Next
        oPlot.PlotFullScaleAuto(BaseArray, ZenithArray)

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, LongArray, CType(ArrLineColor(0), Integer), _
            ArrLineStyle(0), ArrLineWidth(0), BaseArray, ZenithArray)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Lets generate some inputs for the Market Timing Indicator
        ' 1.) Identify how many inputs are needed
        'Reversal Pattern
        ' (price on day T) / (price on day T-2) 
        ' 
        ' Market Trending
        ' (price on day T) / (price on day T-5) 
        ' 
        'Price Center Of Gravity
        '  (Most Recent Closing Price - Period Low)/ 
        ' (Period High - Period Low) 
        'Secular Trend
        '  28 Period RSI 
        'Strength Of Trend
        '  14 Period CCI 
        'Price Deviations 
        '  28 Period CCI '
        'Close Position In Bar
        '  (Close - Low) / (High - Low)
        'Price Deviation From Trend
        '  14 Period Forecast Oscillator

        ' Number of inputs
        Dim nInputs As Int32 = 8
        Dim nBars As Int32 = oDP.NumRec
        ' Evaluation span
        Dim nEvalSpan As Int32 = 28

        ' 2.) Loop through the inputs and get the arrays
        Dim afClose() As Single = oDP.ArrClose()
        Dim alow() As Single = oDP.ArrLow
        Dim afHigh() As Single = oDP.ArrHigh


        ' Declare the Matrix
        Dim cm As CMatrix = New CMatrix
        ' Entries must follow the row order of afCoeff and afGrid, one row per input.
        Dim afInput() As Single = New Single(nInputs - 1) {}
        Dim abInputOK() As Boolean = New Boolean(nInputs - 1) {}

        ' Set up the parameters of the Matrix

        ' Coeficent Matrix
        Dim afCoeff(,) As Single = {{0.7935564, -0.05889709, 0.685809, 0.05701638, _
                                     0.3431582, 0.3837809, -0.1436638, -0.1036473, -0.09293191, 0.01983061}, _
                                    {0.8138998, 0.804868, 0.8026255, -0.1419727, 0.747907, -0.1347303, -0.1484443, 0.3628368, -0.1042264, 0.4058361}, _
                                    {0.8052261, 0.7210492, 0.03313589, 0.8066458, 0.7744941, -0.1086249, -0.150689, -0.05343249, -0.1497241, -0.1390091}, _
                                    {0.03162294, 0.7873225, 0.7737982, -0.155553, 0.03332206, -0.1359539, 0.01680605, 0.4570698, -0.1231116, 0.7838266}, _
                                    {0.8050982, 0.7979046, 0.7968884, 0.8165172, -0.1477636, 0.764264, 0.7955173, -0.0920353, -0.109152, -0.1438345}, _
                                    {0.8070485, 0.3518265, -0.1224474, 0.8024273, 0.3385389, -0.02945151, -0.1353302, -0.1429556, -0.1400999, 0.8082985}, _
                                    {0.7900951, 0.8154376, -0.1010897, 0.4545998, -0.1284423, -0.1558694, -0.106243, 0.08902727, 0.8035062, -0.141376}, _
                                    {0.8072966, 0.7825941, 0.3237031, 0.1866347, 0.1582296, -0.1486785, -0.1503229, -0.1493671, -0.1502376, -0.121577}}

        ' Grid Matrix
        Dim afGrid(,) As Single = {{0.9839849, 0.9913257, 0.9951516, 0.9982182, 1.001, 1.003734, 1.00664, 1.010403, 1.01615}, _
                                   {0.9761327, 0.9864274, 0.9930962, 0.9983428, 1.002671, 1.007043, 1.011558, 1.016782, 1.025752}, _
                                   {0.09707997, 0.233242, 0.3547903, 0.4812651, 0.6214424, 0.735014, 0.8310955, 0.9055023, 0.9734014}, _
                                   {39.47427, 44.19594, 47.68388, 50.58823, 53.60634, 56.65902, 60.07364, 63.68495, 68.51382}, _
                                   {-128.7819, -83.61584, -42.99974, -1.854545, 36.49612, 66.11611, 89.88721, 113.6345, 142.7733}, _
                                   {-130.3652, -79.48086, -36.70424, 8.018982, 45.63736, 73.80646, 96.6611, 120.5449, 150.45}, _
                                   {0.06438769, 0.1771342, 0.301416, 0.425321, 0.567593, 0.7112246, 0.8273767, 0.9244358, 0.995931}, _
                                   {-1.820803, -1.097178, -0.6728915, -0.3202168, -0.0258508, 0.3032148, 0.6466949, 1.094956, 1.771887}}

        ' Output Matrix
        Dim afOutput() As Single = {-0.1590222, -0.149231, -0.1394399, -0.1296488, -0.1198577, -0.1100666, -0.1002755, _
                                    -0.09048435, -0.08069323, -0.07090212, -0.061111, -0.05131989, -0.04152877, -0.03173766, _
                                    -0.02194654, -0.01215543, -0.002364314, 0.007426801, 0.01721792, 0.02700903, 0.03680015, _
                                    0.04659126, 0.05638238, 0.06617349, 0.07596461, 0.08575572, 0.09554683, 0.1053379, 0.1151291, _
                                    0.1249202, 0.1347113, 0.1445024, 0.1542935, 0.1640846, 0.1738757, 0.1836669, 0.193458, 0.2032491, _
                                    0.2130402, 0.2228313, 0.2326224, 0.2424136, 0.2522047, 0.2619958, 0.2717869, 0.281578, 0.2913691, _
                                    0.3011602, 0.3109514, 0.3207425, 0.3305336, 0.3403247, 0.3501158, 0.3599069, 0.369698, 0.3794892, _
                                    0.3892803, 0.3990714, 0.4088625, 0.4186536, 0.4284447, 0.4382358, 0.448027, 0.4578181, 0.4676092, _
                                    0.4774003, 0.4871914, 0.4969825, 0.5067737, 0.5165648, 0.5263559, 0.536147, 0.5459381, 0.5557292, _
                                    0.5655203, 0.5753115, 0.5851026, 0.5948937, 0.6046848, 0.6144759, 0.624267, 0.6340582, 0.6438493, _
                                    0.6536404, 0.6634315, 0.6732226, 0.6830137, 0.6928049, 0.7025959, 0.7123871, 0.7221782, 0.7319693, _
                                    0.7417604, 0.7515515, 0.7613426, 0.7711338, 0.7809249, 0.790716, 0.8005071, 0.8102982, 0.8200893}

        ' Each of the 8 inputs has 10 coefficients, one per bin, and 9 grid boundaries, which is
        ' NumBins - 1.
        cm.Inputs = CType(nInputs, Int16) ' Number of Inputs (features of the indicator)
        cm.NumBins = CType(10, Int16) ' Number of Buckets
        cm.[Global] = True ' Global coefficent - Yes. One coefficent matrix
        ' Called after Inputs and NumBins are set and before any coefficient or grid value is
        ' written.
        cm.ResetMatrixDimension() ' Set the matrix

        ' Set the coefficents and the grids (the number of buckets -1)
        Dim i, j As Int32
        For i = 0 To nInputs - 1
            For j = 0 To cm.NumBins - 1
                cm.SetCoefficient(i, j, afCoeff(i, j))
                ' The last bin takes a coefficient but no boundary; afGrid has only 9 columns, so
                ' j = 9 must not be read from it.
                If j < cm.NumBins - 1 Then cm.SetGridValue(i, j, afGrid(i, j))
            Next
        Next

        ' Set the Output values
        For i = 0 To afOutput.Length - 1
            cm.SetOutputGridValue(i, afOutput(i))
        Next

        ' Set the number of bins for each input. 3 binomial variables
        cm.SetBinArray(New Int32() {3, 3, 3, 3, 3, 3, 3, 3})

        ' Generate the raw data from the indicators
        Dim afLowestLow5() As Single
        ' If any source indicator fails, the whole calculation returns False and the output arrays
        ' are left as passed in.
        If Not oIndicators.indLowestLow(0, nBars, alow, 5, afLowestLow5) Then
            Return False
        End If

        Dim afHighestHigh5() As Single
        If Not oIndicators.indHighestHigh(0, nBars, afHigh, 5, afHighestHigh5) Then
            Return False
        End If

        Dim afRSI_28() As Single
        If Not oIndicators.indRelStrengthIndex(0, nBars, afClose, 28, afRSI_28) Then
            Return False
        End If

        Dim afCCI_14() As Single
        If Not oIndicators.indCCI(0, nBars, afHigh, alow, afClose, 14, afCCI_14) Then
            Return False
        End If

        Dim afCCI_28() As Single
        If Not oIndicators.indCCI(0, nBars, afHigh, alow, afClose, 28, afCCI_28) Then
            Return False
        End If

        ' The forecast Oscillator calculation is not performed inside the loop
        ' it also does its own checking for out of range
        ' Generates the Forecast Oscillator array
        Dim afFcstOscillator(), afFcstOscillatorLinReg() As Single
        If Not oIndicators.indForecastOscillator(0, nBars - 1, 14, 3, afClose, afFcstOscillator, afFcstOscillatorLinReg) Then
            Return False
        End If

        ' Need to resize to fit the long and short arrays
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)

        ' Set the bInputsOK array
        Dim iBIO As Int32
        ' Every input is flagged usable on every bar; per-bar checks happen in the loop instead.
        For iBIO = 0 To nInputs - 1
            abInputOK(iBIO) = True
        Next iBIO

        ' Loop
        Dim bInputsOK As Boolean
        Dim fMTI, fTemp As Single
        ' Starting at 28 matches the longest period used and keeps the i - 5 and i - 2 reads in
        ' range.
        For i = nEvalSpan To nBars - 1

            ' Validate the data
            bInputsOK = afClose(i - 2) > 0
            bInputsOK = bInputsOK AndAlso afClose(i - 5) > 0
            bInputsOK = bInputsOK AndAlso afHighestHigh5(i) > afLowestLow5(i)
            bInputsOK = bInputsOK AndAlso afHigh(i) > alow(i)

            ' Set the data
            If bInputsOK Then

                ' Ensure that the afinput() array is populated in the same order as befined in the Coefficent Matrix
                afInput(0) = afClose(i) / afClose(i - 2) ' Near Term Price Pattern
                afInput(1) = afClose(i) / afClose(i - 5) ' Market Trending
                ' For example, close 102, 5-bar low 100 and 5-bar high 110 give 2 / 10 = 0.2.
                afInput(2) = (afClose(i) - afLowestLow5(i)) / (afHighestHigh5(i) - afLowestLow5(i))  'Price Center Of Gravity
                afInput(3) = afRSI_28(i) ' Secular Trend
                afInput(4) = afCCI_14(i) ' Strength of Trend
                afInput(5) = afCCI_28(i) ' Price Deviation
                afInput(6) = (afClose(i) - alow(i)) / (afHigh(i) - alow(i))  ' Close Position In Bar
                afInput(7) = afFcstOscillator(i) ' Price Deviation from Trend

                'Ensure that we have a value
                fTemp = CType(cm.RescaleScore(CType(cm.RunFuzzyLogic(afInput, abInputOK), Double)), Single)
                ' A NaN score becomes 0, and any other score is clamped to 0 to 100, before it is
                ' inverted. A NaN bar therefore plots as 100.
                If Single.IsNaN(fTemp) Then
                    fTemp = 0
                Else
                    fTemp = Max(0.0!, Min(100.0!, fTemp))
                End If

                ' The score is inverted, so a fuzzy score of 30 plots as 70.
                fMTI = CType(100 - fTemp, Single)

                ' CShort rounds to a whole number with ties going to even: 70.5 becomes 70 and
                ' 70.6 becomes 71.
                afLongIndicator(i) = CShort(fMTI)
                afShortIndicator(i) = CShort(fMTI)
            End If

        Next ' i

        ' Release the Matrix
        cm = Nothing
        bSeperateArrays = False
        Return True

    End Function
End Class
