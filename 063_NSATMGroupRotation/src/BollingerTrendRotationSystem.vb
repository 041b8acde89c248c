Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports CallaRo

''' <summary>
'''     ATM System page
''' </summary>
''' <remarks></remarks>
Public Class BollingerTrendRotationSystem
    Inherits CSystemBase

    ''' <summary>
    ''' Index 0 is the band width factor passed along with the fixed 20-bar period.
    ''' </summary>
    Private mafParamHardCoded() As Single = {2.0!}

    Public Sub New()
        Dim sDescription As String
        Dim says() As String
        Dim aeTypes() As Color
        Dim aeLineStyle() As enuLineStyle
        Dim aeSignalArrowType() As Short
        Dim asParams() As String
        Dim aeParamType() As enuParamType
        Dim afParamDefault() As Single
        Dim afParamStart() As Single
        Dim afParamEnd() As Single
        Dim afParamStep() As Single
        Dim abDoOptimize() As Boolean
        Dim afParamDisplayStart() As Single
        Dim afParamDisplayEnd() As Single

        '<system settings> **************************************************************

        'Description
        sDescription = "System generates ATM Group Rotation-2 signals"

        'Signal display settings
        ReDim says(-1)

        'Line color settings 
        ReDim aeTypes(-1)

        'Line style settings
        ReDim aeLineStyle(-1)

        'Signal arrow types
        ReDim aeSignalArrowType(-1)

        '<parameters> *******************************************************************

        'Number of parameters
        ReDim asParams(-1)
        ReDim aeParamType(-1)

        'Parameter default values
        ReDim afParamDefault(-1)

        'Parameter optimization properties
        ReDim afParamStart(-1)
        ReDim afParamEnd(-1)
        ReDim afParamStep(-1)
        ReDim abDoOptimize(-1)

        'Parameter display settings
        ReDim afParamDisplayStart(-1)
        ReDim afParamDisplayEnd(-1)

        '</parameters>

        '</system settings>

        '<initialize system> ************************************************************
        Call Me.InitializeSystem(enuSystemClass.Indicator)

        Call Me.InitializeDescription("ATM Group Rotation-2", "GR-2", sDescription)

        ' All display arrays are empty, so this system registers no plotted line. Its signals go
        ' on the price chart.
        Call Me.InitializeDisplaySettings(says.Length, says, aeTypes, aeLineStyle, aeSignalArrowType)

        Call Me.InitializeParameters(asParams.Length, asParams, aeParamType, afParamDefault)

        Call Me.InitializeParameterDisplaySettings(afParamDisplayStart, afParamDisplayEnd, Nothing, Nothing, Nothing, Nothing)

        Call Me.InitializeOptimization(afParamStart, afParamEnd, afParamStep, abDoOptimize)

        '</initialize system>
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Matches the 60-bar trend-intensity window, the longest lookback used.
        Return 60

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' CreatePlot yields the same signals over all records. No indicator line is drawn.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        'Buy when %b stays below the oversold level for three consecutive days while trend intensity is above 80;
        'sell when %b stays above the overbought level for three consecutive days while trend intensity is below 20.
        Dim i As Integer
        Dim afClose() As Single = oDP.ArrClose()
        Dim afMA() As Single
        Dim afLowerBB() As Single
        Dim afUpperBB() As Single
        Dim afBandWidth() As Single
        If Not oIndicators.indBollingerBands(lStartRec, lEndRec - lStartRec + 1, afClose, 20, mafParamHardCoded(0), afMA, afUpperBB, afBandWidth, afLowerBB) Then Return
        Dim afTII() As Single
        If Not oIndicators.indTrendIntensityIndex(lStartRec, lEndRec - lStartRec + 1, afClose, 60, 30, afTII) Then Return
        'Set thresholds for calculated long and short signals
        Dim fPctB1 As Single
        Dim fPctB2 As Single
        Dim fPctB3 As Single
        Dim fOS As Single = 0.2!     'Oversold level for %b
        Dim fOB As Single = 0.8!     'Overbought level for %b
        ' Starts at the first trend intensity value (lStartRec + 60 + 30; before it the index reads 0).
        For i = System.Math.Max(2, lStartRec + 60 + 30) To lEndRec
            ' afMA holds indBollingerBands' first output, the upper band, so this %b is 0 at the
            ' lower band and 1 at the upper, e.g. close 98, lower 96 and upper 104 give 0.25.
            fPctB1 = (afClose(i) - afLowerBB(i)) / (afMA(i) - afLowerBB(i))
            fPctB2 = (afClose(i - 1) - afLowerBB(i - 1)) / (afMA(i - 1) - afLowerBB(i - 1))
            fPctB3 = (afClose(i - 2) - afLowerBB(i - 2)) / (afMA(i - 2) - afLowerBB(i - 2))
            ' The tests are strict, so a %b of exactly 0.2 or a TII of exactly 80 does not count.
            ' Single division never throws: a zero-width band gives Infinity or NaN, and NaN fails
            ' every test.
            If fPctB1 < fOS AndAlso fPctB2 < fOS AndAlso fPctB3 < fOS AndAlso afTII(i) > 80 Then
                ' Markers are placed at the close in the price zone, unlike the two oscillator
                ' systems.
                Call oSignals.AddSignalToPlot(enuSignals.Buy, i, afClose(i), enuPCDChartZone.Price)
            ElseIf fPctB1 > fOB AndAlso fPctB2 > fOB AndAlso fPctB3 > fOB AndAlso afTII(i) < 20 Then
                Call oSignals.AddSignalToPlot(enuSignals.Sell, i, afClose(i), enuPCDChartZone.Price)
            End If
        Next
    End Sub
End Class
