' Six trading systems built on CSystemBase scan daily bars and add long or short candle-pattern
' signals for bars that pass fixed price, volatility and pivot rules. Each class registers itself
' in its constructor with no tunable parameters and one blue indicator line. Its CreateSignals
' method reads price arrays from the data provider (oDP), fills work arrays through oIndicators,
' then walks bar indexes and calls oSignals.AddSignal. WarmupPeriod is called inside CreateSignals
' to set the first index whose look-back reads stay in range. CNSP33LongFilterSystem and
' CNSP33System each carry a private PivotBars that drives CPivots and writes a per-bar value that
' their signal tests read.
Imports System.Drawing
Imports CallaRo

'**************************************************
'* Object Name: NSP33
'**************************************************
'Description - Beta
Public Class CNSP33LongFilterSystem
    Inherits CSystemBase

    ''' <summary>
    ''' Registers a system with no parameters. Every parameter and optimization array below has
    ''' upper bound -1, so each is empty, and the count of 0 passed to InitializeParameters agrees
    ''' with that.
    ''' </summary>
    Public Sub New()

        Dim sProprietary As String = "PriveRel Proprietary"

        Dim sIndicatorName() As String = {"Indicator"}
        Dim loColor() As Color = {Color.Blue}
        Dim leLineStyle(0) As enuLineStyle
        Dim lnWidth() As Short = {3}

        ' A bound of -1 makes an empty array rather than a one-element one. The Initialize calls
        ' below therefore get zero-length inputs instead of Nothing.
        Dim sParamName(-1) As String
        Dim leParamType(-1) As enuParamType
        Dim lfParamValue(-1) As Single

        Dim lfParamStart(-1) As Single
        Dim lfParamStep(-1) As Single
        Dim lfParamEnd(-1) As Single
        Dim lfParamOptRangeStart(-1) As Single
        Dim lfParamOptRangeEnd(-1) As Single
        Dim lbParamLog(-1) As Boolean
        Dim lbParamVisible(-1) As Boolean

        MakeProperietary()        'Comment out when releasing a system
        InitializeSystem(enuSystemClass.CandlePattern)
        InitializeDescription(220, "NSP33 Daily Long", "NSP33-DL", sProprietary)
        ' The literal 1 matches the one entry in each display array above. Sibling classes pass
        ' sIndicatorName.Length, which gives the same value.
        InitializeDisplaySettings(1, sIndicatorName, loColor, leLineStyle, lnWidth)
        InitializeParameters(0, sParamName, leParamType, lfParamValue)
        InitializeParameterDisplaySettings(lfParamStart, lfParamStep, lbParamVisible)
        InitializeOptimization(lfParamEnd, lfParamOptRangeStart, lfParamOptRangeEnd, lbParamLog)

    End Sub

    ''' <summary>
    ''' There are no parameters to check, so every call succeeds and sErrorDescription is left as it
    ''' was.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ValidParameters = True
    End Function

    ''' <summary>
    ''' Draws nothing: the indicator line registered in the constructor gets no data from this
    ''' class.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    End Sub

    ''' <summary>
    ''' Returns a fixed 105 and ignores afMaxParam. The value is at least the longest period (100)
    ''' passed to the indicator calls in CreateSignals. It also keeps nRec - 1 a valid index in the
    ''' signal loop.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        WarmupPeriod = 105
    End Function

    ''' <summary>
    ''' Fills five indicator arrays and a pivot array up to nEndRec. It then tests each bar from the
    ''' warm-up index onward and adds a long signal only where all four conditions hold and nRec is
    ''' at least nStartRec plus the warm-up. If any indicator call returns False, it jumps to
    ''' NoSignal before any signal is added.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nRec As Integer

        Dim adStD() As DateTime

        Dim afOpen() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afVolume() As Single


        Dim afX() As Single
        Dim afVector() As Single

        Dim afHHHV() As Single
        Dim afLLLV() As Single
        Dim afWVOL() As Single
        Dim afVPRATIO() As Single
        Dim afLTrend() As Single
        Dim afLongIndicator() As Single

        Dim bSignal As Boolean
        Dim bSignal4 As Boolean
        Dim bSignal6 As Boolean
        Dim bLongSignal As Boolean

        Dim nWarmupPeriod As Integer

        nWarmupPeriod = WarmupPeriod(mafParamValue)

        'exit if invalid start and end records
        If nEndRec < nStartRec Then Exit Sub

        ' These are the provider's own arrays. Only the work arrays below are sized to nEndRec, so
        ' the indicator calls are told to cover records 0 to nEndRec (a count of nEndRec + 1).
        adStD = oDP.ArrDate
        afOpen = oDP.ArrOpen
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose
        afVolume = oDP.ArrVolume

        ReDim afX(nEndRec)
        ReDim afVector(nEndRec)

        ReDim afHHHV(nEndRec)
        ReDim afLLLV(nEndRec)
        ReDim afWVOL(nEndRec)
        ReDim afVPRATIO(nEndRec)
        ReDim afLTrend(nEndRec)

        ' Sized to every record, not just to nEndRec, because PivotBars walks up to oDP.NumRec -
        ' 1. Entries that PivotBars never writes stay 0.
        ReDim afLongIndicator(oDP.NumRec - 1)


        ' ---------------------------------
        'Calculate criteria

        'establish 40 period high channel
        If Not (oIndicators.indHighestHigh(0, nEndRec + 1, afHigh, 40, afHHHV)) Then GoTo NoSignal
        'establish 40 period low channel
        If Not (oIndicators.indLowestLow(0, nEndRec + 1, afLow, 40, afLLLV)) Then GoTo NoSignal
        ' The period of 20 sets the volatility yardstick for the gap test at the open in the loop
        ' below.
        If Not (oIndicators.indWildersVolatility(0, nEndRec + 1, afHigh, afLow, afClose, 20, afWVOL)) Then GoTo NoSignal
        ' A short ratio (periods 10 and 5) is filled here, and a long one (100 and 5) on the next
        ' line. The loop requires the short value to stay below 1.25 times the long one.
        If Not (oIndicators.indVolatilityPriceRatio(0, nEndRec + 1, afHigh, afLow, afClose, 10, 5, afVPRATIO)) Then GoTo NoSignal
        If Not (oIndicators.indVolatilityPriceRatio(0, nEndRec + 1, afHigh, afLow, afClose, 100, 5, afLTrend)) Then GoTo NoSignal
        ' Anchor off, hump 0 and look-back 40. Each bar therefore gets the size of the latest
        ' qualifying pivot move, or 0.
        If Not (PivotBars(oDP, oIndicators, afLongIndicator, False, 0, 40)) Then GoTo NoSignal

        'build up variable for price channel divided by MA
        For nRec = 0 To nEndRec
            ' This is each bar's high-low range. Its 40-bar average becomes the divisor for the
            ' channel width in the loop.
            afX(nRec) = afHigh(nRec) - afLow(nRec)
        Next nRec

        If Not (oIndicators.indSimpleMovAvg(0, nEndRec + 1, afX, 40, afVector)) Then GoTo NoSignal

        ' ---------------------------------
        'loop through records and add signals that meet criteria
        For nRec = nWarmupPeriod To nEndRec
            ' The 40-bar channel must be more than four average bar ranges wide. For example, a
            ' high channel of 110 and a low channel of 90 over an average range of 4 gives 20 / 4
            ' = 5, which passes. A zero average here makes the ratio infinite or NaN, so the test
            ' depends on the data.
            bSignal = (((afHHHV(nRec) - afLLLV(nRec)) / afVector(nRec) > 4))
            ' The gap from the prior close to today's open must be below 1.02 times the volatility
            ' value. With a volatility of 2, a gap up of up to 2.04 passes, and any gap down
            ' passes.
            bSignal4 = ((afOpen(nRec) - afClose(nRec - 1)) < (1.02 * afWVOL(nRec)))
            ' For example, a short ratio of 1.0 against a long ratio of 0.9 passes, because 1.0 <
            ' 1.125.
            bSignal6 = (afVPRATIO(nRec) < 1.25 * afLTrend(nRec))
            ' The pivot value must be under 5. The default 0, and the negative values from
            ' PivotBars' down-trail branch, both pass. So only up-pivot moves of 5 or more reject
            ' a bar.
            bLongSignal = ((bSignal) And (bSignal4 <> 0) And (bSignal6 <> 0) And (afLongIndicator(nRec) < 5))

            ' ---------------------------------
            'add signals that meet criteria
            If (bLongSignal) And (nRec >= nStartRec + nWarmupPeriod) And (nRec <= nEndRec) Then oSignals.AddSignal(enuSignals.CandlePatternLong, nRec)
        Next nRec

        Exit Sub

' Reached only when an indicator call fails. No signals have been added at that point, and the
' message goes only to debug output.
NoSignal:
        Debug.Write("No Signals will be generated")

    End Sub
    ''' <summary>
    ''' Steps CPivots bar by bar from index 21 and writes a value into afLongIndicator whenever the
    ''' pivot state raises bErr. It writes the up-pivot rise afPiv(0) - afPiv(1) or the down-trail
    ''' change afTrail(0) - afTrail(1), or 0. It returns True after the loop. It returns False, with
    ''' the array untouched, only if the 10-period volatility call fails.
    ''' </summary>
    Private Function PivotBars(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByVal bAnchor As Boolean, ByVal fHump As Single, ByVal nLookback As Integer) As Boolean

        Dim nRec As Integer

        'Pivot arrays
        Dim nPRecLast As Integer        'Last bar that has signal confirmation
        Dim nHL As Integer              'High or Low peak

        ' N sets the upper bound of the four pivot arrays below, so they hold indexes 0 to 3. Only
        ' indexes 0 to 2 are compared in the loop.
        Dim N As Integer = 3

        Dim fRangeFactor As Single
        Dim fScale As Single = 1

        Const nUpBar As Integer = 1, nDnBar As Integer = -1
        ' nP is passed to bInitializePivots and is also the first bar index that the loop feeds to
        ' bCalculatePivots.
        Dim nP As Integer = 21


        Dim anHump(N) As Integer        'Bar on which price has exceeded Hump
        Dim anPRec(N) As Integer        'Bar on which pivot value exists
        Dim afPiv(N) As Single
        Dim afTrail(N) As Single
        Dim bErr As Boolean

        Dim afH() As Single
        Dim afL() As Single
        Dim afC() As Single
        Dim afWVOL() As Single


        ' This volatility array spans all records. It is the scale handed to bCalculatePivots and
        ' the unit for the fHump test.
        ReDim afWVOL(oDP.NumRec - 1)

        afH = oDP.ArrHigh
        afL = oDP.ArrLow
        afC = oDP.ArrClose

        If Not (oIndicators.indWildersVolatility(0, oDP.NumRec, afH, afL, afC, 10, afWVOL)) Then Exit Function

        ' Sets the starting pivot state in the ByRef variables. bCalculatePivots then carries that
        ' state forward from one call to the next, so this call must come first.
        Call CPivots.bInitializePivots(afH, afL, afC, nHL, fRangeFactor, nPRecLast, anHump, afPiv, anPRec, afTrail, bErr, N, nP)

        ' The bound is oDP.NumRec - 1, not a caller-supplied end. Pivot values are therefore
        ' written past nEndRec when the data extends further.
        For nRec = nP To oDP.NumRec - 1

            Call CPivots.bCalculatePivots(afH(nRec), afL(nRec), afC(nRec), afC, nRec, nHL, fRangeFactor, nPRecLast, anHump, afPiv, anPRec, afTrail, fScale, bErr, afWVOL)

            ' bErr acts as a flag from bCalculatePivots that the pivot state has changed on this
            ' bar. When it is False, this bar's entry keeps its earlier value, 0 after ReDim.
            If bErr Then

                ' Up branch: the latest pivot is above the one before it, and with bAnchor that
                ' one is also below the pivot before it. The hump must fall inside the look-back
                ' window, and the trail must sit more than fHump volatilities above the pivot. For
                ' example, pivots of 52 and 50 store 2.
                If ((nHL = nUpBar) And (afPiv(0) > afPiv(1)) And ((Not (bAnchor)) Or (afPiv(1) < afPiv(2))) And ((anHump(1) > nRec - nLookback)) And (afTrail(0) - afPiv(0) > fHump * afWVOL(nRec))) Then
                    afLongIndicator(nRec) = afPiv(0) - afPiv(1)
                    bErr = False
                ElseIf ((nHL = nDnBar) And (afTrail(0) < afTrail(1)) And ((Not (bAnchor)) Or (afTrail(1) > afTrail(2))) And ((anPRec(1) > nRec - nLookback)) And (afTrail(0) - afPiv(0) > fHump * afWVOL(nRec))) Then
                    ' This branch requires afTrail(0) < afTrail(1), so the stored value is always
                    ' negative. For example, trails of 48 and 50 store -2.
                    afLongIndicator(nRec) = afTrail(0) - afTrail(1)
                    bErr = False
                Else
                    ' bErr is left True here, unlike in the two branches above.
                    afLongIndicator(nRec) = 0
                End If

            End If

        Next

        ' Reached only after the pivot loop completes, and it tells the caller the array is
        ' filled.
        PivotBars = True

    End Function
End Class
'**************************************************
'* Object Name: NSP33
'**************************************************
'Description - Beta
Public Class CNSP33ShortFilterSystem
    Inherits CSystemBase

    ''' <summary>
    ''' Registers the short counterpart of the daily filter, again with empty parameter arrays. It
    ''' uses .Length counts, which come to 1 and 0.
    ''' </summary>
    Public Sub New()

        Dim sProprietary As String = "PriveRel Proprietary"

        Dim sIndicatorName() As String = {"Indicator"}
        Dim loColor() As Color = {Color.Blue}
        Dim leLineStyle(0) As enuLineStyle
        Dim lnWidth() As Short = {3}

        Dim sParamName(-1) As String
        Dim leParamType(-1) As enuParamType
        Dim lfParamValue(-1) As Single

        Dim lfParamStart(-1) As Single
        Dim lfParamStep(-1) As Single
        Dim lfParamEnd(-1) As Single
        Dim lfParamOptRangeStart(-1) As Single
        Dim lfParamOptRangeEnd(-1) As Single
        Dim lbParamLog(-1) As Boolean
        Dim lbParamVisible(-1) As Boolean

        MakeProperietary()        'Comment out when releasing a system
        InitializeSystem(enuSystemClass.CandlePattern)
        InitializeDescription(220, "NSP33 Daily Short", "NSP33-DS", sProprietary)
        InitializeDisplaySettings(sIndicatorName.Length, sIndicatorName, loColor, leLineStyle, lnWidth)
        InitializeParameters(sParamName.Length, sParamName, leParamType, lfParamValue)
        InitializeParameterDisplaySettings(lfParamStart, lfParamStep, lbParamVisible)
        InitializeOptimization(lfParamEnd, lfParamOptRangeStart, lfParamOptRangeEnd, lbParamLog)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ValidParameters = True
    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    End Sub

    ''' <summary>
    ''' Returns a fixed 65 and ignores afMaxParam. This exceeds the 40 passed to the trend-intensity
    ''' call and keeps nRec - 1 in range.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        WarmupPeriod = 65
    End Function

    ''' <summary>
    ''' Fills three indicator arrays up to nEndRec. It adds a short signal for each bar from
    ''' nStartRec plus the warm-up on where all five tests hold. Any failed indicator call skips the
    ''' loop entirely.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nRec As Integer

        Dim adStD() As DateTime


        Dim afOpen() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afLLLV() As Single
        Dim afWVOL() As Single
        Dim afTRENDORK() As Single

        Dim bSignal3 As Boolean
        Dim bSignal4 As Boolean
        Dim bSignal5 As Boolean
        Dim bSignal6 As Boolean
        Dim bSignal7 As Boolean
        Dim bShortSignal As Boolean

        Dim nWarmupPeriod As Integer

        nWarmupPeriod = WarmupPeriod(mafParamValue)

        'exit if invalid start and end records
        If nEndRec < nStartRec Then Exit Sub

        adStD = oDP.ArrDate
        afOpen = oDP.ArrOpen
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ReDim afLLLV(nEndRec)
        ReDim afWVOL(nEndRec)
        ReDim afTRENDORK(nEndRec)


        ' ---------------------------------
        'Calculate criteria
        If Not (oIndicators.indLowestLow(0, nEndRec + 1, afLow, 10, afLLLV)) Then GoTo NoSignal
        If Not (oIndicators.indWildersVolatility(0, nEndRec + 1, afHigh, afLow, afClose, 20, afWVOL)) Then GoTo NoSignal
        ' The trend-intensity values filled here are compared with 20 in the loop and also checked
        ' against the previous bar's value.
        If Not (oIndicators.indTrendIntensityIndex(0, nEndRec + 1, afClose, 40, 20, afTRENDORK)) Then GoTo NoSignal

        ' ---------------------------------
        'loop through records and add signals that meet criteria
        For nRec = nWarmupPeriod To nEndRec

            bSignal5 = (afClose(nRec) > 10)       'Stock is not penny stock
            ' This bounds the gap down at the open: the prior close minus today's open must stay
            ' below one volatility unit. A gap up gives a negative difference and passes.
            bSignal6 = (afClose(nRec - 1) - afOpen(nRec) < afWVOL(nRec))
            ' Compares with the previous bar's 10-bar lowest low, so today's own low is not inside
            ' the window. A bar that makes a new 10-bar low fails.
            bSignal3 = (afLow(nRec) > afLLLV(nRec - 1))
            ' For example, a reading of 18 passes and 20 fails.
            bSignal4 = (afTRENDORK(nRec) < 20)
            ' Equal readings pass, so a flat reading counts as not rising.
            bSignal7 = (afTRENDORK(nRec) <= afTRENDORK(nRec - 1))
            ' Each Boolean compared with 0 is True when the flag is set, so all five tests must be
            ' True together.
            bShortSignal = ((bSignal5) And (bSignal6 <> 0) And (bSignal3 <> 0) And (bSignal4 <> 0) And (bSignal7 <> 0))

            'add signals that meet criteria
            If (bShortSignal) And (nRec >= nStartRec + nWarmupPeriod) And (nRec <= nEndRec) Then oSignals.AddSignal(enuSignals.CandlePatternShort, nRec)
        Next nRec

        Exit Sub

' Ends silently: unlike the daily long filter, nothing is written to debug output.
NoSignal:

    End Sub
End Class
'**************************************************
'* Object Name: NSP33M
'**************************************************
'Description - Beta
Public Class CNSP33LongMFilterSystem
    Inherits CSystemBase

    ''' <summary>
    ''' Registers the monthly long system with no parameters and the same single blue indicator
    ''' line.
    ''' </summary>
    Public Sub New()

        Dim sProprietary As String = "PriveRel Proprietary"

        Dim sIndicatorName() As String = {"Indicator"}
        Dim loColor() As Color = {Color.Blue}
        Dim leLineStyle(0) As enuLineStyle
        Dim lnWidth() As Short = {3}

        Dim sParamName(-1) As String
        Dim leParamType(-1) As enuParamType
        Dim lfParamValue(-1) As Single

        Dim lfParamStart(-1) As Single
        Dim lfParamStep(-1) As Single
        Dim lfParamEnd(-1) As Single
        Dim lfParamOptRangeStart(-1) As Single
        Dim lfParamOptRangeEnd(-1) As Single
        Dim lbParamLog(-1) As Boolean
        Dim lbParamVisible(-1) As Boolean

        MakeProperietary()        'Comment out when releasing a system
        InitializeSystem(enuSystemClass.CandlePattern)
        InitializeDescription(220, "NSP33 Monthly Long", "NSP33-ML", sProprietary)
        InitializeDisplaySettings(sIndicatorName.Length, sIndicatorName, loColor, leLineStyle, lnWidth)
        InitializeParameters(sParamName.Length, sParamName, leParamType, lfParamValue)
        InitializeParameterDisplaySettings(lfParamStart, lfParamStep, lbParamVisible)
        InitializeOptimization(lfParamEnd, lfParamOptRangeStart, lfParamOptRangeEnd, lbParamLog)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ValidParameters = True
    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    End Sub

    ''' <summary>
    ''' Returns a fixed 435 and ignores afMaxParam. This exceeds the deepest look-back of 360 bars
    ''' plus the 60-bar windows read there (420), so every lagged index in the loop is at least 75.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        WarmupPeriod = 435
    End Function

    ''' <summary>
    ''' Tests only the first bar of each calendar month. The 60-bar channel width, measured in
    ''' average bar ranges, must exceed 7 now and at lags of 60, 120, 180, 240 and 360 bars. There
    ''' must be no outsized two-bar range within 180 bars, a close above 5 and an average volume
    ''' above 100000.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nRec As Integer

        Dim adStD() As DateTime

        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afVolume() As Single
        Dim afX() As Single
        Dim afVector() As Single
        Dim afLHHHVM() As Single
        Dim afLLLLVM() As Single
        Dim afWVOL() As Single
        Dim afHH() As Single
        Dim afHHVOL() As Single
        Dim afVMAEVOL() As Single
        Dim abHH() As Boolean


        Dim bSignal2 As Boolean
        Dim bSignal4 As Boolean
        Dim bSignal6 As Boolean
        Dim bSignal7 As Boolean
        Dim bLongSignal As Boolean
        Dim nWarmupPeriod As Integer

        nWarmupPeriod = WarmupPeriod(mafParamValue)

        'exit if invalid start and end records
        If nEndRec < nStartRec + nWarmupPeriod Then Exit Sub

        ' The dates feed the month-change test. Volume feeds the 60-bar average that the liquidity
        ' test reads.
        adStD = oDP.ArrDate
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose
        afVolume = oDP.ArrVolume

        ReDim afX(nEndRec)
        ReDim afVector(nEndRec)

        ReDim afLHHHVM(nEndRec)
        ReDim afLLLLVM(nEndRec)
        ReDim afWVOL(nEndRec)
        ReDim afHH(nEndRec)
        ReDim afHHVOL(nEndRec)
        ReDim afVMAEVOL(nEndRec)
        ReDim abHH(nEndRec)

        ' ---------------------------------
        'Calculate criteria

        If Not (oIndicators.indHighestHigh(0, nEndRec + 1, afHigh, 60, afLHHHVM)) Then GoTo NoSignal
        If Not (oIndicators.indLowestLow(0, nEndRec + 1, afLow, 60, afLLLLVM)) Then GoTo NoSignal
        If Not (oIndicators.indWildersVolatility(0, nEndRec + 1, afHigh, afLow, afClose, 14, afWVOL)) Then GoTo NoSignal
        If Not (oIndicators.indSimpleMovAvg(0, nEndRec + 1, afVolume, 60, afVMAEVOL)) Then GoTo NoSignal


        'build up variable for price channel divided by MA
        For nRec = 0 To nEndRec
            afX(nRec) = afHigh(nRec) - afLow(nRec)
        Next nRec

        ' The loop starts at 15, so nRec - 1 is valid. Flags for bars 0 to 14 stay 0, as set by
        ' ReDim.
        For nRec = 15 To nEndRec
            ' Flags a bar as 1 when the larger range spanning it and the previous bar exceeds 7
            ' times the previous bar's volatility. For example, a high of 105 against a prior low
            ' of 95 gives 10, which beats 7 × 1.2 = 8.4.
            afHH(nRec) = IIf(Math.Max(afHigh(nRec) - afLow(nRec - 1), afHigh(nRec - 1) - afLow(nRec)) > 7 * afWVOL(nRec - 1), 1, 0)
        Next nRec
        ' Running highest-high over the 0/1 flags with a 180-bar window gives 1 if any flagged bar
        ' lies in that window and 0 otherwise.
        If Not (oIndicators.indHighestHigh(0, nEndRec + 1, afHH, 180, afHHVOL)) Then GoTo NoSignal

        If Not (oIndicators.indSimpleMovAvg(0, nEndRec + 1, afX, 60, afVector)) Then GoTo NoSignal


        ' ---------------------------------
        'loop through records and add signals that meet criteria
        For nRec = nWarmupPeriod To nEndRec

            ' True only on the first bar whose month differs from the previous bar's, so the tests
            ' below run about once a month.
            If (adStD(nRec).Month <> adStD(nRec - 1).Month) Then
                ' All six divisors must be nonzero before any of the six channel ratios below
                ' divides by them.
                If ((afVector(nRec) <> 0) And (afVector(nRec - 60) <> 0) And (afVector(nRec - 120) <> 0) And (afVector(nRec - 180) <> 0) And (afVector(nRec - 240) <> 0) And (afVector(nRec - 360) <> 0)) Then

                    ' The ratio must exceed 7 at three lags. For example, a channel of 90 over an
                    ' average range of 12 gives 7.5, which passes.
                    bSignal2 = ((((afLHHHVM(nRec) - afLLLLVM(nRec)) / afVector(nRec)) > 7) And ((afLHHHVM(nRec - 60) - afLLLLVM(nRec - 60)) / afVector(nRec - 60) > 7) And (((afLHHHVM(nRec - 120) - afLLLLVM(nRec - 120)) / afVector(nRec - 120) > 7)))
                    ' This adds the 240-bar lag.
                    bSignal2 = (bSignal2 And ((afLHHHVM(nRec - 240) - afLLLLVM(nRec - 240)) / afVector(nRec - 240) > 7))
                    ' This adds the 180-bar and 360-bar lags, so all six ratios must exceed 7.
                    bSignal2 = (bSignal2 And ((afLHHHVM(nRec - 180) - afLLLLVM(nRec - 180)) / afVector(nRec - 180) > 7) And (((afLHHHVM(nRec - 360) - afLLLLVM(nRec - 360)) / afVector(nRec - 360) > 7)))
                    bSignal4 = (afHHVOL(nRec) = 0)   'Not unusual Hi vol lately
                    bSignal6 = (afClose(nRec) > 5)
                    bSignal7 = (afVMAEVOL(nRec) > 100000)

                    ' bLongSignal is assigned only on evaluated month-change bars, and it keeps
                    ' its value through the bars that follow. A True result therefore adds a
                    ' signal on every bar until the next month-change bar with nonzero divisors is
                    ' evaluated.
                    bLongSignal = ((bSignal2) And (bSignal4 <> 0) And (bSignal6 <> 0) And (bSignal7 <> 0))

                End If
            End If

            ' ---------------------------------
            'add signals that meet criteria
            If (bLongSignal) And (nRec >= nStartRec + nWarmupPeriod) And (nRec <= nEndRec) Then oSignals.AddSignal(enuSignals.CandlePatternLong, nRec)

        Next nRec


        Exit Sub

NoSignal:

    End Sub
End Class
'**************************************************
'* Object Name: NSP33M
'**************************************************
'Description - Beta
Public Class CNSP33ShortMFilterSystem
    Inherits CSystemBase

    ''' <summary>
    ''' Registers the monthly short system with no parameters and the same single blue indicator
    ''' line.
    ''' </summary>
    Public Sub New()

        Dim sProprietary As String = "PriveRel Proprietary"

        Dim sIndicatorName() As String = {"Indicator"}
        Dim loColor() As Color = {Color.Blue}
        Dim leLineStyle(0) As enuLineStyle
        Dim lnWidth() As Short = {3}

        Dim sParamName(-1) As String
        Dim leParamType(-1) As enuParamType
        Dim lfParamValue(-1) As Single

        Dim lfParamStart(-1) As Single
        Dim lfParamStep(-1) As Single
        Dim lfParamEnd(-1) As Single
        Dim lfParamOptRangeStart(-1) As Single
        Dim lfParamOptRangeEnd(-1) As Single
        Dim lbParamLog(-1) As Boolean
        Dim lbParamVisible(-1) As Boolean

        MakeProperietary()        'Comment out when releasing a system
        InitializeSystem(enuSystemClass.CandlePattern)
        InitializeDescription(220, "NSP33 Monthly Short", "NSP33-MS", sProprietary)
        InitializeDisplaySettings(sIndicatorName.Length, sIndicatorName, loColor, leLineStyle, lnWidth)
        InitializeParameters(sParamName.Length, sParamName, leParamType, lfParamValue)
        InitializeParameterDisplaySettings(lfParamStart, lfParamStep, lbParamVisible)
        InitializeOptimization(lfParamEnd, lfParamOptRangeStart, lfParamOptRangeEnd, lbParamLog)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ValidParameters = True
    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    End Sub

    ''' <summary>
    ''' Returns a fixed 200 and ignores afMaxParam. This exceeds the deepest lag of 120 bars plus a
    ''' 60-bar window (180).
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        WarmupPeriod = 200
    End Function

    ''' <summary>
    ''' Follows the monthly long rules but with a 5-times range threshold, a 60-bar flag window and
    ''' lags 0, 60 and 120 only. It has no price or volume floor, and it adds short signals.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nRec As Integer

        Dim adStD() As DateTime

        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afX() As Single
        Dim afVector() As Single
        Dim afLHHHVM() As Single
        Dim afLLLLVM() As Single
        Dim afWVOL() As Single
        Dim afHH() As Single
        Dim afHHVOL() As Single
        Dim abHH() As Boolean


        Dim bSignal2 As Boolean
        Dim bSignal4 As Boolean
        Dim bLongSignal As Boolean
        Dim nWarmupPeriod As Integer

        nWarmupPeriod = WarmupPeriod(mafParamValue)

        'exit if invalid start and end records
        If nEndRec < nStartRec + nWarmupPeriod Then Exit Sub

        adStD = oDP.ArrDate
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ReDim afX(nEndRec)
        ReDim afVector(nEndRec)

        ReDim afLHHHVM(nEndRec)
        ReDim afLLLLVM(nEndRec)
        ReDim afWVOL(nEndRec)
        ReDim afHH(nEndRec)
        ReDim afHHVOL(nEndRec)
        ReDim abHH(nEndRec)

        ' ---------------------------------
        'Calculate criteria

        If Not (oIndicators.indHighestHigh(0, nEndRec + 1, afHigh, 60, afLHHHVM)) Then GoTo NoSignal
        If Not (oIndicators.indLowestLow(0, nEndRec + 1, afLow, 60, afLLLLVM)) Then GoTo NoSignal
        If Not (oIndicators.indWildersVolatility(0, nEndRec + 1, afHigh, afLow, afClose, 14, afWVOL)) Then GoTo NoSignal

        'build up variable for price channel divided by MA
        For nRec = 0 To nEndRec
            afX(nRec) = afHigh(nRec) - afLow(nRec)
        Next nRec

        For nRec = 15 To nEndRec
            ' The threshold is 5 volatility units instead of 7. For example, a range of 10 against
            ' a volatility of 1.8 (limit 9) sets the flag.
            afHH(nRec) = IIf(Math.Max(afHigh(nRec) - afLow(nRec - 1), afHigh(nRec - 1) - afLow(nRec)) > 5 * afWVOL(nRec - 1), 1, 0)
        Next nRec
        ' With a 60-bar window, a flagged bar blocks signals for a shorter span than the 180 bars
        ' used in the monthly long rules.
        If Not (oIndicators.indHighestHigh(0, nEndRec + 1, afHH, 60, afHHVOL)) Then GoTo NoSignal

        If Not (oIndicators.indSimpleMovAvg(0, nEndRec + 1, afX, 60, afVector)) Then GoTo NoSignal


        ' ---------------------------------
        'loop through records and add signals that meet criteria
        For nRec = nWarmupPeriod To nEndRec

            If (adStD(nRec).Month <> adStD(nRec - 1).Month) Then
                ' Only the three divisors used below are checked for zero.
                If ((afVector(nRec) <> 0) And (afVector(nRec - 60) <> 0) And (afVector(nRec - 120) <> 0)) Then

                    bSignal2 = ((((afLHHHVM(nRec) - afLLLLVM(nRec)) / afVector(nRec)) > 7) And ((afLHHHVM(nRec - 60) - afLLLLVM(nRec - 60)) / afVector(nRec - 60) > 7) And (((afLHHHVM(nRec - 120) - afLLLLVM(nRec - 120)) / afVector(nRec - 120) > 7)))
                    bSignal4 = (afHHVOL(nRec) = 0)   'Not unusual Hi vol lately

                    ' As in the monthly long rules, this value carries over until the next
                    ' evaluated month-change bar. Every bar in between gets a short signal while
                    ' it is True.
                    bLongSignal = ((bSignal2) And (bSignal4 <> 0))

                End If
            End If

            ' ---------------------------------
            'add signals that meet criteria
            If (bLongSignal) And (nRec >= nStartRec + nWarmupPeriod) And (nRec <= nEndRec) Then oSignals.AddSignal(enuSignals.CandlePatternShort, nRec)

        Next nRec


        Exit Sub

NoSignal:

    End Sub
End Class
'**************************************************
'* Object Name: NSP33NN
'**************************************************
'Description - Beta
Public Class CNSP33NNLongFilterSystem
    Inherits CSystemBase

    ''' <summary>
    ''' Registers the NN daily long system with no parameters and the same single blue indicator
    ''' line.
    ''' </summary>
    Public Sub New()

        Dim sProprietary As String = "PriveRel Proprietary"

        Dim sIndicatorName() As String = {"Indicator"}
        Dim loColor() As Color = {Color.Blue}
        Dim leLineStyle(0) As enuLineStyle
        Dim lnWidth() As Short = {3}

        Dim sParamName(-1) As String
        Dim leParamType(-1) As enuParamType
        Dim lfParamValue(-1) As Single

        Dim lfParamStart(-1) As Single
        Dim lfParamStep(-1) As Single
        Dim lfParamEnd(-1) As Single
        Dim lfParamOptRangeStart(-1) As Single
        Dim lfParamOptRangeEnd(-1) As Single
        Dim lbParamLog(-1) As Boolean
        Dim lbParamVisible(-1) As Boolean

        MakeProperietary()        'Comment out when releasing a system
        InitializeSystem(enuSystemClass.CandlePattern)
        InitializeDescription(220, "NSP33 NN Daily Long", "NSP33NN-DL", sProprietary)
        InitializeDisplaySettings(1, sIndicatorName, loColor, leLineStyle, lnWidth)
        InitializeParameters(0, sParamName, leParamType, lfParamValue)
        InitializeParameterDisplaySettings(lfParamStart, lfParamStep, lbParamVisible)
        InitializeOptimization(lfParamEnd, lfParamOptRangeStart, lfParamOptRangeEnd, lbParamLog)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ValidParameters = True
    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    End Sub

    ''' <summary>
    ''' Returns a fixed 105 and ignores afMaxParam. This exceeds the 100-period long ratio used in
    ''' CreateSignals.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        WarmupPeriod = 105
    End Function

    ''' <summary>
    ''' Uses a single rule: a long signal on every bar from nStartRec plus the warm-up where the
    ''' short volatility-price ratio is below 1.25 times the long one.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nRec As Integer

        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afLTrend() As Single
        Dim afShortTrend() As Single
        Dim nWarmupPeriod As Integer

        nWarmupPeriod = WarmupPeriod(mafParamValue)

        'exit if invalid start and end records
        If nEndRec < nStartRec Then Exit Sub

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ReDim afLTrend(nEndRec)
        ReDim afShortTrend(nEndRec)

        ' The periods 10 and 5 here, and 100 and 5 on the next line, repeat the ratio test from
        ' the daily long filter without its other conditions.
        If Not (oIndicators.indVolatilityPriceRatio(0, nEndRec + 1, afHigh, afLow, afClose, 10, 5, afShortTrend)) Then GoTo NoSignal
        If Not (oIndicators.indVolatilityPriceRatio(0, nEndRec + 1, afHigh, afLow, afClose, 100, 5, afLTrend)) Then GoTo NoSignal

        ' ---------------------------------
        'loop through records and add signals that meet criteria
        For nRec = nStartRec + nWarmupPeriod To nEndRec
            ' The loop already starts at nStartRec plus the warm-up, so no range check is needed
            ' beside this test.
            If (afShortTrend(nRec) < 1.25 * afLTrend(nRec)) Then
                oSignals.AddSignal(enuSignals.CandlePatternLong, nRec)
            End If
        Next nRec

        Exit Sub

NoSignal:
        Debug.Write("No Signals will be generated")

    End Sub

End Class
'**************************************************
'* Object Name: NSP33
'**************************************************
'Description - Beta
Public Class CNSP33System
    Inherits CSystemBase

    ''' <summary>
    ''' Registers the base NSP33 system with no parameters and the same single blue indicator line.
    ''' </summary>
    Public Sub New()

        Dim sProprietary As String = "PriveRel Proprietary"

        Dim sIndicatorName() As String = {"Indicator"}
        Dim loColor() As Color = {Color.Blue}
        Dim leLineStyle(0) As enuLineStyle
        Dim lnWidth() As Short = {3}

        Dim sParamName(-1) As String
        Dim leParamType(-1) As enuParamType
        Dim lfParamValue(-1) As Single

        Dim lfParamStart(-1) As Single
        Dim lfParamStep(-1) As Single
        Dim lfParamEnd(-1) As Single
        Dim lfParamOptRangeStart(-1) As Single
        Dim lfParamOptRangeEnd(-1) As Single
        Dim lbParamLog(-1) As Boolean
        Dim lbParamVisible(-1) As Boolean

        MakeProperietary()        'Comment out when releasing a system
        InitializeSystem(enuSystemClass.CandlePattern)
        InitializeDescription(220, "NSP33 System", "NSP33", sProprietary)
        InitializeDisplaySettings(sIndicatorName.Length, sIndicatorName, loColor, leLineStyle, lnWidth)
        InitializeParameters(sParamName.Length, sParamName, leParamType, lfParamValue)
        InitializeParameterDisplaySettings(lfParamStart, lfParamStep, lbParamVisible)
        InitializeOptimization(lfParamEnd, lfParamOptRangeStart, lfParamOptRangeEnd, lbParamLog)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ValidParameters = True
    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    End Sub

    ''' <summary>
    ''' Returns a fixed 100 and ignores afMaxParam. This exceeds both the 21-bar pivot start and the
    ''' 40-bar look-back.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        WarmupPeriod = 100
    End Function

    ''' <summary>
    ''' Adds a long signal for every bar whose pivot value is positive. Given the sign of the two
    ''' PivotBars branches, this means bars where the up-pivot branch recorded a rise. Bars before
    ''' nStartRec plus the warm-up are skipped.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim nRec As Integer

        Dim afLongIndicator() As Single
        Dim nWarmupPeriod As Integer

        nWarmupPeriod = WarmupPeriod(mafParamValue)

        'exit if invalid start and end records
        If nEndRec < nStartRec Then Exit Sub

        'pivots requires at least 21 bars
        If (oDP.NumRec <= 21) Then GoTo NoSignal

        ' Sized to every record, because PivotBars writes up to oDP.NumRec - 1 regardless of
        ' nEndRec.
        ReDim afLongIndicator(oDP.NumRec - 1)

        ' Anchor on requires the two pivots before the latest to be rising as well. A hump of -1
        ' lets the trail sit up to one volatility unit below the pivot.
        If Not (PivotBars(oDP, oIndicators, afLongIndicator, True, -1, 40)) Then GoTo NoSignal

        ' ---------------------------------
        'loop through records and add signals that meet criteria
        For nRec = nStartRec To nEndRec
            ' Down-branch values are negative, and unwritten bars are 0, so only up-branch rises
            ' pass. For example, 52 - 50 = 2 adds a signal, while -2 does not.
            If (afLongIndicator(nRec) > 0) And (nRec >= nStartRec + nWarmupPeriod) And (nRec <= nEndRec) Then oSignals.AddSignal(enuSignals.CandlePatternLong, nRec)
        Next nRec


        Exit Sub

NoSignal:
        Debug.Write("No Signals will be generated")

    End Sub
    ''' <summary>
    ''' Has the same body as the PivotBars in CNSP33LongFilterSystem. A change to one copy does not
    ''' reach the other.
    ''' </summary>
    Private Function PivotBars(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByVal bAnchor As Boolean, ByVal fHump As Single, ByVal nLookback As Integer) As Boolean

        Dim nRec As Integer

        'Pivot arrays
        Dim nPRecLast As Integer        'Last bar that has signal confirmation
        Dim nHL As Integer              'High or Low peak

        Dim N As Integer = 3

        Dim fRangeFactor As Single
        Dim fScale As Single = 1

        Const nUpBar As Integer = 1, nDnBar As Integer = -1
        Dim nP As Integer = 21


        Dim anHump(N) As Integer        'Bar on which price has exceeded Hump
        Dim anPRec(N) As Integer        'Bar on which pivot value exists
        Dim afPiv(N) As Single
        Dim afTrail(N) As Single
        Dim bErr As Boolean

        Dim afH() As Single
        Dim afL() As Single
        Dim afC() As Single
        Dim afWVOL() As Single


        ReDim afWVOL(oDP.NumRec - 1)

        afH = oDP.ArrHigh
        afL = oDP.ArrLow
        afC = oDP.ArrClose

        If Not (oIndicators.indWildersVolatility(0, oDP.NumRec, afH, afL, afC, 10, afWVOL)) Then Exit Function

        Call CPivots.bInitializePivots(afH, afL, afC, nHL, fRangeFactor, nPRecLast, anHump, afPiv, anPRec, afTrail, bErr, N, nP)

        For nRec = nP To oDP.NumRec - 1

            Call CPivots.bCalculatePivots(afH(nRec), afL(nRec), afC(nRec), afC, nRec, nHL, fRangeFactor, nPRecLast, anHump, afPiv, anPRec, afTrail, fScale, bErr, afWVOL)

            If bErr Then

                ' With bAnchor True the middle pivot must be below the oldest compared one. With
                ' fHump -1 the last test becomes afTrail(0) - afPiv(0) > -afWVOL(nRec).
                If ((nHL = nUpBar) And (afPiv(0) > afPiv(1)) And ((Not (bAnchor)) Or (afPiv(1) < afPiv(2))) And ((anHump(1) > nRec - nLookback)) And (afTrail(0) - afPiv(0) > fHump * afWVOL(nRec))) Then
                    afLongIndicator(nRec) = afPiv(0) - afPiv(1)
                    bErr = False
                ElseIf ((nHL = nDnBar) And (afTrail(0) < afTrail(1)) And ((Not (bAnchor)) Or (afTrail(1) > afTrail(2))) And ((anPRec(1) > nRec - nLookback)) And (afTrail(0) - afPiv(0) > fHump * afWVOL(nRec))) Then
                    ' Stores a negative change, which the signal loop in this class never accepts,
                    ' since it requires a value above 0.
                    afLongIndicator(nRec) = afTrail(0) - afTrail(1)
                    bErr = False
                Else
                    afLongIndicator(nRec) = 0
                End If

            End If

        Next

        PivotBars = True

    End Function
End Class
