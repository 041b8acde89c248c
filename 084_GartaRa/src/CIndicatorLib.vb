Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.runtime.InteropServices

<ComClass("7B3F7EE1-7B7F-4EBA-BF23-635C34A7CBB1", "37F3156B-9845-4B80-BAF6-880DF0ED3299")>
Partial Public Class CIndicatorLib
	Inherits CallaRo.CIndicatorLibBase
	''' <summary>
	''' Largest finite Single value.
	''' </summary>
	Private Const FLT_CEIL As Single = 3.402823466E+38
	''' <summary>
	''' The code treats this value as "no value", both in inputs and in the outputs it writes.
	''' </summary>
	Private Const FLT_FLOOR As Single = -3.402823466E+38
	''' <summary>
	''' The version that the script language's name for this library ends with (099's CIDE checks
	''' VelsaNor's gsIndicatorLib, "NSIndi", against it): the names carry none.
	''' </summary>
	Public Const gsVERSION As String = ""
	
	
	Private Shared mbCustNumSet As Boolean = False
	Private Shared mnCustNum As Integer = 0

	Public Sub Initialize()
		goSecurity.Initialize()
	End Sub

	''' <summary>
	''' Unlike Initialize, this does nothing when goSecurity is Nothing.
	''' </summary>
	Public Sub ReInitialize()
		If Not goSecurity Is Nothing Then
			goSecurity.Initialize()
		End If
	End Sub
	
	Public Overrides Function indScanCount(ByVal oDP As CallaRo.CNSDPBase, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal sScanName As String, ByVal nPeriods As Integer, ByRef afValues() As Single) As Boolean
		
		Return False
		
	End Function
	
	Public Overrides Function indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afAccumDist() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the accumulation /
		'               distribution index for up to 'nNumRec' records. If 'nNumRec'
		'               is greater than the size of any of the parameter arrays, only
		'               the number of records that fit in the smallest array will be
		'               calculated. Therefore, it is recommended that you ensure that
		'               all of the arrays are the same size.
		'**************************************************************'
		
		Dim iRetValue As Integer 'retun variable from the DL

		If lNumRec <= 0 Then 
			Return False
		End If
		
		' Resize output to the appropriate size
		ReDim Preserve afAccumDist(lStartRec + lNumRec - 1)
		
		' Call shared object dll
		iRetValue = indAccumDistCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), afVolume(lStartRec), afAccumDist(lStartRec), lNumRec)

		' The native Integer result converts to Boolean: 0 gives False and any other value gives
		' True.
		Return iRetValue
		
	End Function
	
	Public Overrides Function indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, ByRef afMinusDIp() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Average
		'               Directional Movement Index for up to 'lNumRec'
		'               records. If 'lNumRec' is greater than
		'               the size of any of the parameter arrays, only the
		'               number of records that fit in the smallest array
		'               will be calculated. Therefore, it is recommended
		'               that you ensure that all of the arrays are the
		'               same size.
		'**************************************************************'
		
		Dim iRetValue As Integer

		If lNumRec <= 0 Then 
			Return False
		End If
			
		' Preserve keeps the caller's values before lStartRec, so results can be written into an
		' existing series. Only the outputs are grown; the inputs are not checked against
		' lStartRec + lNumRec.
		ReDim Preserve afADX(lStartRec + lNumRec - 1)
		ReDim Preserve afPlusDIp(lStartRec + lNumRec - 1)
		ReDim Preserve afMinusDIp(lStartRec + lNumRec - 1)
		ReDim Preserve afADXR(lStartRec + lNumRec - 1)
		
		' Call shared object dll
		iRetValue = indADXCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), nPeriods, afADX(lStartRec), afPlusDIp(lStartRec), afMinusDIp(lStartRec), afADXR(lStartRec), lNumRec)

		Return iRetValue
		
	End Function
	
	Public Overrides Function indDirectionalIndexMinus(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByVal nPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean
		
		Dim afADX() As Single
		Dim afADXR() As Single
		Dim afPlusDIp() As Single
		
		' Resize output so the output will be as big as the last high argument
		ReDim Preserve afADX(nEndBar)
		ReDim Preserve afADXR(nEndBar)
		ReDim Preserve afPlusDIp(nEndBar)
		' The output is resized before the checks below, so it is resized even when False is
		' returned.
		ReDim Preserve afMinusDI(nEndBar)
		
		indDirectionalIndexMinus = False
		
		If nStartBar < 0 Or nStartBar > nEndBar Then
			Exit Function
		End If
		If nEndBar < 0 Then
			Exit Function
		End If
		If nEndBar > UBound(afClose) Then
			Exit Function
		End If
		If nPeriods < 0 Then
			Exit Function
		End If
		
		' The record count covers both ends, so bars 5 to 20 give 16 records. ADX, ADXR and +DI go
		' into local arrays and are discarded.
		If indADX(nStartBar, nEndBar - nStartBar + 1, afHigh, afLow, afClose, nPeriods, afADX, afADXR, afPlusDIp, afMinusDI) Then
			indDirectionalIndexMinus = True
		Else
			indDirectionalIndexMinus = False
		End If
		
	End Function
	
	Public Overrides Function indDirectionalIndexPlus(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByVal nPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean
		
		Dim afMinusDIp() As Single
		Dim afADX() As Single
		Dim afADXR() As Single
		
		' Resize output so the output will be as big as the last high argument
		ReDim Preserve afADX(nEndBar)
		ReDim Preserve afADXR(nEndBar)
		' The output is resized before the checks below, so it is resized even when False is
		' returned.
		ReDim Preserve afPlusDI(nEndBar)
		ReDim Preserve afMinusDIp(nEndBar)
		
		indDirectionalIndexPlus = False
		
		If nStartBar < 0 Or nStartBar > nEndBar Then
			Exit Function
		End If
		If nEndBar < 0 Then
			Exit Function
		End If
		If nEndBar > UBound(afClose) Then
			Exit Function
		End If
		If nPeriods < 0 Then
			Exit Function
		End If
		
		' The record count covers both ends, so bars 5 to 20 give 16 records. ADX, ADXR and −DI go
		' into local arrays and are discarded.
		If indADX(nStartBar, nEndBar - nStartBar + 1, afHigh, afLow, afClose, nPeriods, afADX, afADXR, afPlusDI, afMinusDIp) Then
			indDirectionalIndexPlus = True
		Else
			indDirectionalIndexPlus = False
		End If
		
	End Function
	
	Public Overrides Function indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBearPower() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Elder-Ray's Bear Power
		'               for up to 'lNumRec' records. If 'lNumRec' is greater than
		'               the size of any of the parameter arrays, only the
		'               number of records that fit in the smallest array
		'               will be calculated. Therefore, it is recommended
		'               that you ensure that all of the arrays are the
		'               same size.
		'
		' Parameters:   using the Period of 13 is suggested.  (Arrays...) Any SS_Stock Price Component.
		'**************************************************************'
		
		Dim iRetValue As Integer
		Dim afEMA() As Single
		
		If lNumRec <= 0 Then 
			Return False
		End If
		
		' Uses the same period rule as indExpMovAvg, whose average is passed to the native routine
		' below.
		If lPeriods > lStartRec + lNumRec - 1 Or lPeriods <= 0 Then 
			Return False
		End If
		
		ReDim Preserve afBearPower(lStartRec + lNumRec - 1)
		iRetValue = indExpMovAvg(lStartRec, lNumRec, afClose, lPeriods, afEMA)
		If Not iRetValue Then
			Return False
		End If
		
		' Call shared object dll
		iRetValue = indBearPowerCPP(afLow(lStartRec), afEMA(lStartRec), afBearPower(lStartRec), lNumRec)

		Return iRetValue
		
	End Function
	
	Public Overrides Function indBeta(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean
		
		Dim I As Integer
		Dim nEndRec As Integer
		Dim nCurrPeriod1 As Single
		Dim nCurrPeriod2 As Single
		Dim afX() As Single
		Dim afY() As Single
		Dim afSumXY() As Single
		Dim afSumX() As Single
		Dim afSumY() As Single
		Dim afSumY2() As Single
		Dim fDenominator As Single
		
		nEndRec = nStartRec + nNumRec - 1
		
		' Resize output to the appropriate size
		ReDim afSumXY(nEndRec)
		ReDim afSumX(nEndRec)
		ReDim afSumY(nEndRec)
		ReDim afSumY2(nEndRec)
		' afBeta is reallocated without Preserve, so the caller's values are dropped. Bars before
		' the first full window read 0, not FLT_FLOOR.
		ReDim afBeta(nEndRec)
		ReDim afX(nEndRec)
		ReDim afY(nEndRec)
		
		' First 'nPeriods' values are invalid
		For I = nStartRec + 1 To nEndRec
			' This loop's bound is fixed on entry, so moving nStartRec here does not shorten it.
			' nStartRec ends on the first bar after the original start whose reference close is
			' neither 0 nor FLT_FLOOR, and the next loop begins one bar later so its first I - 1
			' is a usable reference.
			nStartRec = nStartRec + 1
			If afReferenceClose(I) <> 0 AndAlso afReferenceClose(I) <> FLT_FLOOR Then
				Exit For
			End If
		Next I
		
		' Calculate beta values
		For I = nStartRec + 1 To nEndRec
			' A bar whose current or previous reference close is 0 or missing carries the previous
			' beta and sums forward. Its afX and afY stay 0, so when it later leaves the window it
			' removes nothing.
			If (afReferenceClose(I) = 0 OrElse afReferenceClose(I) = FLT_FLOOR) OrElse (afReferenceClose(I - 1) = 0) OrElse (afReferenceClose(I - 1) = FLT_FLOOR) Then
				afBeta(I) = afBeta(I - 1)
				afSumXY(I) = afSumXY(I - 1)
				afSumX(I) = afSumX(I - 1)
				afSumY(I) = afSumY(I - 1)
				afSumY2(I) = afSumY2(I - 1)
			Else
				' Percent change from the previous bar. For example, a move from 100 to 110 gives
				' 10.
				nCurrPeriod1 = ((afTargetClose(I) - afTargetClose(I - 1)) / afTargetClose(I - 1)) * 100
				nCurrPeriod2 = ((afReferenceClose(I) - afReferenceClose(I - 1)) / afReferenceClose(I - 1)) * 100
				
				afX(I) = nCurrPeriod1
				afY(I) = nCurrPeriod2
				
				' These are running sums. Once the window is full, the values from nPeriods bars
				' back are taken off below, so only the last nPeriods changes remain.
				afSumXY(I) = afSumXY(I - 1) + (nCurrPeriod1 * nCurrPeriod2)
				afSumX(I) = afSumX(I - 1) + nCurrPeriod1
				afSumY(I) = afSumY(I - 1) + nCurrPeriod2
				afSumY2(I) = afSumY2(I - 1) + (nCurrPeriod2 ^ 2)
				
				If I > nPeriods + nStartRec Then
					If I > nPeriods Then
						afSumXY(I) = afSumXY(I) - (afX(I - nPeriods) * afY(I - nPeriods))
						afSumX(I) = afSumX(I) - afX(I - nPeriods)
						afSumY(I) = afSumY(I) - afY(I - nPeriods)
						afSumY2(I) = afSumY2(I) - (afY(I - nPeriods) ^ 2)
					End If
					
					' The result is the least-squares slope of the target changes on the reference
					' changes: (n·Σxy − Σx·Σy) / (n·Σy² − (Σy)²).
					fDenominator = ((nPeriods * afSumY2(I)) - (afSumY(I) ^ 2))
					
					' A flat reference window gives a zero denominator. The previous beta is kept
					' only if it is positive; otherwise the beta becomes 0.
					If fDenominator = 0 Then
						If I > 0 Then
							If afBeta(I - 1) > 0 Then
								afBeta(I) = afBeta(I - 1)
							Else
								afBeta(I) = 0
							End If
						End If
					Else
						afBeta(I) = ((nPeriods * afSumXY(I)) - (afSumX(I) * afSumY(I))) / fDenominator
					End If
				End If
			End If
		Next 

		Return True

	End Function
	
	Public Overrides Function indBollingerBands(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afArrClose() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean
		
		Dim I As Integer
		Dim bResultStdDev As Boolean
		
		If nNumRec <= 0 Then 
			Return False
		End If
		If nPeriods > nStartRec + nNumRec - 1 Or nPeriods <= 0 Then 
			Return False
		End If
		
		' bResultStdDev stays False if the moving average fails, so the single check below covers
		' both calls.
		If indSimpleMovAvg(nStartRec, nNumRec, afArrClose, nPeriods, afDest3) Then
			bResultStdDev = indStdDev(nStartRec, nNumRec, afArrClose, nPeriods, afDest2)
		End If
		
		If Not bResultStdDev Then
			Return False 
		End If
		
		ReDim afDest1(nStartRec + nNumRec - 1)
		ReDim afDest4(nStartRec + nNumRec - 1)
		
		' Warm-up bars, nPeriods - 1 of them from nStartRec, get no band. With nStartRec 0 and
		' nPeriods 20, bars 0 to 18 are marked and bar 19 is the first band.
		For I = nStartRec To nStartRec + nNumRec - 1
			If I >= (nStartRec + nPeriods - 1) Then 
				Exit For
			End If
			afDest1(I) = FLT_FLOOR
			afDest4(I) = FLT_FLOOR
		Next I
		
		For I = nStartRec + nPeriods - 1 To nStartRec + nNumRec - 1
			' A missing average or deviation gives missing bands, not a band built from FLT_FLOOR.
			If (afDest2(I) = FLT_FLOOR) Or (afDest3(I) = FLT_FLOOR) Then
				afDest1(I) = FLT_FLOOR
				afDest4(I) = FLT_FLOOR
			Else
				' With a middle value of 100, a deviation of 2 and fDeviations 2, the bands are
				' 104 and 96.
				afDest1(I) = afDest3(I) + (fDeviations * afDest2(I))
				afDest4(I) = afDest3(I) - (fDeviations * afDest2(I))
			End If
		Next I
		
		Return True
		
	End Function
	
	Public Overrides Function indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBullPower() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Elder-Ray's Bull Power
		'               for up to 'lNumRec' records. If 'lNumRec' is greater than
		'               the size of any of the parameter arrays, only the
		'               number of records that fit in the smallest array
		'               will be calculated. Therefore, it is recommended
		'               that you ensure that all of the arrays are the
		'               same size.
		'
		' Parameters:   using the Period of 13 is suggested.  (Arrays...) Any SS_Stock Price Component.
		'**************************************************************'
		
		Dim iRetValue As Integer
		Dim afEMA() As Single
		
		If lNumRec <= 0 Then 
			Return False
		End If
		
		' Uses the same period rule as indExpMovAvg, whose average is passed to the native routine
		' below.
		If lPeriods > lStartRec + lNumRec - 1 Or lPeriods <= 0 Then 
			Return False
		End If
		
		ReDim Preserve afBullPower(lStartRec + lNumRec - 1)
		iRetValue = indExpMovAvg(lStartRec, lNumRec, afClose, lPeriods, afEMA)
		If Not iRetValue Then
			Return False
		End If
		
		' Call shared object dll
		iRetValue = indBullPowerCPP(afHigh(lStartRec), afEMA(lStartRec), afBullPower(lStartRec), lNumRec)

		Return iRetValue
		
	End Function
	
	Public Overrides Function indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Commodity Channel
		'               Index for up to 'nNumRec' records. If 'nNumRec'
		'               is greater than the size of any of the parameter
		'               arrays, only the number of records that fit in the
		'               smallest array will be calculated. Therefore, it is
		'               recommended that you ensure that all of the arrays
		'               are the same size.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
			
		ReDim Preserve afCCI(lStartRec + lNumRec - 1)
			
		' Call shared object dll
		iRetValue = indCCICPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), nPeriods, afCCI(lStartRec), lNumRec)
		
		Return iRetValue

	End Function
	
	Public Overrides Function indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Commodity Channel
		'               Index for up to 'nNumRec' records. If 'nNumRec'
		'               is greater than the size of any of the parameter
		'               arrays, only the number of records that fit in the
		'               smallest array will be calculated. Therefore, it is
		'               recommended that you ensure that all of the arrays
		'               are the same size.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
			
		ReDim Preserve afCCI(lStartRec + lNumRec - 1)
			
		' Call shared object dll
		iRetValue = indCCIDalrizaCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), nPeriods, afCCI(lStartRec), lNumRec)
		
		Return iRetValue

	End Function
	
	Public Overrides Function indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afChaikinOsc() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Chaikin oscillator
		'               of an accumulation/distribution line, which is
		'               formed by calculating the following equation for
		'               each period.
		'
		'                cash flow = ((close - low) - (high - close)) / (high - low) * volume
		'
		' Parameters:   Nulls as per array.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
		
		ReDim Preserve afChaikinOsc(lStartRec + lNumRec - 1)
				
		' Call shared object dll
		iRetValue = indChaikinOscCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), afVolume(lStartRec), afChaikinOsc(lStartRec), lNumRec)

		Return iRetValue
	End Function
	
	Public Overrides Function indChoppiness(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriod As Integer, ByRef afChoppiness() As Single) As Boolean
		
		' Create variables
		Dim I As Integer
		Dim afTrueRange() As Single
		Dim afSumTR() As Single
		Dim afHH() As Single
		Dim afLL() As Single
		
		' Test to make sure 'nPeriod' is less than 'nNumRec'
		If nNumRec < 1 Then Return False
		If nPeriod < 1 Then Return False
		' At least nPeriod + 1 records are needed because the loop starts nPeriod + 1 bars after
		' nStartRec.
		If nNumRec < (nPeriod + 1) Then Return False
		
		' Test to see if call to get True Range was sucessful or not
		' Calculate the ATR for 1 day. "1" is placeholder...
		If Not indWildersVolatility(nStartRec, nNumRec, afHigh, afLow, afClose, 1, afTrueRange) Then Return False
		
		' Test to see if call to get the SMA was sucessful or not
		If Not indSimpleMovAvg(nStartRec + 1, nNumRec - 1, afTrueRange, nPeriod, afSumTR) Then Return False
		
		' Test to see if call to get the Highest High was sucessful or not
		If Not indHighestHigh(nStartRec, nNumRec, afHigh, nPeriod, afHH) Then Return False
		
		' Test to see if call to get the Lowest Low was sucessful or not
		If Not indLowestLow(nStartRec, nNumRec, afLow, nPeriod, afLL) Then Return False
		
		' Resize output based on the oldest data
		ReDim afChoppiness(nStartRec + nNumRec - 1)
		
		' Calculate values
		For I = nStartRec + nPeriod + 1 To nStartRec + nNumRec - 1
			
			' afHH and afLL are local, so they can be widened in place with the close from nPeriod
			' + 1 bars back.
			afHH(I) = System.Math.Max(afHH(I), afClose(I - nPeriod - 1))
			afLL(I) = System.Math.Min(afLL(I), afClose(I - nPeriod - 1))
			
			' A zero high-low range keeps the previous value. The first computed bar then reads
			' the 0 left by the fresh ReDim.
			If (afHH(I) - afLL(I) = 0) Then
				afChoppiness(I) = afChoppiness(I - 1)
			Else
				' Multiplying the average by nPeriod turns it back into the sum of true ranges.
				afChoppiness(I) = 100 * System.Math.Log(afSumTR(I) * nPeriod / (afHH(I) - afLL(I))) / System.Math.Log(nPeriod)
			End If
			
		Next I
		
		Return True
		
	End Function
	
	Public Overrides Function indCommoditySelectionIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal nPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Commodity Selection Index
		'               from the ADXR (See ADX), the average true range (See ATR),
		'               the margin, the price factor and 150.0 plus the commission
		'               as a risk and commission factor.
		'
		' Parameters:   DX Periods.
		'**************************************************************'
		
		Dim iError As Boolean
		Dim afADX() As Single
		Dim afADXR() As Single
		Dim afDPI() As Single
		Dim afLPI() As Single
		Dim afTR() As Single
		Dim afSmoothTR() As Single
		Dim nLoop As Integer
		Dim fMargin As Single
		Dim fPriceFactor As Single
		
		' Be glad is they didn't want us to scale the margin
		fMargin = dMargin
		' These checks rule out division by zero and a non-positive risk factor.
		If fMargin = 0 Then Return False
		fPriceFactor = dPriceFactor
		If fPriceFactor = 0 Then Return False
		If (150 + fCommission) <= 0 Then Return False
		If nNumRec <= 0 Then Return False
		If nPeriods > (nStartRec + nNumRec - 1) Or nPeriods <= 0 Then Return False
		
		iError = indTrueRange(nStartRec, nNumRec, afHigh, afLow, afClose, afTR)
		If Not iError Then
			Return False
		End If
		
		iError = indSimpleMovAvg(nStartRec, nNumRec, afTR, nPeriods, afSmoothTR)
		If Not iError Then
			Return False
		End If
		
		iError = indADX(nStartRec, nNumRec, afHigh, afLow, afClose, nPeriods, afADX, afADXR, afDPI, afLPI)
		If Not iError Then
			Return False
		End If
		
		ReDim afCommSelIndex(nStartRec + nNumRec - 1)
		
		' Indices from 0 are written, so every bar before nStartRec, or before the ADXR has a
		' value, is marked FLT_FLOOR.
		For nLoop = 0 To nStartRec + nNumRec - 1
			If nLoop < nStartRec OrElse afADXR(nLoop) = FLT_FLOOR Then
				afCommSelIndex(nLoop) = FLT_FLOOR
			Else
				' Example: ADXR 30, smoothed range 2, price factor 50, margin 2500 (square root
				' 50) and commission 0 give 30 × 2 × (50 / 50 / 150) × 100 = 40.
				afCommSelIndex(nLoop) = (afADXR(nLoop) * afSmoothTR(nLoop)) * (((fPriceFactor) / (Math.Sqrt(fMargin))) / (150 + fCommission)) * 100
			End If
		Next' nLoop
		
		indCommoditySelectionIndex = iError
		
	End Function
	
	Public Overrides Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate an exponential moving
		'               average for up to 'lNumRec' records with 'nPeriods' periods.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
		' The period is compared with the last index, not with lNumRec. With lStartRec 10 and
		' lNumRec 5, any period up to 14 passes.
		If nPeriods > lStartRec + lNumRec - 1 Or nPeriods <= 0 Then 
			Return False
		End If
		
		' afData must hold index lStartRec + lNumRec - 1. Among the native wrappers, only this one
		' checks an input length.
		If lStartRec + lNumRec > afData.Length() Then
			Return False
		End If
		
		ReDim Preserve afExpMovAvg(lStartRec + lNumRec - 1)
		
		' Call shared object dll
		iRetValue = indExpMovAvgCPP(afData(lStartRec), nPeriods, afExpMovAvg(lStartRec), lNumRec)

		Return iRetValue
		
	End Function
	
	Public Overrides Function indLowestLow(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afLow() As Single, ByVal nPeriods As Integer, ByRef afLowestLow() As Single) As Boolean
		'**************************************************************'
		' Date:         07-28-99
		' Description:  This function will calculate the Lowest Low for "lNumRec" number of
		'               array items.  If "lNumRec" is greater than the size of any of the parameter arrays,
		'               only the number of items in the smallest array will be calculated.
		'**************************************************************'
		
		Dim J As Integer
		Dim nLL As Single
		Dim I As Integer
		Dim nEndPeriod As Integer
		
		' Make sure user didn't negative # of items.
		If nNumRec <= 0 Or nPeriods < 1 Or nStartRec < 0 Then Return False

		' Resize output array to be as big as the last argument
		ReDim Preserve afLowestLow(nStartRec + nNumRec - 1)
		
		' Find the minimum value for the first rec to "nEndPeriod, and set afLowestLow(x) to that value for x = 0 to nEndPeriod
		nLL = afLow(nStartRec)
		' Until a full window exists, each output is the lowest value seen so far, so the first
		' bars are not left empty.
		nEndPeriod = nStartRec + Math.Min(nPeriods, nNumRec) - 1
		For I = nStartRec To nEndPeriod
			If afLow(I) < nLL Then nLL = afLow(I)
			afLowestLow(I) = nLL
		Next I
		
		' Efficiently find the minimum value for the last rec to nEndPeriod + 1
		For I = nStartRec + nPeriods To nStartRec + nNumRec - 1
			' The minimum only has to be rescanned when the value leaving the window was the
			' current minimum; otherwise the new bar alone is compared. With nPeriods 3, at I = 5
			' the value at 2 leaves and indices 3 to 4 are rescanned before bar 5 is added.
			If afLow(I - nPeriods) = nLL Then
				nLL = afLow(I - nPeriods + 1)
				For J = I - nPeriods + 2 To I - 1
					If afLow(J) < nLL Then nLL = afLow(J)
				Next J
			End If
			If afLow(I) < nLL Then nLL = afLow(I)
			afLowestLow(I) = nLL
		Next I
		
		Return True

	End Function
	
	Public Overrides Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByRef afMACD() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Moving Average
		'               Convergence/Divergence Line for up to 'lNumRec'
		'               records.
		'
		'               If 'lNumRec' is greater than the size of 'afData()',
		'               only the number of records that fit in 'afData()' will
		'               be calculated.
		'
		' Parameters:   Most commonly used numbers with MACD studies are
		'               12 & 25 for the periods
		'               You can use any numbers you wish and you can also
		'               use two moving averages as well. e.g. 5 & 35 with
		'               9 ComponentType.PtClose SMA as the trigger.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
		' Both periods use the same rule: at least 1 and no larger than the last index.
		If nPeriod1 > lStartRec + lNumRec - 1 Or nPeriod1 <= 0 Then 
			Return False
		End If
		If nPeriod2 > lStartRec + lNumRec - 1 Or nPeriod2 <= 0 Then 
			Return False
		End If
		
		ReDim Preserve afMACD(lStartRec + lNumRec - 1)
		
		' Call shared object dll
		iRetValue = indMacdCPP(afData(lStartRec), nPeriod1, nPeriod2, afMACD(lStartRec), lNumRec)

		Return iRetValue
		
	End Function
	
	Public Overrides Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afMomentum() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Momentum
		'               for up to 'lNumRec' records with 'nPeriods' periods.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
		If nPeriods > lStartRec + lNumRec - 1 Or nPeriods <= 0 Then 
			Return False
		End If
		
		ReDim Preserve afMomentum(lStartRec + lNumRec - 1)
		
		' Call shared object dll
		iRetValue = indMomentumCPP(afClose(lStartRec), nPeriods, afMomentum(lStartRec), lNumRec)

		Return iRetValue
		
	End Function
	
	Public Overrides Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal nPeriods As Integer, ByRef afMoneyFlow() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate the Money Flow Index
		'               for up to 'lNumRec' records with 'nPeriods' periods.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
		If nPeriods > lStartRec + lNumRec - 1 Or nPeriods <= 0 Then 
			Return False
		End If
		
		ReDim Preserve afMoneyFlow(lStartRec + lNumRec - 1)
		
		' Call shared object dll
		iRetValue = indMoneyFlowIndexCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), afVolume(lStartRec), nPeriods, afMoneyFlow(lStartRec), lNumRec)

		Return iRetValue
		
	End Function
	
	Public Overrides Function indMovingAverageAdaptive(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afPrice() As Single, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer, ByVal nEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
		'**************************************************************'
		' Date:         08-10-99
		' Description:  This function will calculate the Adaptive Moving
		'               Average (AMA).
		' Parameters:   Any Price, Period for Fast EMA, Period for
		'               Slow EMA, # of intervals to calculate the
		'               Efficiency Ratio and outputs into array 'afMovAvgAdapt()'.
		'**************************************************************'
		
		Dim afSmoothing() As Single
		Dim afVolatility() As Single
		Dim I As Integer
		Dim nSC As Single
		Dim nFastSC As Single
		Dim nSlowSC As Single
		Dim bError As Boolean
		Dim fEfficiencyRatio As Single
		
		' Test for valid inputs.
		If nNumRec <= 0 Then
			Return False
		End If
		If nFastPeriods < 1 Then
			Return False
		End If
		If nSlowPeriods < 1 Then
			Return False
		End If
		
		ReDim afSmoothing(nStartRec + nNumRec - 1)
		ReDim afVolatility(nStartRec + nNumRec - 1)
		
		For I = nStartRec + 1 To nStartRec + nNumRec - 1
			' afVolatility(nStartRec) stays 0 because it has no previous price.
			afVolatility(I) = System.Math.Abs(afPrice(I) - afPrice(I - 1))
		Next I
		
		' Sum of absolute one-bar changes over nEffPeriods, the denominator of the efficiency
		' ratio. indMovingSum rejects nEffPeriods larger than nNumRec.
		bError = indMovingSum(nStartRec, nNumRec, afVolatility, nEffPeriods, afSmoothing)
		If Not bError Then
			Return False
		End If
		
		' For example, fast period 2 gives 0.6667 and slow period 30 gives about 0.0645.
		nFastSC = 2 / (nFastPeriods + 1)
		nSlowSC = 2 / (nSlowPeriods + 1)
		
		ReDim Preserve afMovAvgAdapt(nStartRec + nNumRec - 1)
		For I = nStartRec To nStartRec + nEffPeriods - 1
			afMovAvgAdapt(I) = FLT_FLOOR
		Next I
		' The last warm-up bar is overwritten with the price to seed the recursion; the bars
		' before it stay FLT_FLOOR.
		afMovAvgAdapt(nStartRec + nEffPeriods - 1) = afPrice(nStartRec + nEffPeriods - 1)
		
		For I = nStartRec + nEffPeriods To nStartRec + nNumRec - 1
			' When the sum of changes is 0, the ratio from the previous bar is reused (0 before
			' any is computed).
			If afSmoothing(I) <> 0 Then
				fEfficiencyRatio = (System.Math.Abs(afPrice(I) - afPrice(I - nEffPeriods))) / (afSmoothing(I))
			End If
			nSC = (fEfficiencyRatio * (nFastSC - nSlowSC)) + nSlowSC
			' Squaring the constant means the fast and slow constants above give about 0.444 at
			' ratio 1 and about 0.0042 at ratio 0.
			nSC = nSC * nSC
			afMovAvgAdapt(I) = afMovAvgAdapt(I - 1) + (nSC * (afPrice(I) - afMovAvgAdapt(I - 1)))
		Next I
		
		Return True
		
	End Function
	
	Public Overrides Function indMovingAverageEnvelope(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nMAPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
		'**************************************************************'
		' Date:         07-31-99
		' Description:  This function will calculate the moving average envelopes.
		' Parameters:   See Below
		'**************************************************************'
		
		Dim bError As Boolean
		Dim I As Integer
		Dim afSMAHigh() As Single
		Dim afSMALow() As Single
		Dim nPercentAbove As Single
		Dim nPercentBelow As Single
		
		' A percentage of 5 gives factors of 1.05 above and 0.95 below.
		nPercentAbove = 1 + (fPctAbove / 100)
		nPercentBelow = 1 - (fPctBelow / 100)
		
		If nOffset > nNumRec Then Return False
		
		If nMAPeriods < 1 Then Return False
		
		bError = indSimpleMovAvg(nStartRec, nNumRec, afHigh, nMAPeriods, afSMAHigh)
		
		If Not bError Then
			Return False
		End If
		
		bError = indSimpleMovAvg(nStartRec, nNumRec, afLow, nMAPeriods, afSMALow)
		
		If Not bError Then
			Return False
		End If
		
		' Only full-window averages are scaled; the warm-up bars before them are never copied to
		' the output.
		For I = nStartRec + nMAPeriods - 1 To nStartRec + nNumRec - 1
			afSMAHigh(I) = afSMAHigh(I) * nPercentAbove
			afSMALow(I) = afSMALow(I) * nPercentBelow
		Next I
		
		ReDim afEnvLow(nStartRec + nNumRec - 1)
		ReDim afEnvHigh(nStartRec + nNumRec - 1)
		
		For I = nStartRec To nStartRec + nNumRec - 1
			If (I - nOffset > nStartRec + nNumRec - 1) Or (I - nOffset < nStartRec + nMAPeriods - 1) Then
				afEnvHigh(I) = FLT_FLOOR
				afEnvLow(I) = FLT_FLOOR
			Else
				afEnvHigh(I) = afSMAHigh(I - nOffset)
				afEnvLow(I) = afSMALow(I - nOffset)
			End If
		Next I
		
		Return bError
		
	End Function
	
	Public Overrides Function indMovingSum(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
		'**************************************************************'
		' Date:         07-31-99
		' Description:  This function will calculate the sum of the last 'nPeriods'
		'               for every data element of the array afData() in the range
		'               of 'nStartRec' to 'nStartRec' + 'nNumRec' -1.  The sum will be placed
		'               in the corresponding element of the 'afMovingSum()' array.
		' Parameters:   nStartRec:    The first record to be calculated.
		'               nNumRec:      The number of records to be calculated.
		'                             If nNumRec is greater than the size of
		'                             the parameter arrays, the only the number
		'                             of records that will fit in the smallest array will be calculated.
		'               nPeriods:     The number of elements that the sum is calculated on.
		'               afData(),     The price array to be shifted.
		'               afMovingSum(),            The sum arrayarray output is placed.
		'**************************************************************'
		
		Dim I As Integer
		Dim nCurrentTotal As Single
		
		If nNumRec <= 0 Then Return False
		' nPeriods is compared with the record count here, not with the last index.
		If nPeriods > nNumRec Then Return False
		
		ReDim Preserve afMovingSum(nStartRec + nNumRec - 1)
		
		' The window is full from nStartRec + nPeriods - 1 onward; earlier outputs are partial
		' sums. With nPeriods 3 and data 1, 2, 3, 4, the output is 1, 3, 6, 9.
		For I = nStartRec To nStartRec + nNumRec - 1
			If I >= nStartRec + nPeriods Then
				If afData(I - nPeriods) <> FLT_FLOOR Then
					nCurrentTotal = nCurrentTotal - afData(I - nPeriods)
				Else
					If nPeriods > 1 Then
						' The outgoing value is missing, so its share of the sum stored for that
						' bar (that sum divided by nPeriods) is taken off in its place.
						nCurrentTotal = nCurrentTotal - (afMovingSum(I - nPeriods) / nPeriods)
					Else
						' There's no Update necessary.
					End If
				End If
			End If
			If afData(I) <> FLT_FLOOR Then
				nCurrentTotal = nCurrentTotal + afData(I)
			Else
				' Arbitrarily, set the "missing value" to the previous value to
				' maintain some continuity on occasional spurious data
				If nPeriods > 1 Then
					' A missing incoming value adds about one average bar of the current total,
					' using nPeriods - 1 because the new bar is not yet in it.
					nCurrentTotal = nCurrentTotal + (nCurrentTotal / (nPeriods - 1))
				Else
					' no update necessary
				End If
			End If
			afMovingSum(I) = nCurrentTotal
		Next I
		
		Return True

	End Function
	
	Public Overrides Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate Negative-Volume Index
		'               for up to 'lNumRec' records. If 'lNumRec' is greater than
		'               the size of any of the parameter arrays, only the
		'               number of records that fit in the smallest array
		'               will be calculated. Therefore, it is recommended
		'               that you ensure that all of the arrays are the
		'               same size.
		'
		' Parameters:   Close Prices and the Volume Level are needed.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
			
		ReDim Preserve afNegVolume(lStartRec + lNumRec - 1)
		
		' Call shared object dll
		iRetValue = indNegVolIndexCPP(afClose(lStartRec), afVolume(lStartRec), afNegVolume(lStartRec), lNumRec)

		Return iRetValue
	End Function
	
	Public Overrides Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afPosVolume() As Single) As Boolean
		'**************************************************************'
		' Date:         07-11-99
		' Description:  This function will calculate Positive-Volume Index
		'               for up to 'lNumRec' records. If 'lNumRec' is greater than
		'               the size of any of the parameter arrays, only the
		'               number of records that fit in the smallest array
		'               will be calculated. Therefore, it is recommended
		'               that you ensure that all of the arrays are the
		'               same size.
		'
		' Parameters:   Close Prices and the Volume Level are needed.
		'**************************************************************'
		
		Dim iRetValue As Integer
		
		If lNumRec <= 0 Then 
			Return False
		End If
			
		ReDim Preserve afPosVolume(lStartRec + lNumRec - 1)
		
		' Call shared object dll
		iRetValue = indPosVolIndexCPP(afClose(lStartRec), afVolume(lStartRec), afPosVolume(lStartRec), lNumRec)

		Return iRetValue
		
	End Function
	
	Public Overrides Function indPriceEnvelopes(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
		
		Dim nPctAbove As Single
		Dim nPctBelow As Single
		Dim I As Integer
		Dim bRetValue As Boolean
		
		nPctAbove = 1 + (fPercent / 100)
		nPctBelow = 1 - (fPercent / 100)
		If nNumRec <= 0 Or nPeriods < 1 Then Return False
		
		bRetValue = indExpMovAvg(nStartRec, nNumRec, afHigh, nPeriods, afHighResult)
		
		If Not bRetValue Then
			Return False
		End If
		
		bRetValue = indExpMovAvg(nStartRec, nNumRec, afLow, nPeriods, afLowResult)
		
		If Not bRetValue Then
			Return False
		End If
		
		' Scaling starts at nStartRec + nPeriods; earlier outputs are the plain averages. A
		' percentage of 5 gives factors of 1.05 and 0.95.
		For I = nStartRec + nPeriods To nStartRec + nNumRec - 1
			afHighResult(I) = afHighResult(I) * nPctAbove
			afLowResult(I) = afLowResult(I) * nPctBelow
		Next I
		
		Return True
		
	End Function
	
	

End Class
