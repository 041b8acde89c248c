' Builds a trading system that runs a momentum indicator over closing prices, passes it to a
' trendline pattern, and filters the resulting patterns against short-above and long-below
' thresholds centred on 100. The constructor merges the indicator's parameters and lines, the
' trendline pattern's parameters and lines, and the system's own into one set of arrays. It then
' overrides selected ranges and defaults and registers everything with CSystemBase. CreateSignals
' and CreatePlot each first push the current parameter values back into moInd and moTrendlines.
' They then compute momentum, run and filter the patterns, and record the signals. CreatePlot also
' draws the indicator and the signals.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports CallaRo

Public Class CSystemMOMTLB
    Inherits CSystemBase

    ''' <summary>
    ''' Offset of the first system-level parameter in the combined list; CreateSignals and
    ''' CreatePlot read the short-above threshold at this offset and the long-below threshold one
    ''' past it.
    ''' </summary>
    Private mnSystemParms As Integer
    ''' <summary>
    ''' Offset where the system's own lines begin; CreatePlot passes it to PlotPivots as both line
    ''' indices.
    ''' </summary>
    Private mnSystemLines As Integer
    ''' <summary>
    ''' These counts get values only through the PrepTLBParms call in the constructor; nothing else
    ''' in this class assigns them.
    ''' </summary>
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer
    ''' <summary>
    ''' Threshold range around the momentum centre of 100: 80 to 120 in steps of 5, so each side
    ''' spans five values including the centre, e.g. 100, 105, 110, 115, 120.
    ''' </summary>
    Private Const mfLOWEST_VALUE As Single = 80.0#
    Private Const mfCENTER_VALUE As Single = 100.0#
    Private Const mfHIGHEST_VALUE As Single = 120.0#
    Private Const mfINCREMENT_VALUE As Single = 5.0#
    Private Const mfSHORT_ABOVE As Single = 100.0#
    Private Const mfLONG_BELOW As Single = 100.0#
    Private moInd As New GartaRa.CMomentum                  'Create an instance of the applicable indicator object
    Private moTrendlines As New CPatternTrendlines  'Create an instance of the Trendlines Pattern

    Public Sub New()
        Dim typParms As modTLBSystemUtils.structParms
        Dim typLines As modTLBSystemUtils.structLines

        'Prepare the auto-generated parameters and lines
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, typParms, typLines)

        'Override settings that are editable via parameters
        OverrideEditableParameters(moTrendlines)

        'Load all system arrays after dimensioning them according to the size of the system
        Dim nNumParms As Integer = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
        ' Each array gets one slot per parameter or line across all three components, and the
        ' system's own entries sit in the last slots, as the offset arithmetic below assumes.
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
        ' Subtracting the system counts from the totals gives the first system offset; e.g. 5
        ' parameters with 2 system ones puts the thresholds at 3 and 4.
        mnSystemLines = anLines - mnNumSystemLines

        'Load the component parameter and line arrays
        LoadParameters(moInd, moTrendlines, nNumParms, astrParamName, aenmParamType, afDefault, afStartVal, afStopVal, abDisplay, abOptimize, afIncrement, aasListItems, aanListItemData, anListItemCount, typParms)
        ' LoadParameters and LoadLines fill the arrays first; the assignments below overwrite
        ' selected slots, so they must stay after these calls and before the Initialize calls.
        LoadLines(moInd, moTrendlines, anLines, astrLineName, acolLineColor, aenmLineStyle, typLines)

        ' Slot 0 is the period that indMomentum later reads from mafParamValue(0), and it is the
        ' only optimized slot: it sweeps 6 to 38 in steps of 4 (6, 10, ..., 38, nine runs) with a
        ' default of 14.
        afStartVal(0) = 6
        afStartVal(1) = 1
        afStartVal(2) = 2
        ' Slots 3 and 4 take the centre-based ranges: slot 3 spans 100 to 120 and slot 4 spans 80
        ' to 100, both defaulting to 100, matching the short-above and long-below sides of the
        ' centre.
        afStartVal(3) = mfCENTER_VALUE
        afStartVal(4) = mfLOWEST_VALUE
        afStopVal(0) = 38
        afStopVal(1) = 7
        afStopVal(2) = 4
        afStopVal(3) = mfHIGHEST_VALUE
        afStopVal(4) = mfCENTER_VALUE
        afDefault(0) = 14
        afDefault(1) = 7
        afDefault(2) = 2
        afDefault(3) = mfCENTER_VALUE
        afDefault(4) = mfCENTER_VALUE
        abOptimize(0) = True
        abOptimize(1) = False
        abOptimize(2) = False
        abOptimize(3) = False
        abOptimize(4) = False
        afIncrement(0) = 4
        afIncrement(1) = 1
        afIncrement(2) = 1
        afIncrement(3) = mfINCREMENT_VALUE
        afIncrement(4) = mfINCREMENT_VALUE

        'Initialize all system properties
        Dim strName As String = moInd.Name & "-" & moTrendlines.Name
        Dim strAbbreviation As String = "MOM-TLB"
        ' The IIf falls back to the indicator name when the indicator's description is empty.
        Dim strDescription As String = IIf(moInd.Description = "", moInd.Name, moInd.Description) & " - " & moTrendlines.Description
        ' These calls hand the finished arrays to the base class, so they run only after every
        ' override above.
        InitializeDescription(strName, strAbbreviation, strDescription)
        InitializeParameters(nNumParms, astrParamName, aenmParamType, afDefault)
        InitializeDisplaySettings(anLines, astrLineName, acolLineColor, aenmLineStyle, Nothing)
        InitializeParameterDisplaySettings(afStartVal, afStopVal, abDisplay, anListItemCount, aanListItemData, aasListItems)
        InitializeOptimization(afStartVal, afStopVal, afIncrement, abOptimize)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim ofM As Single()
        Dim typPatterns As CPatternBase.TypePatternResult()
        Dim fShortAbove, fLongBelow As Single
        Const bSIZE_FILTER As Boolean = False
        Const bSIZE_FILTER_LEADER As Boolean = True

        'Write the current parameter values back into the indicators and patterns
        WriteParametersBack(Me, moInd, moTrendlines)

        'Initialize the current parameters
        Dim nPeriods As Integer = CInt(moInd.ParameterValue(0))
        ' The thresholds come from the system slots; WriteParametersBack must run before these
        ' reads so that moInd and moTrendlines hold the current values.
        fShortAbove = ParameterValue(mnSystemParms + 0)
        fLongBelow = ParameterValue(mnSystemParms + 1)

        'Run the indicator
        With oIndicators
            ' Momentum is computed over all records from 0 to NumRec, not just nStartRec to
            ' nEndRec, so look-back values before nStartRec exist; if the call returns False, no
            ' signals are recorded.
            If .indMomentum(0, oDP.NumRec, oDP.ArrClose(), CInt(Me.mafParamValue(0)), ofM) Then
                ' RunSignals finds trendline patterns on the momentum series without a plot
                ' (Nothing, False); FilterSignals then screens them with the two thresholds and
                ' the centre of 100 and replaces typPatterns.
                typPatterns = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, ofM)
                typPatterns = FilterSignals(nStartRec, nEndRec, fShortAbove, fLongBelow, mfCENTER_VALUE, bSIZE_FILTER_LEADER, oDP, ofM, typPatterns)

                'Record all signals
                RecordSignals(typPatterns, oDP, oSignals, ofM)
            End If
        End With
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim ofM, ofMSig, ofMA0 As Single()
        Dim typPatterns As CPatternBase.TypePatternResult()
        Const bSIZE_FILTER As Boolean = True
        Dim bPlotPivots As Boolean = False
        Dim fShortAbove, fLongBelow As Single

        'Write the current parameter values back into the indicators and patterns
        WriteParametersBack(Me, moInd, moTrendlines)

        'Write the current line colors back into the indicators and patterns
        WriteLinesBack(Me, moInd, moTrendlines)

        'Initialize the current parameters
        Dim nPeriods As Integer = CInt(moInd.ParameterValue(0))
        fShortAbove = ParameterValue(mnSystemParms + 0)
        fLongBelow = ParameterValue(mnSystemParms + 1)

        'If the parameters for the indicator have not been instantiated properly, exit the subroutine
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub

        ' Example of the guard above: a period of 14 with only 10 records exits before anything is
        ' computed or drawn.
        If oDP.NumRec > 0 Then
            With oIndicators
                If .indMomentum(0, oDP.NumRec, oDP.ArrClose(), CInt(Me.mafParamValue(0)), ofM) Then
                    ' Both assignments reference the momentum array itself, so PlotSignals
                    ' receives the same series for all three of its series arguments.
                    ofMSig = ofM
                    ofMA0 = ofM

                    ' The plot path scans the full range 0 to NumRec - 1, passes oPlot with True,
                    ' and records the signals as well as drawing them.
                    typPatterns = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, ofM)
                    typPatterns = FilterSignals(0, oDP.NumRec - 1, fShortAbove, fLongBelow, mfCENTER_VALUE, bSIZE_FILTER, oDP, ofM, typPatterns)

                    'Record the signals if applicable
                    RecordSignals(typPatterns, oDP, oSignals, ofM)

                    'Plot the indicator
                    moInd.Plot(oDP, oIndicators, oPlot, Nothing)

                    'Finally, plot all signals on the chart
                    PlotSignals(typPatterns, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, ofM, ofMSig, ofMA0, False)

                    'Plot the trendline pivot lines if sought
                    If bPlotPivots Then PlotPivots(ofM, CType(CInt(moTrendlines.ParameterValue(0)), CTrendline.enuPivotTerms) _
                                                                   , mnSystemLines, mnSystemLines, oPlot, oDP _
                                                                   , manLineColor, manLineStyle, manLineWidth, ofMSig, ofMA0, oIndicators)
                End If
            End With
        End If
    End Sub

End Class
