' Computes standard error bands around a chosen price series and draws three price-scale lines:
' the top band, the standard error line and the bottom band. The constructor registers four
' parameters (price field, regression periods, smoothing periods, displacement) with their display
' and optimization settings. Plot and GetEntryFilterData both go through PlotIndicator, which
' checks the parameters and the bar count, picks the input array and calls indStandardErrorBands.
' When asked, it also plots each line from that line's own first valid bar. Filter callers receive
' the top band as the long series and the bottom band as the short series.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CStandardErrorBands
    Inherits CIndicatorBase

#Region " IndicatorBase Implementation "

    ''' <summary>
    ''' The parameter arrays have upper bound 3, giving four entries indexed by the mnPARAM_
    ''' constants, and the line arrays have upper bound 2 for three lines. asListText is jagged, and
    ''' only the price-field slot holds a list.
    ''' </summary>
    Public Sub New()

        Const sFUNCTION_NAME As String = "New"
        Dim sParamName(3) As String
        Dim anParamType(3) As enuParamType
        Dim afDefaultValue(3) As Single
        Dim afStart(3) As Single
        Dim afStop(3) As Single
        Dim afStep(3) As Single
        Dim abShouldOptimize(3) As Boolean
        Dim afDisplayDefault(3) As Single
        Dim afDisplayMax(3) As Single
        Dim asLineName(2) As String
        Dim alLineColor(2) As Color
        Dim anNumDecimals(3) As Integer
        Dim asDropDownList() As String = {"Open", "High", "Low", "Close"}
        Dim anDropDownListCount() As Integer = {4}
        Dim asListText(3)() As String

        ' setup the indicator type
        InitializeIndicator(enuIndicatorType.itPriceIndicatorWithPriceScale)

        ' setup description
        InitializeDescription("Standard Error Bands", "SEB")

        ' Setip the Line Definitions
        asLineName(0) = "SEB Top"
        alLineColor(0) = Color.Black
        asLineName(1) = "Std Error Line"
        alLineColor(1) = Color.Blue
        asLineName(2) = "SEB Bottom"
        alLineColor(2) = Color.Red

        InitializeDisplaySettings(3, asLineName, alLineColor)

        ' setup the parameters
        sParamName(mnPARAM_PRICEFIELD) = "Price Field"
        anParamType(mnPARAM_PRICEFIELD) = enuParamType.AnyValue
        ' The default of 3 is Close in enuPriceField. This field is never optimized, and its 0 to
        ' 3 range matches the four drop-down entries.
        afDefaultValue(mnPARAM_PRICEFIELD) = 3
        afStart(mnPARAM_PRICEFIELD) = 0
        afStop(mnPARAM_PRICEFIELD) = 3
        afStep(mnPARAM_PRICEFIELD) = 1
        abShouldOptimize(mnPARAM_PRICEFIELD) = False

        sParamName(mnPARAM_LR_PERIOD) = "Regression Periods"
        anParamType(mnPARAM_LR_PERIOD) = enuParamType.AnyValue
        afDefaultValue(mnPARAM_LR_PERIOD) = 20
        afStart(mnPARAM_LR_PERIOD) = 5
        afStop(mnPARAM_LR_PERIOD) = 40
        afStep(mnPARAM_LR_PERIOD) = 1
        abShouldOptimize(mnPARAM_LR_PERIOD) = True

        sParamName(mnPARAM_SMOOTHING_PERIODS) = "Smoothing Periods"
        anParamType(mnPARAM_SMOOTHING_PERIODS) = enuParamType.AnyValue
        afDefaultValue(mnPARAM_SMOOTHING_PERIODS) = 2
        afStart(mnPARAM_SMOOTHING_PERIODS) = 2
        afStop(mnPARAM_SMOOTHING_PERIODS) = 7
        afStep(mnPARAM_SMOOTHING_PERIODS) = 1
        abShouldOptimize(mnPARAM_SMOOTHING_PERIODS) = True

        sParamName(mnPARAM_DISPLACEMENT) = "Displacement"
        anParamType(mnPARAM_DISPLACEMENT) = enuParamType.AnyValue
        afDefaultValue(mnPARAM_DISPLACEMENT) = 1
        afStart(mnPARAM_DISPLACEMENT) = 0
        afStop(mnPARAM_DISPLACEMENT) = 3
        afStep(mnPARAM_DISPLACEMENT) = 1
        abShouldOptimize(mnPARAM_DISPLACEMENT) = False

        InitializeParameters(4, sParamName, anParamType, afDefaultValue)

        ' setup parameter display settings
        afDisplayDefault(mnPARAM_PRICEFIELD) = 1
        afDisplayMax(mnPARAM_PRICEFIELD) = 1
        anNumDecimals(mnPARAM_PRICEFIELD) = 0
        ' The list is built as Open, High, Low, Close in that order, so list position n matches
        ' enuPriceField value n.
        asListText(mnPARAM_PRICEFIELD) = CListDropDown.MakeListString(asDropDownList)

        afDisplayDefault(mnPARAM_LR_PERIOD) = 6
        afDisplayMax(mnPARAM_LR_PERIOD) = 300
        anNumDecimals(mnPARAM_LR_PERIOD) = 0

        afDisplayDefault(mnPARAM_SMOOTHING_PERIODS) = 1
        afDisplayMax(mnPARAM_SMOOTHING_PERIODS) = 300
        anNumDecimals(mnPARAM_SMOOTHING_PERIODS) = 0

        afDisplayDefault(mnPARAM_DISPLACEMENT) = 1
        afDisplayMax(mnPARAM_DISPLACEMENT) = 300
        anNumDecimals(mnPARAM_DISPLACEMENT) = 0

        ' Only the decimals and the drop-down text lists are supplied.
        InitializeParameterDisplaySettings(afDisplayDefault, afDisplayMax, Nothing, anNumDecimals, Nothing, asListText)

        ' setup the optimization start, stop, step, and defaults
        InitializeOptimization(afStart, afStop, afStep, abShouldOptimize)

    End Sub


    ''' <summary>
    ''' These values mirror the drop-down order, and PlotIndicator compares them directly with the
    ''' stored Single parameter.
    ''' </summary>
    Public Enum enuPriceField
        [Open] = 0
        High = 1
        Low = 2
        Close = 3
    End Enum


    Private Const mnPARAM_PRICEFIELD As Integer = 0
    Private Const mnPARAM_LR_PERIOD As Integer = 1
    Private Const mnPARAM_SMOOTHING_PERIODS As Integer = 2
    Private Const mnPARAM_DISPLACEMENT As Integer = 3

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' The checks run in order, and the first failure sets its message and exits, leaving the
        ' default False; Price Field 4, Regression Periods 1 or Displacement -1 each fail. A
        ' fractional Price Field such as 1.5 passes here, but PlotIndicator rejects it.
        If mafParamValue(mnPARAM_PRICEFIELD) < 0 Or mafParamValue(mnPARAM_PRICEFIELD) > 3 Then sErrorDescription = "Price Field must be (0=Open, 1=High, 2=Low, 3=Close)" : Exit Function
        If mafParamValue(mnPARAM_LR_PERIOD) < 2 Then sErrorDescription = "Regression Periods must be greater than one (1)" : Exit Function
        If mafParamValue(mnPARAM_SMOOTHING_PERIODS) < 2 Then sErrorDescription = "Smoothing Periods must be greater than one (1)" : Exit Function
        If mafParamValue(mnPARAM_DISPLACEMENT) < 0 Then sErrorDescription = "Displacement must be positive" : Exit Function

        ValidParameters = True
    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afTopIndicator() As Single = Nothing
        Dim afBottomIndicator() As Single = Nothing

        ' This runs the shared path with plotting switched on. The band arrays are locals, so the
        ' results are discarded after drawing.
        PlotIndicator(oDP, afTopIndicator, afBottomIndicator, oIndicators, oPlot, True)
    End Sub


    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' need to return true so that values are stored in the IndicatorArrays, otherwise, they will not be available when using the indicator values
        ' in a filter condition
        bSeperateArrays = True
        ' Here plotting is off and oPlot is Nothing. Through PlotIndicator's ByRef parameters,
        ' afLongIndicator receives the top band and afShortIndicator the bottom band.
        GetEntryFilterData = PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)

    End Function


    Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afTopIndicator() As Single, ByRef afBottomIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim afInputData() As Single
        Dim bSuccess As Boolean
        Dim nEndIndex As Integer
        Dim nStartIndex As Integer
        Dim afStdErrorIndicator() As Single = Nothing

        ' These period checks repeat those in ValidParameters, so a call with bad values returns
        ' the default False before the library is reached.
        If mafParamValue(mnPARAM_LR_PERIOD) < 2 Then
            Exit Function
        End If

        If mafParamValue(mnPARAM_SMOOTHING_PERIODS) < 2 Then
            Exit Function
        End If

        If oDP.NumRec < 1 Then
            Exit Function
        End If

        ' There must be at least as many bars as the longer of the two periods. For example, with
        ' Regression Periods 20, Smoothing 2 and NumRec 15, Max gives 20 > 15 and the function
        ' returns False.
        If Math.Max(mafParamValue(mnPARAM_LR_PERIOD), mafParamValue(mnPARAM_SMOOTHING_PERIODS)) > oDP.NumRec Then
            Exit Function
        End If

        ' setup pricefield
        Select Case mafParamValue(mnPARAM_PRICEFIELD)
            Case CStandardErrorBands.enuPriceField.Open
                afInputData = oDP.ArrOpen
            Case CStandardErrorBands.enuPriceField.High
                afInputData = oDP.ArrHigh
            Case CStandardErrorBands.enuPriceField.Low
                afInputData = oDP.ArrLow
            Case CStandardErrorBands.enuPriceField.Close
                afInputData = oDP.ArrClose
            ' The Single parameter is compared exactly against the enum values, so only 0, 1, 2 or
            ' 3 select a series. Any other value, including a fraction, exits with False.
            Case Else
                Exit Function
        End Select

        nEndIndex = oDP.NumRec - 1

        ' The outputs come back in bottom, standard error, top order, and the three period-like
        ' values are rounded through CInt before the call.
        bSuccess = oIndicators.indStandardErrorBands(0, _
                                                     oDP.NumRec, _
                                                     afInputData, _
                                                     CInt(mafParamValue(mnPARAM_LR_PERIOD)), _
                                                     CInt(mafParamValue(mnPARAM_SMOOTHING_PERIODS)), _
                                                     CInt(mafParamValue(mnPARAM_DISPLACEMENT)), _
                                                     afBottomIndicator, _
                                                     afStdErrorIndicator, _
                                                     afTopIndicator)

        ' And evaluates both operands. oPlot is Nothing on the filter path, and this branch is
        ' reached only when bShouldPlot is True.
        If bSuccess = True And bShouldPlot = True Then
            nStartIndex = GetStartIndex(afTopIndicator)
            oPlot.PlotPriceIndicator(nStartIndex, nEndIndex, afTopIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
            nStartIndex = GetStartIndex(afStdErrorIndicator)
            oPlot.PlotPriceIndicator(nStartIndex, nEndIndex, afStdErrorIndicator, manLineColor(1), manLineStyle(1), manLineWidth(1))
            nStartIndex = GetStartIndex(afBottomIndicator)
            oPlot.PlotPriceIndicator(nStartIndex, nEndIndex, afBottomIndicator, manLineColor(2), manLineStyle(2), manLineWidth(2))
        End If

        PlotIndicator = bSuccess

    End Function


    ''' <summary>
    ''' Returns the first index whose value lies strictly between 0 and 1e20, so zeros, negatives
    ''' and huge values count as not yet valid; for [0, 0, 5.2, 5.3] the result is 2. The function
    ''' name itself is the loop variable, so the loop leaves the return value.
    ''' </summary>
    Private Shared Function GetStartIndex(ByVal afData() As Single) As Integer
        Dim n As Integer

        ' Look for a data point that is greater than 0 but less than 1e20
        For GetStartIndex = 0 To afData.Length - 1
            If afData(GetStartIndex) > 0.0! And afData(GetStartIndex) < 1.0E+20 Then Exit For
        Next

        ' If no value qualifies, the loop ends with the index at Length, which this clamps to the
        ' last element: ten all-zero values give 9, and an empty array gives -1.
        If GetStartIndex > afData.Length - 1 Then GetStartIndex = afData.Length - 1

    End Function

#End Region ' IndicatorBase Implementation

End Class
