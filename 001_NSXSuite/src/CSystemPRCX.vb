Imports System.Drawing
Imports CallaRo

''' -------------------------------------------------------------------------------------------
''' <summary>
''' PRC-X system. 1) Price Rate of Change crosses above low horizontal line - go long (exit short).
'''                2) Price Rate of Change crosses below low horizontal line - go short (exit long).
'''                3) Price Rate of Change crosses below high horizontal line - exit long.
'''                4) Price Rate of Change crosses above high horizontal line - exit short.
''' </summary>
''' -------------------------------------------------------------------------------------------
Public Class CSystemPRCX
    Inherits CSystemBase

#Region " Public Methods "

    ''' <summary>
    ''' The parameters are parallel arrays: index 0 is the period, 1 the low level and 2 the high
    ''' level. All of them need three entries.
    ''' </summary>
    Public Sub New()

        Const FULL_DESCRIPTION As String = "X-Suite Price Rate of Change System"
        Dim sDescription As String = "X-Suite PRC-X system"
        Dim drcColors As Color() = New Color() {Drawing.Color.DarkGreen}
        Dim enuaLineStyles(0) As enuLineStyle
        Dim sarParamDescriptions As String() = {"Periods", "Low Level", "High Level"}
        Dim enuaParamTypes As enuParamType() = {enuParamType.Period, enuParamType.None, enuParamType.None}
        ' Rate of change can be negative, so the levels default to -5 and 5 within a -10..10
        ' range.
        Dim singlearDefaultParams() As Single = {4, -5, 5}
        Dim singlearMinParams() As Single = {2, -10, -10}
        Dim singlearMaxParams() As Single = {21, 10, 10}
        Dim singlearIncrementParams() As Single = {4, 2, 2}
        ' Upper bound 2 gives three entries, all False.
        Dim bararOptimizeParams(2) As Boolean
        Dim singlearMinParamValue() As Single = {2, -10, -10}
        Dim singlearMaxParamValue() As Single = {100, 10, 10}

        MyBase.InitializeSystem(enuSystemClass.Standard)

        MyBase.InitializeDescription(FULL_DESCRIPTION, "PRC-X", sDescription)

        ' A single line, read back in RunSignals as ArrLineColor(0) and LineStyle(0).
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
            AdvisorText = "a PRC-X"
        End Get
    End Property

#End Region

#Region " Public Methods "

    '*******************************************************************
    '* Returns quantity of warmup periods required.                    *
    '*******************************************************************
    Public Overrides Function WarmupPeriod( _
    ByRef afMaxParm() As Single) As Integer

        ' The Single period is rounded half to even when stored as Integer: 4.5 gives 4.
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

        ' oPlot is Nothing here, so bPlot must stay False to keep the plot calls from running.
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

        ' Whole data set. With NumRec 0 the end is -1, and the range check exits.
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
        ' Needs more records than the period. For example, period 4 needs at least 5 records.
        If (lRecRange <= 0) Or (lRecRange <= lPeriod) Then Exit Sub
        If (lRecRange <= 0) Or (lPeriod < 1) Then Exit Sub

        'Validate range
        If lEndRec < 0 Then Exit Sub
        ' Checked separately, because a negative start can still give a range that passes the size
        ' tests.
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        'Get data
        Dim sinArClose() As Single = oDP.ArrClose

        'Calculate indicator
        Dim sinIndicator() As Single
        ' The indicator is computed from record 0; the second argument equals lEndRec + 1.
        If Not oIndicators.indPriceRateOfChange(0, lStartRec + lRecRange, sinArClose, lPeriod, sinIndicator) Then
            'False is returned only when no data is provided or parameters are invalid - 
            'we already validated all this, so we do not handle this situation here.
            Exit Sub
        End If

        'Create signals
        Dim lRec As Integer
        ' The value before each bar, for the crossings. Not a Number on the first bar, so that bar
        ' crosses nothing.
        Dim sinPrevious As Single = Single.NaN
        ' Signals start at the first rate of change, lStartRec + lPeriod. For example, start 0 and
        ' period 4 give bar 4.
        For lRec = lStartRec + lPeriod To lEndRec

            'Store values to be plotted
            If sinPrevious <= singleLowLevel And sinIndicator(lRec) > singleLowLevel Then
                ' Crossing above the low level goes long (a short reverses).
                oSignals.AddSignalToPlot(enuSignals.Buy, lRec, sinIndicator(lRec))
            ElseIf sinPrevious > singleLowLevel And sinIndicator(lRec) <= singleLowLevel Then
                ' Crossing below the low level goes short (a long reverses).
                oSignals.AddSignalToPlot(enuSignals.Sell, lRec, sinIndicator(lRec))
            ElseIf sinPrevious > singleHighLevel And sinIndicator(lRec) <= singleHighLevel And oSignals.LastSignal = enuSignals.Buy Then
                ' Crossing below the high level exits an open long. A short needs no exit at the
                ' high level: the crossing above the low level on the way up has already left it.
                oSignals.AddSignal(enuSignals.[Exit], lRec)
            End If
            sinPrevious = sinIndicator(lRec)

        Next lRec

        ' No fixed grid is built here. The indicator array is passed as both bounds, so the scale
        ' follows its own values.
        If bPlot Then

            'Draw indicator
            oPlot.PlotFullIndicator(lStartRec, lEndRec, sinIndicator, MyBase.ArrLineColor(0), MyBase.LineStyle(0), MyBase.LineWidth(0), sinIndicator, sinIndicator)

            'Draw scale
            oPlot.PlotFullScaleAuto(sinIndicator, sinIndicator)

            'Draw signals
            oPlot.PlotFullSignals(oSignals, sinIndicator, sinIndicator)

        End If

    End Sub

#End Region

End Class
