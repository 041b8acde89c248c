' Builds a stepped pivot-level series from price bars, for use both as an entry filter and as a
' chart line. The constructor registers two display lines and three parameters (sensitivity, ATR
' period, count) with the base class. Plot and GetEntryFilterData both call bPivotBars. It
' computes Wilder volatility over the ATR period, seeds the pivot state through
' indInitializeWTPivots, then passes each bar to indWTPivots. Each time a pivot is reported,
' element Count of aiHighColor becomes the level, and it holds until the next pivot; Plot also
' draws a line for each pivot.
Imports CallaRo
Imports System.Drawing
Imports System.Math

Public Class CDevLastLow
    Inherits CIndicatorBase

#Region " Indicator Initialization "
    Public Sub New()
        Dim Description As String = "Detects Higher Low and Lower High Patterns"
        Const NUM_ARRS As Integer = 2
        Dim sArrNames() As String = {"Pivots", "Indicator"}
        Dim oArrColor() As Color = {System.Drawing.Color.FromArgb(255, 128, 64, 64), Color.Blue}
        ' The styles are left at the enum's default value, so both lines get the same style.
        Dim oArrStyle(NUM_ARRS - 1) As enuLineStyle
        Dim oArrWidth() As Short = {1, 1}
        Const NUM_PARAMS As Integer = 3
        Dim sParamNames() As String = {"Sensitivity", "ATR Periods", "Count"}
        Dim oParamTypes() As enuParamType = {enuParamType.GreaterThanZero, enuParamType.GreaterThanOrEqualToZero, enuParamType.GreaterThanOrEqualToZero}
        Dim fParamValues() As Single = {1, 14, 0}
        Dim fParamMinForOpt() As Single = {0, 1, 0}
        Dim fParamMaxForOpt() As Single = {5, 500, 10}
        Dim fMinDefault() As Single = {0, 1, 0}
        Dim fMaxDefault() As Single = {5, 500, 10}
        Dim fStepDefault() As Single = {1, 1, 1}
        Dim bOST() As Boolean = {False, False, False}
        Dim bParamForDisplay() As Boolean = {False, False, False}

        MyBase.SeparateArrays = False
        MyBase.InitializeIndicator(enuIndicatorType.ENTRYFILTER)
        MyBase.InitializeDescription(218, "DalnoTia Last Low", "WT_LL", Description)
        MyBase.InitializeDisplaySettings(NUM_ARRS, sArrNames, oArrColor, oArrStyle, oArrWidth)
        MyBase.InitializeParameters(NUM_PARAMS, sParamNames, oParamTypes, fParamValues)
        MyBase.InitializeParameterDisplaySettings(fParamMinForOpt, fParamMaxForOpt, bParamForDisplay)
        MyBase.InitializeOptimization(fMinDefault, fMaxDefault, fStepDefault, bOST)
    End Sub
#End Region

#Region " Indicator Public Functions "
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' All three checks must pass, so the defaults (1, 14, 0) are accepted.
        If ParameterValue(0) > 0 And ParameterValue(1) > 1 And ParameterValue(2) >= 0 Then
            Return True
        End If
        sErrorDescription = "Parameter Error."
        Return False
    End Function

    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        Dim iPivotStart As Integer = oDP.NumRec - 1
        Dim afPivotBars(iPivotStart) As Single
        Dim afLows(oDP.NumRec - 1) As Single
        Dim afHighs(oDP.NumRec - 1) As Single
        Dim afLastPivotArrowPriceValues(oDP.NumRec - 1) As Single

        ' If the warm-up or volatility step fails, nothing is plotted.
        If bPivotBars(oDP, oIndicators, afLows, afHighs, True, oPlot) = False Then Exit Sub
        ' afLows now holds the held pivot level for every bar, with zero before the first pivot.
        afLastPivotArrowPriceValues = afLows
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLastPivotArrowPriceValues, Me.ArrLineColor(1), Me.ArrLineStyle(1), Me.ArrLineWidth(1))
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afHighs(oDP.NumRec - 1) As Single

        ' Both outputs are sized to the bar count so bPivotBars can write any index up to NumRec
        ' minus one.
        ReDim afLongIndicator(oDP.ArrClose().Length - 1)
        ReDim afShortIndicator(oDP.ArrClose().Length - 1)
        If bPivotBars(oDP, oIndicators, afLongIndicator, afHighs, False, Nothing) = False Then Exit Function
        ' Both references now point to one array, so the long and short filters are identical.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function
#End Region

#Region " Indicator Functions "
    Private Function bPivotBars(ByRef oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByVal bPlot As Boolean, oPlot As CSystemPlotBase) As Boolean
        Dim iCount As Integer
        Dim i As Integer
        Dim iP2 As Integer
        Dim iStr As Integer
        Dim fSen As Single
        Dim iCliffBar As Integer
        Dim fCurrentCliff As Single
        Dim bPivotFound As Boolean
        Dim afTempHigh() As Single
        Dim afTempLow() As Single
        Dim afTempClose() As Single
        Dim fP As Single
        Dim fATR() As Single
        Dim aiPivotPtArr() As Integer
        Dim aiPivotBarArr() As Integer
        Dim aiHighColor() As Single
        Dim aiLowColor() As Single

        If CInt(ParameterValue(2)) < 0 Then Return False
        fSen = ParameterValue(0)
        iCount = CInt(ParameterValue(2))
        ' ReDim takes an upper bound, so each pivot array has Count plus two elements. Index Count
        ' is therefore always valid; with Count 0 there are two elements.
        ReDim aiPivotPtArr(iCount + 1), aiPivotBarArr(iCount + 1), fATR(oDP.NumRec - 1), aiHighColor(iCount + 1), aiLowColor(iCount + 1)

        ' The warm-up length is twice the ATR period plus one; with 14 periods that is 29.
        iP2 = CInt(ParameterValue(1)) * 2 + 1
        ' Exit Function returns the default False, so with a warm-up of 29 at least 30 records are
        ' required.
        If iP2 > oDP.NumRec - 1 Then Exit Function
        afTempHigh = oDP.ArrHigh()
        afTempLow = oDP.ArrLow()
        afTempClose = oDP.ArrClose()

        If oIndicators.indWildersVolatility(0, oDP.NumRec, afTempHigh, afTempLow, afTempClose, CInt(ParameterValue(1)), fATR) = False Then Exit Function

        ' Sets up the shared state (iStr, fCurrentCliff, iCliffBar, the four arrays and the found
        ' flag) that indWTPivots reads and updates on each bar.
        oIndicators.indInitializeWTPivots(afTempHigh, afTempLow, afTempClose, iStr, fCurrentCliff, iCliffBar, aiPivotPtArr, aiHighColor, aiPivotBarArr, aiLowColor, bPivotFound, iCount, iP2)
        For i = iP2 To oDP.NumRec - 1
            oIndicators.indWTPivots(afTempHigh(i), afTempLow(i), afTempClose(i), afTempClose, i, iStr, fCurrentCliff, iCliffBar, aiPivotPtArr, aiHighColor, aiPivotBarArr, aiLowColor, fSen, bPivotFound, fATR)
            If bPivotFound = True Then
                ' Only Plot passes True; GetEntryFilterData passes Nothing for oPlot, and this
                ' guard keeps it from being used.
                If bPlot Then oPlot.PlotPriceLine(aiPivotBarArr(0), aiLowColor(0), aiPivotPtArr(0), aiHighColor(0), ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
                fP = aiHighColor(iCount)
                ' The flag is cleared so that only a later report from indWTPivots triggers a new
                ' line and level.
                bPivotFound = False
            End If

            ' fP keeps its value across iterations, so the level repeats on every bar until the
            ' next pivot.
            afLongIndicator(i) = fP
        Next i

        Return True
    End Function

#End Region

End Class
