#Region "Imports..."

Imports CallaRo

#End Region

''' <summary>
''' Helpers that collect and draw price lines, and compute loss and profit stop levels.
''' </summary>
Module modStops

    Public Const DARKGREY As Integer = &H808080
    Public Const BRIGHTRED As Integer = &H80FF&
    Public Const BRIGHTPURPLE As Integer = &HFF60E0
    Public Const GREEN As Integer = &HC000&
    Public Const WHITE As Integer = &HFFFFFF

	'*** MUST be defined and set to a valid instance of a frmPictures
	Public gofrmPictures As New frmPictures

#Region "Drawing macros..."

	'===============================================================================
	' Name:
	'   PlotPriceZigZag(...)
	'
	' Parameters:
	'   oDP				- Data set
	' 	oIndicators		- Available indicators
	' 	oPlot			- The plot
	' 	nTerm			- Short (1) or long term (2)
	' 	fParam			- Reverse trend LEVEL
	' 	lStartRecord	- Start
	' 	lEndRecord		- End
	' 	lLineColor		- Line color
	' 	nLineWidth		- Line width (thickness) - MUST BE EXTERNALLY ALLOCATED AND VALID !
	'
	' Notes:
	'   Plots a ZIGZAG line for a given indicator between the given records using
	'	the existing colors and styles
	'
	'===============================================================================
	Public Sub PlotPriceZigZag(
		ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase,
		ByVal nTerm As enuTerm, ByVal fParam As Single, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer,
		ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
		'----------------------------------------------------------------------------------------
		Dim nRec As Integer
		' The calculation takes its parameters as an array, and the reversal level is the only
		' one.
		Dim aTemp() As Single = {fParam}

		' The data set must really be a COTDPBase, or this cast throws InvalidCastException.
		Dim oCalc As CCalculationsBase = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.ZZIGZAG, nTerm, aTemp)

		' Both swing arrays are indexed by record up to oDP.NumRec - 1, so each must hold at least
		' NumRec entries.
		Dim alHighRecords() As Integer = oCalc.ArrayIntegerData(0)
		Dim alLowRecords() As Integer = oCalc.ArrayIntegerData(1)

		' Point buffers get one slot more than the larger upper bound, e.g. bounds 499 and 501
		' give 502 slots.
		Dim lNumRec As Integer = CInt(IIf(UBound(alHighRecords, 1) > UBound(alLowRecords, 1), UBound(alHighRecords, 1), UBound(alLowRecords, 1)))

		Dim alZigZagRecords(lNumRec) As Integer
		Dim afZigZagLevel(lNumRec) As Single

		Dim lNumPoints As Integer = 0
		' -1 means no swing seen yet. A point is only stored once both a high and a low exist.
		Dim lHighRecord As Integer = -1
		Dim lLowRecord As Integer = -1

		For nRec = 0 To oDP.NumRec - 1
			If alHighRecords(nRec) > lHighRecord And alLowRecords(nRec) > lLowRecord Then
				' Both swings moved on this record. The one opposite the last stored swing goes
				' first, so the line keeps alternating high, low, high.
				If lHighRecord > lLowRecord Then
					lLowRecord = alLowRecords(nRec)
					If lHighRecord > -1 And lLowRecord > -1 Then
						alZigZagRecords(lNumPoints) = lLowRecord
						afZigZagLevel(lNumPoints) = oDP.Low(lLowRecord)
						lNumPoints = lNumPoints + 1
					End If
					lHighRecord = alHighRecords(nRec)
					If lHighRecord > -1 And lLowRecord > -1 Then
						alZigZagRecords(lNumPoints) = lHighRecord
						afZigZagLevel(lNumPoints) = oDP.High(lHighRecord)
						lNumPoints = lNumPoints + 1
					End If
				Else
					lHighRecord = alHighRecords(nRec)
					If lHighRecord > -1 And lLowRecord > -1 Then
						alZigZagRecords(lNumPoints) = lHighRecord
						afZigZagLevel(lNumPoints) = oDP.High(lHighRecord)
						lNumPoints = lNumPoints + 1
					End If
					lLowRecord = alLowRecords(nRec)
					If lHighRecord > -1 And lLowRecord > -1 Then
						alZigZagRecords(lNumPoints) = lLowRecord
						afZigZagLevel(lNumPoints) = oDP.Low(lLowRecord)
						lNumPoints = lNumPoints + 1
					End If
				End If
			ElseIf alHighRecords(nRec) > lHighRecord Then
				' Only the high swing moved, so it is appended alone.
				lHighRecord = alHighRecords(nRec)
				If lHighRecord > -1 And lLowRecord > -1 Then
					alZigZagRecords(lNumPoints) = lHighRecord
					afZigZagLevel(lNumPoints) = oDP.High(lHighRecord)
					lNumPoints = lNumPoints + 1
				End If
			ElseIf alLowRecords(nRec) > lLowRecord Then
				lLowRecord = alLowRecords(nRec)
				If lHighRecord > -1 And lLowRecord > -1 Then
					alZigZagRecords(lNumPoints) = lLowRecord
					afZigZagLevel(lNumPoints) = oDP.Low(lLowRecord)
					lNumPoints = lNumPoints + 1
				End If
			End If
		Next nRec

		' Only the first lNumPoints entries are valid, and the count may be zero.
		oPlot.PlotPricePolyLine(alZigZagRecords, afZigZagLevel, lNumPoints, lLineColor, nLineStyle, nLineWidth)
		'----------------------------------------------------------------------------------------
	End Sub

	''' <summary>
	''' Appends one two-point segment. Row 0 of afX and afY holds the start and row 1 the end, with
	''' the column being the line number. nNumLines is both the count and the next free slot.
	''' </summary>
	Public Sub PlotLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal nStyleIndex As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)
		Dim nNumPoints As Integer
		'-------------------------------------------------------------------------------------------------------
		If nNumLines = 0 Then
			' With no lines yet, both outer arrays are replaced, which drops any earlier rows.
			ReDim afX(1)
			ReDim afY(1)
			nNumPoints = 0

		Else
			' Capacity is read from anNumPoints, so all six arrays must keep the same length.
			nNumPoints = anNumPoints.Length

		End If

		' Grows 16 lines at a time, e.g. the 17th segment resizes every array from 16 to 32 slots.
		If (nNumLines + 1) > (nNumPoints) Then
			nNumPoints = nNumPoints + 16

			ReDim Preserve afX(0)(nNumPoints - 1)
			ReDim Preserve afY(0)(nNumPoints - 1)
			ReDim Preserve afX(1)(nNumPoints - 1)
			ReDim Preserve afY(1)(nNumPoints - 1)
			ReDim Preserve anNumPoints(nNumPoints - 1)
			ReDim Preserve anStyleIndex(nNumPoints - 1)
		End If

		afX(0)(nNumLines) = nX1
		afY(0)(nNumLines) = fY1
		afX(1)(nNumLines) = nX2
		afY(1)(nNumLines) = fY2
		anNumPoints(nNumLines) = 2
		anStyleIndex(nNumLines) = nStyleIndex

		nNumLines = nNumLines + 1
		'-------------------------------------------------------------------------------------------------------
	End Sub

	'===================================================================================================
	' Name:
	'   PlotPriceMultiLine(...)
	'
	' Parameters:
	'   oPlot				- Current plot
	'   nStartRec			- Start record for X
	'   nEndRec				- End record for X
	'   afX					- Values to plot on X
	'   afY					- Values to plot on Y
	'   anNumPoints			- Number of points (2 in most cases)
	'   anStyleIndex		- Line style number in order to obtain the colors and styles for each line
	'	nNumLines			- Number of lines
	'
	' Returns:
	'
	' Notes:
	'   Plot a segmented line
	'
	'===================================================================================================
	Public Sub PlotPriceMultiLine(ByVal oPlot As CSystemPlotBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afX()() As Single, ByVal afY()() As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
		Dim nLine As Integer
		'-------------------------------------------------------------------------------------------------------
		If nNumLines = 0 Then
			Return
		End If

		' Upper bounds in VB are inclusive, so there are nNumLines + 1 rows and the last stays
		' zero. Columns 0 and 1 hold start and end.
		Dim afFinalX(nNumLines, 1) As Single
		Dim afFinalY(nNumLines, 1) As Single
		Dim anFinalStyleIndex() As Integer

		For nLine = 0 To nNumLines - 1
			afFinalX(nLine, 0) = afX(0)(nLine)
			afFinalX(nLine, 1) = afX(1)(nLine)

			afFinalY(nLine, 0) = afY(0)(nLine)
			afFinalY(nLine, 1) = afY(1)(nLine)

		Next nLine

		' anFinalStyleIndex starts as Nothing, so this creates a zero-filled array of nNumLines
		' entries.
		ReDim Preserve anFinalStyleIndex(nNumLines - 1)
		' These arrays are passed ByVal, so trimming replaces only the local references. The
		' caller keeps its spare capacity.
		ReDim Preserve anNumPoints(nNumLines - 1)
		ReDim Preserve anStyleIndex(nNumLines - 1)

		oPlot.PlotPriceMultiPolyLine(afFinalX, afFinalY, anFinalStyleIndex, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)
		'-------------------------------------------------------------------------------------------------------
	End Sub

	'===================================================================================================
	' Name:
	'   PlotPolyLine(...)
	'
	' Parameters:
	'   nStartRec	- Start record
	'   nEndRec		- End record
	'   afValues	- Values to plot
	'     Note: the array MUST have the same records as the main data set
	'   nStyleIndex	- Line style index
	'   afX			- Values to plot on X
	'   afY			- Values to plot on Y
	'   anNumPoints	- Number of points (2 in most cases)
	'   nNumLines	- Number of lines
	'
	' Notes:
	'	Adds a series of points in the line arrays
	'
	'===================================================================================================
	Public Sub PlotPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afValues() As Single, ByVal nStyleIndex As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)
		Dim nPoint As Integer
		Dim nNumPoints As Integer
		Dim nPointsInArray As Integer
		'-------------------------------------------------------------------------------------------------------
		nNumPoints = nEndRec - nStartRec + 1

		' A range of fewer than two records, including an end before the start, adds nothing. For
		' example, records 10 to 14 give 5 points.
		If nNumPoints <= 1 Then
			Return
		End If

		If nNumLines = 0 Then
			nPointsInArray = 0

		Else
			nPointsInArray = anNumPoints.Length

		End If

		' Grows 8 lines at a time. Here the outer index is the line and the inner index is the
		' point, the reverse of PlotLine, so the two layouts must not share arrays.
		If (nNumLines + 1) > nPointsInArray Then
			nPointsInArray = nPointsInArray + 8

			ReDim Preserve afX(nPointsInArray - 1)
			ReDim Preserve afY(nPointsInArray - 1)
			ReDim Preserve anNumPoints(nPointsInArray - 1)
			ReDim Preserve anStyleIndex(nPointsInArray - 1)
		End If

		' Each row is sized to exactly this line's point count.
		ReDim Preserve afX(nNumLines)(nNumPoints - 1)
		ReDim Preserve afY(nNumLines)(nNumPoints - 1)

		For nPoint = 0 To nNumPoints - 1
			' X is the record number, so afValues must be indexed by record and reach nEndRec.
			afX(nNumLines)(nPoint) = nStartRec + nPoint
			afY(nNumLines)(nPoint) = afValues(nStartRec + nPoint)
		Next nPoint

		anNumPoints(nNumLines) = nNumPoints
		anStyleIndex(nNumLines) = nStyleIndex

		nNumLines = nNumLines + 1
		'-------------------------------------------------------------------------------------------------------
	End Sub

	'===================================================================================================
	' Name:
	'   PlotPriceMultiPolyLine(...)
	'
	' Parameters:
	'   oPlot				- Current plot
	'   nStartRec			- Start record for X
	'   nEndRec				- End record for X
	'   afX					- Values to plot on X
	'   afY					- Values to plot on Y
	'   anNumPoints			- Number of points (2 in most cases)
	'   anStyleIndex		- Line style number in order to obtain the colors and styles for each line
	'	nNumLines			- Number of lines
	'
	' Returns:
	'
	' Notes:
	'   Plot a segmented line
	'
	'===================================================================================================
	Public Sub PlotPriceMultiPolyLine(ByVal oPlot As CSystemPlotBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afX()() As Single, ByVal afY()() As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
		Dim nLine As Integer
		Dim nPoint As Integer
		Dim nMaxPoints As Integer = -1
		'-------------------------------------------------------------------------------------------------------
		If nNumLines = 0 Then
			Return
		End If

		For nLine = 0 To nNumLines - 1
			' The longest line sets the column count of the rectangular output.
			If anNumPoints(nLine) > nMaxPoints Then
				nMaxPoints = anNumPoints(nLine)
			End If
		Next nLine

		' One spare row and column, e.g. lines of 5 and 3 points give a 3 x 6 array. Shorter rows
		' end in zeros, and anNumPoints tells how many entries are valid.
		Dim afFinalX(nNumLines, nMaxPoints) As Single
		Dim afFinalY(nNumLines, nMaxPoints) As Single
		Dim anFinalStyleIndex() As Integer

		For nLine = 0 To nNumLines - 1
			For nPoint = 0 To anNumPoints(nLine) - 1
				afFinalX(nLine, nPoint) = afX(nLine)(nPoint)
				afFinalY(nLine, nPoint) = afY(nLine)(nPoint)
			Next nPoint
		Next nLine

		ReDim Preserve anFinalStyleIndex(nNumLines - 1)
		ReDim Preserve anNumPoints(nNumLines - 1)
		ReDim Preserve anStyleIndex(nNumLines - 1)

		oPlot.PlotPriceMultiPolyLine(afFinalX, afFinalY, anFinalStyleIndex, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)
		'-------------------------------------------------------------------------------------------------------
	End Sub

#End Region

#Region "Stop levels..."

	'===================================================================================================
	' Name:
	'   GetContingencyLevel(...)
	'
	' Parameters:
	'	nEntryRec		- The entry record
	'   bLong			- Long or short
	' 	nUnit			- The unit 
	' 	fLevel			- The level in the unit
	'	fEntryValue		- The entry value
	'	nATRPeriods		- The ATR periods (valid only for ATR units)
	'	bLossStop		- Loss or profit stop ?
	'	oDP				- The DP
	'
	' Notes:
	'	Gets the stop level (entry value plus the offset), rounded to the tick size
	'
	'===================================================================================================
	Public Function GetContingencyLevel(ByVal nEntryRec As Integer, ByVal bLong As Boolean, ByVal nUnit As enuPriceUnit, ByVal fLevel As Single, ByVal fEntryValue As Single, ByVal nATRPeriods As Integer, ByVal bLossStop As Boolean, ByVal oDP As CNSDPBase) As Single
		Dim fATR As Single
		Dim fLevelPriceUnit As Single
		'-------------------------------------------------------------------------------------------------------
		If nUnit = enuPriceUnit.ATR Then
			' ATR comes from the record before entry, so the entry bar is excluded. An entry at
			' record 0 asks for record -1.
			fATR = oDP.ATREx(nEntryRec - 1, nATRPeriods)

			' Only a finite positive ATR is used, e.g. ATR 2.5 at level 3 gives 7.5. Otherwise the
			' offset falls back to 1% of the entry value, e.g. 2 for an entry of 200.
			If (fATR > -1.0E+38) And (fATR < 1.0E+38) And (fATR > 0) Then
				fLevelPriceUnit = fLevel * fATR

			Else
				fLevelPriceUnit = fEntryValue * 0.01F
			End If

		ElseIf nUnit = enuPriceUnit.PERCENT Then
			' For example, entry 150 at 2 percent gives an offset of 3.
			fLevelPriceUnit = (fEntryValue * fLevel) / 100

		ElseIf (nUnit = enuPriceUnit.Pip) AndAlso (oDP.SymbolType = enuSymbolType.FOREX) Then
			' Pip units apply only to FOREX symbols. For any other symbol type they fall through
			' and fLevel is taken as a price.
			fLevelPriceUnit = fLevel * CSng(oDP.ProfitData.Pip)

		Else
			fLevelPriceUnit = fLevel

		End If

		' A loss stop sits below entry for a long and above it for a short, and a profit stop is
		' the reverse. For example, a long at 100 with offset 2 gives 98 or 102 before rounding to
		' TickSize.
		If bLossStop Then
			'-------------------------------------------------------------------------------------------------------
			Return CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong, -fLevelPriceUnit, fLevelPriceUnit)), oDP.TickSize)
			'-------------------------------------------------------------------------------------------------------

		Else
			'-------------------------------------------------------------------------------------------------------
			Return CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong, fLevelPriceUnit, -fLevelPriceUnit)), oDP.TickSize)
			'-------------------------------------------------------------------------------------------------------

		End If
	End Function

#End Region

End Module
