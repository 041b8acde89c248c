' Builds an adaptive CCI crossover system shown in an oscillator pane, with fixed levels at -100
' and +100. CreateSignals and CreatePlot both call RunSignals, which gets the adaptive CCI series
' from the library and passes it to GenerateSignalsCCI. On the plot path, RunSignals then draws
' the level lines, the series and the markers. GenerateSignalsCCI is a small state machine: a dip
' through -100 arms a buy, taken when the series climbs back over -100. A rise through +100 arms a
' sell, taken when the series falls back under +100.
Option Explicit On
Imports System.Drawing
Imports CallaRo

Public Class CSystemAdaptCCIC
    Inherits CSystemBase

    ''' <summary>
    ''' Only two period slots exist here, 0 Min Periods and 1 Max Periods; the crossover levels are
    ''' fixed in RunSignals.
    ''' </summary>
    Public Sub New()

        Dim sDescription As String
        Dim aclrLineColors() As Color
        Dim aenuLineStyle(2) As enuLineStyle
        Dim asParamNames() As String
        Dim aenuParams() As enuParamType
        Dim afMaxValue() As Single
        Dim afMinValue() As Single
        Dim afDefaultValue() As Single
        Dim afStepValue() As Single
        Dim abOptimized() As Boolean

        sDescription = "Crossings from above +100 to the downside " +
                        "constitute a short and crossings " +
                        "from below -100 to the upside constitute a long.  " +
                        "The period used for Adaptive CCI and crossover levels " +
                        "can be optimized."
        ReDim aclrLineColors(2)
        aclrLineColors(0) = Color.DarkGray
        aclrLineColors(1) = Color.DarkGray
        aclrLineColors(2) = Color.DarkGray

        asParamNames = New String() {"Min Periods",
                                     "Max Periods"}
        ReDim aenuParams(1)
        aenuParams(0) = enuParamType.Periods
        aenuParams(1) = enuParamType.Periods

        ReDim afDefaultValue(1)
        afDefaultValue(0) = 6
        afDefaultValue(1) = 50

        ReDim afMinValue(1)
        afMinValue(0) = 2
        afMinValue(1) = 6

        ReDim afMaxValue(1)
        afMaxValue(0) = 22
        afMaxValue(1) = 100

        ReDim afStepValue(1)
        afStepValue(0) = 4
        afStepValue(1) = 8

        ReDim abOptimized(1)
        abOptimized(0) = False
        abOptimized(1) = False

        ' initialize common properties
        InitializeSystem(enuSystemClass.Oscillator)
        InitializeDescription("Adaptive Commodity Channel Index Crossover", "ACCI-C", sDescription)

        'initialize display settings
        InitializeDisplaySettings(1,
                                  Nothing,
                                  aclrLineColors,
                                  aenuLineStyle,
                                  Nothing)
        ' initialize parameters
        InitializeParameters(asParamNames.Length, asParamNames, aenuParams, afDefaultValue)

        'initialize parameter display settings
        InitializeParameterDisplaySettings(New Single() {1, 2},
                                           New Single() {100, 100},
                                           Nothing,
                                           Nothing,
                                           Nothing,
                                           Nothing)

        InitializeOptimization(afMinValue, afMaxValue, afStepValue, abOptimized)

    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "an Adaptive CCI Crossover"
        End Get
    End Property

    ''' <summary>
    ''' With Max Periods 50, this asks for 50 * 2 + 1 = 101 warm-up bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' return maxperiods warmup
        WarmupPeriod = CInt(afMaxParm(1)) * 2 + 1
    End Function

    ''' <summary>
    ''' Rejects Min Periods below 1, Max Periods below 2, or Min not strictly below Max, and writes
    ''' the reason to sErrorDescription. CInt rounds first, so Min 6 with Max 6.4 compares 6 with 6
    ''' and fails the last check.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If CInt(mafParamValue(0)) < 1 Then
            sErrorDescription = "Min Periods" + " cannot be less than one (1)."
            Return False
        End If

        If CInt(mafParamValue(1)) < 2 Then
            sErrorDescription = "Max Periods" + " cannot be less than two (2)."
            Return False
        End If

        If Not CInt(mafParamValue(0)) < CInt(mafParamValue(1)) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Computes signals for the range without drawing; oPlot stays Nothing because bPlot is False.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer,
                                       ByVal lEndRec As Integer,
                                       ByVal oDP As CNSDPBase,
                                       ByVal oSignals As CSignalsBase,
                                       ByVal oIndicators As CIndicatorLibBase)
        ' generate signals
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    ''' <summary>
    ''' Recomputes over all records and draws, so the plot matches the signals.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase,
                                    ByVal oSignals As CSignalsBase,
                                    ByVal oIndicators As CIndicatorLibBase,
                                    ByVal oPlot As CSystemPlotBase)
        ' plot
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    ''' <summary>
    ''' Checks only for a non-empty range and a non-negative start; bars still in warm-up are
    ''' recognised later by their Single.MinValue marker.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer,
                           ByVal lEndRec As Integer,
                           ByVal oDP As CNSDPBase,
                           ByVal oSignals As CSignalsBase,
                           ByVal oIndicators As CIndicatorLibBase,
                           ByVal oPlot As CSystemPlotBase,
                           ByVal bPlot As Boolean)

        ' indicator calculations and signal generation

        Dim afAdaptCCI As Single()
        Dim lPeriods As Integer
        Dim lMaxPeriods As Integer

        Dim lBars As Integer
        Dim lNewPeaksStartRec As Integer

        Dim fLevel1 As Single
        Dim flevel2 As Single

        Dim afValues(3) As Single
        Dim asDescriptions(3) As String

        ' save parameters as local variables for code clarity
        lPeriods = CInt(mafParamValue(0))
        lMaxPeriods = CInt(mafParamValue(1))

        ' calculate bars to process
        lBars = lEndRec - lStartRec + 1

        ' validate enough bars to perform calculations
        If lBars <= 0 Or lStartRec < 0 Then Exit Sub

        ' set levels for overbought oversould
        fLevel1 = -100
        ' fLevel1 is the lower level and flevel2 the upper one; the same two values drive the
        ' signal rules and the plotted reference lines.
        flevel2 = 100

        Dim oADXL As New CAdaptiveIndicatorLib
        With oADXL

            ' afAdaptCCI starts as Nothing and must be filled here from high, low and close; a
            ' False result ends the run with no signals.
            If Not .indAdaptCCI(lStartRec,
                                lBars,
                                lPeriods,
                                lMaxPeriods,
                                oDP.ArrHigh,
                                oDP.ArrLow,
                                oDP.ArrClose,
                                afAdaptCCI) Then Exit Sub

        End With
        oADXL = Nothing

        ' add code to generate signals
        ' this is function to generate signals
        lNewPeaksStartRec = GenerateSignalsCCI(fLevel1,
                                               flevel2,
                                               afAdaptCCI,
                                               oSignals,
                                               lStartRec,
                                               lEndRec)

        ' lNewPeaksStartRec is the absolute index of the first unmarked CCI value. CreatePlot
        ' passes lStartRec 0, so on that path the line starts exactly there.
        If bPlot Then
            ' draw overbought/oversold levels

            afValues(0) = fLevel1
            ' Math.Round on the Single levels gives the labels "-100" and "100".
            asDescriptions(0) = Math.Round(CDbl(fLevel1)).ToString

            afValues(1) = flevel2
            asDescriptions(1) = Math.Round(CDbl(flevel2)).ToString

            afValues(2) = 0
            asDescriptions(2) = CStr(0)

            ' Draws three reference lines at -100, 100 and 0, with the CCI series itself passed as
            ' both the lower and the upper scale source.
            oPlot.PlotFullScaleCustom(3, afValues, asDescriptions, afAdaptCCI, afAdaptCCI, True, oPlot.Palette(enuPCDPalette.Grid))

            ' draw indicator line
            oPlot.PlotFullIndicator(lStartRec + lNewPeaksStartRec,
                                    lEndRec,
                                    afAdaptCCI,
                                    manLineColor(0),
                                    manLineStyle(0),
                                    manLineWidth(0),
                                    afAdaptCCI,
                                    afAdaptCCI)

            ' plot signals
            oPlot.PlotFullSignals(oSignals, afAdaptCCI, afAdaptCCI)

        End If

    End Sub

    ''' <summary>
    ''' Walks afData once from its first real value, comparing each bar with the previous one
    ''' against the two levels. bFoundTop arms a buy and bFoundBottom arms a sell. lMode records the
    ''' last signal (1 buy, 2 sell, 0 re-armed since), and bFirstTime lets the first level crossing
    ''' arm either side. Returns the first real index, or 0 when every value is the marker.
    ''' </summary>
    Private Shared Function GenerateSignalsCCI(ByVal fLevel1 As Single,
                                             ByVal flevel2 As Single,
                                             ByRef afData() As Single,
                                             ByVal oSignals As CSignalsBase,
                                             ByVal lStartRec As Integer,
                                             ByVal lEndRec As Integer) As Integer

        Dim i As Integer
        Dim sngPriorVal As Single
        Dim bFoundTop As Boolean
        Dim bFoundBottom As Boolean
        Dim bCCIGreaterThanzero As Boolean
        Dim bCCILessThanzero As Boolean
        Dim bFirstTime As Boolean
        Dim bMarkSignal As Boolean
        Dim bRestartMarkSignal As Boolean
        Dim lMode As Integer
        Dim lNewPeaksStartRec As Integer

        bFirstTime = True
        bFoundTop = False
        bFoundBottom = False
        bCCIGreaterThanzero = False
        bCCILessThanzero = False
        bMarkSignal = False
        bRestartMarkSignal = False
        lMode = 0
        sngPriorVal = 0
        lNewPeaksStartRec = 0

        ' find starting high/low - skip over warmup period
        For i = lStartRec To lEndRec
            ' Stops at the first value that is not the Single.MinValue marker. If all values are
            ' markers, i ends at lEndRec + 1 and nothing below runs.
            If Not afData(i) = Single.MinValue Then Exit For
        Next

        ' The first real value seeds sngPriorVal, so comparisons start with the bar after it, and
        ' that first bar can never signal.
        If Not i > lEndRec Then
            sngPriorVal = afData(i)
            lNewPeaksStartRec = i

            ' begin search
            i += 1
        End If

        Do Until i > lEndRec

            ' Fast signals parabolic type peak
            If Not bRestartMarkSignal AndAlso bFoundTop = True AndAlso
                    sngPriorVal <= fLevel1 AndAlso afData(i) > fLevel1 Then
                ' bottom of curve formed

                bMarkSignal = True

                ' Buys on an upward crossing of -100 after a top was armed. For example, values
                ' -90, -110, -95 arm at -110 (the first crossing down) and buy at -95; the marker
                ' sits at the level, not at the CCI value.
                oSignals.AddSignalToPlot(enuSignals.Bought,
                                         i,
                                         fLevel1,
                                         enuPCDChartZone.ZoneVolume)
                ' After a buy, bFoundBottom is set directly, so the next sell needs only a fall
                ' back under +100 from at or above it.
                lMode = 1
                bFoundTop = False
                bFoundBottom = True

            ElseIf Not bRestartMarkSignal AndAlso bFoundBottom = True AndAlso
                    sngPriorVal >= flevel2 AndAlso afData(i) < flevel2 Then

                bMarkSignal = True

                ' Mirrors the buy: values 90, 110, 95 arm at 110 and sell at 95, with the marker
                ' at +100.
                oSignals.AddSignalToPlot(enuSignals.Sold,
                                         i,
                                         flevel2,
                                         enuPCDChartZone.ZoneVolume)
                lMode = 2
                bFoundTop = True
                bFoundBottom = False

            ElseIf sngPriorVal >= fLevel1 AndAlso afData(i) < fLevel1 Then
                ' TRUE TOP
                If lMode = 1 OrElse bFirstTime Then
                    ' A dip below -100 re-arms the buy side only after a buy (lMode 1) or on the
                    ' first crossing. After a sell the dip is ignored, because the sell has
                    ' already set bFoundTop.
                    lMode = 0
                    bFoundTop = True
                    bFirstTime = False
                End If
            ElseIf sngPriorVal <= flevel2 AndAlso afData(i) > flevel2 Then
                ' TRUE BOTTOM
                If lMode = 2 OrElse bFirstTime Then
                    ' Likewise, a rise above +100 re-arms the sell side only after a sell or on
                    ' the first crossing.
                    lMode = 0
                    bFoundBottom = True
                    bFirstTime = False
                End If
            End If

            ' A signal bar sets bRestartMarkSignal, which blocks both signal branches on the next
            ' bar and is then cleared, so signals never fall on consecutive bars.
            If bMarkSignal Then
                bRestartMarkSignal = True
                bMarkSignal = False
            ElseIf bRestartMarkSignal Then
                bRestartMarkSignal = False
            End If

            ' save prior value to check on next bar
            sngPriorVal = afData(i)

            i += 1
        Loop

        Return lNewPeaksStartRec

    End Function

End Class
