' Builds an adaptive RSI peak system whose buy and sell levels are user parameters, 30 and 70 by
' default. CreateSignals and CreatePlot both call RunSignals, which requires the range to be
' longer than Max Periods and gets the adaptive RSI series from the library. It passes the series
' to GenerateSignalsRSIP, starting Max Periods bars in. A fall below the low level arms buys, and
' the first upturn from below that level is a buy; sells mirror this at the high level. On the
' plot path it builds per-bar scale bounds and draws the level lines, the series and the markers.
Option Explicit On
Imports System.Drawing
Imports CallaRo

Public Class CSystemAdaptRSIP
    Inherits CSystemBase

    ''' <summary>
    ''' Four slots: 0 Min Periods, 1 Max Periods, 2 Low Level and 3 High Level; RunSignals reads the
    ''' levels from slots 2 and 3.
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

        sDescription = "The Adaptive Relative Strength Index is an oscillator that measures " +
                                                "price strength relative to the last n periods.  " +
                                                "The ARSI-P system generates buy and sell signals when " +
                                                "the oscillator crosses the upper and lower thresholds, then " +
                                                "reverses direction."
        ReDim aclrLineColors(0)
        aclrLineColors(0) = Color.DarkGray

        asParamNames = New String() {"Min Periods",
                                     "Max Periods",
                                     "Low Level",
                                     "High Level"}
        ReDim aenuParams(3)
        aenuParams(0) = enuParamType.Periods
        aenuParams(1) = enuParamType.Periods
        ' The two level slots are not period counts, so their type is left at the enum's default
        ' value.
        aenuParams(2) = Nothing
        aenuParams(3) = Nothing

        ReDim afDefaultValue(3)
        afDefaultValue(0) = 6         ' min periods
        afDefaultValue(1) = 50        ' max periods
        afDefaultValue(2) = 30        ' Low limit value
        afDefaultValue(3) = 70        ' high limit value

        ReDim afMinValue(3)
        afMinValue(0) = 5            ' min periods
        afMinValue(1) = 10           ' max periods
        afMinValue(2) = 0
        afMinValue(3) = 0

        ReDim afMaxValue(3)
        afMaxValue(0) = 21           ' min periods
        afMaxValue(1) = 100          ' max periods
        afMaxValue(2) = 30
        afMaxValue(3) = 70

        ReDim afStepValue(3)
        afStepValue(0) = 4           ' min periods
        afStepValue(1) = 8           ' max periods
        afStepValue(2) = 0
        afStepValue(3) = 0

        ReDim abOptimized(3)
        abOptimized(0) = False
        abOptimized(1) = False
        abOptimized(2) = False
        abOptimized(3) = False


        ' initialize common properties
        InitializeSystem(enuSystemClass.Oscillator)
        InitializeDescription("Adaptive Relative Strength Index Peaks",
                              "ARSI-P",
                              sDescription)

        'initialize display settings
        InitializeDisplaySettings(1,
                                  Nothing,
                                  aclrLineColors,
                                  aenuLineStyle,
                                  Nothing)

        ' initialize parameters
        InitializeParameters(asParamNames.Length, asParamNames, aenuParams, afDefaultValue)

        'initialize parameter display settings
        InitializeParameterDisplaySettings(New Single() {1, 2, 5, 60},
                                           New Single() {100, 100, 40, 95},
                                           Nothing,
                                           Nothing,
                                           Nothing,
                                           Nothing)

        InitializeOptimization(afMinValue, afMaxValue, afStepValue, abOptimized)

    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "an Adaptive Relative Strength Index Peak"
        End Get
    End Property

    ''' <summary>
    ''' Returns the Max Periods slot, so Max 50 asks for 50 bars. This fits RunSignals, which needs
    ''' more than Max Periods bars and starts signals Max Periods bars in.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' return maxperiods warmup
        WarmupPeriod = CInt(afMaxParm(1))
    End Function

    ''' <summary>
    ''' Checks only the period slots: Min at least 1, Max at least 2, and Min strictly below Max
    ''' after CInt rounding. The two level slots are not examined here.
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

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer,
                                       ByVal lEndRec As Integer,
                                       ByVal oDP As CNSDPBase,
                                       ByVal oSignals As CSignalsBase,
                                       ByVal oIndicators As CIndicatorLibBase)
        ' generate signals
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase,
                                    ByVal oSignals As CSignalsBase,
                                    ByVal oIndicators As CIndicatorLibBase,
                                    ByVal oPlot As CSystemPlotBase)
        ' plot
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    ''' <summary>
    ''' Exits unless the range holds more than Max Periods bars. With lStartRec 0 and Max 50, at
    ''' least 51 bars are needed, and signals then start at bar 50.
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
        Dim fLevel1 As Single
        Dim fLevel2 As Single
        Dim afAdaptRSI As Single()

        Dim lBars As Integer
        Dim lIndex As Integer

        Dim fMin As Single
        Dim fMax As Single
        Dim afValues(3) As Single
        Dim asDescriptions(3) As String
        Dim afMinVal(), afMaxVal() As Single


        ' save parameters as local variables for code clarity
        lPeriods = CInt(mafParamValue(0))
        lMaxPeriods = CInt(mafParamValue(1))
        fLevel1 = mafParamValue(2)
        fLevel2 = mafParamValue(3)

        ' calculate bars to process
        lBars = lEndRec - lStartRec + 1

        ' validate enough bars to perform calculations
        If lBars <= 0 Or lPeriods < 1 Or lMaxPeriods < 2 Or lBars <= lMaxPeriods Then Exit Sub

        Dim oADXL As New CAdaptiveIndicatorLib
        With oADXL

            ' afAdaptRSI starts as Nothing and must be filled from the close here; a False result
            ' ends the run with no signals and no drawing.
            If Not .indAdaptRelStrengthIndex(lStartRec,
                                             lBars,
                                             lPeriods,
                                             lMaxPeriods,
                                             oDP.ArrClose,
                                             afAdaptRSI) Then Exit Sub

        End With
        oADXL = Nothing

        ' add code to generate signals
        ' this is function to generate signals
        GenerateSignalsRSIP(lStartRec + lMaxPeriods,
                            lEndRec,
                            fLevel1,
                            fLevel2,
                            afAdaptRSI,
                            oSignals)

        If bPlot Then

            ' Both bound arrays cover 0 to lEndRec. afMinVal starts all zero from ReDim, and
            ' afMaxVal is set to 100 across the range; both then go to the library, and its
            ' returned arrays become the per-bar lower and upper bounds.
            ReDim afMinVal(lEndRec)
            ReDim afMaxVal(lEndRec)

            ' Initialize max value, to use in auto scaling
            For lIndex = lStartRec To lEndRec
                afMaxVal(lIndex) = 100
            Next

            afMinVal = oIndicators.indMinArray(lStartRec, lBars, afMinVal, afAdaptRSI)
            afMaxVal = oIndicators.indMaxArray(lStartRec, lBars, afMaxVal, afAdaptRSI)

            ' calculate Full Scale limits
            lIndex = GetStartIndex(afAdaptRSI)
            fMin = oIndicators.indMin(lStartRec + lIndex, lBars - lIndex, afAdaptRSI)
            fMax = oIndicators.indMax(lStartRec, lBars, afAdaptRSI)
            If fMin = fMax Then
                fMin -= 1.0
                fMax += 1.0
            End If

            ' draw overbought/oversold levels
            afValues(0) = fLevel1
            asDescriptions(0) = CStr(fLevel1)

            afValues(1) = fLevel2
            asDescriptions(1) = CStr(fLevel2)

            ' Only the two level lines are reference values here, and they are scaled with the
            ' per-bar bound arrays rather than with the series itself.
            oPlot.PlotFullScaleCustom(2, afValues, asDescriptions, afMinVal, afMaxVal, False, oPlot.Palette(enuPCDPalette.Grid))

            ' plot indicator
            oPlot.PlotFullIndicator(lStartRec + lIndex,
                                    lEndRec,
                                    afAdaptRSI,
                                    manLineColor(0),
                                    manLineStyle(0),
                                    manLineWidth(0),
                                    afMinVal,
                                    afMaxVal)
            ' plot signals
            oPlot.PlotFullSignals(oSignals, afMinVal, afMaxVal)

        End If

    End Sub

    ''' <summary>
    ''' Uses the same arming scheme as the CCI peak system, but with user levels: fLevel1 is the low
    ''' level that arms and fires buys, and fLevel2 the high level for sells. The first bar only
    ''' seeds fPriorVal, markers sit at the RSI value of the signal bar, and the bar after any
    ''' signal cannot signal.
    ''' </summary>
    Private Shared Sub GenerateSignalsRSIP(ByVal lStartRec As Integer,
                                           ByVal lEndRec As Integer,
                                           ByVal fLevel1 As Single,
                                           ByRef fLevel2 As Single,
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


        ' find starting high/low - skip over warmup period
        lIndex = lStartRec
        ' If lStartRec is already past lEndRec, nothing is seeded and the loop below does not run.
        If Not lIndex > lEndRec Then
            fPriorVal = afDest(lIndex)

            ' begin search
            lIndex += 1
        End If

        Do Until lIndex > lEndRec

            ' FAST SIGNALS peak parabolic peak
            If Not bRestartMarkSignal AndAlso bFoundTop AndAlso
                    fPriorVal < fLevel1 AndAlso afDest(lIndex) > fPriorVal Then
                ' bottom of curve formed

                bMarkSignal = True
                ' Buy example with low level 30: values 35, 28, 25, 27 arm at 28 (the first fall
                ' through 30), skip 25 because the series is still falling, and buy at 27.
                oSignals.AddSignalToPlot(enuSignals.Bought,
                                         lIndex,
                                         afDest(lIndex),
                                         enuPCDChartZone.ZoneVolume)
                ' After a buy, the sell side is armed at once, so the next downturn above the high
                ' level sells even if the sell-arming branch below never fires.
                lMode = 1
                bFoundTop = False
                bFoundBottom = True

            ElseIf Not bRestartMarkSignal AndAlso bFoundBottom AndAlso
                    fPriorVal > fLevel2 AndAlso afDest(lIndex) < fPriorVal Then

                bMarkSignal = True
                ' Sell example with high level 70: values 65, 72, 75, 73 arm at 72 (the first rise
                ' through 70), skip 75, and sell at 73.
                oSignals.AddSignalToPlot(enuSignals.Sold,
                                         lIndex,
                                         afDest(lIndex),
                                         enuPCDChartZone.ZoneVolume)
                lMode = 2
                bFoundTop = True
                bFoundBottom = False

            ElseIf fPriorVal > fLevel1 AndAlso afDest(lIndex) < fLevel1 Then
                ' TRUE TOP
                If lMode = 1 OrElse bFirstTime Then
                    ' A fresh fall below the low level re-arms buys only after a buy (lMode 1) or
                    ' on the first crossing; after a sell, bFoundTop is already set.
                    lMode = 0
                    bFoundTop = True
                    bFirstTime = False
                End If

            ElseIf fPriorVal < fLevel2 AndAlso afDest(lIndex) > fLevel2 Then
                ' TRUE BOTTOM
                If lMode = 2 OrElse bFirstTime Then
                    ' A fresh rise above the high level re-arms sells only after a sell (lMode 2)
                    ' or on the first crossing; after a buy, bFoundBottom is already set.
                    lMode = 0
                    bFoundBottom = True
                    bFirstTime = False
                End If

            End If

            ' A signal bar sets bRestartMarkSignal; the next bar skips both signal branches and
            ' clears it, so signals never fall on consecutive bars.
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
