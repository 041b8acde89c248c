Imports System.Drawing
Imports CallaRo

''' -------------------------------------------------------------------------------------------
''' <summary>
''' AROSC-X system. 1) Aroon Oscillator crosses above low horizontal line - go long (exit short).
'''                 2) Aroon Oscillator crosses below low horizontal line - go short (exit long).
'''                 3) Aroon Oscillator crosses below high horizontal line - exit long.
'''                 4) Aroon Oscillator crosses above high horizontal line - exit short.
''' </summary>
''' -------------------------------------------------------------------------------------------
Public Class CSystemAROSCX
    Inherits CSystemBase

#Region " Public Methods "

    ''' <summary>
    ''' The parameters are parallel arrays: index 0 is the period, 1 the low level and 2 the high
    ''' level. Each must keep three entries.
    ''' </summary>
    Public Sub New()

        Const FULL_DESCRIPTION As String = "X-Suite Aroon Oscillator System"
        Dim sDescription As String = "X-Suite AROSC-X system"
        Dim drcColors As Color() = New Color() {Drawing.Color.DarkBlue}
        Dim enuaLineStyles(0) As enuLineStyle
        Dim sarParamDescriptions As String() = {"Periods", "Low Level", "High Level"}
        Dim enuaParamTypes As enuParamType() = {enuParamType.Period, enuParamType.None, enuParamType.None}
        ' The default levels -99 and 99 sit just inside the oscillator's -100..100 span, so only
        ' near-extreme values give signals.
        Dim singlearDefaultParams() As Single = {6, -99, 99}
        Dim singlearMinParams() As Single = {2, -100, -100}
        Dim singlearMaxParams() As Single = {21, 100, 100}
        Dim singlearIncrementParams() As Single = {4, 10, 10}
        ' Upper bound 2 makes three entries, all False.
        Dim bararOptimizeParams(2) As Boolean
        Dim singlearMinParamValue() As Single = {2, -100, -100}
        Dim singlearMaxParamValue() As Single = {100, 100, 100}

        MyBase.InitializeSystem(enuSystemClass.Standard)

        MyBase.InitializeDescription(FULL_DESCRIPTION, "AROSC-X", sDescription)

        ' One line, read back as ArrLineColor(0) and LineStyle(0) when plotting.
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
            AdvisorText = "an AROSC-X"
        End Get
    End Property

#End Region

#Region " Public Methods "

    '*******************************************************************
    '* Returns quantity of warmup periods required.                    *
    '*******************************************************************
    Public Overrides Function WarmupPeriod( _
    ByRef afMaxParm() As Single) As Integer

        ' Rounded half to even when stored as Integer: 6.5 gives 6.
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

        ' oPlot is Nothing here, so bPlot must stay False, or the plot calls would fail on a null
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

        ' All records. With NumRec 0 the end becomes -1, and RunSignals exits.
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
        Dim singleLowLevel As Single = mafParamValue(1)
        Dim singleHighLevel As Single = mafParamValue(2)

        'Get range and make sure it is valid
        Dim lRecRange As Integer = lEndRec - lStartRec + 1
        ' Requires more records than the period. For example, period 6 needs 7 or more.
        If (lRecRange <= 0) Or (lRecRange <= lPeriod) Then Exit Sub
        If (lRecRange <= 0) Or (lPeriod < 1) Then Exit Sub

        'Validate range
        If lEndRec < 0 Then Exit Sub
        ' A negative start can still pass the size tests, so the bounds are checked on their own.
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        'Get data
        Dim sinArClose() As Single = oDP.ArrClose

        'Calculate indicator
        Dim sinAroonUp() As Single
        Dim sinAroonDown() As Single
        Dim sinAroonOscillator() As Single
        ' Only close prices are passed. Up and down are filled too, but only the oscillator drives
        ' signals and the plot.
        If Not oIndicators.indAroonOscillator(0, lStartRec + lRecRange, sinArClose, lPeriod, sinAroonUp, sinAroonDown, sinAroonOscillator) Then
            'False is returned only when no data is provided or parameters are invalid - 
            'we already validated all this, so we do not handle this situation here.
            Exit Sub
        End If

        'Declare variables to be plotted
        Dim sinArGridHigh() As Single = New Single(lEndRec) {}
        ' The grid spans -100 to 100 here, unlike the 0..100 grid of the other systems. Entries
        ' before the loop start stay 0.
        Dim sinArGridLow() As Single = New Single(lEndRec) {}

        'Create signals
        Dim lRec As Integer
        ' The value before each bar, for the crossings. Not a Number on the first bar, so that bar
        ' crosses nothing.
        Dim sinPrevious As Single = Single.NaN
        ' The first bar is the first oscillator value, lStartRec + lPeriod. For example, start 0 and
        ' period 6 give bar 6.
        For lRec = lStartRec + lPeriod To lEndRec

            'Store values to be plotted
            If sinPrevious <= singleLowLevel And sinAroonOscillator(lRec) > singleLowLevel Then
                ' Crossing above the low level goes long (a short reverses). The Buy marker is
                ' drawn 10 above the value. For example, -90 puts it at -80.
                oSignals.AddSignalToPlot(enuSignals.Buy, lRec, sinAroonOscillator(lRec) + 10)
            ElseIf sinPrevious > singleLowLevel And sinAroonOscillator(lRec) <= singleLowLevel Then
                ' Crossing below the low level goes short (a long reverses). The Sell marker is
                ' drawn 10 below the value. For example, -100 puts it at -110.
                oSignals.AddSignalToPlot(enuSignals.Sell, lRec, sinAroonOscillator(lRec) - 10)
            ElseIf sinPrevious > singleHighLevel And sinAroonOscillator(lRec) <= singleHighLevel And oSignals.LastSignal = enuSignals.Buy Then
                ' Crossing below the high level exits an open long. A short needs no exit at the
                ' high level: the crossing above the low level on the way up has already left it.
                oSignals.AddSignal(enuSignals.[Exit], lRec)
            End If
            sinPrevious = sinAroonOscillator(lRec)

            'Two fake values - these values will not be used, but required by CIndicator 
            sinArGridLow(lRec) = -100

            'Two fake values - these values will not be used, but required by CIndicator 
            sinArGridHigh(lRec) = 100

        Next lRec

        ' Drawing runs after the loop, because PlotFullSignals reads the signals already added.
        If bPlot Then

            'Draw indicator
            oPlot.PlotFullIndicator(lStartRec, lEndRec, sinAroonOscillator, MyBase.ArrLineColor(0), MyBase.LineStyle(0), MyBase.LineWidth(0), sinArGridLow, sinArGridHigh)

            'Draw scale
            oPlot.PlotFullScaleAuto(sinArGridLow, sinArGridHigh)

            'Draw signals
            oPlot.PlotFullSignals(oSignals, sinAroonOscillator, sinAroonOscillator)

        End If

    End Sub

#End Region

End Class
