''' <summary>
''' Detects and removes the price jumps that stock splits and dividends leave in bar history. Before
''' editing, each date-based AdjustForSplit overload asks IsSplitApplied whether the split-date open
''' already lines up with the prior close once scaled by the ratio. A result of 1 means the history
''' already carries the split and is left alone; otherwise bars dated before the split are scaled,
''' or shifted by the dividend amount. ScanForSplit looks for such jumps without a known ratio, and
''' ParseRatio and RatioToString convert between "n:m" text and the multiplier.
''' </summary>
Module modSplitUtils

   ''' <summary>
   ''' Relative gap, measured against the split-day open, under which the scaled previous close
   ''' counts as matching; 0.2 is 20%.
   ''' </summary>
   Public Const MAX_SPLIT_CHANGE_PCT As Single = 0.2

   'Determines if split applied, not applied, or cannot figure it out, based only on ratio, closing price, and price change percent
   Public Function IsSplitApplied(ByVal atBars() As TypeBar, ByVal dSplitDate As Date, ByVal bDividend As Boolean, ByVal fRatio As Single) As Integer
      Dim nRec As Integer

      ' A null array or a split after the last bar gives 0, meaning the data cannot decide.
      If atBars Is Nothing OrElse dSplitDate > atBars(atBars.Length - 1).dDate Then
         Return 0
      End If

      nRec = modPrilaVikStorage.FindBar(atBars, atBars.Length, dSplitDate, False)

      ' The found bar needs a bar before it to supply a previous close, so an index below 1 also
      ' gives 0.
      If nRec <= 0 Then
         Return 0
      End If

      Return IsSplitApplied(atBars(nRec).tQuote.fOpen, atBars(nRec - 1).tQuote.fClose, bDividend, fRatio, modSplitUtils.MAX_SPLIT_CHANGE_PCT)

   End Function

   'Determines if split applied, not applied, or cannot figure it out, based only on ratio, closing price, and price change percent
   Public Function IsSplitApplied(ByVal adDate As Date(), ByVal afOpen As Single(), ByVal afClose As Single(), ByVal dSplitDate As Date, ByVal bDividends As Boolean, ByVal fRatio As Single, ByVal fErrorMargin As Single) As Integer
      Dim nRec As Integer

      If adDate Is Nothing OrElse dSplitDate > adDate(adDate.Length - 1) Then
         Return 0
      End If

      nRec = modPrilaVikStorage.FindBar(adDate, adDate.Length, dSplitDate, False)
      If nRec <= 0 Then
         Return 0
      End If

      Return IsSplitApplied(afOpen(nRec), afClose(nRec - 1), bDividends, fRatio, fErrorMargin)

   End Function

   'Determines if split applied, not applied, or cannot figure it out, based only on ratio, closing price, and price change percent
   Public Function IsSplitApplied(ByVal tCurQuote As TypeQuote, ByVal tPrevQuote As TypeQuote, ByVal bDividend As Boolean, ByVal fRatio As Single, ByVal fErrorMargin As Single) As Boolean

      ' True only when the core check returns 1, so dividends always give False.
      Return IsSplitApplied(tCurQuote.fOpen, tPrevQuote.fClose, bDividend, fRatio, fErrorMargin) > 0

   End Function

   Public Function IsSplitApplied(ByVal fCurOpen As Single, ByVal fPrevClose As Single, ByVal bDividend As Boolean, ByVal fRatio As Single, ByVal fMaxChangePct As Single) As Integer
      If bDividend Then
         Return -1
      End If

      ' With ratio 0.5, a previous close of 100 and an open of 50 give 0, under 0.2, so -1 (gap
      ' still there); an already adjusted close of 50 gives |25 - 50| / 50 = 0.5, so 1. A zero
      ' open makes the quotient infinite or NaN, the test fails and 1 is returned.
      If Math.Abs((fPrevClose * fRatio - fCurOpen) / fCurOpen) < fMaxChangePct Then
         Return -1
      End If

      Return 1

   End Function

   ''' <summary>
   ''' Returns 0 when there is nothing to do, 1 when the history already carries the split, and -1
   ''' after adjusting; in dividend mode fSplitRatio is an amount subtracted from prices, not a
   ''' multiplier.
   ''' </summary>
   Public Function AdjustForSplit(ByRef atBarData() As TypeBar, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal dSplitDate As Date, ByVal fSplitRatio As Single, ByVal bDividends As Boolean, ByVal bReverse As Boolean, ByVal nType As CallaRo.enuSymbolType) As Integer

      Dim i As Integer
      Dim atBars() As TypeBar

      If atBarData Is Nothing OrElse atBarData.Length = 0 Then
         Return 0
      End If

      If fSplitRatio = 0 Then
         Return 0
      End If

      ' Reversing undoes an earlier adjustment: a dividend amount is negated so it is added back,
      ' and a split multiplier is inverted, e.g. 0.5 becomes 2.
      If bReverse Then
         If bDividends Then
            fSplitRatio = -fSplitRatio
         Else
            fSplitRatio = 1 / fSplitRatio
         End If
      End If

      ' The whole-array case checks the caller's own array; a sub-range is copied so the check
      ' sees only those bars.
      If nStartRec = 0 And nNumRec = atBarData.Length Then
         atBars = atBarData
      Else
         ReDim atBars(nNumRec - 1)
         Array.Copy(atBarData, nStartRec, atBars, 0, nNumRec)
      End If

      If IsSplitApplied(atBars, dSplitDate, bDividends, fSplitRatio) > 0 Then
         Return 1
      End If

      ' Indices stay absolute into atBarData, and the loop stops at the array end or the first bar
      ' dated on or after the split.
      For i = nStartRec To (nStartRec + nNumRec - 1)
         If i >= atBarData.Length Then
            Exit For
         End If
         If atBarData(i).dDate >= dSplitDate Then
            Exit For
         End If

         If bDividends Then
            atBarData(i).tQuote.fOpen -= fSplitRatio
            atBarData(i).tQuote.fHigh -= fSplitRatio
            atBarData(i).tQuote.fLow -= fSplitRatio
            atBarData(i).tQuote.fClose -= fSplitRatio
         Else
            atBarData(i).tQuote.fOpen *= fSplitRatio
            atBarData(i).tQuote.fHigh *= fSplitRatio
            atBarData(i).tQuote.fLow *= fSplitRatio
            atBarData(i).tQuote.fClose *= fSplitRatio
            ' Volume moves opposite to price, e.g. a 0.5 multiplier doubles it, except for
            ' futures.
            If nType <> CallaRo.enuSymbolType.enuPrimateFuture Then
               atBarData(i).tQuote.fVolume = CSng(atBarData(i).tQuote.fVolume / fSplitRatio)
            End If
         End If

      Next i

      Return -1

   End Function

   ''' <summary>
   ''' Same steps on parallel arrays over indices 0 to nNumRec - 1; afClose is passed by value, yet
   ''' its elements still change in the caller's array.
   ''' </summary>
   Public Function AdjustForSplit(ByRef adDate As Date(), ByRef afOpen As Single(), ByRef afHigh As Single(), ByRef afLow As Single(), ByVal afClose As Single(), ByRef afVolume As Single(), ByVal nNumRec As Integer, ByVal dSplitDate As Date, ByVal fSplitRatio As Single, ByVal bDividends As Boolean, ByVal bReverse As Boolean) As Integer

      Dim i As Integer

      If nNumRec = 0 OrElse fSplitRatio = 0 Then
         Return 0
      End If

      If bReverse Then
         If bDividends Then
            fSplitRatio = -fSplitRatio
         Else
            fSplitRatio = 1 / fSplitRatio
         End If
      End If

      If IsSplitApplied(adDate, afOpen, afClose, dSplitDate, bDividends, fSplitRatio, MAX_SPLIT_CHANGE_PCT) > 0 Then
         Return 1
      End If

      For i = 0 To (nNumRec - 1)
         If adDate(i) >= dSplitDate Then
            Exit For
         End If

         If bDividends Then
            afOpen(i) -= fSplitRatio
            afHigh(i) -= fSplitRatio
            afLow(i) -= fSplitRatio
            afClose(i) -= fSplitRatio
         Else
            afOpen(i) *= fSplitRatio
            afHigh(i) *= fSplitRatio
            afLow(i) *= fSplitRatio
            afClose(i) *= fSplitRatio
            afVolume(i) = CSng(afVolume(i) / fSplitRatio)
         End If

      Next i

      Return -1
   End Function

   ''' <summary>
   ''' Applies the ratio to one quote with no date or already-applied check, and always rescales
   ''' volume.
   ''' </summary>
   Public Sub AdjustForSplit(ByRef tQuote As TypeQuote, ByVal fSplitRatio As Single, ByVal bDividends As Boolean, ByVal bReverse As Boolean)
      If fSplitRatio = 0 Then
         Return
      End If

      If bReverse Then
         If bDividends Then
            fSplitRatio = -fSplitRatio
         Else
            fSplitRatio = 1 / fSplitRatio
         End If
      End If

      If bDividends Then
         tQuote.fOpen -= fSplitRatio
         tQuote.fHigh -= fSplitRatio
         tQuote.fLow -= fSplitRatio
         tQuote.fClose -= fSplitRatio
      Else
         tQuote.fOpen *= fSplitRatio
         tQuote.fHigh *= fSplitRatio
         tQuote.fLow *= fSplitRatio
         tQuote.fClose *= fSplitRatio
         tQuote.fVolume = CSng(tQuote.fVolume / fSplitRatio)
      End If
   End Sub

   ''' <summary>
   ''' Walks back from the newest bar and reports the latest one whose open, high, low and close all
   ''' moved by at least fErrorMargin relative to the previous bar, using the core check with a
   ''' ratio of 1.
   ''' </summary>
   Public Function ScanForSplit(ByVal atBarData() As TypeBar, ByVal bDividend As Boolean, ByRef dSplit As Date, ByRef nSplitRec As Integer, ByRef fSplitRatio As Single, ByVal fErrorMargin As Single) As Boolean
      Dim i As Integer

      If atBarData Is Nothing OrElse atBarData.Length = 0 Then
         Return False
      End If

      For i = atBarData.Length - 1 To 1 Step -1
         If atBarData(i).tQuote.fClose = 0 Then
            Continue For
         End If

         ' For dividends the core check always returns -1, so nothing is found and the result is
         ' False.
         If IsSplitApplied(atBarData(i - 1).tQuote.fOpen, atBarData(i).tQuote.fOpen, bDividend, 1, fErrorMargin) <= 0 Then
            Continue For
         End If
         If IsSplitApplied(atBarData(i - 1).tQuote.fHigh, atBarData(i).tQuote.fHigh, bDividend, 1, fErrorMargin) <= 0 Then
            Continue For
         End If
         If IsSplitApplied(atBarData(i - 1).tQuote.fLow, atBarData(i).tQuote.fLow, bDividend, 1, fErrorMargin) <= 0 Then
            Continue For
         End If
         If IsSplitApplied(atBarData(i - 1).tQuote.fClose, atBarData(i).tQuote.fClose, bDividend, 1, fErrorMargin) <= 0 Then
            Continue For
         End If

         dSplit = atBarData(i).dDate
         nSplitRec = i
         ' New close over old, rounded to four places, e.g. closes 100 then 50 give 0.5.
         fSplitRatio = CSng(Math.Round(atBarData(i).tQuote.fClose / atBarData(i - 1).tQuote.fClose, 4))
         Return True

      Next i

      Return False

   End Function

   ''' <summary>
   ''' True as soon as any of the four prices differs from tQuote1's by more than fMaxChange of
   ''' tQuote1's value.
   ''' </summary>
   Public Function ScanForPercentChange(ByVal tQuote1 As TypeQuote, ByVal tQuote2 As TypeQuote, ByVal fMaxChange As Single) As Boolean
      If IsBigPercentChange(tQuote1.fOpen, tQuote2.fOpen, fMaxChange, 0) Then
         Return True
      End If
      If IsBigPercentChange(tQuote1.fHigh, tQuote2.fHigh, fMaxChange, 0) Then
         Return True
      End If
      If IsBigPercentChange(tQuote1.fLow, tQuote2.fLow, fMaxChange, 0) Then
         Return True
      End If
      If IsBigPercentChange(tQuote1.fClose, tQuote2.fClose, fMaxChange, 0) Then
         Return True
      End If
      Return False
   End Function

   Public Function IsBigPercentChange(ByVal fValue1 As Single, ByVal fValue2 As Single, ByVal fMaxChange As Single, ByRef fActualChange As Single) As Boolean
      ' A zero base gives no ratio, so a large placeholder change is reported and only a non-zero
      ' second value counts as big.
      If fValue1 = 0 Then
         fActualChange = 1000000.0
         Return (fValue2 <> 0)
      End If

      fActualChange = Math.Abs((fValue2 - fValue1) / fValue1)
      ' The test is strict: 10 to 12 with fMaxChange 0.2 gives exactly 0.2 and is not big.
      Return (fActualChange > fMaxChange)
   End Function

   ''' <summary>
   ''' Turns split text into the multiplier for older prices, e.g. "2:1" gives 0.5; other numeric
   ''' text is converted directly, and anything else gives 0, which AdjustForSplit treats as nothing
   ''' to do.
   ''' </summary>
   Public Function ParseRatio(ByVal sRatio As String) As Single
      Dim sRatioCompare As String

      'Put common conditions first so we don't unnecessarily do string compares
      sRatioCompare = Trim(sRatio)
      Select Case sRatioCompare
         Case "2:1" : Return 0.5
         Case "3:1" : Return 0.33333334
         Case "3:2" : Return 0.6666667
         Case "5:4" : Return 0.8
         Case "4:1" : Return 0.25
         Case "5:3" : Return 0.6
         Case "8:3" : Return 0.375
         Case "11:10" : Return 0.90909094
         Case Else
            If IsNumeric(sRatio) Then
               Return CSng(sRatio)
            Else
               Return 0
            End If
      End Select
   End Function

   Public Function RatioToString(ByVal fRatio As Single) As String
         ' Checks run in order and the first match decides, but no window holds a ratio checked
         ' after it, so each listed ratio gets its own label, e.g. 0.375 gives "8:3". Ratios in no
         ' window come back as plain numbers, e.g. 2 gives "2".
         If Math.Abs(fRatio - 0.5) < 0.05 Then
            Return "2:1"
         End If

         If Math.Abs(fRatio - 0.333) < 0.02 Then
            Return "3:1"
         End If

         If Math.Abs(fRatio - 0.666) < 0.03 Then
            Return "3:2"
         End If

         If Math.Abs(fRatio - 0.8) < 0.05 Then
            Return "5:4"
         End If

         If Math.Abs(fRatio - 0.25) < 0.04 Then
            Return "4:1"
         End If

         If Math.Abs(fRatio - 0.6) < 0.03 Then
            Return "5:3"
         End If

         If Math.Abs(fRatio - 0.375) < 0.02 Then
            Return "8:3"
         End If

         ' This window spans about 0.76 to 1.06, so 0.9 or 1.0 also give "11:10".
         If Math.Abs(fRatio - 0.909) < 0.15 Then
            Return "11:10"
         End If

         Return CStr(fRatio)

   End Function

End Module
