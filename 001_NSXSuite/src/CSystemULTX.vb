Imports CallaRo

''' -------------------------------------------------------------------------------------------
''' <summary>
''' ULT-X system. 1) Ultimate Oscillator crosses above low horizontal line - go long (exit short).
'''               2) Ultimate Oscillator crosses below low horizontal line - go short (exit long).
'''               3) Ultimate Oscillator crosses below high horizontal line - exit long.
'''               4) Ultimate Oscillator crosses above high horizontal line - exit short.
''' </summary>
''' -------------------------------------------------------------------------------------------
Public Class CSystemULTX
    Inherits CSystemBase

#Region " Public Methods "

    Public Sub New()

        Const FULL_DESCRIPTION As String = "X-Suite Ultimate Oscillator System"
        Dim sDescription As String = "X-Suite ULT-X system"
        Dim drcColors As Color() = New Color() {Drawing.Color.DarkRed}
        Dim enuaLineStyles(0) As enuLineStyle
        Dim sarParamDescriptions As String() = {"Periods 1", "Periods 2", "Periods 3", "Low Level", "High Level"}
        Dim enuaParamTypes As enuParamType() = {enuParamType.Period, enuParamType.Period, enuParamType.Period, enuParamType.None, enuParamType.None}
        Dim singlearDefaultParams() As Single = {7, 14, 28, 30, 70}
        Dim singlearMinParams() As Single = {2, 2, 2, 0, 0}
        Dim singlearMaxParams() As Single = {14, 28, 56, 100, 100}
        Dim singlearIncrementParams() As Single = {2, 4, 8, 10, 10}
        Dim bararOptimizeParams(4) As Boolean
        Dim singlearMinParamValue() As Single = {2, 2, 2, 0, 0}
        Dim singlearMaxParamValue() As Single = {100, 100, 100, 100, 100}

        MyBase.InitializeSystem(enuSystemClass.Standard)

        MyBase.InitializeDescription(FULL_DESCRIPTION, "ULT-X", sDescription)

        MyBase.InitializeDisplaySettings(1, Nothing, drcColors, enuaLineStyles, Nothing)

        MyBase.InitializeParameters(5, sarParamDescriptions, enuaParamTypes, singlearDefaultParams)

        MyBase.InitializeParameterDisplaySettings(singlearMinParamValue, singlearMaxParamValue, Nothing, Nothing, Nothing, Nothing)

        MyBase.InitializeOptimization(singlearMinParams, singlearMaxParams, singlearIncrementParams, bararOptimizeParams)

    End Sub

#End Region

#Region " CSystemBase Members "

#Region " Public Properties "

    ''' <summary>
    ''' RunSignals reads parameters 0 to 4 as three periods, then the
    ''' low and high levels.
    ''' </summary>
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "an ULT-X"
        End Get
    End Property

#End Region

#Region " Public Methods "

    '*******************************************************************
    '* Returns quantity of warmup periods required.                    *
    '*******************************************************************
    Public Overrides Function WarmupPeriod( _
    ByRef afMaxParm() As Single) As Integer

        ' All three periods are rounded, and the longest wins. For example, 7, 14 and 28 give 28.
        WarmupPeriod = Math.Max(CInt(afMaxParm(0)), Math.Max(CInt(afMaxParm(1)), CInt(afMaxParm(2))))

    End Function

    '*******************************************************************
    '* Creates signals for specified record range.                     *
    '*******************************************************************
    Public Overrides Sub CreateSignals( _
    ByVal lStartRec As Integer, _
    ByVal lEndRec As Integer, _
    ByVal oDP As CNSDPBase, _
    ByVal oSignals As CSignalsBase, _
    ByVal oIndicators As CIndicatorLibBase)

        ' oPlot is Nothing here, so bPlot must stay False, or the plot calls would hit a null
        ' reference.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    '*******************************************************************
    '* Creates signals and draws system on a plot.                     *
    '*******************************************************************
    Public Overrides Sub CreatePlot( _
    ByVal oDP As CNSDPBase, _
    ByVal oSignals As CSignalsBase, _
    ByVal oIndicators As CIndicatorLibBase, _
    ByVal oPlot As CSystemPlotBase)

        ' Whole data set. With NumRec 0 the end is -1, and RunSignals exits on the range check.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

#End Region

#End Region

#Region " Private Methods "

    '*****************************************************************************************
    '* Creates signals, draws system on a plot if required.                                  *
    '*****************************************************************************************
    Private Sub RunSignals( _
    ByVal lStartRec As Integer, _
    ByVal lEndRec As Integer, _
    ByVal oDP As CNSDPBase, _
    ByVal oSignals As CSignalsBase, _
    ByVal oIndicators As CIndicatorLibBase, _
    ByVal oPlot As CSystemPlotBase, _
    ByVal bPlot As Boolean)

        'Get parameters
        Dim lPeriod1 As Integer = mafParamValue(0)
        Dim lPeriod2 As Integer = mafParamValue(1)
        Dim lPeriod3 As Integer = mafParamValue(2)
        ' The levels follow the three periods, at indices 3 and 4.
        Dim singleLowLevel As Single = mafParamValue(3)
        Dim singleHighLevel As Single = mafParamValue(4)

        'Get range and make sure it is valid
        Dim lRecRange As Integer = lEndRec - lStartRec + 1
        ' The range must exceed every period. For example, periods 7, 14 and 28 need at least 29
        ' records.
        If (lRecRange <= 0) Or (lRecRange <= lPeriod1) Or (lRecRange <= lPeriod2) Or (lRecRange <= lPeriod3) Then Exit Sub
        If (lRecRange <= 0) Or (lPeriod1 < 1) Or (lPeriod2 < 1) Or (lPeriod3 < 1) Then Exit Sub

        'Validate range
        If lEndRec < 0 Then Exit Sub
        ' Checked separately, because a negative start can still pass the size tests above.
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        'Get data
        Dim sinArClose() As Single = oDP.ArrClose
        Dim sinArHigh() As Single = oDP.ArrHigh
        Dim sinArLow() As Single = oDP.ArrLow

        'Calculate indicator
        Dim sinUltimateOscillator() As Single
        ' The indicator is computed from record 0; the second argument equals lEndRec + 1.
        If Not oIndicators.indUltimateOscillator(0, lStartRec + lRecRange, sinArHigh, sinArLow, sinArClose, lPeriod1, lPeriod2, lPeriod3, sinUltimateOscillator) Then
            'False is returned only when no data is provided or parameters are invalid - 
            'we already validated all this, so we do not handle this situation here.
            Exit Sub
        End If

        'Declare variables to be plotted
        Dim sinArGridHigh() As Single = New Single(lEndRec) {}
        ' Both arrays cover 0 to lEndRec. Only bars in the loop are set.
        Dim sinArGridLow() As Single = New Single(lEndRec) {}

        'Create signals
        Dim lRec As Integer
        ' The value before each bar, for the crossings. Not a Number on the first bar, so that bar
        ' crosses nothing.
        Dim sinPrevious As Single = Single.NaN
        ' Starts at the first oscillator value, after the longest period. For example, start 0 with
        ' 7, 14 and 28 gives bar 28.
        For lRec = lStartRec + Math.Max(lPeriod1, Math.Max(lPeriod2, lPeriod3)) To lEndRec

            'Store values to be plotted
            If sinPrevious <= singleLowLevel And sinUltimateOscillator(lRec) > singleLowLevel Then
                ' Crossing above the low level goes long (a short reverses).
                oSignals.AddSignalToPlot(enuSignals.Buy, lRec, sinUltimateOscillator(lRec))
            ElseIf sinPrevious > singleLowLevel And sinUltimateOscillator(lRec) <= singleLowLevel Then
                ' Crossing below the low level goes short (a long reverses).
                oSignals.AddSignalToPlot(enuSignals.Sell, lRec, sinUltimateOscillator(lRec))
            ElseIf sinPrevious > singleHighLevel And sinUltimateOscillator(lRec) <= singleHighLevel And oSignals.LastSignal = enuSignals.Buy Then
                ' Crossing below the high level exits an open long. A short needs no exit at the
                ' high level: the crossing above the low level on the way up has already left it.
                oSignals.AddSignal(enuSignals.[Exit], lRec)
            End If
            sinPrevious = sinUltimateOscillator(lRec)

            'Two fake values - these values will not be used, but required by CIndicator 
            sinArGridLow(lRec) = 0

            'Two fake values - these values will not be used, but required by CIndicator 
            sinArGridHigh(lRec) = 100

        Next lRec

        ' Drawing comes after the loop, because PlotFullSignals reads the signals added to
        ' oSignals.
        If bPlot Then

            'Draw indicator
            oPlot.PlotFullIndicator(lStartRec, lEndRec, sinUltimateOscillator, MyBase.ArrLineColor(0), MyBase.LineStyle(0), MyBase.LineWidth(0), sinArGridLow, sinArGridHigh)

            'Draw scale
            oPlot.PlotFullScaleAuto(sinArGridLow, sinArGridHigh)

            'Draw signals
            oPlot.PlotFullSignals(oSignals, sinUltimateOscillator, sinUltimateOscillator)

        End If

    End Sub

#End Region

End Class
