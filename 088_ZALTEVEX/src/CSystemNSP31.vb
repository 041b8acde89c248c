Imports CallaRo.CPlottableUtilities
Imports System.Drawing

Imports CallaRo

Public Class CSystemNSP31
  Inherits CSystemBase

#Region " Declarations "

  ''' <summary>
  ''' mnSystemParms and mnSystemLines hold the index of the first system parameter and of the first
  ''' system line. The system entries sit after those of the indicator and the trendlines.
  ''' </summary>
  Private mnSystemParms, mnSystemLines As Integer
  Private mnNumSystemParms, mnNumSystemLines As Integer
  ''' <summary>
  ''' These constants set the parameter range to -100 to 100 in steps of 20.
  ''' </summary>
  Private Const mfLOWEST_VALUE As Single = -100
  Private Const mfCENTER_VALUE As Single = 0
  Private Const mfHIGHEST_VALUE As Single = 100
  Private Const mfINCREMENT_VALUE As Single = 20
  Private Const mfSHORT_ABOVE As Single = 80
  Private Const mfLONG_BELOW As Single = -80

  'Objects to use
  Private moInd As GartaRa.CCCI
  Private moTrendlines As CPatternTrendlines

#End Region

#Region " Initialization "

  Public Sub New()

    'Create The indicator objects.
    moInd = New GartaRa.CCCI
    moTrendlines = New CPatternTrendlines

    Dim tudtParms As modTLBSystemUtils.structParms
    Dim tudtLines As modTLBSystemUtils.structLines

    'Prepare the parameters for the trendline based system.
    modTLBSystemUtils.PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, tudtParms, tudtLines)

    'Override the values of triggers and filters to use only price filters/triggers.
    modTLBSystemUtils.OverrideEditableParameters(moTrendlines)

    '--- Get total number of parameters and lines ---
    Dim nTotalParams, nTotalLines As Integer

    ' The array sizes come from three parts, so adding a parameter to the indicator or to the
    ' trendlines shifts the index of every system parameter.
    nTotalParams = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
    nTotalLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines

    '--- Declare parameters, lines, and associated settings ---
    Dim asParameterNames(nTotalParams - 1) As String
    Dim anParameterType(nTotalParams - 1) As enuParamType
    Dim afDefaultSetting(nTotalParams - 1) As Single
    Dim afOptimizeStarting(nTotalParams - 1) As Single
    Dim afOptimizeEnding(nTotalParams - 1) As Single
    Dim abAdjustOptimizeStep(nTotalParams - 1) As Boolean
    Dim abCheckedByDefault(nTotalParams - 1) As Boolean
    Dim afOptimizeStep(nTotalParams - 1) As Single
    Dim asAllowedValues(nTotalParams - 1)() As String
    Dim anIncludeValueInParameterName(nTotalParams - 1)() As Integer
    Dim anNumAllowedValues(nTotalParams - 1) As Integer

    Dim asLineNames(nTotalLines - 1) As String
    Dim anLineColors(nTotalLines - 1) As Color
    Dim anLineStyles(nTotalLines - 1) As enuLineStyle

    'Store how many system parameters and lines we have.
    mnSystemParms = nTotalParams - mnNumSystemParms
    mnSystemLines = nTotalLines - mnNumSystemLines

    ' LoadParameters and LoadLines fill the arrays declared above, so the values set below must
    ' come after these calls.
    modTLBSystemUtils.LoadParameters(moInd, moTrendlines, nTotalParams, asParameterNames, anParameterType, afDefaultSetting, afOptimizeStarting, afOptimizeEnding, abAdjustOptimizeStep, abCheckedByDefault, afOptimizeStep, asAllowedValues, anIncludeValueInParameterName, anNumAllowedValues, tudtParms)
    modTLBSystemUtils.LoadLines(moInd, moTrendlines, nTotalLines, asLineNames, anLineColors, anLineStyles, tudtLines)

    'Set the ranges for the parameters.
    afOptimizeStarting(0) = 6
    afOptimizeStarting(1) = 1
    afOptimizeStarting(2) = 2
    afOptimizeStarting(3) = 0
    ' Index 4 runs from -100 up to 0 in steps of 20.
    afOptimizeStarting(4) = mfLOWEST_VALUE

    afOptimizeEnding(0) = 38
    afOptimizeEnding(1) = 7
    afOptimizeEnding(2) = 4
    afOptimizeEnding(3) = mfHIGHEST_VALUE
    afOptimizeEnding(4) = mfCENTER_VALUE

    afDefaultSetting(0) = 14
    afDefaultSetting(1) = 7
    afDefaultSetting(2) = 2
    afDefaultSetting(3) = 0
    afDefaultSetting(4) = 0

    abCheckedByDefault(0) = False
    abCheckedByDefault(1) = False
    abCheckedByDefault(2) = False
    abCheckedByDefault(3) = False
    abCheckedByDefault(4) = False

    afOptimizeStep(0) = 4
    afOptimizeStep(1) = 1
    afOptimizeStep(2) = 1
    afOptimizeStep(3) = mfINCREMENT_VALUE
    afOptimizeStep(4) = mfINCREMENT_VALUE

    '' Make the system proprietary.
    Dim sName, sDescription, sInitials As String
    sName = "Example Vendor Proprietary - 31"
    sDescription = "NSP-31"
    sInitials = "NSP-31"

    MakeProperietary()

    'Initialize objects.
    InitializeDescription(215, sName, sDescription, sInitials)
    InitializeParameters(nTotalParams, asParameterNames, anParameterType, afDefaultSetting)
    InitializeDisplaySettings(nTotalLines, asLineNames, anLineColors, anLineStyles, Nothing)
    InitializeParameterDisplaySettings(afOptimizeStarting, afOptimizeEnding, abAdjustOptimizeStep, anNumAllowedValues, anIncludeValueInParameterName, asAllowedValues)
    InitializeOptimization(afOptimizeStarting, afOptimizeEnding, afOptimizeStep, abCheckedByDefault)

  End Sub 'Constructor
#End Region

#Region " CreateSignals - This region contains our signal-generating code, the logic that actually creates the system behavior. "
  Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

    Dim anSignalsBar() As Single = Nothing

    '' Set to true if you want to AllowSignalFlips, otherwise, take the default, false.
    Dim bAllowSignalFlips As Boolean = False

    Dim nMinVoteLong As Single
    Dim nMinVoteShort As Single

    ' Set to false if the active filters should be checked to meet all criteria, true if any criteria should activate a filter.
    Dim bAnyCriteria As Boolean = True

    ' Get filters and triggers
    Dim atudtPatternResults() As CPatternBase.TypePatternResult


    ' Prepare values for parameters.
    modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)

    ' Prepare our parameter and signal count.
    Dim nTrigger As Integer = CInt(moInd.ParameterValue(0))

    ' Get the minimum vote settings.
    nMinVoteLong = Me.ParameterValue(mnSystemParms + 0)
    nMinVoteShort = Me.ParameterValue(mnSystemParms + 1)

    ' Then let's run the indicator.
    With oIndicators
      ' If the indicator call fails, no signals are recorded for this range.
      If .indCCIDalriza(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mafParamValue(0), anSignalsBar) Then


        atudtPatternResults = modTLBSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, anSignalsBar)

        ' Filter signals by the minimum votes.
        atudtPatternResults = modTLBSystemUtils.FilterSignals(nStartRec, nEndRec, nMinVoteLong, nMinVoteShort, 0, bAnyCriteria, oDP, anSignalsBar, atudtPatternResults)

        ' Save the signals.
        modTLBSystemUtils.RecordSignals(atudtPatternResults, oDP, oSignals, anSignalsBar)

      End If
    End With

  End Sub 'CreateSignals
#End Region

#Region " CreatePlot - This region contains the code that draws the actual system plots on the chart. "
  Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

    '--- Variable declarations ---
    Dim anSignalsBar() As Single
    Dim atudtPatternResults() As CPatternBase.TypePatternResult

    ' Set to false if the active filters should be checked to meet all criteria, true if any criteria should activate a filter.
    Dim bAnyCriteria As Boolean = True

    ' Set to true to plot the pivots.
    Dim bPlotPivots As Boolean = False

    ' Prepare values for parameters and lines.
    modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)
    modTLBSystemUtils.WriteLinesBack(Me, moInd, moTrendlines)

    ' Prepare our parameter and signal count.
    Dim nTrigger As Integer = CInt(moInd.ParameterValue(0))
    Dim nMinVoteLong As Single
    Dim nMinVoteShort As Single

    ' Get the minimum vote settings.
    nMinVoteLong = Me.ParameterValue(mnSystemParms + 0)
    nMinVoteShort = Me.ParameterValue(mnSystemParms + 1)

    ' Make sure we have some records to look at:
    If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub

    '' Make sure the dp actually has data.
    If oDP.NumRec <= 0 Then Exit Sub


    With oIndicators
      If .indCCIDalriza(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mafParamValue(0), anSignalsBar) Then
        Dim afMetArrayHigh() As Single
        Dim afMetArrayLow() As Single

        ' Both names refer to the same signal array and do not copy it.
        afMetArrayHigh = anSignalsBar
        afMetArrayLow = anSignalsBar

        ' Signals are rebuilt and recorded here over the whole record range, so the plot and the
        ' saved signals come from the same pass.
        atudtPatternResults = modTLBSystemUtils.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, anSignalsBar)

        ' Filter signals by the minimum votes.
        atudtPatternResults = modTLBSystemUtils.FilterSignals(0, oDP.NumRec - 1, nMinVoteLong, nMinVoteShort, 0, bAnyCriteria, oDP, anSignalsBar, atudtPatternResults)

        ' Save the signals.
        modTLBSystemUtils.RecordSignals(atudtPatternResults, oDP, oSignals, anSignalsBar)


        '' This step plots all our components.
        ' First indicators
        moInd.Plot(oDP, oIndicators, oPlot, Nothing)

        ' Then the filter and trigger signals.
        modTLBSystemUtils.PlotSignals(atudtPatternResults, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, anSignalsBar, afMetArrayHigh, afMetArrayLow, False)


        '' Next, plot the triggers used by the pivot points.
        If bPlotPivots Then
          modTLBSystemUtils.PlotPivots(anSignalsBar, CType(CInt(moTrendlines.ParameterValue(0)), CTrendline.enuPivotTerms), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, afMetArrayHigh, afMetArrayLow, oIndicators)

        End If

      End If
    End With

  End Sub 'CreatePlot
#End Region

End Class 'CSystemNSP-31
