' Builds a trading system that runs a stochastic oscillator over high, low and close prices and
' passes its afK series to a trendline pattern. The resulting patterns are filtered against
' short-above and long-below thresholds centred on 50. The constructor merges the indicator's, the
' trendline pattern's and the system's own parameters and lines into combined arrays, overrides
' selected ranges and defaults, and registers them with CSystemBase. CreateSignals and CreatePlot
' each write the current parameters back into moInd and moTrendlines before reading the three
' stochastic periods. They then compute afK and afD, run, filter and record signals from afK.
' CreatePlot also draws the indicator and the signals, using bounds derived from both afK and afD.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports CallaRo

Public Class CSystemStochasticsTLB
    Inherits CSystemBase

    ''' <summary>
    ''' Offset of the first system-level parameter; the short-above threshold is read here and the
    ''' long-below threshold one past it.
    ''' </summary>
    Private mnSystemParms As Integer
    ''' <summary>
    ''' Offset of the system's own lines; CreatePlot passes it to PlotPivots as both line indices.
    ''' </summary>
    Private mnSystemLines As Integer
    ''' <summary>
    ''' These counts get values only through the PrepTLBParms call in the constructor.
    ''' </summary>
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer
    ''' <summary>
    ''' Threshold range around the stochastic centre of 50: 0 to 100 in steps of 10, e.g. 50, 60,
    ''' 70, 80, 90, 100 above the centre.
    ''' </summary>
    Private Const mfLOWEST_VALUE As Single = 0.0#
    Private Const mfCENTER_VALUE As Single = 50.0#
    Private Const mfHIGHEST_VALUE As Single = 100.0#
    Private Const mfINCREMENT_VALUE As Single = 10.0#
    Private Const mfSHORT_ABOVE As Single = 50.0#
    Private Const mfLONG_BELOW As Single = 50.0#
    Private moInd As New GartaRa.CStochastics                            'Create an instance of the applicable indicator object
    Private moTrendlines As New CPatternTrendlines       'Create an instance of the Trendlines Pattern

    Public Sub New()
        Dim typParms As modTLBSystemUtils.structParms
        Dim typLines As modTLBSystemUtils.structLines

        'Prepare the auto-generated parameters and lines
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW _
                    , mnNumSystemParms, mnNumSystemLines, typParms, typLines)

        'Override settings that are editable via parameters
        OverrideEditableParameters(moTrendlines)

        'Load all system arrays after dimensioning them according to the size of the system
        Dim nNumParms As Integer = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
        ' Each array holds one slot per parameter or line across all three components, with the
        ' system's own entries in the last slots, as the offset arithmetic below relies on.
        Dim anLines As Integer = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines
        Dim astrParamName(nNumParms - 1) As String
        Dim aenmParamType(nNumParms - 1) As enuParamType
        Dim afDefault(nNumParms - 1) As Single
        Dim afStartVal(nNumParms - 1) As Single
        Dim afStopVal(nNumParms - 1) As Single
        Dim abOptimize(nNumParms - 1) As Boolean
        Dim abDisplay(nNumParms - 1) As Boolean
        Dim afIncrement(nNumParms - 1) As Single
        Dim aasListItems(nNumParms - 1)() As String
        Dim aanListItemData(nNumParms - 1)() As Integer
        Dim anListItemCount(nNumParms - 1) As Integer
        Dim astrLineName(anLines - 1) As String
        Dim acolLineColor(anLines - 1) As Color
        Dim aenmLineStyle(anLines - 1) As enuLineStyle

        'Determine the number of system parameters and lines
        mnSystemParms = nNumParms - mnNumSystemParms
        ' Example: 7 parameters with 2 system ones give an offset of 5, so the thresholds sit in
        ' slots 5 and 6.
        mnSystemLines = anLines - mnNumSystemLines

        'Load the component parameter and line arrays
        LoadParameters(moInd, moTrendlines, nNumParms, astrParamName, aenmParamType _
                       , afDefault, afStartVal, afStopVal, abDisplay, abOptimize, afIncrement _
                       , aasListItems, aanListItemData, anListItemCount, typParms)
        ' The slot assignments below overwrite what LoadParameters wrote, so they must stay after
        ' these calls and before the Initialize calls.
        LoadLines(moInd, moTrendlines, anLines, astrLineName, acolLineColor, aenmLineStyle, typLines)

        ' Slot 0, the afK period, is the only optimized slot: it sweeps 3 to 21 in steps of 3 (3,
        ' 6, ..., 21, seven runs) with a default of 13.
        afStartVal(0) = 3
        afStartVal(1) = 2
        afStartVal(2) = 2
        afStartVal(3) = 1
        afStartVal(4) = 2
        ' Slots 5 and 6 take the centre-based ranges: slot 5 spans 50 to 100 and slot 6 spans 0 to
        ' 50, both defaulting to 50.
        afStartVal(5) = mfCENTER_VALUE
        afStartVal(6) = mfLOWEST_VALUE
        afStopVal(0) = 21
        afStopVal(1) = 4
        afStopVal(2) = 4
        afStopVal(3) = 7
        afStopVal(4) = 4
        afStopVal(5) = mfHIGHEST_VALUE
        afStopVal(6) = mfCENTER_VALUE
        afDefault(0) = 13
        afDefault(1) = 3
        afDefault(2) = 3
        afDefault(3) = 7
        afDefault(4) = 2
        afDefault(5) = mfCENTER_VALUE
        afDefault(6) = mfCENTER_VALUE
        abOptimize(0) = True
        abOptimize(1) = False
        abOptimize(2) = False
        abOptimize(3) = False
        abOptimize(4) = False
        abOptimize(5) = False
        abOptimize(6) = False
        afIncrement(0) = 3
        afIncrement(1) = 1
        afIncrement(2) = 4
        afIncrement(3) = 1
        afIncrement(4) = 1
        afIncrement(5) = mfINCREMENT_VALUE
        afIncrement(6) = mfINCREMENT_VALUE

        'Initialize Name, System Abbreviation, Description, Parameters, Paramter Default Values, 
        'and Lines
        Dim strName As String = moInd.Name & "-" & moTrendlines.Name
        Dim strAbbreviation As String = "STO-TLB"
        ' The IIf uses the indicator name when the indicator's description is empty.
        Dim strDescription As String = IIf(moInd.Description = "", moInd.Name, moInd.Description) _
                                        & " - " & moTrendlines.Description
        ' Registration happens last, so the base class sees the final ranges, defaults and
        ' optimization flags.
        InitializeDescription(strName, strAbbreviation, strDescription)
        InitializeParameters(nNumParms, astrParamName, aenmParamType, afDefault)
        InitializeDisplaySettings(anLines, astrLineName, acolLineColor, aenmLineStyle, Nothing)
        InitializeParameterDisplaySettings(afStartVal, afStopVal, abDisplay, anListItemCount _
                                            , aanListItemData, aasListItems)
        InitializeOptimization(afStartVal, afStopVal, afIncrement, abOptimize)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim afK, afD As Single()
        Dim typPatterns As CPatternBase.TypePatternResult()
        Dim fShortAbove, fLongBelow As Single
        Const bSIZE_FILTER As Boolean = False
        Const bSIZE_FILTER_LEADER As Boolean = True

        'Write the current parameter values back into the indicators and patterns
        WriteParametersBack(Me, moInd, moTrendlines)

        'Initialize the current parameters
        Dim nPeriodsK As Integer = CInt(moInd.ParameterValue(0))
        ' These three periods feed indStochastic directly, so WriteParametersBack must run before
        ' them or the call would use stale values.
        Dim nPeriodsSlowK As Integer = CInt(moInd.ParameterValue(1))
        Dim nPeriodsD As Integer = CInt(moInd.ParameterValue(2))
        ' The thresholds come from the two system slots starting at mnSystemParms.
        fShortAbove = ParameterValue(mnSystemParms + 0)
        fLongBelow = ParameterValue(mnSystemParms + 1)

        'Run the indicator
        With oIndicators
            ' The oscillator is computed over all records from 0 to NumRec, so values before
            ' nStartRec are available for look-back; only afK goes on to the pattern and filter
            ' steps, and a False return records nothing.
            If .indStochastic(0, oDP.NumRec, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nPeriodsK, nPeriodsSlowK, nPeriodsD, afK, afD) Then
                ' RunSignals finds trendline patterns on afK without a plot; FilterSignals screens
                ' them against the thresholds and the centre of 50 and replaces typPatterns.
                typPatterns = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afK)
                typPatterns = FilterSignals(nStartRec, nEndRec, fShortAbove, fLongBelow, mfCENTER_VALUE, bSIZE_FILTER_LEADER, oDP, afK, typPatterns)

                'Record all signals
                RecordSignals(typPatterns, oDP, oSignals, afK)
            End If
        End With
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim afK, afD As Single()
        Dim afMin, afMax As Single()
        Dim typPatterns As CPatternBase.TypePatternResult()
        Const bSIZE_FILTER As Boolean = True
        Dim bPlotPivots As Boolean = False
        Dim fShortAbove, fLongBelow As Single

        'Write the current parameter values back into the indicators and patterns
        WriteParametersBack(Me, moInd, moTrendlines)

        'Write the current line colors back into the indicators and patterns
        WriteLinesBack(Me, moInd, moTrendlines)

        'Initialize the current parameters
        Dim nPeriodsK As Integer = CInt(moInd.ParameterValue(0))
        Dim nPeriodsSlowK As Integer = CInt(moInd.ParameterValue(1))
        Dim nPeriodsD As Integer = CInt(moInd.ParameterValue(2))
        fShortAbove = ParameterValue(mnSystemParms + 0)
        fLongBelow = ParameterValue(mnSystemParms + 1)

        'If the parameters for the indicator have not been instantiated properly, exit the subroutine
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub
        ' Each of the three periods must lie between 1 and NumRec; e.g. an afK period of 13 on 10
        ' records exits before any computation or drawing.
        If moInd.ParameterValue(1) <= 0 Or moInd.ParameterValue(1) > oDP.NumRec Then Exit Sub
        If moInd.ParameterValue(2) <= 0 Or moInd.ParameterValue(2) > oDP.NumRec Then Exit Sub

        If oDP.NumRec > 0 Then
            With oIndicators
                If .indStochastic(0, oDP.NumRec, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nPeriodsK, nPeriodsSlowK, nPeriodsD, afK, afD) Then
                    ' afMin and afMax are derived from both afK and afD and are handed to
                    ' PlotSignals and PlotPivots alongside afK.
                    afMin = oIndicators.indMinArray(0, oDP.NumRec, afK, afD)
                    afMax = oIndicators.indMaxArray(0, oDP.NumRec, afK, afD)
                    ' The plot path scans the full range 0 to NumRec - 1 with oPlot and True, and
                    ' it also records the signals before drawing them.
                    typPatterns = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afK)
                    typPatterns = FilterSignals(0, oDP.NumRec - 1, fShortAbove, fLongBelow, mfCENTER_VALUE, bSIZE_FILTER, oDP, afK, typPatterns)

                    'Record the signals if applicable
                    RecordSignals(typPatterns, oDP, oSignals, afK)

                    'Plot the indicator
                    moInd.Plot(oDP, oIndicators, oPlot, Nothing)

                    'Finally, plot all signals on the chart
                    PlotSignals(typPatterns, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afK _
                                 , afMin, afMax, False)

                    'Plot the trendline pivot lines if sought
                    If bPlotPivots Then PlotPivots(afK, CType(CInt(moTrendlines.ParameterValue(0)), CTrendline.enuPivotTerms) _
                                                                   , mnSystemLines, mnSystemLines, oPlot, oDP _
                                                                   , manLineColor, manLineStyle, manLineWidth, afMin, afMax, oIndicators)
                End If
            End With
        End If
    End Sub

End Class
