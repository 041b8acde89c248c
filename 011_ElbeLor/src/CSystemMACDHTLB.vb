' Builds a trading system from a MACD histogram indicator and a CPatternTrendlines object. The
' constructor merges their parameters and lines with the system's own entries, placed last, and
' then narrows the ranges of the first three parameters. CreateSignals computes the histogram from
' closing prices using three periods taken from moInd, then runs the signals through RunSignals,
' FilterSignals and RecordSignals for the requested range. CreatePlot runs the same pipeline over
' the whole series. It then computes the histogram a second time from the system's own stored
' parameter values to draw it, and finally draws the signals.
Imports System.Drawing
Imports CallaRo
Public Class CSystemMACDHTLB
    ' Default System Stuff
    Inherits CSystemBase
    ''' <summary>
    ''' Offset of the first system parameter. Short-above is read here and long-below at the next
    ''' index.
    ''' </summary>
    Private mnSystemParms As Integer      ' Number of Parameters specific to this System
    ''' <summary>
    ''' Offset of the first system line, computed by the same subtraction.
    ''' </summary>
    Private mnSystemLines As Integer      ' Number of Lines specific to this System
    ''' <summary>
    ''' Integer fields default to 0, so these counts are only meaningful after PrepTLBParms has run
    ''' in the constructor.
    ''' </summary>
    Private mnNumSystemParms As Integer     ' How many parms the system adds
    Private mnNumSystemLines As Integer     ' How many lines the system adds

    ' Method Specific Constants
    Private Const mfLOWEST_VALUE As Single = -2
    Private Const mfCENTER_VALUE As Single = 0
    Private Const mfHIGHEST_VALUE As Single = 2
    Private Const mfINCREMENT_VALUE As Single = 1
    Private Const mfSHORT_ABOVE As Single = 0
    Private Const mfLONG_BELOW As Single = 0


    ' ObjectReference to Method
    Private moInd As New GartaRa.CMACDHistogram
    Private moTrendlines As New CPatternTrendlines

    Public Sub New()

        ' Get Structures for TLB System Overview
        Dim structParms As structParms
        Dim structLines As structLines
        ' Must come before the totals below, since it supplies the two system counts they add,
        ' plus the structures later given to LoadParameters and LoadLines.
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, structParms, structLines)

        ' Override Editable attributes for Trnedlines Object
        OverrideEditableParameters(moTrendlines)

        ' Set Number of Inputs / Outputs 
        Dim nNumParms As Integer = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
        Dim nNumLines As Integer = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines

        ' Load Specifics
        Dim strParamNames(nNumParms - 1) As String
        Dim alParamTypes(nNumParms - 1) As enuParamType
        Dim afDefaultValues(nNumParms - 1) As Single
        Dim afMinValues(nNumParms - 1) As Single
        Dim afMaxValues(nNumParms - 1) As Single
        Dim abCanOptimize(nNumParms - 1) As Boolean
        Dim abShowParameter(nNumParms - 1) As Boolean
        Dim afIncrement(nNumParms - 1) As Single
        Dim astrFormatString(nNumParms - 1)() As String
        Dim anFormatValues(nNumParms - 1)() As Integer
        Dim anDecimals(nNumParms - 1) As Integer

        ' Set Number of Lines
        Dim strLineNames(nNumLines - 1) As String
        Dim aclrLineColor(nNumLines - 1) As Color
        Dim anLineStyle(nNumLines - 1) As enuLineStyle

        'Initialize System Parms
        mnSystemParms = nNumParms - mnNumSystemParms  ' How many parameters aree before adding system Parms
        mnSystemLines = nNumLines - mnNumSystemLines  ' How many parameters aree before adding system Parms

        ' Load Indicator Values
        LoadParameters(moInd, moTrendlines, nNumParms, strParamNames, alParamTypes, afDefaultValues, afMinValues, afMaxValues, abShowParameter, abCanOptimize, afIncrement, astrFormatString, anFormatValues, anDecimals, structParms)
        LoadLines(moInd, moTrendlines, nNumLines, strLineNames, aclrLineColor, anLineStyle, structLines)

            '''''''''''''''''''''''''''''''''''
            ' Set Settings for each Parameter ' 
            '''''''''''''''''''''''''''''''''''
        afMinValues(0) = 1
        afMinValues(1) = 1
        afMinValues(2) = 1

        afMaxValues(0) = 100
        afMaxValues(1) = 100
        afMaxValues(2) = 100


        afIncrement(0) = 4
        afIncrement(1) = 4
        afIncrement(2) = 4

        Dim strDescription As String = moInd.Name & "-" & moTrendlines.Name
        Dim strNickname As String = "MACH-TLB"
        ' When the indicator's Description is empty, its Name is used instead. IIf evaluates both
        ' branches, but both are simple reads.
        Dim strLongDescription As String = CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description
        InitializeDescription(strDescription, strNickname, strLongDescription)
        InitializeParameters(nNumParms, strParamNames, alParamTypes, afDefaultValues)
        InitializeDisplaySettings(nNumLines, strLineNames, aclrLineColor, anLineStyle, Nothing)
        ' The overridden minimums, maximums and increments feed both the display settings and the
        ' optimization settings.
        InitializeParameterDisplaySettings(afMinValues, afMaxValues, abShowParameter, anDecimals, anFormatValues, astrFormatString)
        InitializeOptimization(afMinValues, afMaxValues, afIncrement, abCanOptimize)
    End Sub

    ''' <summary>
    ''' The histogram covers all NumRec records, while signal generation and filtering are limited
    ''' to nStartRec through nEndRec. A False return from indMACDHistogram records no signals.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                       ByVal nEndRec As Integer, _
                                       ByVal oDP As CallaRo.CNSDPBase, _
                                       ByVal oSignals As CallaRo.CSignalsBase, _
                                       ByVal oIndicators As CallaRo.CIndicatorLibBase)

        Dim afIndiValues() As Single
        Dim aoSignals() As CPatternBase.TypePatternResult
        Dim nShortAbove As Single
        Dim nLongBelow As Single
        Dim bDoNotOverlap As Boolean = True

        ' Get Parameters  and write back
        WriteParametersBack(Me, moInd, moTrendlines)

        ' Calculate Indicator Here
        Dim nMACDshortperiods As Integer = moInd.ParameterValue(0)
        Dim nMACDlongperiods As Integer = moInd.ParameterValue(1)
        Dim nMACDMAPeriods As Integer = moInd.ParameterValue(2)
        ' The thresholds are found by offsetting from mnSystemParms, which relies on the system
        ' entries having been placed last in the constructor.
        nShortAbove = Me.ParameterValue(mnSystemParms + 0)
        nLongBelow = Me.ParameterValue(mnSystemParms + 1)

        ' Create Array from Data   
        If oIndicators.indMACDHistogram(0, oDP.NumRec, oDP.ArrClose(), nMACDshortperiods, nMACDlongperiods, nMACDMAPeriods, afIndiValues) = True Then
            ' No plot target and no gain plotting are used here. FilterSignals receives the raw
            ' signals with the thresholds and bDoNotOverlap, and RecordSignals stores what it
            ' returns.
            aoSignals = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afIndiValues)
            aoSignals = FilterSignals(nStartRec, nEndRec, nShortAbove, nLongBelow, 0, bDoNotOverlap, oDP, afIndiValues, aoSignals)
            RecordSignals(aoSignals, oDP, oSignals, afIndiValues)
        End If
    End Sub

    ''' <summary>
    ''' Plots the whole series. It reruns the signal pipeline with oPlot attached, draws a second
    ''' histogram from the stored parameter values, then draws the signals.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                    ByVal oSignals As CallaRo.CSignalsBase, _
                                    ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByVal oPlot As CallaRo.CSystemPlotBase)

        Dim bPlotPivots As Boolean = False
        Dim afIndiValues() As Single
        Dim afIndiValues1() As Single
        Dim af2ndIndi() As Single
        Dim af2ndIndi_PatternData() As Single
        Dim aoSignals() As CPatternBase.TypePatternResult
        Dim bPlotGains As Boolean = True
        Dim nShortAbove As Single
        Dim nLongBelow As Single
        Dim bDoNotOverlap As Boolean = True

        ' Custom  Plot related
        Dim lngStartIndex As Integer = 0
        Dim lngEndIndex As Integer = oDP.NumRec - 1


        ' Get Parameters and write back
        WriteParametersBack(Me, moInd, moTrendlines)
        WriteLinesBack(Me, moInd, moTrendlines)

        Dim nMACDshortperiods As Integer = moInd.ParameterValue(0)
        Dim nMACDlongperiods As Integer = moInd.ParameterValue(1)
        Dim nMACDMAPeriods As Integer = moInd.ParameterValue(2)
        nShortAbove = Me.ParameterValue(mnSystemParms + 0)
        nLongBelow = Me.ParameterValue(mnSystemParms + 1)

        ' Exits before any drawing unless the first period is between 1 and NumRec. Because Or
        ' evaluates both sides, both comparisons always run.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec() Then Exit Sub
        If oDP.NumRec() <= 0 Then Exit Sub

        If oIndicators.indMACDHistogram(0, oDP.NumRec, oDP.ArrClose(), nMACDshortperiods, nMACDlongperiods, nMACDMAPeriods, afIndiValues) = True Then
            ' Both variables reference the same array as afIndiValues, because assigning an array
            ' copies only the reference.
            af2ndIndi_PatternData = afIndiValues
            af2ndIndi = afIndiValues
            aoSignals = RunSignals(lngStartIndex, lngEndIndex, oDP, oSignals, oIndicators, oPlot, bPlotGains, moTrendlines, moInd, afIndiValues)
            aoSignals = FilterSignals(lngStartIndex, lngEndIndex, nShortAbove, nLongBelow, 0, bDoNotOverlap, oDP, afIndiValues, aoSignals)
            RecordSignals(aoSignals, oDP, oSignals, afIndiValues)

            ' Now the displayed values for any 2nd indi
            If oIndicators.indMACDHistogram(0, oDP.NumRec, oDP.ArrClose(), mafParamValue(0), mafParamValue(1), mafParamValue(2), afIndiValues1) = True Then
                Dim afPlotData(oDP.NumRec - 1) As Single
                oPlot.PlotFullHistogram(0, oDP.NumRec - 1, 0, afIndiValues1, manLineColor(0), manLineStyle(0), manLineWidth(0), afPlotData, afIndiValues1)
                oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndiValues1, manLineColor(0), manLineStyle(0), manLineWidth(0), afPlotData, afIndiValues1)
                oPlot.PlotFullScaleAuto(afPlotData, afIndiValues1)
            End If

            ' Gain plotting is passed as a literal True here, matching bPlotGains.
            PlotSignals(aoSignals, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afIndiValues, af2ndIndi, af2ndIndi_PatternData, False)
            If bPlotPivots Then PlotPivots(afIndiValues, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, af2ndIndi, af2ndIndi_PatternData, oIndicators)
        End If
    End Sub
End Class
