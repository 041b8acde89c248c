Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports CallaRo

''' <summary>
''' Generates a buy signal when the short-period RSI falls to the oversold level or below,
''' and a sell signal when it rises to the overbought level or above.
''' </summary>
''' <remarks></remarks>
Public Class CSystemRSIX
    Inherits CSystemBase

    ''' <summary>
    ''' Index 0 is the RSI period (3 bars), index 1 the buy level (5) and index 2 the sell level
    ''' (95). All three are fixed.
    ''' </summary>
    Private mafParamHardCoded() As Single = {3.0!, 5.0!, 95.0!}    'RSI period, oversold / overbought levels for a calculated long / short signal

    Public Sub New()
        Dim sDescription As String
        Dim abylines() As Color
        Dim aeLineStyle() As enuLineStyle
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
        sDescription = "System generates ATM Group Rotation-1 signals"

        'Line color settings
        ReDim abylines(0)
        abylines(0) = Color.DarkOrchid

        'Line style settings
        ReDim aeLineStyle(0)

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
        Call Me.InitializeSystem(enuSystemClass.Wave)

        Call Me.InitializeDescription("ATM Group Rotation-1", "GR-1", sDescription)

        ' One plotted line, so abylines and aeLineStyle each hold exactly one entry.
        Call Me.InitializeDisplaySettings(1, Nothing, abylines, aeLineStyle, Nothing)

        ' asParams is empty, so no user parameters or optimization ranges are registered. Only
        ' mafParamHardCoded sets the behavior.
        Call Me.InitializeParameters(asParams.Length, asParams, aeParamType, afParamDefault)

        Call Me.InitializeParameterDisplaySettings(afParamDisplayStart, afParamDisplayEnd, Nothing, Nothing, Nothing, Nothing)

        Call Me.InitializeOptimization(afParamStart, afParamEnd, afParamStep, abDoOptimize)

        '</initialize system>
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a GR-1"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Warmup equals the RSI period, 3 bars.
        Return CInt(mafParamHardCoded(0))

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afRSIq() As Single
        Dim lStart As Integer
        Dim lMaxRec As Integer
        Dim i As Integer
        Dim iPrimeInputs As Integer = CType(mafParamHardCoded(0), Integer)
        Dim fCoarseFilter As Single = mafParamHardCoded(1)
        Dim fFineFilter As Single = mafParamHardCoded(2)

        '******************************************************************************
        'Validate inputs

        lMaxRec = lEndRec - lStartRec + 1

        ' The range must hold more records than the RSI period. With period 3, a range of 3
        ' records returns silently.
        If (lMaxRec <= 0) Or (lMaxRec <= iPrimeInputs) Then

            'Not enough data.  Exit function without executing (and without throwing an error message
            'because we don't want to display a message for every security that doesn't have enough 
            'history.
            Return

        ElseIf (lMaxRec <= 0) Or (iPrimeInputs < 1) Then

            'Not enough data or invalid parameter.
            Return

        ElseIf (lEndRec < 0) Then

            Return

        ElseIf (lStartRec < 0) Then

            Return

        ElseIf (lStartRec > lEndRec) Then

            'No records to process
            Return

        End If

        '******************************************************************************
        'Run Indicators
        If Not (oIndicators.indRelStrengthIndex(0, lStartRec + lMaxRec, oDP.ArrClose, iPrimeInputs, afRSIq)) Then Return

        '******************************************************************************
        'Create signals

        lStart = lStartRec + iPrimeInputs
        ' Sized lEndRec + 1 so indexes match record numbers. Entries before lStart stay 0 in both
        ' bounds.
        Dim afZl() As Single = New Single(lEndRec) {}
        Dim afZu() As Single = New Single(lEndRec) {}

        ' The first bar tested is the first RSI value, lStartRec + period, e.g. 0 + 3 = 3.
        For i = lStart To lEndRec

            ' Both tests are inclusive, and ElseIf gives each bar at most one signal.
            If (afRSIq(i) <= fCoarseFilter) Then
                ' The buy marker sits 10 above the reading, e.g. an RSI of 4 plots at 14.
                Call oSignals.AddSignalToPlot(enuSignals.Buy, i, afRSIq(i) + 10.0!, enuPCDChartZone.NotSpecified)
            ElseIf (afRSIq(i) >= fFineFilter) Then
                ' The sell marker sits 10 below the reading, e.g. an RSI of 97 plots at 87.
                Call oSignals.AddSignalToPlot(enuSignals.Sell, i, afRSIq(i) - 10.0!, enuPCDChartZone.NotSpecified)
            End If

            'Set the range of the Y-Axis chart range to appropriate upper and 
            'lower limits of the oscillator.
            afZl(i) = 0.0!
            afZu(i) = 100.0!

        Next

        ' Only CreatePlot passes True. CreateSignals adds signals without drawing anything.
        If (bPlot = True) Then
            Call oPlot.PlotFullIndicator(lStartRec, lEndRec, afRSIq, Me.ArrLineColor(0), Me.LineStyle(0), Me.LineWidth(0), afZl, afZu)
            Call oPlot.PlotFullScaleAuto(afZl, afZu)
            ' CType throws InvalidCastException unless oSignals is a CSignalsExBase, so the plot
            ' path needs that type.
            Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afRSIq, afRSIq)

        End If

    End Sub

End Class
