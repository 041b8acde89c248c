Option Explicit On
Option Strict On

Imports CallaRo

''' <summary>
''' Peak system. An RSI crossing beyond a level arms a signal. The signal fires once the RSI turns
''' back while the previous value is still beyond that level.
''' </summary>
Public Class CSystemRSIP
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

        sDescription = "The Relative Strength Index is an oscillator that measures " & _
                  "price strength relative to the last n periods.  The RSI-P system " & _
                  "generates buy and sell signals when the oscillator crosses the " & _
                  "upper and lower thresholds, then reverses direction."

        pColor(0) = System.Drawing.Color.DarkGray
        szParamCap(0) = "Periods"
        szParamCap(1) = "Low Level"
        szParamCap(2) = "High Level"

        pParamType(0) = enuParamType.PercentPd
        afParamDefault(0) = 13
        afOptMin(0) = 5
        afOptMax(0) = 21
        ' With 5 to 21 in steps of 4 the optimiser tries 5, 9, 13, 17 and 21 periods. Both levels
        ' stay fixed during optimisation.
        afOptStep(0) = 4
        afOptimize(0) = True
        afDispMin(0) = 3
        afDispMax(0) = 100

        pParamType(1) = enuParamType.UDouble
        afParamDefault(1) = 30
        afOptMin(1) = 0
        afOptMax(1) = 30
        afOptStep(1) = 0
        afOptimize(1) = False
        afDispMin(1) = 5
        afDispMax(1) = 40

        pParamType(2) = enuParamType.UDouble
        afParamDefault(2) = 70
        afOptMin(2) = 0
        afOptMax(2) = 70
        afOptStep(2) = 0
        afOptimize(2) = False
        afDispMin(2) = 60
        afDispMax(2) = 95

        Call InitializeSystem(enuSystemClass.TimingSystem)
        Call InitializeDescription("Relative Strength Index Peaks", "RSI-P", sDescription)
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
            Return "a Relative Strength Index Peak"
        End Get

    End Property


    ' public override int WarmupPeriod
    ' Generically defined across all systems. return the first Maximum parameter.

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(0))
    End Function

    ' public override void CreateSignals
    ' Calcualte and place Signals into the COscSignals object

    Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)
        Dim lPeriods As Integer     'Period to generate the RSI over
        Dim afRSI() As Single       'Relative Strength Index array
        Dim lPeakThresh As Single 'Level once crossed the peak of the RSI is a signal
        Dim lTroughThresh As Single ' Level once crossed the trough of the RSI is a signal
        Dim nRecCount As Integer    ' Total records in sample
        Dim afDataPoints(3) As Single
        Dim asDataPoints(3) As String
        Dim fDPMin As Single        'Data Point Min
        Dim fDPMax As Single        'Data Point Max
        Dim iStartIndex As Integer
        Dim afMinArray() As Single
        Dim afMaxArray() As Single


        ' Assume all is ok with sending data
        lPeriods = CInt(mafParamValue(0))  'get the number of periods from the parameters
        ' Parameter 1 (Low Level, default 30) becomes fLevel1, the buy level. Parameter 2 (High
        ' Level, default 70) becomes fLevel2, the sell level.
        lPeakThresh = mafParamValue(1)
        lTroughThresh = mafParamValue(2)
        nRecCount = lEndRec - lStartRec + 1


        ' Sufficient data to produce some output.
        If nRecCount <= 0 Or lPeriods < 1 Or nRecCount <= lPeriods Then Exit Sub
        If oIndicators.indRelStrengthIndex(lStartRec, nRecCount, oDP.ArrClose, lPeriods, afRSI) = False Then Exit Sub

        ' Starting lPeriods records in skips the RSI warm-up. The first bar of the range only
        ' seeds the previous value and can never signal.
        Call GenerateSignalsRSIP(lStartRec + lPeriods, lEndRec, lPeakThresh, lTroughThresh, afRSI, oSignals)

        If bPlot = True Then
            'Plot stuff.
            ' price high and price low plotted
            ReDim afMinArray(lEndRec)
            ReDim afMaxArray(lEndRec)
            Dim i As Integer
            For i = lStartRec To lEndRec
                afMaxArray(i) = 100
            Next
            afMinArray = oIndicators.indMinArray(lStartRec, nRecCount, afMinArray, afRSI)
            afMaxArray = oIndicators.indMaxArray(lStartRec, nRecCount, afMaxArray, afRSI)
            iStartIndex = modSystemSignals.GetStartIndex(afRSI)

            fDPMin = oIndicators.indMin(lStartRec + iStartIndex, nRecCount - iStartIndex, afRSI)
            fDPMax = oIndicators.indMax(lStartRec, nRecCount, afRSI)

            If fDPMin = fDPMax Then 'System yields virtually flat line ...
                fDPMin -= 1
                fDPMax += 1
            End If

            ' The two threshold levels are drawn with their own values as labels, e.g. 30 and 70.
            afDataPoints(0) = lPeakThresh
            asDataPoints(0) = CStr(lPeakThresh)
            afDataPoints(1) = lTroughThresh
            asDataPoints(1) = CStr(lTroughThresh)
            oPlot.PlotFullScaleCustom(CShort(2), afDataPoints, asDataPoints, afMinArray, afMaxArray, False, oPlot.Palette(enuPCDPalette.Indicator))
            oPlot.PlotFullIndicator(lStartRec + iStartIndex, lEndRec, afRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), afMinArray, afMaxArray)
            ' Plot Signals
            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afMinArray, afMaxArray)
        End If


    End Sub

    ''' <summary>
    ''' Walks the RSI once. A crossing below fLevel1 arms a buy and a crossing above fLevel2 arms a
    ''' short. Each signal arms the opposite side at once, so long and short alternate; repeating
    ''' the same side needs a fresh crossing. Crossings use strict comparisons, so a path that lands
    ''' exactly on a level never crosses it: 31, 30, 29 against a level of 30 arms nothing.
    ''' </summary>
    Private Shared Sub GenerateSignalsRSIP(lStartRec As Integer, lEndRec As Integer, fLevel1 As Single, ByRef fLevel2 As Single, ByRef afDest() As Single, oSignals As CSignalsBase)

        Dim fLastPoint As Single      'Last data point
        Dim iLastSignal As Integer    'Last trade 0=No Position;  1=Long;  2=Short
        Dim bLastPointPastThresh As Boolean
        Dim bLastPointPastThresh2 As Boolean

        Dim bSignalOccurred As Boolean 'True if a signal was generated on the current bar
        Dim bPreviousBar As Boolean    'True if a signal was generated on the previous bar
        Dim bFirstFlip As Boolean

        ' Until the first crossing in either direction, bFirstFlip lets a crossing arm with no
        ' prior signal. After that, a crossing below fLevel1 re-arms only after a long, and one
        ' above fLevel2 only after a short.
        bFirstFlip = True
        bLastPointPastThresh = False
        bLastPointPastThresh2 = False
        For i As Integer = lStartRec To lEndRec
            If i = lStartRec Then
                fLastPoint = afDest(i)
                Continue For
            End If

            ' Example with levels 30 and 70: RSI 35 then 28 arms the buy. Then 25, 27 fires it on
            ' the 27 bar, because the previous value 25 is below 30 and the RSI rose.
            If Not bPreviousBar AndAlso bLastPointPastThresh = True AndAlso fLastPoint < fLevel1 AndAlso afDest(i) > fLastPoint Then
                'below fLevel1 and turning up
                bSignalOccurred = True
                'Buy
                oSignals.AddSignalToPlot(enuSignals.PositionLong, i, (afDest(i)), enuPCDChartZone.Price)

                iLastSignal = 1 'long
                bLastPointPastThresh = False
                bLastPointPastThresh2 = True

            ElseIf Not bPreviousBar AndAlso bLastPointPastThresh2 = True AndAlso fLastPoint > fLevel2 AndAlso afDest(i) < fLastPoint Then
                'above fLevel2 and turning down
                bSignalOccurred = True
                'Short
                oSignals.AddSignalToPlot(enuSignals.PositionShort, i, (afDest(i)), enuPCDChartZone.Price)

                iLastSignal = 2 'short
                bLastPointPastThresh = True
                bLastPointPastThresh2 = False

            ElseIf fLastPoint > fLevel1 And afDest(i) < fLevel1 Then
                'you just crossed below fLevel1
                If iLastSignal = 1 OrElse bFirstFlip = True Then
                    iLastSignal = 0 ' Flat
                    bLastPointPastThresh = True
                    bFirstFlip = False
                End If

            ElseIf fLastPoint < fLevel2 And afDest(i) > fLevel2 Then
                'you just crossed above fLevel2

                If iLastSignal = 2 OrElse bFirstFlip = True Then
                    iLastSignal = 0 ' Flat
                    bLastPointPastThresh2 = True
                    bFirstFlip = False
                End If

            End If

            ' A signal blocks any signal on the very next bar. The block clears after that one
            ' bar, so signals are always at least two bars apart.
            If bSignalOccurred = True Then
                bPreviousBar = True
                bSignalOccurred = False
            ElseIf bPreviousBar = True Then
                bPreviousBar = False
            End If


            fLastPoint = afDest(i)

        Next i

    End Sub


End Class
