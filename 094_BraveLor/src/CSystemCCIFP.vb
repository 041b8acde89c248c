' Builds a signal system from the average of the 8-, 13- and 21-bar CCI values. The constructor
' registers one level parameter and one plotted series, and both CreateSignals and CreatePlot go
' through RunSignals. RunSignals computes the three CCIs; GenerateSignalsCCIFP then averages them
' into afAVG and runs a small state machine. That machine arms when the average crosses beyond
' -level or +level, and signals on the first bar the average turns back. The averaged array is
' handed back by reference, so the plot draws the same values the signals were taken from.
Imports System.Drawing
Imports CallaRo
Public Class CSystemCCIFP
    Inherits CallaRo.CSystemBase

    Public Sub New()

        Const pcscDESC As String = "The Fibonacci oscillator is an average oscillator, calculated by averaging the 8, " &
                        "13 and 21 period CCI oscillators to create one indicator.  The CCI-FP system " &
                        "generates buy and sell signals when the oscillator moves above and below a " &
                        "threshold and then reverses."
        Const pcsNAME As String = "Commodity Channel Index Fibonnaci Peaks"
        Const pcsCODE As String = "CCI-FP"

        Dim lNumSeries As Integer				' # of series to plot 
        Dim lNumParams As Integer				' # of modifiable parameters

        Dim lLevIndex As Integer					' array index for level parameter

        'NOTE that the constructor does not provide actual RUN parameter values!  Only GUI constraints and optimization constraints.
        Dim aclrSeries As Color()					'array of colors for plotting each series 
        Dim apstySeries As enuLineStyle()			'array of line styles for plotting each series
        Dim astrParamNames As String()			'array of parameter names
        Dim apmtParamTypes As enuParamType()		'array of parameter types
        Dim afParamValues As Single()			 	'array of parameter values
        Dim aflLineParamsMinValue As Single()		'array of minimum values for line params
        Dim aflLineParamsMaxValue As Single()		'array of maximum values for line params

        'these are optimization constraints and should be set only once later - ie: not parameter dependant
        Dim afMinParm As Single()				'array of minimum values for min/max optimization 
        Dim afMaxParm As Single()				'array of maximum values for min/max optimization
        Dim afIncrement As Single()				'array of increment values for min/max optimization
        Dim abOptimizeProperty As Boolean()		'array of optimization enabled flags


        Const pcsLEVEL As String = "Level"

        ' There is a single parameter, the symmetric level L: the lower threshold is -L and the
        ' upper one +L.
        lNumSeries = 1
        lNumParams = 1


        lLevIndex = 0

        ReDim aclrSeries(lNumSeries - 1)
        ReDim apstySeries(lNumSeries - 1)

        ReDim astrParamNames(lNumParams - 1)
        ' apmtParamTypes is allocated but left at the enum's zero value for the level.
        ReDim apmtParamTypes(lNumParams - 1)
        ReDim afParamValues(lNumParams - 1)

        ReDim afMinParm(lNumParams - 1)
        ReDim afMaxParm(lNumParams - 1)
        ReDim afIncrement(lNumParams - 1)
        ReDim abOptimizeProperty(lNumParams - 1)

        ReDim aflLineParamsMinValue(lNumParams - 1)
        ReDim aflLineParamsMaxValue(lNumParams - 1)

        aclrSeries(0) = Color.DarkGray
        astrParamNames(lLevIndex) = pcsLEVEL

        ' The default level is 80 with a display range of 50 to 95, while optimization, enabled
        ' here, tries 70, 80, 90 and 100.
        afParamValues(lLevIndex) = 80
        aflLineParamsMinValue(lLevIndex) = 50
        aflLineParamsMaxValue(lLevIndex) = 95

        afMinParm(lLevIndex) = 70
        afMaxParm(lLevIndex) = 100
        afIncrement(lLevIndex) = 10
        abOptimizeProperty(lLevIndex) = True

        InitializeSystem(enuSystemClass.nclsDIRECTIONAL)

        InitializeDescription(pcsNAME, pcsCODE, pcscDESC)

        InitializeDisplaySettings(lNumSeries, Nothing, aclrSeries, apstySeries, Nothing)

        InitializeParameters(lNumParams, astrParamNames, apmtParamTypes, afParamValues)

        InitializeParameterDisplaySettings(aflLineParamsMinValue, aflLineParamsMaxValue, Nothing, Nothing, Nothing, Nothing)

        InitializeOptimization(afMinParm, afMaxParm, afIncrement, abOptimizeProperty)

    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "a Commodity Channel Index Fibonacci Peak"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The warm-up is fixed and ignores afMaxParm, because the CCI periods are constants and
        ' the level does not change any lookback.
        WarmupPeriod = 46
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        ' The plot path always evaluates the whole data set, from record 0.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)
        Dim aflLevel1 As Single
        Dim aflLevel2 As Single
        Dim recs As Integer
        Dim nStartIndex As Integer

        Dim afData(4) As Single
        Dim astrLabel(4) As String
        Dim afSignalPriceMin As Single
        Dim afSignalPriceMax As Single

        Dim afCCI8() As Single
        Dim afCCI13() As Single
        Dim afCCI21() As Single
        Dim afAVG() As Single
        Const pnTOPPER_PERIOD As Integer = 21

        ' Example: L = 80 gives aflLevel1 = -80 and aflLevel2 = 80.
        aflLevel1 = mafParamValue(0) * -1
        aflLevel2 = mafParamValue(0)

        ' The range check below needs at least 2 * 21 = 42 records: with lStartRec at 0, lEndRec
        ' must be 41 or more, otherwise nothing is computed or drawn.
        recs = lEndRec - lStartRec + 1

        ' Chek range
        If recs <= 0 Or lStartRec + pnTOPPER_PERIOD * 2 - 1 > lEndRec Then Exit Sub

        ' CCI 8
        If Not oIndicators.indCCI(lStartRec, recs, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), 8, afCCI8) Then Exit Sub

        ' CCI 13
        If Not oIndicators.indCCI(lStartRec, lEndRec - lStartRec + 1, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), 13, afCCI13) Then Exit Sub

        ' CCI 21
        If Not oIndicators.indCCI(lStartRec, recs, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), pnTOPPER_PERIOD, afCCI21) Then Exit Sub

        ' Signals start at lStartRec + 41. afAVG is still Nothing here and is created inside
        ' GenerateSignalsCCIFP through its ByRef parameter, so the plotting below depends on this
        ' call running first.
        GenerateSignalsCCIFP(lStartRec + pnTOPPER_PERIOD * 2 - 1, lEndRec, aflLevel1, aflLevel2, afCCI8, afCCI13, afCCI21, afAVG, oSignals)

        If bPlot Then

            ' Count minimum index record
            nStartIndex = GetStartIndex(afAVG)

            'finding min max signal range
            afSignalPriceMin = oIndicators.indMin(lStartRec + nStartIndex, recs - nStartIndex, afAVG)
            ' The minimum skips the leading unfilled entries from nStartIndex onward, while the
            ' maximum scans the whole range.
            afSignalPriceMax = oIndicators.indMax(lStartRec, recs, afAVG)

            'setting indicator levels
            afData(0) = aflLevel1
            ' Five scale levels: the two thresholds with their values as labels, a zero line, and
            ' the unlabelled minimum and maximum of the average.
            astrLabel(0) = CStr(aflLevel1)
            afData(1) = 0
            astrLabel(1) = "0"
            afData(2) = aflLevel2
            astrLabel(2) = CStr(aflLevel2)
            afData(3) = afSignalPriceMin
            astrLabel(3) = ""
            afData(4) = afSignalPriceMax
            astrLabel(4) = ""

            'Draw lines
            oPlot.PlotFullScaleCustom(5, afData, astrLabel, afAVG, afAVG, True, oPlot.Palette(enuPCDPalette.npalINDICATOR))
            ' Drawing starts at the first valid average so the leading zeros are not plotted.
            oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afAVG, manLineColor(0), manLineStyle(0), manLineWidth(0), afAVG, afAVG)
            oPlot.PlotFullSignals(DirectCast(oSignals, CSignalsExBase), afAVG, afAVG)

        End If


    End Sub

    ''' <summary>
    ''' afDest1 to afDest3 are only read; afAvg is reallocated and filled here for the caller.
    ''' </summary>
    Private Shared Sub GenerateSignalsCCIFP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fLevel1 As Single, ByVal fLevel2 As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afAvg() As Single, ByVal oSignals As CallaRo.CSignalsBase)

        Dim fPrevAvgCci As Single
        Dim nTradeDir As Integer
        Dim lRecNum As Integer
        Dim bLookingLong As Boolean
        Dim bLookingShort As Boolean
        Dim bSignalledLastBar As Boolean
        Dim bJustSignalledEntry As Boolean
        Dim bFirstCross As Boolean = True

        bLookingLong = False
        bLookingShort = False
        nTradeDir = 0

        ' afAvg is sized to lEndRec for absolute indexing; entries before lStartRec stay 0.
        ReDim afAvg(lEndRec)
        For lRecNum = lStartRec To lEndRec
            afAvg(lRecNum) = (afDest1(lRecNum) + afDest2(lRecNum) + afDest3(lRecNum)) / 3
        Next

        lRecNum = lStartRec
        ' The first averaged bar only seeds the previous value; comparisons begin on the next bar.
        fPrevAvgCci = afAvg(lRecNum)

        For lRecNum = lStartRec + 1 To lEndRec

            ' Long entry: longs are armed, the previous average is below -L, and this bar is
            ' higher than the previous one (a turn up). Example with L = 80: if armed, the
            ' sequence -85, -90, -88 enters on the -88 bar. An entry immediately arms the opposite
            ' side.
            If Not bSignalledLastBar AndAlso bLookingLong AndAlso fPrevAvgCci < fLevel1 AndAlso afAvg(lRecNum) > fPrevAvgCci Then

                bJustSignalledEntry = True
                oSignals.AddSignalToPlot(enuSignals.nLongEntry, lRecNum, afAvg(lRecNum), enuPCDChartZone.nczINDICATOR)
                nTradeDir = 1
                bLookingLong = False
                bLookingShort = True

            ElseIf Not bSignalledLastBar AndAlso bLookingShort AndAlso fPrevAvgCci > fLevel2 AndAlso afAvg(lRecNum) < fPrevAvgCci Then

                bJustSignalledEntry = True
                oSignals.AddSignalToPlot(enuSignals.nShortEntry, lRecNum, afAvg(lRecNum), enuPCDChartZone.nczINDICATOR)
                nTradeDir = 2
                bLookingLong = True
                bLookingShort = False

            ElseIf fPrevAvgCci > fLevel1 AndAlso afAvg(lRecNum) < fLevel1 Then

                ' Crossing down through -L re-arms longs and resets nTradeDir only when the last
                ' entry was long or no crossing has been seen yet. After a short entry,
                ' bLookingLong is already set. The upper crossing mirrors this for shorts.
                If nTradeDir = 1 OrElse bFirstCross Then
                    nTradeDir = 0
                    bLookingLong = True
                    bFirstCross = False
                End If

            ElseIf fPrevAvgCci < fLevel2 AndAlso afAvg(lRecNum) > fLevel2 Then

                If nTradeDir = 2 OrElse bFirstCross Then
                    nTradeDir = 0
                    bLookingShort = True
                    bFirstCross = False
                End If

            End If

            ' After an entry, the following bar runs with bSignalledLastBar set, so no entry can
            ' fire there; the flag clears at the end of that bar.
            If bJustSignalledEntry Then
                bSignalledLastBar = True
                bJustSignalledEntry = False
            ElseIf bSignalledLastBar Then
                bSignalledLastBar = False
            End If

            ' The current average becomes the previous value for the next bar's turn and crossing
            ' tests.
            fPrevAvgCci = afAvg(lRecNum)

        Next

    End Sub

End Class
