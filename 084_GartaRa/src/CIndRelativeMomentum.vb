' Measures relative momentum: the percent change of the chart's closes minus the percent change of
' a reference symbol's closes, fetched through goDataArraysCache. The reference defaults to SPY. A
' nonzero Periods uses one lookback. Periods of 0 blends several lookbacks: 5/10/20 bars on
' non-intraday data, or 6/12/24 bars anchored to each day's first bar on intraday data. Plot and
' GetEntryFilterData both refuse periods that are neither Custom nor time-based. Both then send
' the periods value to the single- or multi-timeframe calculator. GetFullScale supplies the
' divisor that normalizes the multi-timeframe values per bar size.
Imports CallaRo
Imports PelviLix

Public Class CIndRelativeMomentum
    Inherits CIndicatorBase

    Public Sub New()
        Dim sDescription As String = "Relative Momentum Indicator"
        Dim asShortName() As String = New String() {"RelMom"}
        Dim aclrLineColors() As System.Drawing.Color = New Drawing.Color() {Drawing.Color.Blue}
        Dim aenuLineStyles(0) As enuLineStyle
        Dim anLineWidths() As Short = New Short() {1}
        Dim asParamName() As String = New String() {"Periods", "Reference Symbol"}
        Dim aenuParamTypes() As enuParamType = New enuParamType() {enuParamType.Numeric, enuParamType.Symbol}
        ' These arrays start as zeros, so Periods defaults to 0 and the default indicator takes
        ' the multi-timeframe path.
        Dim afValue() As Single = New Single(1) {}
        Dim afIncrement() As Single = New Single(1) {}
        Dim afUpperLimit() As Single = New Single() {100.0F, 0.0F}
        Dim afLowerLimit() As Single = New Single(1) {}
        Dim afStep() As Single = New Single() {20.0F, 0.0F}
        Dim afDefaultOptLowerLimit() As Single = New Single() {1.0F, 0.0F}
        Dim abDefaultOptSelected() As Boolean = New Boolean() {True, False}

        Call InitializeIndicator(enuIndicatorType.Subgraph)
        Call InitializeDescription("Relative Momentum", "RelMom", sDescription) 'note: same short name used for all indicators of the same type
        Call InitializeDisplaySettings(1, asShortName, aclrLineColors, aenuLineStyles, anLineWidths)
        Call InitializeParameters(2, asParamName, aenuParamTypes, afValue)
        ' Gives parameter 1, the Symbol-typed reference, its default string of SPY.
        Call InitializeParametersString(1, New Integer() {1}, New String() {"SPY"})
        Call InitializeParameterDisplaySettings(afIncrement, afUpperLimit)
        Call InitializeOptimization(afLowerLimit, afStep, afDefaultOptLowerLimit, abDefaultOptSelected)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Every parameter set passes. This includes Periods of 0, which selects the
        ' multi-timeframe calculation rather than being rejected.
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single = Nothing
        Dim nPeriods As Integer = CInt(Me.ParameterValue(0))
        Dim sSym1 As String = Me.ParameterValueString(1)

        ' Plotting goes ahead only when the periodicity is Custom or the period is time-based.
        ' VB's And evaluates both sides.
        If oDP.Periodicity <> enuPeriodicity.Custom And Not oDP.Period.TimeBased Then Return

        If nPeriods = 0 Then
            If CalculateMultiTimeframe(oDP, oIndicators, sSym1, afIndicator) Then
                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
                ' nPeriods is 0 on this branch, so drawing starts at the first bar.
                oPlot.PlotFullIndicator(nPeriods, oDP.NumRec - 1, afIndicator, Drawing.ColorTranslator.ToWin32(Me.LineColor(0)), Me.LineStyle(0), Me.LineWidth(0), afIndicator, afIndicator)
            End If
        Else
            If CalculateSingleTimeframe(oDP, oIndicators, nPeriods, sSym1, afIndicator) Then
                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
                ' Drawing starts at bar nPeriods because every earlier slot is left at 0 by the
                ' calculation.
                oPlot.PlotFullIndicator(nPeriods, oDP.NumRec - 1, afIndicator, Drawing.ColorTranslator.ToWin32(Me.LineColor(0)), Me.LineStyle(0), Me.LineWidth(0), afIndicator, afIndicator)
            End If
        End If
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afIndicator() As Single = Nothing
        Dim nPeriods As Integer = CInt(Me.ParameterValue(0))
        Dim sSym1 As String = Me.ParameterValueString(1)

        If oDP.Periodicity <> enuPeriodicity.Custom And Not oDP.Period.TimeBased Then Return False

        Dim bValid As Boolean
        If nPeriods = 0 Then
            bValid = CalculateMultiTimeframe(oDP, oIndicators, sSym1, afLongIndicator)
        Else
            bValid = CalculateSingleTimeframe(oDP, oIndicators, nPeriods, sSym1, afLongIndicator)
        End If

        ' Long and short get the same array reference. A False result still returns whatever was
        ' written into afLongIndicator.
        afShortIndicator = afLongIndicator
        Return bValid
    End Function

    Public Function CalculateSingleTimeframe(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal Periods As Integer, ByVal Sym As String, ByRef afValues() As Single) As Boolean
        ' Fewer bars than Periods gives False. With exactly Periods bars the loop never runs and
        ' an all-zero array comes back as True.
        If oDP.NumRec < Periods Then Return False

        Dim fullScale As Single = GetFullScale(oDP.Period)
        Dim k As Integer
        Dim af0() As Single
        Dim af1() As Single

        af0 = oDP.ArrClose()
        ' The reference closes are read as an Index symbol and indexed by the same bar number as
        ' the chart's own closes.
        af1 = goDataArraysCache.GetData(oDP, Sym, oDP.Country, String.Empty, enuSymbolType.Index, CCustomDataCache.enuField.Close)


        ' ReDim gives a fresh zero-filled array, so any bar the loop skips reads 0.
        ReDim afValues(oDP.NumRec - 1)

        For k = Periods To oDP.NumRec - 1
            If af1(k - Periods) > 0 And af0(k - Periods) > 0 Then
                ' With closes going from 100 to 110 against a reference going from 200 to 210, the
                ' value is 100*(1.10-1.05) = 5.
                afValues(k) = 100 * (af0(k) / af0(k - Periods) - af1(k) / af1(k - Periods))
            Else
                afValues(k) = 0
            End If
        Next
        Return True
    End Function

    Public Function CalculateMultiTimeframe(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal Sym As String, ByRef afValues() As Single) As Boolean
        ' This path only needs at least one bar; the history checks happen inside each branch.
        If oDP.NumRec <= 0 Then Return False

        Dim fullScale As Single = GetFullScale(oDP.Period)
        Dim k As Integer
        Dim af0() As Single
        Dim af1() As Single

        af0 = oDP.ArrClose()
        af1 = goDataArraysCache.GetData(oDP, Sym, oDP.Country, String.Empty, enuSymbolType.Index, CCustomDataCache.enuField.Close)


        ReDim afValues(oDP.NumRec - 1)
        Dim P5 As Single
        Dim P10 As Single
        Dim P20 As Single

        If Not oDP.Period.Intraday Then
            ' Needs 20 bars of history, so the first 20 values stay 0, as do bars whose base close
            ' 20 bars back is zero or below (no reference data yet), like the single-period
            ' branch. On Daily data the full scale is 0.5, so a sum of 0.01 plots as
            ' 100*0.01/0.5 = 2.
            For k = 20 To oDP.NumRec - 1
                If af1(k - 20) > 0 And af0(k - 20) > 0 Then
                    ' Each lookback's return gap is divided by its own constant before the three
                    ' are summed.
                    P5 = (af0(k) / af0(k - 5) - af1(k) / af1(k - 5)) / 2.24
                    P10 = (af0(k) / af0(k - 10) - af1(k) / af1(k - 10)) / 3.16
                    P20 = (af0(k) / af0(k - 20) - af1(k) / af1(k - 20)) / 4.47
                    afValues(k) = 100.0F * (P5 + P10 + P20) / fullScale
                End If
            Next
        Else
            ' Empty close arrays on intraday data return True with the all-zero result.
            If af0 Is Nothing OrElse af0.Length <= 0 Then Return True
            If af1 Is Nothing OrElse af1.Length <= 0 Then Return True
            Dim RM20 As Single
            ' P0 and Q0 are the anchor closes. They start at the first bar and are reset on the
            ' first bar of each new day.
            Dim P0 As Single = af0(0)
            Dim Q0 As Single = af1(0)
            Dim BarCount As Single = 0.0
            Dim BPD As Single = oDP.Compression / 5
            For k = 1 To oDP.NumRec - 1
                If af0.Length <= k OrElse af1.Length <= k Then Exit For
                ' A new day is detected by a day-of-year change from the previous bar. That bar
                ' plots 0 and restarts the anchors and the bar counter.
                If oDP.ArrDate()(k).DayOfYear <> oDP.ArrDate()(k - 1).DayOfYear Then
                    P0 = af0(k)
                    Q0 = af1(k)
                    BarCount = 0.0
                    afValues(k) = 0.0
                Else
                    ' BarCount is the number of bars since the day's first bar. A 6-bar lookback
                    ' stays inside the day only once BarCount reaches 6; before that, the return
                    ' is measured from the day's anchor.
                    If BarCount >= 6 Then
                        P5 = (af0(k) / af0(k - 6) - af1(k) / af1(k - 6)) / 2.45
                    Else
                        P5 = ((af0(k) / P0 - af1(k) / Q0) / 2.45)
                    End If

                    If BarCount >= 12 Then
                        P10 = (af0(k) / af0(k - 12) - af1(k) / af1(k - 12)) / 3.46
                    Else
                        P10 = ((af0(k) / P0 - af1(k) / Q0) / 3.46)
                    End If

                    If BarCount >= 24 Then
                        P20 = (af0(k) / af0(k - 24) - af1(k) / af1(k - 24)) / 4.9
                    Else
                        P20 = ((af0(k) / P0 - af1(k) / Q0) / 4.9)
                    End If

                    ' The divisor grows with the bars elapsed in the day: 2.4137 at BarCount 0 and
                    ' 3.3067 at BarCount 10.
                    RM20 = ((af0(k) / P0 - af1(k) / Q0) / (0.0893 * BarCount + 2.4137))
                    ' For 5-minute bars, BPD is 1 and fullScale is 2, so the summed terms are
                    ' doubled by 100 and then halved: 100*sum/2.
                    afValues(k) = 100 * (RM20 + P5 + P10 + P20) / (BPD * fullScale)
                End If
                ' The counter also advances after a day reset, so the bar after the day's first
                ' bar has BarCount 1.
                BarCount += 1.0
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Non-time-based periods are sized from their base periodicity and compression. Daily gives
    ''' 0.5. Intraday gives 2 at compression 5 or more and 0.5 below that. Every other periodicity
    ''' gives 10.
    ''' </summary>
    Private Function GetFullScale(ByVal oPeriod As IPeriod) As Single
        Dim Periodicity As enuPeriodicity
        Dim Compression As Short
        If oPeriod.TimeBased Then
            Periodicity = oPeriod.Periodicity
            Compression = oPeriod.Compression
        Else
            Periodicity = oPeriod.BasePeriodicity
            Compression = oPeriod.BaseCompression
        End If
        Select Case Periodicity
            Case enuPeriodicity.Weekly
                Return 10.0
            Case enuPeriodicity.Monthly
                Return 10.0
            Case enuPeriodicity.TwoMonth
                Return 10.0
            Case enuPeriodicity.ThreeMonth
                Return 10.0
            Case enuPeriodicity.FourMonth
                Return 10.0
            Case enuPeriodicity.Daily
                Return 0.5
            Case enuPeriodicity.Intraday
                If Compression >= 5 Then
                    Return 2.0
                Else
                    Return 0.5
                End If
            Case Else
                Return 10.0
        End Select
    End Function

End Class
