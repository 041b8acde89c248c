' Hit-testing and geometry helpers for chart drawing: the distance of a point from an unbounded
' line, from a finite segment, or from the outline of an ellipse set by a bounding box, plus
' triangle and rectangle containment tests. The intersection routines all solve the same
' parametric pair of equations, built from two numerators over one shared denominator.
' IntersectRayLine checks its crossing with PointOnSegmentEx, and IntersectLineRect runs
' IntersectRayLine against each rectangle edge, keeping the crossing nearest to each end point.
' Smaller helpers convert zero-terminated byte buffers to and from strings and build a contrasting
' highlight colour.
Imports System
Imports Microsoft.VisualBasic
Imports CallaRo

Public Module modGraphUtils

	Public Const FLT_CEIL As Single = 3.4028235E+38F
	Public Const FLT_FLOOR As Single = -3.4028235E+38F
	Public Const GWL_HWNDPARENT As Short = -8

	Public Const BOX_DIM As Short = 3
	Public Const SELECTEDCOLOR As Integer = &HFFFFFF40

	'******************************************************************************
	'* Function Name: PointOnLine
	'*
	'* Description:
	'* Test if point (x,y) is within specified tolerance from line connecting 
	'* points (x0,y0) and (x1,y1). 
	'******************************************************************************
	Public Function PointOnLine(ByVal x As Single, ByVal y As Single, ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal fTolerance As Single) As Boolean
		Dim fDist As Double

		' A zero-length line has no direction, so only an exact hit on that point counts; this
		' also keeps the division below from hitting a zero length.
		If x1 = x0 And y1 = y0 Then
			Return x = x0 And y = y0
		End If

		' Perpendicular distance from the implicit line a*x + b*y + c = 0, where a = y0-y1, b =
		' x1-x0 and c = x0*y1-x1*y0, divided by the length of (x1-x0, y1-y0). Example: for line
		' (0,0)-(10,0) and point (5,3) this is |10*3| / 10 = 3. The line is unbounded, so points
		' past either end still match.
		fDist = Math.Abs(((y0 - y1) * x + (x1 - x0) * y + (x0 * y1 - x1 * y0)) / _
		  Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0)))

		Return fDist <= fTolerance

	End Function

	'******************************************************************************
	'* Function Name: PointOnArc
	'*
	'* Description:
	'* Check if point (x,y) is close enough to an arc to satisfy the fTolerance
	'******************************************************************************
	Public Function PointOnArc(ByVal x As Single, ByVal y As Single, ByVal xLeft As Single, ByVal yTOp As Single, ByVal xRight As Single, ByVal yBottom As Single, ByVal fTolerance As Single) As Boolean

		Dim fCenterX As Single, fCenterY As Single
		Dim fRadiusX As Single, fRadiusY As Single
		Dim fSlope As Single, fX As Single, fY As Single, fDelta As Single
		Dim fDist As Double

		If xLeft = xRight And yTOp = yBottom Then  'Special Case: Not an Arc
			Return False
		End If

		' The bounding box's centre and half-extents define the ellipse; taking Abs lets the
		' corners be given in either order.
		fCenterX = (xLeft + xRight) / 2
		fCenterY = (yTOp + yBottom) / 2

		fRadiusX = Math.Abs(fCenterX - xLeft)
		fRadiusY = Math.Abs(fCenterY - yTOp)

		' A point straight above or below the centre is compared with the top and bottom points.
		If x = fCenterX Then
			Return Math.Abs(Math.Abs(y - fCenterY) - fRadiusY) <= fTolerance
		End If

		' Slope of the line from the point through the centre; the x = centre case returned above,
		' so this never divides by zero.
		fSlope = (fCenterY - y) / (fCenterX - x)

		' Solves where that line meets the ellipse x²/rx² + y²/ry² = 1, with y = slope·x: x =
		' rx·ry / sqrt(ry² + (rx·slope)²). Example: for a circle of radius 10 at (0,0) and point
		' (5,5), slope is 1 and delta is 100/sqrt(200) ≈ 7.07, giving (7.07, 7.07), about 2.93
		' from the point.
		fDelta = CSng(Math.Sqrt((fRadiusX * fRadiusY) ^ 2 / _
		 (fRadiusY ^ 2 + (fRadiusX * fSlope) ^ 2)))
		fY = fSlope * fDelta + fCenterY
		fX = fCenterX + fDelta

		' First try the crossing to the right of the centre, then, if that is too far, the mirror
		' crossing on the left, so a point on either side can match.
		fDist = Math.Sqrt((x - fX) ^ 2 + (y - fY) ^ 2)
		PointOnArc = (fDist <= fTolerance)

		If Not PointOnArc Then
			fY = fCenterY - fSlope * fDelta   'Opposite Quadrant
			fX = fCenterX - fDelta

			fDist = Math.Sqrt((x - fX) ^ 2 + (y - fY) ^ 2)
			PointOnArc = (fDist <= fTolerance)
		End If
	End Function

	'******************************************************************************
	'* Function Name: PointOnSegment
	'*
	'* Description:
	'* Check if point (x,y) is within specified tolerance from finite line segment
	'* connecting points (x0,y0) and (x1,y1). 
	'******************************************************************************
	Public Function PointOnSegment(ByVal x As Single, ByVal y As Single, ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal fTolerance As Single) As Boolean

		Dim fDist As Single

		'Special Case: Line Segment Degenerates to a Point
		If (x0 = x1 And y0 = y1) Then
			PointOnSegment = (x = x0 And y = y0)
		Else
			'Check if point lies within range of line segment
			If (x >= System.Math.Min(x0, x1) - fTolerance And x <= System.Math.Max(x0, x1) + fTolerance _
			 And (y >= System.Math.Min(y0, y1) - fTolerance And y <= System.Math.Max(y0, y1) + fTolerance)) Then

				'Check if point lies within tolerance
				fDist = Math.Abs(((y0 - y1) * x + (x1 - x0) * y + (x0 * y1 - x1 * y0)) / _
				Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0)))

				Return fDist <= fTolerance
			End If
		End If
	End Function

	''' <summary>
	''' Same test as PointOnSegment on TypePoint values. The bounding-box limits are narrowed to
	''' Single before being widened by dTolerance, while the distance itself stays Double.
	''' </summary>
	Public Function PointOnSegmentEx(ByRef tyP As TypePoint, ByRef tyP1 As TypePoint, ByRef tyP2 As TypePoint, ByVal dTolerance As Double) As Boolean

		Dim dDist As Double

		'Special Case: Line Segment Degenerates to a Point
		If tyP1.dX = tyP2.dX And tyP1.dY = tyP2.dY Then
			Return (tyP.dX = tyP1.dX And tyP.dY = tyP1.dY)
		End If

		'Check if point lies within range of line segment
		If Not (tyP.dX >= Math.Min(CSng(tyP1.dX), CSng(tyP2.dX)) - dTolerance And tyP.dX <= Math.Max(CSng(tyP1.dX), CSng(tyP2.dX)) + dTolerance _
		   And tyP.dY >= Math.Min(CSng(tyP1.dY), CSng(tyP2.dY)) - dTolerance And tyP.dY <= _
			Math.Max(CSng(tyP1.dY), CSng(tyP2.dY)) + dTolerance) Then

			Return False
		End If

		'Check if point lies within tolerance
		dDist = System.Math.Abs(((tyP1.dY - tyP2.dY) * tyP.dX + (tyP2.dX - tyP1.dX) * tyP.dY + _
		(tyP1.dX * tyP2.dY - tyP2.dX * tyP1.dY)) _
		/ Math.Sqrt((tyP2.dX - tyP1.dX) * (tyP2.dX - tyP1.dX) + (tyP2.dY - tyP1.dY) * (tyP2.dY - tyP1.dY)))

		Return dDist <= dTolerance
	End Function


	''' <summary>
	''' Rounds both X values with System.Math.Round, which rounds halves to even. It then recomputes
	''' fY1 so that the line keeps its dx/dy slope from (rounded fX0, fY0); the second formula gives
	''' back fY0. Example: (0.4,0)-(10.6,10) has dSlope 1.02; X becomes 0 and 11, fY1 = 11/1.02 ≈
	''' 10.78, and fY0 stays 0. Horizontal lines, and lines whose ends round to the same X, only get
	''' X rounded.
	''' </summary>
	Public Sub RoundLineX(ByRef fX0 As Single, ByRef fY0 As Single, ByRef fX1 As Single, ByRef fY1 As Single)
		Dim dSlope As Double

		If (fY1 = fY0) Or System.Math.Round(fX1) = System.Math.Round(fX0) Then
			fX0 = System.Math.Round(fX0)
			fX1 = System.Math.Round(fX1)
		Else
			dSlope = (fX1 - fX0) / (fY1 - fY0)
			fX0 = System.Math.Round(fX0)
			fX1 = System.Math.Round(fX1)
			fY1 = CSng((fX1 - fX0 + fY0 * dSlope) / dSlope)
			fY0 = CSng((fX0 - fX1 + fY1 * dSlope) / dSlope)
		End If
	End Sub
	' Returns True if point (fX,fY) is inside triangle (fX1,fY1),(fX2,fY2),(FX3,FY3) 
	Public Function PointInsideTriangle(ByVal fX As Single, ByVal fY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single) As Boolean

		Dim CP1 As Single, CP2 As Single, CP3 As Single

		' Each CP is the cross product of an edge with the vector from that edge's start to the
		' point, and its sign gives the side. Example: for triangle (0,0),(10,0),(0,10) and point
		' (1,1), CP1 = 10, CP3 = 10 and CP2 = 80, so the point is inside. Strictly positive
		' products put points on an edge or vertex outside, and either vertex order works.
		CP1 = (fY - fY1) * (fX2 - fX1) - (fX - fX1) * (fY2 - fY1)
		CP3 = (fY - fY3) * (fX1 - fX3) - (fX - fX3) * (fY1 - fY3)
		CP2 = (fY - fY2) * (fX3 - fX2) - (fX - fX2) * (fY3 - fY2)

		'* If CP1 and CP2 have the same sign and CP2 and CP3 have the same sign
		'* then the point lies on the same side of all three edges of the triangle.

		If CP1 * CP2 > 0 And CP2 * CP3 > 0 Then
			PointInsideTriangle = True
		Else
			PointInsideTriangle = False
		End If

	End Function

#Region "2 byte/char arrays to string helper functions"

	''' <summary>
	''' Writes each character's Asc code from index 0, then a 0 terminator, into a buffer the caller
	''' has already dimensioned. A string longer than UBound is cut to UBound - 1 characters.
	''' Example: for abyVal(9), a 12-character string keeps 8 characters, with the zero at index 8.
	''' </summary>
	Public Sub StringToByteArray(ByVal sVal As String, ByRef abyVal() As Byte)
		Dim nIdx As Integer

		If Len(sVal) > UBound(abyVal) Then
			sVal = Mid(sVal, 1, UBound(abyVal) - 1)   'Max 1 less to fit ending zero
		End If

		' After the loop nIdx is Len(sVal) + 1, so the terminator lands right after the last
		' character, or at index 0 for an empty string.
		For nIdx = 1 To Len(sVal)
			abyVal(nIdx - 1) = Asc(Mid(sVal, nIdx, 1))
		Next nIdx
		'*   Zero pad at the end
		abyVal(nIdx - 1) = 0

	End Sub

	''' <summary>
	''' Reads from index 0 up to the first zero byte and maps each byte through Chr. The last
	''' element is never read, so a buffer with no terminator yields its first UBound bytes.
	''' </summary>
	Public Function ByteArrayToString(ByRef abyVal() As Byte) As String
		Dim nIdx As Integer, sRet As String = ""

		For nIdx = 0 To UBound(abyVal) - 1
			If abyVal(nIdx) = 0 Then Exit For
			sRet = sRet & Chr(abyVal(nIdx))
		Next nIdx

		Return sRet
	End Function

#End Region

#Region "Helper functions for polygon selection/drawing"

	'******************************************************************************
	'* Function Name: PointInRect
	'*
	'* Description: Check if a point is inside the rectangle given by two
	'* corner points.
	'******************************************************************************
	Public Function PointInRect(ByRef tyP As TypePoint, ByRef tyR1 As TypePoint, ByRef tyR2 As TypePoint, ByVal bBorders As Boolean) As Boolean
		' Expects tyR1 to be the corner with the smaller coordinates and tyR2 the larger; with
		' corners in the other order no point is inside. bBorders True counts points on the edges.
		If bBorders Then
			Return (tyP.dX >= tyR1.dX And tyP.dX <= tyR2.dX And tyP.dY >= tyR1.dY And tyP.dY <= tyR2.dY)
		Else
			Return (tyP.dX > tyR1.dX And tyP.dX < tyR2.dX And tyP.dY > tyR1.dY And tyP.dY < tyR2.dY)
		End If
	End Function

	Public Function DistanceBetweenPoints(ByRef p1 As TypePoint, ByRef p2 As TypePoint) As Single
		DistanceBetweenPoints = System.Math.Sqrt(System.Math.Abs(((p2.dX - p1.dX) ^ 2) + (p2.dY - p1.dY) ^ 2))
	End Function

	''' <summary>
	''' The segments are A1 + uA·(A2-A1) and B1 + uB·(B2-B1). Parallel or collinear segments give
	''' dDeno 0 and return False. Example: (0,0)-(10,10) against (0,10)-(10,0) gives -100/-200, so
	''' uA = uB = 0.5 and the crossing is (5,5). tyIP is written only when both u lie in 0..1.
	''' </summary>
	Public Function IntersectLineLine(ByRef tyA1 As TypePoint, ByRef tyA2 As TypePoint, ByRef tyB1 As TypePoint, _
	  ByRef tyB2 As TypePoint, ByRef tyIP As TypePoint) As Boolean
		Dim dUA, dUB, dDeno As Double
		Dim dNumerA, dNumerB As Double


		dNumerA = (tyB2.dX - tyB1.dX) * (tyA1.dY - tyB1.dY) - (tyB2.dY - tyB1.dY) * (tyA1.dX - tyB1.dX)
		dNumerB = (tyA2.dX - tyA1.dX) * (tyA1.dY - tyB1.dY) - (tyA2.dY - tyA1.dY) * (tyA1.dX - tyB1.dX)
		dDeno = (tyB2.dY - tyB1.dY) * (tyA2.dX - tyA1.dX) - _
		  (tyB2.dX - tyB1.dX) * (tyA2.dY - tyA1.dY)


		If Not (dDeno = 0) Then
			dUA = dNumerA / dDeno
			dUB = dNumerB / dDeno

			If (0 <= dUA And dUA <= 1 And 0 <= dUB And dUB <= 1) Then
				tyIP.dX = tyA1.dX + (dUA * (tyA2.dX - tyA1.dX))
				tyIP.dY = tyA1.dY + (dUA * (tyA2.dY - tyA1.dY))
				Return True
			End If
			Return False
		End If
		Return False
	End Function

	''' <summary>
	''' Same solve as IntersectLineLine, but uA is not range-checked, so both pairs act as unbounded
	''' lines. Any non-parallel pair writes a crossing to tyIP, possibly outside the given points.
	''' </summary>
	Public Function IntersectRayRay(ByRef tyA1 As TypePoint, ByRef tyA2 As TypePoint, ByRef tyB1 As TypePoint, _
	 ByRef tyB2 As TypePoint, ByRef tyIP As TypePoint) As Boolean

		Dim dUA, dDeno As Double
		Dim dNumerA, dNumerB As Double

		dNumerA = (tyB2.dX - tyB1.dX) * (tyA1.dY - tyB1.dY) - (tyB2.dY - tyB1.dY) * (tyA1.dX - tyB1.dX)
		dNumerB = (tyA2.dX - tyA1.dX) * (tyA1.dY - tyB1.dY) - (tyA2.dY - tyA1.dY) * (tyA1.dX - tyB1.dX)
		dDeno = (tyB2.dY - tyB1.dY) * (tyA2.dX - tyA1.dX) - _
		  (tyB2.dX - tyB1.dX) * (tyA2.dY - tyA1.dY)


		If Not (dDeno = 0) Then
			dUA = dNumerA / dDeno
			tyIP.dX = tyA1.dX + (dUA * (tyA2.dX - tyA1.dX))
			tyIP.dY = tyA1.dY + (dUA * (tyA2.dY - tyA1.dY))
			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Extends A1-A2 without limit but requires the crossing to lie on segment B1-B2, checked by
	''' PointOnSegmentEx with a fixed 0.005 tolerance. tyIP is written whenever the lines are not
	''' parallel, even when the result is False.
	''' </summary>
	Public Function IntersectRayLine(ByRef tyA1 As TypePoint, ByRef tyA2 As TypePoint, ByRef tyB1 As TypePoint, _
	  ByRef tyB2 As TypePoint, ByRef tyIP As TypePoint) As Boolean
		Dim dUA, dDeno As Double
		Dim dNumerA, dNumerB As Double

		dNumerA = (tyB2.dX - tyB1.dX) * (tyA1.dY - tyB1.dY) - (tyB2.dY - tyB1.dY) * (tyA1.dX - tyB1.dX)
		dNumerB = (tyA2.dX - tyA1.dX) * (tyA1.dY - tyB1.dY) - (tyA2.dY - tyA1.dY) * (tyA1.dX - tyB1.dX)
		dDeno = (tyB2.dY - tyB1.dY) * (tyA2.dX - tyA1.dX) - _
		  (tyB2.dX - tyB1.dX) * (tyA2.dY - tyA1.dY)


		If Not (dDeno = 0) Then
			dUA = dNumerA / dDeno
			tyIP.dX = tyA1.dX + (dUA * (tyA2.dX - tyA1.dX))
			tyIP.dY = tyA1.dY + (dUA * (tyA2.dY - tyA1.dY))
			Return PointOnSegmentEx(tyIP, tyB1, tyB2, 0.005)
		End If
		Return False
	End Function


	''' <summary>
	''' Clips the line through tyP1 and tyP2 to the rectangle from tyR1 (smaller corner) to tyR2
	''' (larger corner), returning the kept part in tyPI1 and tyPI2. Because IntersectRayLine treats
	''' tyP1-tyP2 as unbounded, two outside points on one side still return True with the
	''' extension's crossings.
	''' </summary>
	Public Function IntersectLineRect(ByRef tyP1 As TypePoint, ByRef tyP2 As TypePoint, _
	 ByRef tyR1 As TypePoint, ByRef tyR2 As TypePoint, _
	 ByRef tyPI1 As TypePoint, ByRef tyPI2 As TypePoint) As Boolean

		Dim bFlgP1InRect As Boolean
		Dim bFlgP2InRect As Boolean

		' Five corners, with the first repeated last, so edge i runs from atyCompRect(i) to
		' atyCompRect(i + 1), including the closing edge 3.
		Dim atyCompRect(4) As TypePoint
		Dim atyPointInt(3) As TypePoint
		Dim abIntersect(3) As Boolean
		Dim nIdx As Short
		Dim nNumInt As Short

		bFlgP1InRect = PointInRect(tyP1, tyR1, tyR2, False)
		bFlgP2InRect = PointInRect(tyP2, tyR1, tyR2, False)

		' With both points strictly inside, the segment is returned unchanged.
		If bFlgP1InRect And bFlgP2InRect Then
			tyPI1.dX = tyP1.dX
			tyPI1.dY = tyP1.dY

			tyPI2.dX = tyP2.dX
			tyPI2.dY = tyP2.dY

			Return True
		End If

		atyCompRect(0).dX = tyR1.dX
		atyCompRect(0).dY = tyR1.dY

		atyCompRect(1).dX = tyR1.dX
		atyCompRect(1).dY = tyR2.dY

		atyCompRect(2).dX = tyR2.dX
		atyCompRect(2).dY = tyR2.dY

		atyCompRect(3).dX = tyR2.dX
		atyCompRect(3).dY = tyR1.dY

		atyCompRect(4).dX = tyR1.dX
		atyCompRect(4).dY = tyR1.dY

		For nIdx = 0 To 3
			abIntersect(nIdx) = IntersectRayLine(tyP1, tyP2, atyCompRect(nIdx), atyCompRect(nIdx + 1), atyPointInt(nIdx))

			If (abIntersect(nIdx)) Then nNumInt += 1
		Next nIdx

		If (nNumInt = 0) Then
			Return False
		End If

		Dim nInitOnRect As Short
		Dim dDist As Double, dMinDist As Double

		' Records which edge supplied tyPI1, so the tyP2 search skips that edge and picks the
		' other crossing; when only one edge was hit, it is reused.
		nInitOnRect = -1

		' An end point outside the rectangle is replaced by the crossing nearest to it; an inside
		' point is kept as it is.
		If Not bFlgP1InRect Then
			dMinDist = System.Single.MaxValue

			For nIdx = 0 To 3
				If (abIntersect(nIdx)) Then
					dDist = DistanceBetweenPoints(tyP1, atyPointInt(nIdx))

					If (dDist < dMinDist) Then
						dMinDist = dDist

						tyPI1.dX = atyPointInt(nIdx).dX
						tyPI1.dY = atyPointInt(nIdx).dY

						nInitOnRect = nIdx
					End If
				End If
			Next nIdx
		Else
			tyPI1.dX = tyP1.dX
			tyPI1.dY = tyP1.dY
		End If


		If Not bFlgP2InRect Then
			dMinDist = System.Single.MaxValue

			For nIdx = 0 To 3
				If (abIntersect(nIdx) And (nNumInt = 1 Or Not (nIdx = nInitOnRect))) Then
					dDist = DistanceBetweenPoints(tyP2, atyPointInt(nIdx))

					If (dDist < dMinDist) Then
						dMinDist = dDist

						tyPI2.dX = atyPointInt(nIdx).dX
						tyPI2.dY = atyPointInt(nIdx).dY
					End If
				End If
			Next nIdx
		Else
			tyPI2.dX = tyP2.dX
			tyPI2.dY = tyP2.dY
		End If

		Return True
	End Function

#End Region

	''' <summary>
	''' Reads red from bits 16-23, green from bits 8-15 and blue from bits 0-7 of the low 24 bits,
	''' then sets each channel to 255 if it is under 128, else 0. Example: &amp;H000080 becomes
	''' &amp;HFF00FFFF. The result puts r in the low byte and b in bits 16-23 with alpha FF,
	''' reversing the channel order of the input.
	''' </summary>
	Function HighLightColor(ByVal lColor As Integer) As Integer
		Dim r As Integer
		Dim g As Integer
		Dim b As Integer

		lColor = lColor And &HFFFFFF
		r = (lColor \ 65536) Mod 256
		g = (lColor \ 256) Mod 256
		b = (lColor \ 1) Mod 256

		b = CInt(IIf(b < 128, 255, 0))
		g = CInt(IIf(g < 128, 255, 0))
		r = CInt(IIf(r < 128, 255, 0))


		' All zero here means every input channel was 128 or more, and all 255 means every channel
		' was under 128.
		If ((r = 0) And (g = 0) And (b = 0)) Then
			b = 255
		Else
			If ((r = 255) And (g = 255) And (b = 255)) Then
				r = 64
			End If
		End If


		HighLightColor = &HFF000000 + b * 65536 + g * 256 + r
	End Function

End Module
