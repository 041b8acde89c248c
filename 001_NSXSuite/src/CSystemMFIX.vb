Imports System.Drawing
Imports CallaRo

''' -------------------------------------------------------------------------------------------
''' <summary>
''' MFI-X system. 1) Money flow index crosses above low horizontal line - go long (exit short).
'''                2) Money flow index crosses below low horizontal line - go short (exit long).
'''                3) Money flow index crosses below high horizontal line - exit long.
'''                4) Money flow index crosses above high horizontal line - exit short.
''' </summary>
''' -------------------------------------------------------------------------------------------
Public Class CSystemMFIX
    Inherits CSystemBase

#Region " Public Methods "

    ''' <summary>
    ''' The parameter arrays run in parallel: index 0 is the period, 1 the low level and 2 the high
    ''' level. Every array must keep three entries to match InitializeParameters(3, ...).
    ''' </summary>
    Public Sub New()

        Const FULL_DESCRIPTION As String = "X-Suite Money Flow Index System"
        Dim sDescription As String = "X-Suite MFI-X system"
        Dim drcColors As Color() = New Color() {Drawing.Color.DarkGray}
        Dim enuaLineStyles(0) As enuLineStyle
        Dim sarParamDescriptions As String() = {"Periods", "Low Level", "High Level"}
        Dim enuaParamTypes As enuParamType() = {enuParamType.Period, enuParamType.None, enuParamType.None}
        Dim singlearDefaultParams() As Single = {6, 20, 80}
        Dim singlearMinParams() As Single = {2, 0, 0}
        ' Optimization stops the period at 21, while the display limits below allow entry up to
        ' 100.
        Dim singlearMaxParams() As Single = {21, 100, 100}
        Dim singlearIncrementParams() As Single = {4, 10, 10}
        ' Declared with upper bound 2, so it holds three entries, all False.
        Dim bararOptimizeParams(2) As Boolean
        Dim singlearMinParamValue() As Single = {2, 0, 0}
        Dim singlearMaxParamValue() As Single = {100, 100, 100}

        MyBase.InitializeSystem(enuSystemClass.Standard)

        MyBase.InitializeDescription(FULL_DESCRIPTION, "MFI-X", sDescription)

        ' One plotted line, so drcColors and enuaLineStyles each hold one entry. RunSignals reads
        ' them back as ArrLineColor(0) and LineStyle(0).
        MyBase.InitializeDisplaySettings(1, Nothing, drcColors, enuaLineStyles, Nothing)

        MyBase.InitializeParameters(3, sarParamDescriptions, enuaParamTypes, singlearDefaultParams)

        MyBase.InitializeParameterDisplaySettings(singlearMinParamValue, singlearMaxParamValue, Nothing, Nothing, Nothing, Nothing)

        MyBase.InitializeOptimization(singlearMinParams, singlearMaxParams, singlearIncrementParams, bararOptimizeParams)

    End Sub

#End Region

#Region " CSystemBase Members "

#Region " Public Properties "

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "an MFI-X"
        End Get
    End Property

#End Region

#Region " Public Methods "

    '*******************************************************************
    '* Returns quantity of warmup periods required.                    *
    '*******************************************************************
    Public Overrides Function WarmupPeriod( _
    ByRef afMaxParm() As Single) As Integer

        ' Assigning a Single to an Integer rounds half to even: 6.5 gives 6, 7.5 gives 8.
        WarmupPeriod = afMaxParm(0)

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

        ' oPlot is Nothing here, so bPlot must stay False, or the plot calls would raise a null
        ' reference error.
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

        ' Covers every record. With NumRec 0 the end is -1, and RunSignals exits on the range
        ' check.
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
        Dim lPeriod As Integer = mafParamValue(0)
        ' The levels stay Single and are compared directly with the indicator, so fractional
        ' levels work.
        Dim singleLowLevel As Single = mafParamValue(1)
        Dim singleHighLevel As Single = mafParamValue(2)

        'Get range and make sure it is valid
        Dim lRecRange As Integer = lEndRec - lStartRec + 1
        ' Exit when there are no more records than the period. For example, period 6 needs at
        ' least 7 records.
        If (lRecRange <= 0) Or (lRecRange <= lPeriod) Then Exit Sub
        If (lRecRange <= 0) Or (lPeriod < 1) Then Exit Sub

        'Validate range
        If lEndRec < 0 Then Exit Sub
        ' Negative bounds get their own check, because a range with a negative start can still
        ' pass the size tests above.
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        'Get data
        Dim sinArClose() As Single = oDP.ArrClose
        Dim sinArHigh() As Single = oDP.ArrHigh
        Dim sinArLow() As Single = oDP.ArrLow
        Dim sinArVolume() As Single = oDP.ArrVolume

        'Calculate indicator
        Dim sinMoneyFlowIndex() As Single
        ' The indicator is computed from record 0, not lStartRec; the second argument equals
        ' lEndRec + 1.
        If Not oIndicators.indMoneyFlowIndex(0, lStartRec + lRecRange, sinArHigh, sinArLow, sinArClose, sinArVolume, lPeriod, sinMoneyFlowIndex) Then
            'False is returned only when no data is provided or parameters are invalid - 
            'we already validated all this, so we do not handle this situation here.
            Exit Sub
        End If

        'Declare variables to be plotted
        Dim sinArGridHigh() As Single = New Single(lEndRec) {}
        ' Both arrays cover indices 0 to lEndRec. Only bars in the loop are set; earlier entries
        ' stay 0.
        Dim sinArGridLow() As Single = New Single(lEndRec) {}

        'Create signals
        Dim lRec As Integer
        ' The value before each bar, for the crossings. Not a Number on the first bar, so that bar
        ' crosses nothing.
        Dim sinPrevious As Single = Single.NaN
        ' The first bar checked is the first money flow index, lStartRec + lPeriod. For example,
        ' start 0 and period 6 give bar 6.
        For lRec = lStartRec + lPeriod To lEndRec

            'Store values to be plotted
            If sinPrevious <= singleLowLevel And sinMoneyFlowIndex(lRec) > singleLowLevel Then
                ' Crossing above the low level goes long (a short reverses).
                oSignals.AddSignalToPlot(enuSignals.Buy, lRec, sinMoneyFlowIndex(lRec))
            ElseIf sinPrevious > singleLowLevel And sinMoneyFlowIndex(lRec) <= singleLowLevel Then
                ' Crossing below the low level goes short (a long reverses).
                oSignals.AddSignalToPlot(enuSignals.Sell, lRec, sinMoneyFlowIndex(lRec))
            ElseIf sinPrevious > singleHighLevel And sinMoneyFlowIndex(lRec) <= singleHighLevel And oSignals.LastSignal = enuSignals.Buy Then
                ' Crossing below the high level exits an open long. A short needs no exit at the
                ' high level: the crossing above the low level on the way up has already left it.
                oSignals.AddSignal(enuSignals.[Exit], lRec)
            End If
            sinPrevious = sinMoneyFlowIndex(lRec)

            'Two fake values - these values will not be used, but required by CIndicator 
            sinArGridLow(lRec) = 0

            'Two fake values - these values will not be used, but required by CIndicator 
            sinArGridHigh(lRec) = 100

        Next lRec

        ' Drawing comes after the loop, because PlotFullSignals reads the signals added to
        ' oSignals.
        If bPlot Then

            'Draw indicator
            oPlot.PlotFullIndicator(lStartRec, lEndRec, sinMoneyFlowIndex, MyBase.ArrLineColor(0), MyBase.LineStyle(0), MyBase.LineWidth(0), sinArGridLow, sinArGridHigh)

            'Draw scale
            oPlot.PlotFullScaleAuto(sinArGridLow, sinArGridHigh)

            'Draw signals
            oPlot.PlotFullSignals(oSignals, sinMoneyFlowIndex, sinMoneyFlowIndex)

        End If

    End Sub

#End Region

End Class
