' Presents the intrinsic trend calculation as a chart indicator with three parameters: pivot
' sense, band width and a switch for drawing the bands. The constructor registers names, colors,
' defaults and optimization ranges through the CIndicatorBase setup calls, and ValidParameters
' gates the values. Plot and GetEntryFilterData each run CIntrinsicTrendBase.CalculateIndicator
' afresh. Plot then draws the center and bands, while GetEntryFilterData hands out the bands as
' filter arrays. Plot colors each bar by the long/short flag and splits the drawing into segments
' wherever that flag changes.
Imports System.Drawing
Imports CallaRo

Public Class CIntrinsicTrendIndLine
Inherits CIndicatorBase

	Public Sub New()
		
		Const msName As String = "Intrinsic Trend Line"
		' Order matters: Plot reads manLineColor, manLineStyle and manLineWidth at index 0 for
		' long, 1 for short and 2 for both bands.
		Dim asLineNames() As String = { "Long Line", "Short Line", "Band Lines" }
		Dim acLineColors() As Color = { Color.Green, Color.Red, Color.Gray }
		Dim aiLineStyles(2) As enuLineStyle
		Dim aiLineWidths() As Short = { 1, 1, 1 }

		Const NumParams As Int32 = 3
		Dim asParamNames() As String = { "Major Pivot Sense", "Bandwidth", "Plot Bands" }
		Dim aiParamTypes() As enuParamType = {enuParamType.NumericTrends, enuParamType.NumericTrends, enuParamType.OnOff}
		' Defaults are sense 5, bandwidth 2 and band plotting -1. Plot draws the bands whenever
		' parameter 2 is nonzero.
		Dim afParamDefault() As Single = { 5, 2, -1 }
		Dim afParamStepDefault() As Single = { 0, 0, -1}
		Dim afParamMaxDefault() As Single = { 10, 10, 0 }
		
		Dim afWarmupMin() As Single = { 0, -1, 0 }
		Dim afWarmupMax() As Single = { 10, 10, 0}
		Dim afWarmupStep() As Single = { 1, 1, 1}
		Dim abWarmupUseCurrent(2) As Boolean
		
		InitializeIndicator( enuIndicatorType.Trend )
		InitializeDescription(msName, "ITL", "Intrinsic Trend Line")
		' NumParams also serves as the display line count, since there are three lines as well as
		' three parameters.
		InitializeDisplaySettings(NumParams, asLineNames, acLineColors, aiLineStyles, aiLineWidths)
		InitializeParameters(NumParams, asParamNames, aiParamTypes, afParamDefault)
		InitializeParameterDisplaySettings(afParamStepDefault, afParamMaxDefault)
		InitializeOptimization( afWarmupMin, afWarmupMax, afWarmupStep, abWarmupUseCurrent )

	End Sub	

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

		' A sense below 2 and a negative bandwidth are rejected. Bandwidth 0 passes and puts both
		' bands on the center line.
		If ParameterValue(0) < 2 Then
			sErrorDescription = "Invalid Major Pivot Sense."
			Return False
		End If

		If ParameterValue(1) < 0 Then
			sErrorDescription = "Invalid Bandwidth."
			Return False
		End If

		'-----------------------------------------------------------------------------------
		' Return True, Parameters values are valid.
		'-----------------------------------------------------------------------------------
		Return True
		
	End Function
	
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

		Dim afCenter() As Single = Nothing
		Dim afUpper() As Single = Nothing
		Dim afLower() As Single = Nothing
		Dim abLong() As Boolean = Nothing
		Dim anPivotBar() As Int32 = Nothing
		Dim afR() As Single = Nothing
		' These per-bar arrays let one plot call color each bar of a segment individually. Bar 0
		' keeps default values because the loop starts at 1.
		Dim anLineColors(oDP.NumRec - 1) As Int32
		Dim aiLineStyles(oDP.NumRec - 1) As enuLineStyle
		Dim aiLineWidths(oDP.NumRec - 1) As Int16
		Dim anBandColors(oDP.NumRec - 1) As Int32
		Dim iStart As Integer
		Dim i As Int32

		Dim Sens As Single = ParameterValue(0)
		Dim BW As Single = ParameterValue(1)

		If Not CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, Sens, BW, afCenter, afUpper, afLower, abLong, anPivotBar, afR) Then Return

		' iStart is the first bar of the segment not yet drawn.
		iStart = 0
		For i = 1 To oDP.NumRec - 1
			
			anLineColors(i) = CInt(IIf(abLong(i), manLineColor(0), manLineColor(1)))
			aiLineStyles(i) = CType(IIf(abLong(i), manLineStyle(0), manLineStyle(1)), enuLineStyle)
			aiLineWidths(i) = CType(IIf(abLong(i), manLineWidth(0), manLineWidth(1)), Short)	
			anBandColors(i) = manLineColor(2)
	
			' Without a symbol, a segment is drawn each time the direction flips, covering bars
			' iStart to i-1 with the style and width of bar i-1; the next segment then starts at
			' i. Example: long through bar 40 and short from 41 draws 0 to 40 first, then starts
			' at 41.
			If msSymbol Is Nothing OrElse msSymbol.Length = 0 Then
				If abLong(i) <> abLong(i-1) Then
					oPlot.PlotPriceIndicatorWithColors(iStart, i - 1, afCenter, anLineColors, aiLineStyles(i - 1), aiLineWidths(i - 1))
					If ParameterValue(2) <> 0 Then
						oPlot.PlotPriceIndicatorWithColors(iStart, i - 1, afLower, anBandColors, manLineStyle(2), manLineWidth(2))
						oPlot.PlotPriceIndicatorWithColors(iStart, i - 1, afUpper, anBandColors, manLineStyle(2), manLineWidth(2))
					End If
					iStart = i
				End If
				' On the final bar, the segment that is still open is drawn through it.
				If i = oDP.NumRec - 1 Then
					oPlot.PlotPriceIndicatorWithColors(iStart, i, afCenter, anLineColors, aiLineStyles(i), aiLineWidths(i))
					If ParameterValue(2) <> 0 Then
						oPlot.PlotPriceIndicatorWithColors(iStart, i, afLower, anBandColors, manLineStyle(2), manLineWidth(2))
						oPlot.PlotPriceIndicatorWithColors(iStart, i, afUpper, anBandColors, manLineStyle(2), manLineWidth(2))
					End If
				End If
			
			End If
		Next i
		
		' With a symbol set, the loop drew nothing and iStart stayed 0. The whole series is drawn
		' in one call using the last bar's style and width, with colors still varying per bar.
		If msSymbol IsNot Nothing AndAlso msSymbol.Length > 0 Then
			oPlot.PlotPriceIndicatorWithColors(iStart, (oDP.NumRec - 1), afCenter, anLineColors, aiLineStyles(oDP.NumRec - 1), aiLineWidths(oDP.NumRec - 1))
			
			If ParameterValue(2) <> 0 Then
				oPlot.PlotPriceIndicatorWithColors(iStart, (oDP.NumRec - 1), afLower, anBandColors, manLineStyle(2), manLineWidth(2))
				oPlot.PlotPriceIndicatorWithColors(iStart, (oDP.NumRec - 1), afUpper, anBandColors, manLineStyle(2), manLineWidth(2))
			End If
		End If

	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		Dim afCenter() As Single = Nothing
		Dim afUpper() As Single = Nothing
		Dim afLower() As Single = Nothing
		Dim abLong() As Boolean = Nothing
		Dim anPivotBar() As Int32 = Nothing
		Dim afR() As Single = Nothing
		Dim anLineColors(oDP.NumRec - 1) As Int32


		Dim Sens As Single = ParameterValue(0)
		Dim BW As Single = ParameterValue(1)

		If Not CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, Sens, BW, afCenter, afUpper, afLower, abLong, anPivotBar, afR) Then Return False

		' The upper band becomes the long filter and the lower band the short filter, handed out
		' as copies, with bSeperateArrays reported as False.
		afLongIndicator = CType(afUpper.Clone(), System.Single())
		afShortIndicator = CType(afLower.Clone(), System.Single())

		bSeperateArrays = False
		Return True


	End Function

End Class
