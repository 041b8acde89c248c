' Builds a trendline-break trading system whose base indicator is a moving average picked at run
' time from five kinds. The constructor merges several groups into one parameter list: the simple
' moving average's parameters, the trendline pattern's user parameters, the system's slope
' parameters and one extra Type enumeration. It then overrides several ranges and defaults.
' CreateSignals and CreatePlot follow one path: they write parameters back to the elements and
' read the bar count from the simple average. Next they compute the selected average on close
' prices and copy parameters to that indicator. Last they run, slope-filter and record the
' trendline signals, and CreatePlot also draws the indicator and the signals.
Imports System.Drawing

Imports CallaRo
Imports GartaRa

Public Class CSystemMATLB
    Inherits CSystemBase

    ''' <summary>
    ''' Member order matches the values 0 to 4 offered for the Type parameter, so a stored value of
    ''' 1 casts to enuSimple; reordering the members would change which average a saved value
    ''' selects.
    ''' </summary>
    Public Enum enuMAType
        enuExponential
        enuSimple
        enuTriangular
        enuWeighted
        enuZeroLagExponential
    End Enum

    ''' <summary>
    ''' Set to the total parameter count minus the system's own count, which in this class still
    ''' includes the extra Type slot; the methods below compute the slope indexes from the element
    ''' counts instead.
    ''' </summary>
    Private mnSystemParms As Integer
    Private mnSystemLines As Integer

    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer
    ''' <summary>
    ''' Passed in this order to PrepTLBParms together with the system counts; from -5 to 5 in steps
    ''' of 1 there are eleven values.
    ''' </summary>
    Const mfCENTER_VALUE As Single = 0
    Const mfLOWEST_VALUE As Single = -5
    Const mfHIGHEST_VALUE As Single = 5
    Const mfINCREMENT_VALUE As Single = 1
    Const mfSHORT_ABOVE As Single = 0
    Const mfLONG_BELOW As Single = 0

    ''' <summary>
    ''' moInd, the simple average, always defines the parameter layout and the bar count, while
    ''' CreateSignals and CreatePlot pick one of these five objects for signals and plotting.
    ''' </summary>
    Private moInd As New CSimpleMovAvg
    Private moIndExp As New CExpMovAvg
    Private moIndTriangular As New CTriangularMovingAverage
    Private moIndWeighted As New CWeightedMovAvg
    Private moIndZeroLag As New CZeroLagExpMovAvg
    Private moTrendlines As New CPatternTrendlines

    Public Sub New()
        MyBase.New()

        'indicator definable parameters to be overridden by system
        Dim lNumParms As Integer
        Dim lNumLines As Integer
        Dim tParms As modTLBSystemUtils.structParms
        Dim tLines As modTLBSystemUtils.structLines

        ' Must run before the totals below, since mnNumSystemParms and mnNumSystemLines are passed
        ' here and then added into lNumParms and lNumLines.
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, tParms, tLines)
        OverrideEditableParameters(moTrendlines)

        ' The trailing + 1 reserves the last slot, lNumParms - 1, for the Type enumeration; with 1
        ' indicator parameter, 4 trendline user parameters and 2 system parameters there would be
        ' 8 slots, with Type at index 7.
        lNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms + 1
        lNumLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines

        Dim msParmNames(lNumParms - 1) As String
        Dim meParmType(lNumParms - 1) As enuParamType
        Dim mfParmValue(lNumParms - 1) As Single
        Dim mfParmLow(lNumParms - 1) As Single
        Dim mfParmHigh(lNumParms - 1) As Single
        Dim mbParmRecalc(lNumParms - 1) As Boolean
        Dim mbParmOptimize(lNumParms - 1) As Boolean
        Dim mfParmIncrement(lNumParms - 1) As Single

        Dim masParmEnumeratedStrings(lNumParms - 1)() As String
        Dim manParmEnumeratedValues(lNumParms - 1)() As Integer
        Dim manParmPrecision(lNumParms - 1) As Integer

        Dim msLineName(lNumLines - 1) As String
        Dim manLineColor(lNumLines - 1) As Color
        Dim manLineStyle(lNumLines - 1) As enuLineStyle

        ' Position i pairs display string i with stored value i, and both follow the enuMAType
        ' member order.
        Dim lsParmEnumeratedStrings(4) As String
        Dim lanParmEnumeratedValues(4) As Integer

        lsParmEnumeratedStrings(0) = "Exponential"
        lsParmEnumeratedStrings(1) = "Simple"
        lsParmEnumeratedStrings(2) = "Triangular"
        lsParmEnumeratedStrings(3) = "Weighted"
        lsParmEnumeratedStrings(4) = "Zero Lag Exponential"

        lanParmEnumeratedValues(0) = 0
        lanParmEnumeratedValues(1) = 1
        lanParmEnumeratedValues(2) = 2
        lanParmEnumeratedValues(3) = 3
        lanParmEnumeratedValues(4) = 4

        ' Only the Type slot gets its precision, strings and values set here; the other slots are
        ' passed to LoadParameters as they stand.
        manParmPrecision(lNumParms - 1) = 5


        masParmEnumeratedStrings(lNumParms - 1) = lsParmEnumeratedStrings
        manParmEnumeratedValues(lNumParms - 1) = lanParmEnumeratedValues

        mnSystemParms = lNumParms - mnNumSystemParms
        mnSystemLines = lNumLines - mnNumSystemLines

        'load parameters from elements
        LoadParameters(moInd, moTrendlines, lNumParms, msParmNames, meParmType, mfParmValue, mfParmLow, mfParmHigh, mbParmRecalc, mbParmOptimize, mfParmIncrement, masParmEnumeratedStrings, manParmEnumeratedValues, manParmPrecision, tParms)

        'load lines from elements
        LoadLines(moInd, moTrendlines, lNumLines, msLineName, manLineColor, manLineStyle, tLines)

        'now the system's own parameters
        msParmNames(lNumParms - 1) = "Type"
        meParmType(lNumParms - 1) = enuParamType.Enumeration
        mbParmRecalc(lNumParms - 1) = False

        ' These fixed indexes 0 to 4 rely on the layout LoadParameters produces and come after it,
        ' so they take precedence for these slots; index 0 runs from 6 to 38 in steps of 4, which
        ' from the low end visits 6, 10, ..., 38, nine values.
        mfParmLow(0) = 6
        mfParmLow(1) = 1
        mfParmLow(2) = 2
        mfParmLow(3) = 0
        mfParmLow(4) = -1
        ' A Type range of 0 to 4 with an increment of 1 covers exactly the five enumerated values.
        mfParmLow(lNumParms - 1) = 0

        mfParmHigh(0) = 38
        mfParmHigh(1) = 7
        mfParmHigh(2) = 4
        mfParmHigh(3) = 1
        mfParmHigh(4) = 0
        mfParmHigh(lNumParms - 1) = 4

        mfParmValue(0) = 20
        mfParmValue(1) = 7
        mfParmValue(2) = 2
        mfParmValue(3) = 0
        mfParmValue(4) = 0
        ' A default Type of 1 selects enuSimple.
        mfParmValue(lNumParms - 1) = 1

        ' Only index 0 is marked for optimization; the Type choice and indexes 1 to 4 keep the
        ' values set here.
        mbParmOptimize(0) = True
        mbParmOptimize(1) = False
        mbParmOptimize(2) = False
        mbParmOptimize(3) = False
        mbParmOptimize(4) = False
        mbParmOptimize(lNumParms - 1) = False

        mfParmIncrement(0) = 4
        mfParmIncrement(1) = 1
        mfParmIncrement(2) = 1
        mfParmIncrement(3) = 0.05
        mfParmIncrement(4) = 0.05
        mfParmIncrement(lNumParms - 1) = 1

        ' Name and description combine the moving-average prefix with the trendline pattern's own
        ' name and description.
        InitializeDescription("MA-" + moTrendlines.Name, "MA-TLB", "Moving Average - " + moTrendlines.Description)

        'and initialize the arrays
        InitializeParameters(lNumParms, msParmNames, meParmType, mfParmValue)
        ' These registrations run only after every array above is complete, because they receive
        ' the finished arrays.
        InitializeDisplaySettings(lNumLines, msLineName, manLineColor, manLineStyle, Nothing)
        InitializeParameterDisplaySettings(mfParmLow, mfParmHigh, mbParmRecalc, manParmPrecision, manParmEnumeratedValues, masParmEnumeratedStrings)
        InitializeOptimization(mfParmLow, mfParmHigh, mfParmIncrement, mbParmOptimize)
    End Sub
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim anBars As Integer
        Dim fSlopeL As Single
        Dim fSlopeS As Single
        Dim afIndi() As Single
        Dim oInd As CIndicatorBase
        Dim aoPattern() As CPatternBase.TypePatternResult

        ' Runs before moInd.ParameterValue(0) is read, so the bar count is taken after this
        ' write-back.
        Call WriteParametersBack(Me, moInd, moTrendlines)

        anBars = moInd.ParameterValue(0)
        ' The two slope limits sit just past the indicator and trendline parameters, while Type is
        ' the last slot and is read through mnNumParameters - 1.
        fSlopeL = ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + 0)
        fSlopeS = ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + 1)

        ' Each branch picks the indicator object and fills afIndi over all records from close
        ' prices with the same bar count; a failed calculation or an unknown Type value leaves
        ' without producing signals.
        Select Case CType(ParameterValue(mnNumParameters - 1), enuMAType)
            Case enuMAType.enuExponential
                oInd = moIndExp
                If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case enuMAType.enuSimple
                oInd = moInd
                If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case enuMAType.enuTriangular
                oInd = moIndTriangular
                If Not oIndicators.indTriangularMovingAverage(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case enuMAType.enuWeighted
                oInd = moIndWeighted
                If Not oIndicators.indWeightedMovAvg(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case enuMAType.enuZeroLagExponential
                oInd = moIndZeroLag
                If Not oIndicators.indZeroLagExponentialMovingAverage(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case Else
                Exit Sub
        End Select

        ' Repeats the write-back with the selected indicator in place of moInd before RunSignals
        ' receives it.
        Call WriteParametersBack(Me, oInd, moTrendlines)

        ' Signals are generated only for nStartRec to nEndRec, even though afIndi spans all
        ' records; Nothing and False pass no plot object.
        aoPattern = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, oInd, afIndi)

        'slope checks on non-trendline parameters
        aoPattern = FilterSignalsBySlope(nStartRec, nEndRec, fSlopeL, fSlopeS, fSlopeL, oIndicators, oDP, afIndi, aoPattern)

        ' Records the slope-filtered patterns rather than the raw RunSignals output, since
        ' aoPattern was reassigned by the filter.
        Call RecordSignals(aoPattern, oDP, oSignals, afIndi)

    End Sub
    ''' <summary>
    ''' Takes the CreateSignals path over the full range 0 to NumRec - 1, also writing line settings
    ''' back, and then draws the chosen average, the trendlines and the signals.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim afIndi() As Single
        Dim aoPattern() As CPatternBase.TypePatternResult
        Dim bPIVOT_PLOT As Boolean = True
        Dim BPIVOT_RESULTS_PLOT As Boolean = False

        Call WriteParametersBack(Me, moInd, moTrendlines)
        Call WriteLinesBack(Me, moInd, moTrendlines)

        Dim fSlopeL As Single
        Dim fSlopeS As Single
        Dim oInd As CIndicatorBase
        Dim anBars As Integer

        anBars = moInd.ParameterValue(0)
        fSlopeL = ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + 0)
        fSlopeS = ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + 1)

        ' Exits before any calculation when the bar count is outside 1 to NumRec, so 20 bars with
        ' 15 records draws nothing; with NumRec 0 any positive bar count already exits here, and
        ' the next check covers an empty series anyway.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub
        If oDP.NumRec <= 0 Then Exit Sub

        Select Case CType(ParameterValue(mnNumParameters - 1), enuMAType)
            Case enuMAType.enuExponential
                oInd = moIndExp
                If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case enuMAType.enuSimple
                oInd = moInd
                If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case enuMAType.enuTriangular
                oInd = moIndTriangular
                If Not oIndicators.indTriangularMovingAverage(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case enuMAType.enuWeighted
                oInd = moIndWeighted
                If Not oIndicators.indWeightedMovAvg(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case enuMAType.enuZeroLagExponential
                oInd = moIndZeroLag
                If Not oIndicators.indZeroLagExponentialMovingAverage(0, oDP.NumRec, oDP.ArrClose, anBars, afIndi) Then Exit Sub
            Case Else
                Exit Sub
        End Select

        Call WriteParametersBack(Me, oInd, moTrendlines)
        Call WriteLinesBack(Me, oInd, moTrendlines)

        ' Passes oPlot and True where CreateSignals passes Nothing and False.
        aoPattern = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, oInd, afIndi)

        'slope checks on non-trendline parameters
        aoPattern = FilterSignalsBySlope(0, oDP.NumRec - 1, fSlopeL, fSlopeS, fSlopeL, oIndicators, oDP, afIndi, aoPattern)

        ' CreatePlot records signals too, over the whole record range, before drawing anything.
        Call RecordSignals(aoPattern, oDP, oSignals, afIndi)

        'plot indicator
        oInd.Plot(oDP, oIndicators, oPlot, Nothing)

        'plot trendlines and signals
        Call PlotSignals(aoPattern, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, oInd, afIndi, Nothing, Nothing, True)

    End Sub

End Class
