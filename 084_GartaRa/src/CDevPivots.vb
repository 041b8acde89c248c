' Two shared routines for swing analysis that keep no state between calls and do not call each
' other. bCalculatePivots advances a rising or falling swing tracker by one bar, and all of its
' state lives in its ByRef arguments. CalculateCountback fills a count-back line over a bar range.
' It keeps a chain of successively more extreme earlier values and rebuilds that chain as each new
' bar arrives.
Imports CallaRo

Public Class CDevPivots
	''' <summary>
	''' Call once per bar, in bar order. A positive nPivotType tracks a rising swing, a negative one
	''' a falling swing, and zero changes nothing. Bars that do not reverse return 0. A reversal
	''' returns the target that was crossed and sets bSignalOK, which this method never clears.
	''' </summary>
	Friend Shared Function bCalculatePivots(ByVal fHigh As Single, _
                            ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, _
                            ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, _
                            ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, _
                            ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, _
                            ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean, _
                            ByRef fTarget As Single, ByRef afCBL() As Single, ByRef afCBH() As Single) As Single
		' This length also sets how far the high arrays are shifted, so the high arrays must be at
		' least as long as afLowPivot.
		Dim nNumPivots As Integer = afLowPivot.Length
		Dim bFound As Boolean = False
		If nPivotType > 0 Then ' Uptrend
			If fHigh > fNewPivot Then
				fNewPivot = fHigh
				nNewPivotBar = nRec
				' In an uptrend the target only rises, to the larger of itself and this bar's
				' afCBL. The downtrend branch mirrors this with Min and afCBH.
				fTarget = Math.Max(fTarget, afCBL(nRec))
				Return 0
			Else
				' Example: pivot 10, target 8, high 9.5 and measure 7.9. Since 7.9 < 8, the 10
				' becomes high pivot 0, the swing restarts downward from this bar's low, and 8 is
				' returned.
				If afMeasure(nRec) < fTarget Then
					For nCtr As Integer = nNumPivots - 1 To 1 Step -1
						afHighPivot(nCtr) = afHighPivot(nCtr - 1)
						anHighBar(nCtr) = anHighBar(nCtr - 1)
					Next nCtr
					afHighPivot(0) = fNewPivot
					anHighBar(0) = nNewPivotBar
					nPivotType = -1
					fNewPivot = fLow
					nNewPivotBar = nRec
					bSignalOK = True
					Dim fTmpTarget As Single = fTarget
					fTarget = afCBH(nRec)
					Return fTmpTarget
				Else
					fTarget = Math.Max(fTarget, afCBL(nRec))
					Return 0
				End If
			End If
		ElseIf nPivotType < 0 Then ' Downtrend
			If fLow < fNewPivot Then
				fNewPivot = fLow
				nNewPivotBar = nRec
				fTarget = Math.Min(fTarget, afCBH(nRec))
				Return 0
			Else
				If afMeasure(nRec) > fTarget Then
					For nCtr As Integer = nNumPivots - 1 To 1 Step -1
						afLowPivot(nCtr) = afLowPivot(nCtr - 1)
						anLowBar(nCtr) = anLowBar(nCtr - 1)
					Next nCtr
					afLowPivot(0) = fNewPivot
					anLowBar(0) = nNewPivotBar
					nPivotType = 1
					fNewPivot = fHigh
					nNewPivotBar = nRec
					bSignalOK = True
					Dim fTmpTarget As Single = fTarget
					fTarget = afCBL(nRec)
					Return fTmpTarget
				Else
					fTarget = Math.Min(fTarget, afCBH(nRec))
					Return 0
				End If
			End If
		End If
		Return 0
	End Function
	''' <summary>
	''' afGuppyCBL must already reach index nStartRec+nNumRec-1, because it is written here but
	''' never allocated. bHigh True collects successively greater values and False successively
	''' smaller ones; equal values are never collected.
	''' </summary>
	Friend Shared Function CalculateCountback(ByVal nStartRec As Integer, _
                                              ByVal nNumRec As Integer, ByVal afValues() As Single, _
                                              ByVal nPeriods As Integer, ByVal bHigh As Boolean, _
                                              ByRef afGuppyCBL() As Single) As Boolean
		Dim nEndRec As Integer = nStartRec + nNumRec - 1
		If nStartRec < 0 Then Return False
		If nPeriods < 1 Then Return False
		If afValues Is Nothing OrElse afValues.Length = 0 Then Return False
		Dim nCBCtr As Integer, fCBArr(2 * nPeriods) As Single, _
																		   nCBBar(2 * nPeriods) As Integer
		Dim nCount As Integer
		Dim nCBArrCount As Integer
		Dim nRec As Integer
		fCBArr(0) = afValues(nStartRec)
		nCBArrCount = 1
		nCount = 1
		Dim nStartRec2 As Integer, nStartRec3 As Integer, nRec3 As Integer, nCopyCount As Integer, _
																														   nRec2 As Integer
		' Seeds the chain by walking back from nStartRec. Example: nPeriods 3, bHigh True, values
		' 5,7,4,6,3 and nStartRec 4. The anchor is 3, then 6 and 7 are kept, so bar 4's line is 7.
		For nRec = 0 To nStartRec
			If CBool(IIf(bHigh, afValues(nStartRec - nRec) > fCBArr(nCBArrCount - 1), _
					  afValues(nStartRec - nRec) < fCBArr(nCBArrCount - 1))) = True Then
				fCBArr(nCBArrCount) = afValues(nStartRec - nRec)
				nCBBar(nCBArrCount) = nStartRec - nRec
				nCount += 1
				nCBArrCount += 1
				If nCBArrCount = nPeriods OrElse nCBArrCount > 2 * nPeriods Then Exit For
			End If
		Next nRec
		nCBCtr = Math.Min(nCount, nPeriods)
		If nCBCtr > 0 Then afGuppyCBL(nStartRec) = fCBArr(nCBCtr - 1)
		For nRec = nStartRec + 1 To nEndRec
			' A value beyond the anchor keeps the chain in order. It is therefore pushed in front
			' of the anchor and the chain grows by one.
			If CBool(IIf(bHigh, _
					 afValues(nRec) < fCBArr(0), afValues(nRec) > fCBArr(0))) = True Then
				nCount += 1
				If nCount > fCBArr.Length Then
					ReDim Preserve fCBArr(nCount + 10), nCBBar(nCount + 10)
				End If
				For nRec2 = 1 To nCount - 1
					fCBArr(nCount - nRec2) = fCBArr(nCount - nRec2 - 1)
					nCBBar(nCount - nRec2) = nCBBar(nCount - nRec2 - 1)
				Next nRec2
				fCBArr(0) = afValues(nRec)
				nCBBar(0) = nRec
			Else
				' Otherwise the new value replaces the anchor, and for bHigh the entries it is not
				' below are dropped. nRec2 stops at the first entry that is kept, or at nCount if
				' none is kept.
				For nRec2 = 1 To nCount - 1
					If CBool(IIf(bHigh, _
							afValues(nRec) < fCBArr(nRec2), _
							afValues(nRec) > fCBArr(nRec2))) = True Then Exit For
				Next nRec2
				fCBArr(0) = afValues(nRec)
				nCBBar(0) = nRec
				nCBArrCount = 1
				nCopyCount = nCount - nRec2
				For nRec3 = 1 To nCopyCount
					fCBArr(nRec3) = fCBArr(nRec2 + nRec3 - 1)
					nCBBar(nRec3) = nCBBar(nRec2 + nRec3 - 1)
					nCBArrCount += 1
				Next nRec3
				' Refills the chain up to nPeriods entries by scanning back from the bar before
				' the last kept entry. A scan that finds nothing leaves nRec2 at -1, which ends
				' the refilling.
				For nStartRec3 = nCopyCount + 1 To nPeriods - 1
					nStartRec2 = nCBBar(nStartRec3 - 1) - 1
					For nRec2 = nStartRec2 To 0 Step -1
						If CBool(IIf(bHigh, afValues(nRec2) > fCBArr(nStartRec3 - 1), afValues(nRec2) < fCBArr(nStartRec3 - 1))) = True Then
							fCBArr(nStartRec3) = afValues(nRec2)
							nCBBar(nStartRec3) = nRec2
							nCBArrCount += 1
							Exit For
						End If
					Next nRec2
					If nRec2 < 0 Then Exit For
				Next nStartRec3
				nCount = nCBArrCount
			End If
			nCBCtr = Math.Min(nPeriods, nCount)
			If nCBCtr > 0 Then afGuppyCBL(nRec) = fCBArr(nCBCtr - 1)
		Next nRec
		Return True
	End Function
End Class
