' Builds a signal system that applies a trendline pattern to MACD computed from closing prices and
' records the patterns FilterSignals keeps for a short and a long trigger. The constructor orders
' its parameter list as MACD parameters, then trendline user parameters, then system parameters,
' and sets ranges and defaults by fixed index. CreateSignals and CreatePlot first write parameters
' back into moInd and moTrendlines, then compute MACD over all records and call RunSignals,
' FilterSignals and RecordSignals. CreatePlot also draws MACD, an exponential average of it, and
' the signals.
Option Strict Off
Option Explicit On

Imports CallaRo

Public Class CSystemMACDTLB
    Inherits CSystemBase

    ''' <summary>
    ''' Index where system parameters begin; the short trigger is read here and the long trigger at
    ''' the following index.
    ''' </summary>
    Dim mnSystemParms As Integer
    Dim mnSystemLines As Integer

    Dim mnNumSystemParms As Integer
    Dim mnNumSystemLines As Integer

    'define the constants
    Const mfLOWEST_VALUE As Single = -2
    Const mfCENTER_VALUE As Single = 0
    Const mfHIGHEST_VALUE As Single = 2
    Const mfINCREMENT_VALUE As Single = 1
    Const mfSHORT_ABOVE As Single = 0
    Const mfLONG_BELOW As Single = 0

    Dim moInd As GartaRa.CMACD = New GartaRa.CMACD
    Dim moTrendlines As CPatternTrendlines = New CPatternTrendlines


    Public Sub New()
        Dim nNumParms As Integer
        Dim nNumSystemLines As Integer

        'create the parms and lines
        Dim oParms As modTLBSystemUtils.structParms
        Dim oLines As modTLBSystemUtils.structLines

        ' Fills the system counts and structures that size every array below, so it has to run
        ' first.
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

        ' System parameters fill the tail: with 6 parameters and 2 system ones, mnSystemParms is
        ' 4, the short-trigger slot.
        mnSystemParms = nNumParms - mnNumSystemParms
        mnSystemLines = nNumSystemLines - mnNumSystemLines

        'load the system parameters and lines from the indicator and pattern
        Call LoadParameters(moInd, moTrendlines, nNumParms, sParmNames, oParamTypes, afParamValues, afMinValues, afMaxValues, abOptimized, abOptimize, afIncrementValues, asItemList, anItemData, anLinkedParms, oParms)
        Call LoadLines(moInd, moTrendlines, nNumSystemLines, sLineDescriptions, oLineColors, oLineStyles, oLines)

        ' Slots 0 and 1 are the short and long MACD parameters given to indMACD; slots 4 and 5 get
        ' the trigger ranges, matching mnSystemParms only when four parameters precede the system
        ' block.
        afMinValues(0) = 4
        afMinValues(1) = 18
        afMinValues(2) = 1
        afMinValues(3) = 2

        afMinValues(4) = mfCENTER_VALUE
        afMinValues(5) = mfLOWEST_VALUE

        afMaxValues(0) = 16
        afMaxValues(1) = 34
        afMaxValues(2) = 7
        afMaxValues(3) = 4

        ' Equals mfHIGHEST_VALUE, so the short trigger spans 0 to 2.
        afMaxValues(4) = 2
        afMaxValues(5) = mfCENTER_VALUE

        ' The MACD parameters default to 12 and 26, and slot 2 defaults to its maximum, 7.
        afParamValues(0) = 12
        afParamValues(1) = 26
        afParamValues(2) = 7

        afParamValues(3) = 2
        afParamValues(4) = mfSHORT_ABOVE
        afParamValues(5) = mfLONG_BELOW

        ' Both MACD parameters are optimized with step 4: the first takes 4, 8, 12, 16 and the
        ' second 18, 22, 26, 30, 34.
        abOptimize(0) = True
        abOptimize(1) = True
        abOptimize(2) = False
        abOptimize(3) = False
        abOptimize(4) = False
        abOptimize(5) = False

        afIncrementValues(0) = 4
        afIncrementValues(1) = 4
        afIncrementValues(2) = 1
        afIncrementValues(3) = 1
        afIncrementValues(4) = 1
        afIncrementValues(5) = 1

        Dim sDescription As String = moInd.Name & "-" & moTrendlines.Name
        Dim sSystemName As String = "MAC-TLB"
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

        Call WriteParametersBack(Me, moInd, moTrendlines)

        ' Read after WriteParametersBack, so both values are whatever that call leaves on moInd.
        Dim nIndShortParam As Integer = moInd.ParameterValue(0)
        Dim nIndLongParam As Integer = moInd.ParameterValue(1)
        Dim fShortEnterTrigger As Single = ParameterValue(mnSystemParms + 0)
        Dim fLongEnterTrigger As Single = ParameterValue(mnSystemParms + 1)

        Dim bPlotCross As Boolean = True

        'calculate all data
        If oIndicators.indMACD(0, oDP.NumRec, oDP.ArrClose, nIndShortParam, nIndLongParam, afData) Then

            ' MACD is built from closes over every record, and a False result skips recording.
            ' RunSignals gets no plot and handles only the nStartRec to nEndRec range.
            aoPatterns = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afData)

            aoPatterns = FilterSignals(nStartRec, nEndRec, fShortEnterTrigger, fLongEnterTrigger, 0, bPlotCross, oDP, afData, aoPatterns)

            Call RecordSignals(aoPatterns, oDP, oSignals, afData)
        End If
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim bPlotPivots As Boolean = False
        Dim bUsePivotsHere As Boolean = False

        Dim afMACD() As Single
        Dim aoPatterns() As CPatternBase.TypePatternResult

        'plotting variables
        Dim afHighs() As Single
        Dim afLows() As Single

        Call WriteParametersBack(Me, moInd, moTrendlines)
        Call WriteLinesBack(Me, moInd, moTrendlines)

        Dim nIndShortParam As Integer = moInd.ParameterValue(0)
        Dim nIndLongParam As Integer = moInd.ParameterValue(1)
        Dim fShortEnterTrigger As Single = ParameterValue(mnSystemParms + 0)
        Dim fLongEnterTrigger As Single = ParameterValue(mnSystemParms + 1)

        Dim bPlotCross As Boolean = True

        ' Only the first MACD parameter is checked against the record count; e.g. 12 with 10
        ' records ends the call before any drawing.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub

        If oDP.NumRec > 0 Then
            'calculate all data
            If oIndicators.indMACD(0, oDP.NumRec, oDP.ArrClose, nIndShortParam, nIndLongParam, afMACD) Then

                Dim pMovAvg() As Single

                aoPatterns = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afMACD)

                ' Signals are filtered and recorded from the close-based MACD before afMACD is
                ' overwritten below.
                aoPatterns = FilterSignals(0, oDP.NumRec - 1, fShortEnterTrigger, fLongEnterTrigger, 0, bPlotCross, oDP, afMACD, aoPatterns)
                Call RecordSignals(aoPatterns, oDP, oSignals, afMACD)
                ' Recomputes MACD from closes into the same array for display, the same series
                ' the signals came from.
                If oIndicators.indMACD(0, oDP.NumRec, oDP.ArrClose, nIndShortParam, nIndLongParam, afMACD) Then
                    ' The 9 is fixed here rather than a user parameter. If this call or the MACD
                    ' recomputation returns False, afLows and afHighs stay unset when PlotSignals
                    ' receives them.
                    If oIndicators.indExpMovAvg(0, oDP.NumRec, afMACD, 9, pMovAvg) Then
                        ' afLows and afHighs come from indMinArray and indMaxArray over MACD and
                        ' its average, and they are passed to both line plots and to
                        ' PlotFullScaleAuto.
                        afLows = oIndicators.indMinArray(0, oDP.NumRec, afMACD, pMovAvg)
                        afHighs = oIndicators.indMaxArray(0, oDP.NumRec, afMACD, pMovAvg)
                        ' MACD uses display setting 0 and its average uses setting 1 from the line
                        ' color, style and width arrays.
                        Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afMACD, manLineColor(0), manLineStyle(0), manLineWidth(0), afLows, afHighs)
                        Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, pMovAvg, manLineColor(1), manLineStyle(1), manLineWidth(1), afLows, afHighs)
                        Call oPlot.PlotFullScaleAuto(afLows, afHighs)
                    End If
                End If

                'plot the system signals
                Call PlotSignals(aoPatterns, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afMACD, afLows, afHighs, bUsePivotsHere)
                If bPlotPivots Then Call PlotPivots(afMACD, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, afLows, afHighs, oIndicators)
            End If
        End If
    End Sub
End Class
