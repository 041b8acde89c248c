Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Math
Imports CallaRo
Imports GartaRa
Imports ElbeLor.modTLBSystemUtils

'*******************************************************************************
'TITLE:     CTLBULTOSystem
'
'DESCRIPTION:   Class provides the functionality for a Ultimate Oscillator
'
'PARAMETERS:    NA
'
'REVISIONS:     Ver     Date        Reason
'               1.0     Nov 22,05   Original class definition
'               1.0.1   Apr 24,06   Added more support routines
'               1.0.2   Oct 13,06   Redesigned the base class interface, CreateSignals
'               1.0.3   Aug 31,07   -Added configurable parameter defaults
'               1.0.4   Sep 6,2007  Redesigned parameter handling
'                                   -Added CreateSignals and CreateSystem methods
'                                       
'*******************************************************************************

Public Class CSystemULTOTLB
    Inherits CallaRo.CSystemBase

    '*******************************************************************************
    'Local variables
    '*******************************************************************************
    Private mnSystemParms As Integer
    Private mnSystemLines As Integer
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer
    ''' <summary>
    ''' Oscillator scale handed to PrepTLBParms. Stepping 20 to 80 by 10 gives 7 threshold
    ''' values around the 50 center.
    ''' </summary>
    Private Const mfLOWEST_VALUE As Single = 20
    Private Const mfCENTER_VALUE As Single = 50
    Private Const mfHIGHEST_VALUE As Single = 80
    Private Const mfINCREMENT_VALUE As Single = 10            'lowest to highest
    ''' <summary>
    ''' Both thresholds start at the center, so by default the short and long filters split at
    ''' 50. FilterSignals below also gets a literal 50 as its center, which has to stay equal to
    ''' mfCENTER_VALUE if the scale changes.
    ''' </summary>
    Private Const mfSHORT_ABOVE As Single = 50
    Private Const mfLONG_BELOW As Single = 50
    ''' <summary>
    ''' Its parameters 0 to 2 are the three periods read as nVal1 to nVal3 and passed to
    ''' indUltimateOscillator.
    ''' </summary>
    Private moInd As CUltimateOscillator        'Indicator used by this pattern system
    Private moTrendlines As CPatternTrendlines      'Trendline pattern parms/lines

    '*************************************************************************************
    'Description:   This class handles setting up the lines, parameters, indicators, and
    '               descriptive strings used by this pattern along with initializing
    '               optimization parameters
    'Returns:       N/A
    '
    'Modification history:
    '
    'Date       Reason
    '07/13/06   Initial implementation as a pattern

    Public Sub New()

        ' PrepTLBParms has to run before any count is taken, because NumParameters and
        ' nNumVotingLines include mnNumSystemParms and mnNumSystemLines.
        Dim typIndParms As structParms
        Dim typIndLines As structLines

        'Initialize indicator
        moInd = New CUltimateOscillator()
        ' OverrideEditableParameters runs before moTrendlines.NumUserParms is read, so the
        ' count is taken after the override.
        moTrendlines = New CPatternTrendlines

        'Perform set-up that is identical for other TLB systems
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, _
                    mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, _
                    mnNumSystemParms, mnNumSystemLines, _
                    typIndParms, typIndLines)

        'Override editable parameters to employ that are not desired
        'for editing by the user
        OverrideEditableParameters(moTrendlines)

        ' Total parameter slots. For example, 3 indicator periods + 2 trendline parameters + 2
        ' system thresholds = 7.
        Dim NumParameters As Integer = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms

        'Define all the arrays used to initialize the Parameters
        Dim strNames(NumParameters - 1) As String
        ' VB array bounds are upper indices, so each array below holds exactly NumParameters
        ' entries.
        Dim typTypes(NumParameters - 1) As enuParamType
        Dim afDefault(NumParameters - 1) As Single
        Dim afLLimit(NumParameters - 1) As Single
        Dim afULimit(NumParameters - 1) As Single
        Dim abIncludeFlag(NumParameters - 1) As Boolean
        Dim abUseIncrement(NumParameters - 1) As Boolean
        Dim afIncrement(NumParameters - 1) As Single
        Dim astrComboVals(NumParameters - 1)() As String
        Dim anComboMapping(NumParameters - 1)() As Integer
        Dim anComboDefault(NumParameters - 1) As Integer

        'Define all the arrays used to initialize the Lines
        Dim nNumVotingLines As Integer = _
            moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines
        ' Sized the same way, with one entry per voting line.
        Dim strLineNames(nNumVotingLines - 1) As String
        Dim clrDefaultColors(nNumVotingLines - 1) As Color
        Dim typLineStyles(nNumVotingLines - 1) As enuLineStyle

        'Load auto system specific parameters
        mnSystemParms = NumParameters - mnNumSystemParms
        ' System parameters and lines are always the last block. With 7 parameters and 2
        ' system parameters, mnSystemParms is 5, so Me.ParameterValue(5) and (6) are the two
        ' thresholds.
        mnSystemLines = nNumVotingLines - mnNumSystemLines

        'Load parameters from indicators and other included systems
        Call LoadParameters(moInd, moTrendlines, NumParameters, _
                                 strNames, typTypes, afDefault, _
                                 afLLimit, afULimit, abIncludeFlag, abUseIncrement, _
                                 afIncrement, astrComboVals, anComboMapping, _
                                 anComboDefault, typIndParms)

        'Load the default lines to use for presenting votes
        LoadLines(moInd, moTrendlines, nNumVotingLines, _
                       strLineNames, clrDefaultColors, typLineStyles, typIndLines)

        '*** Рекомендуемые Ultimate, Willr
        'Override the default optimization limits
        afLLimit(0) = 3
        ' Only slots 0 to 4 are overridden here. Later slots keep whatever LoadParameters put
        ' in them.
        afLLimit(1) = 10
        afLLimit(2) = 20
        afLLimit(3) = 1
        afLLimit(4) = 2

        ' With the lower limits above and the steps set below, slot 0 sweeps 3, 5, 7, 9, slot
        ' 1 sweeps 10, 14, 18, 22, and slot 2 sweeps 20, 24, 28, 32, 36.
        afULimit(0) = 9
        afULimit(1) = 22
        afULimit(2) = 36
        afULimit(3) = 7
        afULimit(4) = 4

        ' Each default lies inside its range and on its step grid, for example 14 = 10 + 1 × 4
        ' and 28 = 20 + 2 × 4.
        afDefault(0) = 7
        afDefault(1) = 14
        afDefault(2) = 28
        afDefault(3) = 7
        afDefault(4) = 2

        ' Slots 3 and 4 keep an increment of 1 but have the increment flag off. Their limits
        ' of 1 to 7 and 2 to 4 still apply.
        abUseIncrement(0) = True
        abUseIncrement(1) = True
        abUseIncrement(2) = True
        abUseIncrement(3) = False
        abUseIncrement(4) = False

        afIncrement(0) = 2
        afIncrement(1) = 4
        afIncrement(2) = 4
        afIncrement(3) = 1
        afIncrement(4) = 1

        Dim strDescriptionSimple As String = _
            moInd.Name & "-" & moTrendlines.Name
        Dim strDescriptionCondensed As String = "UTO-TLB"
        ' IIf evaluates both branches. Both are plain property reads here, and an empty
        ' Description falls back to Name.
        Dim strDescriptionFull As String = _
            IIf(moInd.Description = "", moInd.Name, moInd.Description) & " - " & _
            moTrendlines.Description

        ' The limit arrays are passed on only after the overrides above, so the display limits
        ' and the optimization ranges both use the narrowed values.
        MyBase.InitializeDescription(strDescriptionSimple, _
                                     strDescriptionCondensed, strDescriptionFull)

        'Initialize base parameters
        MyBase.InitializeParameters(NumParameters, strNames, typTypes, afDefault)

        'Initialize Line Descriptions
        MyBase.InitializeDisplaySettings(nNumVotingLines, strLineNames, _
                     clrDefaultColors, typLineStyles, Nothing)

        'Initialize display settings for the system parameters
        MyBase.InitializeParameterDisplaySettings(afLLimit, afULimit, _
                        abIncludeFlag, anComboDefault, anComboMapping, astrComboVals)

        'Now override the range for the optimization parameters
        MyBase.InitializeOptimization(afLLimit, afULimit, afIncrement, abUseIncrement)

    End Sub

    ''' <summary>
    ''' Computes the oscillator over all bars from 0 to NumRec, but runs and filters the
    ''' trendline pattern only from nStartRec to nEndRec, so earlier bars serve as history for
    ''' the first signals. If indUltimateOscillator returns False, nothing is recorded.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                       ByVal nEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)
        'Get Component Voting Lines
        Dim afIndVoteLine() As Single
        Dim aoPatternResults() As CPatternBase.TypePatternResult

        'Initialize variables
        Dim bQuiet As Boolean = False
        Dim fShortAbove As Single
        Dim fLongBelow As Single
        Dim bCrossoverOnly As Boolean = True

        'check parameters
        WriteParametersBack(Me, moInd, moTrendlines)

        '**** Обязательно в эту сторону! иначе неверная адресация значений параметров
        Dim nVal1 As Integer = _
           CInt(moInd.ParameterValue(0))
        ' CInt rounds half to even, so a stored 6.5 becomes period 6 and a stored 7.5 becomes
        ' 8.
        Dim nVal2 As Integer = _
            CInt(moInd.ParameterValue(1))
        Dim nVal3 As Integer = _
            CInt(moInd.ParameterValue(2))

        'Load voting parameters
        fShortAbove = Me.ParameterValue(mnSystemParms + 0)
        ' The thresholds are read from Me, not from moInd, because they exist only in this
        ' system's own parameter array.
        fLongBelow = Me.ParameterValue(mnSystemParms + 1)

        'Get indicators
        If oIndicators.indUltimateOscillator(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, _
                                  nVal1, nVal2, nVal3, _
                                  afIndVoteLine) Then

            'T/LB vote
            aoPatternResults = RunSignals(nStartRec, nEndRec, oDP, oSignals, _
                                 oIndicators, Nothing, _
                                 bQuiet, moTrendlines, moInd, _
                                 afIndVoteLine)

            'Apply standard signal filters to cross pattern vote
            aoPatternResults = FilterSignals(nStartRec, nEndRec, _
                                    fShortAbove, fLongBelow, 50, bCrossoverOnly, _
                                    oDP, _
                                    afIndVoteLine, aoPatternResults)

            'Generate entry/exit signals
            RecordSignals(aoPatternResults, oDP, oSignals, afIndVoteLine)

        End If

    End Sub

    ''' <summary>
    ''' Recomputes the whole series from 0 to NumRec-1 with oPlot supplied, records the filtered
    ''' signals, then draws the indicator and the signals. Nothing is drawn if the first period
    ''' is outside 1 to NumRec or the oscillator call fails.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase, _
                             ByVal oPlot As CSystemPlotBase)

        Dim nVal1 As Integer
        Dim nVal2 As Integer
        Dim nVal3 As Integer
        Dim fShortAbove As Single
        Dim fLongBelow As Single
        Dim aPatternResults() As CPatternBase.TypePatternResult
        Dim fIndVoteLine() As Single
        Dim bCrossoverOnly As Boolean = True
        Dim bPlotPivots As Boolean = False
        Dim afpPivotLow() As Single
        Dim afpPivotHigh() As Single

        'Check parameters
        WriteParametersBack(Me, moInd, moTrendlines)
        ' Lines are written back here as well, because plotting uses the line colours and
        ' styles that CreateSignals never touches.
        WriteLinesBack(Me, moInd, moTrendlines)

        '**** Обязательно в эту сторону! иначе неверная адресация значений параметров
        nVal1 = _
           CInt(moInd.ParameterValue(0))
        nVal2 = _
            CInt(moInd.ParameterValue(1))
        nVal3 = _
            CInt(moInd.ParameterValue(2))
        'Load voting parameters
        fShortAbove = Me.ParameterValue(mnSystemParms + 0)
        fLongBelow = Me.ParameterValue(mnSystemParms + 1)

        'If parm value is wrong, do nothing
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then
            ' For example, a period of 7 on a 5-bar series exits here.
            Exit Sub
        End If

        'Get indicators
        If Not (oDP.NumRec > 0) Then Exit Sub
        If Not oIndicators.indUltimateOscillator(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, _
                                nVal1, nVal2, nVal3, fIndVoteLine) Then Exit Sub
        ' Arrays are reference types, so both pivot arrays and fIndVoteLine refer to the same
        ' Single array. A write through any one of them changes all three.
        afpPivotLow = fIndVoteLine
        afpPivotHigh = fIndVoteLine

        ' Quiet is True here but False in CreateSignals, and oPlot is passed in place of
        ' Nothing.
        aPatternResults = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, _
                                     oIndicators, oPlot, True, _
                                    moTrendlines, moInd, fIndVoteLine)

        'Apply standard signal filters to cross pattern vote
        aPatternResults = FilterSignals(0, oDP.NumRec - 1, _
                                fShortAbove, fLongBelow, 50, bCrossoverOnly, _
                                oDP, _
                                fIndVoteLine, aPatternResults)

        'Now record signals
        RecordSignals(aPatternResults, oDP, oSignals, fIndVoteLine)

        'Plot indicator components
        moInd.Plot(oDP, oIndicators, oPlot, Nothing)

        'Plot class components
        PlotSignals(aPatternResults, oDP, oSignals, oIndicators, oPlot, _
                    True, _
                    moTrendlines, moInd, fIndVoteLine, _
                    afpPivotLow, afpPivotHigh, False)

        If bPlotPivots = True Then
            PlotPivots(fIndVoteLine, moTrendlines.ParameterValue(0), _
                        mnSystemLines, mnSystemLines, _
                        oPlot, oDP, manLineColor, manLineStyle, manLineWidth, _
                        afpPivotLow, afpPivotHigh, oIndicators)
        End If

    End Sub

End Class
