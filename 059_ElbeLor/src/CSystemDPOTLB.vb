' Builds a signal system that applies a trendline pattern to the detrended price oscillator,
' computed from closing prices, and records the patterns FilterSignals keeps for a short and a
' long trigger. The constructor sets defaults and ranges in one flat parameter list ordered as
' oscillator, trendline user and system parameters. Each signal or plot call first pushes the
' stored parameters into moInd and moTrendlines. It then computes the oscillator over all records
' and passes it through RunSignals, FilterSignals and RecordSignals; CreatePlot also draws the
' oscillator and the signals.
Option Strict Off
Option Explicit On

Imports CallaRo

Public Class CSystemDPOTLB
    Inherits CSystemBase

    ''' <summary>
    ''' Start of the system block in the parameter list; both signal and plot calls read the short
    ''' trigger here and the long trigger one slot later.
    ''' </summary>
    Dim mnSystemParms As Integer
    Dim mnSystemLines As Integer

    Dim mnNumSystemParms As Integer
    Dim mnNumSystemLines As Integer

    'define the constants
    Const mfCENTER_VALUE As Single = 0
    ''' <summary>
    ''' Trigger ranges: short from 0 up to 5, long from -5 up to 0, stepping by 1; both default to
    ''' the center value 0.
    ''' </summary>
    Const mfLOWEST_VALUE As Single = -5
    Const mfHIGHEST_VALUE As Single = 5
    Const mfINCREMENT_VALUE As Single = 1
    Const mfSHORT_ABOVE As Single = 0
    Const mfLONG_BELOW As Single = 0

    Dim moInd As GartaRa.CDetrendedPriceOscillator = New GartaRa.CDetrendedPriceOscillator
    Dim moTrendlines As CPatternTrendlines = New CPatternTrendlines


    Public Sub New()
        Dim nNumParms As Integer
        Dim nNumSystemLines As Integer

        'create the parms and lines
        Dim oParms As modTLBSystemUtils.structParms
        Dim oLines As modTLBSystemUtils.structLines

        ' Runs before any array is sized, since the system counts and structures it fills set
        ' every length and the system-block index.
        Call PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, oParms, oLines)

        Call OverrideEditableParameters(moTrendlines)

        nNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
        Dim sParmNames(0 To nNumParms - 1) As String
        Dim oParamTypes(0 To nNumParms - 1) As enuParamType
        Dim afParamValues(0 To nNumParms - 1) As Single
        Dim afMinValues(0 To nNumParms - 1) As Single
        Dim afMaxValues(0 To nNumParms - 1) As Single
        Dim abOptimized(0 To nNumParms - 1) As Boolean
        Dim abOptimize(0 To nNumParms - 1) As Boolean
        Dim afIncrementValues(0 To nNumParms - 1) As Single
        Dim asItemList(0 To nNumParms - 1)() As String
        Dim anItemData(0 To nNumParms - 1)() As Integer
        Dim anLinkedParms(0 To nNumParms - 1) As Integer

        nNumSystemLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines
        Dim sLineDescriptions(0 To nNumSystemLines - 1) As String
        Dim oLineColors(0 To nNumSystemLines - 1) As System.Drawing.Color
        Dim oLineStyles(0 To nNumSystemLines - 1) As enuLineStyle
        Dim anLineWidths() As Short

        ' The system parameters sit at the end: with 5 parameters of which 2 belong to the system,
        ' the short trigger is slot 3.
        mnSystemParms = nNumParms - mnNumSystemParms
        mnSystemLines = nNumSystemLines - mnNumSystemLines

        'load the system parameters and lines from the indicator and pattern
        Call LoadParameters(moInd, moTrendlines, nNumParms, sParmNames, oParamTypes, afParamValues, afMinValues, afMaxValues, abOptimized, abOptimize, afIncrementValues, asItemList, anItemData, anLinkedParms, oParms)
        Call LoadLines(moInd, moTrendlines, nNumSystemLines, sLineDescriptions, oLineColors, oLineStyles, oLines)

        ' Slot 0 is the oscillator period; slots 3 and 4 get the trigger ranges, which agree with
        ' mnSystemParms only when the oscillator and trendline contribute three parameters between
        ' them.
        afMinValues(0) = 6
        afMinValues(1) = 1
        afMinValues(2) = 2

        afMinValues(3) = mfCENTER_VALUE
        afMinValues(4) = mfLOWEST_VALUE

        afMaxValues(0) = 38
        afMaxValues(1) = 7
        afMaxValues(2) = 4

        afMaxValues(3) = mfHIGHEST_VALUE
        afMaxValues(4) = mfCENTER_VALUE

        ' The oscillator period defaults to 20, and both triggers default to 0.
        afParamValues(0) = 20
        afParamValues(1) = 7
        afParamValues(2) = 2

        afParamValues(3) = mfSHORT_ABOVE
        afParamValues(4) = mfLONG_BELOW

        abOptimize(0) = True
        abOptimize(1) = False
        abOptimize(2) = False
        abOptimize(3) = False
        abOptimize(4) = False

        ' Only slot 0 is optimized; with step 4 it takes 6, 10, 14 up to 38, nine periods.
        afIncrementValues(0) = 4
        afIncrementValues(1) = 1
        afIncrementValues(2) = 1
        afIncrementValues(3) = mfINCREMENT_VALUE
        afIncrementValues(4) = mfINCREMENT_VALUE

        Dim sDescription As String = moInd.Name & "-" & moTrendlines.Name
        Dim sSystemName As String = "DPO-TLB"
        Dim sDisplayDescription As String = CStr(IIf((moInd.Description = ""), moInd.Name, moInd.Description)) & " - " & moTrendlines.Description
        Call InitializeDescription(sDescription, sSystemName, sDisplayDescription)
        Call InitializeParameters(nNumParms, sParmNames, oParamTypes, afParamValues)
        Call InitializeDisplaySettings(nNumSystemLines, sLineDescriptions, oLineColors, oLineStyles, anLineWidths)
        Call InitializeParameterDisplaySettings(afMinValues, afMaxValues, abOptimized, anLinkedParms, anItemData, asItemList)
        Call InitializeOptimization(afMinValues, afMaxValues, afIncrementValues, abOptimize)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim bPlotPivots As Boolean = False

        Dim afData() As Single
        Dim aoPatterns() As CPatternBase.TypePatternResult

        ' Must precede reading moInd.ParameterValue(0), so the period given to the oscillator is
        ' the one this call leaves on moInd.
        Call WriteParametersBack(Me, moInd, moTrendlines)

        Dim fIndShortParam As Integer = moInd.ParameterValue(0)
        Dim fShortEnterTrigger As Single = ParameterValue(mnSystemParms + 0)
        Dim fLongEnterTrigger As Single = ParameterValue(mnSystemParms + 1)

        Dim bPlotCross As Boolean = True

        'calculate all data
        If oIndicators.indDetrendedPriceOscillator(0, oDP.NumRec, oDP.ArrClose, moInd.ParameterValue(0), afData) Then

            ' The oscillator uses closes only and spans every record; when it returns False no
            ' signals are recorded. RunSignals draws nothing here and handles only nStartRec to
            ' nEndRec.
            aoPatterns = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afData)

            ' RecordSignals receives only what FilterSignals keeps for the two triggers.
            aoPatterns = FilterSignals(nStartRec, nEndRec, fShortEnterTrigger, fLongEnterTrigger, 0, bPlotCross, oDP, afData, aoPatterns)

            Call RecordSignals(aoPatterns, oDP, oSignals, afData)
        End If
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim bPlotPivots As Boolean = False
        Dim bUsePivotsHere As Boolean = False

        Dim afData() As Single
        Dim aoPatterns() As CPatternBase.TypePatternResult

        'plotting variables
        Dim afHighs() As Single
        Dim afLows() As Single

        Call WriteParametersBack(Me, moInd, moTrendlines)
        Call WriteLinesBack(Me, moInd, moTrendlines)

        Dim fIndShortParam As Integer = moInd.ParameterValue(0)
        Dim fShortEnterTrigger As Single = ParameterValue(mnSystemParms + 0)
        Dim fLongEnterTrigger As Single = ParameterValue(mnSystemParms + 1)

        Dim bPlotCross As Boolean = True

        ' A period of 0 or less, or one larger than the record count (e.g. 20 with 15 records),
        ' ends the call.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub

        If oDP.NumRec > 0 Then
            'calculate all data
            If oIndicators.indDetrendedPriceOscillator(0, oDP.NumRec, oDP.ArrClose, moInd.ParameterValue(0), afData) Then

                'calculate the highs and lows 
                afHighs = afData
                ' afHighs and afLows are both the oscillator array itself, so PlotSignals gets the
                ' series as both bounds.
                afLows = afData

                ' Runs over all records, passing oPlot and True where CreateSignals passes Nothing
                ' and False.
                aoPatterns = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afData)

                aoPatterns = FilterSignals(0, oDP.NumRec - 1, fShortEnterTrigger, fLongEnterTrigger, 0, bPlotCross, oDP, afData, aoPatterns)

                Call RecordSignals(aoPatterns, oDP, oSignals, afData)

                'plot the system signals
                Call moInd.Plot(oDP, oIndicators, oPlot, Nothing)
                Call PlotSignals(aoPatterns, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afData, afHighs, afLows, bUsePivotsHere)
                If bPlotPivots Then Call PlotPivots(afData, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, afHighs, afLows, oIndicators)
            End If
        End If
    End Sub
End Class
