' Tracks swing highs and lows bar by bar as a small state machine over fixed-length pivot
' histories, where slot 0 holds the most recent pivot. bInitializePivots runs first to seed the
' histories and pick a starting direction. bCalculatePivots is then called once per bar with the
' same ByRef state; it either extends the current candidate extreme or confirms it as a pivot once
' the measure reverses by an ATR-scaled amount. nFindPivots searches the resulting histories for a
' pivot near a given price level.
Option Explicit On
Option Strict Off
Imports CallaRo
Imports PelviLix

Public Class CPivots

#Region "Protected Members"

#End Region

#Region "Public Methods"

	
#Region "Private Methods"

	''' <summary>
	''' Slots 1 onward start as the close at nStart, so the histories hold no distinct pivots yet.
	''' The direction is up when this bar's high exceeds the previous bar's high, which requires
	''' nStart to be at least 1. Only slot 0 of the opposite-side history is seeded.
	''' </summary>
	Friend Shared Function bInitializePivots(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean, ByVal PivotCount As Integer, ByVal nStart As Integer) As Boolean
		Dim i As Integer

		For i = 1 To PivotCount - 1
			afHighPivot(i) = afClose(nStart)
			afLowPivot(i) = afClose(nStart)
			anLowBar(i) = nStart
			anHighBar(i) = nStart
		Next i

		If afHigh(nStart) > afHigh(nStart - 1) Then
			nPivotType = 1
			anLowBar(0) = nStart
			afLowPivot(0) = afLow(nStart)
			fNewPivot = afHigh(nStart)
			nNewPivotBar = nStart
		Else
			nPivotType = -1
			anHighBar(0) = nStart
			afHighPivot(0) = afHigh(nStart)
			fNewPivot = afLow(nStart)
			nNewPivotBar = nStart
		End If

		bSignalOK = False
	End Function

	Friend Shared Function bCalculatePivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean, ByRef afATR() As Single) As Boolean
		Dim PivotCount As Integer = afLowPivot.Length
		Dim bNewPivot As Boolean = False

		If nPivotType > 0 Then
			If fHigh > fNewPivot Then
				fNewPivot = fHigh
				nNewPivotBar = nRec
			Else
				' A high pivot is confirmed when the measure drops more than fPivotSense ATRs
				' below its value at the candidate bar. For example, with 105 at the candidate, a
				' sense of 2 and an ATR of 1.5, it is confirmed only once the measure falls below
				' 102. Each history entry then moves down one slot and the oldest is dropped.
				If afMeasure(nRec) < afMeasure(nNewPivotBar) - fPivotSense * afATR(nRec) Then
					Dim i As Integer
					For i = PivotCount - 1 To 1 Step -1
						afHighPivot(i) = afHighPivot(i - 1)
						anHighBar(i) = anHighBar(i - 1)
					Next i

					afHighPivot(0) = fNewPivot
					anHighBar(0) = nNewPivotBar

					nPivotType = -1
					fNewPivot = fLow
					nNewPivotBar = nRec
					bSignalOK = True
				End If
			End If
		ElseIf nPivotType < 0 Then
			If fLow < fNewPivot Then
				fNewPivot = fLow
				nNewPivotBar = nRec
			Else
				If afMeasure(nRec) > afMeasure(nNewPivotBar) + fPivotSense * afATR(nRec) Then
					Dim i As Integer
					For i = PivotCount - 1 To 1 Step -1
						afLowPivot(i) = afLowPivot(i - 1)
						anLowBar(i) = anLowBar(i - 1)
					Next i

					afLowPivot(0) = fNewPivot
					anLowBar(0) = nNewPivotBar
					nPivotType = 1
					fNewPivot = fHigh
					nNewPivotBar = nRec
					bSignalOK = True
				End If
			End If
		End If

		' Reports true once the two oldest slots of both histories refer to different bars,
		' meaning enough pivots have been confirmed to fill them. PivotCount must be at least 2.
		If anLowBar(PivotCount - 1) <> anLowBar(PivotCount - 2) And anHighBar(PivotCount - 1) <> anHighBar(PivotCount - 2) Then
			bNewPivot = True
		End If

		Return bNewPivot
	End Function

	Friend Shared Function nFindPivots(ByVal nRec As Integer, ByVal fLevel As Single, ByRef afLowPivot() As Single, ByRef afHighPivot() As Single, ByRef anLowBar() As Integer, ByRef anHighBar() As Integer, ByVal fCushion As Single, ByVal nLookback As Integer, ByVal nPivotCount As Integer, ByRef fFoundPivot As Single) As Integer
		Dim i As Integer = 0
		Dim bFound As Boolean = False
		Dim nFoundBar As Integer = -1

		' Scans from the newest slot, testing the high pivot before the low pivot against the open
		' band fLevel ± fCushion; a level of 50 with a cushion of 0.5 matches 49.6 but not 50.5.
		' It stops at the first slot where both pivots lie before nRec - nLookback, and returns -1
		' with fFoundPivot untouched when nothing matches.
		While i < nPivotCount - 1 And Not bFound

			If afHighPivot(i) < fLevel + fCushion And afHighPivot(i) > fLevel - fCushion Then
				nFoundBar = anHighBar(i)
				fFoundPivot = afHighPivot(i)
				bFound = True
			ElseIf afLowPivot(i) < fLevel + fCushion And afLowPivot(i) > fLevel - fCushion Then
				nFoundBar = anLowBar(i)
				fFoundPivot = afLowPivot(i)
				bFound = True
			ElseIf anLowBar(i) < nRec - nLookback And anHighBar(i) < nRec - nLookback Then
				bFound = True
			End If

			i += 1
		End While

		Return nFoundBar
	End Function
#End Region

#End Region

End Class
