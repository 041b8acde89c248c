' Compares Single and Double values within a tolerance and returns -1, 0 or 1, with prices
' compared to within PRICE_EPSILON. It also holds small numeric helpers: clamping, factorial,
' decimal-place counting and a display precision for one record of a CNSDPBase.
' GetDPPricePrecission builds on NumDecimals, and the percentage comparison builds on
' CompareSingles.
Option Explicit On

Imports System
Imports CallaRo

Public Module modMathUtils
	Public Const PRICE_EPSILON As Single = 0.01
	Public Const DEFAULT_DOUBLE_PRECISION As Double = 0.00001

	Public Function ComparePrices(ByVal fPrice1 As Single, ByVal fPrice2 As Single) As Integer
		ComparePrices = CompareSingles(fPrice1, fPrice2, PRICE_EPSILON)
	End Function

	Public Function CompareDoubleToSingle(ByVal dDouble As Double, ByVal fSingle As Single, Optional ByVal dPrecision As Double = 0.00001) As Integer
		CompareDoubleToSingle = CompareDoubles(dDouble, fSingle, dPrecision)
	End Function

	Public Function CompareSingleToDouble(ByVal fSingle As Single, ByVal dDouble As Double, ByVal dPrecision As Double) As Integer
		CompareSingleToDouble = CompareDoubles(fSingle, dDouble, dPrecision)
	End Function

	''' <summary>
	''' Returns 0 when the difference is strictly below the precision, otherwise the sign of fValue1
	''' - fValue2. Example: with 0.01, 1.004 against 1.0 gives 0, and 1.02 against 1.0 gives 1.
	''' </summary>
	Public Function CompareSingles(ByVal fValue1 As Single, ByVal fValue2 As Single, ByVal fPrecission As Single) As Integer

		Dim fDifference As Single
		fDifference = fValue1 - fValue2

		If System.Math.Abs(fDifference) < fPrecission Then
			Return 0
		ElseIf fDifference < 0 Then
			Return -1
		Else
			Return 1
		End If

	End Function

	Public Function CompareDoubles(ByVal dValue1 As Double, ByVal dValue2 As Double, ByVal dPrecision As Double) As Integer

		Dim dDifference As Double

		' A zero or negative precision falls back to 0.00001, so callers can pass 0 to get the
		' default.
		If dPrecision <= 0 Then dPrecision = DEFAULT_DOUBLE_PRECISION
		dDifference = dValue1 - dValue2

		If System.Math.Abs(dDifference) < dPrecision Then
			Return 0
		ElseIf dDifference < 0 Then
			Return -1
		Else
			Return 1
		End If

	End Function

	''' <summary>
	''' An out-of-range record returns 2. Otherwise the most decimals among the record's open, high,
	''' low and close is raised to a floor set by the series' last close: 4 below 2, 3 below 10,
	''' else 2. Example: a last close of 5 with 2 decimals gives 3.
	''' </summary>
	Public Function GetDPPricePrecission(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Integer
		Dim nDec As Integer

		If nRec < 0 Or nRec >= oDP.NumRec Then Return 2

		nDec = Math.Max(NumDecimals(oDP.Open(nRec)), Math.Max(NumDecimals(oDP.High(nRec)), _
		 Math.Max(NumDecimals(oDP.Low(nRec)), NumDecimals(oDP.Close(nRec)))))

		Select Case oDP.Close(oDP.NumRec - 1) < 2
			Case True : Return Math.Max(4, nDec)
			Case Else
				Select Case oDP.Close(oDP.NumRec - 1) < 10
					Case True : Return Math.Max(3, nDec)
					Case Else : Return Math.Max(2, nDec)
				End Select
		End Select

	End Function

	Public Function MakePercent(ByVal fValue As Single) As Single
		Return ((fValue - 1) * 100)
	End Function

	Public Function CompareSinglesPct(ByVal fValue1 As Single, ByVal fValue2 As Single, ByVal fMaxPct As Single) As Integer
		Dim fPct As Single

		' Relative change from fValue1; a gap within fMaxPct, allowing PRICE_EPSILON, counts as
		' equal.
		fPct = (fValue2 - fValue1) / fValue1

		If CompareSingles(System.Math.Abs(fPct), fMaxPct, PRICE_EPSILON) <= 0 Then
			Return 0
		ElseIf fPct < 0 Then
			Return -1
		Else
			Return 1
		End If
	End Function

	Public Sub IntRangeCheck(ByRef val As Integer, ByVal min As Integer, ByVal max As Integer)

		' Max is applied first, so when min exceeds max the result is min.
		If val > max Then val = max
		If val < min Then val = min

	End Sub

	Public Function Factorial(ByVal nBase As Integer) As Double
		Dim nIdx As Integer
		Dim lfAccum As Double = 1.0#

		' Counts down to 2, so 0, 1 and negative inputs return 1; the Double result holds values
		' beyond Integer, such as 13! = 6227020800.
		For nIdx = nBase To 2 Step -1
			lfAccum = lfAccum * nIdx
		Next nIdx
		Return lfAccum
	End Function

	Public Function IsBool(ByVal sData As String) As Boolean

		Return ((StrComp(Boolean.FalseString, sData, CompareMethod.Text) = 0) Or (StrComp(Boolean.TrueString, sData, CompareMethod.Text) = 0))

	End Function

	Public Function NumDecimals(ByVal fNumber As Double) As Integer

		Const fMaxDec As Double = 0.00000001
		Dim nNumDec As Integer

		' Shifts one decimal left while a fractional part above 1e-8 remains, capped at 8.
		' Example: 2.25 becomes 22.5 and then 225, giving 2.
		While (nNumDec < 8 And Math.Abs(fNumber - Math.Floor(fNumber)) > fMaxDec)
			fNumber = fNumber * 10
			nNumDec = nNumDec + 1
		End While

		Return nNumDec

	End Function

End Module
