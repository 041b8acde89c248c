' Wraps another indicator so that its values can come from a different bar timeframe than the
' chart's data, then projects those values back onto the chart's bars. Plot and GetEntryFilterData
' first check whether the wrapped indicator has a Timeframe or FixedTimeframe set. If one is set,
' GetEntryFilterData resolves the target periodicity and compression, then picks one of four
' routines: dynamic higher, previous-bar higher, lower, or calculated. Each routine computes the
' wrapped indicator on another data set and maps its values back by bar date. When no timeframe is
' set, both calls go straight to the wrapped indicator. Nearly every other member is a
' pass-through to that same wrapped instance, so settings and state live in it, not in the
' wrapper.
Imports CallaRo
Imports PelviLix


''' <summary>
''' This class provides mechanism to have higher order timeframes within the indicator,
'''  by wrapping the original indicator class of the timeframed indicator - e.g.
'''  if the user chooses EMA of X period on weekly data MA will be calculated on the current 
''' timeframe DP passed to indicator and the results wrapped with EMA.
'''  The class provides 2 interfaces: GetEntryFilterData and Plot. 
''' </summary>
Public Class CIndicatorWrapper
    Inherits CIndicatorBase
    Implements INSIndicator

    ''' <summary>
    ''' The wrapped indicator. All settings, line styles, parameters and the actual calculation are
    ''' read from and written to this instance, and it is set only once, by the constructor.
    ''' </summary>
    Private moIndicator As CIndicatorBase
    ''' <summary>
    ''' When True, the timeframe routines skip the wrapped calculation. They return, for each chart
    ''' bar, the index of the matching bar in the other-timeframe data set instead of an indicator
    ''' value.
    ''' </summary>
    Private mbGetBarNum As Boolean

    ''' <summary>
    ''' The class contains the indicator values for one DP, independently
    '''  if it is a full higher order timeframe data (Daily transformed to Weekly),
    '''  or an aligned DP (use a weekly bar to create a weekly aligning to the previous close)
    '''  or a DP with compression, Periodicity - i.e. DAILY Aggregation.
    ''' </summary>
    Private Class CIndicatorValues
        ''' <summary>
        ''' Data set the arrays were computed on, used later to find a chart date's bar index
        ''' through FindRecordByDate.
        ''' </summary>
        Public DP As COTDPBase
        ''' <summary>
        ''' Values the wrapped indicator returned for DP, indexed by DP's own bars rather than the
        ''' chart's bars. Both arrays stay Nothing when only bar numbers are requested.
        ''' </summary>
        Public LongValues() As Single
        Public ShortValues() As Single
        ''' <summary>
        ''' Copy of the wrapped indicator's separate-arrays flag for this DP. It stays False in
        ''' bar-number mode because no calculation runs.
        ''' </summary>
        Public SeparateArrays As Boolean
    End Class

    ''' <summary>
    ''' Bar-number mode starts off, so the wrapper returns indicator values until GetBarNum is set
    ''' to True.
    ''' </summary>
    Public Sub New(ByVal oIndicator As CIndicatorBase)
        moIndicator = oIndicator
        mbGetBarNum = False
    End Sub

    ''' <summary>
    ''' Switches every timeframe routine and the direct paths between returning indicator values and
    ''' returning bar indexes. It must be set before GetEntryFilterData is called.
    ''' </summary>
    Public Property GetBarNum() As Boolean
        Get
            Return mbGetBarNum
        End Get
        Set(ByVal value As Boolean)
            mbGetBarNum = value
        End Set
    End Property
    ''' <summary>
    ''' Initialization is forwarded so that the wrapped indicator, not the wrapper, holds the type
    ''' and signals flag.
    ''' </summary>
    Public Overrides Sub InitializeIndicator(ByVal nIndiType As CallaRo.enuIndicatorType, ByVal bSignalsBased As Boolean)
        moIndicator.InitializeIndicator(nIndiType, bSignalsBased)
    End Sub

    Public Overrides Sub InitializeIndicator(ByVal nIndiType As CallaRo.enuIndicatorType)
        moIndicator.InitializeIndicator(nIndiType)
    End Sub

    ''' <summary>
    ''' The hash is taken from the wrapped indicator, so a wrapper and the indicator it wraps hash
    ''' alike in dictionaries and sets.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return moIndicator.GetHashCode()
    End Function
    ''' <summary>
    ''' Read and written through to the wrapped indicator. In the timeframe path the flag actually
    ''' used comes back through the ByRef argument of GetEntryFilterData.
    ''' </summary>
    Public Overrides Property SeparateArrays() As Boolean
        Get
            Return moIndicator.SeparateArrays
        End Get
        Set(ByVal value As Boolean)
            moIndicator.SeparateArrays = value
        End Set
    End Property

    ''' <summary>
    ''' Draws the indicator on the chart. With a timeframe set, it plots the arrays that the
    ''' wrapper's own GetEntryFilterData projected onto oDP's bars. Without one, it adjusts the data
    ''' set and lets the wrapped indicator draw itself. The timeframe path does not call AdjustDP
    ''' here: GetEntryFilterData adjusts only its own copy of the reference, so oDP.NumRec below is
    ''' the count of the data set as passed.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        'when we have timeframe the data will be aligned to original DP that is to contain or end with the last date in the current DP
        If moIndicator.Timeframe <> 0 OrElse moIndicator.FixedTimeframe <> String.Empty Then

            ' Filled by GetEntryFilterData. Here the long output is named low and the short output
            ' high, matching the existing note about indicators whose long values are highs and
            ' short values are lows.
            Dim afLowIndicator As Single()
            Dim afHighIndicator As Single()
            Dim bSeparatedArrays As Boolean
            'there are some issues with Indicators like Heiken Ashi where LongValues = High and ShortValues = Low
            'the indicator will look for the High and Low
            If Not GetEntryFilterData(oDP, oIndicators, afLowIndicator, afHighIndicator, bSeparatedArrays) Then
                ' Nothing is drawn when the data cannot be produced, for example when the
                ' timeframe string does not parse or no lower-timeframe data exists.
                Exit Sub
            End If

            Dim nLowerLine As Integer
            Dim nUpperLine As Integer
            ' Picks which configured lines supply colour, style and width for the two arrays,
            ' based on line names (see GetUpperLowerLineIndexes).
            GetUpperLowerLineIndexes(nLowerLine, nUpperLine)

            ' The price-pane branch is taken only when PlotArea lies outside the numbered zones 0
            ' to 15 and is either the main zone or the indicator type is trading system or timing.
            ' Every other case, including any numbered subplot zone, goes to the scaled subplot
            ' branch.
            If (oPlot.PlotArea < enuPCDChartZone.enuPCDChartZone_0 OrElse oPlot.PlotArea > enuPCDChartZone.enuPCDChartZone_15) AndAlso _
               (oPlot.PlotArea = enuPCDChartZone.enuPCDChartZone_Main OrElse (Me.IndicatorType = enuIndicatorType.enuIndTypeTradingSystem OrElse Me.IndicatorType = enuIndicatorType.enuIndTypeTimingIndicator)) Then    'those are the main zones
                'Plot OK only for trading order and the main DP drawn indicator with PlotArea = main pane , Philosophical next bar plot
                oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLowIndicator, ColorTranslator.ToWin32(Me.LineColor(nUpperLine)), Me.LineStyle(nUpperLine), Me.LineWidth(nUpperLine))
                ' The second line on the price pane is drawn only for indicators that return two
                ' different arrays. Otherwise the long array alone already shows the value.
                If bSeparatedArrays Then
                    oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afHighIndicator, ColorTranslator.ToWin32(Me.LineColor(nLowerLine)), Me.LineStyle(nLowerLine), Me.LineWidth(nLowerLine))
                End If
            Else    'we have subplot areas
                ' In a subplot both arrays share one vertical scale, so the scale must cover the
                ' smaller and larger value of each bar.
                If bSeparatedArrays Then
                    ' The library builds per-bar minimum and maximum arrays over both inputs
                    ' across the range from 0 to NumRec. These are passed as the scale bounds to
                    ' both PlotFullIndicator calls.
                    Dim anMin As Single() = oIndicators.indMinArray(0, oDP.NumRec, afLowIndicator, afHighIndicator)
                    Dim anMax As Single() = oIndicators.indMaxArray(0, oDP.NumRec, afLowIndicator, afHighIndicator)
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLowIndicator, ColorTranslator.ToWin32(Me.LineColor(nUpperLine)), Me.LineStyle(nUpperLine), Me.LineWidth(nUpperLine), anMin, anMax)
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afHighIndicator, ColorTranslator.ToWin32(Me.LineColor(nLowerLine)), Me.LineStyle(nLowerLine), Me.LineWidth(nLowerLine), anMin, anMax)
                    ' Autoscaling uses the same min and max arrays, so neither line is clipped by
                    ' the other's range.
                    oPlot.PlotFullScaleAuto(anMin, anMax)
                Else 'if the arrays are equal we will plot it as having one array - in the subplot example we will avoid one of the shorts equal zero issue
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLowIndicator, ColorTranslator.ToWin32(Me.LineColor(0)), Me.LineStyle(0), Me.LineWidth(0), afLowIndicator, afLowIndicator)
                    oPlot.PlotFullScaleAuto(afLowIndicator, afLowIndicator)
                End If
            End If
        Else
            ' Without a timeframe the wrapped indicator's AdjustDP may replace oDP through the
            ' ByRef argument before plotting. If it reports failure, nothing is drawn.
            If Not AdjustDP(oDP) Then
                Exit Sub
            End If
            'use wrapped indicator plot here
            moIndicator.Plot(oDP, oIndicators, oPlot, oSignals)
        End If
    End Sub

    ''' <summary>
    ''' We will wrap the original indicator output when the timeframe >1
    ''' when the user chooses EMA for the indicator we will first calculate 
    ''' EMA and then the moving average etc. 
    ''' </summary>
    ''' <param name="oDP">DP on which the wrapper timeframe indicator will be calculated</param>
    ''' <param name="oIndicators">All the indicators library</param>
    ''' <param name="afLongIndicator">Output values array for Upper indicator</param>
    ''' <param name="afShortIndicator">Output values array for Lower Indicator</param>
    ''' <param name="bSeperateArrays">Flag if the indicator is containing both arrays with same data</param>
    ''' <remarks>Not clear though if the barnum is correctly configured or do we also need to wrap that</remarks>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Target timeframe as resolved from FixedTimeframe or from the data server. The base pair
        ' describes the bars the target is built from and is the pair compared against the chart
        ' data.
        Dim nUpperPeriodicity As enuPeriodicity
        Dim nUpperCompression As Short
        Dim nUpperBasePeriodicity As enuPeriodicity
        Dim nUpperBaseCompression As Short

        ' The adjustment affects only this method's copy of oDP, since the parameter is ByVal.
        ' Every routine below works on the adjusted data set.
        If Not AdjustDP(oDP) Then
            Return False
        End If

        ' When both Timeframe is zero and FixedTimeframe is empty, control skips to the direct
        ' delegation at the end of this method.
        If moIndicator.Timeframe <> 0 OrElse moIndicator.FixedTimeframe <> String.Empty Then

            'from the periodicity get the higher and lower timeframe for the wrapped indicator to calculate
            If moIndicator.FixedTimeframe <> String.Empty Then
                ' A fixed string such as "W", "15M" or "H2D" is turned into target and base
                ' periodicity and compression, and an unparseable string ends the call with False.
                If Not ParseTimeframe(moIndicator.FixedTimeframe, nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression) Then
                    Return False
                End If
                ' A fixed timeframe equal to the chart's own needs no projection, so the indicator
                ' runs on the data directly. An H-prefixed string sets the periodicity to
                ' Calculated, so this match needs a data set whose own periodicity is Calculated
                ' with compression 1.
                If oDP.Periodicity = nUpperPeriodicity AndAlso oDP.Compression = nUpperCompression Then
                    If mbGetBarNum Then
                        Return GetBarNums(oDP, afLongIndicator, afShortIndicator, bSeperateArrays)
                    Else
                        Return moIndicator.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays)
                    End If
                End If
            Else
                ' Out arguments required by the data server call and not used afterwards.
                Dim sOutText As String = Nothing
                Dim bOutFlag As Boolean = False
                ' For a relative Timeframe, the data server works out the target and base
                ' timeframes from the chart's periodicity and compression. A False result stops
                ' the call with no output.
                If Not goIDataServer.GetUpperLowerTimeframe(oDP.Periodicity, oDP.Compression, moIndicator.Timeframe, _
                                                            nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, sOutText, bOutFlag) Then
                    Return False
                End If

            End If

            ' Records whether the target is built from base bars rather than being a standard
            ' periodicity. It decides the fallback branch when the target is neither higher nor
            ' lower.
            Dim bCalcTimeFrame As Boolean = nUpperPeriodicity = enuPeriodicity.enuPeriodicity_Calculated
            Dim bHigherTF As Boolean
            Dim bLowerTF As Boolean
            ' For a Calculated target, the base periodicity and compression are compared with the
            ' chart's. Example: "H2D" on a Day/1 chart has base Day/2, so 2 > 1 makes it higher.
            ' On Day/2 it is neither higher nor lower and goes to the calculated routine. On Day/3
            ' it is lower.
            If nUpperPeriodicity = enuPeriodicity.enuPeriodicity_Calculated Then    'compare with the base
                bHigherTF = nUpperBasePeriodicity > oDP.Periodicity OrElse (nUpperBasePeriodicity = oDP.Periodicity AndAlso nUpperBaseCompression > oDP.Compression)
                bLowerTF = nUpperBasePeriodicity < oDP.Periodicity OrElse (nUpperBasePeriodicity = oDP.Periodicity AndAlso nUpperBaseCompression < oDP.Compression)
            Else
                'if the uppper periodicty of the wrapped indicator is one of the existing periodicities
                bHigherTF = nUpperPeriodicity > oDP.Periodicity OrElse (nUpperPeriodicity = oDP.Periodicity AndAlso nUpperBaseCompression > oDP.Compression)
                ' A standard target is compared directly using the enumeration's numeric order,
                ' then by compression. Example: "15M" on a Minute/5 chart gives Minute/15 with
                ' base compression 15, and 15 > 5 makes it higher. On a Minute/30 chart, 15 < 30
                ' makes it lower.
                bLowerTF = nUpperPeriodicity < oDP.Periodicity OrElse (nUpperPeriodicity = oDP.Periodicity AndAlso nUpperCompression < oDP.Compression)
            End If

            ' Higher targets use either Dynamic, which rebuilds a child data set per base period,
            ' or, for any other method, previous closed bars through an aligned data set.
            If bHigherTF Then
                ' Only enuHigherTimeframesMethod.Dynamic selects the dynamic routine. Every other
                ' value uses the previous-bar routine.
                If moIndicator.TimeframeMethod = enuHigherTimeframesMethod.Dynamic Then
                    Return GetEntryFilterDataDynamic(oDP, oIndicators, nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, afLongIndicator, afShortIndicator, bSeperateArrays)
                Else
                    Return GetEntryFilterDataPreviousBar(oDP, oIndicators, nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, afLongIndicator, afShortIndicator, bSeperateArrays)
                End If
            ElseIf bLowerTF Then    'get the data from the to the lower timeframe DP
                'if the base periodicity is different from the calculated one
                Return GetEntryFilterDataLowerTimeframe(oDP, oIndicators, nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, afLongIndicator, afShortIndicator, bSeperateArrays)
            ElseIf bCalcTimeFrame Then 'wrap over indicator with asked periodicity/compression
                ' Reached only when the target equals the chart timeframe but is Calculated. The
                ' routine builds the calculated bars and projects them back.
                Return GetEntryFilterDataCalculatedTimeFrame(oDP, oIndicators, nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, afLongIndicator, afShortIndicator, bSeperateArrays)
            End If
        End If
        ' Fall-through for the no-timeframe case and for a resolved standard timeframe that is
        ' neither higher nor lower. Bar-number mode returns the plain indexes 0 to NumRec-1 of the
        ' adjusted data.
        If mbGetBarNum Then
            Return GetBarNums(oDP, afLongIndicator, afShortIndicator, bSeperateArrays)
        Else
            Return moIndicator.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays)
        End If
    End Function

    ''' <summary>
    ''' Computes the wrapped indicator separately for each distinct higher-timeframe offset found
    ''' among the chart's bars, using a child data set created for that offset. It then reads each
    ''' chart bar's value from its own child by date. Bars whose offset failed, or whose date is not
    ''' in the child, keep 0 from ReDim.
    ''' </summary>
    Private Function GetEntryFilterDataDynamic(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                               ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, _
                                               ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, _
                                               ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim nUpperDPOffset As Integer
        ' The chart data set must be a COTDPBase, because the offset calculation and child
        ' creation need it. Any other type throws InvalidCastException here.
        Dim oUpperParentDP As COTDPBase = DirectCast(oDP, COTDPBase)
        Dim oUpperDP As COTDPBase

        'Get the indicator values for all aggregation DPs
        'If it is dynamic then add those higher order bars which are within the range

        ' If the  current, last bar is to calculate take the next higher order timeframe bars only from the 
        'lower one, else use closed bar from equal or from higher timeframe.
        'In case there is no such modify the date range filter by skipping one bar back.

        'get the all DP values
        Dim aoIndicatorDPs As New Dictionary(Of Integer, CIndicatorValues)
        Dim uIndValues As CIndicatorValues

        'The period for which we want to align the base (not higher order) indicators
        Dim uCurBasePeriod As New CPeriod(nUpperBasePeriodicity, nUpperBaseCompression, nUpperBasePeriodicity, nUpperBaseCompression, String.Empty)
        ' First pass: groups chart bars by the offset CalcDPOffset returns for the base period,
        ' and runs the indicator at most once per successful offset.
        For nDPIdx As Integer = 0 To oDP.NumRec - 1

            'Get the Higher order timeframe offset from the current
            nUpperDPOffset = CStrategyBlockUtils.CalcDPOffset(oUpperParentDP, oDP.Date(nDPIdx), uCurBasePeriod, True)

            ' Bars sharing an offset reuse the child already computed. Example: with bars at
            ' offsets 0, 0, 1, 1, 1, only two child data sets are created.
            If aoIndicatorDPs.ContainsKey(nUpperDPOffset) Then Continue For

            'the higher order DP asked by the user to wrap the indicator with
            oUpperDP = DirectCast(oUpperParentDP.CreateChildDP(nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, nUpperDPOffset, True), COTDPBase)

            uIndValues = New CIndicatorValues

            'if we ask bar nums we do not need to get the indicator
            If Not mbGetBarNum AndAlso Not moIndicator.GetEntryFilterData(oUpperDP, oIndicators, uIndValues.LongValues, uIndValues.ShortValues, uIndValues.SeparateArrays) Then
                ' A failed calculation is not cached, so later bars with the same offset try it
                ' again. If every offset fails, the dictionary stays empty and the method returns
                ' False.
                Continue For
            Else
                ' The flag returned to the caller is the one from the most recent successful
                ' calculation. In bar-number mode it is the default False of the new
                ' CIndicatorValues.
                bSeperateArrays = uIndValues.SeparateArrays
            End If

            'Here the Wrapped indicator will get the value fo the Higher order DP which is needed to comply with the base data
            'Now we will create the child DP to align the higher order values to the base one.

            uIndValues.DP = oUpperDP
            ' Each offset enters the dictionary once, which is safe because of the ContainsKey
            ' check above.
            aoIndicatorDPs.Add(nUpperDPOffset, uIndValues)
        Next

        'align the data for the current OP from all the indicator DPs
        If aoIndicatorDPs.Count = 0 Then
            ' No usable child data set means no output arrays are created, and the caller gets
            ' False.
            Return False
        End If

        'Create output arrays
        ReDim afLongIndicator(oDP.NumRec - 1)
        ' ReDim zero-fills both arrays, so any chart bar skipped below reads as 0.
        ReDim afShortIndicator(oDP.NumRec - 1)

        ' Second pass: recomputes each bar's offset with the same arguments as the first pass, so
        ' the lookup key matches the one used when the dictionary was filled.
        For nDPIdx As Integer = 0 To oDP.NumRec - 1
            nUpperDPOffset = CStrategyBlockUtils.CalcDPOffset(oUpperParentDP, oDP.Date(nDPIdx), uCurBasePeriod, True)
            ' Offsets whose calculation failed are absent, leaving that bar at 0.
            If Not aoIndicatorDPs.TryGetValue(nUpperDPOffset, uIndValues) Then
                Continue For
            End If

            ' Locates the chart date inside the child data set. The range check guards against a
            ' negative not-found result or an index past the child's last bar.
            Dim nUpperBar As Integer = uIndValues.DP.FindRecordByDate(oDP.Date(nDPIdx))
            If nUpperBar >= 0 AndAlso nUpperBar < uIndValues.DP.NumRec Then
                ' In bar-number mode the value stored is the child's bar index, not the chart's.
                ' The ternary If evaluates only the chosen branch, so the unset LongValues array
                ' is never read.
                afLongIndicator(nDPIdx) = If(mbGetBarNum, nUpperBar, uIndValues.LongValues(nUpperBar))
                If bSeperateArrays Then 'whether the wrapped indicator return with two separate arrays side by side
                    afShortIndicator(nDPIdx) = If(mbGetBarNum, nUpperBar, uIndValues.ShortValues(nUpperBar))
                    'if we return into wrapper wrapped indicator return with long and short being equal we will not populate the short
                Else
                    ' Single-array indicators get the short output mirrored from the long one, so
                    ' both outputs always have values on the same bars.
                    afShortIndicator(nDPIdx) = afLongIndicator(nDPIdx)
                End If
            End If
        Next
        ' Returns True even if some bars stayed 0, as long as at least one offset produced data.
        Return True
    End Function

    ''' <summary>
    ''' Builds an aligned data set at the base timeframe with the Previous method and runs the
    ''' wrapped indicator on it once. It then spreads each aligned bar's value forward onto the
    ''' chart bars whose dates are at or after it.
    ''' </summary>
    Private Function GetEntryFilterDataPreviousBar(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                                   ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, _
                                                   ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, _
                                                   ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim oUpperParentDP As COTDPBase = DirectCast(oDP, COTDPBase)
        ' Unlike the dynamic routine, a single aligned data set covers the whole range, and its
        ' bars are indexed independently of the chart's.
        Dim oUpperDP As CNSDPBase = DirectCast(oDP, COTDPBase).CreateAlignedDP(nUpperBasePeriodicity, nUpperBaseCompression, nUpperBasePeriodicity, nUpperBaseCompression, enuHigherTimeframesMethod.Previous)

        'if we ask bar nums we do not need to get the indicator
        If Not mbGetBarNum AndAlso Not moIndicator.GetEntryFilterData(oUpperDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then
            ' Failure of the wrapped calculation leaves the output arrays as the wrapped indicator
            ' left them and returns False.
            Return False
        End If

        'Here the Wrapped indicator will get the value for the Higher order DP which is needed to comply with the base data
        'Now we will create the child DP to align the higher order values to the base one.

        If oUpperParentDP.Periodicity <> oUpperDP.Periodicity OrElse oUpperParentDP.Compression <> oUpperDP.Compression Then
            ' New arrays sized to the chart are needed because the indicator arrays are indexed by
            ' aligned bars. They replace the ByRef outputs only after mapping.
            Dim afLowerDPLongValues(oUpperParentDP.NumRec - 1) As Single
            Dim afLowerDPShortValues(oUpperParentDP.NumRec - 1) As Single
            Dim nUpperBar As Integer
            ' Each chart bar looks up its own date in the aligned data. A miss copies the previous
            ' chart bar's result, so gaps carry the last value forward, while a miss on bar 0
            ' leaves it at 0.
            For nBaseDPIdx As Integer = 0 To oUpperParentDP.NumRec - 1
                'get the index of the upper DP for the base
                nUpperBar = oUpperDP.FindRecordByDate(oUpperParentDP.Date(nBaseDPIdx))
                If nUpperBar < 0 Then
                    If nBaseDPIdx > 0 Then
                        afLowerDPLongValues(nBaseDPIdx) = afLowerDPLongValues(nBaseDPIdx - 1)
                        afLowerDPShortValues(nBaseDPIdx) = afLowerDPShortValues(nBaseDPIdx - 1)
                    End If
                    Continue For
                Else
                    'apply the value to the indicator defined time frame bar 
                    For nLowerDPIdx As Integer = nBaseDPIdx To oUpperParentDP.NumRec - 1
                        ' With rising dates, once the aligned bar's date is not after the chart
                        ' bar's, it is not after any later one either. The inner loop then writes
                        ' this value to every remaining bar, and later matches overwrite from
                        ' their own position. Example: matches at chart bars 2 and 5 give bars 2
                        ' to 4 the first value and bars 5 onward the second.
                        If oUpperDP.Date(nUpperBar) > oUpperParentDP.Date(nLowerDPIdx) Then
                            Exit For
                        End If
                        ' Bar-number mode stores the aligned data's bar index. Because If
                        ' short-circuits, the uncomputed indicator arrays are never indexed.
                        afLowerDPShortValues(nLowerDPIdx) = If(mbGetBarNum, nUpperBar, afShortIndicator(nUpperBar))
                        afLowerDPLongValues(nLowerDPIdx) = If(mbGetBarNum, nUpperBar, afLongIndicator(nUpperBar))
                    Next
                End If
            Next
            ' The ByRef outputs now point at the chart-sized arrays, and the aligned-sized arrays
            ' are dropped.
            afLongIndicator = afLowerDPLongValues
            afShortIndicator = afLowerDPShortValues
            'to avoid that there are no breaks in the long/short arrlays set vertual start values
            For nIdx As Integer = 0 To oDP.NumRec - 1
                ' Leading bars where both values are still 0 are set to Single.MinValue until the
                ' first bar with either value non-zero. Example: long 0,0,3 and short 0,0,0 become
                ' MinValue, MinValue, 3 and MinValue, MinValue, 0.
                If afLongIndicator(nIdx) <> 0 Or afShortIndicator(nIdx) <> 0 Then
                    Exit For
                End If
                If afLongIndicator(nIdx) = 0 Then
                    afLongIndicator(nIdx) = Single.MinValue
                End If
                If afShortIndicator(nIdx) = 0 Then
                    afShortIndicator(nIdx) = Single.MinValue
                End If
            Next
        End If
        ' When the aligned data already has the chart's periodicity and compression, the arrays
        ' from the wrapped indicator are returned unmapped.
        Return True
    End Function

    ''' <summary>
    ''' Runs the wrapped indicator on existing lower-timeframe data fetched from the chart data set.
    ''' For each chart bar it takes the value of the last lower bar before the next chart bar
    ''' starts.
    ''' </summary>
    Private Function GetEntryFilterDataLowerTimeframe(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                                   ByVal nLowerPeriodicity As enuPeriodicity, ByVal nLowerCompression As Short, _
                                                   ByVal nLowerBasePeriodicity As enuPeriodicity, ByVal nLowerBaseCompression As Short, _
                                                   ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim oBaseDP As COTDPBase = DirectCast(oDP, COTDPBase)
        ' GetDP with Current confirmation supplies the lower-timeframe data. A missing or empty
        ' result stops the routine before any calculation.
        Dim oLowerDP As CNSDPBase = oDP.GetDP(enuDPConfirmation.Current, nLowerPeriodicity, nLowerCompression)
        'if we have no lower order data
        If oLowerDP Is Nothing OrElse oLowerDP.NumRec = 0 Then
            Return False
        End If

        'if we ask bar nums we do not need to get the indicator
        If Not mbGetBarNum AndAlso Not moIndicator.GetEntryFilterData(oLowerDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then
            ' In bar-number mode this check is skipped, and the indexes below refer to bars of
            ' oLowerDP.
            Return False
        End If

        'Here the Wrapped indicator will get the value for the Higher order DP which is needed to comply with the base data
        'Now we will create the child DP to align the lower order values to the base one.

        'add a case when the base DP offset is not 0 we will have to get the right bar needed 
        If oBaseDP.Periodicity <> oLowerDP.Periodicity OrElse oBaseDP.Compression <> oLowerDP.Compression Then

            ' Boundary dates for the chart bar being mapped, recomputed on each iteration.
            Dim dtLowerAdjacentDate As System.DateTime
            Dim dtLowerDate As System.DateTime
            Dim nLowerBar As Integer
            'fill the data we have until the date of the end of the current data
            Dim afLowerDPLongValues(oBaseDP.NumRec - 1) As Single
            Dim afLowerDPShortValues(oBaseDP.NumRec - 1) As Single

            For nBaseDPIdx As Integer = 0 To oBaseDP.NumRec - 1
                'get the index of the lower timeframe data we have for this particular base frame
                dtLowerAdjacentDate = oBaseDP.TradePeriodPC.NextTradeDate(oBaseDP.Date(nBaseDPIdx))
                ' The next trade date after the chart bar, moved back one minute and normalised by
                ' the lower data's own trade period. This gives the lower bar that closes just
                ' before the next chart bar. Example: if the next chart bar begins at 10:00, the
                ' lookup date is built from 09:59.
                dtLowerDate = DirectCast(oLowerDP, COTDPBase).TradePeriodPC.MakeTradeDate(dtLowerAdjacentDate.AddMinutes(-1))

                ' A negative result means the lower data has no bar for that date.
                nLowerBar = oLowerDP.FindRecordByDate(dtLowerDate)
                ' Missing lower bars carry the previous chart bar's values forward, and a miss on
                ' bar 0 leaves it at 0.
                If nLowerBar < 0 Then
                    If nBaseDPIdx > 0 Then
                        afLowerDPLongValues(nBaseDPIdx) = afLowerDPLongValues(nBaseDPIdx - 1)
                        afLowerDPShortValues(nBaseDPIdx) = afLowerDPShortValues(nBaseDPIdx - 1)
                    End If
                    Continue For
                Else
                    'apply the value to the indicator defined time frame bar
                    afLowerDPShortValues(nBaseDPIdx) = If(mbGetBarNum, nLowerBar, afShortIndicator(nLowerBar))
                    ' One lower bar maps to exactly one chart bar here, with no forward fill loop,
                    ' because the lookup date already targets the end of each chart bar.
                    afLowerDPLongValues(nBaseDPIdx) = If(mbGetBarNum, nLowerBar, afLongIndicator(nLowerBar))
                End If
            Next
            ' The outputs are replaced by the chart-sized arrays so callers index them by chart
            ' bar.
            afLongIndicator = afLowerDPLongValues
            afShortIndicator = afLowerDPShortValues
            'to avoid that there are no breaks in the long/short arrays set vertual start values
            For nIdx As Integer = 0 To oBaseDP.NumRec - 1
                ' As in the other routines, leading bars where both arrays are 0 become
                ' Single.MinValue, stopping at the first bar with a non-zero value.
                If afLongIndicator(nIdx) <> 0 Or afShortIndicator(nIdx) <> 0 Then
                    Exit For
                End If
                If afLongIndicator(nIdx) = 0 Then
                    afLongIndicator(nIdx) = Single.MinValue
                End If
                If afShortIndicator(nIdx) = 0 Then
                    afShortIndicator(nIdx) = Single.MinValue
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds calculated bars with child offset 0 from data at the base timeframe, runs the wrapped
    ''' indicator on them, and spreads each calculated bar's value forward onto the chart bars by
    ''' date.
    ''' </summary>
    Private Function GetEntryFilterDataCalculatedTimeFrame(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                                   ByVal nCalcPeriodicity As enuPeriodicity, ByVal nCalcCompression As Short, _
                                                   ByVal nCalcBasePeriodicity As enuPeriodicity, ByVal nCalcBaseCompression As Short, _
                                                   ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' The original chart data set is kept here, because oDP may be replaced by the
        ' base-timeframe data below and the final mapping must target the chart's bars.
        Dim oBaseDP As COTDPBase = DirectCast(oDP, COTDPBase)
        ' When the chart is not already at the base timeframe, GetDP supplies base data.
        ' Reassigning the ByVal parameter does not affect the caller's reference.
        If oDP.Periodicity <> nCalcBasePeriodicity OrElse oDP.Compression <> nCalcBaseCompression Then
            oDP = oDP.GetDP(enuDPConfirmation.Current, nCalcBasePeriodicity, nCalcBaseCompression)
            If oDP Is Nothing Then
                Return False
            End If
        End If
        ' The child is created at offset 0, unlike the per-offset children of the dynamic routine.
        Dim oCalcDP As CNSDPBase = DirectCast(oDP, COTDPBase).CreateChildDP(nCalcPeriodicity, nCalcCompression, nCalcBasePeriodicity, nCalcBaseCompression, 0, False)

        'if we ask bar nums we do not need to get the indicator
        If Not mbGetBarNum AndAlso Not moIndicator.GetEntryFilterData(oCalcDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then
            Return False
        End If

        'Here the Wrapped indicator will get the value for the Higher order DP which is needed to comply with the base data
        'Now we will create the child DP to align the lower order values to the base one.

        'add a case when the base DP offset is not 0 we will have to get the right bar needed 
        If oBaseDP.Periodicity <> nCalcBasePeriodicity OrElse oBaseDP.Compression <> nCalcBaseCompression Then

            ' Projection is needed only when the chart's timeframe differs from the base.
            ' Otherwise the calculated-bar arrays are returned unmapped.
            Dim nCalcBar As Integer
            'fill the data we have until the date of the end of the current data
            Dim afLowerDPLongValues(oBaseDP.NumRec - 1) As Single
            Dim afLowerDPShortValues(oBaseDP.NumRec - 1) As Single

            ' Same scheme as the previous-bar routine: a miss carries the prior chart bar's value,
            ' and a hit fills forward until a later match overwrites it.
            For nBaseDPIdx As Integer = 0 To oBaseDP.NumRec - 1
                'get the index of the lower timeframe data we have for this particular base frame
                nCalcBar = oCalcDP.FindRecordByDate(oBaseDP.Date(nBaseDPIdx))
                ' A chart date with no calculated bar keeps the value already carried to it, or 0
                ' on the first bar.
                If nCalcBar < 0 Then
                    If nBaseDPIdx > 0 Then
                        afLowerDPLongValues(nBaseDPIdx) = afLowerDPLongValues(nBaseDPIdx - 1)
                        afLowerDPShortValues(nBaseDPIdx) = afLowerDPShortValues(nBaseDPIdx - 1)
                    End If
                    Continue For
                Else
                    'apply the value to the indicator defined time frame bar
                    For nLowerDPIdx As Integer = nBaseDPIdx To oBaseDP.NumRec - 1
                        ' Stops the forward fill at a chart bar dated before the calculated bar.
                        ' With rising dates this exits only on the first inner step, if at all.
                        If oCalcDP.Date(nCalcBar) > oBaseDP.Date(nLowerDPIdx) Then
                            Exit For
                        End If
                        afLowerDPShortValues(nLowerDPIdx) = If(mbGetBarNum, nCalcBar, afShortIndicator(nCalcBar))
                        afLowerDPLongValues(nLowerDPIdx) = If(mbGetBarNum, nCalcBar, afLongIndicator(nCalcBar))
                    Next
                End If
            Next
            ' The chart-sized arrays replace the calculated-bar arrays in the ByRef outputs.
            afLongIndicator = afLowerDPLongValues
            afShortIndicator = afLowerDPShortValues
            'to avoid that there are no breaks in the long/short arrlays 
            For nIdx As Integer = 0 To oBaseDP.NumRec - 1
                ' The leading both-zero bars are set to Single.MinValue, the same way as the other
                ' projection routines.
                If afLongIndicator(nIdx) <> 0 Or afShortIndicator(nIdx) <> 0 Then
                    Exit For
                End If
                If afLongIndicator(nIdx) = 0 Then
                    afLongIndicator(nIdx) = Single.MinValue
                End If
                If afShortIndicator(nIdx) = 0 Then
                    afShortIndicator(nIdx) = Single.MinValue
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Parses the text into target and base timeframes. It returns False when the text has no
    ''' letter group or when the letters are not exactly M, D, W, Q or Y, so "15MIN" fails.
    ''' </summary>
    Private Function ParseTimeframe(ByVal sTimeframe As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short) As Boolean
        sTimeframe = sTimeframe.ToUpper
        ' An H prefix makes the target Calculated with compression 1, and the remaining text then
        ' gives only the base. Example: "h2d" becomes "H2D", then "2D", giving Calculated/1 with
        ' base Day/2.
        If sTimeframe.StartsWith("H") Then
            nPeriodicity = enuPeriodicity.enuPeriodicity_Calculated
            nCompression = 1
            sTimeframe = sTimeframe.Substring(1)
        Else
            ' NotDefined with -1 marks that the target is still to be taken from the letters and
            ' digits below.
            nPeriodicity = enuPeriodicity.enuPeriodicity_NotDefined
            nCompression = -1
        End If
        ' Digits followed by letters; Match finds the first such run in the string.
        Dim r As New System.Text.RegularExpressions.Regex("(?<Compression>([0-9]+))(?<Periodicity>([A-Za-z]+))")
        ' Text that starts with a letter uses a letters-only pattern. Its missing Compression
        ' group yields an empty value, handled as compression 1 below.
        If Not Char.IsDigit(sTimeframe(0)) Then
            r = New System.Text.RegularExpressions.Regex("(?<Periodicity>([A-Za-z]+))")
        End If
        Dim m As System.Text.RegularExpressions.Match = r.Match(sTimeframe)
        ' A constructed Regex always reports at least one group, so a failed match is detected by
        ' the empty Periodicity value that follows.
        If m.Groups.Count = 0 Then
            Return False
        End If
        Dim sPeriodicity As String = m.Groups("Periodicity").Value
        ' No letter run in the text means there is no periodicity to map.
        If sPeriodicity = String.Empty Then
            Return False
        End If
        Dim sCompression As String = m.Groups("Compression").Value
        ' No digits means compression 1 for both target and base. Example: "W" gives Week/1 on
        ' both.
        If sCompression = String.Empty Then
            nCompression = 1
            nBaseCompression = 1
        Else
            ' Only a target not already fixed by the H prefix takes the parsed number. Example:
            ' "15M" gives target Minute/15, while "H15M" keeps target compression 1.
            If nCompression <= 0 Then
                nCompression = Int16.Parse(sCompression)
            End If
            ' The base always takes the parsed number. It is this base compression that
            ' GetEntryFilterData compares with the chart's compression.
            nBaseCompression = Int16.Parse(sCompression)
        End If

        ' Each letter sets the base periodicity, and it also sets the target unless the H prefix
        ' already made the target Calculated. M maps to minutes, not months.
        Select Case sPeriodicity
            Case "M"
                If nPeriodicity = enuPeriodicity.enuPeriodicity_NotDefined Then
                    nPeriodicity = enuPeriodicity.enuPeriodicity_Minute
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodicity_Minute
            Case "D"
                If nPeriodicity = enuPeriodicity.enuPeriodicity_NotDefined Then
                    nPeriodicity = enuPeriodicity.enuPeriodicity_Day
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodicity_Day
            Case "W"
                If nPeriodicity = enuPeriodicity.enuPeriodicity_NotDefined Then
                    nPeriodicity = enuPeriodicity.enuPeriodicity_Week
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodicity_Week
            Case "Q"
                If nPeriodicity = enuPeriodicity.enuPeriodicity_NotDefined Then
                    nPeriodicity = enuPeriodicity.enuPeriodicity_Quarter
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodicity_Quarter
            Case "Y"
                If nPeriodicity = enuPeriodicity.enuPeriodicity_NotDefined Then
                    nPeriodicity = enuPeriodicity.enuPeriodicity_Year
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodicity_Year
            ' Any other letters, including multi-letter runs, make the string invalid.
            Case Else
                Return False
        End Select
        Return True
    End Function

    Private Sub GetUpperLowerLineIndexes(ByRef nLowerLine As Integer, ByRef nUpperLine As Integer)
        nLowerLine = 0
        nUpperLine = moIndicator.NumLines - 1

        'reset the line numbers
        For nLineIdx As Integer = 0 To moIndicator.NumLines - 1
            ' The upper test runs first, so a name containing both substrings counts only as
            ' upper.
            If moIndicator.LineName(nLineIdx).IndexOf("UPP", StringComparison.OrdinalIgnoreCase) >= 0 Then
                nUpperLine = nLineIdx
            ElseIf moIndicator.LineName(nLineIdx).IndexOf("LOW", StringComparison.OrdinalIgnoreCase) >= 0 Then
                nLowerLine = nLineIdx
            End If
        Next
    End Sub

    ''' <summary>
    ''' Bar-number output for the untransformed case: each bar's value is its own index. Example:
    ''' NumRec 3 gives 0, 1, 2.
    ''' </summary>
    Private Function GetBarNums(ByVal oDP As CNSDPBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ReDim afLongIndicator(oDP.NumRec - 1)
        For nIdx As Integer = 0 To oDP.NumRec - 1
            afLongIndicator(nIdx) = nIdx
        Next
        ' Both ByRef outputs now refer to the same array instance, so a caller changing one
        ' changes the other. The separate-arrays flag is therefore False.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function
    '********* INSIndicator Interface *****************
    Private Function INSIndicator_GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean Implements INSIndicator.GetEntryFilterData
        ' The interface entry points cast to the concrete base types and forward to the wrapper's
        ' own methods, so interface callers get the timeframe handling too. Arguments of other
        ' types throw InvalidCastException.
        Return Me.GetEntryFilterData(DirectCast(oDP, CNSDPBase), DirectCast(oIndicators, CIndicatorLibBase), afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function
    Private Sub INSIndicator_Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine) Implements INSIndicator.Plot
        ' Plot through the interface follows the same timeframe or delegation path as a direct
        ' call.
        Me.Plot(DirectCast(oDP, CNSDPBase), DirectCast(oIndicators, CIndicatorLibBase), DirectCast(oPlot, CSystemPlotExBase), DirectCast(oSignals, CVoteLineBase))
    End Sub
    ''' <summary>
    ''' Shadows rather than overrides the base property. Code holding the wrapper as CIndicatorBase
    ''' may therefore read the base value instead of the wrapped indicator's type, while Plot above
    ''' uses this shadowing version through Me.
    ''' </summary>
    Public Shadows ReadOnly Property IndicatorType() As CallaRo.enuIndicatorType
        Get
            Return moIndicator.IndicatorType
        End Get
    End Property
    ''' <summary>
    ''' The plot type comes from the wrapped indicator, since the wrapper has no drawing style of
    ''' its own.
    ''' </summary>
    Public Overrides ReadOnly Property PlotType As CallaRo.enuPlotType
        Get
            Return moIndicator.PlotType
        End Get
    End Property
    ''' <summary>
    ''' Resets and disposal act on the wrapped instance, and the wrapper keeps no separate state to
    ''' reset.
    ''' </summary>
    Public Overrides Sub ResetLines()
        moIndicator.ResetLines()
    End Sub
    Public Overrides Sub ResetParameters()
        moIndicator.ResetParameters()
    End Sub
    ''' <summary>
    ''' Disposing the wrapper disposes the wrapped indicator, so that indicator must not be used
    ''' after the wrapper is disposed.
    ''' </summary>
    Public Overrides Sub Dispose()
        moIndicator.Dispose()
    End Sub
    ''' <summary>
    ''' Comparison is done entirely by the wrapped indicator's Compare.
    ''' </summary>
    Public Overrides Function Compare(x As Object, y As Object) As Integer
        Return moIndicator.Compare(x, y)
    End Function
    ''' <summary>
    ''' The wrapper itself, not the wrapped indicator, is passed as the first argument, so the
    ''' wrapped Compare receives a wrapper object.
    ''' </summary>
    Public Overrides Function CompareTo(obj As Object) As Integer
        Return Compare(Me, obj)
    End Function
    ''' <summary>
    ''' Descriptive data is stored on the wrapped indicator, where Name, ShortName and Description
    ''' below read it back.
    ''' </summary>
    Public Overrides Sub InitializeDescription(ByVal nLibraryId As Integer, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        moIndicator.InitializeDescription(nLibraryId, sName, sShortName, sDescription)
    End Sub
    Public Overrides Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        moIndicator.InitializeDescription(sName, sShortName, sDescription)
    End Sub
    Public Overrides Sub InitializeMenuCategory(ByVal sMenuCategory As String)
        moIndicator.InitializeMenuCategory(sMenuCategory)
    End Sub
    ''' <summary>
    ''' Line settings stored here are what Plot reads back through LineColor, LineStyle and
    ''' LineWidth.
    ''' </summary>
    Public Overrides Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As System.Drawing.Color, ByVal anLineStyleDefault() As CallaRo.enuLineStyle, ByVal anLineWidthDefault() As Short, ByVal oDescriptiveImage As System.Drawing.Image)
        moIndicator.InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, anLineWidthDefault, oDescriptiveImage)
    End Sub
    Public Overrides Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single, ByVal abParamUsesUnit() As Boolean, ByVal anEnumCount() As Integer, ByVal anEnumValues()() As Integer, ByVal asEnumNames()() As String)
        moIndicator.InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, abParamUsesUnit, anEnumCount, anEnumValues, asEnumNames)
    End Sub
    Public Overrides Sub InitializeParameterDisplaySettings(ByVal nParamID As Integer, ByVal fMinDisplayValue As Single, ByVal fMaxDisplayValue As Single)
        moIndicator.InitializeParameterDisplaySettings(nParamID, fMinDisplayValue, fMaxDisplayValue)
    End Sub
    Public Overrides Sub InitializeParameters(ByVal nNumParameters As Integer, ByVal asParamName() As String, ByVal anParamType() As CallaRo.enuParamType, ByVal afParamFixValue() As Single)
        moIndicator.InitializeParameters(nNumParameters, asParamName, anParamType, afParamFixValue)
    End Sub
    ''' <summary>
    ''' The ByRef arrays pass straight through, so whatever the wrapped indicator assigns reaches
    ''' the caller.
    ''' </summary>
    Public Overrides Sub InitializeMinMaxIncArray(ByVal anParamType() As CallaRo.enuParamType, ByRef afMin() As Single, ByRef afMax() As Single, ByRef afInc() As Single)
        moIndicator.InitializeMinMaxIncArray(anParamType, afMin, afMax, afInc)
    End Sub
    Public Overrides Sub InitializeParametersString(ByVal nNumParametersString As Integer, ByVal anParamIndexString() As Integer, ByVal asParamFixValueString() As String)
        moIndicator.InitializeParametersString(nNumParametersString, anParamIndexString, asParamFixValueString)
    End Sub
    Public Overrides Sub InitializeOptimization(ByVal afParamMinValue() As Single, ByVal afParamMaxValue() As Single, ByVal afParamIncValue() As Single, ByVal abParamOptimized() As Boolean)
        moIndicator.InitializeOptimization(afParamMinValue, afParamMaxValue, afParamIncValue, abParamOptimized)
    End Sub
    ''' <summary>
    ''' Identity and capability flags are read from the wrapped indicator, so the wrapper reports
    ''' exactly what it wraps.
    ''' </summary>
    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return moIndicator.LibraryID
        End Get
    End Property
    Public Overrides ReadOnly Property Proprietary As Boolean
        Get
            Return moIndicator.Proprietary
        End Get
    End Property
    Public Overrides ReadOnly Property Cloud As Boolean
        Get
            Return moIndicator.Cloud
        End Get
    End Property
    Public Overrides ReadOnly Property HeatMap As Boolean
        Get
            Return moIndicator.HeatMap
        End Get
    End Property
    Public Overrides ReadOnly Property MarketVision() As Boolean
        Get
            Return moIndicator.MarketVision
        End Get
    End Property
    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return moIndicator.MenuCategory
        End Get
    End Property
    Public Overrides ReadOnly Property Name As String
        Get
            Return moIndicator.Name
        End Get
    End Property
    Public Overrides ReadOnly Property ShortName As String
        Get
            Return moIndicator.ShortName
        End Get
    End Property
    Public Overrides ReadOnly Property ShortNameParam As String
        Get
            Return moIndicator.ShortNameParam
        End Get
    End Property
    Public Overrides ReadOnly Property Summary As String
        Get
            Return moIndicator.Summary
        End Get
    End Property
    Public Overrides ReadOnly Property Description As String
        Get
            Return moIndicator.Description
        End Get
    End Property
    ''' <summary>
    ''' Enabled and Hidden exist only on the wrapped instance, so toggling them through the wrapper
    ''' changes the wrapped indicator's state.
    ''' </summary>
    Public Overrides Property Enabled As Boolean
        Get
            Return moIndicator.Enabled
        End Get
        Set(ByVal value As Boolean)
            moIndicator.Enabled = value
        End Set
    End Property
    Public Overrides Property Hidden As Boolean
        Get
            Return moIndicator.Hidden
        End Get
        Set(ByVal value As Boolean)
            moIndicator.Hidden = value
        End Set
    End Property
    ''' <summary>
    ''' The plot parent is held by the wrapped indicator.
    ''' </summary>
    Public Overrides Property Parent As CSystemPlotBase
        Get
            Return moIndicator.Parent
        End Get
        Set(ByVal value As CSystemPlotBase)
            moIndicator.Parent = value
        End Set
    End Property
    Public Overrides Property CrosshairValue As Single
        Get
            Return moIndicator.CrosshairValue
        End Get
        Set(ByVal value As Single)
            moIndicator.CrosshairValue = value
        End Set
    End Property
    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType)
        moIndicator.SetSymbol(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub
    ''' <summary>
    ''' Timeframe settings go to the wrapped indicator. GetEntryFilterData and Plot read them back
    ''' from moIndicator to choose their path, so they take effect on the next call.
    ''' </summary>
    Public Overrides Sub SetTimeframe(ByVal nTimeframe As Integer)
        moIndicator.SetTimeframe(nTimeframe)
    End Sub
    ''' <summary>
    ''' An empty string together with a zero Timeframe turns off all timeframe handling in the
    ''' wrapper.
    ''' </summary>
    Public Overrides Sub SetFixedTimeframe(ByVal sFixedTimeframe As String)
        moIndicator.SetFixedTimeframe(sFixedTimeframe)
    End Sub
    ''' <summary>
    ''' Only the Dynamic value changes behaviour, and only for higher timeframes.
    ''' </summary>
    Public Overrides Sub SetTimeframeMethod(ByVal nTimeframeMethod As CallaRo.enuHigherTimeframesMethod)
        moIndicator.SetTimeframeMethod(nTimeframeMethod)
    End Sub
    Public Overrides ReadOnly Property Symbol As String
        Get
            Return moIndicator.Symbol
        End Get
    End Property
    Public Overrides ReadOnly Property Country As String
        Get
            Return moIndicator.Country
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange As String
        Get
            Return moIndicator.Exchange
        End Get
    End Property
    Public Overrides ReadOnly Property SymbolType As CallaRo.enuSymbolType
        Get
            Return moIndicator.SymbolType
        End Get
    End Property
    ''' <summary>
    ''' Reading these through the wrapper gives the same values the wrapper itself uses to decide
    ''' its path.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe As Integer
        Get
            Return moIndicator.Timeframe
        End Get
    End Property
    Public Overrides ReadOnly Property FixedTimeframe As String
        Get
            Return moIndicator.FixedTimeframe
        End Get
    End Property
    Public Overrides ReadOnly Property TimeframeMethod As CallaRo.enuHigherTimeframesMethod
        Get
            Return moIndicator.TimeframeMethod
        End Get
    End Property
    ''' <summary>
    ''' Both Plot and GetEntryFilterData call this before computing. The wrapped indicator may
    ''' replace the data set through the ByRef argument.
    ''' </summary>
    Public Overrides Function AdjustDP(ByRef oDP As CallaRo.CNSDPBase) As Boolean
        Return moIndicator.AdjustDP(oDP)
    End Function
    ''' <summary>
    ''' Default indexed property, so wrapper(n) reads or sets the wrapped indicator's changed colour
    ''' for line n.
    ''' </summary>
    Default Public Overrides Property LineColorChanged(ByVal nIndex As Integer) As Integer
        Get
            Return moIndicator.LineColorChanged(nIndex)
        End Get
        Set(ByVal value As Integer)
            moIndicator.LineColorChanged(nIndex) = value
        End Set
    End Property
    Public Overrides Property LineWidthChanged(ByVal nIndex As Integer) As Short
        Get
            Return moIndicator.LineWidthChanged(nIndex)
        End Get
        Set(ByVal nWidth As Short)
            moIndicator.LineWidthChanged(nIndex) = nWidth
        End Set
    End Property
    Public Overrides Property LineStyleChanged(ByVal nIndex As Integer) As CallaRo.enuLineStyle
        Get
            Return moIndicator.LineStyleChanged(nIndex)
        End Get
        Set(ByVal nStyle As CallaRo.enuLineStyle)
            moIndicator.LineStyleChanged(nIndex) = nStyle
        End Set
    End Property
    ''' <summary>
    ''' Returns 0 instead of failing when no indicator is wrapped; most other members have no such
    ''' check.
    ''' </summary>
    Public Overrides ReadOnly Property NumLines As Integer
        Get
            Return If(moIndicator IsNot Nothing, moIndicator.NumLines, 0)
        End Get
    End Property
    Public Overrides ReadOnly Property LineName(ByVal nIndex As Integer) As String
        Get
            Return moIndicator.LineName(nIndex)
        End Get
    End Property
    ''' <summary>
    ''' Renaming lines changes what GetUpperLowerLineIndexes matches on, and so which styles Plot
    ''' uses.
    ''' </summary>
    Public Overrides WriteOnly Property SetLineName(ByVal nIndex As Integer) As String
        Set(ByVal sName As String)
            moIndicator.SetLineName(nIndex) = sName
        End Set
    End Property
    Public Overrides ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As System.Drawing.Color
        Get
            Return moIndicator.LineColorDefault(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As CallaRo.enuLineStyle
        Get
            Return moIndicator.LineStyleDefault(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short
        Get
            Return moIndicator.LineWidthDefault(nIndex)
        End Get
    End Property
    ''' <summary>
    ''' Plot reads these per-line values using the indexes chosen from the line names.
    ''' </summary>
    Public Overrides Property LineColor(ByVal nIndex As Integer) As System.Drawing.Color
        Get
            Return moIndicator.LineColor(nIndex)
        End Get
        Set(ByVal nColor As System.Drawing.Color)
            moIndicator.LineColor(nIndex) = nColor
        End Set
    End Property
    Public Overrides Property LineProperty(ByVal nIndex As Integer) As CallaRo.CPlottableBase.GivenProperty
        Get
            Return moIndicator.LineProperty(nIndex)
        End Get
        Set(ByVal nProperty As CallaRo.CPlottableBase.GivenProperty)
            moIndicator.LineProperty(nIndex) = nProperty
        End Set
    End Property
    Public Overrides Property LineStyle(ByVal nIndex As Integer) As CallaRo.enuLineStyle
        Get
            Return moIndicator.LineStyle(nIndex)
        End Get
        Set(ByVal nLineStyle As CallaRo.enuLineStyle)
            moIndicator.LineStyle(nIndex) = nLineStyle
        End Set
    End Property
    Public Overrides Property LineWidth(ByVal nIndex As Integer) As Short
        Get
            Return moIndicator.LineWidth(nIndex)
        End Get
        Set(ByVal nLineWidth As Short)
            moIndicator.LineWidth(nIndex) = nLineWidth
        End Set
    End Property
    Public Overrides ReadOnly Property DescriptiveImage As System.Drawing.Image
        Get
            Return moIndicator.DescriptiveImage
        End Get
    End Property
    ''' <summary>
    ''' The arrays are returned as the wrapped indicator provides them.
    ''' </summary>
    Public Overrides ReadOnly Property ArrLineColor As Integer()
        Get
            Return moIndicator.ArrLineColor
        End Get
    End Property
    Public Overrides ReadOnly Property ArrLineStyle As CallaRo.enuLineStyle()
        Get
            Return moIndicator.ArrLineStyle
        End Get
    End Property
    Public Overrides ReadOnly Property ArrLineWidth() As Short()
        Get
            Return moIndicator.ArrLineWidth
        End Get
    End Property
    ''' <summary>
    ''' The ByRef enum arrays come back filled by the wrapped indicator.
    ''' </summary>
    Public Overrides Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
        Return moIndicator.ParameterDisplayEnum(nIndex, anValues, asNames)
    End Function
    Public Overrides ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
        Get
            Return moIndicator.ParameterDisplayMin(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single
        Get
            Return moIndicator.ParameterDisplayMax(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean
        Get
            Return moIndicator.ParameterUsesUnit(nIndex)
        End Get
    End Property
    ''' <summary>
    ''' Parameter validation, including any error text, comes entirely from the wrapped indicator.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return moIndicator.ValidParameters(sErrorDescription)
    End Function
    ''' <summary>
    ''' Like NumLines, the getter returns 0 when nothing is wrapped, but the setter has no such
    ''' check.
    ''' </summary>
    Public Overrides Property NumParameters As Integer
        Get
            Return If(moIndicator Is Nothing, 0, moIndicator.NumParameters)
        End Get
        Set(ByVal value As Integer)
            moIndicator.NumParameters = value
        End Set
    End Property
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Return moIndicator.ParameterName(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property ParameterType(ByVal nIndex As Integer) As CallaRo.enuParamType
        Get
            Return moIndicator.ParameterType(nIndex)
        End Get
    End Property
    Public Overrides Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        moIndicator.SetParameterFixedValue(nIndex, fValue)
    End Sub
    Public Overrides ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
        Get
            Return moIndicator.ParameterFixedValue(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property ArrayParameterFixedValue As Single()
        Get
            Return moIndicator.ArrayParameterFixedValue
        End Get
    End Property
    ''' <summary>
    ''' Parameter values live on the wrapped instance, so changes here affect its next calculation
    ''' through any timeframe routine.
    ''' </summary>
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return moIndicator.ParameterValue(nIndex)
        End Get
        Set(ByVal fValue As Single)
            moIndicator.ParameterValue(nIndex) = fValue
        End Set
    End Property
    Public Overrides Property ArrParameterValue As Single()
        Get
            Return moIndicator.ArrParameterValue
        End Get
        Set(value As Single())
            moIndicator.ArrParameterValue = value
        End Set
    End Property
    Public Overrides Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            Return moIndicator.ParameterValueEnum(nIndex)
        End Get
        Set(ByVal sValue As String)
            moIndicator.ParameterValueEnum(nIndex) = sValue
        End Set
    End Property
    Public Overrides Property ParameterValueString(ByVal nIndex As Integer) As String
        Get
            Return moIndicator.ParameterValueString(nIndex)
        End Get
        Set(ByVal sValue As String)
            moIndicator.ParameterValueString(nIndex) = sValue
        End Set
    End Property
    Public Overrides ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String
        Get
            Return moIndicator.ParameterFixedValueString(nIndex)
        End Get
    End Property
    Public Overrides Function ParametersDescription() As String
        Return moIndicator.ParametersDescription
    End Function
    ''' <summary>
    ''' Heatmap settings are stored and read on the wrapped indicator.
    ''' </summary>
    Public Overrides Property HeatmapParameterIndex() As Integer
        Get
            Return moIndicator.HeatmapParameterIndex
        End Get
        Set(ByVal value As Integer)
            moIndicator.HeatmapParameterIndex = value
        End Set
    End Property
    Public Overrides Property HeatmapParameterMinimum() As Single
        Get
            Return moIndicator.HeatmapParameterMinimum
        End Get
        Set(ByVal value As Single)
            moIndicator.HeatmapParameterMinimum = value
        End Set
    End Property
    Public Overrides Property HeatmapParameterMaximum() As Single
        Get
            Return moIndicator.HeatmapParameterMaximum
        End Get
        Set(ByVal value As Single)
            moIndicator.HeatmapParameterMaximum = value
        End Set
    End Property
    Public Overrides Property HeatmapParameterIncrement() As Single
        Get
            Return moIndicator.HeatmapParameterIncrement
        End Get
        Set(ByVal value As Single)
            moIndicator.HeatmapParameterIncrement = value
        End Set
    End Property
    Public Overrides Property HeatmapLowColor As System.Drawing.Color
        Get
            Return moIndicator.HeatmapLowColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            moIndicator.HeatmapLowColor = value
        End Set
    End Property
    Public Overrides Property HeatmapMiddleColor As System.Drawing.Color
        Get
            Return moIndicator.HeatmapMiddleColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            moIndicator.HeatmapMiddleColor = value
        End Set
    End Property
    Public Overrides Property HeatmapHighColor As System.Drawing.Color
        Get
            Return moIndicator.HeatmapHighColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            moIndicator.HeatmapHighColor = value
        End Set
    End Property
    ''' <summary>
    ''' Market-vision binning settings pass through unchanged.
    ''' </summary>
    Public Overrides Property MTVBinMethod As CallaRo.enuMTVisionBinMethod
        Get
            Return moIndicator.MTVBinMethod
        End Get
        Set(ByVal value As CallaRo.enuMTVisionBinMethod)
            moIndicator.MTVBinMethod = value
        End Set
    End Property
    Public Overrides Property MTVBinMinimum As Single
        Get
            Return moIndicator.MTVBinMinimum
        End Get
        Set(ByVal value As Single)
            moIndicator.MTVBinMinimum = value
        End Set
    End Property
    Public Overrides Property MTVBinMaximum As Single
        Get
            Return moIndicator.MTVBinMaximum
        End Get
        Set(ByVal value As Single)
            moIndicator.MTVBinMaximum = value
        End Set
    End Property
    Public Overrides Property MTVBinNumbers As Integer
        Get
            Return moIndicator.MTVBinNumbers
        End Get
        Set(ByVal value As Integer)
            moIndicator.MTVBinNumbers = value
        End Set
    End Property
    Public Overrides Property MTVBinCustom As String
        Get
            Return moIndicator.MTVBinCustom
        End Get
        Set(ByVal value As String)
            moIndicator.MTVBinCustom = value
        End Set
    End Property
    ''' <summary>
    ''' Optimization bounds and flags are kept by the wrapped indicator.
    ''' </summary>
    Public Overrides Sub SetParameterMinValue(ByVal nIndex As Integer, ByVal fValue As Single)
        moIndicator.SetParameterMinValue(nIndex, fValue)
    End Sub
    Public Overrides Sub SetParameterMaxValue(ByVal nIndex As Integer, ByVal fValue As Single)
        moIndicator.SetParameterMaxValue(nIndex, fValue)
    End Sub
    Public Overrides Sub SetParameterIncrementValue(ByVal nIndex As Integer, ByVal fValue As Single)
        moIndicator.SetParameterIncrementValue(nIndex, fValue)
    End Sub
    Public Overrides Sub SetParameterOptimized(ByVal nIndex As Integer, ByVal bOptimized As Boolean)
        moIndicator.SetParameterOptimized(nIndex, bOptimized)
    End Sub
    Public Overrides Sub SetParameterOptimizedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        moIndicator.SetParameterOptimizedValue(nIndex, fValue)
    End Sub
    Public Overrides ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
        Get
            Return moIndicator.ParameterMinValue(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property ArrayParameterMinValue As Single()
        Get
            Return moIndicator.ArrayParameterMinValue
        End Get
    End Property
    Public Overrides ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
        Get
            Return moIndicator.ParameterMaxValue(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property ArrayParameterMaxValue As Single()
        Get
            Return moIndicator.ArrayParameterMaxValue
        End Get
    End Property
    Public Overrides ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
        Get
            Return moIndicator.ParameterIncrementValue(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property ArrayParameterIncrementValue As Single()
        Get
            Return moIndicator.ArrayParameterIncrementValue
        End Get
    End Property
    Public Overrides Property ParameterOptimizeValue(ByVal nIndex As Integer) As Single
        Get
            Return moIndicator.ParameterOptimizeValue(nIndex)
        End Get
        Set(ByVal fValue As Single)
            moIndicator.ParameterOptimizeValue(nIndex) = fValue
        End Set
    End Property
    Public Overrides Property ArrayParameterOptimizeValue As Single()
        Get
            Return moIndicator.ArrayParameterOptimizeValue
        End Get
        Set(value As Single())
            moIndicator.ArrayParameterOptimizeValue = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the wrapped indicator's optimized-flag array at nIndex rather than calling its
    ''' per-index property.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
        Get
            Return moIndicator.ArrayParameterOptimized(nIndex)
        End Get
    End Property
    Public Overrides ReadOnly Property ArrayParameterOptimized As Boolean()
        Get
            Return moIndicator.ArrayParameterOptimized
        End Get
    End Property
    ''' <summary>
    ''' The warm-up length is the wrapped indicator's own. The ByRef array passes through.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return moIndicator.WarmupPeriod(afMaxParam)
    End Function
    Public Overrides Property RightClickGraph As Boolean
        Get
            Return moIndicator.RightClickGraph
        End Get
        Set(ByVal value As Boolean)
            moIndicator.RightClickGraph = value
        End Set
    End Property
    Public Overrides ReadOnly Property SupportsHeatmap As Boolean
        Get
            Return moIndicator.SupportsHeatmap
        End Get
    End Property
    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return moIndicator.SupportsMarketVision
        End Get
    End Property
    ''' <summary>
    ''' Reports whether the wrapped indicator accepts timeframe settings, which the wrapper then
    ''' applies.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe As Boolean
        Get
            Return moIndicator.SupportsTimeframe
        End Get
    End Property
    ''' <summary>
    ''' The owning library reference is held by the wrapped indicator.
    ''' </summary>
    Public Overrides Property Library As CLibraryBase
        Get
            Return moIndicator.Library
        End Get
        Set(ByVal Value As CLibraryBase)
            moIndicator.Library = Value
        End Set
    End Property
    Public Overrides Property DisplayCaption As Boolean
        Get
            Return moIndicator.DisplayCaption
        End Get
        Set(ByVal Value As Boolean)
            moIndicator.DisplayCaption = Value
        End Set
    End Property
    Public Overrides ReadOnly Property SignalsBased As Boolean
        Get
            Return moIndicator.SignalsBased
        End Get
    End Property
    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Return moIndicator.Compiled
        End Get
    End Property
    ''' <summary>
    ''' Proprietary, cloud, heatmap and market-vision switches are applied to the wrapped instance
    ''' and read back through the matching properties.
    ''' </summary>
    Public Overrides Sub MakeProperietary()
        moIndicator.MakeProperietary()
    End Sub
    ''' <summary>
    ''' Strategy block and name are stored on the wrapped indicator.
    ''' </summary>
    Public Overrides Property StrategyBlock() As CStrategyBlockBase
        Get
            Return moIndicator.StrategyBlock
        End Get
        Set(ByVal value As CStrategyBlockBase)
            moIndicator.StrategyBlock = value
        End Set
    End Property
    Public Overrides Property StrategyName As String
        Get
            Return moIndicator.StrategyName
        End Get
        Set(ByVal Value As String)
            moIndicator.StrategyName = Value
        End Set
    End Property
    ''' <summary>
    ''' Second enum display query, passed through with its ByRef arrays.
    ''' </summary>
    Public Overrides Function ParameterDisplayEnum1(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
        Return moIndicator.ParameterDisplayEnum1(nIndex, anValues, asNames)
    End Function
    ''' <summary>
    ''' These switches change the wrapped indicator, which the read-only Cloud, HeatMap and
    ''' MarketVision properties report back.
    ''' </summary>
    Public Overrides Sub MakeCloud()
        moIndicator.MakeCloud()
    End Sub
    Public Overrides Sub MakeHeatmap()
        moIndicator.MakeHeatmap()
    End Sub
    Public Overrides Sub MakeMarketVision()
        moIndicator.MakeMarketVision()
    End Sub
End Class
