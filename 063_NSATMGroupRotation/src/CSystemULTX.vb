' Turns an ultimate oscillator built from high, low and close with fixed periods 2, 4 and 6 into
' buy signals at or below 16 and sell signals at or above 90, placed on the oscillator pane rather
' than the price chart. The constructor registers one plotted line and no user parameters, so
' every setting comes from the hard-coded array. CreateSignals runs RunSignals over the caller's
' range without drawing, and CreatePlot runs it over all records with drawing. RunSignals
' validates the range, computes the oscillator once, scans bars for threshold hits and draws only
' when plotting.
Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports CallaRo

Public Class CSystemULTX
    Inherits CSystemBase

    ''' <summary>
    ''' Indexes 0 to 2 are the oscillator periods and feed both WarmupPeriod and the first tested
    ''' bar in RunSignals; index 3 is the buy level and index 4 the sell level.
    ''' </summary>
    Private mafParamHardCoded() As Single = {2.0!, 4.0!, 6.0!, 16.0!, 90.0!}    'Oscillator periods, oversold / overbought levels for a calculated long / short signal

    ''' <summary>
    ''' Every parameter array is sized to zero elements, so nothing can be edited or optimized; the
    ''' color and style arrays hold one entry each to match the line count of 1 passed to
    ''' InitializeDisplaySettings.
    ''' </summary>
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
        sDescription = "System generates ATM Group Rotation-3 signals"

        'Line color settings
        ReDim abylines(0)
        abylines(0) = Color.DarkViolet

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

        Call Me.InitializeDescription("ATM Group Rotation-3", "GR-3", sDescription)

        Call Me.InitializeDisplaySettings(1, Nothing, abylines, aeLineStyle, Nothing)

        Call Me.InitializeParameters(asParams.Length, asParams, aeParamType, afParamDefault)

        Call Me.InitializeParameterDisplaySettings(afParamDisplayStart, afParamDisplayEnd, Nothing, Nothing, Nothing, Nothing)

        Call Me.InitializeOptimization(afParamStart, afParamEnd, afParamStep, abDoOptimize)

        '</initialize system>
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "an ULT-X"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Warmup equals the longest period, 6 with the current array; the passed maximum-parameter
        ' array is not read.
        Return Math.Max(CInt(mafParamHardCoded(0)), System.Math.Max(CInt(mafParamHardCoded(1)), CInt(mafParamHardCoded(2))))

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Plotting always covers the whole series, records 0 to NumRec - 1.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afUO() As Single
        Dim lStart As Integer
        Dim lMaxRec As Integer
        Dim i As Integer
        Dim iPrimeInputs1 As Integer = CType(mafParamHardCoded(0), Integer)
        Dim iPrimeInputs2 As Integer = CType(mafParamHardCoded(1), Integer)
        Dim iPrimeInputs3 As Integer = CType(mafParamHardCoded(2), Integer)
        Dim fCoarseFilter As Single = mafParamHardCoded(3)
        Dim fFineFilter As Single = mafParamHardCoded(4)

        '******************************************************************************
        'Validate inputs

        lMaxRec = lEndRec - lStartRec + 1

        ' The range must hold more records than the longest period: 0 to 5 gives lMaxRec 6, which
        ' equals period 6 and exits, so at least 7 records are needed.
        If (lMaxRec <= 0) Or (lMaxRec <= iPrimeInputs1) Or (lMaxRec <= iPrimeInputs2) Or (lMaxRec <= iPrimeInputs3) Then

            'Not enough data.  Exit function without executing (and without throwing an error message
            'because we don't want to display a message for every security that doesn't have enough 
            'history.
            Return

        ElseIf (lMaxRec <= 0) Or (iPrimeInputs1 < 1) Or (iPrimeInputs2 < 1) Or (iPrimeInputs3 < 1) Then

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
        If Not (oIndicators.indUltimateOscillator(0, lStartRec + lMaxRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, iPrimeInputs1, iPrimeInputs2, iPrimeInputs3, afUO)) Then Return

        '******************************************************************************
        'Create signals

        lStart = lStartRec + System.Math.Max(iPrimeInputs1, System.Math.Max(iPrimeInputs2, iPrimeInputs3)) - 1
        ' Both bound arrays span records 0 to lEndRec; entries before lStart are never written and
        ' keep the default 0.
        Dim afZl() As Single = New Single(lEndRec) {}
        Dim afZu() As Single = New Single(lEndRec) {}

        ' The first bar tested is lStartRec plus the longest period minus 1, e.g. 0 + 6 - 1 = 5.
        For i = lStart To lEndRec

            ' A bar at or below 16 buys and is never also tested for a sell; each signal is placed
            ' at the oscillator value itself.
            If (afUO(i) <= fCoarseFilter) Then
                Call oSignals.AddSignalToPlot(enuSignals.Buy, i, afUO(i), enuPCDChartZone.NotSpecified)
            ElseIf (afUO(i) >= fFineFilter) Then
                Call oSignals.AddSignalToPlot(enuSignals.Sell, i, afUO(i), enuPCDChartZone.NotSpecified)
            End If

            'Set the range of the Y-Axis chart range to appropriate upper and 
            'lower limits of the oscillator.
            afZl(i) = 0.0!
            afZu(i) = 100.0!

        Next

        ' Drawing happens only on the CreatePlot path; the CType cast below requires oSignals to
        ' be a CSignalsExBase at run time, otherwise it throws InvalidCastException.
        If (bPlot = True) Then
            ' Color, style and width index 0 refer to the single line registered in the
            ' constructor.
            Call oPlot.PlotFullIndicator(lStartRec, lEndRec, afUO, Me.ArrLineColor(0), Me.LineStyle(0), Me.LineWidth(0), afZl, afZu)
            Call oPlot.PlotFullScaleAuto(afZl, afZu)
            Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afUO, afUO)

        End If

    End Sub

End Class
