Imports System.Drawing
Imports CallaRo

''' <summary>
''' Builds an account balance curve by replaying the strategy's orders against closing prices. It
''' supplies no entry filter data.
''' </summary>
Public NotInheritable Class CEquityCurve
	Inherits CIndicatorBase

	Public Sub New()
		'-----ENTER STRING PARAMETER LIST HERE----
		Dim saParamList() As String = New String() _
		{"Opening Balance", "Entry Commission ($ Per Share)", "Exit Commission ($ Per Share)", "Slippage ($ Per Share)"}

		'-----ENTER DATA TYPE HERE---
		Dim anParamType() As enuParamType = New enuParamType(3) {}

		'-----ENTER PARAMATER DEFAULT HERE---
		Dim afParamDefault() As Single = New Single() _
				{1000, 0, 0, 0}

		'-----ENTER OPTIMIZATION START HERE---
		Dim afOptStart() As Single = New Single() _
				{1, 0, 0, 0}   'PARAM1 Start

		'-----ENTER OPTIMIZATION END HERE----
		Dim afOptEnd() As Single = New Single() _
				{32767, 100, 100, 100}   'PARAM1 End

		'---ENTER OPTIMIZATION STEP HERE--
		Dim afOptStep() As Single = New Single() _
				{100, 5, 5, 5}    'PARAM1 Step
		' All flags are False, so none of the four parameters is optimized.
		Dim anOptShouldOptimize() As Boolean = New Boolean(3) {}

		'---Enter Curve Fit Start
		Dim afPlotStart() As Single = New Single() _
		{1, 0, 0, 0}     'PARAM1 Start

		'---Enter Curve Fit End
		Dim afPlotEnd() As Single = New Single() {32767, 100, 100, 100}   'PARAM1 End
		Dim saPlotName() As String = New String() {"Indicator"}
		Dim mlPlotColor() As Color = New Color() {Color.Red}

		InitializeIndicator(enuIndicatorType.Other, True)

		'-----INDICATOR DESCRIPTION-----
		InitializeDescription("Equity Curve", "EQT CRV", "")

		'-----CHART SETTINGS------
		InitializeDisplaySettings(1, saPlotName, mlPlotColor)

		'-----PARAMETER SETTINGS-----
		InitializeParameters(4, saParamList, anParamType, afParamDefault)
        '-----PLOT SETTINGS-----
        InitializeParameterDisplaySettings(afPlotStart, afPlotEnd)

        '-----OPTIMIZATION SETTINGS-----
        InitializeOptimization(afOptStart, afOptEnd, afOptStep, _
                            anOptShouldOptimize)
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Return False
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afEquityCurve() As Single
		Dim bValid As Boolean

		' Without a signal source bValid stays False and the fallback below is used.
		If oSignals IsNot Nothing Then
			Dim nNumOrders As Integer
			Dim aoOrders() As COrderStrategy = Nothing
			nNumOrders = oSignals.GetOrders(oDP.Periodicity, oDP.Compression, aoOrders)
			bValid = indEquityCurve(oDP, mafParamValue(0), aoOrders, nNumOrders, afEquityCurve, nStartBar, nEndBar)
		End If

		If Not bValid Then
			' Fallback is a flat line at the opening balance across every bar.
			ReDim afEquityCurve(oDP.NumRec - 1)
			For nRec As Integer = 0 To oDP.NumRec - 1
				afEquityCurve(nRec) = mafParamValue(0)
			Next nRec
			nStartBar = 0
			nEndBar = oDP.NumRec - 1
		End If

		'Remember that an equity curve is zero based and we always start at bar zero
		'This is the only case of starting at bar zero.  The start bar (according to
		'the equity curve function will be the bar of the first order signal.

		oPlot.PlotFullIndicator(nStartBar, nEndBar, afEquityCurve, _
								manLineColor(0), manLineStyle(0), manLineWidth(0), _
								afEquityCurve, afEquityCurve)
		oPlot.PlotFullScaleAuto(afEquityCurve, afEquityCurve)

	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' The opening balance must be at least 1. indEquityCurve also refuses a balance of 0.
		If mafParamValue(0) < 1 Then
			sErrorDescription = "Periods cannot be less than one (1)."
			Return False
		End If
		Return True
	End Function

	Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Const FLT_FLOOR As Single = -1.0E+38F
	Public Const FLT_CEILING As Single = 1.0E+38F

	''' <summary>
	''' Holds one position at a time, marks it to the close each bar, and closes it at the order's
	''' exit value. Stops at the first negative equity and returns True, so the remaining bars stay
	''' 0.
	''' </summary>
	Private Function indEquityCurve(ByVal oDP As COTDPBase, ByVal fOpeningBalance As Single, ByVal aoOrders() As COrderStrategy, ByVal nNumOrders As Integer, ByRef afIndicator() As Single, ByRef nStartRec As Integer, ByRef nEndRec As Integer) As Boolean
		' Outputs: afIndicator, nStartRec, and nEndRec
		Dim nRec As Integer
		Dim nOrder As Integer
		Dim fOpenPos As Single
		Dim fEquity As Single
		Dim bOpenPos As Boolean
		Dim fOldEquity As Single
		Dim nOpenPosBar As Integer

		If fOpeningBalance = 0 Then
			Return False
		End If

		fOpenPos = 0
		fEquity = fOpeningBalance
		nEndRec = oDP.NumRec - 1
		nOpenPosBar = 0
		nOrder = 0
		bOpenPos = False
		ReDim afIndicator(nEndRec)
		'Start with the first order. If the equity curve doesn't start with the
		'first bar of the data, loop until it does
		Do While nOrder + 1 < nNumOrders
			If aoOrders(nOrder).nEntryRec <> 0 AndAlso aoOrders(nOrder).nSigEntryRec >= nOpenPosBar Then
				'This is the first valid entry.
				Exit Do
			End If
			nOrder += 1
		Loop

		'update equity
		Dim afCPClosePrice() As Single = oDP.ArrClose()
		nStartRec = nOpenPosBar
		For nRec = nOpenPosBar To nEndRec
			If bOpenPos = True Then
				' Long: shares times close. Short: twice the entry equity minus shares times
				' close. Example: 100 shares from 1000 at a close of 11 gives 1100 long and 900
				' short.
				fEquity = fOldEquity + CInt(IIf(aoOrders(nOrder).bLong, 1, -1)) * Math.Abs(fOpenPos) * afCPClosePrice(nRec)
			End If
			If nOrder < nNumOrders Then
				If aoOrders(nOrder).nEntryRec = nRec Then
					If aoOrders(nOrder).fEntryValue <> 0 Then
						' Shares = equity / (entry + entry commission + slippage). Example: 1000 /
						' (9.5 + 0.25 + 0.25) = 100. An entry value of 0 opens nothing.
						fOpenPos = fEquity / (aoOrders(nOrder).fEntryValue + mafParamValue(1) + mafParamValue(3))
						If aoOrders(nOrder).bLong = True Then
							fOldEquity = 0
						Else
							fOldEquity = fEquity * 2
							fOpenPos = -fOpenPos
						End If
						bOpenPos = True
					End If
				End If
				If nOrder < aoOrders.Length Then
					If aoOrders(nOrder).nExitRec = nRec Then
						If bOpenPos = True Then
							' The position closes at the absolute exit value, and the exit commission
							' per share is deducted from equity for long and short trades alike.
							fEquity = fOldEquity + CInt(IIf(aoOrders(nOrder).bLong, 1, -1)) * Math.Abs(fOpenPos) * Math.Abs(aoOrders(nOrder).fExitValue) - Math.Abs(fOpenPos) * mafParamValue(2)
						End If
						fOpenPos = 0
						fOldEquity = 0
						bOpenPos = False
						' Advances to the next order, skipping any whose nEntryRec is 0.
						Do
							nOrder += 1
						Loop While nOrder < nNumOrders AndAlso aoOrders(nOrder).nEntryRec = 0
						' When the next order enters on this same bar, stepping back one makes the
						' loop revisit the bar and open it.
						If nOrder < nNumOrders AndAlso aoOrders(nOrder).nEntryRec = nRec AndAlso nRec > 0 Then
							nRec -= 1
						End If
					End If
				End If
			End If
			' Negative equity ends the curve. The bars after it are never written and stay 0.
			If fEquity < 0 Then
				Return True
			End If
			afIndicator(nRec) = fEquity
		Next nRec
		Return True
	End Function

End Class
