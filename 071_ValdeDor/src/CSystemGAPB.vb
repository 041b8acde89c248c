' Emits breakout signals after an opening gap sized in ATR units. A sell fires when bar n opens
' below the prior low by at least Min Gap × ATR but less than Max Gap × ATR and closes below its
' open. It also fires when such a gap opened bar n−1 or n−2 and bar n now closes below that gap
' bar's low. Buys mirror this with highs and upward gaps. CreateSignals and CreatePlot share
' RunSignals, which differs only in range and plotting.
Imports CallaRo
Imports CallaRo.CIndicatorLibBase
Imports CallaRo.CSignalsBase

Public Class CSystemGAPB
	Inherits CallaRo.CSystemBase

	Sub New()
		MyBase.New()

		Dim sDescrip As String

		sDescrip = "This system fires on block bars."
		Dim asParamNames() As String = {"Min Gap Size", "Max Gap Size", "ATR Periods"}
		Dim anParamTypes() As enuParamType = {enuParamType.Numeric, enuParamType.Numeric, enuParamType.Integer}
		Dim afDefault() As Single = {1.5, 8, 8}
		Dim afMin() As Single = {0.1, 0.5, 1}
		Dim afMax() As Single = {8, 15, 50}
		Dim afStep() As Single = {0.1, 0.5, 1}
		Dim afMaxDisp() As Single = {8, 15, 50}
		Dim afMinDisp() As Single = {0.1, 0.5, 1}
		Dim abMulitply(2) As Boolean

		MyBase.InitializeSystem(CallaRo.enuSystemClass.TrendFollowing)

        MyBase.InitializeDescription("Gap Breakout (ARM3R5)", "GAP-A", sDescrip)

		MyBase.InitializeParameters(3, asParamNames, anParamTypes, afDefault)

		MyBase.InitializeParameterDisplaySettings(afMin, afMax)

		MyBase.InitializeOptimization(afMin, afMax, afStep, abMulitply)

	End Sub

	''' <summary>
	''' The warmup is the largest ATR period, since every gap is measured against ATR.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return afMaxParm(2)
	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oSignals, oDP, oIndicators, Nothing, False, Me.ParameterValue(0), Me.ParameterValue(1), Me.ParameterValue(2))
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oSignals, oDP, oIndicators, oPlot, True, Me.ParameterValue(0), Me.ParameterValue(1), Me.ParameterValue(2))
	End Sub

	Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, ByVal fMinGap As Single, ByVal fMaxGap As Single, ByVal nPeriod As Integer)
		If nEndRec < nStartRec Then
			Exit Sub
		End If

		Dim n As Integer

		Dim afClose(), afOpen(), afHigh(), afLow() As Single
		Dim afIF1(), afIF2() As Single

		afClose = oDP.ArrClose
		afOpen = oDP.ArrOpen
		afHigh = oDP.ArrHigh
		afLow = oDP.ArrLow

        ' Scanning starts at bar 3 or later because the oldest gap test reads bar n−3.
        Dim nRecStart As Integer = Math.Max(nStartRec, 3)
		For n = nRecStart To nEndRec
                ' Every gap size uses the ATR of the current bar n, even for the gaps on n−1 and
                ' n−2. VB And and Or evaluate all operands, so each ATREx call runs on every bar.
                ' Example: Min 1.5, Max 8, ATR 2 and a prior low of 100 require an open of 97 or
                ' less but above 84.
                If  ( _
                        (afOpen(n) <= (afLow(n - 1) - (fMinGap * oDP.ATREx(n, nPeriod))) And _
                            afClose(n) < afOpen(n) And _
                            ((afOpen(n) <= (afLow(n - 1) - (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                (afOpen(n) > (afLow(n - 1) - (fMaxGap * oDP.ATREx(n, nPeriod)))))) _
                        ) Or _
                       (afClose(n) < afLow(n - 1) And _
                            ((afOpen(n - 1) <= (afLow(n - 2) - (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                ((afOpen(n - 1) <= (afLow(n - 2) - (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                (afOpen(n - 1) > (afLow(n - 2) - (fMaxGap * oDP.ATREx(n, nPeriod))))))) _
                        ) Or _
                        (afClose(n) < afLow(n - 2) And _
                            ((afOpen(n - 2) <= (afLow(n - 3) - (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                (((afOpen(n - 2) <= (afLow(n - 3) - (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                (afOpen(n - 2) > (afLow(n - 3) - (fMaxGap * oDP.ATREx(n, nPeriod))))))) _
                            ))))) Then
                oSignals.AddSignal(enuSignals.SellSignal, n)
            ElseIf ( _
                        (afOpen(n) >= (afHigh(n - 1) + (fMinGap * oDP.ATREx(n, nPeriod))) And _
                            afClose(n) > afOpen(n) And _
                            ((afOpen(n) >= (afHigh(n - 1) + (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                (afOpen(n) < (afHigh(n - 1) + (fMaxGap * oDP.ATREx(n, nPeriod)))))) _
                        ) Or _
                       (afClose(n) > afHigh(n - 1) And _
                            ((afOpen(n - 1) >= (afHigh(n - 2) + (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                ((afOpen(n - 1) >= (afHigh(n - 2) + (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                (afOpen(n - 1) < (afHigh(n - 2) + (fMaxGap * oDP.ATREx(n, nPeriod))))))) _
                        ) Or _
                        (afClose(n) > afHigh(n - 2) And _
                            ((afOpen(n - 2) >= (afHigh(n - 3) + (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                (((afOpen(n - 2) >= (afHigh(n - 3) + (fMinGap * oDP.ATREx(n, nPeriod))) And _
                                (afOpen(n - 2) < (afHigh(n - 3) + (fMaxGap * oDP.ATREx(n, nPeriod))))))) _
                            ))))) Then
                oSignals.AddSignal(enuSignals.BuySignal, n)
            End If
		Next


		If bPlot Then
			oPlot.PlotFullSignals(oSignals, afIF1, afIF2)
		End If

	End Sub

End Class
