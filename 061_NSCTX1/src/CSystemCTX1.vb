Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo


#Region " System Class CSystemCTX1"
''' <Title>
''' CTX-1 System
''' </Title>
''' <Level>Beginner</Level>
Public Class CSystemCTX1
	Inherits CSystemBase

#Region " Member Variables "
	''' <summary>
	''' This single value is both the CCI period and the warm-up length, since the system has no
	''' user parameters.
	''' </summary>
	Private mnPeriods As Integer = 11
#End Region

#Region " Initialization "
	''' <summary>
	''' Constructor initializes default settings for members variables
	''' </summary>
	Public Sub New()

		Dim sSummary As String
		Dim asDescription(-1) As String
		Dim alColor(-1) As Color
		Dim aLineStyles(-1) As enuLineStyle
		Dim anLineSizes(-1) As Short
		Dim asParamNames(-1) As String
		Dim aeParamTypes(-1) As enuParamType
		Dim afDefaultValues(-1) As Single
		Dim afOptMinValues(-1) As Single
		Dim afOptMaxValues(-1) As Single
		Dim afIncrements(-1) As Single
		Dim abIncludeInOpt(-1) As Boolean
		Dim afMaxValues(-1) As Single
		Dim afMinValues(-1) As Single

		sSummary = "System generates CTX-1 signals"

		Call InitializeSystem( _
			enuSystemClass.NONE _
			)

		Call InitializeDescription( _
			"CTX-1", _
			"CTX-1", _
			sSummary _
			)

		Call InitializeDisplaySettings( _
			asDescription.Length, _
			asDescription, _
			alColor, _
			aLineStyles, _
			anLineSizes _
			)

		Call InitializeParameters( _
			asParamNames.Length, _
			asParamNames, _
			aeParamTypes, _
			afDefaultValues _
			)

		Call InitializeParameterDisplaySettings( _
			afMaxValues, _
			afMinValues, _
			Nothing, _
			Nothing, _
			Nothing, _
			Nothing _
			)

		Call InitializeOptimization( _
			afOptMinValues, _
			afOptMaxValues, _
			afIncrements, _
			abIncludeInOpt _
			)

	End Sub
#End Region

#Region " Interface functions "
	''' <summary>
	''' WarmupPeriod should return the number of periods of data required to 
	''' genertate a system signal.  For some systems this is constant. For 
	''' others it is dependent on the value of the paramters being used.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' It always returns 11, whatever afMaxParm holds.
		WarmupPeriod = mnPeriods

	End Function

	''' <summary>
	''' This signal is passed a reference to its associated 
	''' CNSDP object and CSignals object. When this function
	''' is called, it is expected to calculate and store signals in the passed
	''' CSignals object.  The associated CNSDP object is available and 
	''' should be used to call indicator methods to retrieve inputs.
	''' CreateSignal in the derived class can be empty if the system
	''' creates all of its signals in the OnPlot function.  It is a good
	''' idea to add mebers of the specific systems lbrary to the CSignals
	''' object in the create signal funciton to make that information
	''' available when the system is recreated to create signals.
	''' A reference is passed to the calling CSystemPlot-derived object.
	''' The all system specific plotting code is written in the OnPlot
	''' function.  This function does not need to be empty.
	''' </summary>
	''' <param name="lStartRec">First rec for recalc</param>
	''' <param name="lEndRec">Last rec for recalc</param>
	''' <param name="oDP">Reference to data object</param>
	''' <param name="oSignals">Reference to signal object</param>
	''' <param name="oIndicators">Reference to indicator library</param>
	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		' Signals are calculated without a plot object.
		Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

    ''' <summary>
    ''' Plot Signals
    ''' </summary>
    ''' <param name="oDP"></param><param name="oSignals"></param><param name="oIndicators"></param><param name="oPlot"></param>
    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

        ' Plotting recalculates over every record, from 0 to NumRec - 1.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub
#End Region

#Region " Run Signals "
	''' <summary>
	''' Run Signals
	''' </summary>
	''' <param name="lStartRec"></param><param name="lEndRec"></param><param name="oDP"></param><param name="oSignals"></param><param name="oIndicators"></param><param name="oPlot"></param><param name="bPlot"></param>
	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim lWarmupPeriod As Integer = mnPeriods
        Dim lNumRec As Integer = lEndRec - lStartRec + 1
        Dim afCCI() As Single

		' There must be more records than the warm-up. With 11 periods that means at least 12, and
		' an inverted range gives lNumRec <= 0.
		If lNumRec <= 0 Or lWarmupPeriod < 1 Or lNumRec <= lWarmupPeriod Then Exit Sub

        If Not (oIndicators.indCCI(lStartRec, lNumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lWarmupPeriod, afCCI)) Then Exit Sub

        ' Signal search starts after the warm-up. For example, lStartRec 0 starts the search at
        ' record 11.
        Call GenerateSignalsCTX1(lStartRec + lWarmupPeriod, lEndRec, oDP, oIndicators, afCCI, oSignals)

    End Sub

	''' <summary>
	''' Generate CTX1 Signals
	''' </summary>
	''' <param name="lStartRec"></param>
	''' <param name="lEndRec"></param>
	''' <param name="oDP"></param>
	''' <param name="oIndicators"></param>
	''' <param name="afDest"></param>
	''' <param name="oSignals"></param>
	Private Sub GenerateSignalsCTX1(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afDest() As Single, oSignals As CSignalsBase)

        Dim afClose() As Single = oDP.ArrClose
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow()
        Dim afHighestHigh() As Single
		Const HIGHEST_HIGH_PERIOD As Integer = 5
        Dim afTTI() As Single
        Dim longLengthTTI As Integer
        Dim shortLengthTTI As Integer

        Dim afWVLong() As Single
        Dim afWVShort() As Single

		' All of the filter indicators below cover the same shifted window as the signal search.
		If Not oIndicators.indHighestHigh(lStartRec, lEndRec - lStartRec + 1, afHigh, HIGHEST_HIGH_PERIOD, afHighestHigh) Then Exit Sub

        longLengthTTI = 60
        shortLengthTTI = 30
        If Not oIndicators.indTrendIntensityIndex(lStartRec, lEndRec - lStartRec + 1, afClose, longLengthTTI, shortLengthTTI, afTTI) Then Exit Sub

        ' arguments for searching:
        Dim filterGap As Integer = 2                                       ' Up or Down is taken into account 
        ' Gap settings are 2 for direction, a size of 1 ATR over a 14-bar lookback, and the close
        ' is checked.
        Dim filterValueGap As Single = 1                                   ' The Option applies only to IDENTICAL_RANGE!
        Dim gapFilterType As enuPriceUnit = enuPriceUnit.ATR               ' ATR (enuPriceUnit) 
        Dim filterLengthGap As Integer = 14                                ' Period or Lookback 
        Dim includePriceCloseGap As Boolean = True                         ' Check price close 
        Dim includeCioseToClose As Boolean = False 

        ' declaration variables (we need):
        Dim afGapCounter() As Single

        If Not oIndicators.indGapCounter(lStartRec, lEndRec - lStartRec + 1, oDP.ArrOpen, afHigh, _
                                    afLow, afClose, filterGap, filterValueGap, gapFilterType, filterLengthGap, _
                                                   includePriceCloseGap, includeCioseToClose, afGapCounter) Then Exit Sub

        ' A 14-period volatility is used for the pullback filter and a 2-period one for the close
        ' filter.
        If Not oIndicators.indWildersVolatility(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, 14, afWVLong) Then Exit Sub
        If Not oIndicators.indWildersVolatility(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, 2, afWVShort) Then Exit Sub

        Dim lRR As Integer
        Dim fPrevCCI As Single

        ' The oversold level is -100 and the overbought level is +100.
        Dim fMinCCILong As Single = -100
        Dim fMinCCIShort As Single = 100
        Dim bReady As Boolean = True
        Dim lSignalType As Integer
        Dim bNeg As Boolean = False
        Dim bPosition As Boolean = False
        Dim bSignal As Boolean
        Dim bNotAllowedByOvernight As Boolean

        lRR = lStartRec
        ' These arrays are sized to lEndRec + 1 so they can be indexed by absolute record number.
        Dim abBuySignal(lEndRec) As Boolean
        Dim abSellSignal(lEndRec) As Boolean

        ' The first bar only seeds the previous CCI. Comparisons begin on the next bar, and an
        ' empty window skips the loop.
        If lRR <= lEndRec Then
            fPrevCCI = afDest(lRR)
            lRR += 1
        End If

        While Not (lRR > lEndRec)

            ' A buy needs the long side armed, the previous CCI below -100, and CCI turning up.
            ' For example, a move from -130 to -120 buys.
            If Not bNotAllowedByOvernight AndAlso bNeg AndAlso fPrevCCI < fMinCCILong AndAlso afDest(lRR) > fPrevCCI Then
                bSignal = True
                abBuySignal(lRR) = True
                lSignalType = 1
                bNeg = False
                bPosition = True

            ElseIf Not bNotAllowedByOvernight AndAlso bPosition AndAlso fPrevCCI > fMinCCIShort AndAlso afDest(lRR) < fPrevCCI Then
                bSignal = True
                abSellSignal(lRR) = True
                lSignalType = 2
                bNeg = True
                bPosition = False

            ElseIf fPrevCCI > fMinCCILong AndAlso afDest(lRR) < fMinCCILong Then
                If lSignalType = 1 OrElse bReady Then
                    lSignalType = 0
                    bNeg = True
                    bReady = False
                End If

            ElseIf fPrevCCI < fMinCCIShort AndAlso afDest(lRR) > fMinCCIShort Then
                If lSignalType = 2 OrElse bReady Then
                    lSignalType = 0
                    bPosition = True
                    bReady = False
                End If
            End If

            ' The bar right after a signal cannot signal again, though crossings are still
            ' tracked. The block clears after one bar.
            If bSignal Then
                bNotAllowedByOvernight = True
                bSignal = False
            ElseIf bNotAllowedByOvernight Then
                bNotAllowedByOvernight = False
            End If

            fPrevCCI = afDest(lRR)
            lRR += 1
        End While

        ' Buy candidates are plotted only if every filter passes.
        For lRR = lStartRec To lEndRec
            If abBuySignal(lRR) Then
                ' The low must sit more than one 14-period volatility below the 5-bar highest
                ' high.
                If afLow(lRR) < (afHighestHigh(lRR) - afWVLong(lRR)) Then
                    ' Trend intensity must be above 95.
                    If afTTI(lRR) > 95 Then
                        ' The gap count must be zero.
                        If afGapCounter(lRR) < 1 Then
                            ' The close must be more than a quarter of the 2-period volatility
                            ' below the high. For example, a high of 50 with volatility 4 needs a
                            ' close under 49.
                            If afClose(lRR) < (afHigh(lRR) - afWVShort(lRR) * 0.25) Then
                                ' The marker is placed at the bar's low.
                                Call oSignals.AddSignalToPlot(enuSignals.BuyAtMarket, lRR, afLow(lRR), enuPCDChartZone.Primary)
                            End If
                        End If
                    End If
                End If
            End If
        Next lRR

    End Sub
#End Region

End Class
#End Region
