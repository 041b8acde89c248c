' Builds a trading system that pairs a Balance of Power indicator with a CPatternTrendlines object
' and turns their output into trade signals. The constructor builds one combined list of
' parameters and lines, with the entries the system adds placed at the end, and records where that
' block starts in mnSystemParms and mnSystemLines. CreateSignals and CreatePlot both copy the
' current settings into the two helper objects, compute the indicator over the whole series, and
' pass the result through RunSignals, FilterSignals and RecordSignals. CreatePlot then also draws
' the indicator and the signals.
Imports System.Drawing
Imports CallaRo

Public Class CSystemBOPTLB
    ' Default System Stuff
    Inherits CSystemBase
    ''' <summary>
    ''' Index of the first parameter the system adds. Short-above is read at this index and
    ''' long-below one past it.
    ''' </summary>
    Private mnSystemParms As Integer      ' Number of Parameters specific to this System
    ''' <summary>
    ''' Index of the first line the system adds, found by the same subtraction as mnSystemParms.
    ''' </summary>
    Private mnSystemLines As Integer      ' Number of Lines specific to this System
    ''' <summary>
    ''' Both counts stay 0 until PrepTLBParms fills them in the constructor, so the totals that use
    ''' them must be summed after that call.
    ''' </summary>
    Private mnNumSystemParms As Integer     ' How many parms the system adds
    Private mnNumSystemLines As Integer     ' How many lines the system adds

    ' Method Specific Constants
    Private Const mfCENTER_VALUE As Single = 0
    Private Const mfLOWEST_VALUE As Single = -5
    Private Const mfHIGHEST_VALUE As Single = 5
    Private Const mfINCREMENT_VALUE As Single = 1
    Private Const mfSHORT_ABOVE As Single = 0
    Private Const mfLONG_BELOW As Single = 0


    ' ObjectReference to Method
    Private moInd As New GartaRa.CBalanceOfPower
    Private moTrendlines As New CPatternTrendlines

    Public Sub New()

        ' Get Structures for TLB System Overview
        Dim structParms As structParms
        Dim structLines As structLines
        ' Must run first: it supplies mnNumSystemParms, mnNumSystemLines and the structures that
        ' LoadParameters and LoadLines consume later.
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
        afMinValues(0) = 6
        afMinValues(1) = 1
        afMinValues(2) = 2
        afMinValues(3) = -1
        afMinValues(4) = -2

        afMaxValues(0) = 38
        afMaxValues(1) = 7
        afMaxValues(2) = 4
        afMaxValues(3) = 1
        afMaxValues(4) = 1

        afDefaultValues(0) = 20
        afDefaultValues(1) = 7
        afDefaultValues(2) = 2
        afDefaultValues(3) = 0
        afDefaultValues(4) = 0

        abCanOptimize(0) = True
        abCanOptimize(1) = False
        abCanOptimize(2) = False
        abCanOptimize(3) = False
        abCanOptimize(4) = False

        afIncrement(0) = 4
        afIncrement(1) = 1
        afIncrement(2) = 1
        afIncrement(3) = 1
        afIncrement(4) = 1

        Dim strDescription As String = moInd.Name & "-" & moTrendlines.Name
        Dim strNickname As String = "BOP-TLB"
        ' IIf evaluates both branches, which costs only two property reads here. An empty
        ' indicator Description falls back to the indicator's Name.
        Dim strLongDescription As String = CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description
        InitializeDescription(strDescription, strNickname, strLongDescription)
        InitializeParameters(nNumParms, strParamNames, alParamTypes, afDefaultValues)
        InitializeDisplaySettings(nNumLines, strLineNames, aclrLineColor, anLineStyle, Nothing)
        ' The min and max arrays go both to the display settings and to the optimization settings,
        ' so the overrides above affect both.
        InitializeParameterDisplaySettings(afMinValues, afMaxValues, abShowParameter, anDecimals, anFormatValues, astrFormatString)
        InitializeOptimization(afMinValues, afMaxValues, afIncrement, abCanOptimize)
    End Sub

    ''' <summary>
    ''' The indicator is computed over records 0 to NumRec regardless of the requested range. Only
    ''' the signal steps receive nStartRec and nEndRec. If the indicator call returns False, nothing
    ''' is recorded.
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
        Dim nATRperiods As Integer = moInd.ParameterValue(0)
        ' The two thresholds are the first two system parameters, found by the offset computed in
        ' the constructor.
        nShortAbove = Me.ParameterValue(mnSystemParms + 0)
        nLongBelow = Me.ParameterValue(mnSystemParms + 1)

        If oIndicators.indBalanceOfPower(0, oDP.NumRec, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nATRperiods, afIndiValues) = True Then
            ' Nothing and False give RunSignals no plot target and no gain plotting. Its raw
            ' result goes with the thresholds and bDoNotOverlap to FilterSignals, and only the
            ' filtered array reaches RecordSignals.
            aoSignals = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afIndiValues)
            aoSignals = FilterSignals(nStartRec, nEndRec, nShortAbove, nLongBelow, 0, bDoNotOverlap, oDP, afIndiValues, aoSignals)
            RecordSignals(aoSignals, oDP, oSignals, afIndiValues)
        End If
    End Sub

    ''' <summary>
    ''' Repeats the signal pipeline over the whole series, 0 to NumRec - 1, with the plot target and
    ''' gain plotting enabled. It then draws the indicator through moInd.Plot and the signals
    ''' through PlotSignals.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                    ByVal oSignals As CallaRo.CSignalsBase, _
                                    ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByVal oPlot As CallaRo.CSystemPlotBase)

        Dim bDoNotOverlap As Boolean = True
        Dim afIndiValues() As Single
        Dim aoSignals() As CPatternBase.TypePatternResult
        Dim bPlotGains As Boolean = True
        Dim nShortAbove As Single
        Dim nLongBelow As Single
        Dim bPlotPivots As Boolean = False

        ' Get Parameters and write back
        WriteParametersBack(Me, moInd, moTrendlines)
        ' Line settings are written back only here, because CreateSignals draws nothing.
        WriteLinesBack(Me, moInd, moTrendlines)

        Dim nATRperiods As Integer = moInd.ParameterValue(0)
        nShortAbove = Me.ParameterValue(mnSystemParms + 0)
        nLongBelow = Me.ParameterValue(mnSystemParms + 1)

        ' The period must lie between 1 and NumRec. Or evaluates both comparisons, unlike OrElse,
        ' and either failure leaves the plot empty.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec() Then Exit Sub
        If oDP.NumRec() <= 0 Then Exit Sub

        Dim af2ndIndi() As Single
        Dim af2ndIndi_PatternData() As Single

        If oIndicators.indBalanceOfPower(0, oDP.NumRec, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nATRperiods, afIndiValues) = True Then
            ' Array assignment copies the reference, so both names share afIndiValues. PlotSignals
            ' therefore receives the same data three times.
            af2ndIndi_PatternData = afIndiValues
            af2ndIndi = afIndiValues
            aoSignals = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, bPlotGains, moTrendlines, moInd, afIndiValues)
            aoSignals = FilterSignals(0, oDP.NumRec - 1, nShortAbove, nLongBelow, 0, bDoNotOverlap, oDP, afIndiValues, aoSignals)
            RecordSignals(aoSignals, oDP, oSignals, afIndiValues)
            moInd.Plot(oDP, oIndicators, oPlot, Nothing)
            PlotSignals(aoSignals, oDP, oSignals, oIndicators, oPlot, bPlotGains, moTrendlines, moInd, afIndiValues, af2ndIndi, af2ndIndi_PatternData, False)
            If bPlotPivots Then PlotPivots(afIndiValues, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, af2ndIndi, af2ndIndi_PatternData, oIndicators)
        End If
    End Sub

End Class
