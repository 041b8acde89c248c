Imports System.Drawing
Imports CallaRo
''' <summary>
''' Long when Bear Power crosses above zero while Bull Power is positive. Short when Bull Power
''' crosses below zero while Bear Power is negative.
''' </summary>
Public Class CSystemBullBear
	Inherits CallaRo.CSystemBase
    Public Sub New() 
		Const pcscDESC As String = "The BullBear system generates buy and sell signals when " & _
						"the Bear and Bull Power indicators cross the zero level, respectively."
		Const pcsNAME As String = "BullBear System"
		Const pcsCODE As String = "BullBear"

		Dim lNumSeries As Integer				' # of series to plot 
		Dim lNumParams As Integer				' # of modifiable parameters
		Dim lBullIndex As Integer				' array index for period parameters
		Dim lBearIndex As Integer				' array index for period parameters

		'NOTE that the constructor does not provide actual RUN parameter values!  Only GUI constraints and optimization constraints.
		Dim astrSeriesLabels As String()			'array of labels to display for each series in properties
		Dim aclrSeries As Color()					'array of colors for plotting each series 
		Dim apstySeries As enuLineStyle()			'array of line styles for plotting each series
		Dim astrParamNames As String()			'array of parameter names
		Dim apmtParamTypes As enuParamType()		'array of parameter types
		Dim afParamValues As Single()			 	'array of parameter values

		Dim aflLineParamsMinValue As Single()		'array of minimum values for line params
		Dim aflLineParamsMaxValue As Single()		'array of maximum values for line params

		'these are optimization constraints and should be set only once later - ie: not parameter dependant
		Dim afMinParm As Single()				'array of minimum values for min/max optimization 
		Dim afMaxParm As Single()				'array of maximum values for min/max optimization
		Dim afIncrement As Single()				'array of increment values for min/max optimization
		Dim abOptimizeProperty As Boolean()		'array of optimization enabled flags

		Const pcsBULLPERIODS As String = "Bull Periods"
		Const pcsBEARPERIODS As String = "Bear Periods"
		Const cnDEF_Bull_PERIOD As Integer = 20
		Const cnDEF_Bear_PERIOD As Integer = 20
		' Shared period range 4..100 step 4, so the optimizer tries 25 values per period.
		Const cnMIN_PERIOD As Integer = 4
		Const cnMAX_PERIOD As Integer = 100
		Const cnSTEP_PERIOD As Integer = 4

		lNumSeries = 2
		lNumParams = 2

		' These indices tie each label, color, name and default together; RunSignals reads
		' parameter 0 as bull and 1 as bear.
		lBullIndex = 0
		lBearIndex = 1
		
		ReDim astrSeriesLabels(lNumSeries - 1)
		ReDim aclrSeries(lNumSeries - 1)
		ReDim apstySeries(lNumSeries - 1)

		ReDim astrParamNames(lNumParams - 1)
		ReDim apmtParamTypes(3)
		ReDim afParamValues(lNumParams - 1)
		ReDim aflLineParamsMinValue(lNumParams - 1)
		ReDim aflLineParamsMaxValue(lNumParams - 1)

		ReDim afMinParm(lNumParams - 1)
		ReDim afMaxParm(lNumParams - 1)
		ReDim afIncrement(lNumParams - 1)
		ReDim abOptimizeProperty(lNumParams - 1)

		astrSeriesLabels(lBullIndex) = "Bull Power"
		astrSeriesLabels(lBearIndex) = "Bear Power"

		aclrSeries(lBullIndex) = Color.Green
		aclrSeries(lBearIndex) = Color.Red

		astrParamNames(lBullIndex) = pcsBULLPERIODS
		astrParamNames(lBearIndex) = pcsBEARPERIODS

		apmtParamTypes(0) = enuParamType.nptPERIOD
		apmtParamTypes(1) = enuParamType.nptPERIOD

		afParamValues(lBullIndex) = cnDEF_Bull_PERIOD
		afParamValues(lBearIndex) = cnDEF_Bear_PERIOD

		aflLineParamsMinValue(0) = cnMIN_PERIOD
		aflLineParamsMinValue(1) = cnMIN_PERIOD

		aflLineParamsMaxValue(0) = cnMAX_PERIOD
		aflLineParamsMaxValue(1) = cnMAX_PERIOD

		afMinParm(lBullIndex) = cnMIN_PERIOD
		afMinParm(lBearIndex) = cnMIN_PERIOD

		afMaxParm(lBullIndex) = cnMAX_PERIOD
		afMaxParm(lBearIndex) = cnMAX_PERIOD

		afIncrement(lBullIndex) = cnSTEP_PERIOD
		afIncrement(lBearIndex) = cnSTEP_PERIOD

		abOptimizeProperty(lBullIndex) = False
		abOptimizeProperty(lBearIndex) = False

		'System entrance
		InitializeSystem(enuSystemClass.nclsDIRECTIONAL)
		
		InitializeDescription(pcsNAME, pcsCODE, pcscDESC)

		InitializeDisplaySettings(lNumSeries, astrSeriesLabels, aclrSeries, apstySeries, Nothing)

		InitializeParameters(lNumParams, astrParamNames, apmtParamTypes, afParamValues)

		InitializeParameterDisplaySettings(aflLineParamsMinValue, aflLineParamsMaxValue, Nothing, Nothing, Nothing, Nothing)
		InitializeOptimization(afMinParm, afMaxParm, afIncrement, abOptimizeProperty)
    End Sub


	''' <summary>
	''' The longer of the two maximum periods; with defaults that is 100 bars.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		WarmupPeriod = Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(1)))
	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

		Dim nBullPer As Integer
		Dim nBearPer As Integer
		Dim recs As Integer
		Dim nStartIndex As Integer
		Dim afBull() As Single
		Dim afBear() As Single

		Dim afData(2) As Single
		Dim astrLabel(2) As String
		Dim nMinValue As Single
		Dim nMaxValue As Single


		' An inverted range produces no signals and no plot.
		If lEndRec < lStartRec Then Exit Sub

		'Resolve parameter values
		nBullPer = CInt(mafParamValue(0))
		nBearPer = CInt(mafParamValue(1))

		' Length of vector(Indicators and DP)
		recs = lEndRec - lStartRec + 1

		' Chek range
		If recs <= 0 Or recs <= nBullPer Or nBullPer < 1 Or recs <= nBearPer Or nBearPer < 1 Then Exit Sub

		' Building indicators
		If Not oIndicators.indBullPower(lStartRec, recs, oDP.ArrHigh(), oDP.ArrClose(), nBullPer, afBull) Then Exit Sub
		If Not oIndicators.indBearPower(lStartRec, recs, oDP.ArrLow(), oDP.ArrClose(), nBearPer, afBear) Then Exit Sub

		'analyse
		'find signals
		For i As Integer = lStartRec + Math.Max(nBullPer, Math.Max(1, nBearPer)) To lEndRec
			' Crossings are strict, so a previous value of exactly 0 never counts. Bear -0.2 to
			' 0.3 with Bull 1.1 gives a long; ElseIf keeps it to one signal per bar.
			If afBull(i) > 0 AndAlso afBear(i) > 0 AndAlso afBear(i - 1) < 0 Then
				oSignals.AddSignal(enuSignals.nLongEntry, i)
			ElseIf afBear(i) < 0 AndAlso afBull(i) < 0 AndAlso afBull(i - 1) > 0 Then
				oSignals.AddSignal(enuSignals.nShortEntry, i)
			End If
		Next

		If bPlot Then

			' Count minimum index record
			nStartIndex = Math.Max(GetStartIndex(afBull), GetStartIndex(afBear))

			'finding min max signal range
			nMinValue = Math.Min(oIndicators.indMin(lStartRec + nStartIndex, recs - nStartIndex, afBull), oIndicators.indMin(lStartRec + nStartIndex, recs - nStartIndex, afBear))
			nMaxValue = Math.Max(oIndicators.indMax(lStartRec, recs, afBull), oIndicators.indMax(lStartRec, recs, afBear))

			'setting indicator levels
			afData(0) = nMinValue
			astrLabel(0) = ""
			afData(1) = nMaxValue
			astrLabel(1) = ""

			'Draw lines
			oPlot.PlotFullScaleCustom(2, afData, astrLabel, afBear, afBull, True, oPlot.Palette(enuPCDPalette.npalINDICATOR))
			oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afBull, manLineColor(0), manLineStyle(0), manLineWidth(0), afBull, afBull)
			oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afBear, manLineColor(1), manLineStyle(1), manLineWidth(1), afBear, afBear)
			oPlot.PlotFullSignals(DirectCast(oSignals, CSignalsExBase), afBear, afBull)

		End If


	End Sub

End Class
