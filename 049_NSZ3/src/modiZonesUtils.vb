''' <summary>
''' Locates demand and supply zones bar by bar and returns them as per-bar arrays sized to the
''' record count: the long array holds the zone level, the short array holds the open of a nearby
''' candle found by scanning back from the pivot, and two integer arrays hold the zone's pivot bar
''' and that scanned bar. Both functions first compute Wilder volatility, then feed each bar to the
''' library's pivot routine and act only when it reports a pivot. A zone lives until its projection
''' window passes or price moves beyond it by the excursion multiple of ATR. The four system classes
''' call these functions and look for closes crossing the returned arrays.
''' </summary>
Public Module modiZonesUtils

Public Function Demand(fPivotSense As Single, _
                       nATRPeriods As Integer, _
                       nPivotTolerance As Integer, _
                       nProjection As Integer, _
                       fExcursion As Single, _
                       oDP As CallaRo.CNSDPBase, _
                       oIndicators As CallaRo.CIndicatorLibBase, _
                       ByRef afLongIndicator() As Single, _
                       ByRef afShortIndicator() As Single, _
                       ByRef anLongAnchor() As Integer, _
                       ByRef anShortAnchor() As Integer) As Boolean
    
   ' Per-bar ATR, used both by the pivot routine and to scale the excursion test.
   Dim fATR(oDP.NumRec - 1) As Single

   Dim nStartLoop As Integer

   Dim nLastLowPivotAnchor As Integer
   Dim nLastHighPivotAnchor As Integer
   Dim nStartIndex As Integer
   Dim nFractalDepth As Integer
   Dim fLastHigh As Single
   Dim fLastLow As Single
   Dim fLastLowPivot As Single
   Dim fRallyHigh As Single

   Dim rLocalHigh As Single
   Dim rLocalLow As Single
   Dim rNextLow(1) As Single
   Dim rNextHigh(1) As Single
   Dim nDownPivot(1) As Integer
   Dim nUpPivot(1) As Integer
   Dim bLowPivot, bHighPivot As Boolean

   Dim nCurrZoneLength As Integer
   Dim J As Integer ' loop counter
   Dim sMsg As String

   Dim rHigh() As Single
   Dim rLow() As Single
   Dim rClose() As Single
   Dim rOpen() As Single

   Dim lNumRec As Integer

   ' Resized and zero-filled here, so any early exit still leaves the caller arrays of full length
   ' with every value zero.
   ReDim afLongIndicator(oDP.NumRec - 1)
   ReDim afShortIndicator(oDP.NumRec - 1)

   ' ---------------------------------
   ' indicator value is valid
   ' at record UBound (volatility)
   ' ---------------------------------
   nStartLoop = 2 * nATRPeriods + 1

   ' With the default 14 ATR periods the loop starts at 29, so fewer than 30 records ends here and
   ' the function returns its default False.
   If (nStartLoop > oDP.NumRec - 1) Then
      Exit Function
   End If
   
   rHigh = oDP.ArrHigh
   rLow = oDP.ArrLow
   rClose = oDP.ArrClose
   rOpen = oDP.ArrOpen

   If Not oIndicators.indWildersVolatility(0, oDP.NumRec, rHigh, rLow, rClose, nATRPeriods, fATR) Then
      Exit Function
   End If

   ' Seeds the pivot state variables, passing 0 and nStartLoop as the last two arguments, before
   ' the main loop feeds one bar at a time.
   Call oIndicators.indInitializeWTPivots(rHigh, rLow, rClose, nLastLowPivotAnchor, _
                                          fLastLow, nStartIndex, nUpPivot, rNextLow, nDownPivot, _
                                          rNextHigh, bLowPivot, 0, nStartLoop)

   ' ---------------------------------
   ' Main loop
   ' ---------------------------------
   Dim i As Integer
   For i = nStartLoop To oDP.NumRec - 1

      Call oIndicators.indWTPivots(rHigh(i), rLow(i), rClose(i), rClose, i, _
                                        nLastLowPivotAnchor, fLastLow, nStartIndex, nUpPivot, _
                                        rNextLow, nDownPivot, rNextHigh, fPivotSense, bLowPivot, fATR)

      ' -------------------------------------
      ' Locates Demand Zones
      ' -------------------------------------
      If bLowPivot Then
         ' A new zone is taken only on the first pivot or one whose bar is later than the current
         ' zone's; an equal or earlier pivot bar is ignored.
         If nCurrZoneLength = 0 OrElse nUpPivot(0) > nCurrZoneLength Then
            nCurrZoneLength = nUpPivot(0)
            ' Accepts the pivot only if it is recent: at i=105, a pivot at bar 103 with tolerance
            ' 3 gives 2 <= 3. If it is rejected, the zone bar still moves but the old level is
            ' kept.
            If i - nCurrZoneLength <= nPivotTolerance Then
               fLastLowPivot = rNextLow(0)
               fRallyHigh = 0
               ' Scans back from the pivot bar toward bar 0 for the nearest down candle (open
               ' above close) and takes its open; with none found the value stays 0.
               For J = nCurrZoneLength To 0 Step -1
                  If rOpen(J) > rClose(J) Then
                     fRallyHigh = rOpen(J)
                     Exit For
                  End If
               Next J
            End If
         End If
         bLowPivot = False
      End If      ' @ bLowPivot

      ' Expires the zone after the projection window: a pivot at bar 100 with projection 20 is
      ' cleared from bar 121 on.
      If i > nCurrZoneLength + nProjection Then
         fLastLowPivot = 0
      Else
         ' With level 50, ATR 1.2 and excursion 2, a close below 47.6 clears the zone.
         If rClose(i) < fLastLowPivot - fExcursion * fATR(i) Then
            fLastLowPivot = 0
         End If
      End If
      afLongIndicator(i) = fLastLowPivot
      anLongAnchor(i) = Math.Max(0, nCurrZoneLength)
      ' After a completed scan with no match, J ends at -1 and is clamped to 0; if no scan has run
      ' yet, J is still 0.
      anShortAnchor(i) = Math.Max(0, J)
      ' While no zone is active, the short value stays at the zero left by ReDim.
      If fLastLowPivot > 0 Then
         afShortIndicator(i) = fRallyHigh
      End If
   Next i
   ' -----------------------
   ' Successful completion
   ' -----------------------
   Demand = True

End Function

Public Function Supply(fPivotSense As Single, _
                       nATRPeriods As Integer, _
                       nPivotTolerance As Integer, _
                       nProjection As Integer, _
                       fExcursion As Single, _
                       oDP As CallaRo.CNSDPBase, _
                       oIndicators As CallaRo.CIndicatorLibBase, _
                       ByRef afLongIndicator() As Single, _
                       ByRef afShortIndicator() As Single, _
                       ByRef anLongAnchor() As Integer, _
                       ByRef anShortAnchor() As Integer) As Boolean
   Dim fATR(oDP.NumRec - 1) As Single

   Dim nStartLoop As Integer

   Dim nLastLowPivotAnchor As Integer
   Dim nLastHighPivotAnchor As Integer
   Dim nStartIndex As Integer
   Dim nFractalDepth As Integer
   Dim fLastHigh As Single
   Dim fLastLow As Single
   Dim fLastHighPivot As Single
   Dim fBaseLow As Single

   Dim rLocalHigh As Single
   Dim rLocalLow As Single
   Dim rNextLow(1) As Single
   Dim rNextHigh(1) As Single
   Dim nDownPivot(1) As Integer
   Dim nUpPivot(1) As Integer
   Dim bLowPivot, bHighPivot As Boolean

   Dim nCurrZoneLength As Integer
   Dim J As Integer ' loop counter
   Dim sMsg As String

   Dim rHigh() As Single
   Dim rLow() As Single
   Dim rClose() As Single
   Dim rOpen() As Single

   Dim lNumRec As Integer

   ReDim afLongIndicator(oDP.NumRec - 1)
   ReDim afShortIndicator(oDP.NumRec - 1)

   ' ---------------------------------
   ' indicator value is valid
   ' at record UBound (volatility)
   ' ---------------------------------
   nStartLoop = 2 * nATRPeriods + 1
   If (nStartLoop > oDP.NumRec - 1) Then
      Exit Function
   End If

   rHigh = oDP.ArrHigh
   rLow = oDP.ArrLow
   rClose = oDP.ArrClose
   rOpen = oDP.ArrOpen

   If Not oIndicators.indWildersVolatility(0, oDP.NumRec, rHigh, rLow, rClose, nATRPeriods, fATR) Then
      Exit Function
   End If

   Call oIndicators.indInitializeWTPivots(rHigh, rLow, rClose, nLastLowPivotAnchor, _
                                          fLastLow, nStartIndex, nUpPivot, rNextLow, nDownPivot, _
                                          rNextHigh, bLowPivot, 0, nStartLoop)
   ' ---------------------------------
   ' Main loop
   ' ---------------------------------
   Dim i As Integer
   For i = nStartLoop To oDP.NumRec - 1

      Call oIndicators.indWTPivots(rHigh(i), rLow(i), rClose(i), rClose, i, _
                                   nLastLowPivotAnchor, fLastLow, nStartIndex, nUpPivot, _
                                   rNextLow, nDownPivot, rNextHigh, fPivotSense, bLowPivot, fATR)

      ' -------------------------------------
      ' Locates Supply Zones
      ' -------------------------------------
      If bLowPivot Then
         ' Mirrors Demand but reads the down-pivot bar and the next-high level, with the same rule
         ' that only a later pivot bar replaces the zone.
         If nCurrZoneLength = 0 OrElse nDownPivot(0) > nCurrZoneLength Then
            nCurrZoneLength = nDownPivot(0)
            If i - nCurrZoneLength <= nPivotTolerance Then
               fLastHighPivot = rNextHigh(0)
               fBaseLow = 0
               ' Looks back from the pivot bar for the nearest up candle (close above open) and
               ' uses its open as the base low, or 0 when none exists.
               For J = nCurrZoneLength To 0 Step -1
                  ' locates greatest low in the Base
                  If rClose(J) > rOpen(J) Then
                     fBaseLow = rOpen(J)
                     anShortAnchor(i) = J
                     Exit For
                  End If
               Next J
            End If
         End If
         bLowPivot = False
      End If
      If i > nCurrZoneLength + nProjection Then
         fLastHighPivot = 0
      Else
         ' Clears the zone once the close rises above the level plus the excursion multiple of
         ' ATR, the upward counterpart of the demand test.
         If rClose(i) > fLastHighPivot + fExcursion * fATR(i) Then
            fLastHighPivot = 0
         End If
      End If
      ' The supply level goes into the array passed as the first indicator argument, which the
      ' supply systems pass as their short array.
      afLongIndicator(i) = fLastHighPivot
      anLongAnchor(i) = Math.Max(0, nCurrZoneLength)
      anShortAnchor(i) = Math.Max(0, J)
      If fLastHighPivot > 0 Then
         afShortIndicator(i) = fBaseLow
      End If
   Next i

   ' -----------------------
   ' Successful completion
   ' -----------------------
   Supply = True

End Function
End Module
