Option Strict Off
Option Explicit On

Imports CallaRo

Public Class CValidTrendLine

  Private Const mlBARSMIN As Integer = 5
  Private Const mlBARSMAX As Integer = 32

  Private mlMinBars As Integer
  Private mlMaxBars As Integer
  Private mfTrendMove As Single
  Private mfBreakMove As Single
  Private mlConfirms As Integer
  Private malOutLiers() As Integer
  Private mbAnnotate As Boolean
  Private mbShowLine As Boolean

  Private mfDirSign As Single
  Private moTrendFor As New CTrendLine
  Private moTrendRev As New CTrendLine
  Private mlIndexLeft As Integer
  Private mlIndexRite As Integer
  Private mlFitLength As Integer
  Private mlBreakPoint As Integer
  Private msExplanation As String

  Public Sub SetTrendLineParameters(ByVal nMinBars As Short, ByVal nMaxBars As Short, _
                                    ByVal fCorrel As Single)

    ' An nMinBars outside 3 to mlBARSMAX is ignored and the previous value kept. nMaxBars is capped
    ' at mlBARSMAX here, and CalcTrendline does nothing when it is below mlMinBars.
    If nMinBars >= 3 And nMinBars <= mlBARSMAX Then
      mlMinBars = nMinBars
    End If
    mlMaxBars = CInt(IIf(nMaxBars > mlBARSMAX, mlBARSMAX, nMaxBars))
    moTrendFor.RSquared = fCorrel
    moTrendRev.RSquared = fCorrel

  End Sub

  Public Sub SetSignalParameters(ByVal nConfirms As Short, _
                                  ByVal fTrendPct As Single, ByVal fBreakPct As Single)

    ' Clamped to 0..2 because TrendCanBreak handles only those counts.
    mlConfirms = CInt(IIf(nConfirms < 0, 0, IIf(nConfirms > 2, 2, nConfirms)))
    ' Percentages become fractions: 1.5 gives 0.015.
    mfTrendMove = fTrendPct / 100
    mfBreakMove = fBreakPct / 100

  End Sub

  Public Sub SetAnnotate(ByVal nOpt As Short)

    ' 0 shows nothing, 1 shows lines, and 2 or more also shows the notes.
    mbShowLine = (nOpt > 0)
    mbAnnotate = (nOpt > 1)

  End Sub

  Private Sub Class_Initialize_Renamed()

    mlMaxBars = mlBARSMAX
    ' Both fits are sized for mlBARSMAX bars, the longest segment searched.
    moTrendFor.Create(mlMaxBars)
    moTrendFor.Monotonic = True
    moTrendRev.Create(mlMaxBars)
    moTrendRev.Monotonic = True
    SetTrendLineParameters(mlBARSMIN, mlBARSMAX, 0.95!)
    SetSignalParameters(0, 0, 0)
    InitOutliers()

  End Sub

  Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
  End Sub

  Private Sub InitOutliers()

    ReDim malOutLiers(mlBARSMAX)
    ' Indexed by segment length. Slots 0 to 2 are unused because mlMinBars is at least 3.
    malOutLiers(3) = 0
    malOutLiers(4) = 0
    malOutLiers(5) = 1
    malOutLiers(6) = 2
    malOutLiers(7) = 2
    malOutLiers(8) = 3
    malOutLiers(9) = 3
    malOutLiers(10) = 3
    malOutLiers(11) = 4
    malOutLiers(12) = 4
    malOutLiers(13) = 4
    malOutLiers(14) = 4
    malOutLiers(15) = 5
    malOutLiers(16) = 5
    malOutLiers(17) = 5
    malOutLiers(18) = 5
    malOutLiers(19) = 5
    malOutLiers(20) = 6
    malOutLiers(21) = 6
    malOutLiers(22) = 6
    malOutLiers(23) = 6
    malOutLiers(24) = 6
    malOutLiers(25) = 6
    malOutLiers(26) = 7
    malOutLiers(27) = 7
    malOutLiers(28) = 7
    malOutLiers(29) = 7
    malOutLiers(30) = 7
    malOutLiers(31) = 7
    malOutLiers(32) = 7

  End Sub

  Public Sub CalcTrendline(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                           ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oPlot As IOTSystemPlot, _
                           ByVal bFilter As Boolean, _
                           ByVal abLongFilter() As Boolean, ByVal abShortFilter() As Boolean, _
                           ByVal nDownColor As Integer, ByVal nDownWidth As Short, ByVal nDownStyle As enuLineStyle, _
                           ByVal nUpColor As Integer, ByVal nUpWidth As Short, ByVal nUpStyle As enuLineStyle)

    Dim lNumRec As Integer
    Dim afHigh() As Single
    Dim afLow() As Single
    Dim afClose() As Single
    Dim l As Integer
    Dim lIndex As Integer
    Dim dHigh As Double
    Dim dLow As Double
    Dim dConst As Double

    lNumRec = oDP.NumRec
    afHigh = oDP.ArrHigh
    afLow = oDP.ArrLow
    afClose = oDP.ArrClose

    If lEndRec < 0 Or lEndRec >= lNumRec Then Return
    If lStartRec < 0 Or lStartRec >= lNumRec Then Return
    If lStartRec >= lEndRec Then Return

    If lEndRec - lStartRec < mlMaxBars Then Return

    If mlMaxBars < mlMinBars Then Return

    ' Start no earlier than bar mlMaxBars so the seed window and a full-length left search stay at
    ' index 0 or above.
    lIndex = CInt(IIf(lStartRec > mlMaxBars, lStartRec, mlMaxBars))
    l = lEndRec
    ' From here lNumRec counts bars only up to lEndRec, so confirmation bars past lEndRec are
    ' never read.
    lNumRec = lEndRec + 1
    dConst = 1 / mlMinBars

    For lIndex2 As Integer = lIndex - mlMinBars To lIndex - 1
      dHigh = dHigh + afHigh(lIndex2)
      dLow = dLow + afLow(lIndex2)
    Next

    For lIndex = lIndex To l

      '  ------------------------------------------------------
      '  core calculations
      '  condition 1 of 2:  new bar is higher than previous bar(s)
      '  ------------------------------------------------------
      If (Not bFilter) OrElse abLongFilter(lIndex) Then
        ' dHigh * dConst is the mean high of the mlMinBars bars ending at lIndex - 1. With
        ' mlMinBars = 5 and highs 14, 13, 12, 11, 10, the mean is 12 and the test passes because
        ' the last high, 10, is below it.
        If dHigh * dConst > afHigh(lIndex - 1) Then
          mfDirSign = 1
          If FindTrendLine(lIndex, lNumRec, afHigh, afClose) Then
            ' The note for a line over highs is placed at the low of the right anchor bar.
            PlotAllData(oPlot, lNumRec, afLow(mlIndexRite), _
                        nDownColor, nDownWidth, nDownStyle, _
                        nUpColor, nUpWidth, nUpStyle)
            ' An mlBreakPoint of 0 means no signal. A real break bar is never 0 because scanning
            ' starts at bar mlMaxBars or later.
            If mlBreakPoint <> 0 Then _
               oSignals.AddSignalToPlot(enuSignals.OTL, mlBreakPoint, 0, enuPCDChartZone.enuPCDCZ_PRICE)
          End If
        End If
      End If

      '  ------------------------------------------------------
      '  core calculations
      '  condition 2 of 2:  new bar is lower than previous bar(s)
      '  ------------------------------------------------------
      If (Not bFilter) OrElse abShortFilter(lIndex) Then
        If dLow * dConst < afLow(lIndex - 1) Then
          mfDirSign = -1
          If FindTrendLine(lIndex, lNumRec, afLow, afClose) Then
            ' The note for a line over lows is placed at the high of the right anchor bar.
            PlotAllData(oPlot, lNumRec, afHigh(mlIndexRite), _
                        nDownColor, nDownWidth, nDownStyle, _
                        nUpColor, nUpWidth, nUpStyle)
            If mlBreakPoint <> 0 Then _
               oSignals.AddSignalToPlot(enuSignals.OTU, mlBreakPoint, 0, enuPCDChartZone.enuPCDCZ_PRICE)
          End If
        End If
      End If

      ' Slide both windows one bar right only after the two tests, so on the next pass the sums
      ' again cover the mlMinBars bars ending just before lIndex.
      dHigh = dHigh - afHigh(lIndex - mlMinBars) + afHigh(lIndex)
      dLow = dLow - afLow(lIndex - mlMinBars) + afLow(lIndex)

    Next

  End Sub

  Private Function FindTrendLine(ByVal lPoint As Integer, ByVal lNumRec As Integer, _
                                 ByRef afData() As Single, ByRef afClose() As Single) As Boolean

    mlBreakPoint = 0

    ' OrElse matters here: with lNumRec = 100, lPoint = 98 and mlConfirms = 2 the left side is
    ' true, so TrendCanBreak never reads afClose(100).
    If lNumRec - lPoint - 1 < mlConfirms OrElse TrendCanBreak(lPoint, afData, afClose) Then

      'find ending value of the trend
      moTrendRev.ReverseFit(lNumRec, lPoint - 1, afData)
      '  now try the left anchors
      If IsValidTrendRev(moTrendRev.BestR2(CTrendLine.enuPolyOrder.enuQUAD, mlMinBars, mlMaxBars)) Then

        '  ------------------------------------------------------
        '  now have a set of right and left indexes
        '  need to check all left indexes to
        '  find which gives a straightest trend line relative
        '  to actual prices on the segment (not the fitted prices)
        '  ------------------------------------------------------
        FindTrendLine = BetterTrendLine(lPoint, lNumRec, afData, afClose)

      End If

    End If

  End Function

  Private Function BetterTrendLine(ByVal lPoint As Integer, ByVal lNumRec As Integer, _
                                   ByRef afData() As Single, ByRef afClose() As Single) As Boolean

    Dim lBars As Integer

    lBars = FindLeftAnchor(lPoint - 1, afData, afClose)

    If IsValidTrendRev(lBars) Then

      mlIndexLeft = lPoint - lBars
      mlIndexRite = lPoint - 1
      mlFitLength = lBars

      'save coefficients for addl half season line
      moTrendFor.ForwardFit(lNumRec, mlIndexLeft, afData)

      lBars = mlFitLength
      If IsValidTrendFor(lBars) Then

        'eliminate outliers to find best fitting trend line
        MakeFitPretty(lBars, mlIndexLeft, afData)

        'redo calculations using smoother data
        If IsValidTrendFor(lBars) Then

          ' With too few bars to confirm, the line is accepted but mlBreakPoint stays 0, so no
          ' signal is raised.
          If lNumRec - lPoint - 1 < mlConfirms Then
            'if we don't have enough confirming bars to the right of this starting bar
            '  return the first trend line found and wait for confirmation
            BetterTrendLine = True
            msExplanation = ""
          ElseIf TrendCanBreak(lPoint, afData, afClose) Then
            'core calculations
            BetterTrendLine = ValidateSignal(lPoint, lNumRec, afData, afClose)
          End If

        End If
      End If
    End If

  End Function

  Private Function ValidateSignal(ByVal lPoint As Integer, ByVal lNumRec As Integer, _
                                  ByRef afData() As Single, ByRef afClose() As Single) As Boolean

    Dim fMoveTest As Single
    Dim fMoveThisTime As Single
    Dim fMoveLastTime As Single
    Dim fPriceBase As Single
    Dim fFilterValue As Single

    If lPoint + mlConfirms >= lNumRec Then
      Return False
    Else
      ' The signal goes on the last confirmation bar. From here the function returns True even
      ' when a later test zeroes mlBreakPoint, so the line is still plotted. Each failing test
      ' overwrites the note, so "m" wins over "t" and "b".
      mlBreakPoint = lPoint + mlConfirms
      ValidateSignal = True
    End If

    'not sure why i can't filter out the lower slope up front...but they end up looking better this way:
    fMoveThisTime = mfDirSign * (afClose(lPoint) - afData(lPoint - 1))

    'how much did the fitted trend line move here vs. last time?
    fMoveLastTime = mfDirSign * (afData(mlIndexLeft) - afData(mlIndexRite))

    If mlConfirms = 1 Then
      'if local confirmation fails, there is no signal
      If Not (mfDirSign * (afData(lPoint - 1) - afClose(lPoint)) < 0 And _
              mfDirSign * (afClose(lPoint) - afClose(lPoint + 1)) < 0) Then
        msExplanation = "b"
        mlBreakPoint = 0
      End If
    End If

    'is the trend move significant enough to be of interest?
    fPriceBase = (afData(mlIndexLeft) + afData(mlIndexRite)) / 2.0!
    ' Example: fTrendPct = 2 and anchors at 110 and 100 give a base of 105 and a threshold of 2.1.
    ' A trend move of 10 passes.
    fMoveTest = mfTrendMove * fPriceBase
    If fMoveLastTime < fMoveTest Then
      If fPriceBase <> 0 Then
        msExplanation = "t " & Format(fMoveLastTime / fPriceBase, "0.00%")
      End If
      mlBreakPoint = 0
    End If

    'is the break significant enough to be of interest?
    fFilterValue = mfBreakMove * afClose(mlIndexRite)
    'have we penetrated into existing trend line enough to consider it significant
    If fMoveThisTime < fFilterValue Then
      If afClose(mlIndexRite) <> 0 Then
        msExplanation = "m " & Format(fMoveThisTime / afClose(mlIndexRite), "0.00%")
      End If
      mlBreakPoint = 0
    End If

  End Function

  Private Function IsValidTrendRev(ByVal lBars As Integer) As Boolean

    If lBars < mlMinBars Then
      Return False
    Else
      ' A length of 0 from FindLeftAnchor fails here.
      Return (moTrendRev.IsGoodFit(CTrendLine.enuPolyOrder.enuQUAD, lBars) And _
              mfDirSign * moTrendRev.Slope(CTrendLine.enuPolyOrder.enuQUAD, lBars, 0) > 0)
    End If

  End Function

  Private Function IsValidTrendFor(ByVal lBars As Integer) As Boolean

    If lBars < mlMinBars Then
      Return False
    Else
      ' mfDirSign times the forward slope must be negative, the opposite sign from the reverse-fit
      ' test.
      Return (moTrendFor.IsGoodFit(CTrendLine.enuPolyOrder.enuQUAD, lBars) And _
              mfDirSign * moTrendFor.Slope(CTrendLine.enuPolyOrder.enuQUAD, lBars, 0) < 0)
    End If

  End Function

  Private Function TrendCanBreak(ByVal lPoint As Integer, _
                                 ByRef afData() As Single, ByRef afClose() As Single) As Boolean

    '  the OT signal cannot be validated by waiting for additional bars
    '  beyond the bar signalling the break of the trend line unless
    '  the current bar is outside the trend line

    Select Case mlConfirms
      ' mlConfirms is clamped to 0..2, so these cases cover every value. Every confirmation close
      ' must be beyond afData(lPoint - 1), and the caller must keep lPoint + mlConfirms inside the
      ' arrays.
      Case 0
        TrendCanBreak = (mfDirSign * (afData(lPoint - 1) - afClose(lPoint)) < 0)
      Case 1
        TrendCanBreak = (mfDirSign * (afData(lPoint - 1) - afClose(lPoint)) < 0 And _
                         mfDirSign * (afData(lPoint - 1) - afClose(lPoint + 1)) < 0)
      Case 2
        TrendCanBreak = (mfDirSign * (afData(lPoint - 1) - afClose(lPoint)) < 0 And _
                         mfDirSign * (afData(lPoint - 1) - afClose(lPoint + 1)) < 0 And _
                         mfDirSign * (afData(lPoint - 1) - afClose(lPoint + 2)) < 0)
    End Select

  End Function

  Private Function FindLeftAnchor(ByVal lRite As Integer, _
                                  ByRef afData() As Single, ByRef afClose() As Single) As Integer

    Dim lValidBars As Integer
    Dim fPoint As Single
    Dim lLeft As Integer
    Dim lBar As Integer
    Dim fTrendPrice As Single

    'lRite is last bar on the segment currently being checked.
    'fPoint is the most extreme value found so far.
    fPoint = afData(lRite)
    lLeft = lRite

    ' lBar is the segment length including lRite. A left bar is considered only if it is more
    ' extreme than every bar to its right. Each qualifying length overwrites the result, so the
    ' longest one wins. A result of 0 means none was found, and it fails IsValidTrendRev.
    For lBar = 2 To mlMaxBars

      lLeft = lLeft - 1

      'first adjust for case where we don't have up to mlMaxBars bars yet.
      If lLeft < 0 Then Exit For

      'next, look for trend lines that reach the minimum bars and
      'otherwise only save when this point exceeds the previous point
      If mfDirSign * (afData(lLeft) - fPoint) > 0 Then

        fPoint = afData(lLeft)

        ' Relies on the ReverseFit done in FindTrendLine for this same right end.
        If lBar >= mlMinBars And _
           moTrendRev.IsGoodFit(CTrendLine.enuPolyOrder.enuQUAD, lBar) Then

          If GoodLeftAnchor(lLeft, lBar, afData, afClose) Then
            FindLeftAnchor = lBar
          End If
        End If
      End If
    Next

  End Function

  Private Function GoodLeftAnchor(ByVal lLeft As Integer, _
                                  ByVal lBars As Integer, _
                                  ByRef afData() As Single, ByRef afClose() As Single) As Boolean

    '  rev regression indicates that this segment can form a valid trendline.
    '  isolate the last segment... this should be above the prior segment
    '  that ended the major down trend
    '  we allow a 0.2% close below our new bottom

    '  ------------------------------------------------------
    '  if the data doesn't meet our needs for a trend line
    '  we can attain that quality by removing outliers

    Dim fY2 As Single
    Dim fMoveTest As Single
    Dim lMaxIndex As Integer
    Dim lType As Integer
    Dim lVal As Integer
    Dim adTempVals() As Single
    Dim adVals() As Single
    Dim fMaxGTail As Single
    Dim adR2 As Double

    '  make a segment out of the data just found
    ReDim adTempVals(lBars)
    For lType = 0 To lBars - 1
      adTempVals(lType) = afData(lLeft + lType)
    Next

    '  calculate the quadratic trend line for the created segment
    moTrendFor.ForwardFit(lBars, 0, adTempVals)
    'adR2 is correlation for the entire segment
    adR2 = moTrendFor.get_CoefR2(CTrendLine.enuPolyOrder.enuQUAD, lBars)

    '  make arrays to collect minor trend tails (green tails)
    ReDim adVals(lBars)
    For lType = 0 To lBars - 1
      fY2 = moTrendFor.Value(CTrendLine.enuPolyOrder.enuQUAD, lBars, lType + 1)
      ' Positive where the fitted curve lies beyond the data in the trend direction.
      adVals(lType) = mfDirSign * (fY2 - adTempVals(lType))
    Next

    '  the malOutLiers parameter sets the number of points that can be
    '  discarded to obtain a trend line... in general, these are getting
    '  smaller at shorter periods
    For lVal = 1 To malOutLiers(lBars)

      fMaxGTail = -99999!

      For lType = 0 To lBars - 1
        If fMaxGTail < adVals(lType) Then
          fMaxGTail = adVals(lType)
          lMaxIndex = lType
        End If
      Next

      ' If the worst residual is at the left anchor itself, this anchor is rejected.
      If lMaxIndex = 0 Then Return False

      '  set this one point to zero to suggest that this point doesn't exist
      adTempVals(lMaxIndex) = 0
      adVals(lMaxIndex) = 0

    Next

    '  calculate a best line segment using all bars but no outliers
    moTrendFor.ForwardFit(lBars, 0, adTempVals)

    '  must be an improved fit
    If moTrendFor.get_CoefR2(CTrendLine.enuPolyOrder.enuQUAD, lBars) < adR2 Then Return False

    adR2 = moTrendFor.get_CoefR2(CTrendLine.enuPolyOrder.enuQUAD, lBars)

    '  no rejection for peaks
    If System.Math.Abs(moTrendFor.Slope(CTrendLine.enuPolyOrder.enuQUAD, lBars, 1)) < 0.0001 Or _
       System.Math.Abs(moTrendFor.Slope(CTrendLine.enuPolyOrder.enuQUAD, lBars, lBars)) < 0.0001 Then Return False

    For lType = 0 To lBars - 1
      fY2 = moTrendFor.Value(CTrendLine.enuPolyOrder.enuQUAD, lBars, lType + 1)
      fMoveTest = mfDirSign * (fY2 - afClose(lLeft + lType))
      '  checking false breakout bars for significance
      '  if in the direction of the trend
      If fMoveTest < 0 AndAlso afClose(lLeft + lType) <> 0 Then
        ' Example for mfDirSign = 1: a fitted value of 100 and a close of 100.3 give -0.3 / 100.3,
        ' about -0.3%, which rejects. Closes of zero are skipped to avoid dividing by them.
        If fMoveTest / afClose(lLeft + lType) < -0.002 Then Return False
      End If
    Next

    GoodLeftAnchor = True

  End Function

  Private Sub MakeFitPretty(ByVal lBars As Integer, ByVal lPoint As Integer, _
                            ByRef afData() As Single)

    Dim fY2 As Single
    Dim adVals() As Single
    Dim lIndex As Integer
    Dim lMaxIndex As Integer
    Dim fMaxGTail As Single
    Dim lType As Integer
    Dim adTempVals() As Single

    '  make a segment out of the original data
    ReDim adTempVals(lBars)
    For lType = 0 To lBars - 1
      adTempVals(lType) = afData(lPoint + lType)
    Next

    '  make arrays to collect minor trend tails (green tails)
    ReDim adVals(lBars)
    For lType = 0 To lBars - 1
      ' Reads the forward fit made in BetterTrendLine just before this call.
      fY2 = moTrendFor.Value(CTrendLine.enuPolyOrder.enuQUAD, lBars, lType + 1)
      adVals(lType) = mfDirSign * (fY2 - adTempVals(lType))
    Next

    '  the malOutLiers parameter sets the number of points that can be
    '  discarded to obtain a trend line... in general, these are getting
    '  smaller at shorter periods
    '  note that this loop never removes the left and right anchors
    For lIndex = 1 To malOutLiers(lBars)

      fMaxGTail = -99999!

      ' Indices 0 and lBars - 1 are excluded, so the anchors keep their values. With lBars = 5,
      ' one bar among indices 1 to 3 is zeroed.
      For lType = 1 To lBars - 2
        If fMaxGTail < adVals(lType) Then
          fMaxGTail = adVals(lType)
          lMaxIndex = lType
        End If
      Next

      '  set this one point to zero to suggest that this point doesn't exist
      adTempVals(lMaxIndex) = 0
      adVals(lMaxIndex) = 0

    Next

    '  calculate a best line using the tempvals only
    moTrendFor.ForwardFit(lBars, 0, adTempVals)

  End Sub

  Private Sub PlotAllData(ByVal oPlot As IOTSystemPlot, ByVal lNumRec As Integer, _
                          ByVal fPrice As Single, _
                          ByVal nDownColor As Integer, ByVal nDownWidth As Short, ByVal nDownStyle As enuLineStyle, _
                          ByVal nUpColor As Integer, ByVal nUpWidth As Short, ByVal nUpStyle As enuLineStyle)

    ' ---------------------------------
    ' handle all indicator and label presentations
    ' ---------------------------------
    ' We have three options here.  The first is the simplest, which is to
    ' display nothing.  The second is to display the trend lines.  The final
    ' option is to display the trend lines and put up our explanation of why
    ' a potential break was not accepted.  We always show the trend line if
    ' a signal was found.  Otherwise the line and the explanatory text are
    ' shown according to the annotation option.

    If oPlot Is Nothing Then Exit Sub

    '  an OT signal was found!
    If mlBreakPoint <> 0 Then
      PlotTrendLine(oPlot, lNumRec, nDownColor, nDownWidth, nDownStyle, nUpColor, nUpWidth, nUpStyle)
    Else
      If mbShowLine Then PlotTrendLine(oPlot, lNumRec, nDownColor, nDownWidth, nDownStyle, nUpColor, nUpWidth, nUpStyle)
      If mbAnnotate Then PlotExplanation(oPlot, fPrice)
    End If

  End Sub

  Private Sub PlotTrendLine(ByVal oPlot As IOTSystemPlot, ByVal lNumRec As Integer, _
                              ByVal nDownColor As Integer, ByVal nDownWidth As Short, ByVal nDownStyle As enuLineStyle, _
                              ByVal nUpColor As Integer, ByVal nUpWidth As Short, ByVal nUpStyle As enuLineStyle)

    Dim lBar As Integer
    Dim afOutputVals() As Single
    Dim oStyle As enuLineStyle
    Dim nWidth As Short
    Dim lColor As Integer

    ' The array spans the whole series, but only mlIndexLeft to mlIndexRite are filled. Value
    ' takes a 1-based position within the fit of mlFitLength bars.
    ReDim afOutputVals(lNumRec)
    For lBar = mlIndexLeft To mlIndexRite
      afOutputVals(lBar) = moTrendFor.Value(CTrendLine.enuPolyOrder.enuQUAD, mlFitLength, lBar - mlIndexLeft + 1)
    Next

    ' Lines with mfDirSign < 0, the fit over lows, use the Down settings.
    If mfDirSign < 0 Then
      oStyle = nDownStyle
      nWidth = nDownWidth
      lColor = nDownColor
    Else
      oStyle = nUpStyle
      nWidth = nUpWidth
      lColor = nUpColor
    End If

    oPlot.PlotPriceIndicator(mlIndexLeft, mlIndexRite, afOutputVals, lColor, oStyle, nWidth)

  End Sub

  Private Sub PlotExplanation(ByVal oPlot As IOTSystemPlot, ByVal fPrice As Single)

    If msExplanation <> "" Then
      oPlot.PlotPriceText(mlIndexRite, fPrice, msExplanation)
    End If

  End Sub

End Class
