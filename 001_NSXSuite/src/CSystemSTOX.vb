Imports CallaRo

''' -------------------------------------------------------------------------------------------
''' <summary>
''' STO-X system. 1) Slow Stochastic %D crosses above low horizontal line - go long (exit short).
'''               2) Slow Stochastic %D crosses below low horizontal line - go short (exit long).
'''               3) Slow Stochastic %D crosses below high horizontal line - exit long.
'''               4) Slow Stochastic %D crosses above high horizontal line - exit short.
''' </summary>
''' -------------------------------------------------------------------------------------------
Public Class CSystemSTOX
    Inherits CSystemBase

#Region " Public Methods "

    Public Sub New()

        Const FULL_DESCRIPTION As String = "X-Suite Stochastic System"
        Dim sDescription As String = "X-Suite STO-X system"
        Dim drcColors As Color() = New Color() {Drawing.Color.DarkGreen}
        Dim enuaLineStyles(0) As enuLineStyle
        Dim sarParamDescriptions As String() = {"K Periods", "D Periods", "Low Level", "High Level"}
        Dim enuaParamTypes As enuParamType() = {enuParamType.Period, enuParamType.Period, enuParamType.None, enuParamType.None}
        Dim singlearDefaultParams() As Single = {14, 3, 20, 80}
        Dim singlearMinParams() As Single = {2, 2, 0, 0}
        Dim singlearMaxParams() As Single = {21, 9, 100, 100}
        Dim singlearIncrementParams() As Single = {4, 1, 10, 10}
        Dim bararOptimizeParams(3) As Boolean
        Dim singlearMinParamValue() As Single = {2, 2, 0, 0}
        Dim singlearMaxParamValue() As Single = {100, 100, 100, 100}

        MyBase.InitializeSystem(enuSystemClass.Standard)

        MyBase.InitializeDescription(FULL_DESCRIPTION, "STO-X", sDescription)

        MyBase.InitializeDisplaySettings(1, Nothing, drcColors, enuaLineStyles, Nothing)

        MyBase.InitializeParameters(4, sarParamDescriptions, enuaParamTypes, singlearDefaultParams)

        MyBase.InitializeParameterDisplaySettings(singlearMinParamValue, singlearMaxParamValue, Nothing, Nothing, Nothing, Nothing)

        MyBase.InitializeOptimization(singlearMinParams, singlearMaxParams, singlearIncrementParams, bararOptimizeParams)

    End Sub

#End Region

#Region " CSystemBase Members "

#Region " Public Properties "

    ''' <summary>
    ''' RunSignals reads parameters 0 to 3 as K period, D period, low
    ''' level and high level.
    ''' </summary>
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a STO-X"
        End Get
    End Property

#End Region

#Region " Public Methods "

    '*******************************************************************
    '* Returns quantity of warmup periods required.                    *
    '*******************************************************************
    Public Overrides Function WarmupPeriod( _
    ByRef afMaxParm() As Single) As Integer

        ' Both periods are rounded before comparison. For example, K 14 and D 3 give a warmup of
        ' 14.
        WarmupPeriod = Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(1)))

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

        ' oPlot is Nothing here, so bPlot must stay False to avoid a null reference in the plot
        ' calls.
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

        ' All records. With NumRec 0 the end is -1, and the range check exits.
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
        Dim lKPeriod As Integer = mafParamValue(0)
        ' The D period is the fixed second parameter, so the levels sit at indices 2 and 3.
        Dim lDPeriod As Integer = mafParamValue(1)
        Dim singleLowLevel As Single = mafParamValue(2)
        Dim singleHighLevel As Single = mafParamValue(3)

        'Get range and make sure it is valid
        Dim lRecRange As Integer = lEndRec - lStartRec + 1
        ' The range must exceed both periods. For example, K 14 and D 3 need at least 15 records.
        If (lRecRange <= 0) Or (lRecRange <= lKPeriod) Or (lRecRange <= lDPeriod) Then Exit Sub
        If (lRecRange <= 0) Or (lKPeriod < 1) Or (lDPeriod < 1) Then Exit Sub

        'Validate range
        If lEndRec < 0 Then Exit Sub
        ' Negative bounds get their own check, because a range with a negative start can still
        ' pass the size tests.
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        'Get data
        Dim sinArClose() As Single = oDP.ArrClose
        Dim sinArHigh() As Single = oDP.ArrHigh
        Dim sinArLow() As Single = oDP.ArrLow

        'Calculate indicator
        Dim sinPctK() As Single
        Dim sinPctD() As Single
        ' Both %K and %D are computed from record 0 with simple moving average smoothing. Only %D
        ' drives signals and the plot.
        If Not oIndicators.indStochastic(0, lStartRec + lRecRange, sinArHigh, sinArLow, sinArClose, lKPeriod, lDPeriod, lDPeriod, sinPctK, sinPctD) Then
            'False is returned only when no data is provided or parameters are invalid - 
            'we already validated all this, so we do not handle this situation here.
            Exit Sub
        End If

        'Declare variables to be plotted
        Dim sinArGridHigh() As Single = New Single(lEndRec) {}
        ' Both arrays cover 0 to lEndRec. Entries before the loop start stay 0.
        Dim sinArGridLow() As Single = New Single(lEndRec) {}

        'Create signals
        Dim lRec As Integer
        ' The value before each bar, for the crossings. Not a Number on the first bar, so that bar
        ' crosses nothing.
        Dim sinPrevious As Single = Single.NaN
        ' Starts at the first slow %D. For example, start 0 with K 14 and D 3 gives bar 17.
        For lRec = lStartRec + lKPeriod + 2 * lDPeriod - 3 To lEndRec

            'Store values to be plotted
            If sinPrevious <= singleLowLevel And sinPctD(lRec) > singleLowLevel Then
                ' Crossing above the low level goes long (a short reverses).
                oSignals.AddSignalToPlot(enuSignals.Buy, lRec, sinPctD(lRec))
            ElseIf sinPrevious > singleLowLevel And sinPctD(lRec) <= singleLowLevel Then
                ' Crossing below the low level goes short (a long reverses).
                oSignals.AddSignalToPlot(enuSignals.Sell, lRec, sinPctD(lRec))
            ElseIf sinPrevious > singleHighLevel And sinPctD(lRec) <= singleHighLevel And oSignals.LastSignal = enuSignals.Buy Then
                ' Crossing below the high level exits an open long. A short needs no exit at the
                ' high level: the crossing above the low level on the way up has already left it.
                oSignals.AddSignal(enuSignals.[Exit], lRec)
            End If
            sinPrevious = sinPctD(lRec)

            'Two fake values - these values will not be used, but required by CIndicator 
            sinArGridLow(lRec) = 0

            'Two fake values - these values will not be used, but required by CIndicator 
            sinArGridHigh(lRec) = 100

        Next lRec

        ' Plotting follows the loop, because PlotFullSignals reads the signals already added.
        If bPlot Then

            'Draw indicator
            oPlot.PlotFullIndicator(lStartRec, lEndRec, sinPctD, MyBase.ArrLineColor(0), MyBase.LineStyle(0), MyBase.LineWidth(0), sinArGridLow, sinArGridHigh)

            'Draw scale
            oPlot.PlotFullScaleAuto(sinArGridLow, sinArGridHigh)

            'Draw signals
            oPlot.PlotFullSignals(oSignals, sinPctD, sinPctD)

        End If

    End Sub

#End Region

End Class
