' Provides a swing-pivot tracker and a Fibonacci level touch indicator built on it. CPivots
' follows one swing at a time and extends its running extreme until price reverses by fSense ATRs
' or breaks the opposite pivot. It then shifts that extreme into its high or low history and
' starts following the other direction. CSysFibTouch passes all bars through one CPivots and sets
' a price level each time a pivot is confirmed. It signals when later bars span that level by a
' confirm margin. A CPivots must be built at a bar that has a following bar and fed bars in
' increasing order with the same arrays.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports CallaRo

''' <summary>
''' nPivotType is 1 while following a high and -1 while following a low. fNewPivot and nNewPivotBar
''' hold the running extreme. Each history array keeps its newest confirmed pivot in slot 0.
''' </summary>
Friend Class CPivots
  Public nPivotType As Integer
  Public fNewPivot As Single
  Public nNewPivotBar As Integer
  Public anLowBar() As Integer
  Public afLowPivot() As Single
  Public anHighBar() As Integer
  Public afHighPivot() As Single
  Public bSignalOk As Boolean
  ''' <summary>
  ''' The arrays are sized with ReDim(PivotCount), which gives PivotCount + 1 slots; changing it
  ''' after construction does not resize them.
  ''' </summary>
  Public PivotCount As Integer = 5
  Private TargetValue As Single
  Private fSense As Single

 ' calculate pivots and return 0 if no change, -1 for peak pivot, 1 for valley pivot
  Public Function bCalculatePivots(ByVal afHigh() As Single, ByVal afLow() As Single, _
                          ByVal afClose() As Single, ByRef afATR() As Single, _
                                   ByVal nRec As Integer) As Integer
    Dim i As Integer
    ' Both histories have the same length, so the low array's length drives the shift of either
    ' one.
    Dim Highs As Integer = afLowPivot.Length
    Dim nFlag As Integer = 0
    Dim HighPrice As Single = afHigh(nRec)
    Dim LowPrice As Single = afLow(nRec)
    Dim ClosePrice As Single = afClose(nRec)
    ' A Static local in an instance method keeps one count per CPivots object. It only sets
    ' bSignalOk once more than three turns have occurred, and nothing here resets it.
    Static nPivs As Single

    If (nPivotType > 0) Then
      ' A higher high extends the running peak, and the method reports no change.
      If HighPrice > fNewPivot Then
        fNewPivot = HighPrice
        nNewPivotBar = nRec
        nFlag = 0
      ElseIf afHigh(nRec) < afHigh(nNewPivotBar) - fSense * afATR(nRec) Or _
        afLow(nRec) < afLowPivot(0) Then
        ' Reached when the bar's high is fSense ATRs below the peak bar's high, or its low breaks
        ' the last low pivot. For example, a peak of 110 with fSense 2 and an ATR of 3 confirms on
        ' a high under 104.
        For i = Highs - 1 To 1 Step -1
          afHighPivot(i) = afHighPivot(i - 1)
          anHighBar(i) = anHighBar(i - 1)
        Next ' shift system
        afHighPivot(0) = fNewPivot
        anHighBar(0) = nNewPivotBar
        nFlag = -1
        ' Switches to following a low seeded with this bar's low, so the confirming bar itself
        ' starts the next swing.
        nPivotType = -1
        fNewPivot = LowPrice
        nNewPivotBar = nRec
        nPivs += 1
      End If
    ElseIf nPivotType < 0 Then
      ' Mirror of the peak branch: a lower low extends the valley, and a rise of fSense ATRs above
      ' the valley bar's low or a break of the last high pivot confirms it.
      If LowPrice < fNewPivot Then
        fNewPivot = LowPrice
        nNewPivotBar = nRec
        nFlag = 0
      ElseIf afLow(nRec) > afLow(nNewPivotBar) + fSense * afATR(nRec) Or _
        afHigh(nRec) > afHighPivot(0) Then
        For i = Highs - 1 To 1 Step -1
          afLowPivot(i) = afLowPivot(i - 1)
          anLowBar(i) = anLowBar(i - 1)
        Next ' shift system
        afLowPivot(0) = fNewPivot
        anLowBar(0) = nNewPivotBar
        nFlag = 1
        nPivotType = 1
        fNewPivot = HighPrice
        nNewPivotBar = nRec
        nPivs += 1
      End If
    End If

    ' Once set, this stays True for the life of the object.
    If nPivs > 3 Then bSignalOk = True

    bCalculatePivots = nFlag
  End Function

  ''' <summary>
  ''' Needs bar nStart + 1 to exist. Slots 1 to PivotCount - 1 start at bar nStart's close and bar
  ''' index, the last slot stays zero, and slot 0 is set in only one history.
  ''' </summary>
  Public Sub New(ByRef afHigh() As Single, ByRef afLow() As Single, _
    ByRef afClose() As Single, ByVal nStart As Integer, _
                 ByVal Sensitivity As Single)
    Dim i As Integer
    fSense = Sensitivity
    ReDim afHighPivot(PivotCount)
    ReDim afLowPivot(PivotCount)
    ReDim anHighBar(PivotCount)
    ReDim anLowBar(PivotCount)

    For i = 1 To PivotCount - 1
      afHighPivot(i) = afClose(nStart)
      afLowPivot(i) = afClose(nStart)
      anLowBar(i) = nStart
      anHighBar(i) = nStart
    Next

    ' A higher high on the next bar starts the tracker on a peak, with that bar's low as the first
    ' low pivot. Otherwise it follows a valley, with that bar's high as the first high pivot.
    If afHigh(nStart + 1) > afHigh(nStart) Then
      nPivotType = 1
      anLowBar(0) = nStart + 1
      afLowPivot(0) = afLow(nStart + 1)
      fNewPivot = afHigh(nStart + 1)
      nNewPivotBar = nStart + 1
    Else
      nPivotType = -1
      anHighBar(0) = nStart + 1
      afHighPivot(0) = afHigh(nStart + 1)
      fNewPivot = afLow(nStart + 1)
      nNewPivotBar = nStart + 1
    End If
    bSignalOk = False
  End Sub

End Class

''' <summary>
''' Signals when price returns to a set fraction of the last confirmed swing. Its parameters are
''' pivot sense, ATR periods, the level fraction and the confirm size in ATRs.
''' </summary>
Public Class CSysFibTouch
  Inherits CSystemBase

  Public Sub New()
    Dim sDescription As String = " "
    Dim sParamName() As String = {"Pivot Sense", "ATR Periods", "Level", "Confirm Size"}
    Dim aiParamType() As enuParamType = {enuParamType.metrLongintervalOscillator, enuParamType.metrLongIntervalATR, _
                                         enuParamType.metrLongintervalOscillator, enuParamType.metrLongintervalOscillator}
    Dim afMaxParam() As Single = {2, 50, 1.618, 0.5}
    Dim afMinValue() As Single = {0, 2, 0.38, 0}
    Dim afMaxValue() As Single = {10, 100, 3.618, 5}
    Dim afMinOptimize() As Single = {0, 2, 0.38, 0}
    Dim afMaxOptimize() As Single = {10, 100, 3.618, 5}
    Dim afIncOptimize() As Single = {1, 1, 1, 0.25}
    Dim abLogOptimization() As Boolean = {False, False, False, False}
    Dim sDisplayString() = {"Long Fib Level", "Short Fib Level"}
    Dim anColor() = {Color.Green, Color.Red}
    Dim anStyle(1) As enuLineStyle
    Dim anWidth() As Short = {1, 1}

    MyBase.InitializeSystem(enuSystemClass.Indicator)
    MyBase.InitializeDescription("Fibonacci Level Touch", "Fib-T", sDescription)
    MyBase.InitializeDisplaySettings(2, sDisplayString, anColor, anStyle, anWidth)
    MyBase.InitializeParameters(4, sParamName, aiParamType, afMaxParam)
    MyBase.InitializeParameterDisplaySettings(afMinValue, afMaxValue)
    MyBase.InitializeOptimization(afMinOptimize, afMaxOptimize, _
                                  afIncOptimize, abLogOptimization)
  End Sub

  Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
    ' Runs over every bar with drawing on.
    RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
  End Sub

  Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                              ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase)
    ' Without a plot object, bPlot False keeps RunSignals from using oPlot.
    RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
  End Sub

  ''' <summary>
  ''' Uses ATR Periods, index 1, as the warmup bar count.
  ''' </summary>
  Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
    WarmupPeriod = CInt(afMaxParam(1))
  End Function

  '***************************************************************************************
  Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
      ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
      ByVal oInd As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
      ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, _
      ByVal anWidth() As Short)
    Dim fSense As Single = CSng(Me.mafParamValue(0))
    Dim nATRPeriods As Integer = CInt(Me.mafParamValue(1))
    Dim fFibLevel As Single = CSng(Me.mafParamValue(2))
    Dim fConfirmSize As Single = CSng(Me.mafParamValue(3))

    Dim afHigh() As Single = oDP.ArrHigh()
    Dim afLow() As Single = oDP.ArrLow()
    Dim afClose() As Single = oDP.ArrClose()
    Dim i As Integer

    Dim afHH() As Single = Nothing
    Dim afLL() As Single = Nothing
    Dim afATR() As Single = Nothing

    Dim anSignal(oDP.NumRec - 1) As Single
    Dim nCountPivots As Integer = 0
    Dim CalculationLevel As Single

    If oDP.NumRec < 2 Then Return
    ' Any failed indicator call ends the run with nothing added.
    If oInd.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, nATRPeriods, afATR) = False Then Return
    If oInd.indHighestHigh(0, oDP.NumRec, afHigh, 2, afHH) = False Then Return
    If oInd.indLowestLow(0, oDP.NumRec, afLow, 2, afLL) = False Then Return
    Dim ohPivots As New CPivots(afHigh, afLow, afClose, 0, fSense)
    With ohPivots
      anSignal(0) = 0
      ' Pivot state is seeded from bars 0 and 1 and builds up bar by bar from bar 2, so the loop
      ' always runs over the whole series.
      For i = 2 To oDP.NumRec - 1

        ' Stores each bar's turn flag; bar 1 stays 0 because the loop starts at 2.
        anSignal(i) = .bCalculatePivots(afHigh, afLow, afClose, afATR, i)

        If anSignal(i) > 0 Then ' bottom signal created
          ' After a valley the level sits above the new low. For example, a low of 100, a previous
          ' high of 120 and a level of 0.618 give 112.36.
          CalculationLevel = .afLowPivot(0) + fFibLevel * (.afHighPivot(0) - .afLowPivot(0))
          nCountPivots += 1

        ElseIf anSignal(i) < 0 Then ' top signal created.
          ' After a peak the level sits below the new high. For example, a high of 120, a low of
          ' 100 and 0.618 give 107.64.
          CalculationLevel = .afHighPivot(0) - fFibLevel * (.afHighPivot(0) - .afLowPivot(0))
          nCountPivots += 1

        ElseIf nCountPivots > 2 And .nPivotType < 0 Then ' first bottom pivot confirmed
          ' Checked only on bars without a turn and after three turns, when slot 0 of both
          ' histories comes from detection. While following a low, the level is the peak-based
          ' one. A buy needs the lowest low to reach it and the highest high to sit more than
          ' fConfirmSize ATRs above it. There is no arming flag, so every such bar adds a signal.
          If afLL(i) <= CalculationLevel And afHH(i) > CalculationLevel + fConfirmSize * afATR(i) Then
            If i >= nStartRec And i <= nEndRec Then oSignals.AddSignal(enuSignals.BuySignal, i)

            If bPlot = True Then
              ' Draws the last high to the running low and the last high to the last low in the
              ' long colour.
              oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0) _
                                  , .nNewPivotBar, .fNewPivot, _
                          manLineColor(0), manLineStyle(0), manLineWidth(0))
              oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0) _
                                  , .anLowBar(0), .afLowPivot(0), _
                          manLineColor(0), manLineStyle(0), manLineWidth(0))
            End If
          End If

        ElseIf nCountPivots > 2 And .nPivotType > 0 Then ' first top pivot confirmed
          ' While following a high, the level is the valley-based one. A sell needs the highest
          ' high to reach it and the lowest low to sit more than fConfirmSize ATRs below it.
          If afLL(i) < CalculationLevel - fConfirmSize * afATR(i) And afHH(i) >= CalculationLevel Then
            If i >= nStartRec And i <= nEndRec Then oSignals.AddSignal(enuSignals.SellSignal, i)

            If bPlot = True Then
              oPlot.PlotPriceLine(.anLowBar(0), .afLowPivot(0) _
                                  , .nNewPivotBar, .fNewPivot, _
                          manLineColor(1), manLineStyle(1), manLineWidth(1))
              oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0) _
                                  , .anLowBar(0), .afLowPivot(0), _
                          manLineColor(1), manLineStyle(1), manLineWidth(1))

            End If
          End If
        End If

      Next
    End With
  End Sub

End Class
