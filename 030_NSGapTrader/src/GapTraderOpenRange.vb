Imports CallaRo

'********************************************************************************
'Open Range Upper
'********************************************************************************
''' <summary>
''' The opening range's high: the highest high of a session's bars before its open plus
''' After_Hour:After_Min, held over the session's later bars. The Gap Range system buys the bar
''' that crosses it upwards.
''' </summary>
Public Class CIndicatorOpenRangeUpper
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        InitializeOpenRange(Me, "Open Range Upper", "GAP-RNG-UP", Drawing.Color.Green)
    End Sub

    Public Shared Function indOpenRangeUpper(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal fAfterHour As Single, ByVal fAfterMin As Single, ByVal bPlot As Boolean, ByVal oPlot As CSystemPlotBase, ByVal nLineColor As Integer, ByVal nLineWidth As Short, ByVal nLineStyle As enuLineStyle, ByRef afRangeUpper() As Single) As Boolean
        If Not OpenRange(oDP, nStartRec, nNumRec, afHigh, True, fAfterHour, fAfterMin, afRangeUpper) Then Return False
        If bPlot Then PlotOpenRange(oPlot, afRangeUpper, nStartRec, nLineColor, nLineStyle, nLineWidth)
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afRange() As Single = Nothing
        indOpenRangeUpper(oDP, 0, oDP.NumRec, oDP.ArrClose, oDP.ArrHigh, mafParamValue(0), mafParamValue(1), True, oPlot, manLineColor(0), manLineWidth(0), manLineStyle(0), afRange)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If Not indOpenRangeUpper(oDP, 0, oDP.NumRec, oDP.ArrClose, oDP.ArrHigh, mafParamValue(0), mafParamValue(1), False, Nothing, 0, 0, 0, afLongIndicator) Then Return False
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function

End Class

'********************************************************************************
'Open Range Lower
'********************************************************************************
''' <summary>
''' The opening range's low: the lowest low of a session's bars before its open plus
''' After_Hour:After_Min, held over the session's later bars. The Gap Range system shorts the bar
''' that crosses it downwards.
''' </summary>
Public Class CIndicatorOpenRangeLower
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        InitializeOpenRange(Me, "Open Range Lower", "GAP-RNG-DN", Drawing.Color.Red)
    End Sub

    Public Shared Function indOpenRangeLower(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afClose() As Single, ByVal afLow() As Single, ByVal fAfterHour As Single, ByVal fAfterMin As Single, ByVal bPlot As Boolean, ByVal oPlot As CSystemPlotBase, ByVal nLineColor As Integer, ByVal nLineWidth As Short, ByVal nLineStyle As enuLineStyle, ByRef afRangeLower() As Single) As Boolean
        If Not OpenRange(oDP, nStartRec, nNumRec, afLow, False, fAfterHour, fAfterMin, afRangeLower) Then Return False
        If bPlot Then PlotOpenRange(oPlot, afRangeLower, nStartRec, nLineColor, nLineStyle, nLineWidth)
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afRange() As Single = Nothing
        indOpenRangeLower(oDP, 0, oDP.NumRec, oDP.ArrClose, oDP.ArrLow, mafParamValue(0), mafParamValue(1), True, oPlot, manLineColor(0), manLineWidth(0), manLineStyle(0), afRange)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If Not indOpenRangeLower(oDP, 0, oDP.NumRec, oDP.ArrClose, oDP.ArrLow, mafParamValue(0), mafParamValue(1), False, Nothing, 0, 0, 0, afLongIndicator) Then Return False
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function

End Class

'********************************************************************************
'Session times
'********************************************************************************
Module modGapTraderSessions

    ''' <summary>
    ''' The two opening-range indicators share this setup: one line, After_Hour (default 1, 1 to 12)
    ''' and After_Min (default 0, 0 to 59).
    ''' </summary>
    Friend Sub InitializeOpenRange(ByVal oIndicator As CIndicatorBase, ByVal sName As String, ByVal sShortName As String, ByVal colLine As Drawing.Color)
        Dim asParamNames() As String = {"After_Hour", "After_Min"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.Integer, enuParamType.Integer}
        oIndicator.InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        oIndicator.InitializeDescription(sName, sShortName, sName)
        oIndicator.InitializeDisplaySettings(1, {sName}, {colLine}, {enuLineStyle.Solid}, New Short() {1})
        oIndicator.InitializeParameters(2, asParamNames, aenuParamTypes, New Single() {1, 0})
        oIndicator.InitializeParameterDisplaySettings(New Single() {1, 0}, New Single() {12, 59}, New Boolean(1) {})
        oIndicator.InitializeOptimization(New Single() {1, 0}, New Single() {12, 59}, New Single() {1, 1}, New Boolean(1) {})
    End Sub

    ''' <summary>
    ''' For each bar, the first bar of its session: of the bars that share its trade date in the
    ''' symbol's daily trade calendar, or its date where there is none (bars read from a file).
    ''' </summary>
    Function SessionFirstBars(ByVal oDP As CNSDPBase) As Integer()
        Dim anFirst(oDP.NumRec - 1) As Integer
        Dim oTP As INSTradePeriodPC = oDP.TradePeriod(enuPeriodicity.Daily, 1)
        Dim dTrade As Date, dPrevTrade As Date
        For i As Integer = 0 To oDP.NumRec - 1
            dTrade = If(oTP Is Nothing, oDP.Date(i).Date, oTP.MakeTradeDate(oDP.Date(i)))
            anFirst(i) = If(i > 0 AndAlso dTrade = dPrevTrade, anFirst(i - 1), i)
            dPrevTrade = dTrade
        Next
        Return anFirst
    End Function

    ''' <summary>
    ''' -1 on the bars at or after their session's open (its first bar) plus nHourAfter:nMinutesAfter,
    ''' 0 before. With a first bar at 9:30 and 0, 30, the session's bars from 10:00 on are flagged.
    ''' </summary>
    Function AfterSessionOpen(ByVal oDP As CNSDPBase, ByVal nHourAfter As Integer, ByVal nMinutesAfter As Integer) As Single()
        Dim afData(oDP.NumRec - 1) As Single
        Dim anFirst() As Integer = SessionFirstBars(oDP)
        Dim tsAmt As New TimeSpan(nHourAfter, nMinutesAfter, 0)
        For i As Integer = 0 To oDP.NumRec - 1
            If oDP.Date(i) >= oDP.Date(anFirst(i)).Add(tsAmt) Then afData(i) = -1
        Next
        Return afData
    End Function

    ''' <summary>
    ''' The opening range of each session over nStartRec to nStartRec + nNumRec - 1: the highest
    ''' (bUpper) or lowest price of the session's bars before its open plus fAfterHour:fAfterMin,
    ''' set on the session's bars from then on. Bars inside the range, and sessions whose range
    ''' has no bar, stay 0. Returns False where afPrice does not cover the records.
    ''' </summary>
    Function OpenRange(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afPrice() As Single, ByVal bUpper As Boolean, ByVal fAfterHour As Single, ByVal fAfterMin As Single, ByRef afRange() As Single) As Boolean
        If afPrice Is Nothing OrElse nStartRec < 0 OrElse nNumRec <= 0 OrElse afPrice.Length < nStartRec + nNumRec Then Return False
        Dim anFirst() As Integer = SessionFirstBars(oDP)
        Dim afAfter() As Single = AfterSessionOpen(oDP, CInt(fAfterHour), CInt(fAfterMin))
        Dim fRange As Single
        ReDim afRange(nStartRec + nNumRec - 1)
        For i As Integer = nStartRec To nStartRec + nNumRec - 1
            If i = nStartRec OrElse anFirst(i) <> anFirst(i - 1) Then fRange = 0
            If afAfter(i) <> 0 Then
                afRange(i) = fRange
            ElseIf fRange = 0 OrElse (bUpper AndAlso afPrice(i) > fRange) OrElse (Not bUpper AndAlso afPrice(i) < fRange) Then
                fRange = afPrice(i)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Draws each run of set (non-zero) range values as a line of its own.
    ''' </summary>
    Sub PlotOpenRange(ByVal oPlot As CSystemPlotBase, ByVal afRange() As Single, ByVal nStartRec As Integer, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Dim nRunStart As Integer = -1
        For i As Integer = nStartRec To afRange.Length
            If i < afRange.Length AndAlso afRange(i) <> 0 AndAlso (nRunStart < 0 OrElse afRange(i) = afRange(i - 1)) Then
                If nRunStart < 0 Then nRunStart = i
            Else
                If nRunStart >= 0 Then oPlot.PlotPriceIndicator(nRunStart, i - 1, afRange, nLineColor, nLineStyle, nLineWidth)
                nRunStart = If(i < afRange.Length AndAlso afRange(i) <> 0, i, -1)
            End If
        Next
    End Sub

End Module
