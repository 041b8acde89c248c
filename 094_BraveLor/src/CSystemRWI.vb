Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' Random Walk Index breakout system with a minimum and a maximum lookback. Crossing plus or minus
''' 1 marks a break.
''' </summary>
Public Class CSystemRWI
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim pColor(1) As System.Drawing.Color
        Dim pStyle(1) As enuLineStyle
        Dim szParamCap(1) As String
        Dim pParamType(1) As enuParamType
        Dim afParamDefault(1) As Single
        Dim afOptMin(1) As Single
        Dim afOptMax(1) As Single
        Dim afOptStep(1) As Single
        Dim afOptimize(1) As Boolean
        Dim afDispMin(1) As Single
        Dim afDispMax(1) As Single

        sDescription = "Random Walk calculates a range of price movement that " & _
                  "would be expected if such movement were purely random.  When" & _
                  " price moves past this level it can be assumed to be trending in that " & _
                  "direction and the system will issue a signal.  The RWI system continues " & _
                  "to issue signals as long as the trending condition holds.  The " & _
                  "minimum and maximum lookback periods for this system can be " & _
                  "specified.  This allows the system to be tuned for various trend " & _
                  "lengths."


        pColor(0) = System.Drawing.Color.Red
        pColor(1) = System.Drawing.Color.Purple
        szParamCap(0) = "Min RWI Periods"
        szParamCap(1) = "Max RWI Periods"

        pParamType(0) = enuParamType.PercentPd
        afParamDefault(0) = 7
        afOptMin(0) = 3
        afOptMax(0) = 15
        afOptStep(0) = 0
        afOptimize(0) = False
        afDispMin(0) = 3
        afDispMax(0) = 50

        pParamType(1) = enuParamType.PercentPd
        afParamDefault(1) = 45
        afOptMin(1) = 30
        afOptMax(1) = 60
        afOptStep(1) = 0
        afOptimize(1) = False
        afDispMin(1) = 3
        afDispMax(1) = 100

        Call InitializeSystem(enuSystemClass.HybridSystem)
        Call InitializeDescription("Random Walk Index", "RWI-B", sDescription)
        Call InitializeDisplaySettings(2, Nothing, pColor, pStyle, Nothing)
        Call InitializeParameters(2, szParamCap, pParamType, afParamDefault)
        Call InitializeParameterDisplaySettings(afDispMin, afDispMax, Nothing, Nothing, Nothing, Nothing)
        Call InitializeOptimization(afOptMin, afOptMax, afOptStep, afOptimize)
    End Sub


    ' public override string AdvisorText
    ' Returned string in sentence format to be inserted into the string generated
    ' by CSystemBase.CreateAdvisor().

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Random Walk Breakout"
        End Get
    End Property


    ' public override int WarmupPeriod
    ' Generically defined across all systems. return the first Maximum parameter.

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Uses the second parameter, the maximum lookback, because no index value is computed for
        ' the first lLBMax records of a range.
        Return CInt(afMaxParm(1)) 'MaxRWIPeriods
    End Function

    ' public override void CreateSignals
    ' Generically defined across all systems. Tests the returned custom indicator
    ' values againsed -1 and 1 to generate the trade signals

    Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)
        Dim nRecCount As Integer ' Total records in sample
        Dim lMinRWIPds As Integer 'Period to generate the minimum random walk over
        Dim lMaxRWIPds As Integer  'Period to generate the max random walk over
        Dim afRWIHiVals() As Single  'Array of RWI upper limits
        Dim afRWILoVals() As Single  'Array of RWI lower limits
        Dim afRWISumVals() As Single
        Dim i As Integer      'Loop variable
        Dim bHiBreak As Boolean      'True if close above upper RW limit
        Dim bLoBreak As Boolean      'True if close below lower RW limit
        Dim afDataPoints(5) As Single
        Dim asDataPoints(5) As String


        If lEndRec < lStartRec Then Exit Sub
        nRecCount = lEndRec - lStartRec + 1
        lMinRWIPds = CInt(mafParamValue(0))
        lMaxRWIPds = CInt(mafParamValue(1))

        ' Needs more records than the maximum lookback, and a minimum no larger than the maximum.
        If nRecCount <= 0 Or nRecCount <= lMaxRWIPds Or lMinRWIPds > lMaxRWIPds Then Exit Sub

        'Calculate random walk indicator array and minimum size array
        CalcRandomWalkIndicator(lStartRec, lEndRec, lMinRWIPds, lMaxRWIPds, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, afRWIHiVals, afRWILoVals, afRWISumVals)

        ' A signal is added on every bar the break holds. No position state is carried between
        ' bars.
        For i = lStartRec To lEndRec

            bHiBreak = afRWIHiVals(i) > 1
            bLoBreak = afRWILoVals(i) < -1

            ' Breaks in both directions on one bar cancel, and no signal is added.
            If bHiBreak And bLoBreak Then
            ElseIf bHiBreak Then
                oSignals.AddSignalToPlot(enuSignals.PositionLong, i, -1, enuPCDChartZone.Price)
            ElseIf bLoBreak Then
                oSignals.AddSignalToPlot(enuSignals.PositionShort, i, 1, enuPCDChartZone.Price)
            End If

        Next i

        If bPlot = True Then
            Dim afMaxArray() As Single
            Dim afMinArray() As Single
            Dim istart As Integer
            Dim sMax As Single
            Dim sMin As Single

            'Set up information for Sub-plot on price chart
            afMinArray = oIndicators.indMinArray(lStartRec, nRecCount, afRWIHiVals, afRWILoVals)
            afMaxArray = oIndicators.indMaxArray(lStartRec, nRecCount, afRWIHiVals, afRWILoVals)

            'Plot
            istart = modSystemSignals.GetStartIndex(afMinArray)
            sMin = oIndicators.indMin(lStartRec + istart, nRecCount - istart, afMinArray)
            sMax = oIndicators.indMax(lStartRec, nRecCount, afMaxArray)
            ' Five scale points: zero, the data minimum and maximum (unlabelled), and the plus and
            ' minus 1 break levels. The count of 5 passed below must match.
            afDataPoints(0) = 0
            afDataPoints(1) = sMin
            afDataPoints(2) = sMax
            afDataPoints(3) = 1
            afDataPoints(4) = -1
            asDataPoints(0) = CStr(0)
            asDataPoints(1) = ""
            asDataPoints(2) = ""
            asDataPoints(3) = CStr(1)
            asDataPoints(4) = CStr(-1)

            oPlot.PlotFullScaleCustom(CShort(5), afDataPoints, asDataPoints, afMinArray, afMaxArray, True, oPlot.Palette(enuPCDPalette.Indicator))

            istart = modSystemSignals.GetStartIndex(afRWIHiVals)
            oPlot.PlotFullIndicator(istart, lEndRec, afRWIHiVals, manLineColor(0), manLineStyle(0), manLineWidth(0), afMinArray, afMaxArray)
            istart = modSystemSignals.GetStartIndex(afRWILoVals)
            oPlot.PlotFullIndicator(istart, lEndRec, afRWILoVals, manLineColor(1), manLineStyle(1), manLineWidth(1), afMinArray, afMaxArray)

            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afMinArray, afMaxArray)
        End If

    End Sub

    ' Private Sub CalcRandomWalkIndicator
    ' Internal function to generate the random walk index arrays.


    Private Shared Sub CalcRandomWalkIndicator(lStartRec As Integer, lEndRec As Integer, lLBMin As Integer, lLBMax As Integer, afArrHigh() As Single, afArrLow() As Single, afArrClose() As Single, ByRef afRWIHi() As Single, ByRef afRWILo() As Single, ByRef afRWISum() As Single)

        ' Outputs are sized lEndRec + 1. afTemp(k) holds the average true range over the k + 1
        ' records before the current bar, for k from 0 to lLBMax - 1.
        Dim afTR() As Single      'Array of true range values
        Dim afTemp() As Single    'Average day range per look back length
        Dim l As Integer          'Loop variables
        Dim m As Integer
        Dim fHiUp As Single       'Up part of the hi RW ratio
        Dim fHiDown As Single     'Down part of the hi RW ratio
        Dim fLoUp As Single       'Up part of the lo RW ratio
        Dim fLoDown As Single     'Down part of the lo RW ratio
        Dim lCurLB As Integer     'Current look back length
        Dim fADR As Single        'Current Average day Range   

        '
        '   Initialization
        '
        ReDim afRWIHi(lEndRec)
        ReDim afRWILo(lEndRec)
        ReDim afRWISum(lEndRec)
        ReDim afTR(lEndRec)
        ReDim afTemp(lLBMax - 1)

        For l = 0 To lLBMax - 1
            afTemp(l) = 0
        Next l

        For l = lStartRec To lEndRec
            afRWIHi(l) = 0
            afRWILo(l) = 0
        Next l

        '
        '   Compute True Range
        '
        Call CalcTrueRange(afArrHigh, afArrLow, afArrClose, afTR, lStartRec, lEndRec)

        '
        '   Calculate average day range for lookback lengths less than LBMin
        '
        For l = lLBMax To 1 Step -1
            ' Seeds every length from 1 to lLBMax using records lStartRec to lStartRec + lLBMax
            ' - 1. Example with lStartRec 0 and
            ' lLBMax 3: afTemp(2) = (TR0 + TR1 + TR2) / 3, afTemp(1) = (TR1 + TR2) / 2, afTemp(0)
            ' = TR2.
            For m = lStartRec + lLBMax - 1 To lStartRec + lLBMax - l Step -1
                afTemp(l - 1) = afTemp(l - 1) + afTR(m)
            Next m
            afTemp(l - 1) = afTemp(l - 1) / l
        Next l


        For l = lStartRec + lLBMax To lEndRec
            '
            '   Initialization
            '
            fHiUp = 0
            fLoDown = 0
            fHiDown = 0
            fLoUp = 0
            lCurLB = lLBMax
            '
            '   Calculate current high/low random walk ratio
            '
            For m = l - lLBMax To l - lLBMin
                ' m always equals l - lCurLB, so lookback lengths run from lLBMax down to
                ' lLBMin; with 7 and 45 that is 45 down to 7. The average range is scaled by the square
                ' root of the length, the range a random walk is expected to cover over lCurLB
                ' bars.
                fADR = (CSng(afTemp(lCurLB - 1)) * CSng(System.Math.Sqrt(System.Math.Abs(lCurLB))))
                ' On a zero range, the ratios from the previous length are kept, or 0 for the
                ' first length.
                If fADR <> 0 Then
                    fHiDown = ((afArrHigh(l) - afArrLow(m)) / fADR)
                    fLoUp = ((afArrHigh(m) - afArrLow(l)) / fADR)
                End If

                If fHiDown > fHiUp Then
                    fHiUp = fHiDown
                End If

                If fLoUp > fLoDown Then
                    fLoDown = fLoUp
                End If

                lCurLB = lCurLB - 1
            Next m

            ' Unfiltered peaks are stored here. The low index is negated so a downside break reads
            ' below -1.
            afRWIHi(l) = fHiUp
            afRWILo(l) = -fLoDown

            '
            '   Whipsaw Filter - required to reduce white noise effect
            '   Also works tremendously when market is in Consolidation, 
            '   a non-trending market, when the current trend length is less than 
            '   the minimum trend length needed to make the trend profitable
            '
            If fHiUp > 1 Then
                fHiUp = fHiUp - 1
            Else
                fHiUp = 0
            End If

            If fLoDown > 1 Then
                fLoDown = fLoDown - 1
            Else : fLoDown = 0
            End If

            ' Example: a high ratio of 1.4 and a low ratio of 0.8 give 0.4 - 0 = 0.4.
            afRWISum(l) = fHiUp - fLoDown
            '
            '   Average day range for look back lengths from 1 to LBMax
            '
            For m = 0 To lLBMax - 1
                ' Rolls each average forward only after the ratios for l are done, so the ratios
                ' at l use ranges ending at l - 1. Each average becomes a sum, gains afTR(l) and
                ' loses the range m + 1 records back. With m = 2 that is (avg * 3 + TR(l) - TR(l -
                ' 3)) / 3. Starting at lStartRec + lLBMax keeps l - (m + 1) at or above lStartRec.
                afTemp(m) = CSng(afTemp(m)) * CSng(m + 1)
                afTemp(m) = CSng(afTemp(m)) + CSng(afTR(l))
                afTemp(m) = CSng(afTemp(m)) - CSng(afTR(l - (m + 1)))
                afTemp(m) = CSng(afTemp(m)) / (m + 1)
            Next m
        Next l
    End Sub

    ' Private Sub CalcTrueRange
    ' Calculate the true range for the records from lStartRec to lEndRec.

    Private Shared Sub CalcTrueRange(afArrHigh() As Single, afArrLow() As Single, afArrClose() As Single, ByRef afTR() As Single, lStartRec As Integer, lEndRec As Integer)
        ' True range is the larger of today's high and the previous close, less the smaller of
        ' today's low and the previous close. Example: previous close 10, high 12 and low 11 give
        ' 12 - 10 = 2. Record 0 has no previous close, so it uses high less low, and it is written
        ' whatever lStartRec is.
        Dim i As Integer  'Loop variable
        '
        '   True Range of first point in series equals high less low
        '
        afTR(0) = CSng(afArrHigh(0)) - CSng(afArrLow(0))

        '
        '   Calculate true range for rest of points
        '
        For i = System.Math.Max(lStartRec, 1) To lEndRec

            '
            '   If close of previous trading period is lower than low of today
            '   then true range is (Hi of today - Close of previous trading period)
            '
            If afArrClose(i - 1) < afArrLow(i) Then
                afTR(i) = CSng(afArrHigh(i)) - CSng(afArrClose(i - 1))

                '
                '   If close of previous trading period is larger than hi of today
                '   then true range is (close of previous trading period - low of today)
                '
            ElseIf afArrClose(i - 1) > afArrHigh(i) Then
                afTR(i) = CSng(afArrClose(i - 1)) - CSng(afArrLow(i))

                '
                '   If neither of the above is true simply substract the low of today from 
                '   the high of today
                '
            Else
                afTR(i) = CSng(afArrHigh(i)) - CSng(afArrLow(i))
            End If

        Next i

    End Sub

End Class
