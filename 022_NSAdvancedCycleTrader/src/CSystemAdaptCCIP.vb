' Builds an adaptive CCI peak system in an oscillator pane, with fixed levels at -100 and +100.
' CreateSignals and CreatePlot both call RunSignals, which requires at least twice Max Periods
' bars and gets the adaptive CCI series from the library. It passes the series to
' GenerateSignalsCCIP, starting after that warm-up. Once a dip below -100 arms buys, the first
' upturn from a value below -100 is a buy; once a rise above +100 arms sells, the first downturn
' from above +100 is a sell. On the plot path it then draws the level lines, the series and the
' markers.
Option Explicit On
Imports System.Drawing
Imports CallaRo

Public Class CSystemAdaptCCIP
    Inherits CSystemBase

    ''' <summary>
    ''' Two parameter slots, 0 Min Periods and 1 Max Periods; the ±100 levels are fixed in
    ''' RunSignals.
    ''' </summary>
    Public Sub New()

        Dim sDescription As String
        Dim aclrLineColors() As Color
        Dim aenuLineStyle(0) As enuLineStyle
        Dim asParamNames() As String
        Dim aenuParams() As enuParamType
        Dim afMaxValue() As Single
        Dim afMinValue() As Single
        Dim afDefaultValue() As Single
        Dim afStepValue() As Single
        Dim abOptimized() As Boolean

        sDescription = "The Adaptive Commodity Channel Index is an oscillator based on " +
                                                "the average price over n periods.  " +
                                                "The CCI-P system generates buy and sell signals when the " +
                                                "Adaptive CCI oscillator moves above 100 and below -100, " +
                                                "then reverses to form a pk."
        ReDim aclrLineColors(0)
        aclrLineColors(0) = Color.DarkGray

        asParamNames = New String() {"Min Periods",
                                     "Max Periods"}
        ReDim aenuParams(1)
        aenuParams(0) = enuParamType.Periods
        aenuParams(1) = enuParamType.Periods

        ReDim afDefaultValue(1)
        afDefaultValue(0) = 6
        afDefaultValue(1) = 50

        ReDim afMinValue(1)
        afMinValue(0) = 5
        afMinValue(1) = 10

        ReDim afMaxValue(1)
        afMaxValue(0) = 21
        afMaxValue(1) = 100

        ReDim afStepValue(1)
        afStepValue(0) = 4
        afStepValue(1) = 8

        ReDim abOptimized(1)
        abOptimized(0) = False
        abOptimized(1) = False

        ' initialize common properties
        InitializeSystem(enuSystemClass.Oscillator)
        InitializeDescription("Adaptive Commodity Channel Index Peaks", "ACCI-P", sDescription)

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
            Return "an Adaptive Commodity Channel Index Peak"
        End Get
    End Property

    ''' <summary>
    ''' With Max Periods 50, this asks for 100 warm-up bars, matching the 2 * Max Periods - 1 offset
    ''' that RunSignals uses for the first signal bar.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' return maxperiods warmup
        WarmupPeriod = CInt(afMaxParm(1)) * 2
    End Function

    ''' <summary>
    ''' Requires Min Periods of at least 1, Max Periods of at least 2, and Min strictly below Max
    ''' after CInt rounding; for example, Min 10 with Max 10 is rejected with the last message.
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
    ''' Computes signals for the range without drawing; oPlot stays Nothing.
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
    ''' Recomputes over all records with drawing enabled, so the plot matches the signals.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase,
                                    ByVal oSignals As CSignalsBase,
                                    ByVal oIndicators As CIndicatorLibBase,
                                    ByVal oPlot As CSystemPlotBase)
        ' plot
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    ''' <summary>
    ''' Exits early when the range cannot hold the warm-up. With lStartRec 0 and Max Periods 50 the
    ''' first signal bar is 99, so at least 100 bars are needed. A failed check or a False library
    ''' result means no signals and no drawing.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer,
                           ByVal lEndRec As Integer,
                           ByVal oDP As CNSDPBase,
                           ByVal oSignals As CSignalsBase,
                           ByVal oIndicators As CIndicatorLibBase,
                           ByVal oPlot As CSystemPlotBase,
                           ByVal bPlot As Boolean)

        ' indicator calculations and signal generation

        Dim lPeriods As Integer
        Dim lMaxPeriods As Integer
        Dim afAdaptCCI As Single()

        Dim lBars As Integer
        Dim lIndex As Integer
        Dim fMin As Single
        Dim fMax As Single
        ' The levels are Integer here and go to GenerateSignalsCCIP as Integer parameters.
        Dim fLevel1 As Integer
        Dim fLevel2 As Integer

        Dim afValues(4) As Single
        Dim asDescriptions(4) As String

        ' save parameters as local variables for code clarity
        lPeriods = CInt(mafParamValue(0))
        lMaxPeriods = CInt(mafParamValue(1))

        ' calculate bars to process
        lBars = lEndRec - lStartRec + 1

        ' set levels for overbought oversould
        fLevel1 = -100
        fLevel2 = 100

        ' validate enough bars to perform calculations
        If lBars <= 0 Or lPeriods < 1 Or lMaxPeriods < 2 Or lStartRec + (lMaxPeriods * 2) - 1 > lEndRec Then Exit Sub

        Dim oADXL As New CAdaptiveIndicatorLib
        With oADXL

            ' afAdaptCCI starts as Nothing and must be filled here from high, low and close.
            If Not .indAdaptCCI(lStartRec,
                                lBars,
                                lPeriods,
                                lMaxPeriods,
                                oDP.ArrHigh,
                                oDP.ArrLow,
                                oDP.ArrClose,
                                afAdaptCCI) Then Exit Sub


        End With

        ' add code to generate signals
        ' this is function to generate signals
        GenerateSignalsCCIP(lStartRec + (lMaxPeriods * 2) - 1,
                            lEndRec,
                            fLevel1,
                            fLevel2,
                            afAdaptCCI,
                            oSignals)

        ' lIndex from GetStartIndex offsets both the minimum search and the start of the drawn
        ' line, while the maximum is taken over the whole range.
        If bPlot Then
            ' calculate Full Scale limits
            lIndex = GetStartIndex(afAdaptCCI)
            fMin = oIndicators.indMin(lStartRec + lIndex, lBars - lIndex, afAdaptCCI)
            fMax = oIndicators.indMax(lStartRec, lBars, afAdaptCCI)

            ' draw overbought/oversold levels

            afValues(0) = fLevel1
            asDescriptions(0) = CStr(fLevel1)
            afValues(1) = 0
            asDescriptions(1) = "0"
            afValues(2) = fLevel2
            asDescriptions(2) = CStr(fLevel2)
            ' The minimum and maximum become the fourth and fifth reference values, with empty
            ' description strings.
            afValues(3) = fMin
            asDescriptions(3) = ""
            afValues(4) = fMax
            asDescriptions(4) = ""

            ' Five reference values in all, with the CCI series itself as both scale sources.
            oPlot.PlotFullScaleCustom(5, afValues, asDescriptions, afAdaptCCI, afAdaptCCI, True, oPlot.Palette(enuPCDPalette.Grid))

            ' plot indicator
            oPlot.PlotFullIndicator(lStartRec + lIndex,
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
    ''' Scans afDest from lStartRec, which the caller has already moved past the warm-up. It uses
    ''' the same arming flags, lMode, bFirstTime and one-bar block as the crossover system, but
    ''' fires on direction changes beyond a level instead of on level crossings. Markers sit at the
    ''' CCI value of the signal bar.
    ''' </summary>
    Private Shared Sub GenerateSignalsCCIP(ByVal lStartRec As Integer,
                                           ByVal lEndRec As Integer,
                                           ByVal lLevel1 As Integer,
                                           ByVal lLevel2 As Integer,
                                           ByRef afDest() As Single,
                                           ByVal oSignals As CSignalsBase)

        Dim fPriorVal As Single
        Dim lIndex As Integer
        Dim bFoundTop As Boolean
        Dim bFoundBottom As Boolean
        Dim lMode As Integer
        Dim bMarkSignal As Boolean
        Dim bRestartMarkSignal As Boolean
        Dim bFirstTime As Boolean

        bFirstTime = True
        bFoundTop = False
        bFoundBottom = False
        lMode = 0

        ' find starting high/low
        lIndex = lStartRec
        ' lStartRec must not exceed lEndRec, which RunSignals checks before calling; this first
        ' value only seeds fPriorVal and is never a signal bar.
        fPriorVal = afDest(lIndex)

        ' begin search
        lIndex += 1
        Do Until lIndex > lEndRec

            ' Fast signals parabolic type peak
            If Not bRestartMarkSignal AndAlso afDest(lIndex) > fPriorVal AndAlso
                    fPriorVal < lLevel1 And bFoundTop Then
                ' bottom of curve formed
                bMarkSignal = True
                ' Buys when the series turns up from below -100 while armed. For example, values
                ' -90, -120, -130, -125 arm at -120, skip -130 because the series is still
                ' falling, and buy at -125.
                oSignals.AddSignalToPlot(enuSignals.Bought,
                                         lIndex,
                                         afDest(lIndex),
                                         enuPCDChartZone.ZoneVolume)
                lMode = 1
                bFoundTop = False
                bFoundBottom = True

            ElseIf Not bRestartMarkSignal AndAlso afDest(lIndex) < fPriorVal AndAlso
                    fPriorVal > lLevel2 And bFoundBottom Then

                bMarkSignal = True
                ' Sells when the series turns down from above +100 while armed. For example,
                ' values 90, 120, 130, 125 arm at 120 and sell at 125.
                oSignals.AddSignalToPlot(enuSignals.Sold,
                                         lIndex,
                                         afDest(lIndex),
                                         enuPCDChartZone.ZoneVolume)
                lMode = 2
                bFoundTop = True
                bFoundBottom = False

            ElseIf fPriorVal > lLevel1 AndAlso afDest(lIndex) < lLevel1 Then
                ' TRUE TOP
                If lMode = 1 OrElse bFirstTime Then
                    ' Re-arming the buy side happens only after a buy or on the first crossing.
                    ' Both crossing tests are strict, so a value exactly at -100 on either bar
                    ' does not count.
                    lMode = 0
                    bFoundTop = True
                    bFirstTime = False
                End If

            ElseIf fPriorVal < lLevel2 AndAlso afDest(lIndex) > lLevel2 Then
                ' TRUE BOTTOM
                If lMode = 2 OrElse bFirstTime Then
                    ' Re-arming the sell side happens only after a sell or on the first crossing,
                    ' and a value exactly at +100 does not count.
                    lMode = 0
                    bFoundBottom = True
                    bFirstTime = False
                End If
            End If

            ' The bar after a signal skips both signal branches before this flag is cleared, so no
            ' two signals fall on consecutive bars.
            If bMarkSignal Then
                bRestartMarkSignal = True
                bMarkSignal = False
            ElseIf bRestartMarkSignal Then
                bRestartMarkSignal = False
            End If

            ' save prior value to check on next bar
            fPriorVal = afDest(lIndex)

            lIndex += 1
        Loop

    End Sub

End Class
