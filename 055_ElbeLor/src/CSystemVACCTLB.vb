' Builds a trendline-break trading system on a volume accumulation indicator computed from open,
' high, low, close and volume. The constructor merges the indicator's parameters, the trendline
' pattern's user parameters and the system's slope parameters into one list, widens the ranges of
' the first three slots and registers everything with the base class. CreateSignals and CreatePlot
' both write parameters back, compute the indicator over all records, run the trendline signals,
' filter them by the slope limits and record them. CreatePlot works over the whole series and also
' draws the indicator, the signals and the trendlines.
Imports System.Drawing

Imports GartaRa
Imports CallaRo

Public Class CSystemVACCTLB
    Inherits CSystemBase

    ''' <summary>
    ''' Start index of the system's own parameters, equal to the indicator plus trendline parameter
    ''' counts; the slope limits are read at this index and the next.
    ''' </summary>
    Private mnSystemParms As Integer
    Private mnSystemLines As Integer

    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer
    ''' <summary>
    ''' Passed in this order to PrepTLBParms; from -2 to 2 in steps of 1 allows five values.
    ''' </summary>
    Const mfLOWEST_VALUE As Single = -2
    Const mfCENTER_VALUE As Single = 0
    Const mfHIGHEST_VALUE As Single = 2
    Const mfINCREMENT_VALUE As Single = 1
    Const mfSHORT_ABOVE As Single = 0
    Const mfLONG_BELOW As Single = 0

    Private moInd As New CVolAccumulation
    Private moTrendlines As New CPatternTrendlines

    Public Sub New()
        MyBase.New()

        'indicator definable parameters to be overridden by system
        Dim lNumParms As Integer
        Dim lNumLines As Integer
        Dim tParms As modTLBSystemUtils.structParms
        Dim tLines As modTLBSystemUtils.structLines

        ' Must run before the totals below, which add mnNumSystemParms and mnNumSystemLines.
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, tParms, tLines)
        Call OverrideEditableParameters(moTrendlines)

        ' No extra slot is added here, so the system parameters occupy the last mnNumSystemParms
        ' positions.
        lNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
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

        mnSystemParms = lNumParms - mnNumSystemParms
        mnSystemLines = lNumLines - mnNumSystemLines

        'load parameters from elements
        Call LoadParameters(moInd, moTrendlines, lNumParms, msParmNames, meParmType, mfParmValue, mfParmLow, mfParmHigh, mbParmRecalc, mbParmOptimize, mfParmIncrement, masParmEnumeratedStrings, manParmEnumeratedValues, manParmPrecision, tParms)

        'load lines from elements
        Call LoadLines(moInd, moTrendlines, lNumLines, msLineName, manLineColor, manLineStyle, tLines)

        'now the system's own parameters
        mfParmLow(0) = 1
        mfParmLow(1) = 1
        mfParmLow(2) = 1

        ' Indexes 0 to 2 all range from 1 to 100 in steps of 4, which gives 1, 5, 9, ..., 97,
        ' twenty-five values; their defaults, names and optimize flags stay as passed through
        ' LoadParameters.
        mfParmHigh(0) = 100
        mfParmHigh(1) = 100
        mfParmHigh(2) = 100

        mfParmIncrement(0) = 4
        mfParmIncrement(1) = 4
        mfParmIncrement(2) = 4

        ' Falls back to the indicator's Name when its Description is empty, which gives the name,
        ' then " - ", then the trendline description.
        InitializeDescription(moInd.Name + "-" + moTrendlines.Name, "VACC-TLB", CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) + " - " + moTrendlines.Description)

        'and initialize the arrays
        Call InitializeParameters(lNumParms, msParmNames, meParmType, mfParmValue)
        ' These registrations run last because they receive the arrays completed above.
        Call InitializeDisplaySettings(lNumLines, msLineName, manLineColor, manLineStyle, Nothing)
        Call InitializeParameterDisplaySettings(mfParmLow, mfParmHigh, mbParmRecalc, manParmPrecision, manParmEnumeratedValues, masParmEnumeratedStrings)
        Call InitializeOptimization(mfParmLow, mfParmHigh, mfParmIncrement, mbParmOptimize)
    End Sub
    ''' <summary>
    ''' Generates signals without drawing, since oPlot is Nothing and bPlot is False when passed to
    ''' RunSignals.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim bPIVOT_PLOT As Boolean = False
        Dim nCan As Boolean

        Dim anBars As Integer

        Dim fSlopeL As Single
        Dim fSlopeS As Single
        ' fOB of 0 and bDirDepends of True are passed to FilterSignals alongside the slope limits.
        Dim fOB As Single = 0.0!
        Dim bDirDepends As Boolean = True

        Dim afIndi() As Single

        Dim aoPattern() As CPatternBase.TypePatternResult
        Dim oPlot As CSystemPlotBase = Nothing
        Dim bPlot As Boolean = False

        'set indi and trendlines settings
        Call WriteParametersBack(Me, moInd, moTrendlines)

        ' The bar count is read from the indicator after the write-back, and the slopes come from
        ' the first two system slots.
        anBars = moInd.ParameterValue(0)
        fSlopeL = ParameterValue(mnSystemParms + 0)
        fSlopeS = ParameterValue(mnSystemParms + 1)

        ' The indicator spans all records, not just nStartRec to nEndRec; nCan gates everything
        ' after, so a failed calculation records no signals.
        nCan = oIndicators.indVolAccumulation(0, oDP.NumRec, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, anBars, 0, afIndi)

        If nCan Then
            'generate and filter signals
            aoPattern = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, bPlot, moTrendlines, moInd, afIndi)

            'slope checks on non-trendline parameters
            aoPattern = FilterSignals(nStartRec, nEndRec, fSlopeL, fSlopeS, fOB, bDirDepends, oDP, afIndi, aoPattern)

            'record signals for this indicator
            Call RecordSignals(aoPattern, oDP, oSignals, afIndi)
        End If

    End Sub
    ''' <summary>
    ''' Same path as CreateSignals over records 0 to NumRec - 1, also writing line settings back and
    ''' then drawing the indicator, signals and trendlines.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim nCan As Boolean

        Dim afIndi() As Single
        Dim afSignalScore() As Single
        Dim afSignalIndi() As Single
        Dim aoPattern() As CPatternBase.TypePatternResult

        Dim bDirDepends As Boolean = True
        Dim BPIVOT_RESULTS_PLOT As Boolean = False

        Dim fSlopeL As Single
        Dim fSlopeS As Single

        Dim anBars As Integer
        Dim nStartRec As Integer = 0
        ' Computed before the guards below; with NumRec 0 it would be -1, but the method exits
        ' before it is used.
        Dim nEndRec As Integer = oDP.NumRec - 1
        Dim bPlotPivots As Boolean = True

        Dim fOB As Single = 0.0!

        'set indi and trendlines settings
        Call WriteParametersBack(Me, moInd, moTrendlines)
        Call WriteLinesBack(Me, moInd, moTrendlines)

        anBars = moInd.ParameterValue(0)
        fSlopeL = ParameterValue(mnSystemParms + 0)
        fSlopeS = ParameterValue(mnSystemParms + 1)

        ' Exits when the bar count is outside 1 to NumRec, so 14 bars with 10 records draws
        ' nothing.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub
        If oDP.NumRec <= 0 Then Exit Sub

        nCan = oIndicators.indVolAccumulation(0, oDP.NumRec, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, anBars, 0, afIndi)

        If nCan Then
            'generate and filter signals
            afSignalScore = afIndi
            ' afSignalScore and afSignalIndi refer to the same array as afIndi, because assigning
            ' an array copies the reference, not the elements.
            afSignalIndi = afIndi
            ' Passes the plot object and True where CreateSignals passes Nothing and False.
            aoPattern = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, bPlotPivots, moTrendlines, moInd, afIndi)

            'slope checks on non-trendline parameters
            aoPattern = FilterSignals(nStartRec, nEndRec, fSlopeL, fSlopeS, fOB, bDirDepends, oDP, afIndi, aoPattern)

            'record signals for this indicator
            Call RecordSignals(aoPattern, oDP, oSignals, afIndi)

            'write out info for this plot
            Call moInd.Plot(oDP, oIndicators, oPlot, Nothing)

            'plot all system signals, trendlines
            Call PlotSignals(aoPattern, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afIndi, afSignalScore, afSignalIndi, False)

            If BPIVOT_RESULTS_PLOT Then
                Call PlotPivots(afIndi, _
                            CType(moTrendlines.ParameterValue(0), CTrendline.enuPivotTerms), _
                            mnSystemLines, mnSystemLines, _
                            oPlot, oDP, manLineColor, manLineStyle, manLineWidth, _
                            afSignalScore, _
                            afSignalIndi, _
                            oIndicators)
            End If
        End If
    End Sub
End Class
