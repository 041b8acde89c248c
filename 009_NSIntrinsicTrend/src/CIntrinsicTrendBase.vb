' Computes a least-squares trend line of typical price with deviation bands, restarting the fit at
' each pivot. CalculateIndicator sizes every output array to oDP.NumRec and asks a CPivots
' instance, bar by bar, for a pivot result. A positive or negative result refits the line from the
' pivot start bar up to the current bar. Between pivots the same running sums grow by one bar at a
' time, so each bar's output depends on every bar since the last refit. The indicator line and
' both systems read the resulting center, bands, direction flag and start bar.
Imports System
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic
Imports CallaRo

Public Class CIntrinsicTrendBase

    '-----------------------------------------------------------------------------------
    '	Define here all the shared Function to generate the Indicator
    '	later the Indicator and the System using this code
    '-----------------------------------------------------------------------------------

	Public Shared Function CalculateIndicator(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
		ByVal Sens As Single, ByVal Bandwidth As Single, _
		ByRef afCenter() As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef abLong() As Boolean, ByRef anPivotBar() As Int32, ByRef afR() As Single) As Boolean

		' Holds the per-bar pivot result; only its sign is tested.
		Dim afPivots() As Single

		' The outputs are allocated here and handed back through ByRef, so callers may pass
		' Nothing. Bar 0 is never filled by the loop and keeps 0, False and pivot bar 0.
		ReDim afCenter(oDP.NumRec - 1)
		ReDim afUpper(oDP.NumRec - 1)
		ReDim afLower(oDP.NumRec - 1)
		ReDim abLong(oDP.NumRec - 1)
		ReDim anPivotBar(oDP.NumRec - 1)
		ReDim afR(oDP.NumRec - 1)
		ReDim afPivots(oDP.NumRec - 1)
		
		Dim i As Int32 = 0
		
		Dim SumX As Double
		Dim SumY As Double
		Dim SumXY As Double
		Dim SumXX As Double
		Dim SumYY As Double
		Dim iBars As Int32
		Dim Beta As Double
		Dim Alpha As Double
		Dim MSSE As Double
		Dim iStart As Int32

		Dim afHigh() As Single = oDP.ArrHigh
		Dim afLow() As Single = oDP.ArrLow
		Dim afClose() As Single = oDP.ArrClose
		Dim afVol() as Single
		Dim afTypicalPrice() as Single
		
		' afVol from Wilder's volatility (period 14) goes to the pivot detection, and typical
		' price is the series that is regressed.
		Dim aPivot As New CPivots(afHigh, afLow, afClose, 0, Sens)
		
		oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, 14, afVol)
		oIndicators.indTypicalPrice( 0, oDP.NumRec, afHigh, afLow, afClose, afTypicalPrice)
		
		' Bar 0 is evaluated, but the code never branches on its sign.
		afPivots(i) = aPivot.bCalculatePivots(afHigh, afLow, afClose, afVol, 0)
		For i = 1 To oDP.NumRec - 1
			
			afPivots(i) = aPivot.bCalculatePivots(afHigh, afLow, afClose, afVol, i)
			
			If afPivots(i) > 0 Then
			
				' A positive result starts a fresh fit at the bar aPivot.anLowBar(0) reports. The
				' sums must be reset because they persist across iterations for the no-pivot
				' branch.
				SumX = 0 : SumY = 0 : SumXY = 0 : SumXX = 0 : SumYY = 0 : iBars = 0 : iStart = aPivot.anLowBar(0)
				
				' X is the offset from iStart, so iStart maps to 0. Example: iStart 10, i 12 and
				' typical prices 100, 102, 104 give SumX 3, SumY 306, SumXX 5, SumXY 310 and iBars
				' 3.
				For CurLen As Int32 = 0 To i - iStart
			
					SumX += CurLen
					SumY += afTypicalPrice(iStart + CurLen)
					SumXX += CurLen * CurLen
					SumYY += afTypicalPrice(iStart + CurLen) * afTypicalPrice(iStart + CurLen)
					SumXY += afTypicalPrice(iStart + CurLen) * CurLen
					iBars += 1
					
				Next CurLen
				
				' Ordinary least-squares slope and intercept. For the example, Beta = (310 - 306)
				' / (5 - 3) = 2 and Alpha = 102 - 2 * 1 = 100.
				Beta = (SumXY - SumX * SumY / iBars) / (SumXX - SumX * SumX / iBars)
				Alpha = (SumY / iBars) - (Beta * SumX / iBars)
				
				' MSSE is the sum of squared residuals; it is divided by iBars only when the bands
				' are built.
				MSSE = 0
				For CurLen As Int32 = 0 To i - iStart
			
					MSSE += ((Beta * CurLen + Alpha) - afTypicalPrice(iStart + CurLen)) * ((Beta * CurLen + Alpha) - afTypicalPrice(iStart + CurLen))
					
				Next CurLen
				
				' The center is the fitted value at the current bar (example: 2 * 2 + 100 = 104).
				' The bands sit Bandwidth times the root-mean-square residual away, so MSSE /
				' iBars = 4 with Bandwidth 2 gives center ±4.
				afCenter(i) = CSng(Beta * (i - iStart) + Alpha)
                afUpper(i) = CSng(afCenter(i) + (Bandwidth * Math.Sqrt(MSSE / iBars)))
                afLower(i) = CSng(afCenter(i) - (Bandwidth * Math.Sqrt(MSSE / iBars)))
				' afR is the correlation coefficient between offset and typical price, built from
				' the same sums.
				afR(i) = CSng((iBars * SumXY - SumX * SumY) / (Math.Sqrt((iBars * SumXX - SumX * SumX) * (iBars * SumYY - SumY * SumY))))

				abLong(i) = True
				anPivotBar(i) = iStart
			
			ElseIf afPivots(i) < 0 Then
			
				' A negative result mirrors the positive branch, starting from aPivot.anHighBar(0)
				' and marking the bar short.
				SumX = 0 : SumY = 0 : SumXY = 0 : SumXX = 0 : SumYY = 0 : iBars = 0 : iStart = aPivot.anHighBar(0)
				
				For CurLen As Int32 = 0 To i - iStart
			
					SumX += CurLen
					SumY += afTypicalPrice(iStart + CurLen)
					SumXX += CurLen * CurLen
					SumYY += afTypicalPrice(iStart + CurLen) * afTypicalPrice(iStart + CurLen)
					SumXY += afTypicalPrice(iStart + CurLen) * CurLen
					iBars += 1
					
				Next CurLen
				
				Beta = (SumXY - SumX * SumY / iBars) / (SumXX - SumX * SumX / iBars)
				Alpha = (SumY / iBars) - (Beta * SumX / iBars)
				
				MSSE = 0
				For CurLen As Int32 = 0 To i - iStart
			
					MSSE += ((Beta * CurLen + Alpha) - afTypicalPrice(iStart + CurLen)) * ((Beta * CurLen + Alpha) - afTypicalPrice(iStart + CurLen))
					
				Next CurLen
				
				afCenter(i) = CSng(Beta * (i - iStart) + Alpha)
                afUpper(i) = CSng(afCenter(i) + (Bandwidth * Math.Sqrt(MSSE / iBars)))
                afLower(i) = CSng(afCenter(i) - (Bandwidth * Math.Sqrt(MSSE / iBars)))
				afR(i) = CSng((iBars * SumXY - SumX * SumY) / (Math.Sqrt((iBars * SumXX - SumX * SumX) * (iBars * SumYY - SumY * SumY))))
				
				abLong(i) = False
				anPivotBar(i) = iStart
				
			Else
			
				' With no pivot, direction and start bar carry forward, and the current bar is
				' appended to the running sums at its offset from the last refit's iStart. Before
				' any pivot, iStart is 0.
				abLong (i) = abLong(i-1)
				anPivotBar(i) = anPivotBar(i-1)
				
				SumX += (i - iStart)
				SumY += afTypicalPrice(i)
				SumXX += (i - iStart) * (i - iStart)
				SumYY += afTypicalPrice(i) * afTypicalPrice(i)
				SumXY += afTypicalPrice(i) * (i - iStart)
				iBars += 1
					
				' With a single accumulated bar the X variance term is zero, so the slope falls
				' back to 0 and the line is flat at the mean.
				If (SumXX - SumX * SumX / iBars <> 0) Then
				
					Beta = (SumXY - SumX * SumY / iBars) / (SumXX - SumX * SumX / iBars)
					
				Else
					
					Beta = 0
					
				End If
				
				Alpha = (SumY / iBars) - (Beta * SumX / iBars)
				
				' Only the new bar's residual under the updated line is added. Earlier bars keep
				' the residuals they had under earlier fits.
				MSSE += ((Beta * (i - iStart) + Alpha) - afTypicalPrice(i)) * ((Beta * (i - iStart) + Alpha) - afTypicalPrice(i))
				
				afCenter(i) = CSng(Beta * (i - iStart) + Alpha)
                afUpper(i) = CSng(afCenter(i) + (Bandwidth * Math.Sqrt(MSSE / iBars)))
                afLower(i) = CSng(afCenter(i) - (Bandwidth * Math.Sqrt(MSSE / iBars)))
				afR(i) = CSng((iBars * SumXY - SumX * SumY) / (Math.Sqrt((iBars * SumXX - SumX * SumX) * (iBars * SumYY - SumY * SumY))))
				
			End If
			
		Next i

		' This code only ever returns True.
		Return True

	End Function

End Class
