' Builds an RSI crossover timing system. The constructor registers three parameters with the base
' class: RSI periods, low level and high level. CreateSignals and CreatePlot both call RunSignals.
' RunSignals gets the RSI series from the indicator library and passes it to GenerateSignalsRSI,
' which blanks the warm-up bars and walks the remaining bars as a small state machine. When
' plotting, RunSignals then draws the RSI on a fixed 0 to 100 scale with both levels marked. A
' long needs the RSI to rise back through the low level and a short needs it to fall back through
' the high level, each only after an earlier crossing the other way has armed it.
Option Explicit On
Option Strict On

Imports CallaRo

Public Class CSystemRSIC
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim pColor(0) As System.Drawing.Color
        Dim pStyle(0) As enuLineStyle
        Dim szParamCap(2) As String
        Dim pParamType(2) As enuParamType
        Dim afParamDefault(2) As Single
        Dim afOptMin(2) As Single
        Dim afOptMax(2) As Single
        Dim afOptStep(2) As Single
        Dim afOptimize(2) As Boolean
        Dim afDispMin(2) As Single
        Dim afDispMax(2) As Single

        sDescription = "This system trades when the Relative Strength Indicator crosses " & _
        "through +30 to the upside (long) and +70 to the downside (short). " & _
        " The levels and periods for the RSI calculation can be optimized."

        pColor(0) = System.Drawing.Color.DarkGray
        szParamCap(0) = "Periods"
        szParamCap(1) = "Low Level"
        szParamCap(2) = "High Level"

        pParamType(0) = enuParamType.PercentPd
        ' With optimization on, the period is tried from 5 to 21 in steps of 4 (5, 9, 13, 17, 21).
        ' The two levels keep fixed values because their optimize flags are False.
        afParamDefault(0) = 13
        afOptMin(0) = 5
        afOptMax(0) = 21
        afOptStep(0) = 4
        afOptimize(0) = True
        afDispMin(0) = 3
        afDispMax(0) = 100

        pParamType(1) = enuParamType.UDouble
        afParamDefault(1) = 30
        afOptMin(1) = 1
        afOptMax(1) = 30
        afOptStep(1) = 5
        afOptimize(1) = False
        afDispMin(1) = 5
        afDispMax(1) = 40

        pParamType(2) = enuParamType.UDouble
        afParamDefault(2) = 70
        afOptMin(2) = 1
        afOptMax(2) = 70
        afOptStep(2) = 10
        afOptimize(2) = False
        afDispMin(2) = 60
        afDispMax(2) = 95

        Call InitializeSystem(enuSystemClass.TimingSystem)
        Call InitializeDescription("Relative Strength Index Crossover", "RSI-C", sDescription)
        Call InitializeDisplaySettings(1, Nothing, pColor, pStyle, Nothing)
        Call InitializeParameters(3, szParamCap, pParamType, afParamDefault)
        Call InitializeParameterDisplaySettings(afDispMin, afDispMax, Nothing, Nothing, Nothing, Nothing)
        Call InitializeOptimization(afOptMin, afOptMax, afOptStep, afOptimize)

    End Sub


    ' public override string AdvisorText
    ' Returned string in sentence format to be inserted into the string generated
    ' by CSystemBase.CreateAdvisor().

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a RSI Crossover"
        End Get

    End Property


    ' public override int WarmupPeriod
    ' Generically defined across all systems. return the first Maximum parameter.

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Uses the first entry of afMaxParm, which lines up with the Periods parameter, so the
        ' warm-up is the largest RSI period allowed.
        Return CInt(afMaxParm(0))
    End Function

    ' public override void CreateSignals
    ' Calcualte and place Signals into the COscSignals object

    Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    ' public override void CreatePlot
    ' Draws Plot on Scaling Chart using CPlot procs

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        ' Plotting covers every record starting at 0, so lStartRec is 0 on this path.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)
        Dim lPeriods As Integer     'Period to generate the RSI over
        Dim afRSI() As Single       'Relative Strength Index array
        Dim lThreshold1 As Single
        Dim lThreshold2 As Single
        Dim nRecCount As Integer    ' Total records in sample
        Dim afDataPoints(2) As Single
        Dim asDataPoints(2) As String
        Dim lStartIndex As Integer
        Dim i As Integer

        lPeriods = CInt(mafParamValue(0))
        lThreshold1 = mafParamValue(1)
        lThreshold2 = mafParamValue(2)
        nRecCount = lEndRec - lStartRec + 1

        ' The RSI needs more records than periods, so 13 periods require at least 14 records;
        ' otherwise nothing is signalled or drawn.
        If nRecCount <= 0 Or nRecCount <= lPeriods Then Exit Sub
        ' If the library reports failure, the system adds no signals and draws nothing.
        If Not oIndicators.indRelStrengthIndex(lStartRec, nRecCount, oDP.ArrClose, lPeriods, afRSI) Then Exit Sub
        ' GenerateSignalsRSI writes Single.MinValue into the leading warm-up slots of the afRSI
        ' array itself, so the plot below sees those bars already blanked.
        lStartIndex = GenerateSignalsRSI(lThreshold1, lThreshold2, afRSI, oSignals, lStartRec, lEndRec, lPeriods)

        If bPlot = True Then
            'Plot stuff.
            ' price high and price low plotted
            Dim afMinArray(lEndRec) As Single
            ' afMinArray stays at its default zeros and afMaxArray is set to 100 across the range,
            ' which pins the pane to the 0 to 100 RSI scale instead of scaling to the data.
            Dim afMaxArray(lEndRec) As Single
            For i = lStartRec To lEndRec
                afMaxArray(i) = 100
            Next i

            ' Only two of the three slots are used; the count of 2 passed below limits the scale
            ' marks to the low and high level lines.
            afDataPoints(0) = lThreshold1
            asDataPoints(0) = lThreshold1.ToString
            afDataPoints(1) = lThreshold2
            asDataPoints(1) = lThreshold2.ToString

            oPlot.PlotFullScaleCustom(CShort(2), afDataPoints, asDataPoints, afMinArray, afMaxArray, False, oPlot.Palette(enuPCDPalette.Indicator))
            ' lStartIndex is an absolute record index; adding lStartRec, which is 0 here, starts
            ' the line at the first valid RSI value.
            oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), afMinArray, afMaxArray)

            ' plot signals
            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afMinArray, afMaxArray)

        End If

    End Sub

    ''' <summary>
    ''' Returns the record index of the first RSI value that is not Single.MinValue, or 0 if no such
    ''' value is found in the range.
    ''' </summary>
    Private Shared Function GenerateSignalsRSI(lLevel1 As Single, lLevel2 As Single, ByRef afData() As Single, oSignals As CSignalsBase, lStartRec As Integer, lEndRec As Integer, lPeriods As Integer) As Integer

        Dim lCurrent As Integer
        Dim fLastPoint As Single    'Last data point
        Dim lCurrentSignal As Integer  'Current Signal 0=No Position;  1=Long;  2=Short

        Dim bBailFlag As Boolean
        Dim bLastWasAbove As Boolean
        Dim bLastWasBelow As Boolean
        ' Set for the bar after a signal so that no second signal can fire on the immediately
        ' following bar.
        Dim bLastSignalOccurred2 As Boolean
        Dim bFirstPointFound As Boolean
        Dim lStartIndex As Integer


        ' Initialize the output array, begin the process
        bFirstPointFound = True
        bLastWasAbove = False
        bLastWasBelow = False
        bLastSignalOccurred2 = False
        bBailFlag = False
        lCurrentSignal = 0
        fLastPoint = 0.0#
        lCurrent = lStartRec
        lStartIndex = 0

        ' The first lPeriods - 1 records have no complete RSI window; with lStartRec 0 and 13
        ' periods, records 0 to 11 are overwritten and the search below starts at 12.
        While lCurrent <= lEndRec And lCurrent < lStartRec + lPeriods - 1
            afData(lCurrent) = Single.MinValue
            lCurrent = lCurrent + 1
        End While

        'Find first valid pt
        For lCurrent = lStartRec + lPeriods - 1 To lEndRec
            If afData(lCurrent) <> Single.MinValue Then Exit For
        Next lCurrent

        If lCurrent <= lEndRec Then
            fLastPoint = afData(lCurrent)
            lStartIndex = lCurrent
            lCurrent = lCurrent + 1

            While lCurrent <= lEndRec


                ' A long needs an upward cross of the low level on this bar, plus an earlier
                ' downward cross that set bLastWasAbove. With level 30, the RSI sequence 35, 28,
                ' 32 arms on 28 and signals long on 32, with the signal placed at value 30.
                If bLastSignalOccurred2 = False And afData(lCurrent) > lLevel1 And fLastPoint <= lLevel1 And bLastWasAbove = True Then
                    bBailFlag = True
                    oSignals.AddSignalToPlot(enuSignals.PositionLong, lCurrent, lLevel1, enuPCDChartZone.Price)

                    lCurrentSignal = 1 'lLong
                    bLastWasAbove = False
                    bLastWasBelow = True

                ElseIf bLastSignalOccurred2 = False And afData(lCurrent) < lLevel2 And fLastPoint >= lLevel2 And bLastWasBelow = True Then
                    ' A short also sets bLastWasAbove, so the next upward cross through the low
                    ' level signals long directly.
                    bBailFlag = True
                    oSignals.AddSignalToPlot(enuSignals.PositionShort, lCurrent, lLevel2, enuPCDChartZone.Price)

                    lCurrentSignal = 2 'lShort
                    bLastWasBelow = False
                    bLastWasAbove = True

                ElseIf fLastPoint >= lLevel1 And afData(lCurrent) < lLevel1 Then
                    ' A downward cross of the low level arms the long side only on the very first
                    ' arming or while the last signal was long; otherwise it is ignored.
                    If lCurrentSignal = 1 Or bFirstPointFound = True Then
                        lCurrentSignal = 0 ' Flat
                        bLastWasAbove = True ' crossed below lLevel1; a move back up gives the long signal
                        bFirstPointFound = False
                    End If

                ElseIf fLastPoint <= lLevel2 And afData(lCurrent) > lLevel2 Then
                    If lCurrentSignal = 2 Or bFirstPointFound = True Then

                        lCurrentSignal = 0 ' Flat
                        bLastWasBelow = True
                        bFirstPointFound = False
                    End If

                End If

                ' Trace: a signal on bar k sets the flag, bar k+1 cannot signal and clears it, so
                ' bar k+2 is the earliest bar for the next signal.
                If bBailFlag = True Then
                    bLastSignalOccurred2 = True  ' The Long/Short trade signal was created
                    bBailFlag = False

                ElseIf bLastSignalOccurred2 = True Then
                    bLastSignalOccurred2 = False

                End If

                ' Each comparison uses the previous bar's RSI, so crossings are detected only
                ' between consecutive bars.
                fLastPoint = afData(lCurrent)
                lCurrent = lCurrent + 1
            End While
        End If

        Return lStartIndex

    End Function

End Class
