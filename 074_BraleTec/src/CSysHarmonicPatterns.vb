' Scans the bar series for five-point harmonic swings and signals when the latest swing matches an
' enabled pattern and price then moves away from its D point. CreatePlot and CreateSignals both
' call RunSignals. RunSignals computes Wilder's volatility and feeds every bar to one CPivots
' tracker. When price moves far enough off the running pivot, it measures four ratios between the
' last five pivots with FindFibLevel. CheckPattern tests those ratio bands against the pattern
' tests that are switched on. RunSignals reloads those switches from the parameters on every run.
Option Explicit On
Option Strict On

Imports CallaRo

Public Class CSysHarmonicPatterns
  Inherits CSystemBase

  ''' <summary>
  ''' Bands run in ascending order from 1, so the pattern tests can treat &gt;= and &lt;= on them as
  ''' ranges of ratios. FibOther sorts above every named band, so it falls outside every range
  ''' tested below.
  ''' </summary>
  Public Enum enuFib As Integer
    Fib38 = 1
    Fib50
    Fib62
    Fib79
    Fib89
    Fib100
    Fib113
    Fib127
    Fib162
    Fib200
    Fib224
    Fib262
    Fib300
    Fib362
    FibOther
  End Enum

  ''' <summary>
  ''' Copied from parameters 3 to 8 at the start of each RunSignals call. CheckPattern reads these
  ''' fields, so its result depends on the last copy.
  ''' </summary>
  Private bABCD As Boolean
  Private bBat As Boolean
  Private bButterfly As Boolean
  Private bCrab As Boolean
  Private bGartley As Boolean
  Private b50 As Boolean

  ''' <summary>
  ''' The parameter arrays are all indexed by parameter 0 to 8 and the display arrays by plot 0 to
  ''' 2. The initializers are given the counts 9 and 3, so any added parameter or plot must extend
  ''' every array to match.
  ''' </summary>
  Public Sub New()
    Dim sDescription As String = "Signals when an enabled harmonic pattern completes and price moves away from D"
    Dim sParamName() As String = {"Pivot Sense", "ATR Periods", "Confirm Size", "AB=CD", "Bat", "Butterfly", "Crab", "Gartley", "5-0"}
    Dim aiParamType() As enuParamType = {enuParamType.metrLongintervalOscillator, enuParamType.metrLongIntervalATR, _
                                         enuParamType.metrLongintervalOscillator, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeBoolean, _
                                         enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeBoolean}
    ' 0 pivot sense, 1 ATR periods, 2 the ATR multiple that triggers, 3 to 8 the patterns (all on)
    Dim afMaxParam() As Single = {2, 50, 0.5, 1, 1, 1, 1, 1, 1}
    Dim afMinValue() As Single = {0, 2, 0, 0, 0, 0, 0, 0, 0}
    Dim afMaxValue() As Single = {10, 100, 5, 1, 1, 1, 1, 1, 1}
    Dim afIncOptimize() As Single = {1, 1, 0.25, 1, 1, 1, 1, 1, 1}
    Dim abLogOptimization(8) As Boolean
    ' 0 the buy swings, 1 the sell swings, 2 the pattern names
    Dim sDisplayString() As String = {"Long Pattern", "Short Pattern", "Text"}
    Dim anColor() As Color = {Color.Green, Color.Red, Color.Black}
    Dim anStyle(2) As enuLineStyle
    Dim anWidth() As Short = {1, 1, 1}

    MyBase.InitializeSystem(enuSystemClass.Indicator)
    MyBase.InitializeDescription("Harmonic Patterns", "HARM", sDescription)
    MyBase.InitializeDisplaySettings(3, sDisplayString, anColor, anStyle, anWidth)
    MyBase.InitializeParameters(9, sParamName, aiParamType, afMaxParam)
    MyBase.InitializeParameterDisplaySettings(afMinValue, afMaxValue)
    MyBase.InitializeOptimization(afMinValue, afMaxValue, afIncOptimize, abLogOptimization)
  End Sub

  Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
    ' Runs over every bar, 0 to NumRec - 1, with drawing on.
    RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
  End Sub

  Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                              ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase)
    ' No plot object is passed, so bPlot False keeps RunSignals from using oPlot.
    RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
  End Sub

  ''' <summary>
  ''' Uses the ATR Periods entry, index 1, of the passed array as the warmup bar count.
  ''' </summary>
  Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
    WarmupPeriod = CInt(afMaxParam(1))
  End Function

  ''' <summary>
  ''' Walks every bar from the start whatever nStartRec and nEndRec are, because pivot state must
  ''' build up from bar 0; the range only filters which signals are added. The anColor, anStyle and
  ''' anWidth arguments are not read, since drawing uses the manLine fields.
  ''' </summary>
  Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
      ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
       ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
      ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, _
      ByVal anWidth() As Short)


    Dim fATRMult As Single = mafParamValue(2)
    Dim fSense As Single = mafParamValue(0)
    Dim nATRPeriods As Integer = CInt(mafParamValue(1))

    Dim i As Integer
    Dim afHigh() As Single = oDP.ArrHigh()
    Dim afLow() As Single = oDP.ArrLow()
    Dim afClose() As Single = oDP.ArrClose()
    Dim afATR() As Single = Nothing
    ' Counts pivot turns reported by bCalculatePivots from bar 1 on; patterns are measured only
    ' once it exceeds 4.
    Dim NumSignals As Integer = 0
    Dim bHighSignal As Boolean
    Dim bLowSignal As Boolean
    Dim fHighPivot As Single = Single.MaxValue   ' the buy side starts armed, as the sell side (fLowPivot 0) does
    ' Starts at 0, so any running high above 0 arms the sell side.
    Dim fLowPivot As Single
    Dim message As String = vbNullString

    ' Any nonzero parameter value switches a pattern on.
    bABCD = CBool(IIf(mafParamValue(3) = 0, False, True))
    bBat = CBool(IIf(mafParamValue(4) = 0, False, True))
    bButterfly = CBool(IIf(mafParamValue(5) = 0, False, True))
    bCrab = CBool(IIf(mafParamValue(6) = 0, False, True))
    bGartley = CBool(IIf(mafParamValue(7) = 0, False, True))
    b50 = CBool(IIf(mafParamValue(8) = 0, False, True))

    ' CPivots reads bar 1 in its constructor, so at least two bars are needed.
    If oDP.NumRec < 2 Then Return
    ' If volatility cannot be computed, nothing is signalled or drawn.
    If oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, nATRPeriods, afATR) = False Then Return
    Dim ohPivots As New CPivots(afHigh, afLow, afClose, 0, fSense)
    With ohPivots
      ' Processes bar 0 with its result discarded, so that bar never counts as a turn.
      .bCalculatePivots(afHigh, afLow, afClose, afATR, 0)

      For i = 1 To oDP.NumRec - 1

        If ohPivots.bCalculatePivots(afHigh, afLow, afClose, afATR, i) <> 0 Then NumSignals += 1

        ' A negative type means the tracker is following a falling swing, so fNewPivot is the
        ' running low that becomes D of a bullish pattern.
        If .nPivotType < 0 Then
          ' Needs close to clear the running low by fATRMult ATRs. For example, with a low of 100,
          ' an ATR of 4 and a multiple of 0.5, close must exceed 102. bLowSignal must also be
          ' armed, which limits each arming to one pattern test.
          If afClose(i) > .fNewPivot + fATRMult * afATR(i) And bLowSignal = True Then
            ' Remembers this D low; the buy side re-arms only when a later running low drops below
            ' it.
            fHighPivot = .fNewPivot
            bLowSignal = False
            ' After five alternating turns, at least two highs and two lows have been shifted in,
            ' so slots 0 and 1 of both histories hold detected pivots rather than seeds.
            If NumSignals > 4 Then
              ' X is afLowPivot(1), A is afHighPivot(1), B is afLowPivot(0), C is afHighPivot(0)
              ' and D is the running low. XD is AD over XA, XB is AB over XA, AC is BC over AB and
              ' BD is CD over BC.
              Dim fXD As enuFib = FindFibLevel(.afLowPivot(1), .afHighPivot(1), .fNewPivot)
              Dim fXB As enuFib = FindFibLevel(.afLowPivot(1), .afHighPivot(1), .afLowPivot(0))
              Dim fAC As enuFib = FindFibLevel(.afHighPivot(1), .afLowPivot(0), .afHighPivot(0))
              Dim fBD As enuFib = FindFibLevel(.afLowPivot(0), .afHighPivot(0), .fNewPivot)
              If CheckPattern(fXD, fXB, fAC, fBD, message) Then
                ' The pattern is measured and drawn outside the range too; only the signal is
                ' filtered.
                If i >= nStartRec And i <= nEndRec Then oSignals.AddSignal(enuSignals.BuySignal, i)
                If bPlot = True Then
                  ' Draws legs C-D, C-B, A-B and A-X in the long colour, then the pattern name one
                  ' ATR below B.
                  oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .nNewPivotBar, .fNewPivot, manLineColor(0), manLineStyle(0), manLineWidth(0))
                  oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .anLowBar(0), .afLowPivot(0), manLineColor(0), manLineStyle(0), manLineWidth(0))
                  oPlot.PlotPriceLine(.anHighBar(1), .afHighPivot(1), .anLowBar(0), .afLowPivot(0), manLineColor(0), manLineStyle(0), manLineWidth(0))
                  oPlot.PlotPriceLine(.anHighBar(1), .afHighPivot(1), .anLowBar(1), .afLowPivot(1), manLineColor(0), manLineStyle(0), manLineWidth(0))
                  oPlot.PlotPriceText(.anLowBar(0), .afLowPivot(0) - afATR(i), message, 0, 0, manLineColor(2), Nothing, enuTextFormat.Normal)
                End If
              End If
            End If
          ' Reached when no confirmed move fired. It re-arms once the running low is below the
          ' last signalled D; that value starts at Single.MaxValue, so the first low arms it.
          ElseIf .fNewPivot < fHighPivot Then
            bLowSignal = True
          End If
        ' Mirror of the buy side for a rising swing: D is the running high, with X, A, B and C
        ' taken from afHighPivot(1), afLowPivot(1), afHighPivot(0) and afLowPivot(0).
        ElseIf .nPivotType > 0 Then
          If afClose(i) < .fNewPivot - fATRMult * afATR(i) And bHighSignal = True Then
            fLowPivot = .fNewPivot
            bHighSignal = False
            If NumSignals > 4 Then
              Dim fXD As enuFib = FindFibLevel(.afHighPivot(1), .afLowPivot(1), .fNewPivot)
              Dim fXB As enuFib = FindFibLevel(.afHighPivot(1), .afLowPivot(1), .afHighPivot(0))
              Dim fAC As enuFib = FindFibLevel(.afLowPivot(1), .afHighPivot(0), .afLowPivot(0))
              Dim fBD As enuFib = FindFibLevel(.afHighPivot(0), .afLowPivot(0), .fNewPivot)
              If CheckPattern(fXD, fXB, fAC, fBD, message) Then
                If i >= nStartRec And i <= nEndRec Then oSignals.AddSignal(enuSignals.SellSignal, i)
                bHighSignal = False
                If bPlot = True Then
                  ' Draws D-C, B-C, B-A and X-A in the short colour, with the name one ATR below
                  ' B.
                  oPlot.PlotPriceLine(.nNewPivotBar, .fNewPivot, .anLowBar(0), .afLowPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                  oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .anLowBar(0), .afLowPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                  oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .anLowBar(1), .afLowPivot(1), manLineColor(1), manLineStyle(1), manLineWidth(1))
                  oPlot.PlotPriceLine(.anHighBar(1), .afHighPivot(1), .anLowBar(1), .afLowPivot(1), manLineColor(1), manLineStyle(1), manLineWidth(1))
                  oPlot.PlotPriceText(.anHighBar(0), .afHighPivot(0) - afATR(i), message, 0, 0, manLineColor(2), Nothing, enuTextFormat.Normal)
                End If
              End If
            End If
          ' Re-arms when the running high exceeds the high recorded at the last sell.
          ElseIf .fNewPivot > fLowPivot Then
            bHighSignal = True
          End If
        End If
      Next
    End With

  End Sub


  ''' <summary>
  ''' Returns the band nearest to |B - C| / |A - B|, the move from B to C as a fraction of the move
  ''' from A to B. It walks adjacent levels upward and stops at the first that is closer than the
  ''' next. For example, 0.7 is nearer 0.5 than 0.382 and nearer 0.618 than 0.5, and then 0.082
  ''' against 0.09 gives Fib62. Ratios above about 3.81 give FibOther. A equal to B also gives
  ''' FibOther, because the Single division yields Infinity or NaN and every comparison then fails.
  ''' </summary>
  Private Function FindFibLevel(ByVal A As Single, ByVal B As Single, ByVal C As Single) As enuFib
    Dim fRatio As Single

    fRatio = Math.Abs(B - C) / Math.Abs(A - B)
    If Math.Abs(fRatio - 0.382) < Math.Abs(fRatio - 0.5) Then Return enuFib.Fib38
    If Math.Abs(fRatio - 0.5) < Math.Abs(fRatio - 0.618) Then Return enuFib.Fib50
    If Math.Abs(fRatio - 0.618) < Math.Abs(fRatio - 0.79) Then Return enuFib.Fib62
    If Math.Abs(fRatio - 0.786) < Math.Abs(fRatio - 0.886) Then Return enuFib.Fib79
    If Math.Abs(fRatio - 0.886) < Math.Abs(fRatio - 1) Then Return enuFib.Fib89
    If Math.Abs(fRatio - 1) < Math.Abs(fRatio - 1.13) Then Return enuFib.Fib100
    If Math.Abs(fRatio - 1.13) < Math.Abs(fRatio - 1.27) Then Return enuFib.Fib113
    If Math.Abs(fRatio - 1.27) < Math.Abs(fRatio - 1.618) Then Return enuFib.Fib127
    If Math.Abs(fRatio - 1.618) < Math.Abs(fRatio - 2) Then Return enuFib.Fib162
    If Math.Abs(fRatio - 2) < Math.Abs(fRatio - 2.24) Then Return enuFib.Fib200
    If Math.Abs(fRatio - 2.24) < Math.Abs(fRatio - 2.618) Then Return enuFib.Fib224
    If Math.Abs(fRatio - 2.618) < Math.Abs(fRatio - 3) Then Return enuFib.Fib262
    If Math.Abs(fRatio - 3) < Math.Abs(fRatio - 3.618) Then Return enuFib.Fib300
    If Math.Abs(fRatio - 3.618) < Math.Abs(fRatio - 4) Then Return enuFib.Fib362

    Return enuFib.FibOther
  End Function

  ''' <summary>
  ''' Tries the enabled tests in a fixed order (alt-bat, bat, butterfly, Gartley, crab, AB=CD, 5-0)
  ''' and returns at the first match. When bands satisfy several tests, the earlier test names the
  ''' pattern. msg is written only on a match.
  ''' </summary>
  Private Function CheckPattern(ByVal XD As enuFib, ByVal XB As enuFib, _
                                ByVal AC As enuFib, ByVal BD As enuFib, _
                                ByRef msg As String) As Boolean

    If bBat = True Then
      If IdentifyAltBat(XD, XB, AC, BD, msg) = True Then Return True
      If IdentifyBat(XD, XB, AC, BD, msg) = True Then Return True
    End If
    If bButterfly = True Then
      If IdentifyButterfly(XD, XB, AC, BD, msg) = True Then Return True
    End If
    If bGartley = True Then
      If IdentifyGartley(XD, XB, AC, BD, msg) = True Then Return True
    End If
    If bCrab = True Then
      If IdentifyCrab(XD, XB, AC, BD, msg) = True Then Return True
    End If
    If bABCD = True Then
      If IdentifyABCD(XD, XB, AC, BD, msg) = True Then Return True
    End If
    If b50 = True Then
      If Identify50(XD, XB, AC, BD, msg) = True Then Return True
    End If
    Return False

  End Function

  ''' <summary>
  ''' Because enum values are consecutive, XD from Fib127 to Fib162 admits just those two bands,
  ''' while BD from Fib162 to Fib262 admits four.
  ''' </summary>
  Private Function IdentifyButterfly(ByVal XD As enuFib, ByVal XB As enuFib, _
                                     ByVal AC As enuFib, ByVal BD As enuFib, _
                                     ByRef msg As String) As Boolean
    If (XD >= enuFib.Fib127 And XD <= enuFib.Fib162) And _
        XB = enuFib.Fib79 And _
       AC >= enuFib.Fib38 And AC <= enuFib.Fib89 And _
        (BD >= enuFib.Fib162 And BD <= enuFib.Fib262) Then
      msg = "BUTTERFLY"
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Differs from the alt-bat test in XD, Fib89 here against Fib113 there, so the two never match
  ''' the same swing.
  ''' </summary>
  Private Function IdentifyBat(ByVal XD As enuFib, ByVal XB As enuFib, _
                               ByVal AC As enuFib, ByVal BD As enuFib, _
                               ByRef msg As String) As Boolean
    If XD = enuFib.Fib89 And _
        (XB >= enuFib.Fib38 And XB <= enuFib.Fib50) And _
       AC >= enuFib.Fib38 And AC <= enuFib.Fib89 And _
        (BD >= enuFib.Fib162 And BD <= enuFib.Fib262) Then
      msg = "BAT"
      Return True
    Else
      Return False
    End If

  End Function


  ''' <summary>
  ''' BD from Fib224 to Fib362 covers four bands, the deepest extension accepted by any test.
  ''' </summary>
  Private Function IdentifyCrab(ByVal XD As enuFib, ByVal XB As enuFib, _
                                   ByVal AC As enuFib, ByVal BD As enuFib, _
                                   ByRef msg As String) As Boolean
    If XD = enuFib.Fib162 And _
         (XB >= enuFib.Fib38 And XB <= enuFib.Fib62) And _
        AC >= enuFib.Fib38 And AC <= enuFib.Fib89 And _
         (BD >= enuFib.Fib224 And BD <= enuFib.Fib362) Then
      msg = "CRAB"
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' XB must be exactly Fib62 and XD exactly Fib79, so only BD and AC allow a spread of bands.
  ''' </summary>
  Private Function IdentifyGartley(ByVal XD As enuFib, ByVal XB As enuFib, _
                                     ByVal AC As enuFib, ByVal BD As enuFib, _
                                     ByRef msg As String) As Boolean
    If XD = enuFib.Fib79 And _
        XB = enuFib.Fib62 And _
        AC >= enuFib.Fib38 And AC <= enuFib.Fib89 And _
         (BD <= enuFib.Fib162 And BD >= enuFib.Fib127) Then
      msg = "GARTLEY"
      Return True
    Else
      Return False
    End If

  End Function

  Private Function IdentifyAltBat(ByVal XD As enuFib, ByVal XB As enuFib, _
                                    ByVal AC As enuFib, ByVal BD As enuFib, _
                                    ByRef msg As String) As Boolean
    ' Checked before the bat test, though the different XD bands keep them from overlapping.
    If XD = enuFib.Fib113 And _
         XB = enuFib.Fib38 And _
         AC >= enuFib.Fib38 And AC <= enuFib.Fib89 And _
         (BD >= enuFib.Fib200 And BD <= enuFib.Fib362) Then
      msg = "ALT-BAT"
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Ignores XD and XB, so only B, C and D matter: a Fib62 BC retracement with a Fib162 CD
  ''' extension, or Fib79 with Fib127.
  ''' </summary>
  Private Function IdentifyABCD(ByVal XD As enuFib, ByVal XB As enuFib, _
                                    ByVal AC As enuFib, ByVal BD As enuFib, _
                                    ByRef msg As String) As Boolean
    If (AC = enuFib.Fib62 And BD = enuFib.Fib162) Or _
        (AC = enuFib.Fib79 And BD = enuFib.Fib127) Then
      msg = "AB=CD"
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Ignores XD. BD must be about half of BC, while XB and AC must fall in extension bands above 1.
  ''' </summary>
  Private Function Identify50(ByVal XD As enuFib, ByVal XB As enuFib, _
                               ByVal AC As enuFib, ByVal BD As enuFib, _
                                  ByRef msg As String) As Boolean

    If XB >= enuFib.Fib113 And XB <= enuFib.Fib162 And _
        AC >= enuFib.Fib162 And AC <= enuFib.Fib224 And _
        BD = enuFib.Fib50 Then
      msg = "5-0"
      Return True
    Else
      Return False
    End If

  End Function

End Class
