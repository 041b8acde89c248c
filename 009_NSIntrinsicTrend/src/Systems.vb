' Two rule-based trading systems built on CIntrinsicTrendBase.CalculateIndicator. The first trades
' when price returns to the regression center line, the second when it returns to a band. In each
' class, CreatePlot and CreateSignals both route to a private RunSignals: the first covers all
' bars with drawing on, the second covers the requested range with no plot object. RunSignals
' computes the indicator over the whole series. For each bar far enough past the latest pivot, it
' adds a market signal in the current trend direction, and it can draw the lines in segments split
' at direction changes.
Imports System.Drawing
Imports CallaRo
Public Class CIntrinsicTrendSysTrendLineBounce
Inherits CSystemBase

    Public Sub New()

		Const msName As String = "Intrinsic Trend Line Bounce"
		Dim asLineNames() As String = { "Long Line", "Short Line", "Inactive"  }
		Dim acLineColors() As Color = { Color.Green, Color.Red, Color.Gray }
		Dim aiLineStyles(2) As enuLineStyle
		Dim aiLineWidths() As Short = { 1, 1, 1 }

		' The parameters are pivot sense and warmup bars; there is no bandwidth parameter, and
		' RunSignals passes 0 for it.
		Const NumParams As Int32 = 2
		Dim asParamNames() As String = { "Major Pivot Sense", "Warmup"  }
		Dim aiParamTypes() As enuParamType = { enuParamType.NumericTrends, enuParamType.NumericBars }
		Dim afParamDefault() As Single = { 5, 50 }
		Dim afParamStepDefault(1) As Single
		Dim afParamMaxDefault() As Single = { 10, 100}

		Dim afWarmupMin(1) As Single
		Dim afWarmupMax() As Single = { 10, 100 }
		Dim afWarmupStep() As Single = { 1, 1}
		Dim abWarmupUseCurrent(1) As Boolean

		InitializeSystem( enuSystemClass.Rule )
			
		InitializeDescription(msName, "IT-B", " ")
		InitializeDisplaySettings(3, asLineNames, acLineColors, aiLineStyles, aiLineWidths)
		InitializeParameters(NumParams, asParamNames, aiParamTypes, afParamDefault)
		InitializeParameterDisplaySettings(afParamStepDefault, afParamMaxDefault)
		InitializeOptimization( afWarmupMin, afWarmupMax, afWarmupStep, abWarmupUseCurrent)

	End Sub
	
	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		' The plotting pass asks for every bar from 0; RunSignals raises the start to 1.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As _
            CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' With bPlot False every oPlot call is skipped, so the Nothing passed here is never used.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Int32
        ' Returns the maximum of parameter 0, the pivot sense, converted to Int32.
        Return CType(afMaxParam(0), Int32)
    End Function

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As _
            CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim afCenter() As Single = Nothing
		Dim afUpper() As Single = Nothing
		Dim afLower() As Single = Nothing
		Dim abLong() As Boolean = Nothing
		Dim anPivotBar() As Int32 = Nothing
		Dim afR() As Single = Nothing
		Dim anLineColors(oDP.NumRec - 1) As Int32

		' Bandwidth 0 makes afUpper and afLower equal to afCenter, so only the center line drives
		' this system.
		If Not CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, ParameterValue(0), 0, afCenter, afUpper, afLower, abLong, anPivotBar, afR) Then Return

		' Warmup counts bars since the pivot that started the current fit, and a signal needs
		' strictly more. Example: a pivot at bar 100 with warmup 50 allows signals from bar 151.
		Dim iWarmup As Int32 = CInt(ParameterValue(1))
		
		Dim afHigh() as Single = oDP.ArrHigh()
		Dim afLow() as Single = oDP.ArrLow()
		Dim afClose() As Single = oDP.ArrClose

		Dim i As Int32
		Dim iStart As Int32 = 0
		' Starts at 1 or later because the previous bar's close and center are read.
		For i = Math.Max(1, nStartRec) To nEndRec
			' Long buy: the close is at or above the center, and either the previous close was
			' below the previous center or this bar's low traded below the center. Example: center
			' 50, low 49.5 and close 51 give a buy.
			If abLong(i) AndAlso (i - anPivotBar(i)) > iWarmup AndAlso i < afCenter.Length Then
				If afClose(i) >= afCenter(i) AndAlso (afClose(i-1) < afCenter(i-1) OrElse (i < afCenter.Length AndAlso afLow(i) < afCenter(i))) Then
					oSignals.AddSignal(enuSignals.BuyAtMarket, i)
				End If
			End If

			' Short sell mirrors the buy: the close is at or below the center after the previous
			' close was above it or the bar's high traded above it.
			If Not abLong(i) AndAlso (i - anPivotBar(i)) > iWarmup AndAlso i < afCenter.Length Then
				If afClose(i) <= afCenter(i) AndAlso (afClose(i-1) > afCenter(i-1) OrElse (i < afCenter.Length AndAlso afHigh(i) > afCenter(i))) Then
					oSignals.AddSignal(enuSignals.SellAtMarket, i)
				End If
			End If

			If bPlot Then

				' Only color varies per bar here; both directions are drawn with line style and
				' width 0.
				anLineColors(i) = CInt(IIf(abLong(i), manLineColor(0), manLineColor(1)))

				If msSymbol Is Nothing OrElse msSymbol.Length = 0 Then
					' A direction flip closes the segment from iStart to i-1. The remainder is
					' drawn on the last bar, which CreatePlot always reaches.
					If abLong(i) <> abLong(i-1) Then
						oPlot.PlotPriceIndicatorWithColors(iStart, i - 1, afCenter, anLineColors, manLineStyle(0), manLineWidth(0))
						iStart = i
					End If
					If i = oDP.NumRec - 1 Then
						oPlot.PlotPriceIndicatorWithColors(iStart, i, afCenter, anLineColors, manLineStyle(0), manLineWidth(0))
					End If
				End If
			End If
		Next
		
		' With a symbol set, the loop drew nothing, so the whole series is drawn once from bar 0.
		If bPlot AndAlso msSymbol IsNot Nothing AndAlso msSymbol.Length > 0 Then
			oPlot.PlotPriceIndicatorWithColors(iStart, (oDP.NumRec - 1), afCenter, anLineColors, manLineStyle(0), manLineWidth(0))
		End If


	End Sub
	
End Class

Public Class CIntrinsicTrendSysBandBounce
Inherits CSystemBase

    Public Sub New()

        Const msName As String = "Intrinsic Trend Band Bounce"
        Dim asLineNames() As String = {"Centerline", "Bands", "Inactive"}
        Dim acLineColors() As Color = {Color.Blue, Color.DarkRed, Color.Gray}
        Dim aiLineStyles(2) As enuLineStyle
        Dim aiLineWidths() As Short = {1, 1, 1}

        Const NumParams As Int32 = 3
        ' Warmup sits at index 2 here, after bandwidth, which RunSignals passes straight to the
        ' indicator.
        Dim asParamNames() As String = {"Major Pivot Sense", "Bandwidth", "Warmup"}
        Dim aiParamTypes() As enuParamType = {enuParamType.NumericTrends, enuParamType.NumericTrends, enuParamType.NumericBars}
        Dim afParamDefault() As Single = {5, 2, 50}
        Dim afParamStepDefault(2) As Single
        Dim afParamMaxDefault() As Single = {10, 5, 100}

        Dim afWarmupMin(2) As Single
        Dim afWarmupMax() As Single = {10, 5, 100}
        Dim afWarmupStep() As Single = {1, 1, 1}
        Dim abWarmupUseCurrent(2) As Boolean

        InitializeSystem(enuSystemClass.Rule)

        InitializeDescription(msName, "IT-BB", " ")
        InitializeDisplaySettings(NumParams, asLineNames, acLineColors, aiLineStyles, aiLineWidths)
        InitializeParameters(NumParams, asParamNames, aiParamTypes, afParamDefault)
        InitializeParameterDisplaySettings(afParamStepDefault, afParamMaxDefault)
        InitializeOptimization(afWarmupMin, afWarmupMax, afWarmupStep, abWarmupUseCurrent)
        
    End Sub
	
	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As _
            CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Int32
        ' As in the line system, this returns the maximum of parameter 0, the pivot sense, not the
        ' warmup.
        Return CType(afMaxParam(0), Int32)
    End Function

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As _
            CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim abLong() As Boolean = Nothing
        Dim anPivotBar() As Int32 = Nothing
        Dim afR() As Single = Nothing
        Dim anLineColors(oDP.NumRec - 1) As Int32
        Dim anBandColors(oDP.NumRec - 1) As Int32

        If Not CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, ParameterValue(0), ParameterValue(1), afCenter, afUpper, afLower, abLong, anPivotBar, afR) Then Return

        ' Same rule as the line system: signals need strictly more than this many bars since the
        ' current fit's pivot.
        Dim iWarmup As Int32 = CInt(ParameterValue(2))
        
        Dim afHigh() As Single = oDP.ArrHigh()
        Dim afLow() As Single = oDP.ArrLow()
        Dim afClose() As Single = oDP.ArrClose()

        Dim i As Int32
		Dim iStart As Int32 = 0
        For i = Math.Max(1, nStartRec) To nEndRec
            ' Long buy compares against the lower band: the close is back at or above it after the
            ' previous close was below it or the bar's low pierced it.
            If abLong(i) AndAlso (i - anPivotBar(i)) > iWarmup AndAlso i < afLower.Length Then
                If afClose(i) >= afLower(i) AndAlso (afClose(i - 1) < afLower(i - 1) OrElse (i < afLower.Length AndAlso afLow(i) < afLower(i))) Then
                    oSignals.AddSignal(enuSignals.BuyAtMarket, i)
                End If
            End If

            ' Short sell compares against the upper band: the close is back at or below it after
            ' the previous close was above it or the bar's high pierced it.
            If Not abLong(i) AndAlso (i - anPivotBar(i)) > iWarmup AndAlso i < afUpper.Length Then
                If afClose(i) <= afUpper(i) AndAlso (afClose(i - 1) > afUpper(i - 1) OrElse (i < afUpper.Length AndAlso afHigh(i) > afUpper(i))) Then
                    oSignals.AddSignal(enuSignals.SellAtMarket, i)
                End If
            End If

            If bPlot Then

                ' Bars still inside the warmup window draw center and bands in the inactive color,
                ' so the chart shows where signals are blocked.
                If (i - anPivotBar(i)) > iWarmup Then
                    anLineColors(i) = manLineColor(0)
                    anBandColors(i) = manLineColor(1)
                Else
                    anLineColors(i) = manLineColor(2)
                    anBandColors(i) = manLineColor(2)
                End If

				If msSymbol Is Nothing OrElse msSymbol.Length = 0 Then
					' Segments split at direction flips even though colors here depend on warmup,
					' keeping each drawn line within one fit direction.
					If abLong(i) <> abLong(i-1) Then
						oPlot.PlotPriceIndicatorWithColors(iStart, i - 1, afCenter, anLineColors, manLineStyle(0), manLineWidth(0))
						oPlot.PlotPriceIndicatorWithColors(iStart, i - 1, afUpper, anBandColors, manLineStyle(1), manLineWidth(1))
						oPlot.PlotPriceIndicatorWithColors(iStart, i - 1, afLower, anBandColors, manLineStyle(1), manLineWidth(1))
						iStart = i
					End If
                    ' The open segment is closed at nEndRec, which CreatePlot sets to the last
                    ' bar.
                    If i = nEndRec Then
						oPlot.PlotPriceIndicatorWithColors(iStart, i, afCenter, anLineColors, manLineStyle(0), manLineWidth(0))
						oPlot.PlotPriceIndicatorWithColors(iStart, i, afUpper, anBandColors, manLineStyle(1), manLineWidth(1))
						oPlot.PlotPriceIndicatorWithColors(iStart, i, afLower, anBandColors, manLineStyle(1), manLineWidth(1))
					End If
				End If
			End If
		Next

		' With a symbol set, the center and both bands are each drawn in a single call from bar 0.
		If bPlot AndAlso msSymbol IsNot Nothing AndAlso msSymbol.Length > 0 Then
			oPlot.PlotPriceIndicatorWithColors(iStart, (oDP.NumRec - 1), afCenter, anLineColors, manLineStyle(0), manLineWidth(0))
			oPlot.PlotPriceIndicatorWithColors(iStart, (oDP.NumRec - 1), afUpper, anBandColors, manLineStyle(1), manLineWidth(1))
			oPlot.PlotPriceIndicatorWithColors(iStart, (oDP.NumRec - 1), afLower, anBandColors, manLineStyle(1), manLineWidth(1))
		End If


	End Sub
	
End Class
